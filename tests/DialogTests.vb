' The account dialog (Calrolix) and the colour settings, run through the host as a user does.
Public Class DialogTests

    ''' <summary>
    ''' Cuts one ribbon dump down to the text from "  group PatentBooth" to the next "tab Tab2"; if
    ''' either marker is missing, IndexOf gives -1 and Substring throws.
    ''' </summary>
    Private Shared Function PatentBooth(out As String) As String
        Dim i = out.IndexOf("  group PatentBooth")
        Return out.Substring(i, out.IndexOf("tab Tab2", i) - i)
    End Function

    <Fact>
    Public Sub LoginAsksForIdAndPasswordAndRefusedLoginUnlocksNothing()
        Dim h As New HostRun()
        Dim out = h.Run(h.Doc("spec.doc"), "click=アシストボタン2", "print", "click=calrolix2", "form-click=ログインボタン",
                        "form-text=ユーザ入力=user@example.com", "form-click=ログインボタン", "form-text=パスワード入力=pw",
                        "form-click=ログインボタン", "form-click=閉じるボタン")
        Assert.Contains("ログインしていません", out)
        Assert.Matches("メールアドレス（ユーザID）を入力してください[\s\S]*パスワード入力を入力してください[\s\S]*" &
                       "サーバとの通信に失敗しました[\s\S]*ログインできませんでした", out)
        ' Splitting on the "== ribbon ==" marker leaves parts(1) as the dump from "print" before
        ' any login and parts(2) as the later one, so equal PatentBooth groups show the refused
        ' logins unlocked nothing.
        Dim parts = out.Split({"== ribbon =="}, StringSplitOptions.None)
        Assert.Equal(PatentBooth(parts(1)), PatentBooth(parts(2)))
        Assert.Contains("calrolix2 ""LogOut""", parts(2))
        Assert.DoesNotContain("PRO", parts(2))
    End Sub

    <Fact>
    Public Sub ChosenColourIsSavedRecoloursAndIsReadBackNextStart()
        Dim h As New HostRun()
        Dim doc = h.Doc("spec.doc")
        Dim out = h.Run(doc, "click=アシストボタン2", "click=calrolix2", "form-click=ColorSettings", "form-text=ListBox1=数字",
                        "form-click=適用色ボタン", "color=FF0000", "answer=OK", "form-click=終了", "form-click=閉じるボタン")
        Assert.Contains("[29-33) color=wdColorRed", out)
        Assert.DoesNotContain("wdColorPaleBlue", out)
        ' A second run of the same HostRun shares its HOME, so the saved colour is read back with
        ' no actions.
        Assert.Contains("[29-33) color=wdColorRed", h.Run(doc))
    End Sub

End Class
