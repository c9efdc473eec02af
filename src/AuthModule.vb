Imports System.Globalization
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Keeps the session's licence tier in LoginStatus and persists a login flag, the tier and start
''' dates through SaveSetting/GetSetting, each value AES-encrypted and Base64-encoded. サーバ認証をする
''' decides the tier from those settings and may ask the server through PostServer, whose reply
''' GetLoginStatus turns into a tier string; 利用可能時間をオーバーした then limits deactive sessions per day.
''' </summary>
Module AuthModule

    Friend Const ServerAuth As Boolean = True
    Private Const 無料期間を設定する As Boolean = True
    ''' <summary>
    ''' Read as minutes by 利用可能時間をオーバーした: 30 means a deactive session counts as over 30 minutes
    ''' after the first time recorded that day.
    ''' </summary>
    Private Const 一日の利用可能時間 As Integer = 30
    ''' <summary>
    ''' Added to the stored start date in サーバ認証をする to decide whether a user with no saved
    ''' credentials still gets payv1.
    ''' </summary>
    Private Const 無料月数 As Integer = 12
    Friend Const MyApp As String = "Editor"
    ''' <summary>
    ''' The tier strings below are what GetLoginStatus stores encrypted under "Status" and what
    ''' LoginStatus is compared against.
    ''' </summary>
    Friend Const deactive As String = "deactive"
    Friend Const payv1 As String = "payv1"
    Friend Const admin As String = "admin"
    Friend Const heavy As String = "heavy"
    Friend Const free As String = "free"
    Friend Const freeunregisterd As String = "freeunregisterd"
    Friend Const rFalse As String = "False"
    Friend Const rTrue As String = "True"

    ''' <summary>
    ''' Both strings are turned into UTF-8 bytes, so each must be 16 single-byte characters to give
    ''' the 128-bit IV and key that AESEncrypt and AESDecrypt set.
    ''' </summary>
    Private Const AesIV As String = "YOUR-AES-IV-16CH" '16文字（AES）
    Private Const AesKey As String = "YOUR-AES-KEY-16C" '16文字

    Friend Const Url As String = "https://auth.melnolio.example/certify/"
    ''' <summary>
    ''' Empty until サーバ認証をする assigns one of the tier strings above.
    ''' </summary>
    Friend LoginStatus As String = ""
    Friend PRO As Boolean = False

    ''' <summary>
    ''' Tests the reply for substrings in a fixed order: PC conflict, expiry, wrong password, then
    ''' empty, "0" or "error", and anything else counts as a successful login. Every path that
    ''' returns rewrites the Login and Status settings, so the stored state follows the latest
    ''' reply. When the optional flag is True, a PC conflict deactivates silently instead of asking
    ''' the user.
    ''' </summary>
    Friend Function GetLoginStatus(ret As String, username As String, password As String, Optional 他のPCでログインしているときログインしない As Boolean = False) As String

        If ret.Contains("incorrect_pcid") Then
            If 他のPCでログインしているときログインしない Then
                SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
                SaveSetting(MyApp, "Use", "Status", AESEncrypt(deactive))
                Return deactive
            Else
                ' Login and Status are cleared before the answer is read, so with either button
                ' the user ends up logged out here; Yes re-posts with pcidreset "1" and the user
                ' must press the login button again.
                Dim msgret = MessageBox.Show("他のPCでログインされています。他のPCからログアウトしますか？",
                                             "ログイン", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,
                                             MessageBoxDefaultButton.Button1)
                SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
                SaveSetting(MyApp, "Use", "Status", AESEncrypt(deactive))
                If msgret = Windows.Forms.DialogResult.Yes Then
                    ret = PostServer(username, password, "1")
                    If ret.Contains("reset_pcid") Then
                        MsgBox("他のPCをログアウトしました。ログインボタンを押してログインしてください。")
                    Else
                        MsgBox("ログアウトに失敗しました。")
                    End If
                    Return deactive
                ElseIf msgret = Windows.Forms.DialogResult.No Then
                    Return deactive
                End If
            End If
        End If

        If ret.Contains("over_expiration") Then
            SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
            SaveSetting(MyApp, "Use", "Status", AESEncrypt(deactive))
            Return "over_expiration"
        ElseIf ret.Contains("incorrect_password") Then
            SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
            SaveSetting(MyApp, "Use", "Status", AESEncrypt(deactive))
            Return "incorrect_password"
        ElseIf String.IsNullOrEmpty(ret) OrElse ret.Equals("0") OrElse ret.Contains("error") Then
            SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
            SaveSetting(MyApp, "Use", "Status", AESEncrypt(deactive))
            Return "cannotlogin"
        Else
            ' The tier tests have no Else, so the last matching test wins: "1$" overrides "2$",
            ' which overrides "3$", which overrides "999$"; a reply with none of them stores
            ' deactive even though Login was set to True.
            Dim LoginType As String = deactive
            SaveSetting(MyApp, "Use", "Login", AESEncrypt(rTrue))
            If ret.Contains("999$") Then
                LoginType = [admin]
            End If
            If ret.Contains("3$") Then
                LoginType = heavy
            End If
            If ret.Contains("2$") Then
                LoginType = payv1
            End If
            If ret.Contains("1$") Then
                ' Compare gives 0 or less once the start date plus one year is today or earlier.
                ' Example: started 13 months ago, the anniversary was a month ago, so payv1;
                ' started 2 months ago, so free.
                Dim 期限 = DateTime.Compare(CType(利用開始日をレジストリから取得する(), Date).AddYears(1), Today)
                If 期限 <= 0 Then
                    LoginType = payv1
                Else
                    LoginType = free
                End If
            End If
            If ret.Contains("over_expiration") Then
                LoginType = deactive
            End If
            SaveSetting(MyApp, "Use", "Status", AESEncrypt(LoginType))
            Return LoginType
        End If

    End Function

    ''' <summary>
    ''' On the first call (no stored value, so the default "FirstUse" comes back) it records today
    ''' as the start and a limit three months ahead under 利用可能期限, then returns the stored string.
    ''' </summary>
    Friend Function 利用開始日をレジストリから取得する() As String

        Dim 開始日 = GetSetting(MyApp, "Use", "Started_at", "FirstUse")
        If 開始日 = "FirstUse" Then
            Dim now = Today
            ' The explicit ja-JP culture keeps the "/" separator whatever the user's regional
            ' settings are, so later date parsing sees the same layout.
            Dim enc = AESEncrypt(now.ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP")))
            SaveSetting(MyApp, "Use", "Started_at", enc)
            SaveSetting(MyApp, "Use", "利用可能期限", AESEncrypt(Today.AddMonths(3).ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP"))))
            Return enc
        Else
            ' A stored value that is empty is replaced by a date five years back, so any one-year
            ' or twelve-month period measured from it has already elapsed.
            If String.IsNullOrEmpty(開始日) Then
                Dim [long] = Today.AddYears(-5)
                開始日 = AESEncrypt([long].ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP")))
                SaveSetting(MyApp, "Use", "Started_at", 開始日)
            End If
            開始日 = AESDecrypt(開始日)
            Return 開始日
        End If

    End Function

    ''' <summary>
    ''' Sends username, password and host name, each passed through Encrypt with a fixed prefix
    ''' length and seed, as a form post. pcidreset "1" is sent when the user chose to log out
    ''' another PC. Returns the raw response body, or "" after showing a message if anything throws.
    ''' </summary>
    Friend Function PostServer(objUsername As String, objPassword As String, pcidreset As String, Optional firstuse As String = Nothing) As String

        Dim username = Encrypt(objUsername, 5, 123456)
        Dim Password = Encrypt(objPassword, 10, 5465468)
        ' The machine's host name fills the pcid field that identifies this PC.
        Dim pcid = Encrypt(Dns.GetHostName(), 10, 678546)
        Dim postDataStr As String = "username=" & username & "&password=" & Password & "&pcid=" & pcid & "&pcidreset=" & pcidreset
        If Not String.IsNullOrEmpty(firstuse) Then
            postDataStr &= "&firstuse=" & firstuse
        End If
        Try
            Using webClient As New WebClient()

                ' ServicePointManager is process-wide, so this TLS 1.2 setting also applies to
                ' every later connection the program makes.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                Dim encode As Encoding = Encoding.GetEncoding("utf-8")
                webClient.Encoding = encode
                webClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                Dim resBody As String = webClient.UploadString(Url, postDataStr)
                Return resBody
            End Using

        Catch
            MsgBox("サーバとの通信に失敗しました")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns False for any tier except deactive. Para1 holds the first time checked today.
    ''' Example: Para1 at 09:00 today and now 09:31 gives True, because 09:00 plus 30 minutes has
    ''' passed.
    ''' </summary>
    Friend Function 利用可能時間をオーバーした() As Boolean

        If Not LoginStatus.Equals(deactive) Then
            Return False
        End If

        Dim para1 As String = GetSetting(MyApp, "Use", "Para1", "")
        Dim st As Date
        ' First run: it records now and allows use.
        If String.IsNullOrEmpty(para1) Then
            para1 = AESEncrypt(Now.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("ja-JP")))
            SaveSetting(MyApp, "Use", "Para1", para1)
            Return False
        End If

        Dim dec As String = AESDecrypt(para1)

        st = CDate(dec)

        ' A time from an earlier day is replaced with now, so the 30-minute window restarts each
        ' day. Within the same day the stored time is never moved forward.
        If st.Date < Now.Date Then
            para1 = AESEncrypt(Now.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("ja-JP")))
            SaveSetting(MyApp, "Use", "Para1", para1)
            Return False
        ElseIf Now > st.AddMinutes(一日の利用可能時間) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' AES-128 in CBC mode with PKCS7 padding. The text is encoded as UTF-16 (Encoding.Unicode), so
    ''' AESDecrypt must decode the same way. Any exception returns "".
    ''' </summary>
    Friend Function AESEncrypt(text As String) As String

        Try
            Using aes As New System.Security.Cryptography.AesCryptoServiceProvider
                aes.BlockSize = 128 '暗号化のブロックサイズ
                aes.KeySize = 128 '暗号化のキーサイズ
                aes.IV = System.Text.Encoding.UTF8.GetBytes(AesIV) '初期化ベクター
                aes.Key = System.Text.Encoding.UTF8.GetBytes(AesKey) '暗号化キー
                aes.Mode = System.Security.Cryptography.CipherMode.CBC '動作モード
                aes.Padding = System.Security.Cryptography.PaddingMode.PKCS7 'パディングモード

                'using節を抜けるとき .Dispose が自動的に呼ばれる
                Dim data As Byte() = System.Text.Encoding.Unicode.GetBytes(text)
                Using enc As System.Security.Cryptography.ICryptoTransform = aes.CreateEncryptor
                    Return System.Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
                End Using
            End Using
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Bad Base64, wrong padding or an empty input all end in the Catch and return "", which
    ''' callers treat as a missing value.
    ''' </summary>
    Friend Function AESDecrypt(text As String) As String

        Try
            Using aes As New System.Security.Cryptography.AesCryptoServiceProvider
                aes.BlockSize = 128 '暗号化のブロックサイズ
                aes.KeySize = 128 '暗号化のキーサイズ
                aes.IV = System.Text.Encoding.UTF8.GetBytes(AesIV) '初期化ベクター
                aes.Key = System.Text.Encoding.UTF8.GetBytes(AesKey) '暗号化キー
                aes.Mode = System.Security.Cryptography.CipherMode.CBC '動作モード
                aes.Padding = System.Security.Cryptography.PaddingMode.PKCS7 'パディングモード

                '暗号化された文字列をバイト配列へ変換
                Dim data As Byte() = System.Convert.FromBase64String(text)

                '複合して復号文字列を返す
                Using dec As System.Security.Cryptography.ICryptoTransform = aes.CreateDecryptor()

                    'バイト配列にして復号して文字列へ
                    Dim plain As Byte() = dec.TransformFinalBlock(data, 0, data.Length)
                    Return System.Text.Encoding.Unicode.GetString(plain)
                End Using
            End Using
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Puts length pseudo-random characters in front of a shifted copy of str. Random is seeded
    ''' with rnd, so the same seed always yields the same prefix. Each character is then lowered by
    ''' its 1-based position mod 3. Example: "abc" becomes "``c" ('a'-1, 'b'-2, 'c'-0).
    ''' </summary>
    Public Function Encrypt(str As String, length As Integer, rnd As Integer) As String
        '戻り値
        Dim ret As String

        If String.IsNullOrEmpty(str) Then
            Return ""
        End If
        'ランダムオブジェクト生成
        Dim rand As New Random(rnd)

        Dim randchars As New StringBuilder(length)
        Dim chars As String = "0123456789abcdefghijklmnopqrstuvwxyz"

        For index As Integer = 0 To length - 1
            randchars.Append(chars(rand.Next(chars.Length)))
        Next

        'シーザー暗号化
        If String.IsNullOrEmpty(str) Then
            Return ""
        End If

        'シーザー暗号化
        Dim str_s As String = ""
        Dim i As Integer

        For i = 1 To Len(str)
            str_s = str_s & Chr(Asc(Mid$(str, i, 1)) - (i Mod 3))
        Next i

        ret = randchars.ToString() & str_s

        Return ret
    End Function

    ''' <summary>
    ''' The inverse of Encrypt: drops additionallength leading characters and raises each remaining
    ''' character by its position mod 3, so "``c" becomes "abc" again. additionallength must match
    ''' Encrypt's length; a value larger than the string makes Right throw.
    ''' </summary>
    Public Function Decrypt(objstr As String, additionallength As Integer) As String
        Dim str As String = objstr
        '戻り値
        Dim ret As String

        If String.IsNullOrEmpty(str) Then
            Return ""
        End If
        'シーザー暗号を解除
        Dim str_s As String = Right(str, Len(str) - additionallength)

        ' Returns "" when the input is exactly the prefix length.
        If String.IsNullOrEmpty(str_s) Then
            Return ""
        End If
        'シーザー暗号を解除
        Dim str_c As String = ""
        Dim i As Integer

        For i = 1 To Len(str_s)
            str_c = str_c & Chr(Asc(Mid$(str_s, i, 1)) + (i Mod 3))
        Next i

        ret = str_c

        Return ret
    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it. LoginStatus is set from stored settings before the
    ''' server check finishes. The background check writes its result only to the settings, because
    ''' GetLoginStatus's return value is discarded here, so LoginStatus picks it up on a later call.
    ''' </summary>
    Friend Async Sub サーバ認証をする()

        Try
            Dim enc As String = GetSetting(MyApp, "Use", "Login")
            Dim dec As String = AESDecrypt(enc)

            ' A missing Login value decrypts to "" rather than rFalse, so the method carries on to
            ' the checks below.
            If dec = rFalse Then
                LoginStatus = deactive
                Exit Try
            End If

            Dim n = Now()
            Dim was As String = GetSetting(MyApp, "Use", "Started_at", "FirstUse")
            If was = "FirstUse" Then
                Dim enc1 As String = AESEncrypt(n.ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP")))
                SaveSetting(MyApp, "Use", "Started_at", enc1)
                SaveSetting(MyApp, "Use", "利用可能期限", AESEncrypt(n.AddMonths(3).ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP"))))
                LoginStatus = freeunregisterd
                Exit Try
            End If
            If String.IsNullOrEmpty(was) Then
                Dim [long] As Date = n.AddYears(-5)
                was = AESEncrypt([long].ToString("yyyy/MM/dd", CultureInfo.CreateSpecificCulture("ja-JP")))
                SaveSetting(MyApp, "Use", "Started_at", was)
            End If
            was = AESDecrypt(was)
            Dim started As Date = CDate(was)

            Dim objUsername As String = AESDecrypt(GetSetting(MyApp, "Use", "Username", ""))
            Dim objPassword As String = AESDecrypt(GetSetting(MyApp, "Use", "Password", ""))

            ' Example: started 5 months ago with no saved credentials, start plus 12 months is
            ' still ahead, so payv1. The five-years-back fallback always fails this test and falls
            ' to deactive.
            If started.AddMonths(無料月数) > n AndAlso String.IsNullOrEmpty(objUsername) AndAlso String.IsNullOrEmpty(objPassword) Then
                LoginStatus = payv1
                Exit Try
            End If

            If String.IsNullOrEmpty(objUsername) AndAlso String.IsNullOrEmpty(objPassword) Then
                LoginStatus = deactive
                Exit Try
            End If

            Dim login As String = AESDecrypt(GetSetting(MyApp, "Use", "Login", ""))
            If String.IsNullOrEmpty(login) Then
                LoginStatus = deactive
                Exit Try
            End If

            LoginStatus = AESDecrypt(GetSetting(MyApp, "Use", "Status", ""))
            ' PostServer runs on a thread-pool thread so the blocking upload does not hold the
            ' calling thread. With the silent flag True, a PC conflict shows no question. An empty
            ' reply clears only Login and leaves Status as stored.
            Await Task.WhenAll(Task.Run(Sub()

                                            Dim ret As String = PostServer(objUsername, objPassword, "0")
                                            If String.IsNullOrEmpty(ret) Then
                                                SaveSetting(MyApp, "Use", "Login", AESEncrypt(rFalse))
                                            Else
                                                GetLoginStatus(ret, objUsername, objPassword, True)
                                            End If

                                        End Sub)).ConfigureAwait(False)

        Catch
            ' Any exception, including a stored date that CDate cannot parse, leaves the session
            ' deactive.
            LoginStatus = deactive
        End Try

    End Sub

End Module
