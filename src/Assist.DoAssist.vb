' Part of the Assist module: the per-keystroke assist handler and the keyword extraction it relies
' on. DoAssist reads the Word selection into shared module state (objSelect, 選択位置, Description),
' then picks a branch by where the selection lies: the claim range, the 明細書 or 要約書 range, or
' elsewhere. When a paragraph is finished it cleans that paragraph, recolours its keywords,
' autosaves, and rebuilds Register in the background. Most branches open with アシスト実行の開始処理を行う and
' close with アシスト実行の終了処理を行う. 明細書から取得する splits long text into six pieces, extracts keywords from
' them in parallel, and merges the results into a pivot and a keyword list.
Option Strict On

Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ApplicationServices

Partial Module Assist

    Friend Async Sub DoAssist()

        ' Only acts when the window stored in ActiveWindowHandle still has keyboard focus, so
        ' keystrokes in other windows are ignored.
        If ActiveWindowHandle <> NativeMethods.GetFocus() Then Return
        BusyNav = False
        objSelect = objDoc.ActiveWindow.Selection
        選択位置 = objSelect.End

        ' Positions up to 12 go to the document-name routine instead, which also keeps 選択位置 − 8
        ' further down at 5 or more.
        If 選択位置 <= 12 Then
            Call 文頭に書類名をセットする()
            Return
        End If

        If RunMagicReplace Then Return

        Call アシスト実行の開始処理を行う()
        PreDescriptionAssist = Description
        Description = GetDescription()

        ' If the text is unchanged since the last run, nothing is done unless the character at
        ' one-based position 選択位置 is "。".
        If Description.Equals(PreDescriptionAssist, StringComparison.Ordinal) AndAlso
                Not Mid(Description, 選択位置, 1).Equals("。", StringComparison.Ordinal) Then
            Call アシスト実行の終了処理を行う()
            Return
        End If

        Call 管理パラメータを取得する(False)

        If RunMagicSelect Then
            MagicSelectStartPosition = 0
            MagicSelectEndPosition = 0
            RunMagicSelect = False
        End If

        Dim 直前の3文字 As String = ""
        ' Mid is one-based, so with 選択位置 = 20 this reads positions 19, 20 and 21; the middle one
        ' is the character tested for "。" above.
        If 選択位置 >= 2 Then 直前の3文字 = Mid(Description, 選択位置 - 1, 3)

        ' After the selection has moved, a half- or full-width Latin or Greek letter in the middle
        ' position ends the run without processing.
        If 選択位置 <> 一つ前の選択位置 Then
            If Mid(直前の3文字, 2, 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]" Then
                Call アシスト実行の終了処理を行う()
                Return
            End If
        End If

        ' RunMagicSelect was just cleared, so leftover shading in MagicSelectColor is removed
        ' here; COM errors are ignored.
        Try
            If Not RunMagicSelect Then
                If シェーディングがある(MagicSelectColor) Then
                    Call シェーディングを削除する(MagicSelectColor)
                End If
            End If
        Catch
        End Try

        ' A carriage return in the second or third place drops the third character, so the Right
        ' checks below see at most two characters.
        If Right(直前の3文字, 1).Equals(vbCr, StringComparison.Ordinal) OrElse
                Mid(直前の3文字, 2, 1).Equals(vbCr, StringComparison.Ordinal) Then
            直前の3文字 = Left(直前の3文字, 2)
        End If

        ' Typing 【 triggers bracket completion, and 選択位置 is re-read because completion moves the
        ' selection.
        If Right(直前の3文字, 1).Equals("【", StringComparison.Ordinal) Then
            Call 墨付き括弧の入力補完をする()
            選択位置 = objSelect.End
            Call 入力した文字の色を変更する(選択位置, True, 10)
            Call アシスト実行の終了処理を行う()
            Return
        End If


        If クレーム範囲.開始 < 選択位置 AndAlso
                選択位置 < クレーム範囲.終了 Then

            ' Unless the middle character matches this pattern, control normally goes to JumpMB,
            ' which checks the time limit and then reaches the same claim branch, so ClaimAssist
            ' still runs there.
            If Regex.IsMatch(Mid(直前の3文字, 2, 1), "、|該|。|vbcr") = False Then
                If Regex.IsMatch(Left(直前の3文字, 2), "前記|上記|当該") = False OrElse
                Mid(直前の3文字, 3, 1).Equals(vbCr, StringComparison.Ordinal) = False Then
                    GoTo JumpMB
                End If
            End If
            ' Errors from recolouring or ClaimAssist are swallowed so the end routine below still
            ' runs.
            Try
                Call 入力した文字の色を変更する(選択位置, True, 10)
                NoRevDescription = GetNoRevDescription()
                Call ClaimAssist()
            Catch
            End Try
            Call アシスト実行の終了処理を行う()
            Return
        End If


        ' Outside both the 明細書 and 要約書 ranges, only bracket completion, recolouring and
        ' document-name insertion happen.
        If Not (明細書範囲.開始 < 選択位置 AndAlso
                選択位置 < 明細書範囲.終了) Then
            If Not (要約書範囲.開始 < 選択位置 AndAlso
                選択位置 < 要約書範囲.終了) Then
                Dim 直前の8文字 As String = objDoc.Range(選択位置 - 8, 選択位置).Text
                If String.IsNullOrEmpty(直前の8文字) Then
                    Call アシスト実行の終了処理を行う()
                    Return
                End If
                ' An opening bracket as the last of the eight characters is completed by 括弧を補完する.
                If Right(直前の8文字, 1) Like "[（(「『［<]" Then
                    Call 括弧を補完する(Right(直前の8文字, 1), False)
                    Call 入力した文字の色を変更する(選択位置 + 1, True, 10)
                    Call アシスト実行の終了処理を行う()
                    Return
                End If
                ' A 。 or carriage return among the three characters recolours the whole paragraph
                ' length and passes the eight characters to 文中に書類名をセットする.
                If 直前の3文字.Contains("。") OrElse 直前の3文字.Contains(vbCr) Then
                    Dim 段落範囲 As Definition.文書範囲 = 選択位置の段落の文書範囲を取得する()
                    Call 入力した文字の色を変更する(選択位置, True, 段落範囲.終了 - 段落範囲.開始)
                    Call 文中に書類名をセットする(直前の8文字)
                    Call アシスト実行の終了処理を行う()
                    Return
                Else
                    Call 入力した文字の色を変更する(選択位置, True, 10)
                    Call アシスト実行の終了処理を行う()
                    Return
                End If
            End If
        End If

        Dim 現在の選択範囲 As Word.Range
        Position = getCarret.GetCaret

        Dim b句点が残った As Boolean
        If Right(直前の3文字, 1) <> vbCr AndAlso Right(Left(直前の3文字, Len(直前の3文字) - 1), 1) = vbCr Then
            b句点が残った = True
        End If

        ' After the truncation above, a middle carriage return preceded by "(" leaves "(" & vbCr,
        ' which also sets b句点が残った for 文中処理.
        If Right(直前の3文字, 2) = "(" & vbCr Then
            b句点が残った = True
        End If

        ' This branch runs unless the characters are "。" & vbCr, or the last is "。" with Alt held;
        ' those cases fall through to the full paragraph processing at JumpMB.
        If 直前の3文字 <> "。" & vbCr Then
            If Right(直前の3文字, 1) <> "。" OrElse
                My.Computer.Keyboard.AltKeyDown = False Then

                Call 入力した文字の色を変更する(選択位置, True, 10)
                Call 画面更新を開始する()
                Call UndoStop()
                Dim bRun As Boolean = 文中処理(b句点が残った)

                ' In the 要約書 range the revision-free text is re-read with screen updating stopped,
                ' checked by 要約書をチェックする, and the method returns without resetting PreArrow.
                If 要約書範囲.開始 < 選択位置 AndAlso
                選択位置 < 要約書範囲.終了 Then
                    Call 画面更新を停止する(True)
                    NoRevDescription = GetNoRevDescription()
                    Call 画面更新を開始する()
                    Call 要約書をチェックする(NoRevDescription)

                    Call CursorClear()
                    BusyComp = False

                    Return
                End If

                ' This path ends with CursorClear and BusyComp rather than アシスト実行の終了処理を行う; bRun
                ' decides whether PreArrow is reset.
                Call CursorClear()
                BusyComp = False

                If Not bRun Then Return

                PreArrow = -1
                Return
            End If
        End If

