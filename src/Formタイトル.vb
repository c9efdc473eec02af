''' <summary>
''' The title shown in the middle of the screen while a long document (10,000 characters or more)
''' is coloured; 文書を着色する shows it, refreshes it and disposes of it when colouring ends.
''' </summary>
Friend Class Formタイトル
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Friend Sub New()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = My.Resources.title
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ClientSize = New System.Drawing.Size(819, 147)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Formタイトル"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

End Class
