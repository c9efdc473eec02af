<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorSettings
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.適用色ボタン = New System.Windows.Forms.Button()
        Me.初期色ボタン = New System.Windows.Forms.Button()
        Me.終了 = New System.Windows.Forms.Button()
        Me.色説明 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 24
        Me.ListBox1.Location = New System.Drawing.Point(46, 44)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(626, 532)
        Me.ListBox1.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(404, 121)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 24)
        Me.Label2.TabIndex = 2
        '
        '適用色ボタン
        '
        Me.適用色ボタン.FlatAppearance.BorderSize = 0
        Me.適用色ボタン.Location = New System.Drawing.Point(702, 131)
        Me.適用色ボタン.Name = "適用色ボタン"
        Me.適用色ボタン.Size = New System.Drawing.Size(225, 65)
        Me.適用色ボタン.TabIndex = 3
        Me.適用色ボタン.Text = "適応色"
        Me.適用色ボタン.UseVisualStyleBackColor = True
        '
        '初期色ボタン
        '
        Me.初期色ボタン.FlatAppearance.BorderSize = 0
        Me.初期色ボタン.Location = New System.Drawing.Point(702, 223)
        Me.初期色ボタン.Name = "初期色ボタン"
        Me.初期色ボタン.Size = New System.Drawing.Size(225, 65)
        Me.初期色ボタン.TabIndex = 5
        Me.初期色ボタン.Text = "初期色"
        Me.初期色ボタン.UseVisualStyleBackColor = True
        '
        '終了
        '
        Me.終了.FlatAppearance.BorderSize = 0
        Me.終了.Location = New System.Drawing.Point(702, 401)
        Me.終了.Name = "終了"
        Me.終了.Size = New System.Drawing.Size(225, 114)
        Me.終了.TabIndex = 6
        Me.終了.Text = "終了"
        Me.終了.UseVisualStyleBackColor = True
        '
        '色説明
        '
        Me.色説明.AutoSize = True
        Me.色説明.Location = New System.Drawing.Point(702, 45)
        Me.色説明.Name = "色説明"
        Me.色説明.Size = New System.Drawing.Size(75, 24)
        Me.色説明.TabIndex = 1
        Me.色説明.Text = "Label1"
        '
        'ColorSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(13.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1218, 620)
        Me.ControlBox = False
        Me.Controls.Add(Me.終了)
        Me.Controls.Add(Me.初期色ボタン)
        Me.Controls.Add(Me.適用色ボタン)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.色説明)
        Me.Controls.Add(Me.ListBox1)
        Me.Name = "ColorSettings"
        Me.Text = "ColorSettings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ColorDialog1 As ColorDialog
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents Label2 As Label
    Friend WithEvents 適用色ボタン As Button
    Friend WithEvents 初期色ボタン As Button
    Friend WithEvents 終了 As Button
    Friend WithEvents 色説明 As Label
End Class
