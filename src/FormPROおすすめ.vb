''' <summary>
''' The PRO recommendation that おすすめ判定をする shows now and then while a LITE user writes the
''' claims. It shows without taking the focus; its button hides it, so the same form can be shown
''' again.
''' </summary>
Friend Class FormPROおすすめ
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents 閉じるボタン As System.Windows.Forms.Button
    ' 終了処理 raises おすすめをクローズする before it drops the form.
    Private WithEvents リボン As Main = Globals.Ribbons.Ribbon1

    Friend Sub New()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.閉じるボタン = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(676, 40)
        Me.Label1.Text = "PRO版では、符号表の挿入、画面分割、段落詰めなどの機能を使用できます。"
        Me.閉じるボタン.Location = New System.Drawing.Point(588, 58)
        Me.閉じるボタン.Name = "閉じるボタン"
        Me.閉じるボタン.Size = New System.Drawing.Size(100, 28)
        Me.閉じるボタン.Text = "閉じる"
        Me.ClientSize = New System.Drawing.Size(700, 96)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.閉じるボタン)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormPROおすすめ"
        Me.ShowInTaskbar = False
        Me.Text = "PRO版のおすすめ"
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub 閉じるボタン_Click(sender As Object, e As EventArgs) Handles 閉じるボタン.Click
        Me.Visible = False
    End Sub

    Private Sub リボン_おすすめをクローズする() Handles リボン.おすすめをクローズする
        Me.Close()
    End Sub

End Class