JumpMB:

        ' Over the daily limit, assist is switched off and "False" is stored under the document's
        ' full path, so the setting is kept for that file.
        If 利用可能時間をオーバーした() Then
            Call アシスト実行の終了処理を行う()
            MsgBox("本日の利用可能時間を超えました。" & vbCr & "アシスト機能を使用するためにはログインをしてください")
            SaveSetting("Editor", "Run", objDoc.FullName, "False")
            Call Assist.切り替える(False)
            RunAssist = False
            Return
        End If

        If クレーム範囲.開始 < 選択位置 AndAlso
                選択位置 < クレーム範囲.終了 Then
            Try
                Call 入力した文字の色を変更する(選択位置, True, 10)
                NoRevDescription = GetNoRevDescription()
                Call ClaimAssist()
            Catch
            End Try
            Call アシスト実行の終了処理を行う()
            Return
        End If
        Dim 選択位置の文書範囲 As Definition.文書範囲 = 選択位置の段落の文書範囲を取得する()
        Dim 選択段落全体のText As String = ""
        現在の選択範囲 = objDoc.Range(objSelect.Start, objSelect.End)
        ' 現在の選択範囲 is captured before the paragraph is edited and reselected afterwards, since Word
        ' ranges shift with edits made before them; any error skips the rest of the block.
        Try
            ' Cleanup runs only when the selection is more than three characters past the
            ' paragraph start, so empty or very short paragraphs skip it.
            If 選択位置 > 選択位置の文書範囲.開始 + 3 Then
                Dim 段落全体の範囲 As Word.Range = objDoc.Range(選択位置の文書範囲.開始, 選択位置の文書範囲.終了)
                選択段落全体のText = Left(LTrim(段落全体の範囲.Text), 3)
                Call 先頭のスペースを調整する(段落全体の範囲.Start, 選択段落全体のText)
                Call 文中の不要文字を削除する(段落全体の範囲.Start, 段落全体の範囲.End)
                Call 次の図面の説明を挿入する(現在の選択範囲.Start, 現在の選択範囲.End, 段落全体の範囲.Text, 選択段落全体のText)

                Call リボンボタンの指示を実行する(段落全体の範囲, False, 現在の選択範囲)

                段落全体の範囲.Font.Color = Word.WdColor.wdColorAutomatic


                ' Revision display is turned off while the revision-free texts are read, and
                ' restored only if it was on before.
                Dim bShow As Boolean = objDoc.ShowRevisions
                If bShow Then objDoc.ShowRevisions = False
                Dim WorkDesc As String = GetNoRevDescRng(段落全体の範囲.Start, 段落全体の範囲.End)
                NoRevDescription = GetNoRevDesc()
                If bShow Then objDoc.ShowRevisions = True

                ' Keywords are built for this paragraph against the whole revision-free text;
                ' Description is re-read because the edits above changed the document, and then
                ' PaintColor colours the paragraph.
                Register = キーワードリストを取得する(WorkDesc, NoRevDescription, False, True)
                Description = GetDescription()
                Call PaintColor(段落全体の範囲.Start, 段落全体の範囲.End, Register, True)
                段落全体の範囲 = Nothing
            End If
            現在の選択範囲.Select()
            選択位置 = 現在の選択範囲.End
            現在の選択範囲 = Nothing
            ' 選択段落全体のText holds the first three characters after leading spaces, so a paragraph
            ' starting with 【図 moves the selection to the end of its line.
            If 選択段落全体のText.Contains("【図") Then objSelect.EndKey(Unit:=Word.WdUnits.wdLine, Extend:=Word.WdMovementType.wdMove)
        Catch
        End Try

        ' Recolours from the paragraph start, e.g. start 100 and 選択位置 130 give 30 characters.
        Call 入力した文字の色を変更する(選択位置, True, 選択位置 - 選択位置の文書範囲.開始)
        Call アシスト実行の終了処理を行う()

        PreArrow = -1
        ' A finished paragraph is backed up to the temp file while 自動保存 is on.
        Call AutoSave()

        ' The background rebuild is skipped while parameter fetching, a previous rebuild, or any
        ' of event3 to event5 is active.
        If 管理パラメータ取得中 OrElse キーワードリスト取得中 OrElse event3 OrElse event4 OrElse event5 Then
            Return
        End If

        ' The full keyword list is rebuilt off the UI thread. キーワードリスト取得中 marks it as running, and
        ' failures leave Register unchanged.
        キーワードリスト取得中 = True
        ' Register is replaced as a whole on a pool thread when the task finishes; nothing runs
        ' after the await.
        Await Task.WhenAll(Task.Run(Sub()
                                        Try
                                            Register = キーワードリストを取得する(NoRevDescription, NoRevDescription, True, False)
                                        Catch
                                        End Try
                                        キーワードリスト取得中 = False
                                    End Sub)).ConfigureAwait(False)

    End Sub

    Friend Structure 構成要素
        Friend 要素名 As String
        Friend 修飾語 As String
        Friend 末尾 As String
    End Structure


    ''' <summary>
    ''' Returns Nothing for empty input or for any failure in the pivot or list step, so callers
    ''' must check for Nothing.
    ''' </summary>
    Friend Async Function 明細書から取得する(objStr As String, Optional 並列処理する As Boolean = True) As Task(Of Definition.Origin())

        ' VB array bounds are upper bounds, so New Extraction(0) {} has one default element.
        Dim 全抽出結果() As Definition.Extraction = New Definition.Extraction(0) {}
        Dim ピボット() As Definition.Extraction = New Definition.Extraction(0) {}
        If String.IsNullOrEmpty(objStr) Then Return Nothing
        Dim str全長 As Integer = Len(objStr)
        Dim A改行 As Integer = InStr(1, objStr, vbCr, vbBinaryCompare)

        ' Text shorter than 2000 characters, text with no carriage return, or 並列処理する = False is
        ' processed in one call, and an exception there returns Nothing.
        If 並列処理する = False OrElse str全長 < 2000 OrElse A改行 = 0 Then
            Try
                全抽出結果 = 明細書からキーワードを取得する(objStr)
                GoTo JumpMB
            Catch
                Return Nothing
            End Try
        End If


        ' Split points at each sixth of the length, e.g. 6000 gives 1000, 2000, 3000, 4000 and
        ' 5000, with CInt rounding to the nearest integer; each point is then passed to
        ' 最後の改行に位置を合わせる.
        Dim 区切り位置1 As Integer = CInt(str全長 / 6)
        Dim 区切り位置2 As Integer = CInt(str全長 / 6 * 2)
        Dim 区切り位置3 As Integer = CInt(str全長 / 6 * 3)
        Dim 区切り位置4 As Integer = CInt(str全長 / 6 * 4)
        Dim 区切り位置5 As Integer = CInt(str全長 / 6 * 5)
        区切り位置1 = 最後の改行に位置を合わせる(objStr, 区切り位置1)
        区切り位置2 = 最後の改行に位置を合わせる(objStr, 区切り位置2)
        区切り位置3 = 最後の改行に位置を合わせる(objStr, 区切り位置3)
        区切り位置4 = 最後の改行に位置を合わせる(objStr, 区切り位置4)
        区切り位置5 = 最後の改行に位置を合わせる(objStr, 区切り位置5)

        ' Each piece runs on its own pool task, and a failure returns a one-element default array
        ' rather than faulting, so WhenAll does not throw on extraction errors.
        Dim t1 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 1, 区切り位置1))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        Dim t2 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      ' Middle pieces start at the previous split point
                                                                      ' and run up to the next, e.g. with 1000 and 2000
                                                                      ' this is Mid(objStr, 1000, 1000); the last piece
                                                                      ' runs from 区切り位置5 to the end.
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 区切り位置1, 区切り位置2 - 区切り位置1))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        Dim t3 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 区切り位置2, 区切り位置3 - 区切り位置2))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        Dim t4 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 区切り位置3, 区切り位置4 - 区切り位置3))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        Dim t5 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 区切り位置4, 区切り位置5 - 区切り位置4))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        Dim t6 As Task(Of Definition.Extraction()) = Task.Run(Function() As Definition.Extraction()
                                                                  Try
                                                                      Return 明細書からキーワードを取得する(Mid(objStr, 区切り位置5, Len(objStr) - 区切り位置5 + 1))
                                                                  Catch
                                                                      Return New Definition.Extraction(0) {}
                                                                  End Try

                                                              End Function
                                                              )
        ' After WhenAll, .Result does not block, and ConfigureAwait(False) lets the merge and the
        ' pivot run off the UI thread.
        Await Task.WhenAll(t1, t2, t3, t4, t5, t6).ConfigureAwait(False)

        Dim 抽出結果1() As Definition.Extraction = t1.Result
        Dim 抽出結果2() As Definition.Extraction = t2.Result
        Dim 抽出結果3() As Definition.Extraction = t3.Result
        Dim 抽出結果4() As Definition.Extraction = t4.Result
        Dim 抽出結果5() As Definition.Extraction = t5.Result
        Dim 抽出結果6() As Definition.Extraction = t6.Result
        全抽出結果 = New Definition.Extraction(抽出結果1.Length + 抽出結果2.Length + 抽出結果3.Length + 抽出結果4.Length + 抽出結果5.Length + 抽出結果6.Length) {}
        ' Each copy lands after the earlier pieces, so the results keep the order of the text.
        Array.Copy(抽出結果1, 全抽出結果, 抽出結果1.Length)
        Array.Copy(抽出結果2, 0, 全抽出結果, 抽出結果1.Length, 抽出結果2.Length)
        Array.Copy(抽出結果3, 0, 全抽出結果, 抽出結果1.Length + 抽出結果2.Length, 抽出結果3.Length)
        Array.Copy(抽出結果4, 0, 全抽出結果, 抽出結果1.Length + 抽出結果2.Length + 抽出結果3.Length, 抽出結果4.Length)
        Array.Copy(抽出結果5, 0, 全抽出結果, 抽出結果1.Length + 抽出結果2.Length + 抽出結果3.Length + 抽出結果4.Length, 抽出結果5.Length)
        Array.Copy(抽出結果6, 0, 全抽出結果, 抽出結果1.Length + 抽出結果2.Length + 抽出結果3.Length + 抽出結果4.Length + 抽出結果5.Length, 抽出結果6.Length)
' The sequential path and the merged parallel path meet here before the pivot and keyword list are
' built.
JumpMB:
        Try
            ピボット = ピボットを作成する(全抽出結果)
            Return キーワードリストを作成する(ピボット)
        Catch
            Return Nothing
        End Try

    End Function


End Module
