' Start, open, switch and close, quit, licence status, assist on and off,
' run through the host as a user does.
Imports System.IO
Imports System.IO.Compression

Public Class StartTests

    ''' <summary>
    ''' Each test builds its own HostRun, and the assertions search the string that Run returns for
    ''' printed ribbon, dialog and hook lines.
    ''' </summary>
    <Fact>
    Public Sub StartShowsHomeGroupAndHidesAssistTabThenQuitsOnce()
        Dim h As New HostRun()
        Dim out = h.Run(h.Doc("plain.doc"))
        Assert.Contains("tab Tab1 (Calrolix) hidden", out)
        ' Contains matches the whole block, so the vbLf breaks and the indents must be exact: the
        ' group line, then the unchecked assist toggle, then the calrolix2 label.
        Assert.Contains("  group Group1 (Calrolix)" & vbLf & "    アシストボタン2 [ ] ""入力支援""" & vbLf & "    calrolix2 ""Melnolio""", out)
        Assert.Contains("Word quit 1 time(s)", out)
    End Sub

    <Fact>
    Public Sub AssistOnColoursAndIsFreeThenNextStartOpensWithAssistAsPro()
        Dim h As New HostRun()
        Dim doc = h.Doc("spec.doc")
        ' The first run turns assist on with a click: the label reads "free" and no 背景色ボタン line is
        ' printed.
        Dim first = h.Run(doc, "click=アシストボタン2")
        Assert.Contains("アシストボタン2 [x] ""入力支援""" & vbLf & "    calrolix2 ""free""", first)
        Assert.DoesNotContain("    背景色ボタン", first)
        Assert.Contains("== hooks == keyboard 1, mouse 1", first)
        Assert.Contains("color=wdColorPaleBlue", first)
        ' The same HostRun is reused, so the second run starts from the state the first left.
        ' "print" before "close" yields two hooks sections, and LastIndexOf below picks the one
        ' printed after closing.
        Dim second = h.Run(doc, "print", "close")
        Assert.Contains("アシストボタン2 [x] ""入力支援""" & vbLf & "    calrolix2 ""PRO""", second)
        Assert.Contains("    背景色ボタン ""背景の色""", second)
        Assert.Contains("color=wdColorPaleBlue", second)
        ' Closing the last document, that assist was started for on opening, releases the hooks.
        Assert.StartsWith("== hooks == keyboard 0, mouse 0", second.Substring(second.LastIndexOf("== hooks ==")))
    End Sub

    <Fact>
    Public Sub OtherDocumentsOpenWithAssistOffAndClosingMovesTrackingBack()
        Dim h As New HostRun()
        Dim spec = h.Doc("spec.doc")
        h.Run(spec, "click=アシストボタン2")
        Dim out = h.Run(spec, "open=" & h.Doc("plain.doc"), "print", "close")
        ' parts(0) is the text before the first printed ribbon. parts(1) is the first ribbon, with
        ' the Calrolix tab and group hidden. parts(2) is the next one, where the Calrolix tab
        ' shows PatentBooth and spec.doc is active again.
        Dim parts = out.Split({"== ribbon =="}, StringSplitOptions.None)
        Assert.Contains("tab Tab1 (Calrolix) hidden" & vbLf & "tab Tab2 (TabHome)" & vbLf & "  group Group1 (Calrolix) hidden", parts(1))
        Assert.Contains("tab Tab1 (Calrolix)" & vbLf & "  group PatentBooth", parts(2))
        Assert.Contains("spec.doc (active)", parts(2))
    End Sub

    <Fact>
    Public Sub SwitchingBackToADocumentActsOnItsSelection()
        Dim h As New HostRun()
        ' Two specifications without 【書類名】 lines, each with assist on from its own start.
        Dim text = String.Join(vbLf, File.ReadAllLines(h.Doc("spec.doc")).Where(Function(l) Not l.StartsWith("【書類名】"))) & vbLf
        Dim a = Path.Combine(h.Work, "a.doc"), b = Path.Combine(h.Work, "b.doc")
        File.WriteAllText(a, text)
        File.WriteAllText(b, text.Replace("搬送装置", "処理装置"))
        h.Run(a, "click=アシストボタン2")
        h.Run(b, "click=アシストボタン2")
        ' b is opened, the user goes to a and back to b, and inserts the sign table there.
        Dim out = h.Run(a, "open=" & b, "open=" & a, "open=" & b, "click-at=0", "click=符号一覧ボタン")
        Dim docB = out.Substring(out.LastIndexOf("-- " & b & " (active)"))
        ' The slice runs from the last "-- a" header up to the last "-- b" header, so a's block
        ' must be printed before b's.
        Dim docA = out.Substring(out.LastIndexOf("-- " & a), out.LastIndexOf("-- " & b) - out.LastIndexOf("-- " & a))
        ' vbCr is stripped because the expected entry is written with vbLf alone.
        Assert.Contains("  １･･･処理装置" & vbLf, docB.Replace(vbCr, ""))
        Assert.DoesNotContain("･･･", docA)
    End Sub

    <Fact>
    Public Sub DocumentOpenedLaterStartsWithAssistOn()
        Dim h As New HostRun()
        Dim spec = h.Doc("spec.doc")
        h.Run(spec, "click=アシストボタン2")
        ' spec.doc is opened from a plain.doc start and still comes up with assist on, hooked and
        ' coloured.
        Dim out = h.Run(h.Doc("plain.doc"), "open=" & spec)
        Assert.Contains("アシストボタン2 [x]", out)
        Assert.Contains("== hooks == keyboard 1, mouse 1", out)
        Assert.Contains("spec.doc (active)", out)
        Assert.Contains("color=wdColorPaleBlue", out)
    End Sub

    <Fact>
    Public Sub QuitWithTwoDocumentsReleasesTheHooks()
        Dim h As New HostRun()
        Dim spec = h.Doc("spec.doc")
        h.Run(spec, "click=アシストボタン2")
        Dim out = h.Run(spec, "open=" & h.Doc("plain.doc"))
        Assert.Contains("== hooks == keyboard 1, mouse 1", out)
        ' Both hooks must be released when quitting with two documents open.
        Assert.Contains("Word quit 1 time(s), hooks left: keyboard 0, mouse 0", out)
    End Sub

    <Fact>
    Public Sub DocumentWithoutHeadingAsksAndNoKeepsAssistOff()
        Dim h As New HostRun()
        ' A document without a heading raises the question, and "answer=No" replies to it.
        Dim out = h.Run(h.Doc("plain.doc"), "click=アシストボタン2", "answer=No")
        Assert.Contains("[dialog] 入力支援: 入力支援を開始しますか？", out)
        Assert.Contains("アシストボタン2 [ ]", out)
        Assert.Contains("tab Tab1 (Calrolix) hidden", out)
        Assert.Contains("== hooks == keyboard 0, mouse 0", out)
        ' A Yes reply on a later run installs both hooks.
        out = h.Run(h.Doc("plain.doc"), "click=アシストボタン2", "answer=Yes")
        Assert.Contains("== hooks == keyboard 1, mouse 1", out)
    End Sub

    <Fact>
    Public Sub DocumentWithTableIsRefused()
        Dim h As New HostRun()
        Dim docx = Path.Combine(h.Work, "table.docx")
        ' The .docx is built with a single entry, word/document.xml, holding a 【書類名】 paragraph and
        ' a one-cell table.
        Using zip = ZipFile.Open(docx, ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("word/document.xml").Open())
                w.Write("<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" &
                        "<w:p><w:r><w:t>【書類名】明細書</w:t></w:r></w:p><w:tbl><w:tr><w:tc><w:p><w:r><w:t>表</w:t></w:r></w:p></w:tc></w:tr></w:tbl></w:body></w:document>")
            End Using
        End Using
        Dim out = h.Run(docx, "click=アシストボタン2")
        ' The refusal appears as a dialog, leaving the tab hidden and no hooks installed.
        Assert.Contains("[dialog]", out)
        Assert.Contains("tab Tab1 (Calrolix) hidden", out)
        Assert.Contains("== hooks == keyboard 0, mouse 0", out)
    End Sub

End Class
