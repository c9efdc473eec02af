' Gives typing-time assistance in a Word document. 文中処理 reads a short window of text before the
' shared caret position 選択位置 and sends it to one of several paths: bracket completion, heading
' insertion, figure-description completion, keyword coloring after "、", or general completion. The
' GetNoRev helpers read document text with line breaks made uniform and fall back to the cached
' NoRevDescription or "" when reading fails. 部分的に着色する finds registered keywords near the caret and
' recolors every occurrence across 明細書範囲. All of this works on module state shared with other
' code: objDoc, objSelect, 選択位置, Description, NoRevDescription, Register and the range fields.
Imports Microsoft.Office.Interop.Word
Partial Friend Module Assist
    ''' <summary>
    ''' Returns True only from the "、" coloring path; other paths return False or the result of
    ''' 入力補完をする.
    ''' </summary>
    Friend Function 文中処理(CursorBack As Boolean) As Boolean
        Dim 対象の記号 As String
        ' The window holds 12 characters once the caret is past 12, and otherwise 7. For example,
        ' 選択位置 = 10 reads Range(3, 10). Positions 7 and below skip all assistance.
        If 選択位置 <= 7 Then
            Return False

        ElseIf 選択位置 > 12 Then
            対象の記号 = objDoc.Range(選択位置 - 12, 選択位置).Text
        Else
            対象の記号 = objDoc.Range(選択位置 - 7, 選択位置).Text
        End If
        ' When the last typed character is an opening bracket, only bracket completion runs, and
        ' the caret is not adjusted here.
        If Right(対象の記号, 1) Like "[（(「『［<]" Then
            Call 括弧を補完する(Right(対象の記号, 1), CursorBack)
            Return False
        End If


        ' The caret moves back one after the window has already been read, so 対象の記号 still reflects
        ' the original position.
        If CursorBack Then 選択位置 -= 1

        If RunForm Then Return False
        Call 文中に書類名をセットする(対象の記号)
        ' AndAlso short-circuits, so 図面の説明の補完をする runs only when figure text exists and the window
        ' contains 図. A True result ends processing.
        If Not String.IsNullOrEmpty(図面文字(0)) AndAlso 対象の記号.Contains("図") AndAlso 図面の説明の補完をする(対象の記号) Then Return False
        ' The bounds are exclusive. A caret strictly inside 課題解決手段範囲 gets no coloring or
        ' completion.
        If 課題解決手段範囲.開始 < 選択位置 AndAlso 選択位置 < 課題解決手段範囲.終了 Then Return False

        If Right(対象の記号, 1).Equals("、", StringComparison.Ordinal) Then
            ' Coloring runs between UndoStart and UndoStop with screen updates paused. The empty
            ' Catch makes sure updates and undo grouping are still restored if coloring throws.
            UndoStart()
            画面更新を停止する(True)
            Try
                部分的に着色する(選択位置)
            Catch
            End Try
            画面更新を開始する()
            UndoStop()
            Return True
        Else
            Return 入力補完をする()
        End If


    End Function
    ''' <summary>
    ''' The start is found backward from the caret using a two-character pattern: a closing mark,
    ''' space or break followed by a vertical tab or CR. The end is the caret itself.
    ''' </summary>
    Friend Function 選択位置の段落の文書範囲を取得する() As 文書範囲
        With 選択位置の段落の文書範囲を取得する
            .開始 = 前方の位置を取得する(Description, 選択位置, "[。>＞)）】」\] " & ChrW(&H3000) & vbVerticalTab & vbCr & "][" & vbVerticalTab & vbCr & "]", 2)
            .終了 = 選択位置
        End With
    End Function
    ''' <summary>
    ''' Hides revisions while reading so the text reflects that view, then restores the previous
    ''' ShowRevisions value on both the normal path and the error path.
    ''' </summary>
    Friend Function GetNoRevDescriptionRng(開始 As Integer, 終了 As Integer) As String
        Dim 表示フラグ As Boolean = False
        Try
            With objDoc
                表示フラグ = .ShowRevisions
                If 表示フラグ Then .ShowRevisions = False
                Dim 整えた文字列 As String = 改行を整える(.Range(開始, 終了).Text)
                If 表示フラグ Then .ShowRevisions = True
                Return If(String.IsNullOrEmpty(整えた文字列), "", 整えた文字列)
            End With
        Catch
            If 表示フラグ Then objDoc.ShowRevisions = True
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole main text story. On empty text or an error, it returns the existing
    ''' NoRevDescription unchanged, so the cached copy survives failures.
    ''' </summary>
    Friend Function GetNoRevDescription() As String
        Dim 表示フラグ As Boolean = False
        Try
            表示フラグ = objDoc.ShowRevisions
            If 表示フラグ Then objDoc.ShowRevisions = False
            Dim 整えた文字列 As String = 改行を整える(objDoc.StoryRanges(WdStoryType.wdMainTextStory).Text)
            If 表示フラグ Then objDoc.ShowRevisions = True
            Return If(String.IsNullOrEmpty(整えた文字列), NoRevDescription, 整えた文字列)
        Catch
            If 表示フラグ Then objDoc.ShowRevisions = True
            Return NoRevDescription
        End Try
    End Function
    ''' <summary>
    ''' Leaves ShowRevisions alone. 部分的に着色する switches it off itself around its calls.
    ''' </summary>
    Friend Function GetNoRevDescRng(開始 As Integer, 終了 As Integer) As String
        Try
            Dim 整えた文字列 As String = 改行を整える(objDoc.Range(開始, 終了).Text)
            Return If(String.IsNullOrEmpty(整えた文字列), "", 整えた文字列)
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads the full document range rather than the main story, with the same fallback to
    ''' NoRevDescription.
    ''' </summary>
    Friend Function GetNoRevDesc() As String
        Try
            Dim 整えた文字列 As String = 改行を整える(objDoc.Range.Text)
            Return If(String.IsNullOrEmpty(整えた文字列), NoRevDescription, 整えた文字列)
        Catch
            Return NoRevDescription
        End Try
    End Function
    Friend Function 改行を整える(objstr As String) As String
        ' Word stores manual line breaks as character 11. Turning them into CR lets callers treat
        ' both kinds of break as paragraph ends.
        objstr = objstr.Replace(ChrW(11), ChrW(13))
        objstr = objstr.Replace(vbVerticalTab, vbCr)
        Return objstr
    End Function
    Friend Sub 部分的に着色する(obj選択位置 As Integer, Optional 英数字なくても戻らない As Boolean = False, Optional 直近に符号がなければ処理を終了する As Boolean = True, Optional 段落単位でキーワードを拾う As Boolean = False)
        Dim ReadStart As Integer

        Try

            ' Outside MagicSelect mode, a caret outside 要約書範囲 clears any MagicSelectColor shading
            ' first.
            If Not RunMagicSelect Then
                If 要約書範囲.開始 > obj選択位置 OrElse obj選択位置 > 要約書範囲.終了 Then
                    If シェーディングがある(MagicSelectColor) Then
                        Call シェーディングを削除する(MagicSelectColor)
                    End If
                End If
            End If
            If 直近に符号がなければ処理を終了する Then

                ' ReadStart is the position just after the nearest preceding "、", "。", ideographic
                ' space or CR.
                ReadStart = 前方の位置を取得する(Description, obj選択位置, "[、。" & ChrW(&H3000) & vbCr & "]", 1)

                If ReadStart < 1 Then Exit Sub
                ' The text from that delimiter up to the caret is searched for a full- or
                ' half-width Latin letter, Greek letter or digit. Without one, the method exits
                ' unless 英数字なくても戻らない is set.
                Dim 前符号までの文字列 As String = Mid(Description, ReadStart, obj選択位置 - ReadStart)
                Dim 英数字はある = False
                For Each s In 前符号までの文字列
                    If CStr(s) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" Then
                        英数字はある = True
                        Exit For
                    End If
                Next
                If 英数字はある = False AndAlso 英数字なくても戻らない = False Then Exit Sub
            End If
        Catch
            Exit Sub
        End Try
        Dim Rng As 文書範囲
        With Rng
            ' The span runs back to a closing mark or break and forward to the next closing mark
            ' or break around the caret.
            .開始 = 前方の位置を取得する(Description, obj選択位置, "[。>＞)）】」\] " & ChrW(&H3000) & vbVerticalTab & vbCr & "][" & vbVerticalTab & vbCr & "]", 2)
            .終了 = 後方の位置を取得する(Description, obj選択位置, "[。>＞)）】」\]" & vbVerticalTab & vbCr & "]", 1)
            Try
                ' The current selection is saved and reselected at the end, because the coloring
                ' calls may move it.
                Dim selstart As Integer = objSelect.Start
                Dim selEnd As Integer = objSelect.End
                ' Spans of 3 characters or fewer are skipped.
                If .終了 > .開始 + 3 Then
                    Dim 表示フラグ As Boolean = objDoc.ShowRevisions
                    If 表示フラグ Then objDoc.ShowRevisions = False
                    Dim DesAfterIns As String
                    ' When the preceding check was bypassed, ReadStart is still 0, so this branch
                    ' reads from the document start to .終了.
                    If 段落単位でキーワードを拾う Then
                        DesAfterIns = GetNoRevDescRng(.開始, .終了)
                    Else
                        DesAfterIns = GetNoRevDescRng(ReadStart, .終了)
                    End If
                    ' The keyword list is always built from the whole span, while DesAfterIns
                    ' decides which of those keywords count as matched.
                    Dim DstrAfterIns = GetNoRevDescRng(.開始, .終了)
                    NoRevDescription = GetNoRevDesc()
                    If 表示フラグ Then objDoc.ShowRevisions = True
                    Register = キーワードリストを取得する(DstrAfterIns, NoRevDescription, False, True)
                    If Register Is Nothing Then Exit Sub
                    ' Slot 0 is left at its default, and matches are stored from index 1 with i as
                    ' the next free index.
                    Dim List(1) As List, i As Integer = 1
                    For Each k In Register
                        If Not IsNothing(k.名称) Then
                            ' InStr with CompareMethod.Text matches without regard to case.
                            If InStr(DesAfterIns, k.名称, CompareMethod.Text) > 0 Then
                                ReDim Preserve List(i)
                                List(i) = k : i += 1
                            End If
                        End If
                    Next
                    ' If nothing matched, List(1) keeps its default value and the method exits.
                    If List(1).名称と符号 Is Nothing Then Exit Sub

                    With 明細書範囲
                        Dim ts() As 書類名 = 書類名リストを取得する()
                        明細書範囲 = 書類範囲を取得する("", ts, True)
                        If 明細書範囲.開始 < 明細書範囲.終了 Then
                            For Each k In Register
                                If Not IsNothing(k.名称) Then
                                    For Each l In List
                                        ' Registered names that contain a matched name but differ
                                        ' from it are appended too, so longer compound keywords
                                        ' get recolored as well.
                                        If Not IsNothing(l.名称) AndAlso k.名称.Contains(l.名称) AndAlso Not k.名称.Equals(l.名称, StringComparison.Ordinal) Then
                                            ReDim Preserve List(i)
                                            List(i) = k : i += 1
                                        End If
                                    Next
                                End If
                            Next
                            ' Sorts indexes 1 to UBound by descending name length. For example,
                            ' lengths [2,5,3] become [3,5,2] after the swap with index 3, then
                            ' [5,3,2] after the swap with index 2.
                            For n As Integer = 1 To UBound(List)
                                For m As Integer = UBound(List) To n Step -1
                                    If Len(List(n).名称) < Len(List(m).名称) Then
                                        Dim 退避 = List(n)
                                        List(n) = List(m)
                                        List(m) = 退避
                                    End If
                                Next
                            Next
                            For Each item In List
                                ' Each listed name is passed with wdColorAutomatic over the 明細書範囲
                                ' span before PaintColor applies the list.
                                Call ReplaceFuzzyOnlyColor(item.名称, WdColor.wdColorAutomatic, 明細書範囲.開始, 明細書範囲.終了)
                            Next
                            Call PaintColor(明細書範囲.開始, 明細書範囲.終了, List, True)
                        End If
                    End With
                    objDoc.Range(selstart, selEnd).Select()
                End If
            Catch
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Acts only when the caret sits right after a heading word typed at the very start of the
    ''' document, so 選択位置 equals the word's length plus 1. For example, "明細書" gives 4.
    ''' </summary>
    Private Sub 文頭に書類名をセットする()
        Try
            If 選択位置 = 1 AndAlso objDoc.Range(0, 1).Text.Equals("【", StringComparison.Ordinal) Then
                Position = getCarret.GetCaret()
                ' A return of -1 means no template entry was chosen, and nothing is inserted.
                Dim セット位置 As Integer = UseShortForm(テンプレート書類名, "【書類名】明細書")
                If セット位置 = -1 Then Exit Sub
                Dim str As String = テンプレート書類名(セット位置).名称
                ' "（PCT）" is removed before the Select Case, so PCT template names fall into the
                ' same cases as their plain forms.
                str = str.Replace("（PCT）", "")
                Select Case str
                    Case "【書類名】明細書（特許）"
                        str = str.Replace("（特許）", "")
                        str += vbCr & "【発明の名称】"
                    Case "【書類名】明細書（実用新案）"
                        str = str.Replace("（実用新案）", "")
                        str += vbCr & "【考案の名称】"
                    Case "【書類名】請求の範囲"
                        str += vbCr & "【請求項１】" & vbCr & ChrW(&H3000)
                    Case "【書類名】特許請求の範囲"
                        str += vbCr & "【請求項１】" & vbCr & ChrW(&H3000)
                    Case "【書類名】実用新案登録請求の範囲"
                        str += vbCr & "【請求項１】" & vbCr & ChrW(&H3000)
                End Select
                Call 文中に文字を挿入する(0, 1, str)
            ElseIf 選択位置 = 4 AndAlso objDoc.Range(0, 3).Text.Equals("明細書", StringComparison.Ordinal) Then
                Call 文中に文字を挿入する(0, 3, "【書類名】明細書" & vbCr & "【発明の名称】" & ChrW(&H3000))
            ElseIf 選択位置 = 4 AndAlso objDoc.Range(0, 3).Text.Equals("特許願", StringComparison.Ordinal) Then
                ' BusyComp is set True only around the direct text replacement and the caret move,
                ' and is cleared afterwards.
                BusyComp = True
                objDoc.Range(0, 3).Text = "【書類名】特許願" & vbCr
                objSelect.MoveDown(WdUnits.wdLine, 1, WdMovementType.wdMove)
                BusyComp = False

            ElseIf 選択位置 = 8 AndAlso objDoc.Range(0, 7).Text.Equals("実用新案登録願", StringComparison.Ordinal) Then
                BusyComp = True
                objDoc.Range(0, 7).Text = "【書類名】実用新案登録願" & vbCr
                objSelect.MoveDown(WdUnits.wdLine, 1, WdMovementType.wdMove)
                BusyComp = False

            ElseIf 選択位置 = 6 AndAlso objDoc.Range(0, 5).Text.Equals("請求の範囲", StringComparison.Ordinal) Then
                Call 文中に文字を挿入する(0, 5, "【書類名】請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))

            ElseIf 選択位置 = 8 AndAlso objDoc.Range(0, 7).Text.Equals("特許請求の範囲", StringComparison.Ordinal) Then
                Call 文中に文字を挿入する(0, 7, "【書類名】特許請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))

            ElseIf 選択位置 = 12 AndAlso objDoc.Range(0, 11).Text.Equals("実用新案登録請求の範囲", StringComparison.Ordinal) Then
                Call 文中に文字を挿入する(0, 11, "【書類名】実用新案登録請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' RightEnd is the window from 文中処理. A heading word counts only when a CR sits directly before
    ''' or after it in the window's tail.
    ''' </summary>
    Private Sub 文中に書類名をセットする(RightEnd As String)
        Try
            If Right(RightEnd, 4).Equals(vbCr & "明細書", StringComparison.Ordinal) _
            OrElse Right(RightEnd, 4).Equals("明細書" & vbCr, StringComparison.Ordinal) Then
                ' InStrRev returns a 1-based index, and subtracting 1 turns it into the 0-based
                ' Word offset of the heading word's first character.
                Dim c As Integer = InStrRev(Description, "明", objSelect.End) - 1
                If 実用新案である() Then
                    Call 文中の先頭から文字を挿入する(c, "")
                Else
                    Call 文中の先頭から文字を挿入する(c, "")
                End If
            ElseIf Right(RightEnd, 4).Equals(vbCr & "特許願", StringComparison.Ordinal) OrElse Right(RightEnd, 4).Equals("特許願" & vbCr, StringComparison.Ordinal) Then
                Dim c As Integer = InStrRev(Description, "特", objSelect.End) - 1
                Call 文中の先頭から文字を挿入する(c, "【書類名】特許願" & vbCr)
            ElseIf Len(RightEnd) >= 8 AndAlso (Right(RightEnd, 8).Equals(vbCr & "実用新案登録願", StringComparison.Ordinal) _
            OrElse Right(RightEnd, 8).Equals("実用新案登録願" & vbCr, StringComparison.Ordinal)) Then
                Dim c As Integer = InStrRev(Description, "実", objSelect.End) - 1
                Call 文中の先頭から文字を挿入する(c, "【書類名】実用新案登録願" & vbCr)
            ElseIf Len(RightEnd) >= 12 AndAlso (Right(RightEnd, 12).Equals(vbCr & "実用新案登録請求の範囲", StringComparison.Ordinal) _
           OrElse Right(RightEnd, 12).Equals("実用新案登録請求の範囲" & vbCr, StringComparison.Ordinal)) Then
                Dim c As Integer = InStrRev(Description, "実", objSelect.End) - 1
                Call 文中の先頭から文字を挿入する(c, "【書類名】実用新案登録請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))
            ElseIf Len(RightEnd) >= 8 AndAlso (Right(RightEnd, 8).Equals(vbCr & "特許請求の範囲", StringComparison.Ordinal) _
           OrElse Right(RightEnd, 8).Equals("特許請求の範囲" & vbCr, StringComparison.Ordinal)) Then
                Dim c As Integer = InStrRev(Description, "特", objSelect.End) - 1
                Call 文中の先頭から文字を挿入する(c, "【書類名】特許請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))
            ElseIf Right(RightEnd, 6).Equals(vbCr & "請求の範囲", StringComparison.Ordinal) OrElse Right(RightEnd, 6).Equals("請求の範囲" & vbCr, StringComparison.Ordinal) Then
                Dim c As Integer = InStrRev(Description, "請", objSelect.End) - 1
                Call 文中の先頭から文字を挿入する(c, "【書類名】請求の範囲" & vbCr & "【請求項１】" & vbCr & ChrW(&H3000))
            ElseIf Right(RightEnd, 4).Equals(vbCr & "要約書", StringComparison.Ordinal) OrElse Right(RightEnd, 4).Equals("要約書" & vbCr, StringComparison.Ordinal) Then
                Dim i As Integer = InStrRev(Description, "要", objSelect.End) - 1
                If Description.Contains("特許請求の範囲") OrElse Description.Contains("実用新案登録請求の範囲") Then
                    Call 文中の先頭から文字を挿入する(i, "")
                Else
                    Call 文中の先頭から文字を挿入する(i, "")
                End If
            End If
        Catch
        End Try
    End Sub
End Module
