' Typing assist and mark mode, through the host's keyboard and mouse with
' assist on. A click in the document comes first: it records the Word window (ActiveWindowHandle).
' The specification has no 【書類名】 lines (with them the add-in finds no specification range).
Imports System.IO
Imports System.Text.RegularExpressions

Public Class TypingTests

    Private Const Spec As String =
        "【発明の名称】搬送装置" & vbLf & "【技術分野】" & vbLf & "【０００１】" & vbLf & "本発明は、物品を搬送する搬送装置に関する。" & vbLf &
        "【図面の簡単な説明】" & vbLf & "【０００２】" & vbLf & "　　【図1】搬送装置の斜視図である。" & vbLf &
        "【発明を実施するための形態】" & vbLf & "【０００３】" & vbLf &
        "搬送装置1は、本体10と、駆動モータ20と、駆動ローラ40と、ベルト30とを備える。駆動モータ20は、" & vbLf & "駆動ローラ40を回す。" & vbLf &
        "【符号の説明】" & vbLf & "【０００４】" & vbLf & "1　搬送装置" & vbLf & "10　本体" & vbLf & "20　駆動モータ" & vbLf & "30　ベルト" & vbLf & "40　駆動ローラ" & vbLf &
        "【特許請求の範囲】" & vbLf & "【請求項１】" & vbLf & "本体と、前記本体に設けられた駆動モータとを備える搬送装置。" & vbLf &
        "【要約】" & vbLf & "【課題】物品を確実に搬送する。"
    ' Positions in Spec: the end of "駆動ローラ40を回す" (before 。), the first 駆動モータ20, the claim.
    Private Const 回す As Integer = 169, モータ As Integer = 122, 請求項 As Integer = 241

    Private Shared Function Doc(h As HostRun, Optional text As String = Spec) As String
        Dim p = Path.Combine(h.Work, "spec.doc")
        File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>Runs the host with assist turned on first.</summary>
    Private Shared Function Assist(h As HostRun, doc As String, ParamArray actions As String()) As String
        Return h.Run(doc, {"click=アシストボタン2"}.Concat(actions).ToArray())
    End Function

    ''' <summary>A later start (PRO layout, assist on again for the document), then the actions.</summary>
    Private Shared Function Pro(h As HostRun, doc As String, ParamArray actions As String()) As String
        Assist(h, doc)
        Return h.Run(doc, actions)
    End Function

    ''' <summary>The document's text (paragraphs joined by vbCr) in the last printed state.</summary>
    Private Shared Function Text(out As String) As String
        Dim state = out.Substring(out.LastIndexOf("== documents =="))
        Return String.Join(vbCr, state.Split(ChrW(10)).Where(Function(l) l.StartsWith("  ") AndAlso Not l.StartsWith("    [")).Select(Function(l) l.Substring(2)))
    End Function

    Private Shared Function Line(out As String, para As String) As Boolean
        Return (vbCr & Text(out) & vbCr).Contains(vbCr & para & vbCr)
    End Function

    ''' <summary>The formatting of the first character of what in the last printed state.</summary>
    Private Shared Function At(out As String, what As String) As String
        Return At(out, Text(out).IndexOf(what))
    End Function

    ''' <summary>The formatting of the character at pos in the last printed state.</summary>
    Private Shared Function At(out As String, pos As Integer) As String
        Dim state = out.Substring(out.LastIndexOf("== documents =="))
        For Each m As Match In Regex.Matches(state, "\[(\d+)-(\d+)\) ([^\n]*)")
            If CInt(m.Groups(1).Value) <= pos AndAlso pos < CInt(m.Groups(2).Value) Then Return m.Groups(3).Value
        Next
        Return ""
    End Function

    ' A name gets its sign, a sign its name; several candidates open the pick list, where
    ' arrows and Enter choose and Escape cancels; a key typed while the list is open closes it and
    ' is replayed once.
    <Theory>
    <InlineData("type=本体", "本体10")>
    <InlineData("type=20", "駆動モータ20")>
    <InlineData("type=駆動|key=Down|key=Enter", "駆動モータ20")>
    <InlineData("type=1|key=Down|key=Enter", "本体10")>
    <InlineData("type=1|key=Escape", "1")>
    <InlineData("type=1|type=x", "1x")>
    Public Sub SignAndNameCompletion(actions As String, typed As String)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), {"click-at=" & 回す}.Concat(actions.Split("|"c)).ToArray())
        Assert.True(Line(out, "駆動ローラ40を回す" & typed & "。"), out)
        Assert.Equal(actions.Contains("Enter") OrElse actions.Contains("Escape") OrElse actions.Contains("x"), out.Contains("[dialog] 決定=ENTER, 解除=ESC"))
    End Sub

    ' The list offers the candidates with the nearest one first and chosen.
    <Theory>
    <InlineData("type=駆動", "*駆動ローラ40 | 駆動モータ20")>
    <InlineData("type=1", "*搬送装置1 | 本体10")>
    Public Sub PickList(actions As String, items As String)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), "click-at=" & 回す, actions, "key=Escape")
        Assert.Contains("[dialog] 決定=ENTER, 解除=ESC: " & items & vbLf, out)
    End Sub

    ' A sign deleted from the text leaves the name's register entry with the signs still there,
    ' however they are written: 2 goes and 12 stays; 3 goes and 2 stays.
    <Theory>
    <InlineData("ノズル2と、ノズル12と", 4, "ノズル12")>
    <InlineData("ノズル2と、ノズル3と", 10, "ノズル2")>
    Public Sub DeletedSignLeavesTheOthers(nozzles As String, deleteAt As Integer, typed As String)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h, Spec.Replace("回す。", "回す。" & nozzles & "を備える。")), "click-at=" & 回す + deleteAt + 1, "key=Back", "key=Right", "click-at=" & 回す, "type=ノズル", "key=Escape")
        Assert.True(Text(out).Contains("駆動ローラ40を回す" & typed & "。"), out)
    End Sub

    ' 【 on a new line after a heading gives the next heading; an opening bracket gets its
    ' partner; a figure description goes on with the next figure; a document name at the start.
    <Theory>
    <InlineData("click-at=18|key=Enter|type=【", "【技術分野】|【背景技術】|　|【０００１】")>
    <InlineData("click-at=169|type=（|type=図示略", "駆動ローラ40を回す（図示略）。")>
    <InlineData("click-at=84|key=Enter", "斜視図である。|　　【図２】|【発明を")>
    Public Sub HeadingsAndBrackets(actions As String, expected As String)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), actions.Split("|"c))
        Assert.True(Text(out).Contains(expected.Replace("|", vbCr)), out)
    End Sub

    <Fact>
    Public Sub DocumentNameAtTheStart()
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h, vbLf), "click-at=0", "type=特許願", "key=Enter")
        Assert.True(Line(out, "【書類名】特許願"), out)
    End Sub

    ' 【非特許文献】 chosen after 【背景技術】 is followed by its first numbered entry.
    <Fact>
    Public Sub NonPatentLiteratureAfterBackgroundArt()
        Dim h As New HostRun()
        Dim file = Doc(h, Spec.Replace("【図面の簡単な説明】", "【背景技術】" & vbLf & "　従来の搬送装置がある。" & vbLf & "【図面の簡単な説明】"))
        Dim out = Assist(h, file, "click-at=68", "key=Enter", "type=【", "key=Down", "key=Down", "key=Down", "key=Down", "key=Enter")
        Assert.True(Text(out).Contains(vbCr & "【先行技術文献】" & vbCr & "　【非特許文献】" & vbCr & "　　【非特許文献１】" & vbCr & "【図面"), out)
    End Sub

    ' Outside the specification and the abstract (the sample's description, as the add-in
    ' finds no specification range in a document with 【書類名】 lines) an opening bracket typed in
    ' the middle of a line gets its own partner.
    <Fact>
    Public Sub BracketOutsideTheSpecification()
        Dim h As New HostRun()
        Dim out = Assist(h, h.Doc("spec.doc"), "click-at=90", "type=（", "type=図示略")
        Assert.Contains("本体１０（図示略）と、", Text(out))
    End Sub

    ' What is typed is coloured when the paragraph ends: a name without a sign as a warning,
    ' a name with its sign as a keyword.
    <Fact>
    Public Sub ColouringWhileTyping()
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), "click-at=170", "type=ローラは、ベルト", "type=を支持する。", "key=Enter")
        Assert.True(Line(out, "駆動ローラ40を回す。ローラは、ベルト30を支持する。"), out)
        Assert.Contains("color=wdColorRose", At(out, "ベルト30を支持"))
        Assert.Contains("color=wdColorPaleBlue", At(out, "30を支持"))
    End Sub

    ' Typing in the claims checks antecedents: 前記 without a basis gets the error colour,
    ' with one the keyword colour; outside the claims no claim colours.
    <Theory>
    <InlineData(260, "前記ローラ", "wdColorAqua")>
    <InlineData(260, "前記本体", "wdColorLightYellow")>
    <InlineData(回す, "前記ローラ", "")>
    Public Sub ClaimAssist(pos As Integer, term As String, colour As String)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), "click-at=" & pos, "type=と、" & term)
        Assert.Contains("と、" & term, Text(out))
        Dim found = At(out, Text(out).IndexOf("と、" & term) + 4)
        If colour = "" Then
            Assert.DoesNotContain("wdColorAqua", found)
            Assert.DoesNotContain("wdColorLightYellow", found)
        Else
            Assert.Contains("color=" & colour, found)
        End If
    End Sub

    ' Claim 1's subject (its tail), named again without 前記 in a claim citing it, is no error.
    <Fact>
    Public Sub ClaimAssistSubjectOfClaim1()
        Dim h As New HostRun()
        Dim claims = Spec.Replace("備える搬送装置。" & vbLf, "備える搬送装置。" & vbLf & "【請求項２】" & vbLf &
                                  "請求項１に記載の搬送装置において、前記駆動モータは、下部に設けられる搬送装置。" & vbLf)
        Dim out = Assist(h, Doc(h, claims), "click-at=304", "type=搬送装置の")
        Assert.Contains("color=wdColorLightYellow", At(out, "搬送装置の下部"))
    End Sub

    ' A deletion in the claims is checked when the caret leaves by an arrow (the basis of
    ' 前記本体 deleted: error colour); copy, paste (recoloured), cut through the keyboard hook.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub DeleteThenArrow(arrow As Boolean)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), {"click-at=" & 請求項 + 2, "key=Back", "key=Back"}.Concat(If(arrow, {"key=Right"}, {})).ToArray())
        Assert.True(Line(out, "と、前記本体に設けられた駆動モータとを備える搬送装置。"), out)
        Assert.Contains(If(arrow, "color=wdColorAqua", "color=wdColorLightYellow"), At(out, "本体に設け"))
    End Sub

    <Fact>
    Public Sub CopyPasteAndCut()
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), "select=" & モータ - 2 & "-" & モータ + 5, "key=Ctrl+C", "click-at=" & 回す, "key=Ctrl+V")
        Assert.True(Line(out, "駆動ローラ40を回す駆動モータ20。"), out)
        Assert.Contains("color=wdColorRose", At(out, "駆動モータ20。"))
        Assert.Contains("color=wdColorPaleBlue", At(out, "20。"))
        out = Assist(h, Doc(h), "select=" & モータ - 2 & "-" & モータ + 5, "key=Ctrl+X")
        Assert.True(Line(out, "搬送装置1は、本体10と、と、駆動ローラ40と、ベルト30とを備える。駆動モータ20は、"), out)
    End Sub

    ' With 前記削除 on, 前記 typed in the embodiments goes when the sentence ends; off, or in
    ' the claims, it stays.
    <Theory>
    <InlineData(True, 回す + 1, "駆動ローラ40を回す。本体は、ベルトを支持する。")>
    <InlineData(False, 回す + 1, "駆動ローラ40を回す。前記本体は、前記ベルトを支持する。")>
    <InlineData(True, 270, "本体と、前記本体に設けられた駆動モータとを備える搬送装置。前記本体は、前記ベルトを支持する。")>
    Public Sub RemoveZenki(toggle As Boolean, pos As Integer, expected As String)
        Dim h As New HostRun()
        Dim out = Pro(h, Doc(h), If(toggle, {"click=前記削除ボタン"}, {}).Concat({"click-at=" & pos, "type=前記本体は、前記ベルトを支持する。", "key=Enter"}).ToArray())
        Assert.True(out.Contains(expected), out)
    End Sub

    ' A new paragraph: indenting it keeps its range, so 上記 and 該 at its start go too.
    <Fact>
    Public Sub RemoveZenkiAtNewParagraphStart()
        Dim h As New HostRun()
        Dim out = Pro(h, Doc(h), "click=前記削除ボタン", "click-at=" & 回す + 1, "key=Enter", "type=上記本体は、該ベルトを支持する。", "key=Enter")
        Assert.True(Line(out, "　本体は、ベルトを支持する。"), out)
        Assert.Contains("color=", At(out, "本体は、ベルトを"))
    End Sub

    ' 該 goes, but not from the word 該当.
    <Fact>
    Public Sub RemoveZenkiKeepsGaitou()
        Dim h As New HostRun()
        Dim out = Pro(h, Doc(h), "click=前記削除ボタン", "click-at=" & 回す + 1, "type=該本体は、該当するベルトを支持する。", "key=Enter")
        Assert.True(out.Contains("駆動ローラ40を回す。本体は、該当するベルトを支持する。"), out)
    End Sub

    ' 文連結 turned on with a selection joins its lines; while on, Enter after a sentence
    ' joins the sentence broken over lines.
    <Theory>
    <InlineData("select=149-171|click=文連結ボタン")>
    <InlineData("click=文連結ボタン|click-at=170|key=Enter")>
    Public Sub JoinSentences(actions As String)
        Dim h As New HostRun()
        Dim out = Pro(h, Doc(h), actions.Split("|"c))
        Assert.Contains("文連結ボタン [x]", out)
        Assert.Contains("駆動モータ20は、駆動ローラ40を回す。", out)
    End Sub

    ' A click on a keyword shades its occurrences and shows the count; a click elsewhere
    ' ends it.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub MagicSelect(clickElsewhere As Boolean)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), {"click-at=" & モータ}.Concat(If(clickElsewhere, {"click-at=30"}, {})).ToArray())
        Assert.Equal(Not clickElsewhere, out.Contains("form Form件数: 1 / 2 駆動モータ20"))
        Assert.Equal(If(clickElsewhere, 0, 4), Regex.Matches(out, "shading=wdColorDarkRed").Count)
    End Sub

    ' A keyword at the very start of the text is taken whole too.
    <Fact>
    Public Sub MagicSelectAtTheStart()
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h, "駆動モータ20は、ベルト30を回す。" & vbLf & Spec), "click-at=2")
        Assert.Contains("form Form件数: 1 / 3 駆動モータ20", out)
    End Sub

    ' A double-click (or Alt+Shift+R) on a keyword frames its occurrences; an edit of it
    ' changes every occurrence; leaving the range ends the mode and takes the frames off, also by a
    ' click at the start of a paragraph, which stays as it is. A character typed over itself leaves
    ' the mode on, in a later run too.
    <Theory>
    <InlineData("dblclick-at=122|print", "駆動モータ20", 2)>
    <InlineData("click-at=122|key=Shift+Alt+R|print", "駆動モータ20", 2)>
    <InlineData("dblclick-at=122|key=Back|type=5|click-at=30", "駆5モータ20", 0)>
    <InlineData("dblclick-at=122|click-at=30", "駆動モータ20", 0)>
    <InlineData("dblclick-at=122|click-at=159", "駆動モータ20", 0)>
    <InlineData("dblclick-at=122|select=121-122|type=動|click-at=30|dblclick-at=122|select=121-122|type=動|print", "駆動モータ20", 2)>
    Public Sub MagicReplace(actions As String, term As String, frames As Integer)
        Dim h As New HostRun()
        Dim out = Assist(h, Doc(h), actions.Split("|"c))
        Assert.True(Line(out, "搬送装置1は、本体10と、" & term & "と、駆動ローラ40と、ベルト30とを備える。" & term & "は、"), out)
        Assert.Equal(frames, Regex.Matches(out.Substring(out.LastIndexOf("== documents ==")), "border=wdLineStyleSingle").Count)
    End Sub

    ' An occurrence near the start of the text, after an indent, is framed too.
    <Fact>
    Public Sub MagicReplaceNearTheStart()
        Dim h As New HostRun()
        Dim first = "　　駆動モータ20は、ベルト30を回す。"
        Dim out = Assist(h, Doc(h, first & vbLf & Spec), "dblclick-at=" & モータ + first.Length + 1, "print")
        Assert.Equal(3, Regex.Matches(out.Substring(out.LastIndexOf("== documents ==")), "border=wdLineStyleSingle").Count)
    End Sub

End Class
