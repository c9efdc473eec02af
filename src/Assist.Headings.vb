' Completes the headings of a Japanese patent or utility-model document in Word when a 【 is typed,
' choosing the next heading, a closing 】 or the next numbered entry from the last heading before
' the caret. 墨付き括弧の入力補完をする loads the caret and the document text into the shared Description,
' classifies the heading, and passes the text to one of the insertion helpers. Each helper wraps
' its edit in UndoStart/UndoStop, paused screen updating and the BusyComp and
' IgnoreWindowselectchange flags. 実用新案である reads the same Description to choose between 発明 and 考案
' wording, so Description must be refreshed before it is called. The remaining routines switch the
' ribbon's assist controls from registry settings, decide whether assist may be turned on, and
' bracket an assist run with paired start and end steps.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Word.WdUnits
Imports Microsoft.Office.Interop.Word.WdMovementType
Imports Microsoft.Office.Interop.Word.WdCollapseDirection

Partial Module Assist
    ''' <summary>
    ''' Finds the last usable heading that starts before the caret and inserts what follows it; with
    ''' no such heading, or no closing 】 after it, only a 】 is added after the caret, which stays
    ''' between the brackets.
    ''' </summary>
    Private Sub 墨付き括弧の入力補完をする()
        ' The empty Catch swallows every exception, so unexpected text leaves the document
        ' unchanged; for example, a 【書類名】 or title heading with no later paragraph mark gives Mid
        ' a negative length, which throws and inserts nothing.
        Try
            Position = GetCaret()
            Description = GetDescription()
            Dim temp As String
            ' temp stops at 選択位置, so the backward search cannot see brackets after the caret, and
            ' it can be blanked below without touching Description.
            temp = Left(Description, 選択位置)

            Dim 開始カッコの位置 As Integer
            Do
                開始カッコの位置 = InStrRev(temp, "【", 選択位置 - 2)
                If 開始カッコの位置 = 0 Then
                    文字を挿入する("】", True, False)
                    Exit Sub
                End If
                ' A bracket whose first character is a digit or 数, 表 or 化 is not treated as a
                ' heading: it is blanked out, so the next search from the same start finds the
                ' bracket before it.
                If Not Mid(temp, 開始カッコの位置 + 1, 1) Like "[0-9０-９数表化]" Then Exit Do
                Mid(temp, 開始カッコの位置, 1) = "　"
            Loop

            Dim 終了カッコの位置 As Integer
            終了カッコの位置 = InStr(開始カッコの位置, Description, "】")
            If 終了カッコの位置 = 0 Then
                文字を挿入する("】", True, False)
                Exit Sub
            End If

            Dim 名称 As String
            名称 = Mid(Description, 開始カッコの位置, 終了カッコの位置 - 開始カッコの位置 + 1)
            名称 = 名称.Replace("　", "")
            名称 = 名称.Replace(" ", "")
            名称 = 名称.Replace(vbCr, "")

            ' 先頭から文字を挿入する replaces the whole current line with the next heading, while 文字を挿入する
            ' writes only at the caret.
            Select Case 名称
                Case "【書類名】"

                    Dim iGet As Integer
                    ' The document type is read from the character after the five-character label
                    ' (start + 5) up to, but not including, the next paragraph mark; starting the
                    ' mark search at start + 2 skips the 【.
                    iGet = InStr(開始カッコの位置 + 2, Description, vbCr, vbTextCompare)
                    Dim objStr As String
                    objStr = Mid(Description, 開始カッコの位置 + 5, iGet - 開始カッコの位置 - 5)
                    objStr = objStr.Replace("【書類名】", "")
                    objStr = objStr.Replace("　", "")
                    objStr = objStr.Replace(" ", "")
                    objStr = objStr.Replace(vbCr, "")
                    If objStr.Equals("明細書") Then
                        If 実用新案である() Then
                            先頭から文字を挿入する("【考案の名称】")
                        Else
                            先頭から文字を挿入する("【発明の名称】")
                        End If
                    ElseIf objStr.Equals("特許請求の範囲") OrElse objStr.Equals("特許請求の範囲") OrElse objStr.Equals("実用新案登録請求の範囲") Then
                        先頭から文字を挿入する("【請求項１】" & vbCr & "　")
                    ElseIf objStr.Equals("要約書") Then
                        先頭から文字を挿入する("【要約】" & vbCr & "【課題】　" & vbCr)
                    End If

                Case "【発明の名称】"

                    Dim iGet As Integer
                    iGet = InStr(終了カッコの位置, Description, vbCr, vbBinaryCompare)
                    Dim objStr As String
                    ' The text after 】 up to and including the next paragraph mark is taken and
                    ' the mark stripped, so a title line with nothing after 】 yields an empty
                    ' title and only an indented blank line is inserted.
                    objStr = Mid(Description, 終了カッコの位置 + 1, iGet - 終了カッコの位置)
                    objStr = objStr.Replace(vbCr, "")
                    If String.IsNullOrEmpty(objStr) Then
                        先頭から文字を挿入する("【技術分野】" & vbCr & "　")
                    Else
                        先頭から文字を挿入する("【技術分野】" & vbCr & "　本発明は、" & objStr & "に関する。" & vbCr)
                    End If

                Case "【考案の名称】"

                    Dim iGet As Integer
                    iGet = InStr(終了カッコの位置, Description, vbCr, vbBinaryCompare)
                    Dim objStr As String
                    ' Same extraction as for 【発明の名称】, with 本考案 wording.
                    objStr = Mid(Description, 終了カッコの位置 + 1, iGet - 終了カッコの位置)
                    objStr = objStr.Replace(vbCr, "")
                    If String.IsNullOrEmpty(objStr) Then
                        先頭から文字を挿入する("【技術分野】" & vbCr & "　")
                    Else
                        先頭から文字を挿入する("【技術分野】" & vbCr & "　本考案は、" & objStr & "に関する。" & vbCr)
                    End If

                Case "【技術分野】"

                    先頭から文字を挿入する("【背景技術】" & vbCr & "　")

                Case "【背景技術】"

                    Dim iGet As Integer
                    Dim objStr As String

                    ' 先行技術文献
                    iGet = UseShortForm(特許文献リスト, 特許文献リスト(0).名称)
                    If iGet = -1 Then Exit Sub
                    ' Any （PCT） marker is dropped. 【非特許文献】 gets a 【非特許文献１】 entry below it, any
                    ' other choice is written as the first entry under 【特許文献】, and the True
                    ' argument makes the block replace the character just typed.
                    objStr = 特許文献リスト(iGet).名称.Replace("（PCT）", "")
                    If objStr.Equals("【非特許文献】") Then
                        文字を挿入する("【先行技術文献】" & vbCr & "　" & "【非特許文献】" & vbCr & "　　" & "【非特許文献１】" & vbCr, False, True)
                    Else
                        文字を挿入する("【先行技術文献】" & vbCr & "　" & "【特許文献】" & vbCr & "　　" & objStr & vbCr, False, True)
                    End If

                Case "【発明が解決しようとする課題】"

                    先頭から文字を挿入する("【課題を解決するための手段】" & vbCr & "　")

                Case "【考案が解決しようとする課題】"

                    先頭から文字を挿入する("【課題を解決するための手段】" & vbCr & "　")

                Case "【課題を解決するための手段】"

                    If 実用新案である() Then
                        先頭から文字を挿入する("【考案の効果】" & vbCr & "　")
                    Else
                        先頭から文字を挿入する("【発明の効果】" & vbCr & "　")
                    End If

                Case "【発明の効果】"

                    先頭から文字を挿入する("【図面の簡単な説明】" & vbCr & "　　【図１】")

                Case "【考案の効果】"

                    先頭から文字を挿入する("【図面の簡単な説明】" & vbCr & "　　【図１】")

                Case Else
                    Dim objStr As String = 名称

                    '　特許文献
                    If Len(objStr) > 5 AndAlso Left(objStr, 5).Equals("【特許文献") Then
                        Dim iGet As Integer
                        iGet = 文字列の中から数字を取得する(objStr) + 1

                        Dim 候補() As Keyword
                        ' 候補 has one slot more than 特許文献リスト: slot 0 holds the heading pair, and
                        ' slots 1 onward hold the list entries shifted by one.
                        ReDim 候補(UBound(特許文献リスト) + 1)

                        If 実用新案である() Then
                            候補(0).名称 = "【考案の概要】" & vbCr & "【考案が解決しようとする課題】"
                        Else
                            候補(0).名称 = "【発明の概要】" & vbCr & "【発明が解決しようとする課題】"
                        End If

                        For i = 1 To UBound(特許文献リスト) + 1
                            候補(i).名称 = 特許文献リスト(i - 1).名称.Replace("１", StrConv(iGet, VbStrConv.Wide))
                        Next

                        ' Every 符号 is set to an empty string so no candidate carries one.
                        For i = 0 To UBound(候補)
                            候補(i).符号 = ""
                        Next

                        iGet = UseShortForm(候補, 候補(0).名称)
                        If iGet = -1 Then Exit Sub
                        With objSelect
                            ' A chosen 【非特許文献】 becomes a subheading: MoveLeft steps in front of
                            ' the typed 【, InsertAfter adds a one-space indent there, and
                            ' MoveRight returns the caret past the 【, which is then completed by
                            ' 非特許文献】 and a first entry on the next line.
                            If 候補(iGet).名称.Equals("【非特許文献】") Then

                                UndoStart()
                                画面更新を停止する(False)

                                .MoveLeft(wdCharacter, 1, wdMove)
                                .InsertAfter("　")
                                .MoveRight(wdCharacter, 2, wdMove)

                                画面更新を開始する()
                                UndoStop()

                                文字を挿入する("非特許文献】" & vbCr & "　　【非特許文献１】", False, False)

                            ElseIf iGet >= 1 Then

                                ' A numbered entry is indented by two full-width spaces in the
                                ' same way, and its full name then replaces the typed 【; choice 0
                                ' instead replaces the whole line with the 概要 headings.
                                UndoStart()
                                画面更新を停止する(False)

                                .MoveLeft(wdCharacter, 1, wdMove)
                                .InsertAfter("　　")
                                .MoveRight(wdCharacter, 2, wdMove)

                                画面更新を開始する()
                                UndoStop()

                                文字を挿入する(候補(iGet).名称, False, True)
                            Else
                                先頭から文字を挿入する(候補(iGet).名称 & vbCr & "　")
                            End If
                        End With
                        '　非特許文献
                    ElseIf Len(objStr) > 6 AndAlso Left(objStr, 6).Equals("【非特許文献") Then
                        Dim nNo As Integer
                        ' Only two candidates here: the 概要 headings and the next number, e.g.
                        ' digits 1 give 【非特許文献２】.
                        nNo = 文字列の中から数字を取得する(objStr) + 1
                        Dim 候補(1) As Keyword
                        If 実用新案である() Then
                            候補(0).名称 = "【考案の概要】" & vbCr & "【考案が解決しようとする課題】" & vbCr
                        Else
                            候補(0).名称 = "【発明の概要】" & vbCr & "【発明が解決しようとする課題】" & vbCr
                        End If
                        候補(1).名称 = "【非特許文献" & StrConv(nNo, VbStrConv.Wide) & "】"
                        For i = 0 To UBound(候補)
                            候補(i).符号 = ""
                        Next
                        Dim iGet As Integer
                        iGet = UseShortForm(候補, 候補(0).名称)
                        If iGet = -1 Then Exit Sub
                        ' Choice 0 skips the indent and replaces only the typed character; the
                        ' trailing paragraph mark in its name starts the next line.
                        If iGet >= 1 Then

                            UndoStart()
                            画面更新を停止する(False)
                            With objSelect
                                .MoveLeft(wdCharacter, 1, wdMove)
                                .InsertAfter("　　")
                                .MoveRight(wdCharacter, 2, wdMove)
                            End With
                            画面更新を開始する()
                            UndoStop()
                        End If
                        文字を挿入する(候補(iGet).名称, False, True)

                    ElseIf Len(objStr) > 2 AndAlso Left(objStr, 2).Equals("【図") Then

                        ' Both figure entries such as 【図１】 and 【図面の簡単な説明】 itself start with 【図, so
                        ' either leads to the embodiment heading.
                        If 実用新案である() Then
                            先頭から文字を挿入する("【考案を実施するための形態】" & vbCr & "　")
                        Else
                            先頭から文字を挿入する("【発明を実施するための形態】" & vbCr & "　")
                        End If

                    ElseIf Len(objStr) > 4 AndAlso Left(objStr, 4).Equals("【請求項") Then
                        Dim iGet As Integer

                        ' The typed 【 is kept and completed: after 【請求項3】 this inserts 請求項４】, a
                        ' paragraph mark and a full-width space.
                        iGet = 文字列の中から数字を取得する(objStr) + 1
                        文字を挿入する("請求項" & StrConv(iGet, VbStrConv.Wide) & "】" & vbCr & "　", False, False)
                    End If

            End Select
        Catch
        End Try
    End Sub

    Public Function 実用新案である() As Boolean
        ' Any one of the listed utility-model terms anywhere in Description makes the whole
        ' document count as a utility model.
        If String.IsNullOrEmpty(Description) Then
            実用新案である = False
        ElseIf Description.Contains("実用新案登録願") OrElse Description.Contains("実用新案登録請求の範囲") OrElse Description.Contains("考案の効果") OrElse Description.Contains("考案を実施するための形態") OrElse Description.Contains("考案の名称") Then
            実用新案である = True
        Else
            実用新案である = False
        End If
    End Function

    ''' <summary>
    ''' Replaces the whole line holding character position 開始位置 with Insertword and leaves the caret
    ''' after it.
    ''' </summary>
    Private Sub 文中の先頭から文字を挿入する(ByVal 開始位置 As Integer, ByVal Insertword As String)

        ' Both flags stay raised for the whole edit and are lowered after the Try, so a failed
        ' edit still clears them and still restores screen updating and the undo grouping.
        IgnoreWindowselectchange = True
        BusyComp = True

        UndoStart()
        画面更新を停止する(False)

        Try
            objDoc.Range(開始位置, 開始位置).Select()
            objApp.Selection.Expand(wdLine)
            objApp.Selection.Text = Insertword
            objApp.Selection.Collapse(wdCollapseEnd)
        Catch
        End Try

        画面更新を開始する()
        UndoStop()

        BusyComp = False
        IgnoreWindowselectchange = False

    End Sub

    ''' <summary>
    ''' Like 文中の先頭から文字を挿入する, but uses the line under the current selection, so the line holding the
    ''' typed 【 is replaced entirely.
    ''' </summary>
    Private Sub 先頭から文字を挿入する(ByVal Insertword As String)

        IgnoreWindowselectchange = True
        BusyComp = True

        UndoStart()
        画面更新を停止する(False)

        Try
            objApp.Selection.Expand(wdLine)
            objApp.Selection.Text = Insertword
            objApp.Selection.Collapse(wdCollapseEnd)
        Catch
        End Try

        画面更新を開始する()
        UndoStop()

        BusyComp = False
        IgnoreWindowselectchange = False

    End Sub

    Private Sub 文中に文字を挿入する(ByVal 挿入開始位置 As Integer, ByVal 削除文字数 As Integer, ByVal Insertword As String)
        Dim 挿入終了位置 As Integer
        挿入終了位置 = 挿入開始位置 + 削除文字数

        IgnoreWindowselectchange = True
        BusyComp = True

        UndoStart()
        画面更新を停止する(False)

        Try
            objDoc.Range(挿入開始位置, 挿入終了位置).Text = Insertword
            objDoc.Range(挿入開始位置 + Len(Insertword), 挿入開始位置 + Len(Insertword)).Select()
        Catch
        End Try

        画面更新を開始する()
        UndoStop()

        BusyComp = False
        IgnoreWindowselectchange = False

    End Sub

    ''' <summary>
    ''' Inserts Insertword at the caret. 入力文字を置き換える makes it replace the character just typed
    ''' (the 【), and CursorBack leaves the caret before the inserted text, as for a closing 】.
    ''' </summary>
    Private Sub 文字を挿入する(ByVal Insertword As String, ByVal CursorBack As Boolean, ByVal 入力文字を置き換える As Boolean)

        IgnoreWindowselectchange = True
        BusyComp = True

        UndoStart()
        画面更新を停止する(False)

        Try
            ' Works from the selection's end, so only the single character before End can be
            ' replaced. Example: End 20, replacing, Insertword 【非特許文献２】 of 8 characters: range 19
            ' to 20 is overwritten and the caret lands at 27.
            Dim 挿入終了位置 As Integer = objSelect.End
            Dim 挿入開始位置 As Integer = If(入力文字を置き換える, 挿入終了位置 - 1, 挿入終了位置)
            objDoc.Range(挿入開始位置, 挿入終了位置).Text = Insertword
            Dim カーソル位置 As Integer = If(CursorBack, 挿入開始位置, 挿入開始位置 + Len(Insertword))
            objDoc.Range(カーソル位置, カーソル位置).Select()
        Catch
        End Try

        画面更新を開始する()
        UndoStop()

        BusyComp = False
        IgnoreWindowselectchange = False

    End Sub

    ''' <summary>
    ''' Joins every half- or full-width digit in order, wherever it sits, and converts the result
    ''' with CInt: 【請求項12】 gives 12. With no digit, CInt of an empty string throws, which ends in
    ''' the caller's Catch.
    ''' </summary>
    Private Function 文字列の中から数字を取得する(ByVal objStr As String) As Integer
        Dim Str As String = ""
        For i As Integer = 1 To Len(objStr)
            If Mid(objStr, i, 1) Like "[０-９0-9]" Then Str = Str & Mid(objStr, i, 1)
        Next
        文字列の中から数字を取得する = CInt(Str)
    End Function

    ''' <summary>
    ''' Must be paired with アシスト実行の終了処理を行う, which reverses these steps in the opposite order.
    ''' </summary>
    Friend Sub アシスト実行の開始処理を行う()
        BusyComp = True
        CursorToNormal()
        UndoStart()
        画面更新を停止する(True)
    End Sub

    Friend Sub アシスト実行の終了処理を行う()
        画面更新を開始する()
        UndoStop()
        CursorClear()
        BusyComp = False
    End Sub

    Private Sub アシストボタン有効化()
        ' One failing control assignment skips to the next line instead of aborting the rest.
        On Error Resume Next

        With Globals.Ribbons.Ribbon1
            ．アシストボタン1.Checked = True
            ．アシストボタン2.Checked = True
            ．マークボタン1.Checked = True
            ．マークボタン2.Checked = True
            マークボタンChecked = True

            ' Width holds Full or Half; any other value, including the empty default, leaves both
            ' width buttons and the 自動全角/自動半角 flags unchanged.
            If GetSetting("Editor", "Assist", "Width", "") = "Full" Then
                ．自動全角ボタン.Checked = True
                ．自動半角ボタン.Checked = False
                自動全角 = True
                自動半角 = False
            End If

            If GetSetting("Editor", "Assist", "Width", "") = "Half" Then
                ．自動全角ボタン.Checked = False
                ．自動半角ボタン.Checked = True
                自動全角 = False
                自動半角 = True
            End If

            ' Options are stored as the strings True and False; anything other than True,
            ' including a missing value, unchecks the button.
            If GetSetting("Editor", "Assist", "RemoveZenki", "False") = "True" Then
                ．前記削除ボタン．Checked = True
            Else
                ．前記削除ボタン．Checked = False
            End If

            If GetSetting("Editor", "Assist", "Connect", "False") = "True" Then
                ．文連結ボタン．Checked = True
            Else
                ．文連結ボタン．Checked = False
            End If

            If GetSetting("Editor", "Assist", "RemoveDoubleVbCr", "False") = "True" Then
                ．重複改行削除ボタン．Checked = True
            Else
                ．重複改行削除ボタン．Checked = False
            End If

            ' Exactly one list-style button ends up checked: 2, 3 and 4 pick the three named
            ' styles, and any other value, including the default Q, picks 縦分解型ボタン.
            Select Case GetSetting("Editor", "POS", "SignList", "Q")
                Case "2"
                    ．縦分解型ボタン．Checked = False
                    ．縦型ボタン．Checked = True
                    ．横型ボタン．Checked = False
                    ．符号のみボタン．Checked = False
                Case "3"
                    ．縦分解型ボタン．Checked = False
                    ．縦型ボタン．Checked = False
                    ．横型ボタン．Checked = True
                    ．符号のみボタン．Checked = False
                Case "4"
                    ．縦分解型ボタン．Checked = False
                    ．縦型ボタン．Checked = False
                    ．横型ボタン．Checked = False
                    ．符号のみボタン．Checked = True
                Case Else
                    ．縦分解型ボタン．Checked = True
                    ．縦型ボタン．Checked = False
                    ．横型ボタン．Checked = False
                    ．符号のみボタン．Checked = False
            End Select

            ．自動全角ボタン.Enabled = True
            ．自動半角ボタン.Enabled = True
            ．前記削除ボタン．Enabled = True
            ．文連結ボタン．Enabled = True
            ．重複改行削除ボタン．Enabled = True
            ．戻るボタン．Enabled = True
            ．進むボタン．Enabled = True
            ．符号付与ボタン．Enabled = True
            ．符号一覧ボタン．Enabled = True
            ．縦分解型ボタン．Enabled = True
            ．縦型ボタン．Enabled = True
            ．横型ボタン．Enabled = True
            ．符号のみボタン．Enabled = True
            ．自動保存ボタン．Enabled = True
        End With

    End Sub

    ''' <summary>
    ''' Unchecks the assist and mark buttons and disables the dependent controls, leaving their
    ''' checked states; アシストボタン有効化 re-reads them from the settings anyway.
    ''' </summary>
    Friend Sub アシストボタン無効化()
        On Error Resume Next

        With Globals.Ribbons.Ribbon1
            ．アシストボタン1.Checked = False
            ．アシストボタン2.Checked = False
            ．マークボタン1.Checked = False
            ．マークボタン2.Checked = False
            マークボタンChecked = False

            ．自動全角ボタン.Enabled = False
            ．自動半角ボタン.Enabled = False
            ．前記削除ボタン．Enabled = False
            ．文連結ボタン．Enabled = False
            ．重複改行削除ボタン．Enabled = False
            ．戻るボタン．Enabled = False
            ．進むボタン．Enabled = False
            ．符号付与ボタン．Enabled = False
            ．符号一覧ボタン．Enabled = False
            ．縦分解型ボタン．Enabled = False
            ．縦型ボタン．Enabled = False
            ．横型ボタン．Enabled = False
            ．符号のみボタン．Enabled = False
            ．自動保存ボタン．Enabled = False
            自動全角 = False
            自動半角 = False
        End With

    End Sub

    ''' <summary>
    ''' An unchecked button always passes, as does an empty document or one holding only a paragraph
    ''' mark. A document flagged by 表や画像がドキュメントにあって使用できないドキュメント is refused, and a document
    ''' containing none of the listed heading markers needs the user's consent; each refusal
    ''' unchecks the button.
    ''' </summary>
    Friend Function 入力支援を切り替えてよいか(ByRef button As Microsoft.Office.Tools.Ribbon.RibbonToggleButton) As Boolean
        If Not button.Checked Then Return True

        Description = GetDescription()
        If String.IsNullOrEmpty(Description) OrElse Description.Equals(vbCr, StringComparison.Ordinal) Then Return True
        If 表や画像がドキュメントにあって使用できないドキュメント(Description) Then
            If button.Checked Then button.Checked = False
            Return False
        End If
        If Description.Contains("【書類名】") = False AndAlso Description.Contains("【発明") = False AndAlso Description.Contains("【考案") = False AndAlso
           Description.Contains("【技術分野") = False AndAlso Description.Contains("【背景") = False AndAlso Description.Contains("【課題") = False AndAlso
           Description.Contains("【図") = False AndAlso Description.Contains("【０") = False AndAlso Description.Contains("【請求項") = False Then
            If MessageBox.Show("入力支援を開始しますか？", "入力支援",
                MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = DialogResult.No Then
                If button.Checked Then button.Checked = False
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Any error while setting the width is ignored.
    ''' </summary>
    Friend Sub 全角にする(ByVal rng As Microsoft.Office.Interop.Word.Range)
        Try
            rng.CharacterWidth = Microsoft.Office.Interop.Word.WdCharacterWidth.wdWidthFullWidth
        Catch
        End Try
    End Sub

End Module
