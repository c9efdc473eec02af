' Cleans up and reacts to text in the active Word document. A half-width and punctuation pass
' rewrites a range, and a deletion handler decides by the caret position (選択位置) whether to
' complete 符号, count a claim deletion or check the abstract. Further helpers insert the next
' figure caption, fix leading spaces, and strip doubled punctuation or 前記-type words. They share
' module state: objDoc, objSelect, Description and the section ranges. They raise
' IgnoreWindowselectchange around most edits and lower it afterwards.
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Partial Module Assist

    ''' <summary>
    ''' Converts runs of full-width digits, letters, slash, hyphen and period to half-width (for
    ''' example "ＡＢ１" becomes "AB1"), then applies a fixed sequence of wildcard replacements to the
    ''' original span. An exception ends the sequence at that step, and earlier changes stay in
    ''' place.
    ''' </summary>
    Friend Sub 英数のみ半角にする(ByVal objrng As Word.Range)
        '英数のみ（ひらがな以外)、かつ全角の場合、半角に変更して、全角スペースを半角のスペースに変更する()

        Try
            Dim objFind As Word.Find
            Dim findRng As Word.Range, wrkRng As Word.Range
            ' findRng is moved by each Find match, so wrkRng holds the original span for the loop
            ' bound and for every replacement below.
            findRng = objDoc.Range(objrng.Start, objrng.End)
            wrkRng = objDoc.Range(objrng.Start, objrng.End)
            objFind = findRng.Find
            With objFind
                .Text = "[０-９ａ-ｚＡ-Ｚ／－．]{1,}"
                .MatchWildcards = True
                ' A match ending past wrkRng.End stops the loop unconverted, including one that
                ' starts inside the range and runs beyond it.
                Do While .Execute() AndAlso findRng.End <= wrkRng.End
                    findRng.CharacterWidth = Word.WdCharacterWidth.wdWidthHalfWidth
                    ' Collapsing to the end makes the next Execute search on from the previous
                    ' match instead of finding it again; it searches on past objrng, so the loop
                    ' ends at a match beyond it.
                    findRng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                Loop
                ' Resets the pattern and wildcard flag on this Find object so that later use of it
                ' starts without them.
                .MatchWildcards = False
                .Text = ""
            End With
            ' These run after the width conversion, so the ASCII classes also match letters that
            ' were typed full-width.
            Dim pat As String, rep As String
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1 \2"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1 \2"
            ReplaceWildRng(pat, rep, wrkRng)

            ' A full-width comma and ideographic space become ", ", repeated for the same overlap
            ' reason.
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])，　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1, \2"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])，　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1, \2"
            ReplaceWildRng(pat, rep, wrkRng)

            ' A full-width semicolon and ideographic space become "; ".
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])；　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1; \2"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])；　([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1; \2"
            ReplaceWildRng(pat, rep, wrkRng)

            ' "］ー［" with the prolonged sound mark and "］－［" both become "]-[". These must run
            ' before the bracket conversion below, which removes the full-width brackets they look
            ' for.
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])］ー［([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1]-[\2"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])］－［([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1]-[\2"
            ReplaceWildRng(pat, rep, wrkRng)

            ' Any full-width square brackets still left become ASCII.
            pat = "］"
            rep = "\]"
            ReplaceWildRng(pat, rep, wrkRng)
            pat = "［"
            rep = "\["
            ReplaceWildRng(pat, rep, wrkRng)

            ' Parentheses go the other way, from ASCII to full-width. This runs after the space
            ' patterns, whose classes include ASCII parentheses, so one next to an ideographic
            ' space was still matched.
            pat = "\("
            rep = "（"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "\)"
            rep = "）"
            ReplaceWildRng(pat, rep, wrkRng)
            ' A ー or － between Latin characters becomes a hyphen, for example "Aー1" becomes "A-1".
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])ー([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1-\2"
            ReplaceWildRng(pat, rep, wrkRng)

            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])－([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1-\2"
            ReplaceWildRng(pat, rep, wrkRng)
            pat = "([A-Za-z0-9\,\.\'\]\[\)\(])／([A-Za-z0-9\,\.\'\]\[\)\(])"
            rep = "\1/\2"
            ReplaceWildRng(pat, rep, wrkRng)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' True only when Doc is the active document, its selection is not in the comment pane, and no
    ''' other window is in front. Any exception from these checks also yields False.
    ''' </summary>
    Friend Function カーソルが本文にある(ByRef Doc As Word.Document) As Boolean

        Try
            If Doc IsNot objApp.ActiveDocument Then
                Return False
            End If
            If Doc.ActiveWindow.Selection.Information(Word.WdInformation.wdInCommentPane) Then
                Return False
            End If
            If FindDialog() Then
                Return False
            End If
        Catch
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' True while Word's Find and Replace dialog, a window of its own, or any other window is in
    ''' front of the document window, so that the caret is not being typed at in the text.
    ''' </summary>
    Friend Function FindDialog() As Boolean
        Dim 前面 As IntPtr = NativeMethods.GetForegroundWindow()
        ' A zero handle, meaning no foreground window, counts as False.
        Return 前面 <> IntPtr.Zero AndAlso 前面 <> New IntPtr(objApp.ActiveWindow.Hwnd)
    End Function

    ''' <summary>
    ''' Handles a deletion in stages. A pending magic replace is run and returns at once. Otherwise
    ''' the work happens only if the caret is past position 20, no form is running, focus is on
    ''' ActiveWindowHandle and the cursor has moved.
    ''' </summary>
    Friend Sub 削除中処理()
        PreArrow = 0

        If RunMagicReplace = True Then
            DoReplace(False)
            Exit Sub
        End If
        If 選択位置 <= 20 Then
            Exit Sub
        End If
        If RunForm = True Then
            Exit Sub
        End If
        If ActiveWindowHandle <> NativeMethods.GetFocus() Then
            Exit Sub
        End If

        If カーソル位置が移動している() = False Then
            Exit Sub
        End If

        アシスト実行の開始処理を行う()

        If RunMagicSelect = True Then
            'マジック検索をキャンセルする
            Try
                シェーディングを削除する(MagicSelectColor)

                ' Restores the saved revision settings, writing each property only when it
                ' differs.
                If objDoc.TrackRevisions <> trackRevision Then
                    objDoc.TrackRevisions = trackRevision
                End If
                If objDoc.ShowRevisions <> showRevision Then
                    objDoc.ShowRevisions = showRevision
                End If
            Catch
            End Try

            ' Clearing both positions and the flag ends magic-select mode, so later calls skip
            ' this block.
            MagicSelectStartPosition = 0
            MagicSelectEndPosition = 0
            RunMagicSelect = False
        End If
        Description = GetDescription()

        管理パラメータを取得する(True)

        '選択位置判定

        '選択位置が実施形態であった場合
        If 実施形態範囲.開始 < 選択位置 AndAlso 選択位置 < 実施形態範囲.終了 Then
            ' The bounds are strict, so a caret exactly on a section's start or end matches no
            ' branch. BusyComp drops back to False even when the completion throws, because the
            ' Catch swallows the error.
            Position = getCarret.GetCaret()
            BusyComp = True
            Try
                符号だけ入力補完する(False)
            Catch
            End Try
            BusyComp = False
            '選択位置がクレーム内であった場合
        ElseIf クレーム範囲.開始 < 選択位置 AndAlso 選択位置 < クレーム範囲.終了 Then
            'クレームだったら
            ClaimDeleteCounter += 1
            '選択位置が要約書だった場合
        ElseIf 要約書範囲.開始 < 選択位置 AndAlso 選択位置 < 要約書範囲.終了 Then
            ' Only this branch fetches the text without revisions.
            NoRevDescription = GetNoRevDescription()
            要約書をチェックする(NoRevDescription)
        End If

        アシスト実行の終了処理を行う()

    End Sub

    ''' <summary>
    ''' Inserts the next figure's caption after 終了, but only for a "【図" line. If 次の図面 is " 【図３】…",
    ''' the label "【図３】" is looked for in the next 20 characters, and nothing is inserted when it is
    ''' found.
    ''' </summary>
    Friend Sub 次の図面の説明を挿入する(ByVal 開始 As Integer, 終了 As Integer, ByVal rngText As String, ByVal TopLetter As String)
        If TopLetter.Contains("【図") = False Then
            Exit Sub
        End If

        Dim 次の図面 As String = 次の図面の説明を取得する(rngText)
        Dim next_図面 As String

        ' When Description is not longer than 終了 + 20, the duplicate check is skipped and the
        ' caption is inserted.
        If Len(Description) > 終了 + 20 Then
            next_図面 = LTrim(次の図面)
            ' With no "】", InStr gives 0 and the label is empty; Contains("") is True, so the
            ' method exits.
            next_図面 = Left(next_図面, InStr(1, next_図面, "】"))

            If objDoc.Range(終了, 終了 + 20).Text.Contains(next_図面) Then
                Exit Sub
            End If
        End If

        ' The insertion is recorded as a revision only when trackRevision is True, and tracking is
        ' switched off again afterwards.
        IgnoreWindowselectchange = True
        If trackRevision = True Then
            objDoc.TrackRevisions = True
        End If
        Try
            With objSelect ' Selectionオブジェクト

                '図面の説明を挿入する
                objDoc.Range(開始, 終了).Select()
                ' Collapsing the selected range to its end puts the insertion point at 終了, and
                ' automatic colour keeps the caption from taking the colour found there.
                .Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                .Font.Color = Word.WdColor.wdColorAutomatic
                .InsertAfter(次の図面)
            End With
        Catch
        End Try
        If trackRevision = True Then
            objDoc.TrackRevisions = False
        End If
        IgnoreWindowselectchange = False

    End Sub

    ''' <summary>
    ''' Puts an ideographic space at rng.End when the next character is kanji, kana or ー, and leaves
    ''' the selection after it.
    ''' </summary>
    Friend Sub 次の文字の前にスペースを入れる(ByRef rng As Word.Range)
        IgnoreWindowselectchange = True
        Try
            Dim wrk_Str As String = objDoc.Range(rng.End, rng.End + 1).Text
            With objSelect
                If wrk_Str Like "[一-鶴ァ-ヴぁ-んー]" Then
                    objDoc.Range(rng.End, rng.End).Select()
                    .InsertAfter("　")
                    .Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                End If
            End With
        Catch
        End Try
        IgnoreWindowselectchange = False
    End Sub

    Friend Sub 先頭のスペースを調整する(ByVal 開始位置 As Integer, ByVal TopLetter As String)
        ' No adjustment is made when the line already starts with a space and a word character, or
        ' starts with a Latin, Greek or digit character. Past that, it continues only for figure
        ' lines or for lines with no "【" that don't open with a bracket or period.
        If Not Left(TopLetter, 1) Like "[ 　]" OrElse Not Mid(TopLetter, 2, 1) Like "[一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]" Then
            If Left(TopLetter, 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" = False Then
                If TopLetter.Contains("【図") OrElse (TopLetter.Contains("【") = False AndAlso Left(TopLetter, 1) Like "[（<(＜.．［「【『\[]" = False) Then
                    IgnoreWindowselectchange = True
                    Try
                        ' A leading form feed and carriage return are stepped over, so the spaces
                        ' go after them.
                        If Left(TopLetter, 2).Equals(vbFormFeed & vbCr) Then
                            開始位置 = 開始位置 + 2
                        End If
                        ' Mid is 1-based, hence the +1 to read the four characters at the 0-based
                        ' 開始位置.
                        Dim 元の文字列 As String = Mid(Description, 開始位置 + 1, 4)
                        Dim 調整後の文字列 As String = 元の文字列
                        If (TopLetter.Contains("【図")) Then
                            If 自動半角 Then
                                調整後の文字列 = "  " & LTrim(調整後の文字列)
                            Else
                                調整後の文字列 = "　　" & LTrim(調整後の文字列)
                            End If
                        Else
                            ' Non-figure lines containing a period are left as they are.
                            If Regex.IsMatch(TopLetter, "[.．]") = False Then
                                If 自動半角 Then
                                    調整後の文字列 = " " & LTrim(調整後の文字列)
                                Else
                                    調整後の文字列 = "　" & LTrim(調整後の文字列)
                                End If
                            End If
                        End If
                        If 調整後の文字列.Equals(元の文字列) = False Then
                            objDoc.Range(開始位置, 開始位置 + 4).Text = 調整後の文字列
                        End If
                    Catch
                    End Try
                    IgnoreWindowselectchange = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collapses "。。" and "、。" to "。" and "、、" to "、". The presence checks use text read once
    ''' before any replacement, and On Error Resume Next lets each later step and the flag reset
    ''' still run.
    ''' </summary>
    Friend Sub 文中の不要文字を削除する(ByVal 開始位置 As Integer, ByVal 終了位置 As Integer)

        On Error Resume Next

        Dim objRng As Word.Range
        objRng = objDoc.Range(開始位置, 終了位置)

        '文中の不要文字を削除する
        IgnoreWindowselectchange = True
        Dim RngStr As String = objRng.Text
        If RngStr.Contains("。。") Then
            '。。
            ReplaceWildRng("。。", "。", objRng)
        End If
        If RngStr.Contains("、。") Then
            '、。
            ReplaceWildRng("、。", "。", objRng)
        End If
        If RngStr.Contains("、、") Then
            '、、
            ReplaceWildRng("、、", "、", objRng)
        End If
        IgnoreWindowselectchange = False
    End Sub

    Friend Sub 文中の前記を削除する(ByVal 開始位置 As Integer, ByVal 終了位置 As Integer)

        On Error Resume Next


        ' Acts only when the whole span lies inside the embodiment or abstract section; these
        ' bounds are inclusive.
        If Not ((実施形態範囲.開始 <= 開始位置 AndAlso 終了位置 <= 実施形態範囲.終了) OrElse (要約書範囲.開始 <= 開始位置 AndAlso 終了位置 <= 要約書範囲.終了)) Then
            Exit Sub
        End If

        Dim objRng As Word.Range
        objRng = objDoc.Range(開始位置, 終了位置)

        '文中の前記を削除する
        IgnoreWindowselectchange = True
        ' Each check reads the range text again, so it sees the earlier removals.
        If objRng.Text.Contains("前記") Then
            '前記
            ReplaceWildRng("前記", "", objRng)
        End If
        If objRng.Text.Contains("当該") Then
            '当該
            ReplaceWildRng("当該", "", objRng)
        End If
        ' This runs after "当該" so that the whole word goes; run first, it would leave "当" behind.
        ' A 該 followed by 当 is the word 該当 and stays.
        If objRng.Text.Contains("該") Then
            '該
            ReplaceWildRng("該([!当])", "\1", objRng)
        End If
        ' A trailing 該 at the very end of the range is left, because that pattern needs a
        ' following character.
        If objRng.Text.Contains("上記") Then
            '上記
            ReplaceWildRng("上記", "", objRng)
        End If
        IgnoreWindowselectchange = False

    End Sub


End Module
