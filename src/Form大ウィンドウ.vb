''' <summary>
''' The large pick list: UseLargeForm fills ListBox1 with the longer candidates (figure texts and
''' the like), opens it at the caret with ShowDialog and takes the selected row. Enter or a
''' double-click closes it with the row selected; Escape clears the selection first, so nothing is
''' chosen.
''' </summary>
Friend Class Form大ウィンドウ
    Inherits System.Windows.Forms.Form

    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    ' 終了処理 raises LargewindowClose before it drops the form.
    Private WithEvents リボン As Main = Globals.Ribbons.Ribbon1

    Friend Sub New()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.IntegralHeight = False
        Me.ListBox1.Name = "ListBox1"
        Me.ClientSize = New System.Drawing.Size(420, 200)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "Form大ウィンドウ"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    Private Sub キーで閉じる(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then ListBox1.ClearSelected()
        If e.KeyCode = System.Windows.Forms.Keys.Enter OrElse e.KeyCode = System.Windows.Forms.Keys.Escape Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        Me.Close()
    End Sub

    Private Sub リボン_LargewindowClose() Handles リボン.LargewindowClose
        Me.Close()
    End Sub

End Class
