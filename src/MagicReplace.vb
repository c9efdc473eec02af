' Implements a linked-edit mode for a Word document. StartMagicReplace widens the caret to a term,
' finds the term's other occurrences in Definition.Description, marks them with a bottom border
' and a colour, and keeps them as Word ranges in the module fields. Each DoReplace call then
' re-derives the edited term from ExOriginalRange and copies its new text into every stored
' occurrence inside one undo group. EndMagicReplace runs when the caret leaves the term, when a
' line break is typed, or when a second call in a run finds the text unchanged. It removes the
' marks, writes the final text once more, clears the module state and starts two background
' refreshes. Description is indexed from 1 and document ranges from 0, so string index i+1 is read
' as document position i throughout.
Option Explicit On
Imports Microsoft.Office.Interop.Word

Module MagicReplace
    Friend MagicBusy As Boolean = False
    ''' <summary>
    ''' Set to True once StartMagicReplace reaches the marking step. It is set back to False by
    ''' EndMagicReplace, or by DoReplace when no occurrences are stored.
    ''' </summary>
    Friend RunMagicReplace As Boolean
    ''' <summary>
    ''' OriginalRange is the term being edited. ExOriginalRange is one character wider on each side,
    ''' or ends just past a trailing paragraph mark, and OriginalRangeを再定義する rebuilds OriginalRange
    ''' from it.
    ''' </summary>
    Friend OriginalRange, ExOriginalRange As Range
    ''' <summary>
    ''' Holds the other occurrences in document order. It is Nothing whenever the mode is off, which
    ''' DoReplace and EndMagicReplace test before doing anything.
    ''' </summary>
    Friend ReplaceRanges() As Range

    ''' <summary>
    ''' Starts the mode at the caret or selection. Every exit after the start helper has run calls
    ''' the matching end helper first, so the two calls stay paired.
    ''' </summary>
    Friend Sub StartMagicReplace()
        ' Runs only when the tracked document is the active one and the focused window handle
        ' matches ActiveWindowHandle, so events from other windows are ignored.
        If Definition.objDoc Is Nothing OrElse Not ReferenceEquals(Definition.objDoc, Definition.objApp.ActiveDocument) OrElse Definition.ActiveWindowHandle <> NativeMethods.GetFocus() Then Exit Sub
        ReplaceRanges = Nothing
        Definition.Currng = Definition.objSelect.Range
        Dim SelectionStart As Integer = Definition.objSelect.Start
        Dim SelectionEnd As Integer = Definition.objSelect.End
        Assist.アシスト実行の開始処理を行う()
        Definition.Description = Definition.GetDescription()
        ' Rejects a selection that starts at position 0 or reaches the last two characters of
        ' Description. For example, with a 100-character Description, an end of 99 is refused.
        If SelectionStart = 0 OrElse SelectionEnd >= Len(Definition.Description) - 1 Then
            Assist.アシスト実行の終了処理を行う()
            Exit Sub
        End If

        ' A pure black page background selects the BlackBack colour set, and any other colour
        ' selects the WhiteBack set.
        If Definition.objDoc.Background.Fill.ForeColor.RGB = RGB(0, 0, 0) Then
            Definition.ReplaceMyFrame = Definition.BlackBackReplaceMyFrame
            Definition.ReplaceMyFont = Definition.BlackBackReplaceMyFont
            Definition.ReplaceOtherFrames = Definition.BlackBackReplaceOtherFrames
            Definition.ReplaceOtherFonts = Definition.BlackBackReplaceOtherFonts
        Else
            Definition.ReplaceMyFrame = Definition.WhiteBackReplaceMyFrame
            Definition.ReplaceMyFont = Definition.WhiteBackReplaceMyFont
            Definition.ReplaceOtherFrames = Definition.WhiteBackReplaceOtherFrames
            Definition.ReplaceOtherFonts = Definition.WhiteBackReplaceOtherFonts
        End If

        ' Only a bare caret is widened; a real selection is used as it stands.
        If SelectionStart = SelectionEnd Then
            ' Inside text already coloured ReplaceMyFont, the pattern also admits hiragana. If the
            ' widened term then sits between two 、 characters, its start moves back by one, so the
            ' leading 、 becomes part of the term.
            If Definition.objDoc.Range(SelectionStart, SelectionStart).Font.Color = Definition.ReplaceMyFont Then
                選択範囲を拡張する(SelectionStart, SelectionEnd, "[一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]")
                If SelectionStart > 0 AndAlso Definition.objDoc.Range(SelectionStart - 1, SelectionStart).Text = "、" Then
                    If Definition.objDoc.Range(SelectionEnd, SelectionEnd + 1).Text = "、" Then
                        SelectionStart = SelectionStart - 1
                    End If
                End If
            Else
                選択範囲を拡張する(SelectionStart, SelectionEnd, "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]")
            End If
        End If
        ' A term must be 2 to 80 characters long. This also rejects a caret that 選択範囲を拡張する could
        ' not widen, and, as above, a term widened to the very start of the text.
        If SelectionStart = 0 OrElse SelectionEnd - SelectionStart <= 1 OrElse SelectionEnd - SelectionStart > 80 Then
            Assist.アシスト実行の終了処理を行う()
            Exit Sub
        End If

        ' While Alt is held, the mode starts only when GoMagicReplace is True.
        If My.Computer.Keyboard.AltKeyDown Then
            If Definition.GoMagicReplace = False Then
                Assist.アシスト実行の終了処理を行う()
                Exit Sub
            End If
        End If

        ' Revision tracking and display are switched off here and not restored by this method.
        ' Errors raised while changing them are ignored.
        Try
            If Definition.objDoc.TrackRevisions Then Definition.objDoc.TrackRevisions = False
            If Definition.objDoc.ShowRevisions Then Definition.objDoc.ShowRevisions = False
        Catch
        End Try

        ' A term that ends in a paragraph mark leaves the mark out. With a selection of 10–14 and
        ' a paragraph mark at 13, OriginalRange is 10–13 and ExOriginalRange is 9–14. Otherwise
        ' they are 10–14 and 9–15.
        If Definition.objDoc.Range(SelectionEnd - 1, SelectionEnd).Text = vbCr Then
            OriginalRange = Definition.objDoc.Range(SelectionStart, SelectionEnd - 1)
            ExOriginalRange = Definition.objDoc.Range(SelectionStart - 1, SelectionEnd)
            Definition.objSelect.Collapse(WdCollapseDirection.wdCollapseEnd)
            Definition.objSelect.MoveLeft(WdUnits.wdCharacter, 1, WdMovementType.wdMove)
        Else
            OriginalRange = Definition.objDoc.Range(SelectionStart, SelectionEnd)
            ExOriginalRange = Definition.objDoc.Range(SelectionStart - 1, SelectionEnd + 1)
        End If


        ' j is the 0-based start of the last match, and k is its end, or -1 for a match inside a
        ' bracket mark. SelectNextExpress sets j to 0 once nothing more is found. Because j starts
        ' at 1, the first search begins at 1-based index 3, so a match in the first two characters
        ' is never found.
        Dim i As Integer = 0
        Dim j, k As Integer
        j = 1
        k = 1
        Dim NewText As String = OriginalRange.Text
        Do Until j = 0
            SelectNextExpress(NewText, j, k, Definition.Description)
            If j = 0 Then Exit Do
            ' The match at SelectionStart is the term itself and is skipped.
            If k <> -1 AndAlso j <> SelectionStart Then
                ReDim Preserve ReplaceRanges(i)
                ReplaceRanges(i) = Definition.objDoc.Range(j, k)
                i = i + 1
            End If
            ' Moves j to the match's 1-based index, so the next search starts two characters after
            ' it.
            j = j + 1
        Loop
        If String.IsNullOrEmpty(NewText) Then NewText = ""
        ' This becomes the baseline that DoReplace compares the term's text against.
        Definition.RestoreOriginalText = NewText

        If IsNothing(ReplaceRanges) Then
            MsgBox("選択したキーワードは、文中1つだけです。")
            Assist.アシスト実行の終了処理を行う()
            Exit Sub
        End If

        ' Positions are copied into plain 置換範囲 values before marking, and SetFrame2 builds a fresh
        ' Range from each one.
        Dim 置換元範囲 As 置換範囲
        Dim 置換他範囲() As 置換範囲
        置換元範囲.開始 = OriginalRange.Start
        置換元範囲.終了 = OriginalRange.End
        ReDim 置換他範囲(UBound(ReplaceRanges))
        For i = 0 To UBound(置換他範囲)
            置換他範囲(i).開始 = ReplaceRanges(i).Start
            置換他範囲(i).終了 = ReplaceRanges(i).End
        Next

        ' Set before marking, so the mode stays on even if the formatting below fails. Each run
        ' counts its unchanged calls from 0.
        RunMagicReplace = True
        Definition.MagicReplaceLoopCounter = 0
        Try
            For Each 他範囲 In 置換他範囲
                SetFrame2(他範囲, Definition.ReplaceOtherFrames, Definition.ReplaceOtherFonts)
            Next
            SetFrame2(置換元範囲, Definition.ReplaceMyFrame, Definition.ReplaceMyFont)
            ' The current selection also gets the own-term colour.
            Definition.objSelect.Font.Color = Definition.ReplaceMyFont
        Catch
        End Try

        Assist.アシスト実行の終了処理を行う()
        ' Restores the range captured on entry and collapses it to its end, leaving a caret there.
        Definition.Currng.Select()
        Definition.objSelect.Collapse(WdCollapseDirection.wdCollapseEnd)
    End Sub

    ''' <summary>
    ''' Copies the edited term to every stored occurrence, or ends the mode. 改行された reports that a
    ''' line break was just entered.
    ''' </summary>
    Friend Sub DoReplace(改行された As Boolean)
        ' Unlike StartMagicReplace, this method does not check window focus.
        If Definition.objDoc Is Nothing OrElse Not ReferenceEquals(Definition.objDoc, Definition.objApp.ActiveDocument) Then Exit Sub

        If IsNothing(ReplaceRanges) Then
            RunMagicReplace = False
            Exit Sub
        End If
        OriginalRangeを再定義する()
        ' With ExOriginalRange at 9–15, a 選択位置 from 9 to 14 keeps the mode, while 8 or 15 ends it.
        ' A line break whose paragraph mark sits just before 選択位置 also ends it.
        If (改行された AndAlso Definition.objDoc.Range(Definition.選択位置 - 1, Definition.選択位置).Text = vbCr) OrElse
           Definition.選択位置 < ExOriginalRange.Start OrElse Definition.選択位置 >= ExOriginalRange.End Then
            EndMagicReplace(改行された)
            Exit Sub
        End If

        Dim NewText As String = OriginalRange.Text
        ' Occurrences are rewritten only when the term's text changed. The counter starts at 0 with
        ' each run, so a second unchanged call in a run ends the mode.
        If Not String.Equals(NewText, Definition.RestoreOriginalText, StringComparison.Ordinal) Then
            If String.IsNullOrEmpty(NewText) Then NewText = ""
            Definition.RestoreOriginalText = NewText

            ' BusyMagicReplace stays True until the end of this method, and EndMagicReplace
            ' returns at once while it is set.
            Definition.BusyMagicReplace = True
            Definition.Currng = Definition.objSelect.Range
            Definition.UndoStart()
            Definition.画面更新を停止する(True)
            Dim BusyTR, BusySR As Boolean
            BusyTR = False
            BusySR = False
            Try
                ' BusyTR and BusySR record which setting this call turned off, so only that
                ' setting is turned back on afterwards.
                If Definition.objDoc.TrackRevisions Then BusyTR = True : Definition.objDoc.TrackRevisions = False
                If Definition.objDoc.ShowRevisions Then BusySR = True : Definition.objDoc.ShowRevisions = False
            Catch
            End Try

            Try
                ' Borders are cleared from the term, and a bottom border is drawn again over its
                ' current extent, which may have grown or shrunk since marking.
                OriginalRange.Font.Borders(1).LineStyle = WdLineStyle.wdLineStyleNone
                SetFrame(OriginalRange, Definition.ReplaceMyFrame,
                     Definition.ReplaceMyFont)
            Catch
            End Try

            Try
                ' One Try covers the whole loop, so an exception stops the writes at that
                ' occurrence.
                For Each Rng In ReplaceRanges
                    Rng.Text = NewText
                Next
            Catch
            End Try

            Try
                If BusyTR Then Definition.objDoc.TrackRevisions = True
                If BusySR Then Definition.objDoc.ShowRevisions = True
            Catch
            End Try

            Definition.画面更新を開始する()
            Definition.UndoStop()
        Else
            Definition.MagicReplaceLoopCounter = Definition.MagicReplaceLoopCounter + 1
            If Definition.MagicReplaceLoopCounter > 1 Then
                ' Busy is cleared first because EndMagicReplace returns immediately while it is
                ' set.
                Definition.BusyMagicReplace = False
                EndMagicReplace()
                Definition.MagicReplaceLoopCounter = 0
            End If
        End If
        ' In the unchanged branch, Currng is not refreshed by this call, so it still holds the
        ' range saved earlier.
        Definition.Currng.Select()
        Definition.BusyMagicReplace = False
    End Sub

    ''' <summary>
    ''' Rebuilds OriginalRange as the inside of ExOriginalRange, one character in from each end,
    ''' whenever the two no longer line up that way. For example, if ExOriginalRange is 9–17 after
    ''' two characters were typed into a 10–14 term, OriginalRange becomes 10–16. An inner span that
    ''' would be empty is not applied.
    ''' </summary>
    Friend Sub OriginalRangeを再定義する()
        If ExOriginalRange.Start + 1 <> OriginalRange.Start OrElse ExOriginalRange.End - 1 <> OriginalRange.End Then
            If ExOriginalRange.Start + 1 < ExOriginalRange.End - 1 Then OriginalRange = Definition.objDoc.Range(ExOriginalRange.Start + 1, ExOriginalRange.End - 1)
        End If
    End Sub

    ''' <summary>
    ''' Draws a bottom border in FrameColor under the range and sets its text colour. SetFrame2 does
    ''' the same for stored positions.
    ''' </summary>
    Private Sub SetFrame(rng As Range, FrameColor As WdColor, FontColor As WdColor)
        With rng.Borders(WdBorderType.wdBorderBottom)
            .LineStyle = WdLineStyle.wdLineStyleSingle
            .Color = FrameColor
        End With
        rng.Font.Color = FontColor
    End Sub

    Private Sub SetFrame2(置換範囲 As 置換範囲, FrameColor As WdColor, FontColor As WdColor)
        With Definition.objDoc.Range(置換範囲.開始, 置換範囲.終了).Borders(WdBorderType.wdBorderBottom)
            .LineStyle = WdLineStyle.wdLineStyleSingle
            .Color = FrameColor
        End With
        Definition.objDoc.Range(置換範囲.開始, 置換範囲.終了).Font.Color = FontColor
    End Sub

    ''' <summary>
    ''' Widens a caret to the surrounding run of characters that match the Like pattern 正規表現 or
    ''' carry the EmbKeyword colour. The caller's values change only when both ends moved, so a
    ''' caret sitting at a term's edge stays a caret. Any exception leaves the values unchanged.
    ''' </summary>
    Friend Sub 選択範囲を拡張する(ByRef SelectionStart As Integer, ByRef SelectionEnd As Integer, 正規表現 As String)
        Try
            Dim 選択開始 As Integer = SelectionStart
            Dim 選択終了 As Integer = SelectionEnd
            ' Mid is 1-based. Position 選択開始 is the character just before the 0-based start, and
            ' 選択終了 + 1 is the character just after the end. At the start of the text there is no
            ' character before.
            Do While 選択開始 > 0 AndAlso (Mid(Definition.Description, 選択開始, 1) Like 正規表現 OrElse
                     Definition.objDoc.Range(選択開始 - 1, 選択開始).Font.Color = Definition.EmbKeyword)
                選択開始 = 選択開始 - 1
            Loop
            ' Past the end of Description, Mid returns an empty string, which fails the
            ' one-character pattern.
            Do While Mid(Definition.Description, 選択終了 + 1, 1) Like 正規表現 OrElse
                     Definition.objDoc.Range(選択終了, 選択終了 + 1).Font.Color = Definition.EmbKeyword
                選択終了 = 選択終了 + 1
            Loop
            ' Drops a trailing 及 that is followed by び, or a trailing 又 that is followed by は, so
            ' the term ends one character earlier.
            If Mid(Definition.Description, 選択終了, 1) = "及" AndAlso Mid(Definition.Description, 選択終了 + 1, 1) = "び" Then 選択終了 = 選択終了 - 1
            If Mid(Definition.Description, 選択終了, 1) = "又" AndAlso Mid(Definition.Description, 選択終了 + 1, 1) = "は" Then 選択終了 = 選択終了 - 1
            If 0 <= 選択開始 AndAlso
                   選択終了 <= Len(Definition.Description) AndAlso
                   SelectionStart <> 選択開始 AndAlso
                   SelectionEnd <> 選択終了 Then
                SelectionStart = 選択開始
                SelectionEnd = 選択終了
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Finds the next case-insensitive occurrence of Keyword, searching from two characters after
    ''' the 1-based index StartPosition. It returns 0-based start and end positions. Both are 0 when
    ''' no occurrence is left, and EndPosition is -1 when the occurrence sits inside a 【digit…】
    ''' mark.
    ''' </summary>
    Private Sub SelectNextExpress(Keyword As String, ByRef StartPosition As Integer, ByRef EndPosition As Integer, Description As String)
        Dim FoundStart As Integer = InStr(StartPosition + 2, Description, Keyword, CompareMethod.Text)
        If FoundStart = 0 Then
            StartPosition = 0
            EndPosition = 0
            Exit Sub
        ElseIf FoundStart - 3 >= 1 AndAlso FoundStart + Len(Keyword) < Len(Description) Then
            Dim RefMark As String = Mid(Description, FoundStart - 3, 3)
            ' For a Description of "x【1ab】。" and a Keyword of "ab", FoundStart is 4. The
            ' characters before are "x【1" and the ones after include 】, so the match is reported
            ' with EndPosition -1.
            If RefMark Like "*[【][０-９0-9]*" AndAlso
           Mid(Description, FoundStart + Len(Keyword), 3).Contains("】") Then
                StartPosition = FoundStart - 1
                EndPosition = -1
                Exit Sub
            End If
        End If
        StartPosition = FoundStart - 1
        EndPosition = StartPosition + Len(Keyword)
    End Sub

    ''' <summary>
    ''' Ends the mode: it unmarks the document, writes the final text into every occurrence,
    ''' recomputes the text snapshots and clears the module state. As an Async Sub, it runs
    ''' synchronously in the caller up to the Await, so the state is already cleared when a call
    ''' from DoReplace returns.
    ''' </summary>
    Friend Async Sub EndMagicReplace(Optional 改行された As Boolean = False)
        Dim OriginalText As String

        ' Missing state means the mode is not running; a set Busy flag means DoReplace is
        ' mid-write.
        If Definition.BusyMagicReplace OrElse IsNothing(OriginalRange) OrElse IsNothing(ExOriginalRange) OrElse ReplaceRanges Is Nothing Then Exit Sub
        Definition.UndoStart()
        Definition.画面更新を停止する(True)
        Definition.BusyMagicReplace = True
        ' Removes the paragraph mark directly before the caret when it is the line break that was
        ' just typed and ended the mode in DoReplace.
        If 改行された AndAlso Definition.objSelect.Start > 1 Then
            If Definition.objDoc.Range(Definition.objSelect.Start - 1, Definition.objSelect.Start).Text.Equals(vbCr, StringComparison.Ordinal) Then
                Definition.objDoc.Range(Definition.objSelect.Start - 1, Definition.objSelect.Start).Text = ""
            End If
        End If
        ' Saved after the paragraph mark is removed, so the caret is put back at the corrected
        ' position.
        Definition.Currng = Definition.objSelect.Range

        OriginalRangeを再定義する()

        OriginalRange.Font.Color = Definition.ReplaceMyFont
        ' Borders are cleared across the whole document, not only on the marked ranges.
        Definition.objDoc.Range().Font.Borders(1).LineStyle = WdLineStyle.wdLineStyleNone

        Dim BusyTR, BusySR As Boolean
        BusyTR = False
        BusySR = False
        Try
            If Definition.objDoc.TrackRevisions Then BusyTR = True : Definition.objDoc.TrackRevisions = False
            If Definition.objDoc.ShowRevisions Then BusySR = True : Definition.objDoc.ShowRevisions = False
        Catch
        End Try
        If HighLight.シェーディングがある(Definition.MagicSelectColor) Then HighLight.シェーディングを削除する(Definition.MagicSelectColor)

        OriginalText = OriginalRange.Text
        ' Paragraph marks are stripped, so a term that took in a line break does not copy it into
        ' the occurrences. An empty result leaves the occurrences untouched.
        OriginalText = Replace(OriginalText, vbCr, "")
        Try
            If Not String.IsNullOrEmpty(OriginalText) Then
                For Each Rng In ReplaceRanges
                    Rng.Text = OriginalText
                    Rng.Font.Color = Definition.ReplaceOtherFonts
                Next
            End If
        Catch
        End Try
        Definition.ReplaceColor(Definition.ReplaceMyFont, Definition.ReplaceOtherFonts, 0, 0)
        ' Description is re-read because the writes above changed the text.
        Definition.Description = Definition.GetDescription()

        ' ShowRevisions, if still on, is switched off while the revision-free text and its range
        ' are read, then put back.
        Dim ShowSave As Boolean = Definition.objDoc.ShowRevisions
        If ShowSave Then Definition.objDoc.ShowRevisions = False
        Dim NoRevDescriptionRange As String = Assist.GetNoRevDescRng(Definition.明細書範囲.開始, Definition.明細書範囲.終了)
        Definition.NoRevDescription = Assist.GetNoRevDesc()
        If ShowSave Then Definition.objDoc.ShowRevisions = True

        Try
            If BusyTR Then Definition.objDoc.TrackRevisions = True
            If BusySR Then Definition.objDoc.ShowRevisions = True
        Catch
        End Try

        ' The optional width conversions run over the whole document after the occurrences are
        ' rewritten.
        If Definition.自動全角 Then Assist.全角にする(Definition.objDoc.Range())
        If Definition.自動半角 Then Assist.英数のみ半角にする(Definition.objDoc.Range())

        Definition.Currng.Select()
        Definition.BusyMagicReplace = False
        Definition.画面更新を開始する()
        Definition.UndoStop()

        ' With these cleared, any later DoReplace or EndMagicReplace call exits early until
        ' StartMagicReplace runs again.
        ReplaceRanges = Nothing
        OriginalRange = Nothing
        ExOriginalRange = Nothing
        RunMagicReplace = False
        Definition.RestoreOriginalText = ""
        ' The refresh is skipped while any of the flags is set. Task1 and Task2 hold 管理パラメータ取得中 and
        ' キーワードリスト取得中 from their start until they finish.
        If Definition.管理パラメータ取得中 OrElse
           Definition.キーワードリスト取得中 OrElse
           Definition.event3 OrElse
           Definition.event4 OrElse
           Definition.event5 Then Return

        ' Each flag is set on this thread before its task starts, and each task clears its own
        ' flag even after an exception. Task2 leaves Register unchanged when NoRevDescriptionRange
        ' is empty.
        Definition.管理パラメータ取得中 = True
        Dim Task1 As Task = Task.Run(Sub()
                                         Try
                                             Definition.管理パラメータを取得する(False)
                                         Catch
                                         End Try
                                         Definition.管理パラメータ取得中 = False
                                     End Sub)
        Definition.キーワードリスト取得中 = True
        Dim Task2 As Task = Task.Run(Sub()
                                         Try
                                             If Not String.IsNullOrEmpty(NoRevDescriptionRange) Then
                                                 Definition.Register = Assist.キーワードリストを取得する(NoRevDescriptionRange, NoRevDescriptionRange, True, False)
                                             End If
                                         Catch
                                         End Try
                                         Definition.キーワードリスト取得中 = False
                                     End Sub)
        ' Nothing runs after the await, so the continuation needs no captured context.
        Await Task.WhenAll(Task1, Task2).ConfigureAwait(False)
    End Sub
    ''' <summary>
    ''' Holds a fixed copy of a range's start and end positions, from which SetFrame2 builds a fresh
    ''' Range.
    ''' </summary>
    Friend Structure 置換範囲
        Friend 開始 As Integer
        Friend 終了 As Integer
    End Structure
End Module
