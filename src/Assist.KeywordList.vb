Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word


Partial Module Assist

    ''' <summary>
    ''' Counts how often each 抽出文字 occurs in arrayWord1 and returns one entry per distinct non-empty
    ''' text with its count in 件数. Results start at index 1, and index 0 is left at its default
    ''' value. Input is read from index 0. For example, texts "a","b","a" give (1)="a"/2 and
    ''' (2)="b"/1. Later duplicates are blanked in the caller's array.
    ''' </summary>
    Friend Function ピボットを作成する(ByRef arrayWord1() As Definition.Extraction) As Definition.Extraction()
        If arrayWord1 Is Nothing Then Return Nothing

        ' kaunt is used as a 1-based index, so the initial slot 0 of arrayWord2 is never filled.
        Dim arrayWord2() As Definition.Extraction = New Definition.Extraction(0) {},
            sKensu As Integer,
            kaunt As Integer

        For i As Integer = 0 To UBound(arrayWord1)
            If Not String.IsNullOrEmpty(arrayWord1(i).抽出文字) Then
                sKensu = 1
                For m As Integer = i + 1 To UBound(arrayWord1)
                    If arrayWord1(i).抽出文字 = arrayWord1(m).抽出文字 Then
                        sKensu += 1
                        ' Blanking a later match marks it as already counted, so the outer loop's
                        ' IsNullOrEmpty test skips it. This also alters the array the caller
                        ' passed in.
                        arrayWord1(m).抽出文字 = ""
                    End If
                Next

                kaunt += 1
                ReDim Preserve arrayWord2(kaunt)
                arrayWord2(kaunt).抽出文字 = arrayWord1(i).抽出文字
                arrayWord2(kaunt).件数 = sKensu
            End If
        Next

        ピボットを作成する = arrayWord2
    End Function

    ''' <summary>
    ''' Builds an (n,2) string array with column 1 from wd1 and column 2 from wd2, using rows 1 to
    ''' n. Row 0 and column 0 stay Nothing. If either input is Nothing, ArgumentNullException is
    ''' thrown.
    ''' </summary>
    Private Function 二次元配列のセット(ByVal wd1() As String, ByVal wd2() As String) As String(,)
        If wd1 Is Nothing OrElse wd2 Is Nothing Then Throw New ArgumentNullException(NameOf(wd2))

        Dim arrayNijigen(UBound(wd1), 2) As String

        ' When the upper bounds differ, no cell is filled and an array of the right shape
        ' containing only Nothing is returned.
        If UBound(wd1) = UBound(wd2) Then
            For i As Integer = 1 To UBound(wd1)
                arrayNijigen(i, 1) = wd1(i)
                arrayNijigen(i, 2) = wd2(i)
            Next
        End If
        二次元配列のセット = arrayNijigen
    End Function

    ''' <summary>
    ''' Turns "name$sign" entries (from index 1, matching the pivot output) into a 1-based Origin
    ''' list with one row per distinct name. Signs seen for the same name are joined with "、" and
    ''' then sorted. For example, "装置$10" and "装置$12" give 名称 "装置" and 符号 "10、12".
    ''' </summary>
    Private Function キーワードリストを作成する(ByRef arrayWord() As Definition.Extraction) As Definition.Origin()
        If arrayWord Is Nothing Then Return Nothing

        Dim arrayMeisho(0) As String
        Dim arrayFugou(0) As String

        For i As Integer = 1 To UBound(arrayWord)
            ' InStr returns 0 when there is no "$", and If treats any nonzero position as True.
            ' Only the first "$" is used as the split point.
            Dim pL As Integer = InStr(1, arrayWord(i).抽出文字, "$")
            If pL Then

                Dim meisho As String = 前記当該を削除する(Left(arrayWord(i).抽出文字, pL - 1))
                Dim fugou2 As String = 英数字以外を削除する(Right(arrayWord(i).抽出文字, Len(arrayWord(i).抽出文字) - pL))

                ' Empty names and names containing "、" are dropped, because "、" is the separator
                ' used for the joined sign list.
                If Not String.IsNullOrEmpty(meisho) AndAlso Not meisho.Contains("、") Then
                    ' 0 means the name is new. Slot 0 of arrayMeisho is never used, so 0 cannot be
                    ' a real match.
                    Dim k As Integer = 重複名称の配列番号を取得(arrayMeisho, meisho)

                    If k > 0 Then
                        ' The new sign is compared with the whole accumulated string, not with
                        ' each part. So "10","12","10" gives "10、12、10", and repeats are left for
                        ' 複数の符号を整理する to remove.
                        If Not String.Equals(arrayFugou(k), fugou2, StringComparison.Ordinal) Then
                            arrayFugou(k) = arrayFugou(k) & "、" + fugou2
                        End If
                    Else
                        ' Both arrays grow together, so arrayMeisho(k) and arrayFugou(k) always
                        ' refer to the same name.
                        ReDim Preserve arrayMeisho(UBound(arrayMeisho) + 1)
                        ReDim Preserve arrayFugou(UBound(arrayFugou) + 1)
                        arrayMeisho(UBound(arrayMeisho)) = meisho
                        arrayFugou(UBound(arrayFugou)) = fugou2
                    End If
                End If
            End If
        Next

        Dim arrayResult(UBound(arrayMeisho)) As Definition.Origin

        For i As Integer = 1 To UBound(arrayResult)
            ' Only signs that were joined are sorted and de-duplicated. A single sign is copied as
            ' it is.
            If InStr(arrayFugou(i), "、") > 0 Then
                arrayResult(i).符号 = 複数の符号を整理する(arrayFugou(i))
            Else
                arrayResult(i).符号 = arrayFugou(i)
            End If
            arrayResult(i).名称 = arrayMeisho(i)
            ' A sign that still contains kanji or kana after cleaning is cleared, but the name is
            ' kept with an empty 符号.
            If arrayResult(i).符号 Like "*[一-鶴ァ-ヴぁ-ん]*" Then
                arrayResult(i).符号 = ""
            End If
        Next

        キーワードリストを作成する = arrayResult
    End Function

    ''' <summary>
    ''' Splits a "、"-joined sign list and attaches a numeric key to each part through
    ''' Definition.符号数字変換. It orders the parts using Definition.SortKeywordsOfKeyFrom0, then rejoins
    ''' them, dropping empty and kana/kanji parts and adjacent repeats. For example, ordered parts
    ''' "10","１０","12" give "10、12".
    ''' </summary>
    Private Function 複数の符号を整理する(ByVal 符号 As String) As String

        Dim arrayWD() As String,
            arrayKW() As Definition.Keyword,
            result As String = ""

        arrayWD = Split(符号, "、")
        ReDim arrayKW(UBound(arrayWD))

        For i As Integer = 0 To UBound(arrayWD)
            arrayKW(i).符号 = arrayWD(i)
            arrayKW(i).key = Definition.符号数字変換(arrayWD(i))
        Next

        arrayKW = Definition.SortKeywordsOfKeyFrom0(arrayKW)

        For i As Integer = 0 To UBound(arrayWD)

            ' This pattern also includes the long-vowel mark "ー", unlike the check in
            ' キーワードリストを作成する.
            If arrayKW(i).符号 Like "*[一-鶴ァ-ヴぁ-んー]*" Then
                arrayKW(i).符号 = ""
            End If

            If i = 0 Then
                If Not String.IsNullOrEmpty(arrayKW(i).符号) Then
                    result = arrayKW(i).符号
                End If
            Else
                ' Both sides are converted to full width, so "10" and "１０" count as the same sign.
                ' Only neighbours are compared, so repeats are removed only when the sort places
                ' them next to each other.
                If Not StrConv(arrayKW(i - 1).符号, VbStrConv.Wide).Equals(StrConv(arrayKW(i).符号, VbStrConv.Wide), StringComparison.Ordinal) Then
                    If Not String.IsNullOrEmpty(arrayKW(i).符号) Then
                        result = result & "、" & arrayKW(i).符号
                    End If
                End If
            End If
        Next

        ' If the first part was cleared, the second part is appended as "、X". Removing one leading
        ' "、" covers this, because later empty parts are never appended.
        If Left(result, 1) = "、" Then
            result = Right(result, Len(result) - 1)
        End If

        複数の符号を整理する = result
    End Function

    ''' <summary>
    ''' Returns the first index from 1 whose entry equals Meisho by ordinal comparison. It returns 0
    ''' when there is no match, or when zk is Nothing (Nothing converts to 0 for Integer).
    ''' </summary>
    Private Function 重複名称の配列番号を取得(ByRef zk() As String, ByRef Meisho As String) As Integer
        If zk Is Nothing Then Return Nothing

        For i As Integer = 1 To UBound(zk)
            If Meisho.Equals(zk(i), StringComparison.Ordinal) Then
                重複名称の配列番号を取得 = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Keeps only ASCII and full-width digits and Latin letters, Greek letters and "、". Everything
    ''' else is removed, so "（10a）" becomes "10a".
    ''' </summary>
    Friend Function 英数字以外を削除する(ByVal Letter As String) As String
        Dim str1 As String = ""

        For i As Integer = 1 To Len(Letter)
            If Mid(Letter, i, 1) Like "[０-９0-9Ａ-Ｚａ-ｚA-Za-z、Α-Ωα-ω]" Then
                str1 = str1 & Mid(Letter, i, 1)
            End If
        Next
        英数字以外を削除する = str1
    End Function

    ''' <summary>
    ''' The order of replacements matters. "当該" must be removed before the lone "該", otherwise "当該"
    ''' would leave "当" behind. Note that "該" is also removed wherever it appears inside a name.
    ''' </summary>
    Private Function 前記当該を削除する(ByVal Letter As String) As String
        Dim str1 As String
        str1 = Replace(Letter, "前記", "")
        str1 = Replace(str1, "上記", "")
        str1 = Replace(str1, "当該", "")
        str1 = Replace(str1, "該", "")
        前記当該を削除する = str1
    End Function

    ''' <summary>
    ''' Moves the rightmost CutPositionFromRight characters of objWord(Counter) into objWord(Counter
    ''' + 1) and advances Counter. This happens only if at least one character would remain. For
    ''' example, "ABCDE" with 2 becomes "ABC" and "DE". objWord must already have a slot at Counter
    ''' + 1.
    ''' </summary>
    Private Sub 位置指定で文字分解処理をする(ByRef CutPositionFromRight As Integer, ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        If Len(objWord(Counter)) - CutPositionFromRight > 0 Then
            objWord(Counter + 1) = Right(objWord(Counter), CutPositionFromRight)
            objWord(Counter) = Left(objWord(Counter), Len(objWord(Counter)) - CutPositionFromRight)
            Counter += 1
        End If
    End Sub

    ''' <summary>
    ''' Splits objWord(Counter) just before the first character matching the Like pattern LK, moves
    ''' the rest to Counter + 1 and advances Counter. For example, "ABC" with "B" becomes "A" and
    ''' "BC". A match is required: with no match, point is 0 and Left receives length -1, which
    ''' raises an error.
    ''' </summary>
    Private Sub 文字分解処理をする(ByRef LK As String, ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        Dim point As Integer,
            Letter As String
        Letter = objWord(Counter)
        If Letter Is Nothing Then Letter = ""

        point = 先頭抽出(Letter, LK)
        objWord(Counter + 1) = Right(objWord(Counter), Len(objWord(Counter)) - point + 1)
        objWord(Counter) = Left(objWord(Counter), point - 1)
        Counter += 1
    End Sub

    ''' <summary>
    ''' Like 文字分解処理をする, but the search starts after the first "$" (or at 1 if there is none). No
    ''' split is made when the match is on the last character or when there is no match, because the
    ''' loop then ends with i = Len + 1.
    ''' </summary>
    Private Sub 文字分解処理をする2(ByRef LK As String, ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        Dim Zk As Integer = InStr(objWord(Counter), "$")
        Dim i As Integer
        For i = Zk + 1 To Len(objWord(Counter))
            If Mid(objWord(Counter), i, 1) Like LK Then

                Exit For
            End If
        Next
        If i < Len(objWord(Counter)) Then
            Zk = i
            objWord(Counter + 1) = Right(objWord(Counter), Len(objWord(Counter)) - Zk + 1)
            objWord(Counter) = Left(objWord(Counter), Zk - 1)
            Counter += 1
        End If
    End Sub

    ''' <summary>
    ''' Joins objWord(Counter - 1) and objWord(Counter) into the previous slot, inserting "$" before
    ''' the first LK match of the current segment, then steps Counter back. For example, "AB" +
    ''' "CdE" with "[a-z]" gives cut 2 + 2 = 4 and "ABC$dE". The old slot at Counter is not cleared.
    ''' </summary>
    Private Sub 記号を挟む2(ByRef LK As String, ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        Dim newstr As String = objWord(Counter - 1) & objWord(Counter),
            zk As Integer = Len(objWord(Counter - 1))
        Dim Letter As String = objWord(Counter)
        If Letter Is Nothing Then Letter = ""

        Dim cut As Integer = 先頭抽出(Letter, LK) '３文字目の漢字からみるとnewstrで何文字目になるかを判定する
        cut += zk

        objWord(Counter - 1) = Left(newstr, cut - 1) & "$" & Right(newstr, Len(newstr) - cut + 1)
        Counter -= 1
        ' Collapses the "$$" that appears when a "$" was already next to the insertion point.
        objWord(Counter) = Replace(objWord(Counter), "$$", "$")
    End Sub

    ''' <summary>
    ''' The same "$" insertion as 記号を挟む2, but within objWord(Counter) only, without joining and
    ''' without moving Counter.
    ''' </summary>
    Private Sub 記号を挟む2A(ByRef LK As String, ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        Dim newstr As String = objWord(Counter)

        Dim Letter As String = objWord(Counter)
        If Letter Is Nothing Then Letter = ""

        Dim cut As Integer = 先頭抽出(Letter, LK) '３文字目の漢字からみるとnewstrで何文字目になるかを判定する
        objWord(Counter) = Left(newstr, cut - 1) & "$" & Right(newstr, Len(newstr) - cut + 1)
        objWord(Counter) = Replace(objWord(Counter), "$$", "$")

    End Sub

    ''' <summary>
    ''' Appends the current segment to the previous one and steps Counter back. The old slot is left
    ''' as it was. Counter must be at least 1.
    ''' </summary>
    Private Sub 合体処理をする2(ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        objWord(Counter - 1) = objWord(Counter - 1) & objWord(Counter)
        Counter -= 1
    End Sub

    ''' <summary>
    ''' Merges the last three segments into Counter - 2 and steps Counter back by two. Counter must
    ''' be at least 2.
    ''' </summary>
    Private Sub 合体処理をする3(ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))

        objWord(Counter - 2) = objWord(Counter - 2) & objWord(Counter - 1) & objWord(Counter)
        Counter -= 2
    End Sub

    ''' <summary>
    ''' Merges Counter - 2 with Counter - 1, then shifts the current segment down one slot.
    ''' objWord(Counter) keeps a stale copy beyond the new Counter.
    ''' </summary>
    Private Sub 合体処理をする1つ前2(ByRef objWord() As String, ByRef Counter As Integer)
        If objWord Is Nothing Then Throw New ArgumentNullException(NameOf(objWord))
        objWord(Counter - 2) = objWord(Counter - 2) & objWord(Counter - 1)
        objWord(Counter - 1) = objWord(Counter)
        Counter -= 1
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first character matching Like pattern LK, or 0 (the
    ''' function's default) when none matches.
    ''' </summary>
    Private Function 先頭抽出(ByRef Letter As String, ByVal LK As String) As Integer
        For i As Integer = 1 To Len(Letter)
            If Mid(Letter, i, 1) Like LK Then
                先頭抽出 = i
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' If Letter starts with an exact-match word followed by "$", the whole name is dropped and "$"
    ''' is returned. Otherwise the text after the first partial-match word found (in list order) is
    ''' returned. For example, "xxYYrest" with "YY" gives zk = 3 and Right(8 - 3 + 1 - 2) = "rest".
    ''' </summary>
    Private Function 削除文字を削除する(ByVal Letter As String) As String
        Dim zk As Integer
        For Each wd In Definition.符号の前にあったとき完全一致で削除する文字群
            zk = InStr(1, Letter, wd & "$")
            If zk = 1 Then
                削除文字を削除する = "$"
                Exit Function
            End If
        Next

        For Each wd In Definition.部分一致で削除する文字群
            zk = InStr(1, Letter, wd)
            If zk > 0 Then
                削除文字を削除する = Right(Letter, Len(Letter) - zk + 1 - Len(wd))
                Exit Function
            End If
        Next
        削除文字を削除する = Letter
    End Function

    ''' <summary>
    ''' Removes at most one prefix: the first list entry that matches. Letter must be strictly
    ''' longer than the prefix, so a word that equals a prefix is kept unchanged.
    ''' </summary>
    Friend Function 先頭の削除文字を削除する(ByVal Letter As String) As String
        For i As Integer = 0 To Definition.先頭の削除する文字.Count - 1
            If Len(Letter) > Len(Definition.先頭の削除する文字(i)) AndAlso Left(Letter, Len(Definition.先頭の削除する文字(i))).Equals(Definition.先頭の削除する文字(i), StringComparison.Ordinal) Then
                Letter = Right(Letter, Len(Letter) - Len(Definition.先頭の削除する文字(i)))
                Exit For
            End If
        Next
        Return Letter
    End Function

    ''' <summary>
    ''' Each check scans the original Letter and later hits override earlier ones. "として" (not
    ''' followed by "の") takes priority over "である", which takes priority over "としての". For example,
    ''' "AとしてのB" has p = 2 and Len 6, so Right(6 - 2 - 3) = "B".
    ''' </summary>
    Private Function であるの左を削除する(ByVal Letter As String) As String
        Dim p As Integer
        であるの左を削除する = Letter
        p = InStr(Letter, "としての")
        If p > 0 Then
            であるの左を削除する = Right(Letter, Len(Letter) - p - 3)
        End If
        p = InStr(Letter, "である")
        If p > 0 Then
            であるの左を削除する = Right(Letter, Len(Letter) - p - 2)
        End If
        p = InStr(Letter, "として")
        If p > 0 AndAlso Mid(Letter, p, 4) <> "としての" Then
            であるの左を削除する = Right(Letter, Len(Letter) - p - 2)
        End If
    End Function

    ''' <summary>
    ''' For each index, the plain suffix and then the withSquare suffix at the same index are tried.
    ''' Letter is updated each time, so several suffixes can be removed in sequence. The withSquare
    ''' list must have at least as many entries as the plain list. Unlike the prefix case, a word
    ''' equal to a suffix becomes "".
    ''' </summary>
    Friend Function 末尾の削除文字を削除する(ByVal Letter As String) As String
        For i As Integer = 0 To Definition.末尾の削除する文字.Count - 1
            If Len(Letter) >= Len(Definition.末尾の削除する文字(i)) Then
                If Right(Letter, Len(Definition.末尾の削除する文字(i))) = Definition.末尾の削除する文字(i) Then
                    Letter = Left(Letter, Len(Letter) - Len(Definition.末尾の削除する文字(i)))
                End If
            End If
            If Len(Letter) >= Len(Definition.末尾の削除する文字withSquare(i)) Then
                If Right(Letter, Len(Definition.末尾の削除する文字withSquare(i))) = Definition.末尾の削除する文字withSquare(i) Then
                    Letter = Left(Letter, Len(Letter) - Len(Definition.末尾の削除する文字withSquare(i)))
                End If
            End If
        Next
        Return Letter
    End Function

    ''' <summary>
    ''' First cuts a 2-character tail, then a 1-character tail, so both cuts can apply. For example,
    ''' "装置の内側" loses "内側" and then "の", giving "装置".
    ''' </summary>
    Friend Function 右に余計な文字があったら取る(ByVal Keyword As String) As String

        右に余計な文字があったら取る = Keyword

        If Len(右に余計な文字があったら取る) >= 2 Then            '　キーワードは2文字以上の場合

            ' The check uses InStr on one concatenated string, so any two adjacent characters in
            ' it match, including pairs that cross word boundaries.
            If InStr(1, "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士", Right(右に余計な文字があったら取る, 2)) > 0 Then

                右に余計な文字があったら取る = Left(右に余計な文字があったら取る, Len(右に余計な文字があったら取る) - 2)
            End If
        End If

        If Len(右に余計な文字があったら取る) >= 1 Then            '　キーワードは1文字以上の場合

            If InStr(1, "外内中上下毎時以用側等の", Right(右に余計な文字があったら取る, 1)) > 0 Then

                右に余計な文字があったら取る = Left(右に余計な文字があったら取る, Len(右に余計な文字があったら取る) - 1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Switches assist mode for the active document, depending on the registry value stored under
    ''' its full path. "True" colours and analyses the document; any other value, including the
    ''' default "Nothing", resets it. Returns False when Word objects are missing and may not be
    ''' set, or when usage time is exceeded.
    ''' </summary>
    Friend Function 切り替える(ByVal オブジェクトがないときにはセットする As Boolean) As Boolean

        If objApp Is Nothing Then

            If オブジェクトがないときにはセットする Then

                objApp = Globals.ThisAddIn.Application
            Else
                切り替える = False
                Exit Function
            End If
        End If

        If objDoc Is Nothing Then

            If オブジェクトがないときにはセットする Then

                objDoc = objApp.ActiveDocument
            Else
                切り替える = False
                Exit Function
            End If
        End If

        Dim LA As String = GetSetting("Editor", "Run", objDoc.FullName, "Nothing")

        If LA = "True" Then

            ゾンビプロセスを強制終了する()
        End If

        ' Suppresses selection-change handling during bulk edits. Both return paths after this
        ' point reset it.
        IgnoreWindowselectchange = True

        StartProc(True, True, True, False)

        CursorToNormal()

        With objDoc

            If LA = "True" Then

                ' On timeout, the stored state is reset to "False", the work opened by StartProc
                ' is closed, and both ribbon toggles are unchecked, so UI and registry agree.
                If 利用可能時間をオーバーした() Then

                    MsgBox("本日の利用可能時間を超えました。" & vbCr & "アシスト機能を使用するためにはログインをしてください")

                    SaveSetting("Editor", "Run", objDoc.FullName, "False")
                    CursorClear()
                    EndProc(True, True, True)
                    IgnoreWindowselectchange = False

                    With Globals.Ribbons.Ribbon1
                        .アシストボタン1.Checked = False
                        .アシストボタン2.Checked = False
                    End With

                    Return False
                End If

                ' Each step is wrapped in its own Try that ignores errors, so a failing step does
                ' not stop the later ones or the cleanup at the end.
                Try
                    .Range.Font.Color = Word.WdColor.wdColorAutomatic
                    .Range.HighlightColorIndex = Word.WdColorIndex.wdAuto
                    背景色を変える(1)
                Catch ex As Exception
                End Try

                Try
                    Description = GetDescription()
                    管理パラメータを取得する(False)
                    レイアウトを規定されたものにする("縦")

                    Dim save As Boolean
                    ' Revisions are hidden only while the no-revision range and text are read,
                    ' then the user's previous setting is restored.
                    save = objDoc.ShowRevisions
                    If save Then
                        objDoc.ShowRevisions = False
                    End If

                    Dim noRevRng As String
                    noRevRng = GetNoRevDescRng(明細書範囲.開始, 明細書範囲.終了)

                    NoRevDescription = GetNoRevDesc()

                    If save Then
                        objDoc.ShowRevisions = True
                    End If

                    Register = キーワードリストを取得する(noRevRng, noRevRng, True, False)

                    文書を着色する(明細書範囲, False)
                    文書を着色する(要約書範囲, False)

                    ' Claim assist runs only when the claim range is non-empty.
                    If クレーム範囲.開始 < クレーム範囲.終了 Then
                        Call ClaimAssist()
                    End If
                Catch ex As Exception
                End Try

                Try

                    明細書とクレームと要約書範囲 = 明細書とクレームと要約書の結合範囲を取得する()

                    Dim pRng As Word.Range

                    pRng = objDoc.Range(明細書とクレームと要約書範囲.開始, 明細書とクレームと要約書範囲.終了)
                    アシストボタン有効化()
                    リボンボタンの指示を実行する(pRng, True)
                Catch ex As Exception
                End Try

                Try
                    ' Recolours digits, Latin and Greek letters and brackets across the document
                    ' after the keyword colouring.
                    ReplaceWildColor("[０-９0-9]", EmbNumeric, 0, 0)
                    ReplaceWildColor("[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]", EmbEnglish, 0, 0)
                    ReplaceWildColor("[（）＜＞『』「」［］)(<>]", EmbBracket, 0, 0)

                    英字の色を戻す(1, Len(Description), Register, 1, 1)

                Catch ex As Exception
                End Try

                RunAssist = True
                RunAssisted = True
                BusySelectChange = False
                BusyComp = False

            Else

                Try
                    Description = GetDescription()

                    管理パラメータを取得する(False)

                    .ActiveWindow.View.Type = Word.WdViewType.wdPrintView

                    .Range.Font.Color = Word.WdColor.wdColorAutomatic

                    .Range.HighlightColorIndex = Word.WdColorIndex.wdAuto

                    背景色を変える(-1)

                    明細書とクレームと要約書範囲 = 明細書とクレームと要約書の結合範囲を取得する()

                    Call リボンボタンの指示を実行する(objDoc.Range(明細書とクレームと要約書範囲.開始, 明細書とクレームと要約書範囲.終了), True)

                    アシストボタン無効化()
                    レイアウトを規定されたものにする("縦")
                Catch ex As Exception
                End Try

                RunAssist = False
                BusySelectChange = False
                BusyComp = False
            End If
        End With

        CursorClear()

        EndProc(True, True, True)

        IgnoreWindowselectchange = False

        Return True

    End Function

    ''' <summary>
    ''' When switching assist mode, applies the checked width conversion to the whole document and
    ''' optionally removes duplicate line breaks; objRng is ignored in that case. Otherwise it works
    ''' on objRng. Full width wins if both width buttons are checked.
    ''' </summary>
    Friend Sub リボンボタンの指示を実行する(ByRef objRng As Word.Range, ByVal アシストの切り替えタイミング As Boolean, Optional ByRef tempRng As Word.Range = Nothing)

        With Globals.Ribbons.Ribbon1

            If アシストの切り替えタイミング Then

                Dim All As Word.Range
                All = objDoc.Range
                If .自動全角ボタン.Checked Then
                    全角にする(All)
                ElseIf .自動半角ボタン.Checked Then
                    英数のみ半角にする(All)
                End If

                If .重複改行削除ボタン.Checked Then
                    重複改行を削除する()
                End If
            Else

                Dim pRng As Word.Range
                ' A collapsed range at 0 is treated as the whole document. A new Range is built so
                ' that edits through pRng do not move the caller's objRng.
                If objRng.Start = 0 AndAlso objRng.End = 0 Then
                    pRng = objDoc.Range
                Else
                    pRng = objDoc.Range(objRng.Start, objRng.End)
                End If

                If .自動全角ボタン.Checked Then
                    全角にする(pRng)
                ElseIf .自動半角ボタン.Checked Then
                    英数のみ半角にする(pRng)
                End If

                If .前記削除ボタン.Checked Then
                    文中の前記を削除する(pRng.Start, pRng.End)
                End If

                ' Sentence joining receives the caller's objRng and tempRng, not pRng.
                If .文連結ボタン.Checked Then
                    文を連結する(objRng, tempRng)
                End If
            End If

        End With

    End Sub
End Module
