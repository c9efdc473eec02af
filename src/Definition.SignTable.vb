' Builds the reference-sign list (【符号の説明】) from the registered name/sign pairs and inserts it at
' the selection, and provides Word Find helpers that color text, recolor it, and step through runs
' of a given color. 参照符号一覧を自動作成する copies Register into a Keyword array, removes duplicate signs,
' and sorts by key. Depending on the format setting, it may split comma-joined signs through
' 符号表用に符号を分解する, then builds the text, inserts it, and colors adjacent lines that share a sign red.
' Work is bracketed by StartProc and EndProc, and searches on objSelect raise BusyBackandForth
' while they run. Word keeps Find settings between uses, so the helpers reset Text, colors and
' options once they finish.
Imports Microsoft.Office.Interop.Word

Partial Module Definition

    Friend Function カーソル位置が移動している() As Boolean
        If 一つ前の選択位置 = 選択位置 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Each position pair is colored on its own range.
    ''' </summary>
    Friend Sub 位置に基づいて着色する(Positions() As PaintPositions, Color As WdColor)
        ' Under On Error Resume Next, a pair Word rejects (for example, one past the document end)
        ' is skipped and the loop goes on with the next pair.
        On Error Resume Next
        If Positions Is Nothing Then Exit Sub
        Dim bl As PaintPositions
        For Each bl In Positions
            objDoc.Range(bl.開始, bl.終了).Font.Color = Color
        Next
    End Sub

    Friend Sub 書式をクリアする()
        StartProc(True, True, False, True)
        ' The whole document is selected first because ClearFormatting acts only on the selection.
        objDoc.Select()
        objSelect.ClearFormatting()
        レイアウトを規定されたものにする("縦")
        EndProc(True, True, True)
    End Sub

    Friend Sub 参照符号一覧を自動作成する()
        StartProc(True, True, False, True)
        Dim SignList As String
        Dim i, j As Integer
        Dim Words As Keyword()
        Dim 実施形態文字 As String
        Dim Nth1 As Integer
        Dim Nth2 As Integer
        Dim KeyList As Keyword()
        Dim V() As String
        実施形態文字 = 実施形態文字を取得する()
        Description = GetDescription()
        If RegSubkeyCheck("Editor", "main") Then DeleteSetting("Editor", "main")

        ' Words keeps Register's 1-based layout, with element 0 unused; key is the numeric form of
        ' the sign and drives every later sort.
        ReDim Words(UBound(Register))
        For i = 1 To UBound(Register)
            Words(i).名称 = Register(i).名称
            Words(i).符号 = Register(i).符号
            Words(i).key = 符号数字変換(Register(i).符号)
        Next

        ' The value "&#&#&#" marks a removed entry in both name and sign; compound names joined by
        ' 及び or 又は are dropped before duplicate checking.
        For i = 1 To UBound(Words)
            If Words(i).名称.Contains("及び") Then
                Words(i).名称 = "&#&#&#"
                Words(i).符号 = "&#&#&#"
            End If
            If Words(i).名称.Contains("又は") Then
                Words(i).名称 = "&#&#&#"
                Words(i).符号 = "&#&#&#"
            End If
            For j = 1 To UBound(Words)
                ' For two live entries with the same sign, one is removed: first the one whose
                ' name+sign is absent from the text, then one that occurs at most once when the
                ' other occurs at least twice, and finally the longer name. For example, with 基板10
                ' and 基材10 both present, if 基板10 occurs once and 基材10 three times, 基板10 is
                ' removed.
                If String.Equals(Words(i).符号, Words(j).符号, StringComparison.Ordinal) AndAlso String.Equals(Words(i).名称, "&#&#&#", StringComparison.Ordinal) = False AndAlso i <> j Then
                    If 実施形態文字.Contains(Words(i).名称 & Words(i).符号) AndAlso
                        実施形態文字.Contains(Words(j).名称 & Words(j).符号) = False Then
                        Words(j).名称 = "&#&#&#"
                        Words(j).符号 = "&#&#&#"
                    ElseIf 実施形態文字.Contains(Words(j).名称 & Words(j).符号) AndAlso
                        実施形態文字.Contains(Words(i).名称 & Words(i).符号) = False Then
                        Words(i).名称 = "&#&#&#"
                        Words(i).符号 = "&#&#&#"
                    Else
                        If String.Equals(Words(i).名称, "&#&#&#", StringComparison.Ordinal) = False AndAlso
                            String.Equals(Words(j).名称, "&#&#&#", StringComparison.Ordinal) = False Then
                            Nth1 = 文字の個数を調べる(実施形態文字, Words(i).名称 & Words(i).符号, False)
                            Nth2 = 文字の個数を調べる(実施形態文字, Words(j).名称 & Words(j).符号, False)
                            ' If both counts are 0 or 1, or both are 2 or more, neither branch
                            ' fires and the name-length rule below decides.
                            If Nth1 <= 1 And Nth2 >= 2 Then
                                Words(i).名称 = "&#&#&#"
                                Words(i).符号 = "&#&#&#"
                            End If
                            If Nth2 <= 1 And Nth1 >= 2 Then
                                Words(j).名称 = "&#&#&#"
                                Words(j).符号 = "&#&#&#"
                            End If
                        End If
                        'また同一であればより短い名称のものに名称を統一する
                        If String.Equals(Words(i).名称, "&#&#&#", StringComparison.Ordinal) = False And
                           String.Equals(Words(j).名称, "&#&#&#", StringComparison.Ordinal) = False Then
                            ' With equal name lengths the Else branch fires, so entry i is the one
                            ' removed.
                            If Len(Words(i).名称) < Len(Words(j).名称) Then
                                Words(j).名称 = "&#&#&#"
                                Words(j).符号 = "&#&#&#"
                            Else
                                Words(i).名称 = "&#&#&#"
                                Words(i).符号 = "&#&#&#"
                            End If

                        End If
                    End If
                End If
            Next
        Next
        Words = SortKeywordsOfKeyFrom1(Words)

        For i = 1 To UBound(Words)
            ' key 0 marks an entry whose name does not occur in the text; every output format
            ' below skips key 0.
            If 実施形態文字.Contains(Words(i).名称) = False Then Words(i).key = 0
        Next

        ' "1" lists split signs as sign･･･name, "4" lists split signs only, "2" lists unsplit
        ' entries as sign･･･name, and "3" joins entries with "、" into one paragraph.
        Select Case GetSetting("Editor", "POS", "SignList", "1")
            Case "1"
                'At
                KeyList = 符号表用に符号を分解する(Words)
                KeyList = SortKeywordsOfKeyFrom1(KeyList)
                SignList = "【符号の説明】" & vbCr
                For i = 1 To UBound(KeyList)
                    If KeyList(i).key <> 0 And Len(KeyList(i).符号) > 0 AndAlso Len(KeyList(i).名称) > 0 Then
                        SignList = SignList & KeyList(i).符号 & "･･･" & KeyList(i).名称 & vbCr
                    End If
                Next

            Case "4"
                '短縮型
                KeyList = 符号表用に符号を分解する(Words)
                KeyList = SortKeywordsOfKeyFrom1(KeyList)

                SignList = "【符号の説明】" & vbCr
                For i = 1 To UBound(KeyList)
                    If KeyList(i).key <> 0 AndAlso Len(KeyList(i).符号) > 0 AndAlso Len(KeyList(i).名称) > 0 Then
                        SignList = SignList & KeyList(i).符号 & vbCr
                    End If
                Next i
            Case "2"
                'ber型
                SignList = "【符号の説明】" & vbCr
                For i = 1 To UBound(Words)
                    If Words(i).key <> 0 AndAlso Len(Words(i).符号) > 0 AndAlso Len(Words(i).名称) > 0 Then
                        SignList = SignList & Words(i).符号 & "･･･" & Words(i).名称 & vbCr
                    End If
                Next
            Case "3"
                'pct型
                SignList = "【符号の説明】" & vbCr
                For i = 1 To UBound(Words)
                    If Words(i).key <> 0 AndAlso Len(Words(i).符号) > 0 AndAlso Len(Words(i).名称) > 0 Then
                        SignList = SignList & Words(i).符号 & "･･･" & Words(i).名称 & "、"
                    End If
                Next
                ' This drops the trailing "、" and ends the paragraph with two carriage returns;
                ' when no entry qualified, the header's own vbCr is the character dropped.
                SignList = Left(SignList, Len(SignList) - 1) & vbCr & vbCr
            Case Else
                ' Any other setting value returns here, so nothing is inserted.
                Exit Sub
        End Select

        ' InsertAfter extends the selection over the inserted text, so the selection start below
        ' is the base for line offsets.
        objSelect.InsertAfter(SignList)

        If GetSetting("Editor", "POS", "SignList", "1") = "1" Then
            Dim Check As String

            Dim 開始 As Integer
            開始 = objDoc.ActiveWindow.Selection.Start
            Dim 終了 As Integer
            終了 = objDoc.ActiveWindow.Selection.End
            ' Nth1 is the offset of line i and Nth2 the end of line i+1, each including its vbCr.
            ' For header (7 chars), 10･･･基板 and 10･･･基材, the pass at i=1 colors offsets 8 to 24,
            ' covering both lines.
            V = Split(SignList, vbCr)
            Nth1 = 0
            Nth2 = Len(V(0)) + 1
            ' The trailing vbCr always leaves an empty last element, so at least a header and one
            ' entry are needed before lines are compared.
            If UBound(V) - 1 > 0 Then
                For i = 0 To UBound(V) - 1
                    Nth2 = Nth2 + Len(V(i + 1)) + 1
                    ' InStr gives the position of the first "･", so Left keeps the sign plus one
                    ' "･"; a line without "･･･" gives an empty string.
                    Dim CurrentCheck As String = Left(V(i), InStr(1, V(i), "･･･"))
                    Check = Left(V(i + 1), InStr(1, V(i + 1), "･･･"))
                    ' Only lines that contain "･･･" are compared, by the text up to and including
                    ' its first "･".
                    If String.Equals(CurrentCheck, Check, StringComparison.Ordinal) AndAlso V(i).Contains("･･･") Then
                        objDoc.Range(開始 + Nth1, 開始 + Nth2).Font.Color = WdColor.wdColorRed
                    End If
                    Nth1 = Nth1 + Len(V(i)) + 1
                Next
            End If
        End If
        ' Collapsing to the end leaves the cursor after the inserted list.
        objSelect.Collapse(WdCollapseDirection.wdCollapseEnd)
        EndProc(False, True, True)
    End Sub

    ''' <summary>
    ''' Splits entries whose sign is a "、"-separated list (such as 10、12) into one entry per sign,
    ''' each with its own key. Entries with key 0 or an empty name or sign are skipped. A part is
    ''' added unless both its name and its sign already appear in Answer. Answer starts with only
    ''' the unused element 0, so empty input returns that single element.
    ''' </summary>
    Friend Function 符号表用に符号を分解する(Keywords() As Keyword) As Keyword()
        Dim Answer(0) As Keyword
        Dim i, j As Integer
        Dim V() As String

        ' j is always the next free index in Answer.
        j = 1
        For i = 1 To UBound(Keywords)
            If Keywords(i).key <> 0 AndAlso Len(Keywords(i).符号) > 0 AndAlso Len(Keywords(i).名称) > 0 Then
                If Keywords(i).符号.Contains("、") Then
                    V = Split(Keywords(i).符号, "、")
                    For k1 = 0 To UBound(V)
                        If 名称の重複を確認する(Answer, Keywords(i).名称) = False OrElse 符号の重複を確認する(Answer, V(k1)) = False Then
                            ReDim Preserve Answer(j)
                            Answer(j).名称 = Keywords(i).名称
                            Answer(j).符号 = V(k1)
                            Answer(j).key = 符号数字変換(Answer(j).符号)
                            j = j + 1
                        End If
                    Next
                Else
                    If 名称の重複を確認する(Answer, Keywords(i).名称) = False Or 符号の重複を確認する(Answer, Keywords(i).符号) = False Then
                        ReDim Preserve Answer(j)
                        Answer(j).名称 = Keywords(i).名称
                        Answer(j).符号 = Keywords(i).符号
                        Answer(j).key = 符号数字変換(Answer(j).符号)
                        j = j + 1
                    End If
                End If
            End If
        Next
        符号表用に符号を分解する = Answer
    End Function

    ''' <summary>
    ''' Gives every wildcard match of after inside ST..ED the color objColor through a
    ''' formatting-only Replace All; wdFindStop keeps the search inside the range. Errors, including
    ''' invalid wildcard patterns, are swallowed by the empty Catch.
    ''' </summary>
    Friend Sub ChangeColor(ST As Integer, ED As Integer, objColor As WdColor, after As String)
        Try
            Dim RangeForm As Range

            RangeForm = objDoc.Range(ST, ED)

            If RangeForm Is Nothing Then Exit Sub

            With RangeForm.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = after
                .Replacement.Font.Color = objColor
                .Format = True
                .Forward = True
                .Wrap = WdFindWrap.wdFindStop
                .MatchFuzzy = False
                .MatchWildcards = True

                .Execute(Replace:=WdReplace.wdReplaceAll)
                ' The Find criteria are cleared after the replace so that later searches on this
                ' object do not inherit the color and pattern.
                .Format = False
                .Font.Color = WdColor.wdColorAutomatic
                .Replacement.Font.Color = WdColor.wdColorAutomatic
                .Text = ""
                .Replacement.Text = ""


            End With
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Searches literally for objStr forward from the selection, wrapping to the start, and selects
    ''' the match. The function returns Execute's result, or False if Find throws.
    ''' </summary>
    Friend Function SelectNextString(objStr As String) As Boolean
        BusyBackandForth = True
        Try
            With objSelect.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = objStr
                .Replacement.Text = ""
                .Forward = True
                .Wrap = WdFindWrap.wdFindContinue
                .MatchWildcards = False
                .MatchFuzzy = False
                SelectNextString = .Execute()
            End With
        Catch

        End Try
        ' The flag is lowered after the Try block, so it is also reset when the search throws.
        BusyBackandForth = False
    End Function

    ''' <summary>
    ''' With empty Text and Format True, only the font color is matched, so the next run of objColor
    ''' is selected, wrapping around the document.
    ''' </summary>
    Friend Sub SelectNextColor(objColor As WdColor)
        BusyBackandForth = True
        Try
            With objSelect.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Text = ""
                .Font.Color = objColor
                .Replacement.Text = ""
                .Forward = True
                .Format = True
                .Wrap = WdFindWrap.wdFindContinue
                .MatchWildcards = False
                .MatchFuzzy = True
                .Execute()
            End With
        Catch

        End Try
        BusyBackandForth = False
        ' The color criterion is reset afterwards so that it does not linger into later searches.
        ClearReplace()
    End Sub

    ''' <summary>
    ''' Same search as SelectNextColor, but run backwards; errors are ignored through On Error
    ''' Resume Next.
    ''' </summary>
    Friend Sub SelectPreviousColor(objColor As WdColor)
        On Error Resume Next
        Dim Find As Find

        BusyBackandForth = True
        Find = objSelect.Find
        With Find
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = ""
            .Font.Color = objColor
            .Replacement.Text = ""
            .Forward = False
            .Format = True
            .Wrap = WdFindWrap.wdFindContinue
            .MatchWildcards = False
            .MatchFuzzy = True
            .Execute()
        End With
        Find = Nothing
        BusyBackandForth = False
        ClearReplace()
    End Sub

    ''' <summary>
    ''' Resets the whole-document Find to plain forward text search with every match option off and
    ''' empty replacement. Format is left True, while formatting criteria are cleared.
    ''' </summary>
    Friend Sub ClearReplace()
        Try
            With objDoc.Range.Find
                .ClearFormatting()
                .ClearAllFuzzyOptions()
                .ClearHitHighlight()
                .Text = ""
                .Format = True
                .Forward = True
                .Wrap = WdFindWrap.wdFindContinue
                .MatchFuzzy = False
                .MatchWildcards = False
                .MatchAlefHamza = False
                .MatchAllWordForms = False
                .MatchByte = False
                .MatchCase = False
                .MatchControl = False
                .MatchDiacritics = False
                .MatchFuzzy = False
                .MatchKashida = False
                .MatchPhrase = False
                .MatchPrefix = False
                .MatchSoundsLike = False
                .MatchSuffix = False
                .MatchWholeWord = False
                .MatchWildcards = False

                .Replacement.ClearFormatting()
                .Replacement.Text = ""
            End With
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Recolors text of BeforeColor to AfterColor inside StartPosition..EndPosition with a
    ''' formatting-only Replace All.
    ''' </summary>
    Friend Sub ReplaceColor(BeforeColor As WdColor, AfterColor As WdColor, Optional StartPosition As Integer = 0, Optional EndPosition As Integer = 0)
        On Error Resume Next
        Dim Rng As Range
        Rng = objDoc.Range(StartPosition, EndPosition)
        If Rng Is Nothing Then Exit Sub
        Dim 変更履歴記録 As Boolean
        変更履歴記録 = objDoc.TrackRevisions
        ' Revision tracking is turned off during the recolor so that the color change is not
        ' recorded as a revision. It is restored afterwards, and On Error Resume Next lets that
        ' restore run even after a failed replace.
        If 変更履歴記録 = True Then objDoc.TrackRevisions = False
        With Rng.Find
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = ""
            .Font.Color = BeforeColor
            .Replacement.Font.Color = AfterColor
            .Format = True
            .Forward = True
            .Wrap = WdFindWrap.wdFindStop
            .MatchWildcards = False
            .MatchFuzzy = True

            .Execute(Replace:=WdReplace.wdReplaceAll)
            .Format = False
            .Font.Color = WdColor.wdColorAutomatic
            .Replacement.Font.Color = WdColor.wdColorAutomatic
            .Text = ""
            .Replacement.Text = ""
        End With
        If 変更履歴記録 = True Then objDoc.TrackRevisions = True
    End Sub
End Module
