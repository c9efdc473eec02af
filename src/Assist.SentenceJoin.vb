' Editing helpers for a Japanese patent specification open in Word. The routines rewrite a
' selected claim body into prose, remove paragraph breaks, drop blank paragraphs, build the next
' figure caption, colour the text and build the keyword list of element names and reference signs.
' While they move the selection or rewrite text, the routines that edit the document raise
' Definition.IgnoreWindowselectchange and lower it again after their Try block. The keyword list
' is the module-level Register array plus RegisterMaxLength. キーワードリストを取得する refreshes
' RegisterMaxLength and returns the new array, and 文書を着色する passes Register to PaintColor.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Partial Module Assist

    ''' <summary>
    ''' Rewrites the text of objRng in place. objRng is ByRef and may be widened, so the caller sees
    ''' the range that was actually replaced. When tempRng is supplied, it comes back collapsed at
    ''' the end of the new text.
    ''' </summary>
    Friend Sub 文を連結する(ByRef objRng As Word.Range, Optional ByRef tempRng As Word.Range = Nothing)
        ' Ranges lying wholly inside the claims section are left untouched.
        If Definition.クレーム範囲.開始 <= objRng.Start AndAlso objRng.End <= Definition.クレーム範囲.終了 Then
            Exit Sub
        End If

        ' The flag is lowered after the Try block, and errors are swallowed by the empty Catch, so
        ' it is reset on every path past this point.
        Definition.IgnoreWindowselectchange = True

        Try
            Dim 文 As Word.Range
            ' The trailing paragraph mark is kept out of 文, so the break survives when the
            ' Alt-less path removes line breaks inside 文.
            If Right(objRng.Text, 1) = vbCr Then
                文 = Definition.objDoc.Range(objRng.Start, objRng.End - 1)
            Else
                文 = Definition.objDoc.Range(objRng.Start, objRng.End)
            End If

            Dim sCnt As Integer = 0
            ' Strips leading full- or half-width spaces. It stops once fewer than 3 characters
            ' remain, or after 11 removals.
            Do
                If Len(文.Text) < 3 Then Exit Do
                If Left(文.Text, 1) Like "[　 ]" Then
                    文 = Definition.objDoc.Range(文.Start + 1, 文.End)
                    sCnt += 1
                Else
                    Exit Do
                End If
                If sCnt > 10 Then Exit Do
            Loop

            Dim txt As String = 文.Text
            If Not String.IsNullOrEmpty(txt) Then
                ' Holding Alt selects the rewrite into a claim-style sentence; without Alt, only
                ' the line breaks and spaces inside 文 are removed.
                If My.Computer.Keyboard.AltKeyDown Then

                    Dim 末尾文字 As String = txt
                    ' The helper reads txt and overwrites 末尾文字, which starts as the whole text,
                    ' using "記載の" as the marker when present.
                    If txt.Contains("記載の") Then
                        末尾に使用される文字を特定して末尾識別符号と末尾をセットする(末尾文字, txt, "記載の")
                    Else
                        末尾に使用される文字を特定して末尾識別符号と末尾をセットする(末尾文字, txt, "ことを特徴とする")
                    End If ''strEndingMaterialとstrEnding "ことを特徴とする"をセットする

                    Dim strAntecedent As String = ""
                    ' The preceding line is read, so this is skipped when the range starts on the
                    ' first line of page 1.
                    If CInt(objSelect.Information(WdInformation.wdFirstCharacterLineNumber)) <> 1 OrElse CInt(objSelect.Information(WdInformation.wdActiveEndPageNumber)) <> 1 Then
                        ' The user's selection is saved here and restored after the preceding line
                        ' has been inspected.
                        Dim sS As Integer = objSelect.Start
                        Dim sE As Integer = objSelect.End
                        Definition.objDoc.Range(objRng.Start, objRng.Start).Select() '選択位置を先頭にして
                        objSelect.MoveUp(Unit:=WdUnits.wdLine, Count:=1, Extend:=WdMovementType.wdMove)  '文の行頭まで選択範囲を移動
                        objSelect.HomeKey(Unit:=WdUnits.wdLine, Extend:=WdMovementType.wdMove)
                        objSelect.EndKey(Unit:=WdUnits.wdLine, Extend:=WdMovementType.wdExtend)

                        '↓カーソル位置までの文字列をstrにセット
                        Dim str As String = objSelect.Text
                        Dim 請求項の位置 As Integer
                        If Not String.IsNullOrEmpty(str) Then
                            請求項の位置 = InStrRev(str, "【請求項", -1, CompareMethod.Text)
                        End If
                        ' The number is read from the last "【請求項" heading on the line just above
                        ' the range.
                        If 請求項の位置 > 0 Then
                            Dim sNo As String = ""
                            Dim 数字が始まった As Boolean = False
                            ' 請求項の位置 + 3 is the position of "項". Digits are collected from there
                            ' until the first non-digit that follows them.
                            For i2 As Integer = 請求項の位置 + 3 To Len(str)
                                Dim s As String = Mid(str, i2, 1)
                                If s Like "[０-９0-9]" Then
                                    sNo &= s
                                    数字が始まった = True
                                ElseIf 数字が始まった Then
                                    Exit For
                                End If
                            Next
                            Dim ClaimNo As Integer
                            If Not String.IsNullOrEmpty(sNo) Then ClaimNo = CInt(sNo)
                            If ClaimNo > 0 Then
                                ' The range is widened back to the start of that preceding line,
                                ' so the later assignment to objRng.Text replaces from there.
                                objRng = Definition.objDoc.Range(objSelect.Start, objRng.End)
                                Dim 発明または考案 As String = If(実用新案である(), "考案", "発明")
                                If Definition.自動全角 Then
                                    strAntecedent = String.Concat("　請求項", StrConv(CStr(ClaimNo), vbWide), "に係る", 末尾文字, "は、")
                                Else
                                    strAntecedent = String.Concat("　請求項", CStr(ClaimNo), "に係る", 末尾文字, "は、")
                                End If
                                ' Copies the reference from "請求項" through "記載". For "請求項1に記載の装置",
                                ' i_1 is 1, "記載" is at 6 and i_2 is 7, giving "請求項1に記載". Without
                                ' "記載", InStr gives 0, i_2 becomes 1 and nothing is appended.
                                Dim i_1 As Integer = InStr(1, txt, "請求項", CompareMethod.Text)
                                If i_1 > 0 Then
                                    Dim i_2 As Integer = InStr(i_1, txt, "記載", CompareMethod.Text) + 1
                                    If i_2 > i_1 Then
                                        Dim strClaimRef As String = Mid(txt, i_1, i_2 - i_1 + 1)
                                        strAntecedent &= String.Concat(strClaimRef, "の", 発明または考案, "においてさらに、")
                                    End If
                                End If
                            End If
                        End If
                        ' Restores the selection saved before the cursor was moved up a line.
                        Definition.objDoc.Range(sS, sE).Select()
                    End If ''↑カーソル位置までの文字列を取得してアンテセデント部分をセット

                    ' Fallback opening when no claim number was found, or when the range is on the
                    ' first line of the document.
                    If String.IsNullOrEmpty(strAntecedent) AndAlso Not String.IsNullOrEmpty(末尾文字) Then
                        strAntecedent = String.Concat("　", 末尾文字, "は、")
                    End If ''取得されていない場合は先頭部分と末尾部分をセットする

                    Dim strAndEnder As String = "と、" & vbCr
                    ' Each removal of "と、" plus a break shortens the text by 3. The test on the
                    ' next branch therefore needs at least two such breaks (6 > 4).
                    Dim count1 As Integer = Len(txt.Replace(strAndEnder, ""))

                    Dim strTenEnder As String = "、" & vbCr
                    ' Each removal of "、" plus a break shortens the text by 2, so the method
                    ' branch needs at least two (4 > 3).
                    Dim count2 As Integer = Len(txt.Replace(strTenEnder, ""))

                    If count1 < Len(txt) - 4 Then
                        Dim ss() As String = Split(txt, strAndEnder)
                        Dim ii As Integer
                        For ii = 0 To UBound(ss)
                            ss(ii) = ss(ii).Replace(vbCr, "")
                            ss(ii) = ss(ii).Replace("　", "")
                            ss(ii) = ss(ii).Replace(" ", "")
                        Next
                        ' One element per piece. 要素名 is the name returned by とがついたキーワード, and 修飾語
                        ' is the text left in front of that name, closed with "。".
                        Dim Itm(UBound(ss)) As 構成要素
                        For j As Integer = 0 To UBound(Itm)
                            Itm(j).要素名 = とがついたキーワード(ss(j), Len(ss(j)), Nothing)
                            Itm(j).修飾語 = Left(ss(j), Len(ss(j)) - Len(Itm(j).要素名)) & "。"
                            ' Past-tense endings become present tense, so each modifier reads as a
                            ' statement about the element.
                            Itm(j).修飾語 = Itm(j).修飾語.Replace("された。", "される。")
                            Itm(j).修飾語 = Itm(j).修飾語.Replace("した。", "する。")
                            Itm(j).修飾語 = Itm(j).修飾語.Replace("けた。", "ける。")
                            Itm(j).修飾語 = Itm(j).修飾語.Replace("けられた。", "けられる。")
                        Next
                        ' Names from all pieces but the last are listed with "、".
                        For j As Integer = 0 To UBound(Itm) - 1
                            If Not String.IsNullOrEmpty(Itm(j).要素名) Then
                                strAntecedent &= Itm(j).要素名 & "、"
                            End If
                        Next
                        ' Left(…, Len - 1) drops the trailing "、". With names A, B and C this
                        ' yields "…は、A、B及びCを有する。"; with no last name, the list ends in "を有する。".
                        If String.IsNullOrEmpty(Itm(UBound(Itm)).要素名) Then
                            strAntecedent = Left(strAntecedent, Len(strAntecedent) - 1) & "を有する。"
                        Else
                            strAntecedent = Left(strAntecedent, Len(strAntecedent) - 1) & "及び" & Itm(UBound(Itm)).要素名 & "を有する。"
                        End If
                        ' Everything from "◆" onward in the last modifier is discarded; the full stop stays.
                        Dim i2 As Integer = InStr(1, Itm(UBound(Itm)).修飾語, "◆", CompareMethod.Binary)
                        If i2 > 0 Then Itm(UBound(Itm)).修飾語 = Left(Itm(UBound(Itm)).修飾語, i2 - 1) & "。"
                        ' A short unnamed last modifier is dropped unless it refers back with "前記"
                        ' or "該".
                        If String.IsNullOrEmpty(Itm(UBound(Itm)).要素名) AndAlso Len(Itm(UBound(Itm)).修飾語) < 15 AndAlso
                            Not (Itm(UBound(Itm)).修飾語.Contains("前記") OrElse Itm(UBound(Itm)).修飾語.Contains("該")) Then
                            Itm(UBound(Itm)).修飾語 = ""
                        End If

                        For j As Integer = 0 To UBound(Itm)
                            ' A modifier that is just "。" adds nothing.
                            If Not Itm(j).修飾語.Equals("。") Then
                                If String.IsNullOrEmpty(Itm(j).要素名) Then
                                    ' Unnamed modifiers lose a leading "を有し、", "を備え、" or "を設け、"
                                    ' (four characters) before being appended.
                                    If Len(Itm(j).修飾語) > 4 AndAlso Regex.IsMatch(Left(Itm(j).修飾語, 4), "を有し、|を備え、|を設け、") Then
                                        Itm(j).修飾語 = Right(Itm(j).修飾語, Len(Itm(j).修飾語) - 4)
                                    End If
                                    strAntecedent &= Itm(j).修飾語
                                Else
                                    ' Named elements become their own sentences, e.g. "前記Aは、…する。"
                                    strAntecedent &= "前記" & Itm(j).要素名 & "は、" & Itm(j).修飾語
                                End If
                            End If
                        Next

                        ' Forces the final character to "。", whatever the last appended piece
                        ' ended with.
                        strAntecedent = String.Concat(Left(strAntecedent, Len(strAntecedent) - 1), "。")
                        objRng.Text = strAntecedent '【請求項〇に係る□□において、】をボディにセットする

                        ' tempRng is only replaced when the caller passed one.
                        If Not tempRng Is Nothing Then
                            tempRng = Definition.objDoc.Range(objRng.End, objRng.End)
                        End If

                    ElseIf count2 < Len(txt) - 3 AndAlso txt.Contains("方法") Then
                        ' Method claims: each step before a "、" break is kept with its "、".
                        Dim ss() As String = Split(txt, strTenEnder)
                        For i As Integer = 0 To UBound(ss) - 1
                            ss(i) = ss(i).Replace(vbCr, "")
                            ss(i) = ss(i).Replace("　", "")
                            ss(i) = ss(i).Replace(" ", "")
                            ss(i) &= "、"
                        Next
                        ' Only pieces before the last break are appended; the text after the final
                        ' "、" break is not used.
                        For i As Integer = 0 To UBound(ss) - 1
                            strAntecedent &= ss(i)
                        Next
                        ' A trailing "、" becomes the closing "。".
                        If Right(strAntecedent, 1).Equals("、") Then
                            strAntecedent = String.Concat(Left(strAntecedent, Len(strAntecedent) - 1), "。")
                        End If
                        objRng.Text = strAntecedent

                        If Not tempRng Is Nothing Then
                            tempRng = Definition.objDoc.Range(objRng.End, objRng.End)
                        End If

                    Else
                        ' If the first "、" break follows a text containing "請求項", everything
                        ' through that "、" is cut off.
                        Dim i2 As Integer = InStr(1, txt, "、" & vbCr, CompareMethod.Text)
                        If i2 > 0 AndAlso Left(txt, i2).Contains("請求項") Then
                            txt = Right(txt, Len(txt) - i2)
                        End If

                        ' Text from "◆" onward is discarded and replaced by "。".
                        Dim i As Integer = InStr(1, txt, "◆", CompareMethod.Binary)
                        If i > 0 Then
                            txt = String.Concat(Left(txt, i - 1), "。")
                        End If

                        If txt.Contains("請求項") Then
                            ' While a claim reference remains, the text is cut after the last る,
                            ' む, た, だ, う, い, な, "、" or break found before the final character.
                            For j As Integer = Len(txt) - 1 To 1 Step -1
                                If Mid(txt, j, 1) Like "[るむただういな、" & vbCr & "]" Then
                                    txt = Left(txt, j)
                                    Exit For
                                End If
                            Next
                        End If

                        ' Removes the ending phrase followed by "。", so only the body is kept.
                        If txt.Contains(String.Concat(末尾文字, "。")) Then txt = txt.Replace(String.Concat(末尾文字, "。"), "")

                        txt = txt.Replace(vbCr, "")
                        txt = txt.Replace(" ", "")
                        txt = txt.Replace("　", "")
                        ' A single trailing "、" is replaced by the closing "。".
                        If Right(txt, 1).Equals("、") Then txt = Left(txt, Len(txt) - 1)
                        txt &= "。"

                        strAntecedent &= txt
                        ' Collapses the doubled stop left when the joined text ended in "、。".
                        strAntecedent = strAntecedent.Replace("、。。", "。")
                        objRng.Text = strAntecedent

                        If Not tempRng Is Nothing Then
                            tempRng = Definition.objDoc.Range(objRng.End, objRng.End)
                        End If

                    End If

                ElseIf Not String.IsNullOrEmpty(txt) AndAlso txt.Contains(vbCr) Then
                    ' Without Alt, the breaks and spaces inside 文 are removed in the document
                    ' itself, leaving the paragraph mark excluded above.
                    ReplaceWildRng(vbCr, "", 文)
                    ReplaceWildRng("　", "", 文)
                    ReplaceWildRng(" ", "", 文)
                End If

            End If

        Catch
        End Try

        ' Runs after every path, including swallowed errors.
        Definition.IgnoreWindowselectchange = False

    End Sub

    ''' <summary>
    ''' Collapses empty paragraphs in the description, whether they are bare breaks or hold one
    ''' full-width space. Each pattern is passed to ReplaceWild only when Definition.Description
    ''' contains it.
    ''' </summary>
    Friend Sub 重複改行を削除する()

        Definition.IgnoreWindowselectchange = True

        Try
            If Definition.Description.Contains(vbCr & vbCr) Then
                ReplaceWild(vbCr & vbCr, vbCr)
            End If
            If Definition.Description.Contains(String.Concat(vbCr, "　", vbCr)) Then
                ReplaceWild(String.Concat(vbCr, "　", vbCr), vbCr)
            End If

        Catch
        End Try

        Definition.IgnoreWindowselectchange = False

    End Sub

    Private Function 次の図面の説明を取得する(objText As String) As String

        Dim str As String = LTrim(objText)

        Dim i_1 As Integer = InStr(1, str, "、", CompareMethod.Text)
        Dim i_2 As Integer = InStr(1, str, "】", CompareMethod.Text)
        Dim st As String = ""
        ' Mid takes i_1 - i_2 characters starting after "】", which ends exactly on the "、". When
        ' "、" is missing or comes first, st stays empty.
        If i_1 - i_2 > 0 Then st = Mid(str, i_2 + 1, i_1 - i_2)

        Dim strHead As String = Left(str, i_2)
        ' With no "】", strHead is empty, n is 0 and the next figure is 1.
        Dim n As Integer = 文字列から数字を抽出する(strHead)
        n += 1

        Return String.Concat("　　【図", StrConv(CStr(n), vbWide), "】" & st)

    End Function

    ''' <summary>
    ''' Joins every digit in the string, wherever it appears: "A1-2" gives "12". Full- and
    ''' half-width digits are both collected, and a string without digits gives 0.
    ''' </summary>
    Private Function 文字列から数字を抽出する(ByRef StrA As String) As Integer
        Dim CngNum As String = ""
        Dim s As Integer
        Dim a As Integer
        Dim fstr As String
        If Len(StrA) < 1 Then Return 0
        For a = 1 To Len(StrA)
            fstr = Mid(StrA, a, 1)
            If fstr Like "[０-９0-9]" Then
                CngNum &= fstr
            End If
        Next

        ' Keeping at most 7 digits holds the value below 10,000,000, within Integer range for
        ' CInt.
        If Len(CngNum) > 7 Then
            CngNum = Left(CngNum, 7)
        End If

        If Len(CngNum) > 0 Then
            s = CInt(CngNum)
        Else
            s = 0
        End If
        文字列から数字を抽出する = s
    End Function

    ''' <summary>
    ''' Colours the text between the range bounds using the entries in Register.
    ''' </summary>
    Friend Sub 文書を着色する(文書範囲 As Definition.文書範囲, 英字数字括弧も着色する As Boolean)

        Dim s1 As Integer = 文書範囲.開始
        Dim s2 As Integer = 文書範囲.終了
        ' Positions below 3 are raised to 2, for both the range start and the shared selection
        ' position.
        If s1 < 3 Then s1 = 2
        If 選択位置 < 3 Then 選択位置 = 2
        ' Ranges ending before position 6 are not painted.
        If s2 < 6 Then Exit Sub

        ' Spans of 10,000 characters or more show the title form with its picture while painting,
        ' and the form is disposed when the Using block ends.
        If s2 - s1 < 10000 Then
            PaintColor(s1, s2, Register, 英字数字括弧も着色する)
        Else
            Using frm As New Formタイトル With {.StartPosition = FormStartPosition.CenterScreen}
                With frm
                    With .PictureBox1
                        .Visible = True
                    End With
                    .Show()
                    ' Refresh paints the form before the long PaintColor call blocks the thread.
                    .Refresh()
                    PaintColor(s1, s2, Register, 英字数字括弧も着色する)
                End With
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Returns a new keyword list and updates RegisterMaxLength as a side effect; Register itself
    ''' is not assigned here. Slot 0 of the list is a placeholder, and entries run from index 1.
    ''' </summary>
    Friend Function キーワードリストを取得する(objstr As String, 検索対象文字列 As String, Optional 並列処理する As Boolean = True, Optional 差分更新する As Boolean = False) As Definition.List()
        Try
            ' Reg starts as the same array as Register, so changes to existing entries before any
            ' ReDim write into Register's array.
            Dim Reg() As Definition.List = Register
            If Register Is Nothing Then
                RegisterMaxLength = 0
                ReDim Reg(0)
            End If

            ' With no source text, the current list is returned, reset to the empty placeholder
            ' when Description is under 10 characters.
            If String.IsNullOrEmpty(objstr) Then
                If Len(Description) < 10 Then
                    RegisterMaxLength = 0
                    ReDim Reg(0)
                End If
                Return Reg
            End If

            ' A search text under 6 characters leaves the list as it is.
            If Len(検索対象文字列) < 6 Then Return Reg

            Dim flg As Boolean
            ' Blocks on the task's Result until extraction finishes.
            Dim o1() As Definition.Origin = 明細書から取得する(objstr, 並列処理する).Result
            If IsNothing(o1) Then Return Reg

            ' Without 差分更新する the list is rebuilt from scratch; with it, new entries merge into the
            ' existing ones.
            If Not 差分更新する Then
                RegisterMaxLength = 0
                ReDim Reg(0)
            End If

            For i As Integer = 1 To UBound(o1)
                flg = False
                o1(i).名称 = 先頭の削除文字を削除する(If(o1(i).名称, ""))
                o1(i).名称 = 末尾の削除文字を削除する(If(o1(i).名称, ""))
                o1(i).名称 = であるの左を削除する(If(o1(i).名称, ""))
                Dim b As Boolean = False
                ' A name is dropped when it has no kanji, kana or "ー", unless it is a
                ' three-character Latin form. A 符号 of "ＩＤ" is also dropped.
                If Not o1(i).名称 Like "*[一-鶴ァ-ヴぁ-んー]*" AndAlso
               Not o1(i).名称 Like "[Ａ-Ｚａ-ｚA-Za-z][Ａ-Ｚａ-ｚA-Za-z-ー//][Ａ-Ｚａ-ｚA-Za-z]" Then
                    b = True
                End If
                If o1(i).符号 = "ＩＤ" Then
                    b = True
                End If
                ' An exact match in 抽出辞書 keeps a name that the tests above would drop.
                For Each temp As String In 抽出辞書
                    If temp.Equals(o1(i).名称) Then b = False : Exit For
                Next
                If b Then
                    '除去文字
                    o1(i).名称 = ""
                    o1(i).符号 = ""
                Else
                    ' A RegisterMaxLength of 0 marks an empty list, so no lookup is needed.
                    If RegisterMaxLength > 0 Then
                        For j As Integer = 0 To UBound(Reg)
                            ' Both names are widened first, so half- and full-width spellings
                            ' count as the same name and their signs are merged.
                            If String.Equals(StrConv(o1(i).名称, vbWide), StrConv(Reg(j).名称, vbWide)) Then
                                Reg(j).符号 &= "、" & o1(i).符号
                                Reg(j).符号 = 複数の符号を整理する(Reg(j).符号)
                                Reg(j).名称と符号 = Reg(j).名称 & Reg(j).符号
                                flg = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Appends a new entry and tracks the longest name-plus-sign string in
                    ' RegisterMaxLength.
                    If Not flg Then 'ヒットしていない場合は此処で加える
                        If Reg Is Nothing Then
                            ReDim Reg(0)
                        Else
                            ReDim Preserve Reg(Reg.Length)
                        End If
                        Reg(UBound(Reg)).名称 = o1(i).名称
                        Reg(UBound(Reg)).符号 = o1(i).符号
                        Reg(UBound(Reg)).名称と符号 = o1(i).名称 & o1(i).符号
                        Dim l As Integer = Len(Reg(UBound(Reg)).名称と符号)
                        If RegisterMaxLength < l Then
                            RegisterMaxLength = l
                        End If
                    End If
                End If
            Next

            ' Prunes signs and entries no longer found in 検索対象文字列.
            If 差分更新する Then
                Dim prevReg() As Definition.List = Reg
                '検索対象文字列の内に名称があるか、名称＋符号があるかを確認する
                For j As Integer = 1 To UBound(prevReg)
                    If prevReg(j).名称 Is Nothing Then Continue For
                    ' For a multi-sign entry whose combined text is missing, each name+sign pair
                    ' is checked on its own. Example: "ばね" with "１０、２０", where only "ばね１０" occurs,
                    ' becomes "１０".
                    If prevReg(j).符号.Contains("、") Then
                        If InStr(検索対象文字列, prevReg(j).名称と符号, CompareMethod.Text) = 0 Then
                            flg = False
                            Dim s() As String = Split(prevReg(j).符号, "、")
                            For k As Integer = 0 To UBound(s)
                                If InStr(検索対象文字列, prevReg(j).名称 & s(k), CompareMethod.Text) = 0 Then
                                    ' Wrapping the list in "、" lets any sign, first or last, be
                                    ' removed with the same pattern.
                                    prevReg(j).符号 = ("、" & prevReg(j).符号 & "、").Replace("、" & s(k) & "、", "、")
                                    flg = True
                                End If
                            Next
                            ' Repeated separators are collapsed, edge separators are trimmed, and
                            ' the combined text is rebuilt or cleared.
                            If flg Then
                                prevReg(j).符号 = prevReg(j).符号.Replace("、、", "、")
                                prevReg(j).符号 = prevReg(j).符号.Replace("、、", "、")
                                If Len(prevReg(j).符号) > 1 Then
                                    If Left(prevReg(j).符号, 1).Equals("、") Then
                                        prevReg(j).符号 = Right(prevReg(j).符号, Len(prevReg(j).符号) - 1)
                                    End If
                                    If Right(prevReg(j).符号, 1).Equals("、") Then
                                        prevReg(j).符号 = Left(prevReg(j).符号, Len(prevReg(j).符号) - 1)
                                    End If
                                End If

                                If String.IsNullOrEmpty(prevReg(j).符号) OrElse prevReg(j).符号.Equals("、") Then
                                    prevReg(j).名称と符号 = ""
                                Else
                                    prevReg(j).名称と符号 = prevReg(j).名称 & prevReg(j).符号
                                End If
                            End If
                        End If
                    Else
                        ' A single-sign entry is dropped when its name+sign text is absent.
                        If InStr(検索対象文字列, prevReg(j).名称と符号, CompareMethod.Text) = 0 Then
                            prevReg(j).名称と符号 = ""
                        End If
                    End If
                Next
                ' Repacks the surviving entries from index 1 and recomputes RegisterMaxLength.
                Dim ct As Integer = 1
                RegisterMaxLength = 0
                ReDim Reg(0)
                For j As Integer = 1 To UBound(prevReg)
                    If Not String.IsNullOrEmpty(prevReg(j).名称と符号) Then
                        ReDim Preserve Reg(ct)
                        Reg(ct) = prevReg(j)
                        Dim l As Integer = Len(prevReg(j).名称と符号)
                        If RegisterMaxLength < l Then
                            RegisterMaxLength = l
                        End If
                        ct += 1
                    End If
                Next
            End If

            ' Orders entries 1 onward by name length, longest first, so a name such as "ばね受け"
            ' comes before "ばね". Slot 0 is left in place.
            Dim work As Definition.List
            For iC1 As Integer = 1 To UBound(Reg)
                For iC2 As Integer = UBound(Reg) To iC1 Step -1
                    If Len(Reg(iC1).名称) < Len(Reg(iC2).名称) Then
                        work = Reg(iC1)
                        Reg(iC1) = Reg(iC2)
                        Reg(iC2) = work
                    End If
                Next
            Next
            Return Reg
        Catch
            ' On any error, the module-level Register is returned.
            Return Register
        End Try
    End Function

End Module
