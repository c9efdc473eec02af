Imports System.ComponentModel
Imports System.Diagnostics
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Form that shows and changes the saved login state: the constructor fills its controls from
''' values under the Editor/Use registry section, the login and logout handlers pass credentials to
''' PostServer and write those values back, and a button opens the colour dialog and recolours the
''' document.
''' </summary>
Friend Class Calrolix

    Friend Sub New()
        InitializeComponent()
        Call ゾンビプロセスを強制終了する()
        パスワード入力.PasswordChar = "*"c

        '入力した情報がレジストリにあるか

        Dim sEnryptUserName As String
        Dim sEnryptPassword As String
        ' Both values are stored encrypted, and the login handler saves them only after a
        ' successful login; logout writes empty strings, so an empty value means nothing is saved,
        ' and it is decrypted below only when non-empty.
        sEnryptUserName = GetSetting("Editor", "Use", "Username", "")
        sEnryptPassword = GetSetting("Editor", "Use", "Password", "")


        ' PRO and LoginStatus are shared state set outside this form. The expiry is stored with
        ' "-" separators and shown with "/". The plan label stays visible only for the admin and
        ' heavy statuses.
        If PRO = True Then
            利用可能期限ラベル.Visible = True
            利用可能期限表示.Visible = True
            利用可能期限表示.Text = Replace(AESDecrypt(GetSetting("Editor", "Use", "利用可能期限", "")), "-", "/")
            NameLabel.Text = "PRO"
            '管理者
            If LoginStatus.Equals("admin", StringComparison.Ordinal) OrElse LoginStatus.Equals("heavy", StringComparison.Ordinal) Then
            Else
                利用プランラベル.Visible = False
                利用プラン.Visible = False
            End If
        Else
            利用可能期限ラベル.Visible = False
            利用可能期限表示.Visible = False
            利用プランラベル.Visible = False
            利用プラン.Visible = False

        End If
        'ユーザ名が登録されていないとき
        If String.IsNullOrEmpty(sEnryptUserName) Then
            ユーザ入力.Enabled = True
        Else
            '復号化文書の作成
            sEnryptUserName = AESDecrypt(sEnryptUserName)
            ユーザ入力.Text = sEnryptUserName
        End If
        If String.IsNullOrEmpty(sEnryptPassword) Then
            パスワード入力.Enabled = True
        Else
            sEnryptPassword = AESDecrypt(sEnryptPassword)
            パスワード入力.Text = sEnryptPassword
        End If


        ' The decrypted Login value picks the layout. "True" locks both inputs and hides the
        ' registration comments. "" (never saved) shows them. "False" (written by logout or a
        ' failed login) hides them along with the expiry. Any other value leaves the designer
        ' defaults.
        If AESDecrypt(GetSetting("Editor", "Use", "Login")) = "True" Then
            ログイン有無.Text = "ログイン中"

            ログインボタン.Enabled = False
            ログアウトボタン.Enabled = True

            ユーザ登録コメント2.Visible = False
            ユーザ登録コメント3.Visible = False
            ユーザ登録コメント4.Visible = False
            ユーザ登録コメント5.Visible = False

            'ログインしているときはログインボタンを押せない
            パスワード入力.Enabled = False
            ユーザ入力.Enabled = False
        ElseIf AESDecrypt(GetSetting("Editor", "Use", "Login")) = "" Then
            ログイン有無.Text = "ログインしていません"
            ログインボタン.Visible = True

            ログアウトボタン.Visible = False

            ユーザ登録コメント2.Visible = True
            ユーザ登録コメント3.Visible = True
            ユーザ登録コメント4.Visible = True
            ユーザ登録コメント5.Visible = True

            パスワード入力.Enabled = True
            ユーザ入力.Enabled = True
        ElseIf AESDecrypt(GetSetting("Editor", "Use", "Login")) = "False" Then

            'FreeUnRegistのときは最後の操作がログアウトだという想定
            ログイン有無.Text = "ログインしていません"
            ログインボタン.Visible = True

            ログアウトボタン.Visible = False

            ユーザ登録コメント2.Visible = False
            ユーザ登録コメント3.Visible = False
            ユーザ登録コメント4.Visible = False
            ユーザ登録コメント5.Visible = False

            利用可能期限表示.Visible = False

            パスワード入力.Enabled = True
            ユーザ入力.Enabled = True
        End If

        ' This runs last so the plan text reflects LoginStatus as it stands when the form opens.
        Call 利用プランを表示する()

    End Sub
    ''' <summary>
    ''' Maps LoginStatus to plan text. admin and heavy show themselves, payv1 shows PRO, and free
    ''' and freeunregisterd show LITE. Anything else, including "deactive" set on logout, shows
    ''' "free". VB cases never fall through, so Exit Select only ends a case early.
    ''' </summary>
    Private Sub 利用プランを表示する()

        Select Case LoginStatus
            Case "admin"
                利用プラン.Text = "admin"
            Case "heavy"
                利用プラン.Text = "heavy"
                Exit Select

            Case "payv1"
                利用プラン.Text = "PRO"
                Exit Select

                ''Free - FreeUnRegisterd
            Case "free"
                利用プラン.Text = "LITE"

            Case "freeunregisterd"
                利用プラン.Text = "LITE"
            Case Else
                利用プラン.Text = "free"

        End Select

    End Sub

    ''' <summary>
    ''' Both handlers are wired to Click, not TextChanged, and only set Enabled to True.
    ''' </summary>
    Private Sub ユーザ入力_TextChanged_1(sender As Object, e As EventArgs) Handles ユーザ入力.Click
        ユーザ入力.Enabled = True
    End Sub
    Private Sub パスワード入力_TextChanged(sender As Object, e As EventArgs) Handles パスワード入力.Click
        パスワード入力.Enabled = True
    End Sub
    Private Sub ログインボタン_Click_1(sender As Object, e As EventArgs) Handles ログインボタン.Click

        Dim EndDate As String = ""
        Dim Result As String

        ' Both fields must be non-empty before anything is sent. The button is then disabled so a
        ' second click cannot start another request while this one runs.
        If String.IsNullOrEmpty(ユーザ入力.Text) Then
            'ユーザ名を入力する
            MsgBox("メールアドレス（ユーザID）を入力してください")
            Return
        End If
        If String.IsNullOrEmpty(パスワード入力.Text) Then
            'パスワードを入力する
            MsgBox("パスワード入力を入力してください")
            Return
        End If

        ログインボタン.Enabled = False

        '本日の日付
        Dim CurrentUserdate As String = 利用開始日をレジストリから取得する()

        '処理０：メールアドレス送信
        Result = PostServer(ユーザ入力.Text, パスワード入力.Text, "0", CurrentUserdate)

        ' GetLoginStatus turns the reply into a status string. The three failure statuses only
        ' show a message and do not stop the handler; success is decided further down from the
        ' Login setting.
        LoginStatus = GetLoginStatus(Result, ユーザ入力.Text, パスワード入力.Text, False)
        If LoginStatus.Equals("over_expiration", StringComparison.Ordinal) Then
            MessageBox.Show("有効期限が切れています", "JalnoTro")
        End If
        If LoginStatus.Equals("incorrect_password", StringComparison.Ordinal) Then
            MessageBox.Show("パスワードに誤りがあります", "JalnoTro")
        End If
        If LoginStatus.Equals("cannotlogin", StringComparison.Ordinal) Then
            MessageBox.Show("ログインできませんでした", "JalnoTro")
        End If

        ' Runs before the success check, so the main window's buttons follow the new status on
        ' failure as well.
        Call Main.ボタンのライセンスセット()

        Dim str1 As String = AESDecrypt(GetSetting("Editor", "Use", "Login"))
        ' "False" means the login did not succeed. The button is re-enabled and the handler
        ' returns before the credentials are saved, so a failed attempt never overwrites the
        ' stored ones.
        If str1 = "False" Then
            ログインボタン.Enabled = True
            Return
        End If

        ログイン有無.Text = "ログイン中"
        SaveSetting("Editor", "Use", "Username", AESEncrypt(ユーザ入力.Text))
        SaveSetting("Editor", "Use", "Password", AESEncrypt(パスワード入力.Text))

        ユーザ入力.Enabled = False
        パスワード入力.Enabled = False
        ユーザ登録コメント2.Visible = False
        ユーザ登録コメント3.Visible = False
        ユーザ登録コメント4.Visible = False
        ユーザ登録コメント5.Visible = False

        ログアウトボタン.Visible = True
        ログインボタン.Enabled = True
        ログインボタン.Visible = False
        ' EndDate is the text after the first "$" in the reply. For example, with "abc$12-34", Len
        ' is 9 and InStr is 4, so Right takes 5 characters: "12-34", displayed as "12/34". With no
        ' "$", InStr is 0 and the whole reply is taken.
        EndDate = Microsoft.VisualBasic.Strings.Right(Result, Microsoft.VisualBasic.Strings.Len(Result) - Microsoft.VisualBasic.Strings.InStr(Result, "$"))
        利用可能期限表示.Text = Replace(EndDate, "-", "/")

        利用可能期限表示.Visible = True
        利用可能期限ラベル.Visible = True
        ' Saved encrypted; the constructor decrypts it and applies the same "-" to "/"
        ' replacement.
        SaveSetting("Editor", "Use", "利用可能期限", AESEncrypt(EndDate))
        利用プランを表示する()
        If PRO = True Then
            NameLabel.Text = "PRO"

        End If
        Call 切り替える(True)
    End Sub

    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 閉じるボタン.Click
        Me.Close()
    End Sub
    '
    ' ログアウト
    ' 
    Private Sub ログアウト_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログアウトボタン.Click
        ログアウトボタン.Enabled = False
        ' The logout request's reply is not read, and it sends Nothing as the date.
        Dim usernameforLogout As String = GetSetting("Editor", "Use", "Username")
        Dim PwdforLogout As String = GetSetting("Editor", "Use", "Password")
        '処理１：メールアドレス送信
        PostServer(usernameforLogout, PwdforLogout, "1", Nothing)

        ' Login is written as "False" both before and after Main.ログアウトする and 切り替える. The second
        ' write leaves it at "False" whatever those calls store.
        SaveSetting("Editor", "Use", "Login", AESEncrypt("False"))
        SaveSetting("Editor", "Use", "Username", "")
        SaveSetting("Editor", "Use", "Password", "")

        If objDoc IsNot Nothing Then
            ' The open document's FullName is used as a key under Editor/Run, so an empty name is
            ' skipped.
            If Not String.IsNullOrEmpty(objDoc.FullName) Then
                SaveSetting("Editor", "Run", objDoc.FullName, "Nothing")
            End If
        End If
        Call Main.ログアウトする()
        If objDoc IsNot Nothing Then
            Call 切り替える(True)
        End If
        SaveSetting("Editor", "Use", "Login", AESEncrypt("False"))
        ' "deactive" falls into Case Else of 利用プランを表示する, so the plan shows "free".
        LoginStatus = "deactive"
        ユーザ入力.Text = ""
        パスワード入力.Text = ""

        ユーザ入力.Enabled = True
        パスワード入力.Enabled = True
        ログイン有無.Text = "ログインしていません"
        MsgBox("ログアウトしました")
        ユーザ登録コメント2.Visible = False
        ユーザ登録コメント3.Visible = False
        ユーザ登録コメント4.Visible = True
        ユーザ登録コメント5.Visible = True

        利用可能期限表示.Visible = False
        利用プランを表示する()

        ログアウトボタン.Visible = False
        ログインボタン.Visible = True

        ' With PRO cleared, the next construction of this form hides the expiry and plan controls.
        PRO = False

        Me.Close()
    End Sub

    ''' <summary>
    ''' The relaxed delegate form lets this handler omit the event parameters.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked() Handles LinkLabel1.LinkClicked
        LinkLabel1.LinkVisited = True
        System.Diagnostics.Process.Start("https://office-site.example")
    End Sub


    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("mailto:info@office-site.example")

    End Sub

    Private Sub ユーザ登録コメント3_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles ユーザ登録コメント3.LinkClicked
        ユーザ登録コメント3.LinkVisited = True
        System.Diagnostics.Process.Start("https://auth.office-site.example/")

    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("https://f.office-site.example/")

    End Sub


    Private Sub ユーザ登録コメント2_Click(sender As Object, e As EventArgs) Handles ユーザ登録コメント2.Click

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ColorSettings.Click
        ' ShowDialog blocks until the dialog is closed. The form is disposed only after the
        ' recolouring check below.
        Dim colorForm As New ColorSettings With {.StartPosition = FormStartPosition.CenterScreen}
        colorForm.ShowDialog()
        colorForm.Close()
        ' The document is recoloured only when the dialog reports a change.
        If Definition.ColorSetting変更あった Then
            ' IgnoreWindowselectchange is set for the duration and cleared after EndProc.
            ' StartProc and EndProc bracket all the colouring calls.
            Definition.IgnoreWindowselectchange = True
            Definition.StartProc(True, True, True, False)
            CursorControls.CursorToNormal()
            Dim pattern As String
            ' Order matters. The description and abstract ranges are recoloured first. Claims
            ' follow only when their range is non-empty (開始 below 終了). Digits, letters (Latin and
            ' Greek) and brackets are then recoloured, each pattern covering both full-width and
            ' half-width forms. Finally Assist.英字の色を戻す runs from position 1 to the length of the
            ' description.
            Try
                Assist.文書を着色する(Definition.明細書範囲, False)
                Assist.文書を着色する(Definition.要約書範囲, False)
                If Definition.クレーム範囲.開始 < Definition.クレーム範囲.終了 Then
                    Antecedent.ClaimAssist()
                End If
                pattern = "[０-９0-9]"
                Definition.ReplaceWildColor(pattern, Definition.EmbNumeric, 0, 0)
                pattern = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
                Definition.ReplaceWildColor(pattern, Definition.EmbEnglish, 0, 0)
                pattern = "[（）＜＞『』「」［］)(<>]"
                Definition.ReplaceWildColor(pattern, Definition.EmbBracket, 0, 0)
                Assist.英字の色を戻す(1, Len(Definition.Description), Definition.Register, 1, 1)
            Catch ex As Exception
            End Try
            CursorControls.CursorClear()
            Definition.EndProc(True, True, True)
            Definition.IgnoreWindowselectchange = False
        End If
        colorForm.Dispose()
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("https://office-site.example/")
    End Sub
End Class
