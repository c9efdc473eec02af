' The tests' own start: the host with one more action, behind=NAME, that raises the Click of a
' ribbon control although the licence layout hides it, as a test that begins behind the licence
' check does. The layout is left as it is; the start command has no such action.
Imports Microsoft.Office.Tools.Ribbon

Public Module BehindTheCheck

    <STAThread>
    Public Function Main(args As String()) As Integer
        WordHost.Host.ExtraActions("behind") =
            Sub(name)
                Dim c = WordHost.Host.AllRibbonControls().First(Function(x) x.ctl.Name = name).ctl
                If TypeOf c Is RibbonToggleButton Then DirectCast(c, RibbonToggleButton).PerformClick() Else DirectCast(c, RibbonButton).PerformClick()
            End Sub
        Return WordHost.Host.Main(args)
    End Function

End Module
