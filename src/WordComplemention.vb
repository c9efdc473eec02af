' Offers completion while typing in the active Word document: a name in Register gets its sign,
' and a partly typed sign gets its name. 入力補完をする reads the characters just before the caret (選択位置)
' and tries three matchers in turn. Each matcher reports whether it handled the input, so a later
' one runs only when the earlier ones found nothing. When several candidates fit, they are sorted
' by key and shown in a small pick list, with the sign last written nearest before the caret
' marked. Each write runs inside an undo group with screen updating paused, and revision tracking
' is off while recolouring. Other entry points close brackets and expand a typed figure number,
' and all of them share 選択位置, Description (the document text) and Register.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.Word

Module WordComplemention
    ''' <summary>
    ''' Returns True when a matcher changed the document or showed a list. The matchers report 1 for
    ''' done, -1 for stop without trying further, and 0 for try the next one. Any exception ends
    ''' with False.
    ''' </summary>
    Friend Function 入力補完をする() As Boolean

        If RegisterMaxLength = 0 Then Return False
        ' A window of RegisterMaxLength characters must fit before the caret.
        If 選択位置 - RegisterMaxLength <= 0 Then Return False


        Try
            ' Two paragraph marks just before the caret, which is an empty paragraph just made,
            ' end completion.
            If String.Equals(objDoc.Range(選択位置 - 2, 選択位置).Text, vbCr & vbCr, StringComparison.Ordinal) Then Return False
            ' The window ends at the caret. A paragraph mark just typed is dropped so that
            ' matching sees only text.
            Dim Letter = objDoc.Range(選択位置 - RegisterMaxLength, 選択位置).Text
            If Right(Letter, 1) = vbCr Then Letter = Left(Letter, Len(Letter) - 1)
            If String.IsNullOrEmpty(Letter) Then Return False

            Dim Ret = 名称が一部マッチしたら選択リストを出力する(Letter)
            If Ret = 1 Then Return True
            If Ret = -1 Then Return False

            Dim Res = 名称が完全マッチしたら符号を挿入する(Letter)
            If Res = 1 Then Return True
            If Res = -1 Then Return False

            If 符号が一部マッチしたら選択リストを出力する(Letter) Then Return True

        Catch
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Runs only the full-name matcher, so no list of names or signs is offered. The flag decides
    ''' whether a name with a single sign gets it.
    ''' </summary>
    Friend Sub 符号だけ入力補完する(符号１つでも入力補完する As Boolean)

        If RegisterMaxLength = 0 Then Return

        With objDoc
            If 選択位置 - RegisterMaxLength > 0 Then
                Dim Letter = .Range(選択位置 - RegisterMaxLength, 選択位置).Text
                If Right(Letter, 1) = vbCr Then Letter = Left(Letter, Len(Letter) - 1)
                If String.IsNullOrEmpty(Letter) Then Return
                名称が完全マッチしたら符号を挿入する(Letter, 符号１つでも入力補完する)

            End If
        End With

    End Sub


    ''' <summary>
    ''' Finds registered names that begin with the word being typed, lets the user pick one, and
    ''' writes the rest of the name and its sign. A name qualifies when Front, in full width, equals
    ''' its first Len(Front) characters; for example, Front "本体" matches "本体部" with 重複 2. Returns 0
    ''' for no match, 1 when done or listed, and -1 when the single insert or the pick failed.
    ''' </summary>
    Private Function 名称が一部マッチしたら選択リストを出力する(ByVal 最大長さ文字 As String) As Integer

        ' A digit at the end means a sign is being typed, which is left to the sign matcher.
        If Right(最大長さ文字, 1) Like "[０-９0-9]" Then Return 0
        Dim Candidates(0) As Keyword : Dim C = 0
        ' Front is what 逆検索で取得する returns for the window and this class of particles, punctuation,
        ' spaces and paragraph marks.
        Dim Front = 逆検索で取得する(最大長さ文字, Len(最大長さ文字), "[" & vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。　】■]")

        ' Register is read from index 1.
        For I = 1 To UBound(Register)
            ' A quick filter before the prefix loop: the first character of the name must occur in
            ' Front, case ignored.
            If InStr(1, Front, Left(Register(I).名称, 1), vbTextCompare) = 0 Then Continue For
            For II = Len(Register(I).名称) To 1 Step -1
                ' The test below compares the whole of Front, so only II = Len(Front) can match.
                ' Exit For then keeps one candidate per name.
                If II > Len(Front) Then Continue For
                If String.Equals(StrConv(Front, VbStrConv.Wide, 0), StrConv(Left(Register(I).名称, II), VbStrConv.Wide, 0), StringComparison.Ordinal) = False Then Continue For
                ReDim Preserve Candidates(C)
                Candidates(C).名称 = Register(I).名称
                Candidates(C).符号 = Register(I).符号
                Candidates(C).重複 = II
                C += 1
                Exit For
            Next
        Next

        If C = 0 Then Return 0
        ' When exactly one name fits, is fully typed and has a single sign, no list is needed and
        ' the sign goes in at once.
        If C = 1 AndAlso Candidates(0).重複 = Len(Candidates(0).名称) AndAlso Not Candidates(0).符号.Contains("、") Then
            If 符号をセットする(Candidates(0).名称, Candidates(0).符号) Then
                Return 1
            Else
                Return -1
            End If
        End If

        Dim KeyArray() As Keyword
        ' A name with several signs becomes one candidate per sign, each with its key and
        ' distance. The candidates are then sorted by key for the list.
        KeyArray = 符号を分解する(Candidates)
        KeyArray = SortKeywordsOfKeyFrom0(KeyArray)

        Dim Closest = 最も近い符号を取得する(KeyArray)

        Dim Ret = UseShortForm(KeyArray, Closest)
        If Ret = -1 Then Return -1
        With objSelect

            UndoStart()
            画面更新を停止する(False)

            Try
                Dim TrackBack = objDoc.TrackRevisions
                If TrackBack = True Then objDoc.TrackRevisions = False

                Dim Begin As Integer
                Dim INSREC As Integer
                ' Begin is where the typed part of the name starts, 重複 characters before the
                ' caret.
                Begin = 選択位置 - KeyArray(Ret).重複
                INSREC = 選択位置
                '最後が改行で終わっていた場合の対応
                If objDoc.Range(INSREC - 1, INSREC).Text.Equals(vbCr, StringComparison.Ordinal) Then
                    Begin -= 1
                    objDoc.Range(INSREC - 1, INSREC).Text = ""
                End If
                'カラーを通常文字にする
                objDoc.Range(Begin, INSREC).Font.Color = WdColor.wdColorAutomatic
                'Register入力補完
                Dim noRecChangeRange = GetNoRevDescriptionRng(Begin, INSREC)
                ' The chosen name plus sign is compared with the existing text from Begin,
                ' character by character, and only what follows the common prefix is inserted. For
                ' example, text "本体" and RepWord "本体部10" give sameNum 2, so "部10" is inserted.
                Dim RepWord = KeyArray(Ret).名称 & KeyArray(Ret).符号
                Dim sameNum As Integer
                For i = 0 To Len(RepWord) - 1
                    If Mid(noRecChangeRange, i + 1, 1).Equals(Mid(RepWord, i + 1, 1), StringComparison.Ordinal) Then
                        sameNum += 1
                    Else
                        Exit For
                    End If
                Next

                Dim outPutStr = Right(RepWord, Len(RepWord) - sameNum)
                ' Tracking is on only around the insertion, so the added text is the only revision
                ' and the recolouring is not tracked.
                If TrackBack = True Then objDoc.TrackRevisions = True
                objDoc.Range(Begin + sameNum, Begin + sameNum).Text = outPutStr
                If TrackBack = True Then objDoc.TrackRevisions = False

                ' INSREC becomes the end of the inserted text, which is where the caret goes.
                INSREC = Begin + sameNum + Len(outPutStr)
                ' Recolours matches of the chosen name and sign in both ranges.
                ReplaceFuzzyBeforeColortoAfterColor(KeyArray(Ret).名称, KeyArray(Ret).符号, Definition.明細書範囲)
                ReplaceFuzzyBeforeColortoAfterColor(KeyArray(Ret).名称, KeyArray(Ret).符号, 要約書範囲)

                If TrackBack = True Then objDoc.TrackRevisions = True
                objDoc.Range(INSREC, INSREC).Select()

            Catch
            End Try

            画面更新を開始する()
            UndoStop()

        End With

        ' Returns 1 even when a step above threw, because the exception is swallowed.
        Return 1

    End Function

    ''' <summary>
    ''' Checks whether the window ends with a registered name, compared in full width, and inserts
    ''' its sign. The first matching Register entry decides the result. A name whose signs are
    ''' separated by "、" gets a pick list; a name with one sign gets it only when 符号が一つでも挿入する is
    ''' True, and otherwise the search goes on. Returns 1 when inserted, -1 when stopped or
    ''' cancelled, and 0 when no name matched.
    ''' </summary>
    Private Function 名称が完全マッチしたら符号を挿入する(ByVal Letter As String, Optional 符号が一つでも挿入する As Boolean = True) As Integer

        Dim Candidates(0) As Keyword

        For I = 1 To UBound(Register)
            If String.Equals(StrConv(Register(I).名称, VbStrConv.Wide, 0), StrConv(Right(Letter, Len(Register(I).名称)), VbStrConv.Wide, 0), StringComparison.Ordinal) = False Then Continue For
            ' An empty name would match the empty tail of the window, so it is skipped here.
            If String.IsNullOrEmpty(Register(I).名称) Then Continue For

            If InStr(Register(I).符号, "、") > 0 Then

                ' When both characters around the caret are paragraph marks, the matcher stops
                ' with -1 instead of showing a list.
                If InStr(1, objDoc.Range(選択位置 - 1, 選択位置 + 1).Text, vbCr & vbCr) > 0 Then Return -1

                Dim CuttedSymbol() As String = Split(Register(I).符号, "、")
                ' The text before the caret, used to measure how far back each name plus sign was
                ' last written.
                Dim Front = Left(Description, 選択位置)
                For II = 0 To UBound(CuttedSymbol)
                    ReDim Preserve Candidates(II)
                    Candidates(II).名称 = Register(I).名称
                    Candidates(II).符号 = CuttedSymbol(II)
                    Candidates(II).key = 符号数字変換(CuttedSymbol(II))
                    Candidates(II).距離 = 直近からの距離を取得する(Front, Candidates(II).名称 & Candidates(II).符号)
                Next II

                Candidates = SortKeywordsOfKeyFrom0(Candidates)
                Dim Closest = 最も近い符号を取得する(Candidates)
                Dim Ret = UseShortForm(Candidates, Closest)
                If Ret = -1 Then Return -1
                If 符号をセットする(Candidates(Ret).名称, Candidates(Ret).符号) Then Return 1
                Return -1
            Else
                If 符号が一つでも挿入する Then
                    If 符号をセットする(Register(I).名称, Register(I).符号) Then Return 1
                    Return -1
                End If
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Completes a sign being typed into name plus sign. Each candidate records 重複, the largest n
    ''' for which the last n characters of TypedSign equal the first n of the sign (full width, case
    ''' ignored). Only the candidates with the largest 重複 are kept. Returns False when nothing is to
    ''' be done, and True when a name was set or a list was shown, whether or not it was cancelled.
    ''' </summary>
    Private Function 符号が一部マッチしたら選択リストを出力する(Letter As String) As Boolean

        ' Ending in kanji or kana means a word is being typed, not a sign.
        If Right(Letter, 1) Like "[一-鶴ァ-ヴぁ-んー]" Then Return False
        Dim TypedSign As String
        Dim Candidates(0) As Keyword : Dim C As Integer : Dim Max文字 As Integer
        ' TypedSign is the run that 逆の逆検索で取得する takes from the end of the window for the class of
        ' Latin, Greek and digit characters.
        TypedSign = 逆の逆検索で取得する(Letter, Len(Letter), "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")
        If String.IsNullOrEmpty(Letter) OrElse String.IsNullOrEmpty(TypedSign) Then Return False

        If Len(Letter) > Len(TypedSign) Then
            ' This is the character just before TypedSign. For example, Letter "第10" with
            ' TypedSign "10" gives "第", and completion stops.
            Dim NextChar = Mid(Letter, Len(Letter) - Len(TypedSign), 1)
            If NextChar Like "[第図表化]" OrElse NextChar Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" Then Return False
        End If
        Dim Front As String = Left(Letter, Len(Letter) - Len(TypedSign))

        ' If the text before the sign ends with any string in 符号の前にあったとき完全一致で削除する文字群, completion
        ' stops.
        For Each Warning In 符号の前にあったとき完全一致で削除する文字群
            If Right(Front, Len(Warning)).Equals(Warning, StringComparison.Ordinal) Then Return False
        Next
        Dim Symbol_Front = Left(Description, 選択位置)

        For I = 1 To UBound(Register)
            If InStr(1, Register(I).符号, "、") = 0 Then
                ' TypedSign must occur in the sign, case ignored. For example, with TypedSign "1"
                ' and sign "10", II = 2 compares "1" with "10" and fails, while II = 1 matches, so
                ' 重複 is 1.
                If InStr(1, Register(I).符号, TypedSign, vbTextCompare) = 0 Then Continue For
                For II = Len(Register(I).符号) To 1 Step -1
                    If String.Equals(StrConv(Right(TypedSign, II), VbStrConv.Wide, 0), StrConv(Left(Register(I).符号, II), VbStrConv.Wide, 0), StringComparison.OrdinalIgnoreCase) = False Then Continue For
                    ReDim Preserve Candidates(C)
                    Candidates(C).名称 = Register(I).名称
                    Candidates(C).符号 = Register(I).符号
                    Candidates(C).key = 符号数字変換(Candidates(C).符号)
                    Candidates(C).重複 = II
                    If Max文字 < II Then Max文字 = II
                    C += 1
                    Exit For
                Next
            Else
                Dim CuttedSymbol() As String = Split(Register(I).符号, "、")
                For II = 0 To UBound(CuttedSymbol)
                    ' A part is skipped unless TypedSign compares less than or equal to it as a
                    ' string.
                    If TypedSign <= CuttedSymbol(II) = False Then Continue For  '母音:や　符号:や、す。母音:つ　符号:て、と
                    If InStr(1, CuttedSymbol(II), TypedSign, vbTextCompare) = 0 Then Continue For
                    For III = Len(CuttedSymbol(II)) To 1 Step -1
                        If String.Equals(StrConv(Right(TypedSign, III), VbStrConv.Wide, 0), StrConv(Left(CuttedSymbol(II), III), VbStrConv.Wide, 0), StringComparison.OrdinalIgnoreCase) = False Then Continue For

                        ' When a multi-sign entry gives the very first candidate, slot 0 gets that
                        ' entry with its whole joined sign and key 0, and the part itself goes
                        ' into slot 1.
                        If C = 0 Then
                            Candidates(C).名称 = Register(I).名称
                            Candidates(C).符号 = Register(I).符号
                            Candidates(C).key = 0
                            Candidates(C).重複 = III
                            Candidates(C).距離 = 直近からの距離を取得する(Symbol_Front, Candidates(C).名称 & Candidates(C).符号)
                            C = 1
                        End If
                        ReDim Preserve Candidates(C)
                        Candidates(C).名称 = Register(I).名称
                        Candidates(C).符号 = CuttedSymbol(II)
                        Candidates(C).key = 符号数字変換(Candidates(C).符号)
                        Candidates(C).重複 = III
                        If Max文字 < III Then Max文字 = III
                        Candidates(C).距離 = 直近からの距離を取得する(Symbol_Front, Candidates(C).名称 & Candidates(C).符号)
                        C += 1
                        Exit For
                    Next
                Next
            End If
        Next

        If C = 0 Then Return False
        Dim OutPut As Keyword()

        ' Keeping only the largest overlap means a longer match hides the shorter ones.
        OutPut = 最大重複を入れる(Candidates, Max文字)

        For Each Cnd As Keyword In OutPut
            ' If the text already ends with one of these name plus sign strings, the sign is
            ' complete and nothing is done.
            If String.Equals(StrConv(Cnd.名称 & Cnd.符号, VbStrConv.Wide, 0), StrConv(Right(Letter, Len(Cnd.名称 & Cnd.符号)), VbStrConv.Wide, 0), StringComparison.OrdinalIgnoreCase) = True Then Return False

        Next

        If OutPut.Length = 1 Then
            ' With one typed character, a single candidate is set only when its sign is that same
            ' character (full width, case kept). Longer signs need more typing.
            If Len(TypedSign) = 1 AndAlso Len(OutPut(0).符号) > 1 Then Return False
            If Len(TypedSign) = 1 AndAlso Len(OutPut(0).符号) = 1 AndAlso String.Equals(StrConv(TypedSign, VbStrConv.Wide, 0), StrConv(OutPut(0).符号, VbStrConv.Wide, 0), StringComparison.Ordinal) = False Then Return False
            名称セット(OutPut(0).名称, OutPut(0).符号, TypedSign)
        Else
            OutPut = SortKeywordsOfKeyFrom0(OutPut)
            Dim Closest = 最も近い符号を取得する(OutPut)
            Dim Ret = UseShortForm(OutPut, Closest)
            ' A cancelled list still returns True, so 入力補完をする tries nothing further.
            If Ret = -1 Then Return True
            名称セット(OutPut(Ret).名称, OutPut(Ret).符号, TypedSign)

        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns the candidates whose 重複 equals 最大重複, in input order. With none, the result is a
    ''' one-element array holding a default Keyword.
    ''' </summary>
    Private Function 最大重複を入れる(ByVal 候補 As Keyword(), ByVal 最大重複 As Integer) As Keyword()
        Dim OutPut(0) As Keyword
        Dim C As Integer
        For I = 0 To UBound(候補)
            If 候補(I).重複 <> 最大重複 Then Continue For
            ReDim Preserve OutPut(C)
            OutPut(C) = 候補(I)
            C = C + 1
        Next
        Return OutPut
    End Function

    ''' <summary>
    ''' Splits each candidate whose sign has "、" after its first character into one entry per part,
    ''' keeping the name and the overlap. Every output entry gets its key from 符号数字変換 and its
    ''' distance from 直近からの距離を取得する over the text before the caret.
    ''' </summary>
    Private Function 符号を分解する(ByVal 候補 As Keyword()) As Keyword()

        Dim C As Integer = 0 : Dim OutPut(0) As Keyword
        Dim Symbol_Front = Left(Description, 選択位置)

        For I = 0 To UBound(候補)
            If InStr(候補(I).符号, "、") > 1 Then
                Dim CuttedSymbol() As String = Split(候補(I).符号, "、")
                For II = 0 To UBound(CuttedSymbol)
                    ReDim Preserve OutPut(C)
                    OutPut(C).名称 = 候補(I).名称
                    OutPut(C).符号 = CuttedSymbol(II)
                    OutPut(C).重複 = 候補(I).重複
                    OutPut(C).key = 符号数字変換(OutPut(C).符号)
                    OutPut(C).距離 = 直近からの距離を取得する(Symbol_Front, OutPut(C).名称 & OutPut(C).符号)
                    C = C + 1
                Next

            Else
                ReDim Preserve OutPut(C)
                OutPut(C).名称 = 候補(I).名称
                OutPut(C).符号 = 候補(I).符号
                OutPut(C).重複 = 候補(I).重複
                OutPut(C).key = 符号数字変換(候補(I).符号)
                OutPut(C).距離 = 直近からの距離を取得する(Symbol_Front, OutPut(C).名称 & OutPut(C).符号)
                C = C + 1
            End If
        Next
        Return OutPut
    End Function

    Private Function 最も近い符号を取得する(ByVal 選択リスト() As Keyword) As String

        ' tempArray is the same array the caller passed, so the 9999 written below is also seen by
        ' the caller.
        Dim tempArray = 選択リスト
        For i = 0 To UBound(tempArray)
            If tempArray(i).距離 = 0 Then tempArray(i).距離 = 9999
        Next
        ' SortKeywordsOf距離 orders the entries, and the sign of the first one is returned.
        tempArray = SortKeywordsOf距離(tempArray)
        Return tempArray(0).符号

    End Function

    ''' <summary>
    ''' Returns Len(サーチ対象) minus the start of the latest earlier 語句. The first start checked is
    ''' Len(サーチ対象) - Len(語句) - 2, so an occurrence ending the text, the one just typed, is skipped.
    ''' A hit followed by a Latin, Greek or digit character is passed over, so "本体1" does not match
    ''' inside "本体10". For example, a 100-character text with a hit at 40 gives 60; when nothing is
    ''' found, the loop stops at 0 and the result is 100.
    ''' </summary>
    Private Function 直近からの距離を取得する(サーチ対象 As String, 語句 As String) As Integer

        Dim 起点 As Integer = Len(サーチ対象) - Len(語句) - 1
        Do : 起点 -= 1
        Loop While 起点 > 0 AndAlso Not (StrConv(Mid(サーチ対象, 起点, Len(語句)), VbStrConv.Wide, 0) = StrConv(語句, VbStrConv.Wide, 0) And Not Mid(サーチ対象, 起点 + Len(語句), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")

        Return Len(サーチ対象) - 起点
    End Function

    Private Function 名称の重複を検出する(符号の前の文字 As String, 名称 As String) As Integer

        Dim サーチ対象 As String = StrConv(符号の前の文字, VbStrConv.Wide, 0)
        Dim サーチ対象名称 As String = StrConv(名称, VbStrConv.Wide, 0)

        For I = Len(名称) To 0 Step -1
            If Right(サーチ対象, I).Equals(Left(サーチ対象名称, I), StringComparison.Ordinal) Then Return I
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Colours the name with EmbWarning when 文字の個数を調べる counts fewer than two of it in the refreshed
    ''' Description, and with EmbKeyword otherwise. Then letters and digits in the range are
    ''' coloured. On Error Resume Next lets later steps run after a failing one, and tracking is
    ''' turned off while colouring and restored at both exits.
    ''' </summary>
    Private Sub PaintLetter(ByVal StartPosition As Integer, ByVal EndPosition As Integer, 名称 As String)
        On Error Resume Next

        Dim TrackBack = objDoc.TrackRevisions
        If TrackBack = True Then objDoc.TrackRevisions = False
        Description = GetDescription()

        If 文字の個数を調べる(Description, 名称, True) < 2 Then
            ReplaceFuzzyOnlyColor(名称, EmbWarning, StartPosition, EndPosition)
        Else
            ReplaceFuzzyOnlyColor(名称, EmbKeyword, StartPosition, EndPosition)
        End If

        If EndPosition - StartPosition < 1 Then
            If TrackBack = True Then objDoc.TrackRevisions = True
            Exit Sub
        End If
        ' Only the last 30 characters are coloured letter by letter, which covers the sign at the
        ' end of the range.
        If EndPosition - StartPosition > 30 Then
            StartPosition = EndPosition - 30
        End If

        For I = StartPosition To EndPosition - 1
            With objDoc.Range(I, I + 1)
                Dim Word = .Text
                If Word Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]" Then
                    .Font.Color = EmbEnglish
                ElseIf Word Like "[０-９0-9]" Then
                    .Font.Color = EmbNumeric
                End If
            End With
        Next I

        If TrackBack = True Then objDoc.TrackRevisions = True
    End Sub

    ''' <summary>
    ''' Puts the chosen sign right after the name just typed (before a paragraph mark just typed)
    ''' and colours the name. Returns False, leaving the text as it is, when the caret has moved
    ''' since 選択位置 was read or a sign already follows the caret.
    ''' </summary>
    Friend Function 符号をセットする(ByVal 名称 As String, ByVal 符号 As String) As Boolean

        If 選択位置 <> objSelect.End OrElse Mid(Description, 選択位置 + 1, 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" Then Return False

        UndoStart()
        画面更新を停止する(False)
        Try
            Dim 挿入位置 = 選択位置
            If objDoc.Range(挿入位置 - 1, 挿入位置).Text.Equals(vbCr, StringComparison.Ordinal) Then 挿入位置 -= 1
            objDoc.Range(挿入位置, 挿入位置).Text = 符号
            ' With a paragraph mark before a caret at 50, the sign "10" goes in at 49 and pushes
            ' the mark to 51, so the caret lands at 52, after the mark. Without a mark, the caret
            ' lands right after the sign.
            objDoc.Range(選択位置 + Len(符号), 選択位置 + Len(符号)).Select()
            最終挿入符号 = 符号
            最終挿入位置 = 挿入位置
            ' The colour range runs from the start of the name to the end of the sign, measured
            ' from 挿入位置.
            PaintLetter(挿入位置 - Len(名称), 挿入位置 + Len(符号), 名称)
        Catch
        End Try
        画面更新を開始する()
        UndoStop()
        ' Returns True even when a step inside Try threw.
        Return True

    End Function

    ''' <summary>
    ''' Completes a sign being typed: the typed part (TypedSign) becomes the whole sign, and the
    ''' name goes before it, less the start of the name that is already typed there.
    ''' </summary>
    Friend Sub 名称セット(ByVal 名称 As String, ByVal 符号 As String, ByVal TypedSign As String)

        ' Nothing happens if the caret moved since 選択位置 was read.
        If 選択位置 <> objSelect.End Then Return

        UndoStart()
        画面更新を停止する(False)
        Try
            ' A paragraph mark just typed stays after the completed sign, with the caret after it.
            Dim 改行 = If(objDoc.Range(選択位置 - 1, 選択位置).Text.Equals(vbCr, StringComparison.Ordinal), 1, 0)
            Dim 符号開始 = 選択位置 - 改行 - Len(TypedSign)
            ' The characters just before the typed sign, as many as the name has, show how much of
            ' the name is already written.
            Dim 重複 = 名称の重複を検出する(objDoc.Range(符号開始 - Len(名称), 符号開始).Text, 名称)
            objDoc.Range(符号開始, 選択位置 - 改行).Text = Mid(名称, 重複 + 1) & 符号
            ' For example, with name "本体", sign "10", text "…の本1" and no paragraph mark, 重複 is 1
            ' and "1" becomes "体10". 終了 is then 符号開始 + 3, just after "0".
            Dim 終了 = 符号開始 - 重複 + Len(名称 & 符号)
            objDoc.Range(終了 + 改行, 終了 + 改行).Select()
            PaintLetter(符号開始 - 重複, 終了, 名称)
        Catch
        End Try
        画面更新を開始する()
        UndoStop()

    End Sub

    ''' <summary>
    ''' Adds the closing partner of a bracket just typed and leaves the caret between the pair; a
    ''' bracket not listed here does nothing. The closer is added unless the first bracket of this
    ''' pair after the caret is a closer.
    ''' </summary>
    Friend Sub 括弧を補完する(ByVal 開き括弧 As String, Optional CursorBack As Boolean = False)

        Description = GetDescription()
        Dim 閉じ括弧 = ""
        Select Case 開き括弧
            Case "（"
                閉じ括弧 = "）"
            Case "("
                閉じ括弧 = ")"
            Case "【"
                閉じ括弧 = "】"
            Case "「"
                閉じ括弧 = "」"
            Case "『"
                閉じ括弧 = "』"
            Case "［"
                閉じ括弧 = "］"
            Case "＜"
                閉じ括弧 = "＞"
            Case Else
                Exit Sub
        End Select

        ' This is the text after the caret, where InStr gives 0 for a missing bracket.
        Dim 文章右 = Right(Description, Len(Description) - 選択位置)
        Dim 開き括弧位置 = InStr(1, 文章右, 開き括弧, vbBinaryCompare)
        Dim 閉じ括弧位置 = InStr(1, 文章右, 閉じ括弧, vbBinaryCompare)

        If 開き括弧位置 <> 0 OrElse 閉じ括弧位置 <= 0 Then

            If 閉じ括弧位置 > 0 AndAlso 開き括弧位置 > 閉じ括弧位置 Then Return

            UndoStart()
            画面更新を停止する(True)

            Try
                With objSelect
                    ' With CursorBack, the character before the caret is selected so the closer
                    ' goes after it. In both cases the selection collapses after the closer and
                    ' moves one left, which leaves the caret before it.
                    If CursorBack Then objDoc.Range(選択位置 - 1, 選択位置).Select()
                    .InsertAfter(閉じ括弧)
                    .Collapse(WdCollapseDirection.wdCollapseEnd)
                    .MoveLeft(WdUnits.wdCharacter, 1, WdMovementType.wdMove)
                End With

            Catch
            End Try

            画面更新を開始する()
            UndoStop()
        End If

    End Sub
    ''' <summary>
    ''' Appends a "…に示すように、" entry built from 図面文字(Indexof図番 - 図番の戻り数): the first character is
    ''' dropped and the rest is cut at the first "】". For example, "【図１】本体の斜視図である。" gives
    ''' "図１に示すように、". ByRef is needed because ReDim Preserve gives the array a new instance.
    ''' </summary>
    Private Sub 示すようにを作成する(ByRef 表示候補() As String, ByVal Indexof図番 As Integer, ByVal 図番の戻り数 As Integer)

        Dim SIZE = 表示候補.Length
        ReDim Preserve 表示候補(SIZE)
        表示候補(SIZE) = Right(図面文字(Indexof図番 - 図番の戻り数), Len(図面文字(Indexof図番 - 図番の戻り数)) - 1)   '数字の後の】を削除

        表示候補(SIZE) = Left(表示候補(SIZE), InStr(1, 表示候補(SIZE), "】", vbTextCompare) - 1) & "に示すように、"

    End Sub

    ''' <summary>
    ''' A figure number typed in the embodiments ("図１", "図１２") offers, in the large pick list,
    ''' each figure of 【図面の簡単な説明】 whose number begins so, as "図１は、" with its description
    ''' and as "図１に示すように、". The choice replaces the typed figure number. Returns True when
    ''' the list was offered.
    ''' </summary>
    Friend Function 図面の説明の補完をする(ByVal 対象の記号 As String) As Boolean

        ' Works only inside the embodiments range, with its bounds excluded.
        If Not (実施形態範囲.開始 < 選択位置 AndAlso 選択位置 < 実施形態範囲.終了) Then Return False
        If Not Right(対象の記号, 1) Like "[０-９0-9]" Then Return False
        Dim 番号 = 逆の逆検索で取得する(対象の記号, Len(対象の記号), "[０-９0-9]")
        Dim 図面番号 = "図" & 番号
        ' The digits must follow "図" directly. For example, "第1" ends in a digit but fails here.
        If Not 対象の記号.EndsWith(図面番号, StringComparison.Ordinal) Then Return False

        ' Starts as an empty array, so Length counts the entries added.
        Dim 表示候補(-1) As String
        For i = 0 To UBound(図面文字)
            ' 図面文字 holds lines such as "【図１】本体の斜視図である。".
            Dim 閉じ括弧 = InStr(図面文字(i), "】")
            ' The brackets, "図" and at least one digit put "】" at position 4 or later, so shorter
            ' lines are skipped.
            If 閉じ括弧 < 4 Then Continue For
            Dim 図番 = Mid(図面文字(i), 3, 閉じ括弧 - 3)
            ' A prefix match in full width: typed "図1" takes 図１ and 図１０ but not 図２, and each match
            ' adds two entries.
            If Not StrConv(図番, VbStrConv.Wide).StartsWith(StrConv(番号, VbStrConv.Wide), StringComparison.Ordinal) Then Continue For
            ReDim Preserve 表示候補(表示候補.Length)
            表示候補(UBound(表示候補)) = "図" & 図番 & "は、" & Mid(図面文字(i), 閉じ括弧 + 1)
            示すようにを作成する(表示候補, i, 0)
        Next
        If 表示候補.Length = 0 Then Return False

        ' UseLargeForm preselects the last entry. A result of -1 leaves the text unchanged, and
        ' True is returned either way.
        Dim Ret = UseLargeForm(表示候補)
        If Ret <> -1 Then 長い文書をセットする(図面番号, 表示候補(Ret))
        Return True

    End Function

    ''' <summary>
    ''' Replaces the typed figure number with the chosen sentence. It then recolours with PaintColor
    ''' from the position that 前方の位置を取得する finds before the sentence's end, and puts the caret after
    ''' the sentence. IgnoreWindowselectchange is True for the whole run, and On Error Resume Next
    ''' keeps a failing step from skipping its reset.
    ''' </summary>
    Private Sub 長い文書をセットする(ByVal 図面番号 As String, 表示文字 As String)

        On Error Resume Next
        IgnoreWindowselectchange = True

        With objSelect

            ' Start is the selection start minus the length of 図面番号, which is the first character
            ' of the typed figure number.
            Dim Start = .Start - Len(図面番号)
            Dim EndPosition = .End

            UndoStart()
            ScreenUpdatingToFalse()
            .Font.Color = WdColor.wdColorAutomatic

            objDoc.Range(Start, EndPosition).Text = 表示文字

            Dim TrackBack = objDoc.TrackRevisions
            If TrackBack = True Then objDoc.TrackRevisions = False
            Description = GetDescription()
            Dim EndPos = Start + Len(表示文字)
            Dim StartPos = 前方の位置を取得する(Description, EndPos, "[。>＞)）】」\] 　" & vbVerticalTab & vbCr & "][" & vbVerticalTab & vbCr & "]", 2)
            PaintColor(StartPos, EndPos, Register, True)
            If TrackBack = True Then objDoc.TrackRevisions = True

            objDoc.Range(Start + Len(表示文字), Start + Len(表示文字)).Select()
            objApp.Selection.Collapse(WdCollapseDirection.wdCollapseEnd)
            ScreenUpdatingToTrue()
            UndoStop()
        End With

        IgnoreWindowselectchange = False

    End Sub
    ''' <summary>
    ''' Shows the reused small window at Position with one line per name plus sign, and returns the
    ''' chosen index into 選択リスト, or -1. The dialog is shown only while the caret is still at 選択位置;
    ''' an exception closes the window. RunForm is True while the window is up, FormBack is reset
    ''' before and after, and the IME is set back to hiragana.
    ''' </summary>
    Friend Function UseShortForm(ByVal 選択リスト() As Keyword, ByVal 最も近い符号 As String) As Integer

        Dim Ret = -1 : RunForm = True
        If ShortWindow Is Nothing Then ShortWindow = New Form小ウィンドウ
        With ShortWindow
            .ListBox1.Items.Clear()

            For i = 0 To UBound(選択リスト)
                .ListBox1.Items.Add(選択リスト(i).名称 & 選択リスト(i).符号)
                If 選択リスト(i).符号.Equals(最も近い符号, StringComparison.Ordinal) Then
                    .ListBox1.SetSelected(i, True)
                End If
            Next
            .ListBox1.SetSelected(0, True)
            .ControlBox = False
            .Text = "決定=ENTER, 解除=ESC"

            .StartPosition = FormStartPosition.Manual
            .Location = Position
            FormBack = 0
            Try
                If 選択位置 = objSelect.Range.End Then
                    .ShowDialog()
                    If .ListBox1.SelectedItems.Count > 0 Then Ret = .ListBox1.SelectedIndices(0)
                End If
            Catch
                .Close()
            End Try
        End With
        FormBack = 0
        ChangeImeMode(ImeMode.Hiragana)
        RunForm = False
        Return Ret

    End Function
    ''' <summary>
    ''' Works like UseShortForm with the large window, except that the last entry is preselected and
    ''' the caret check reads the active window's selection.
    ''' </summary>
    Private Function UseLargeForm(ByVal 表示候補() As String) As Integer

        Dim Ret = -1 : RunForm = True
        If LargeWindow Is Nothing Then LargeWindow = New Form大ウィンドウ
        With LargeWindow
            .ListBox1.Items.Clear()

            For i = 0 To UBound(表示候補)
                .ListBox1.Items.Add(表示候補(i))
            Next
            .ListBox1.SetSelected(UBound(表示候補), True)
            .ControlBox = False
            .Text = "決定=ENTER, 解除=ESC"

            .StartPosition = FormStartPosition.Manual
            .Location = Position
            FormBack = 0
            Try
                If 選択位置 = objDoc.ActiveWindow.Selection.Range.End Then
                    .ShowDialog()
                    If .ListBox1.SelectedItems.Count > 0 Then Ret = .ListBox1.SelectedIndices(0)
                End If
            Catch
                .Close()
            End Try
        End With
        FormBack = 0
        ChangeImeMode(ImeMode.Hiragana)
        RunForm = False
        Return Ret

    End Function

    ''' <summary>
    ''' Puts the IME of the window that has the focus again into Mode, as the mode keys of a
    ''' Japanese keyboard do (VK_DBE_ALPHANUMERIC, VK_DBE_KATAKANA, VK_DBE_HIRAGANA).
    ''' </summary>
    Friend Sub ChangeImeMode(ByVal Mode As ImeMode)
        Dim vk As Byte
        Select Case Mode
            Case ImeMode.Hiragana : vk = &HF2
            Case ImeMode.Katakana : vk = &HF1
            Case ImeMode.Alpha : vk = &HF0
            Case Else : Return
        End Select
        ' Sends a key-down and then a key-up of the same virtual key. Modes other than these three
        ' send nothing.
        NativeMethods.keybd_event(vk, 0, 0, IntPtr.Zero)
        NativeMethods.keybd_event(vk, 0, NativeMethods.KEYEVENTF_KEYUP, IntPtr.Zero)
    End Sub
End Module
