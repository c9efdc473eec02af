' Jobs 1-5 and 8: start, open, switch and close, quit, licence status, assist on and off,
' run through the host as a user does.
Public Class StartTests

    <Fact>
    Public Sub StartShowsHomeGroupAndHidesAssistTab()
        Dim h As New HostRun()
        Dim out = h.Run(h.Doc("plain.doc"))
        Assert.Contains("tab Tab1 (Calrolix) hidden", out)
        Assert.Contains("  group Group1 (Calrolix)" & vbLf & "    アシストボタン2 [ ] ""入力支援""" & vbLf & "    calrolix2 ""Melnolio""", out)
        Assert.Contains("Word quit 1 time(s)", out)
    End Sub

End Class
