Imports System.Windows.Forms


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Calrolix
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.閉じるボタン = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.ユーザ登録コメント3 = New System.Windows.Forms.LinkLabel()
        Me.ユーザ登録コメント2 = New System.Windows.Forms.Label()
        Me.ユーザ登録コメント4 = New System.Windows.Forms.Label()
        Me.ユーザ入力 = New System.Windows.Forms.TextBox()
        Me.パスワード入力 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ユーザ登録コメント5 = New System.Windows.Forms.Label()
        Me.ログインボタン = New System.Windows.Forms.Button()
        Me.利用可能期限ラベル = New System.Windows.Forms.Label()
        Me.利用可能期限表示 = New System.Windows.Forms.Label()
        Me.ログアウトボタン = New System.Windows.Forms.Button()
        Me.ログイン有無 = New System.Windows.Forms.Label()
        Me.利用プラン = New System.Windows.Forms.Label()
        Me.利用プランラベル = New System.Windows.Forms.Label()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.ColorSettings = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(904, 708)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(264, 36)
        Me.LinkLabel1.TabIndex = 0
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Calrolix System"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '閉じるボタン
        '
        Me.閉じるボタン.Location = New System.Drawing.Point(1191, 643)
        Me.閉じるボタン.Margin = New System.Windows.Forms.Padding(4)
        Me.閉じるボタン.Name = "閉じるボタン"
        Me.閉じるボタン.Size = New System.Drawing.Size(136, 119)
        Me.閉じるボタン.TabIndex = 3
        Me.閉じるボタン.Text = "Close"
        Me.閉じるボタン.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.logo
        Me.PictureBox1.Location = New System.Drawing.Point(931, 675)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(232, 29)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.title
        Me.PictureBox2.Location = New System.Drawing.Point(187, 77)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(819, 147)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 11
        Me.PictureBox2.TabStop = False
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("MS UI Gothic", 7.125!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(21, 675)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(875, 48)
        Me.TextBox2.TabIndex = 13
        Me.TextBox2.Text = "当事務所は、本ツールの使用によって生じた、直接的、間接的、又は偶発的な、いかなる損害も責任を負いません。本アドインは、全てお客様の責任の下、ご使用ください。"
        '
        'ユーザ登録コメント3
        '
        Me.ユーザ登録コメント3.AutoSize = True
        Me.ユーザ登録コメント3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ユーザ登録コメント3.Location = New System.Drawing.Point(418, 514)
        Me.ユーザ登録コメント3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ユーザ登録コメント3.Name = "ユーザ登録コメント3"
        Me.ユーザ登録コメント3.Size = New System.Drawing.Size(308, 36)
        Me.ユーザ登録コメント3.TabIndex = 15
        Me.ユーザ登録コメント3.TabStop = True
        Me.ユーザ登録コメント3.Text = "https://auth.office-site.example"
        Me.ユーザ登録コメント3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ユーザ登録コメント2
        '
        Me.ユーザ登録コメント2.AutoSize = True
        Me.ユーザ登録コメント2.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.ユーザ登録コメント2.Location = New System.Drawing.Point(227, 519)
        Me.ユーザ登録コメント2.Name = "ユーザ登録コメント2"
        Me.ユーザ登録コメント2.Size = New System.Drawing.Size(164, 27)
        Me.ユーザ登録コメント2.TabIndex = 16
        Me.ユーザ登録コメント2.Text = "アカウント登録"
        '
        'ユーザ登録コメント4
        '
        Me.ユーザ登録コメント4.AutoSize = True
        Me.ユーザ登録コメント4.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.ユーザ登録コメント4.Location = New System.Drawing.Point(147, 563)
        Me.ユーザ登録コメント4.Name = "ユーザ登録コメント4"
        Me.ユーザ登録コメント4.Size = New System.Drawing.Size(1035, 27)
        Me.ユーザ登録コメント4.TabIndex = 17
        Me.ユーザ登録コメント4.Text = "アカウント登録後、上記サイトで登録したメールアドレスとパスワードを入力し、ログインしてください。" & vbCrLf
        '
        'ユーザ入力
        '
        Me.ユーザ入力.Location = New System.Drawing.Point(343, 373)
        Me.ユーザ入力.Name = "ユーザ入力"
        Me.ユーザ入力.Size = New System.Drawing.Size(476, 31)
        Me.ユーザ入力.TabIndex = 18
        '
        'パスワード入力
        '
        Me.パスワード入力.Location = New System.Drawing.Point(343, 411)
        Me.パスワード入力.Name = "パスワード入力"
        Me.パスワード入力.Size = New System.Drawing.Size(476, 31)
        Me.パスワード入力.TabIndex = 19
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.Label4.Location = New System.Drawing.Point(172, 375)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(156, 27)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "メールアドレス"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.Label5.Location = New System.Drawing.Point(172, 412)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(117, 27)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "パスワード"
        '
        'ユーザ登録コメント5
        '
        Me.ユーザ登録コメント5.AutoSize = True
        Me.ユーザ登録コメント5.Font = New System.Drawing.Font("MS UI Gothic", 8.0!)
        Me.ユーザ登録コメント5.Location = New System.Drawing.Point(21, 611)
        Me.ユーザ登録コメント5.Name = "ユーザ登録コメント5"
        Me.ユーザ登録コメント5.Size = New System.Drawing.Size(799, 44)
        Me.ユーザ登録コメント5.TabIndex = 22
        Me.ユーザ登録コメント5.Text = "入力したメールアドレス、パスワードをサーバに送信し、ライセンス認証をします。" & vbCrLf & "ファイアウォールがある場合には、ライセンス認証のため、本アドインの通信を許可してください。"
        Me.ユーザ登録コメント5.Visible = False
        '
        'ログインボタン
        '
        Me.ログインボタン.Location = New System.Drawing.Point(841, 373)
        Me.ログインボタン.Margin = New System.Windows.Forms.Padding(4)
        Me.ログインボタン.Name = "ログインボタン"
        Me.ログインボタン.Size = New System.Drawing.Size(136, 68)
        Me.ログインボタン.TabIndex = 23
        Me.ログインボタン.Text = "ログイン"
        Me.ログインボタン.UseVisualStyleBackColor = True
        '
        '利用可能期限ラベル
        '
        Me.利用可能期限ラベル.AutoSize = True
        Me.利用可能期限ラベル.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.利用可能期限ラベル.Location = New System.Drawing.Point(172, 339)
        Me.利用可能期限ラベル.Name = "利用可能期限ラベル"
        Me.利用可能期限ラベル.Size = New System.Drawing.Size(255, 27)
        Me.利用可能期限ラベル.TabIndex = 24
        Me.利用可能期限ラベル.Text = "利用可能期限（PRO）"
        '
        '利用可能期限表示
        '
        Me.利用可能期限表示.AutoSize = True
        Me.利用可能期限表示.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.利用可能期限表示.Location = New System.Drawing.Point(453, 339)
        Me.利用可能期限表示.Name = "利用可能期限表示"
        Me.利用可能期限表示.Size = New System.Drawing.Size(108, 27)
        Me.利用可能期限表示.TabIndex = 25
        Me.利用可能期限表示.Text = "XXXXXX"
        '
        'ログアウトボタン
        '
        Me.ログアウトボタン.Location = New System.Drawing.Point(1001, 400)
        Me.ログアウトボタン.Margin = New System.Windows.Forms.Padding(4)
        Me.ログアウトボタン.Name = "ログアウトボタン"
        Me.ログアウトボタン.Size = New System.Drawing.Size(136, 43)
        Me.ログアウトボタン.TabIndex = 26
        Me.ログアウトボタン.Text = "ログアウト"
        Me.ログアウトボタン.UseVisualStyleBackColor = True
        '
        'ログイン有無
        '
        Me.ログイン有無.AutoSize = True
        Me.ログイン有無.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.ログイン有無.Location = New System.Drawing.Point(845, 339)
        Me.ログイン有無.Name = "ログイン有無"
        Me.ログイン有無.Size = New System.Drawing.Size(221, 27)
        Me.ログイン有無.TabIndex = 27
        Me.ログイン有無.Text = "ログインしていません"
        '
        '利用プラン
        '
        Me.利用プラン.AutoSize = True
        Me.利用プラン.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.利用プラン.Location = New System.Drawing.Point(453, 305)
        Me.利用プラン.Name = "利用プラン"
        Me.利用プラン.Size = New System.Drawing.Size(108, 27)
        Me.利用プラン.TabIndex = 28
        Me.利用プラン.Text = "XXXXXX"
        '
        '利用プランラベル
        '
        Me.利用プランラベル.AutoSize = True
        Me.利用プランラベル.Font = New System.Drawing.Font("MS UI Gothic", 10.0!)
        Me.利用プランラベル.Location = New System.Drawing.Point(172, 305)
        Me.利用プランラベル.Name = "利用プランラベル"
        Me.利用プランラベル.Size = New System.Drawing.Size(125, 27)
        Me.利用プランラベル.TabIndex = 29
        Me.利用プランラベル.Text = "利用プラン"
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Font = New System.Drawing.Font("Gill Sans MT", 18.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameLabel.Location = New System.Drawing.Point(979, 124)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(126, 67)
        Me.NameLabel.TabIndex = 30
        Me.NameLabel.Text = "LITE"
        '
        'ColorSettings
        '
        Me.ColorSettings.Location = New System.Drawing.Point(25, 725)
        Me.ColorSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.ColorSettings.Name = "ColorSettings"
        Me.ColorSettings.Size = New System.Drawing.Size(232, 45)
        Me.ColorSettings.TabIndex = 31
        Me.ColorSettings.Text = "Color Settings"
        Me.ColorSettings.UseVisualStyleBackColor = True
        '
        'Calrolix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1340, 775)
        Me.ControlBox = False
        Me.Controls.Add(Me.ColorSettings)
        Me.Controls.Add(Me.NameLabel)
        Me.Controls.Add(Me.利用プランラベル)
        Me.Controls.Add(Me.利用プラン)
        Me.Controls.Add(Me.ログイン有無)
        Me.Controls.Add(Me.ログアウトボタン)
        Me.Controls.Add(Me.利用可能期限表示)
        Me.Controls.Add(Me.利用可能期限ラベル)
        Me.Controls.Add(Me.ログインボタン)
        Me.Controls.Add(Me.ユーザ登録コメント5)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.パスワード入力)
        Me.Controls.Add(Me.ユーザ入力)
        Me.Controls.Add(Me.ユーザ登録コメント4)
        Me.Controls.Add(Me.ユーザ登録コメント2)
        Me.Controls.Add(Me.ユーザ登録コメント3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.閉じるボタン)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Calrolix"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    'Windows フォーム デザイナーで必要です。
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents 閉じるボタン As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents ユーザ登録コメント3 As System.Windows.Forms.LinkLabel
    Friend WithEvents ユーザ登録コメント2 As System.Windows.Forms.Label
    Friend WithEvents ユーザ登録コメント4 As System.Windows.Forms.Label
    Friend WithEvents ユーザ入力 As TextBox
    Friend WithEvents パスワード入力 As TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ユーザ登録コメント5 As System.Windows.Forms.Label
    Friend WithEvents ログインボタン As System.Windows.Forms.Button
    Friend WithEvents 利用可能期限ラベル As System.Windows.Forms.Label
    Friend WithEvents 利用可能期限表示 As System.Windows.Forms.Label
    Friend WithEvents ログアウトボタン As System.Windows.Forms.Button
    Friend WithEvents ログイン有無 As System.Windows.Forms.Label
    Friend WithEvents 利用プラン As System.Windows.Forms.Label
    Friend WithEvents 利用プランラベル As System.Windows.Forms.Label
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents ColorSettings As Button
End Class
