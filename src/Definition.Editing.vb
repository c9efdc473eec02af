' Editing commands for the active Word document, all working through the shared objApp, objDoc and
' objSelect objects. The commands cover page-number and file-name headers and footers, an
' underlined copy in which tracked revisions become plain underlines, colour-based keyword
' stepping, a hook that gathers caret state before sign completion, and cycling the conjunctions
' 及び/又は with their commas at the caret. Most commands set IgnoreWindowselectchange before touching
' the selection and clear it at the end. They also wrap their work in StartProc/EndProc or
' ScreenUpdatingToFalse/ScreenUpdatingToTrue. The character-class functions test single UTF-16
' code units against fixed Unicode ranges.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core
Imports System.Reflection

Partial Friend Module Definition

    ''' <summary>
    ''' Empties every header and footer in every section. It then writes a centred "page/total"
    ''' pair, such as "3/10", into the current page footer and the bare file name, left-aligned,
    ''' into the current page header. Under On Error Resume Next a failing step is skipped and the
    ''' following ones still run, so the flag is cleared at the end even after an error.
    ''' </summary>
    Friend Sub SetHeaderFooter()
        IgnoreWindowselectchange = True
        On Error Resume Next
        StartProc(True, True, False, True)
        Dim strDocumentname As String

        Dim docWindow As Word.Window = objDoc.ActiveWindow
        ' Headers and Footers each hold the primary, first-page and even-page stories, so all
        ' three kinds are cleared before anything new is written.
        For Each objSection As Word.Section In objDoc.Sections
            For Each objHeaderFooter As Word.HeaderFooter In objSection.Headers
                objHeaderFooter.Range.Delete(System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            Next
            For Each objHeaderFooter As Word.HeaderFooter In objSection.Footers
                objHeaderFooter.Range.Delete(System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            Next
        Next

        ' Word moves into headers and footers only in print view, so that view is set first.
        docWindow.View.Type = Word.WdViewType.wdPrintView
        ' Every objSelect edit below lands in whichever story SeekView last selected, so each
        ' block of text is preceded by its own SeekView change.
        objApp.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageFooter

        objSelect.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter
        ' The PAGE field goes in at the selection, "/" is typed after it, and NUMPAGES is added as
        ' an empty-type field whose code is given as text, so the footer reads current page,
        ' slash, total pages.
        objSelect.Fields.Add(objSelect.Range, WdFieldType.wdFieldPage, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
        objSelect.TypeText("/")
        objSelect.Fields.Add(objSelect.Range, WdFieldType.wdFieldEmpty, "NUMPAGES ", True)
        objApp.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
        strDocumentname = objDoc.FullName
        ' This keeps the text between the last "\" and the first "." after it in the full path. For
        ' example, "C:\work\draft.docx" gives last "\" = 8 and first "." after it = 14, so Mid(…,
        ' 9, 5) = "draft"; a dot in a folder name is passed over. An unsaved document with no "\"
        ' keeps FullName as it is.
        If InStr(strDocumentname, "\") > 0 Then
            strDocumentname = Mid(strDocumentname, InStrRev(strDocumentname, "\") + 1, InStr(InStrRev(strDocumentname, "\"), strDocumentname, ".") - InStrRev(strDocumentname, "\") - 1)
        End If
        objApp.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        objSelect.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphLeft
        ' Assigning Text replaces whatever the selection covers; the headers were emptied above,
        ' so the header ends up holding only the name.
        objSelect.Text = strDocumentname
        objApp.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
        EndProc(True, True, True)
        IgnoreWindowselectchange = False
    End Sub

    ''' <summary>
    ''' Shows the original document in the left half of the screen and a new document in the right
    ''' half, then copies the main text story into the new one. In the copy, tracked insertions
    ''' become underlined text and tracked deletions are removed with their neighbouring characters
    ''' underlined. Any other revision is accepted as it stands. Underlines on claim headings and
    ''' four-digit paragraph numbers are then removed, so only changed text stays marked.
    ''' </summary>
    Friend Sub MakeUnderLine()

        StartProc(True, True, False, True)


        Dim orgdoc As Document = objDoc

        objApp.ActiveWindow.WindowState = Word.WdWindowState.wdWindowStateMaximize
        ' Each window gets half the application width less a margin: a width of 1210 gives width1
        ' = 600, so the windows sit at x = 0 and x = 600.
        Dim width1 As Integer = (objApp.Width - 10) / 2
        Dim height As Integer = objApp.Height - 10
        MakeWindow(0, 0, width1, height, False)
        Dim tempdoc As Document = objApp.Documents.Add()
        tempdoc.Activate()
        Dim tempwin As Window = objApp.ActiveWindow
        MakeWindow(width1, 0, width1, height, False)
        orgdoc.TrackRevisions = False
        orgdoc.StoryRanges(WdStoryType.wdMainTextStory).Copy()
        ' Tracking is off in the copy, so the paste itself is not recorded as one large insertion.
        ' The revisions carried over from the original are what the loop below converts.
        tempdoc.TrackRevisions = False
        tempdoc.Range(0, 0).Paste()
        tempdoc.Range(0, 0).Select()
        Dim r As Microsoft.Office.Interop.Word.Range

        ' The revisions are listed first: accepting one changes the live collection.
        For Each obj校閲 As Revision In tempdoc.Revisions.Cast(Of Revision)().ToList()
            r = obj校閲.Range
            Select Case obj校閲.Type
                ' The text is underlined first and then accepted, so the inserted text stays in
                ' the copy carrying the underline.
                Case WdRevisionType.wdRevisionInsert
                    r.Font.Underline = WdUnderline.wdUnderlineSingle
                    r.Revisions.AcceptAll()
                ' Accepting a deletion removes its text, and the underline put on that text goes
                ' with it. Example: "abXcd" with X deleted spans 2–3; it widens to 1–4, "bXc" is
                ' underlined, and after acceptance "bc" stays underlined.
                Case WdRevisionType.wdRevisionDelete
                    ' If the deletion starts the copy or the character before it is not underlined,
                    ' and no revision follows, the range is widened by one character on each side.
                    ' After the deleted text is accepted away, the neighbouring characters are left
                    ' underlined to mark where the deletion was.
                    If (r.Start = 0 OrElse tempdoc.Range(r.Start - 1, r.Start).Font.Underline = WdUnderline.wdUnderlineNone) _
                            And tempdoc.Range(r.End, r.End + 1).Revisions.Count = 0 Then
                        r.MoveStart(WdUnits.wdCharacter, -1)
                        r.MoveEnd(WdUnits.wdCharacter, 1)
                    End If
                    r.Font.Underline = WdUnderline.wdUnderlineSingle
                    r.Revisions.AcceptAll()
                Case Else
                    r.Revisions.AcceptAll()
            End Select
            r = Nothing
        Next
        ' The patterns use Word wildcards: "*" matches any run of characters, and each bracket
        ' accepts a full- or half-width digit, so both "【請求項３】" and "【０００５】" lose their underline.
        RemoveUnderline(tempdoc, "【請求項*】")
        RemoveUnderline(tempdoc, "【[０-９0-9][０-９0-9][０-９0-9][０-９0-9]】")
        tempdoc.Activate()
        objDoc.Range(0, 0).Select()
        ' The tracking and show-revisions settings come from trackRevision and showRevision rather
        ' than from values read in this method.
        objDoc.TrackRevisions = trackRevision
        objDoc.ShowRevisions = showRevision
        tempwin.WindowState = Word.WdWindowState.wdWindowStateMinimize
        objApp.ScreenUpdating = True
        tempwin.WindowState = Word.WdWindowState.wdWindowStateNormal
        tempwin.Activate()
        orgdoc.Activate()
        EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' Runs one wildcard Replace All that matches only underlined text fitting the pattern and sets
    ''' the underline of each match to none. Starting at 0 with wdFindContinue covers the whole
    ''' document. The arguments are ByRef but are never reassigned, and a missing document raises
    ''' ArgumentNullException before any search is set up.
    ''' </summary>
    Private Sub RemoveUnderline(ByRef oRange As Word.Document, ByRef text As String)

        If oRange Is Nothing Then
            Throw New ArgumentNullException("oRange")
        End If

        With oRange.Range(0, 0).Find
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = text
            .Font.Underline = WdUnderline.wdUnderlineSingle
            .Replacement.Font.Underline = WdUnderline.wdUnderlineNone
            .Forward = True
            .Wrap = WdFindWrap.wdFindContinue
            .MatchFuzzy = False
            .MatchWildcards = True
            .Execute(Replace:=WdReplace.wdReplaceAll)
        End With
        ClearReplace()
    End Sub


    ''' <summary>
    ''' Moves the selection back to the previous EmbError-coloured run. When the character just
    ''' before the caret already has that colour, the caret is inside or right after a keyword, so
    ''' SelectPreviousColor is called twice to step past it. After the move, if the character just
    ''' before the selection is EmbNumeric-coloured, the search runs once more from the selection
    ''' start. The caret is left collapsed at the end of the result, and that offset is kept in
    ''' 選択位置.
    ''' </summary>
    Friend Sub BackwardKeyword()

        On Error Resume Next
        IgnoreWindowselectchange = True
        ScreenUpdatingToFalse()


        With objSelect
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            If objDoc.Range(.Start - 1, .Start).Font.Color = EmbError Then
                SelectPreviousColor(EmbError)
                SelectPreviousColor(EmbError)
            Else
                SelectPreviousColor(EmbError)
            End If
            Dim HighlightStart As Integer = objDoc.ActiveWindow.Selection.Range.Start
            ' HighlightStart is read from the active window's selection, which SelectPreviousColor
            ' has just moved, and not from the collapsed caret.
            If objDoc.Range(HighlightStart - 1, HighlightStart).Font.Color = EmbNumeric Then
                objSelect.Collapse(WdCollapseDirection.wdCollapseStart)
                SelectPreviousColor(EmbError)
            End If
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            選択位置 = .End
        End With

        ScreenUpdatingToTrue()
        IgnoreWindowselectchange = False
    End Sub

    ''' <summary>
    ''' Forward counterpart of BackwardKeyword. It searches once from the collapsed caret, and
    ''' searches a second time when the character right after the found run is EmbNumeric-coloured.
    ''' It then stores the new caret end in 選択位置.
    ''' </summary>
    Friend Sub ForwardKeyword()

        On Error Resume Next
        IgnoreWindowselectchange = True
        ScreenUpdatingToFalse()

        With objSelect
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            SelectNextColor(EmbError)
            Dim HighlightEnd As Integer = objDoc.ActiveWindow.Selection.Range.End
            If objDoc.Range(HighlightEnd, HighlightEnd + 1).Font.Color = EmbNumeric Then
                SelectNextColor(EmbError)
            End If

            .Collapse(WdCollapseDirection.wdCollapseEnd)
            選択位置 = .End
        End With
        ScreenUpdatingToTrue()
        IgnoreWindowselectchange = False
    End Sub
    ''' <summary>
    ''' Does nothing while RunForm is set. Otherwise it captures the selection range, caret
    ''' position, description text and no-revision description, and clears 最終挿入符号. All of this
    ''' happens before 管理パラメータを取得する and the sign-only completion run.
    ''' </summary>
    Friend Sub AddSign()
        If RunForm Then
            Exit Sub
        End If
        On Error Resume Next
        IgnoreWindowselectchange = True
        Currng = Nothing
        Currng = objDoc.ActiveWindow.Selection.Range
        Position = getCarret.GetCaret()
        最終挿入符号 = ""
        Description = GetDescription()
        NoRevDescription = Assist.GetNoRevDescription()
        管理パラメータを取得する(False)
        WordComplemention.符号だけ入力補完する(True)
        IgnoreWindowselectchange = False
    End Sub


#Region "入力補完"
    ''' <summary>
    ''' Tries a fixed chain of rewrites around the caret and stops at the first that applies. The
    ''' chain is "、X、" → "、R", then "、X" → "R", then "、、" → "、R、", then "R" → "、", with bare
    ''' insertions and the "と" cases as the last resort. X is 及び or 又は and R is Replacetext. With R
    ''' = 及び, repeated calls after "、" give "、及び、", "、及び", "及び", "、" and then "、及び、" again.
    ''' </summary>
    Friend Sub 及び又はの入力をする(Replacetext As String)
        StartProc(False, False, False, False)
        Dim Previous3Text As String,
            Previous2Text As String,
            PreviousText As String,
            Previous4Text As String,
            CurrentText As String,
            FollowingText As String,
            Following2Text As String,
            Following3Text As String

        Dim NewPreviousOffset As Integer,
            NewFollowingOffset As Integer

        ' Nothing happens unless at least five characters precede the caret and more than four
        ' follow it in the description, so every look-ahead and look-behind range below is in
        ' bounds.
        Dim intcursor As Integer = objDoc.ActiveWindow.Selection.Start
        If intcursor - 4 > 0 _
            AndAlso intcursor + 4 < Len(GetDescription) Then

            PreviousText = objDoc.Range(intcursor - 1, intcursor).Text
            Previous2Text = objDoc.Range(intcursor - 2, intcursor).Text
            Previous3Text = objDoc.Range(intcursor - 3, intcursor).Text
            Previous4Text = objDoc.Range(intcursor - 4, intcursor).Text
            CurrentText = objDoc.Range(intcursor, intcursor + 1).Text
            FollowingText = objDoc.Range(intcursor, intcursor + 2).Text
            Following2Text = objDoc.Range(intcursor, intcursor + 3).Text
            Following3Text = objDoc.Range(intcursor, intcursor + 4).Text
            ' A real match always spans at least one character, so offsets of 0 and 0 mean nothing
            ' matched. When several checks match, the later one wins because each overwrites the
            ' offsets.
            If Following3Text = "、及び、" Or Following3Text = "、又は、" Then
                NewPreviousOffset = 0
                NewFollowingOffset = 4
            End If
            If PreviousText = "、" Then
                If Following2Text = "及び、" Or Following2Text = "又は、" Then
                    NewPreviousOffset = -1
                    NewFollowingOffset = 3
                End If
            End If
            ' And binds tighter than Or, so this reads (、及 and び、) or (、又 and は、), with the caret
            ' inside the conjunction.
            If Previous2Text = "、及" And FollowingText = "び、" Or Previous2Text = "、又" And FollowingText = "は、" Then
                NewPreviousOffset = -2
                NewFollowingOffset = 2
            End If

            If Previous3Text = "、及び" Or Previous3Text = "、又は" Then
                If CurrentText = "、" Then
                    NewPreviousOffset = -3
                    NewFollowingOffset = 1
                End If
            End If
            If Previous4Text = "、及び、" Or Previous4Text = "、又は、" Then
                NewPreviousOffset = -4
                NewFollowingOffset = 0
            End If
            'ここまで
            If NewPreviousOffset = 0 And NewFollowingOffset = 0 _
            OrElse Not 文字を置き換える(NewPreviousOffset, NewFollowingOffset, "、" + Replacetext) Then
                ' "、X" without a trailing comma becomes Replacetext alone, dropping the leading
                ' comma.
                If Previous3Text = "、及び" Or Previous3Text = "、又は" Then
                    NewPreviousOffset = -3
                    NewFollowingOffset = 0
                End If

                If Previous2Text = "、及" And CurrentText = "び" OrElse
                Previous2Text = "、又" And CurrentText = "は" Then
                    NewPreviousOffset = -2
                    NewFollowingOffset = 1
                End If
                If PreviousText = "、" Then
                    If FollowingText = "及び" Or FollowingText = "又は" Then
                        NewPreviousOffset = -1
                        NewFollowingOffset = 2
                    End If
                End If

                If Following2Text = "、及び" Or Following2Text = "、又は" Then
                    NewPreviousOffset = 0
                    NewFollowingOffset = 3
                End If
                'ここまで

                If NewPreviousOffset = 0 And NewFollowingOffset = 0 _
                OrElse Not 文字を置き換える(NewPreviousOffset, NewFollowingOffset, Replacetext) Then

                    ' A doubled "、、" at the caret becomes "、" + Replacetext + "、".
                    ' Repeated calls cycle through these comma forms.
                    If Previous2Text = "、、" Then
                        NewPreviousOffset = -2
                        NewFollowingOffset = 0
                    End If
                    If PreviousText = "、" AndAlso CurrentText = "、" Then
                        NewPreviousOffset = -1
                        NewFollowingOffset = 1
                    End If
                    If FollowingText = "、、" Then
                        NewPreviousOffset = 0
                        NewFollowingOffset = 2
                    End If

                    If NewPreviousOffset = 0 And NewFollowingOffset = 0 _
                        OrElse Not 文字を置き換える(NewPreviousOffset, NewFollowingOffset, "、" + Replacetext + "、") Then
                        'replacetextである場合
                        If Previous2Text = Replacetext Then
                            NewPreviousOffset = -2
                            NewFollowingOffset = 0
                        End If

                        If PreviousText = Left(Replacetext, 1) _
                            And CurrentText = Right(Replacetext, 1) Then
                            NewPreviousOffset = -1
                            NewFollowingOffset = 1
                        End If
                        If FollowingText = Replacetext Then
                            NewPreviousOffset = 0
                            NewFollowingOffset = 2
                        End If

                        If NewPreviousOffset = 0 And NewFollowingOffset = 0 _
                        OrElse Not 文字を置き換える(NewPreviousOffset, NewFollowingOffset, "、") Then
                            ' From here each OrElse Not 文字を置き換える(...) is attempted only when its
                            ' guard is false. Since the call always returns True, the first
                            ' replacement made ends the chain.
                            If PreviousText = "、" OrElse CurrentText <> "、" _
                            OrElse Not 文字を置き換える(0, 0, "、" + Replacetext) Then
                                ' A "と" right before or after the caret is replaced by Replacetext
                                ' itself.
                                If PreviousText <> "と" _
                                OrElse Not 文字を置き換える(-1, 0, Replacetext) Then
                                    If CurrentText <> "と" _
                                    OrElse Not 文字を置き換える(0, 1, Replacetext) Then
                                        ' After a "、" with no "、" following, Replacetext + "、" is
                                        ' inserted, which completes "、R、".
                                        If PreviousText <> "、" OrElse CurrentText = "、" _
                                        OrElse Not 文字を置き換える(0, 0, Replacetext + "、") Then
                                            '前後に記号がない場合
                                            If PreviousText = "、" OrElse CurrentText = "、" _
                                            OrElse Previous2Text = "及び" OrElse Previous2Text = "又は" _
                                            OrElse FollowingText = "及び" OrElse FollowingText = "又は" _
                                            OrElse Not 文字を置き換える(0, 0, "、" + Replacetext + "、") Then

                                                ' 及び or 又は is adjacent without commas here. It is
                                                ' turned into a single "、".
                                                If Previous2Text = "及び" OrElse Previous2Text = "又は" Then
                                                    NewPreviousOffset = -2
                                                    NewFollowingOffset = 0
                                                End If
                                                If PreviousText = "及" AndAlso CurrentText = "び" OrElse PreviousText = "又" AndAlso CurrentText = "は" Then
                                                    NewPreviousOffset = -1
                                                    NewFollowingOffset = 1
                                                End If

                                                If FollowingText = "及び" OrElse FollowingText = "又は" Then
                                                    NewPreviousOffset = 0
                                                    NewFollowingOffset = 2
                                                End If
                                                If NewPreviousOffset <> 0 OrElse NewFollowingOffset <> 0 Then
                                                    文字を置き換える(NewPreviousOffset, NewFollowingOffset, "、")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects from caret + PreviousOffset to caret + FollowingOffset and overwrites that span with
    ''' 置き換える文字. With offsets 0 and 0 it inserts at the caret. The caret is then collapsed to the
    ''' end of the new text, and the edit is bracketed by UndoStart and UndoStop. It returns True in
    ''' every case.
    ''' </summary>
    Private Function 文字を置き換える(PreviousOffset As Integer, FollowingOffset As Integer, 置き換える文字 As String) As Boolean

        Dim Currentcursor As Integer = objDoc.ActiveWindow.Selection.Start
        UndoStart()

        objApp.ScreenUpdating = False

        objDoc.Range(Currentcursor + PreviousOffset, Currentcursor + FollowingOffset).Select()

        objDoc.ActiveWindow.Selection.Text = 置き換える文字
        objDoc.ActiveWindow.Selection.Collapse(WdCollapseDirection.wdCollapseEnd)


        objApp.ScreenUpdating = True

        UndoStop()

        Return True
    End Function

    ''' <summary>
    ''' True for the hiragana block U+3041–U+309F, the prolonged sound mark U+30FC and U+30A0. The
    ''' last two lie in the katakana block, so IsKana is also true for them.
    ''' </summary>
    Friend Function IsHira(c As Char) As Boolean
        'ひらがな U+3041 - U+309F
        If c >= ChrW(&H3041) AndAlso c <= ChrW(&H309F) Then
            Return True
        End If

        'ー U+30FC、゠ U+30A0
        If c = ChrW(&H30FC) OrElse c = ChrW(&H30A0) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' U+3099–U+309C also fall inside the hiragana range of IsHira, so both functions are true for
    ''' those voicing marks.
    ''' </summary>
    Friend Function IsKana(c As Char) As Boolean
        'カタカナ U+30A0 - U+30FF
        'カタカナ拡張 U+31F0 - U+31FF
        If (c >= ChrW(&H30A0) AndAlso c <= ChrW(&H30FF)) OrElse (c >= ChrW(&H31F0) AndAlso c <= ChrW(&H31FF)) Then
            Return True
        End If
        '濁点・半濁点 U+3099 - U+309C
        If c >= ChrW(&H3099) AndAlso c <= ChrW(&H309C) Then
            Return True
        End If
        '半角カナ U+FF65 - U+FF9F
        If c >= ChrW(&HFF65) AndAlso c <= ChrW(&HFF9F) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same katakana tests as IsKana, plus the unified, compatibility and extension-A kanji ranges;
    ''' hiragana returns False.
    ''' </summary>
    Friend Function IsKanjiKana(c As Char) As Boolean
        'カタカナ U+30A0 - U+30FF
        'カタカナ拡張 U+31F0 - U+31FF
        If (c >= ChrW(&H30A0) AndAlso c <= ChrW(&H30FF)) OrElse (c >= ChrW(&H31F0) AndAlso c <= ChrW(&H31FF)) Then
            Return True
        End If
        '濁点・半濁点 U+3099 - U+309C
        If c >= ChrW(&H3099) AndAlso c <= ChrW(&H309C) Then
            Return True
        End If
        '半角カナ U+FF65 - U+FF9F
        If c >= ChrW(&HFF65) AndAlso c <= ChrW(&HFF9F) Then
            Return True
        End If

        '漢字 U+4E00 - U+9FCF　(CJK統合漢字)
        If c >= ChrW(&H4E00) AndAlso c <= ChrW(&H9FCF) Then
            Return True
        End If
        '互換漢字 U+F900 - U+FAFF
        If c >= ChrW(&HF900) AndAlso c <= ChrW(&HFAFF) Then
            Return True
        End If
        '拡張漢字 U+3400 - U+4DBF
        If c >= ChrW(&H3400) AndAlso c <= ChrW(&H4DBF) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The union of IsKanjiKana and IsHira; the last hiragana check adds nothing that the earlier
    ''' ranges did not already cover except U+3041–U+309F itself.
    ''' </summary>
    Friend Function IsKanjiKanaHira(c As Char) As Boolean
        'カタカナ U+30A0 - U+30FF
        'カタカナ拡張 U+31F0 - U+31FF
        If (c >= ChrW(&H30A0) AndAlso c <= ChrW(&H30FF)) OrElse (c >= ChrW(&H31F0) AndAlso c <= ChrW(&H31FF)) Then
            Return True
        End If
        '濁点・半濁点 U+3099 - U+309C
        If c >= ChrW(&H3099) AndAlso c <= ChrW(&H309C) Then
            Return True
        End If
        '半角カナ U+FF65 - U+FF9F
        If c >= ChrW(&HFF65) AndAlso c <= ChrW(&HFF9F) Then
            Return True
        End If

        '漢字 U+4E00 - U+9FCF　(CJK統合漢字)
        If c >= ChrW(&H4E00) AndAlso c <= ChrW(&H9FCF) Then
            Return True
        End If
        '互換漢字 U+F900 - U+FAFF
        If c >= ChrW(&HF900) AndAlso c <= ChrW(&HFAFF) Then
            Return True
        End If
        '拡張漢字 U+3400 - U+4DBF
        If c >= ChrW(&H3400) AndAlso c <= ChrW(&H4DBF) Then
            Return True
        End If

        'ひらがな U+3041 - U+309F
        If c >= ChrW(&H3041) AndAlso c <= ChrW(&H309F) Then
            Return True
        End If
        'ー U+30FC、゠ U+30A0
        If c = ChrW(&H30FC) OrElse c = ChrW(&H30A0) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Accepts katakana, kanji, ASCII and full-width uppercase letters, and ASCII and full-width
    ''' digits. Lowercase letters in either width return False. Characters outside the Basic
    ''' Multilingual Plane arrive as surrogate code units and match no range here.
    ''' </summary>
    Friend Function IsKanjiKanaEijiSuji(c As Char) As Boolean
        'カタカナ U+30A0 - U+30FF
        'カタカナ拡張 U+31F0 - U+31FF
        If (c >= ChrW(&H30A0) AndAlso c <= ChrW(&H30FF)) OrElse (c >= ChrW(&H31F0) AndAlso c <= ChrW(&H31FF)) Then
            Return True
        End If
        '濁点・半濁点 U+3099 - U+309C
        If c >= ChrW(&H3099) AndAlso c <= ChrW(&H309C) Then
            Return True
        End If
        '半角カナ U+FF65 - U+FF9F
        If c >= ChrW(&HFF65) AndAlso c <= ChrW(&HFF9F) Then
            Return True
        End If

        '漢字 U+4E00 - U+9FCF　(CJK統合漢字)
        If c >= ChrW(&H4E00) AndAlso c <= ChrW(&H9FCF) Then
            Return True
        End If
        '互換漢字 U+F900 - U+FAFF
        If c >= ChrW(&HF900) AndAlso c <= ChrW(&HFAFF) Then
            Return True
        End If
        '拡張漢字 U+3400 - U+4DBF
        If c >= ChrW(&H3400) AndAlso c <= ChrW(&H4DBF) Then
            Return True
        End If

        '英大文字 U+0041-U+005A
        If c >= ChrW(&H41) AndAlso c <= ChrW(&H5A) Then
            Return True
        End If
        '数字 U+0030-U+0039、U+FF10-FF19
        If (c >= ChrW(&H30) AndAlso c <= ChrW(&H39)) OrElse (c >= ChrW(&HFF10) AndAlso c <= ChrW(&HFF19)) Then
            Return True
        End If
        '全角英大文字 U+FF21-U+FF3A
        If c >= ChrW(&HFF21) AndAlso c <= ChrW(&HFF3A) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies objword(counter) and the nine entries before it into c through c9. counter must be at
    ''' least 9 and within the array, or an IndexOutOfRangeException is raised.
    ''' </summary>
    Friend Sub ForDebug(ByVal objword As String(), ByVal counter As Integer, ByRef c As String, ByRef c1 As String, ByRef c2 As String, ByRef c3 As String, ByRef c4 As String, ByRef c5 As String, ByRef c6 As String, ByRef c7 As String, ByRef c8 As String, ByRef c9 As String)
        c = objword(counter)
        c1 = objword(counter - 1)
        c2 = objword(counter - 2)
        c3 = objword(counter - 3)
        c4 = objword(counter - 4)
        c5 = objword(counter - 5)
        c6 = objword(counter - 6)
        c7 = objword(counter - 7)
        c8 = objword(counter - 8)
        c9 = objword(counter - 9)
    End Sub

    ''' <summary>
    ''' Applies one highlight colour to each span from 開始 to 終了 in turn; an empty array changes
    ''' nothing.
    ''' </summary>
    Friend Sub 位置に基づいてハイライトする(Positions As PaintPositions(), ColorIndex As WdColorIndex)
        For Each item As PaintPositions In Positions
            objDoc.Range(item.開始, item.終了).HighlightColorIndex = ColorIndex

        Next
    End Sub


#End Region

End Module
