''' <summary>
''' The large pick list: UseLargeForm fills ListBox1 with the longer candidates (figure texts and
''' the like), opens it at the caret with ShowDialog and takes the selected row. It works as the
''' short pick list does, in a larger window.
''' </summary>
Friend Class Form大ウィンドウ
    Inherits Form小ウィンドウ

    ' 終了処理 raises LargewindowClose before it drops the form.
    Private WithEvents リボン As Main = Globals.Ribbons.Ribbon1

    Friend Sub New()
        Me.ClientSize = New System.Drawing.Size(420, 200)
        Me.Name = "Form大ウィンドウ"
    End Sub

    Private Sub リボン_LargewindowClose() Handles リボン.LargewindowClose
        Me.Close()
    End Sub

End Class
