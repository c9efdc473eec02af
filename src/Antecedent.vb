' Analyzes the claim section of the open Word document and recolors it. ClaimAssist first builds
' revmap, then splits the claim text into numbered claims and normalizes their citation wording.
' It works out which earlier claims each claim cites, finds each claim's tail noun, and collects
' candidate names from the words before と and after 前記 or 第Ｎの. The names are boxed with ■ inside
' the normalized claim texts and followed along every chain made of an independent claim and its
' dependents, to catch a first mention that already carries 前記 or a later mention that lacks it.
' Positions found in NoRevDescription are turned into Description positions through revmap, and
' the results are painted as Word font colors: keywords, warnings and errors, brackets, Latin
' letters and digits, missing 。, mismatched tails, bad citations and claims that cite other
' multiple-citing claims.
Option Explicit On

Imports Microsoft.Office.Interop

Imports Microsoft.Office.Interop.Word
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Partial Module Antecedent

    ''' <summary>
    ''' Per-claim record. Like every per-claim array in this module it is indexed from 1, and index
    ''' 0 stays empty. The text fields hold the same claim at different stages of marking.
    ''' </summary>
    Private Structure クレーム
        ''' <summary>
        ''' Raw claim text from 請求項を読み込む, starting with the 【 of its header. 各請求項の最後にマルがないかチェックする
        ''' looks for 。 in this text.
        ''' </summary>
        Friend 本体 As String
        Friend 開始 As Integer
        Friend 終了 As Integer
        ''' <summary>
        ''' Body after the header, widened, with 当該, 上記 and 該 turned into 前記 and the citation
        ''' phrases normalized. 末尾を取得する inserts ◆ before the tail, and 四角をセットする wraps names in ■.
        ''' </summary>
        Friend 加工あり As String
        ''' <summary>
        ''' Header plus raw body. It gets the same ■ marks as 加工あり but no normalization and no ◆, so
        ''' 検索位置を読み替える can count document offsets on it once the ■ are dropped.
        ''' </summary>
        Friend 加工なし As String
        ''' <summary>
        ''' 加工あり with the tail cut away, set by 末尾なし文字列を作成する. It stays empty for a claim whose 加工あり
        ''' holds no ◆.
        ''' </summary>
        Friend 末尾なし As String
        Friend 末尾 As String
        ''' <summary>
        ''' True when the claim cites no 請求項. It is set by クレーム展開処理をする and drives both claim groups
        ''' and citation chains.
        ''' </summary>
        Friend 独立項 As Boolean
        ''' <summary>
        ''' Set by 末尾エラーを検出する when a dependent claim ends in a tail that differs from its
        ''' independent claim's tail.
        ''' </summary>
        Friend 末尾エラー As Boolean
        ''' <summary>
        ''' Set when a cited number is above the claim count or not below the claim's own number,
        ''' when a から range appears without いずれか１項, or when parsing throws.
        ''' </summary>
        Friend 引用エラー As Boolean
        ''' <summary>
        ''' Set when 本体 contains no 。 at all.
        ''' </summary>
        Friend 句点エラー As Boolean
    End Structure

    ''' <summary>
    ''' Span of one independent claim and the dependents after it, from the first claim's 開始 to the
    ''' last one's 終了. The array from クレーム群を取得する is used from index 1.
    ''' </summary>
    Private Structure クレーム群
        Friend 開始 As Integer
        Friend 終了 As Integer
    End Structure

    ''' <summary>
    ''' Candidate name found in the claims, together with the first 前記 problem found for it.
    ''' </summary>
    Private Structure 名称
        Friend 本体 As String
        ''' <summary>
        ''' 本体 wrapped as ■本体■, which is the form names take once they are marked inside the claim
        ''' texts.
        ''' </summary>
        Friend 検索用 As String
        ''' <summary>
        ''' Empty when no problem was found. Otherwise it holds 先頭前記あり, 先頭前記以外が付与 or ２回目以降前記なし.
        ''' </summary>
        Friend エラー種別 As String
        Friend エラー引用関係 As String
        Friend エラー請求項 As Integer
        ''' <summary>
        ''' Description-based offset of the occurrence that caused the error, from 検索位置を読み替える.
        ''' ClaimAssist paints ClaimError from here for Len(本体) characters.
        ''' </summary>
        Friend エラー位置 As Integer
        ''' <summary>
        ''' True when 本体 equals an 抽出辞書 entry. Such names skip the head-word test and can never get
        ''' 先頭前記以外が付与.
        ''' </summary>
        Friend 辞書に登録された名称 As Boolean
    End Structure

    ''' <summary>
    ''' One citation chain that starts at an independent claim and runs through dependent claims.
    ''' </summary>
    Private Structure 展開クレーム
        ''' <summary>
        ''' The 末尾なし texts of the chain's claims, joined in chain order.
        ''' </summary>
        Friend 識別符号付 As String
        ''' <summary>
        ''' The chain written as characters Chr(48 + claim number), so claim 1 is 1 and claim 3 is
        ''' 3. Asc(c) - 48 turns each character back into a claim number.
        ''' </summary>
        Friend 引用関係 As String
    End Structure

    ''' <summary>
    ''' Result of 引用クレーム番号と開始位置を取得する. A zeroed value, with クレーム番号 0, tells the caller that no
    ''' further citation was found.
    ''' </summary>
    Friend Structure 引用クレーム
        ''' <summary>
        ''' クレームの番号 整数
        ''' </summary>
        Friend クレーム番号 As Integer
        ''' <summary>
        ''' idの開始位置
        ''' </summary>
        Friend 開始位置 As Integer
    End Structure

    ''' <summary>
    ''' Maps a 1-based character position in NoRevDescription to the position of the same character
    ''' in Description. It is rebuilt at the start of every ClaimAssist, and both 各請求項の開始と終了を取得する
    ''' and 検索位置を読み替える read it.
    ''' </summary>
    Friend revmap() As Integer

    ''' <summary>
    ''' Runs the whole pass: it builds revmap, analyzes the claims and repaints the claim range.
    ''' Each stage sits in its own Try with an empty Catch, so a stage that throws leaves its arrays
    ''' as they were and the next stage carries on with them.
    ''' </summary>
    Friend Sub ClaimAssist()
        ' Re-reads Description and the claim range when the stored range ends beyond the current
        ' text length.
        If (クレーム範囲.終了 > Len(Description)) Then
            Description = GetDescription()
            クレーム範囲 = クレーム範囲を取得する()
        End If


        '手動で範囲をいじられたとき Description以下がNGか
        '全角で表示するため
        '本文　半角・全角の混ざった文字列　半角への置換は省略

        Dim NoRevLen As Integer


        NoRevLen = Len(NoRevDescription) + 1

        ' Sized one past the text length, so index Len(NoRevDescription) exists. Index 0 is not
        ' used.
        ReDim revmap(NoRevLen)

        Dim nPos As Integer = 1

        ' Greedy alignment: each NoRevDescription character is paired with the next equal
        ' character of Description, and Description characters with no partner are skipped. For
        ' Description abXc and NoRevDescription abc this gives revmap(1)=1, revmap(2)=2 and
        ' revmap(3)=4.
        For x = 1 To Len(Description)
            If Mid(Description, x, 1).Equals(Mid(NoRevDescription, nPos, 1), StringComparison.Ordinal) Then

                revmap(nPos) = x
                nPos = nPos + 1
                If nPos > NoRevLen Then
                    Exit For
                End If

            End If
        Next


        クレーム文字 = 文中文字を取得する(クレーム先頭群)

        ' When the claim text is empty, nothing is analyzed or recolored.
        If Not String.IsNullOrEmpty(クレーム文字) Then


            ' A negative count means the headers are not numbered 1, 2, 3 and so on without gaps
            ' or extra headers.
            NumberOfClaims = クレームを数える()

            ' When the numbering does not line up, the headings are marked instead of analyzing
            ' the claims, and the pass stops here.
            If NumberOfClaims < 0 Then
                Dim text As String = "【請求項"
                ReplaceWildColor(text, ClaimError, クレーム範囲.開始, クレーム範囲.終了)

                text = "【"
                ReplaceWildColor(text, WdColor.wdColorAutomatic, クレーム範囲.開始, クレーム範囲.終了)

                Return


            End If

            ' All per-claim arrays here are sized by NumberOfClaims and used from index 1.
            ' ClaimMaps(i, k) is True when claim i cites claim k.
            Dim Claim(0) As クレーム


            Dim ExClaim(0) As 展開クレーム
            Dim ClaimTail(NumberOfClaims) As String
            Dim ClaimMaps(NumberOfClaims, NumberOfClaims) As Boolean
            ' MultiMulti(i) is set when claim i cites two or more claims and one of those claims
            ' itself cites two or more.
            Dim MultiMulti(NumberOfClaims) As Boolean
            Dim foundMulti As Boolean = False
            Dim foundMultiMulti As Boolean
            ' Stays Nothing when claim 1 is not independent or when the first Try fails before
            ' this is set. Painting then uses the whole claim range.
            Dim claimGroup() As クレーム群


            Try
                ' Each step returns the array it was given, updated. 開始 and 終了 are found from 本体
                ' as read here, and the 。 check also reads 本体.
                Claim = 請求項を読み込む()

                Claim = 各請求項の開始と終了を取得する(Claim)

                Claim = 各請求項の最後にマルがないかチェックする(Claim)

                ' Known fault: ClaimTail is still empty here, as 末尾を取得する fills it further down from
                ' the 独立項 flags that this call sets. QEnd is therefore 1, and the 30-character window
                ' in 引用クレーム番号と開始位置を取得する, meant to drop a 請求項 far before the tail, rejects
                ' nothing.
                foundMulti = クレーム展開処理をする(Claim, ClaimTail, ClaimMaps, foundMultiMulti, MultiMulti)


                ' Groups need 独立項, which only クレーム展開処理をする sets. 末尾を取得する also branches on 独立項, so
                ' both calls come after the expansion.
                claimGroup = クレーム群を取得する(Claim)
                末尾を取得する(ClaimTail, Claim)


                ' Chains are built only when every citation parsed. Otherwise ExClaim stays a
                ' one-element array with UBound 0.
                If Not foundMulti Then
                    ExClaim = 検索対象クレーム組を文字列化する(Claim, ClaimMaps)
                End If

                ' More than 500 chains ends the pass after clearing the claim colors, so the name
                ' checks and the painting are skipped.
                If UBound(ExClaim) > 500 Then
                    objDoc.Range(クレーム範囲.開始, クレーム範囲.終了).Font.Color = WdColor.wdColorAutomatic
                    Return
                End If

            Catch

            End Try


            Dim NameofClaim(0) As 名称


            Try
                ' The と keywords are checked against ClaimTail, so every claim's tail must already
                ' be filled in.
                Dim KeywordsOfClaim1 As Extraction() = キーワードのとを取得する(ClaimTail)
                Dim KeywordsOfClaim2 As Extraction() = キーワードの前記を取得する()
                ' Merges the と keywords, the 前記 keywords and any Register names into one list,
                ' with index 0 included.
                NameofClaim = クレームと明細書から名称を抽出する(KeywordsOfClaim1, KeywordsOfClaim2)

                ' The next two steps blank unwanted entries. 短い順にソートする then drops the blanks, so
                ' it has to follow them, and the search forms are built from the sorted list.
                NameofClaim = クレームにない名称を削除する(NameofClaim)

                NameofClaim = 名称から削除対象文字を削除する(NameofClaim)

                NameofClaim = 短い順にソートする(NameofClaim)

                '検索用名称の作成

                NameofClaim = 検索用名称を作成する(NameofClaim)

                ' The dictionary flags are set last because 短い順にソートする copies only 本体, so flags set
                ' earlier would be lost.
                NameofClaim = 辞書に登録したワードではないか判定する(NameofClaim)

            Catch

            End Try

            Try
                ' Citation-error path. Only the citation wording of each flagged claim, plus
                ' brackets, letters and digits, is colored, and ClaimAssist ends here.
                If foundMulti Then
                    objDoc.Range(クレーム範囲.開始, クレーム範囲.終了).Font.Color = WdColor.wdColorAutomatic

                    For i As Integer = 1 To NumberOfClaims
                        If Claim(i).引用エラー Then
                            ' The search starts four characters past the claim start, which skips
                            ' the 請求項 of the claim's own 【請求項 header. Subtracting 1 turns the
                            ' 1-based InStr result into a 0-based Word range offset.
                            Dim start As Integer = InStr(Claim(i).開始 + 4, Description, "請求項") - 1
                            ' When no 請求項 follows the header, the whole pass ends, which leaves
                            ' the remaining claims uncolored and the shading untouched.
                            If start < 1 Then
                                Return
                            End If
                            ' Adding 1 makes the range end just past 記載.
                            Dim tail As Integer = InStr(start, Description, "記載") + 1
                            ' When 記載 is missing, comes before the citation, or either end falls
                            ' outside the claim, the last ten characters of the claim are colored
                            ' instead.
                            If start >= tail OrElse start < Claim(i).開始 OrElse start > Claim(i).終了 OrElse tail > Claim(i).終了 OrElse tail < Claim(i).開始 Then
                                start = Claim(i).終了 - 10
                                tail = Claim(i).終了
                            End If

                            objDoc.Range(start, tail).Font.Color = ClaimError

                            '本体はフォントカラー設定後の範囲設定

                            Dim text As String = "[（）＜＞『』「」［］)(<>]"
                            ' This block sits inside the loop, so it repaints the whole claim
                            ' range once for each flagged claim.
                            ReplaceWildColor(text, EmbBracket, クレーム範囲.開始, クレーム範囲.終了)

                            text = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
                            ReplaceWildColor(text, EmbEnglish, クレーム範囲.開始, クレーム範囲.終了)

                            text = "[０-９0-9]"
                            ReplaceWildColor(text, EmbNumeric, クレーム範囲.開始, クレーム範囲.終了)
                        End If

                    Next
                    Return
                End If
            Catch
            End Try

            ' Marking must come before 末尾なし文字列を作成する and the 前記 check, because both read the ■
            ' marks that this step writes.
            Try
                四角付きのキーワードとクレームを作成する(Claim, ExClaim, NameofClaim)
                '四角付きのクレームを末尾がない状態にして変数にセット（末尾エラーをチェックする前に）
                末尾なし文字列を作成する(Claim, ClaimTail)
                '末尾エラーその他の前提となる末尾文字の回収
                NameofClaim = 前記が付いているかをチェックする(NameofClaim, ExClaim, Claim)


                ' Collects the tails of claims 1 to N, adding a tail only when it differs from the
                ' previous claim's. Runs of equal tails collapse, but a tail that comes back later
                ' is added again: 装置, 装置, 方法, 装置 gives 装置, 方法, 装置. The seed value, a single space,
                ' makes claim 1's tail the first entry.
                Dim ClaimKind As String = " "
                Dim ClaimKinds() As String = Nothing
                Dim foundcount As Integer
                For i = 1 To NumberOfClaims
                    If Not ClaimKind.Equals(ClaimTail(i), StringComparison.Ordinal) Then
                        ClaimKind = ClaimTail(i)
                        ReDim Preserve ClaimKinds(foundcount)
                        ClaimKinds(foundcount) = ClaimKind
                        foundcount = foundcount + 1
                    End If
                Next
                ' Names that equal a tail lose their error kind, so the painting loop colors them
                ' as plain keywords.
                NameofClaim = 末尾で使用されている文字のエラーを外す(NameofClaim, ClaimKinds)

                ' Reads ClaimTail and 加工なし, both of which are final at this point.
                Claim = 末尾エラーを検出する(Claim, ClaimTail)

                '単一　引用エラー以外のクレームに関して末尾を検索 引用クレームについては文字を含めてすべてエラー 遠近クレームも
            Catch

            End Try
            Try
                ' Clears the claim range first, so colors from an earlier pass do not survive.
                objDoc.Range(クレーム範囲.開始, クレーム範囲.終了).Font.Color = WdColor.wdColorAutomatic
                Dim text As String = "[（）＜＞『』「」［］)(<>]"
                ReplaceWildColor(text, EmbBracket, クレーム範囲.開始, クレーム範囲.終了)

                text = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
                ReplaceWildColor(text, EmbEnglish, クレーム範囲.開始, クレーム範囲.終了)
                ' A name without an error gets ClaimKeyword over the whole range. A name with an
                ' error position gets ClaimWarning, limited to its claim group when groups exist,
                ' and then ClaimError over the single occurrence at エラー位置.
                For Each Name In NameofClaim
                    If Not String.IsNullOrEmpty(Name.本体) Then
                        If String.IsNullOrEmpty(Name.エラー種別) Then
                            ReplaceFuzzyOnlyColor(Name.本体, Definition.ClaimKeyword, クレーム範囲.開始, クレーム範囲.終了)

                        ElseIf Name.エラー位置 > 0 Then
                            Dim groupIndex As Integer


                            If claimGroup Is Nothing Then
                                ReplaceFuzzyOnlyColor(Name.本体, Definition.ClaimWarning, クレーム範囲.開始, クレーム範囲.終了)
                            Else
                                ' Keeps the last group whose span strictly contains the error
                                ' position. A groupIndex of 0 means no group did, and the whole
                                ' range is used.
                                For j = 1 To UBound(claimGroup)
                                    If claimGroup(j).開始 < Name.エラー位置 AndAlso Name.エラー位置 < claimGroup(j).終了 Then
                                        groupIndex = j
                                    End If
                                Next

                                If groupIndex = 0 Then
                                    ReplaceFuzzyOnlyColor(Name.本体, Definition.ClaimWarning, クレーム範囲.開始, クレーム範囲.終了)
                                Else
                                    ReplaceFuzzyOnlyColor(Name.本体, Definition.ClaimWarning, claimGroup(groupIndex).開始, claimGroup(groupIndex).終了)
                                End If
                            End If

                            ' Painted after the warning color, so this occurrence ends up in
                            ' ClaimError.
                            Dim color_start As Integer = Name.エラー位置
                            Dim color_end As Integer = color_start + Len(Name.本体)
                            objDoc.Range(color_start, color_end).Font.Color = Definition.ClaimError
                        End If

                    End If
                Next

                ' Digits are colored after the names, so this coloring is applied last.
                text = "[０-９0-9]"
                ReplaceWildColor(text, EmbNumeric, クレーム範囲.開始, クレーム範囲.終了)

                Dim Pos As Integer
                For i = 1 To NumberOfClaims

                    ' Claims without a usable span, such as a claim whose header was not found and
                    ' whose 開始 and 終了 are both 0, are skipped.
                    If Claim(i).開始 < Claim(i).終了 Then

                        ' A claim that ends within 5 characters of 選択位置 gets no missing-。 mark.
                        If Math.Abs(Claim(i).終了 - 選択位置) <= 5 Then
                            GoTo afterFullStop
                        End If
                        If Claim(i).句点エラー Then
                            '最後のクレーム****で終了の場合の判定
                            If i = NumberOfClaims AndAlso InStr(Claim(NumberOfClaims).終了, Description, "【", vbTextCompare) = 0 Then
                                GoTo afterFullStop
                            End If
                            ' Colors the two characters that end the claim.
                            objDoc.Range(Claim(i).終了 - 2, Claim(i).終了).Font.Color = Definition.ClaimError
                        End If
afterFullStop:

                        If Claim(i).末尾エラー Then
                            ' Warns on the claim's tail text, within that claim only.
                            ReplaceFuzzyOnlyColor(ClaimTail(i), Definition.ClaimWarning, Claim(i).開始, Claim(i).終了)
                        End If

                        If MultiMulti(i) Then
                            ' Chooses the range the same way as the citation-error path: from the
                            ' first cited 請求項 to the end of 記載, or else the claim's last ten
                            ' characters. A missing 請求項 ends the pass.
                            Pos = InStr(Claim(i).開始 + 4, Description, "請求項") - 1
                            If Pos < 1 Then
                                Return
                            End If
                            Dim tail As Integer = InStr(Pos, Description, "記載") + 1

                            If Pos >= tail OrElse Pos < Claim(i).開始 OrElse Pos > Claim(i).終了 OrElse tail > Claim(i).終了 OrElse tail < Claim(i).開始 Then
                                Pos = Claim(i).終了 - 10
                                tail = Claim(i).終了
                            End If
                            objDoc.Range(Pos, tail).Font.Color = Definition.ClaimError

                        End If

                    End If
                Next

            Catch
            End Try

            Try
                ' Shading in MagicSelectColor is removed only when RunMagicSelect is False.
                If RunMagicSelect = False Then
                    If HighLight.シェーディングがある(Definition.MagicSelectColor) Then
                        HighLight.シェーディングを削除する(Definition.MagicSelectColor)
                    End If
                End If
            Catch
            End Try
        End If

    End Sub

    ''' <summary>
    ''' For users without PRO, creates the recommendation form once and hides it. It is shown with a
    ''' 5-in-100 chance, drawn at most once while まだ抽選していない is set, and only when the cursor lies
    ''' strictly inside the claim range.
    ''' </summary>
    Private Sub おすすめ判定をする()
        If Not AuthModule.PRO Then
            If おすすめ Is Nothing Then
                おすすめ = New FormPROおすすめ
                With おすすめ
                    Dim pointObj As System.Drawing.Point
                    ' Places the form's left edge 350 pixels left of the screen center and its
                    ' bottom edge 180 pixels above the bottom of the working area.
                    pointObj.X = CInt(Screen.PrimaryScreen.WorkingArea.Width / 2 - 350)
                    pointObj.Y = Screen.PrimaryScreen.WorkingArea.Height - .Height - 180
                    .StartPosition = FormStartPosition.Manual
                    .Location = pointObj
                    .Visible = False
                End With
            End If

            If おすすめする AndAlso まだ抽選していない AndAlso クレーム範囲.開始 < 選択位置 AndAlso 選択位置 < クレーム範囲.終了 Then
                Dim rnd As New Random
                ' Next(100) returns 0 to 99, so the values 0 to 4 show the form.
                Dim intWk As Integer = rnd.Next(100)
                If intWk < 5 Then
                    おすすめ.Visible = True
                End If
                まだ抽選していない = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cuts the tail out of 加工あり using the ◆ that 末尾を取得する inserted. Claims without ◆ keep their
    ''' 末尾なし as it was.
    ''' </summary>
    Private Sub 末尾なし文字列を作成する(ByRef クレーム() As クレーム, 末尾文字() As String)
        '末尾なしクレーム
        For i = 1 To UBound(クレーム)
            Dim tailMarkPos As Integer = InStr(クレーム(i).加工あり, "◆")
            If tailMarkPos <> 0 AndAlso Not String.IsNullOrEmpty(クレーム(i).加工あり) Then
                ' If ◆ lies in the second half, the tail follows it, so the text before ◆ is kept.
                ' If ◆ lies in the first half, the tail sits right after ◆ and is skipped along
                ' with it, and any tail followed by 。 that remains is removed. With 加工あり 40
                ' characters long, ◆ at 30 keeps the first 29 characters; ◆ at 5 with a
                ' 2-character tail keeps the text from character 8 on.
                If tailMarkPos > Len(クレーム(i).加工あり) / 2 Then
                    クレーム(i).末尾なし = Left(クレーム(i).加工あり, tailMarkPos - 1)
                Else
                    クレーム(i).末尾なし = Right(クレーム(i).加工あり, Len(クレーム(i).加工あり) - (tailMarkPos + Len(末尾文字(i))))
                    クレーム(i).末尾なし = クレーム(i).末尾なし.Replace(末尾文字(i) & "。", "")
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' 請求項のキーワード入力　　直前の欄での設定確定　　末尾の文字確定後のタイミングでないと取れない
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function キーワードのとを取得する(末尾文字() As String) As Extraction()

        ' Scans クレーム文字 for と followed by a line break or 、, and collects the word that ends just
        ' before each such と. Element 0 stays empty when none is found.
        Dim KeywordsOfClaim1(0) As Extraction
        Dim cntKeyword1 As Integer
        Dim TokPos, ComPos As Integer
        Dim StartPos As Integer = 1

        ' Each turn takes whichever comes first from StartPos: と plus CR, or と、.
        Do
            TokPos = InStr(StartPos, クレーム文字, "と" & vbCr, vbTextCompare)
            ComPos = InStr(StartPos, クレーム文字, "と、", vbTextCompare)
            If TokPos = 0 AndAlso ComPos = 0 Then
                Exit Do
            ElseIf TokPos = 0 Then
                StartPos = ComPos
            ElseIf ComPos = 0 Then
                StartPos = TokPos
            ElseIf TokPos < ComPos Then
                StartPos = TokPos
            Else
                StartPos = ComPos
            End If
            ' A と counts only when it directly follows a kanji, katakana, hiragana, ー or closing
            ' parenthesis. StartPos is then stepped back onto that character, so the word is read
            ' leftward from it.
            If System.Text.RegularExpressions.Regex.IsMatch(Mid(クレーム文字, StartPos - 1, 1), "[一-鶴ァ-ヴぁ-んー）\)]") Then
                '文字は検索目標の一字前になるから
                'と以前が漢字　コンマがつく場合など
                StartPos = StartPos - 1
                ReDim Preserve KeywordsOfClaim1(cntKeyword1)
                KeywordsOfClaim1(cntKeyword1).抽出文字 = とがついたキーワード(クレーム文字, StartPos, 末尾文字)
                cntKeyword1 = cntKeyword1 + 1
            End If

            ' Moves past the と just examined. After a match StartPos sat one earlier, so adding 2
            ' lands right after と.
            StartPos = StartPos + 2
        Loop


        Return KeywordsOfClaim1
    End Function

    ''' <summary>
    ''' Reads the word that ends at 位置 in クレーム by walking leftward, then trims it and rejects claim
    ''' tails. Returns an empty string when the word is こ, equals a claim tail, or holds a tail
    ''' glued to kana, and also when any step throws.
    ''' </summary>
    Friend Function とがついたキーワード(クレーム As String, 位置 As Integer, Optional 末尾文字() As String = Nothing) As String
        Dim StartPos As Integer = 位置
        Dim EndPos As Integer = 位置

        Try

            ''手動選択行場合も想定して検索用名称から
            ''位置決め うまくいかない場合があるから

            For Each Prefix In 抽出辞書
                ' A 抽出辞書 entry that ends exactly at 位置 moves StartPos in front of it. The leftward
                ' character scan below runs only when no entry matched.
                If Mid(クレーム, StartPos - Len(Prefix) + 1, Len(Prefix)).Equals(Prefix, StringComparison.Ordinal) Then
                    StartPos = StartPos - Len(Prefix)
                    Exit For
                End If
            Next
        Catch

        End Try


        Try

            Dim temp_extract As String = ""

            Dim onオープン As Boolean = False
            If StartPos = EndPos Then
                While StartPos <> 0
                    Select Case True
                        ' Walking left, a closing parenthesis starts a skipped stretch and the
                        ' opening one ends it, so parenthesized text is dropped: 装置（Ａ）と read from
                        ' ） gives 装置. The parentheses themselves are not kept. A half-width space
                        ' is listed in both classes, and because the first case wins it acts as an
                        ' opening parenthesis.
                        Case System.Text.RegularExpressions.Regex.IsMatch(Mid(クレーム, StartPos, 1), "[（ \(]")
                            '（（Ａ(Ｂ)Ｃ)が括弧内弾く 
                            onオープン = False
                        Case System.Text.RegularExpressions.Regex.IsMatch(Mid(クレーム, StartPos, 1), "[） \)]")
                            onオープン = True
                        ' Particles, certain kana, 記, 該, punctuation, the full-width space, 】 and
                        ' ■ end the word. の is not among them, so 第２の部材 is read whole.
                        Case System.Text.RegularExpressions.Regex.IsMatch(Mid(クレーム, StartPos, 1), "[" & vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。　】■]")
                            Exit While
                        Case onオープン
                            '何もしない
                        Case Else
                            '少なくとも前記などがついているはず
                            temp_extract = Mid(クレーム, StartPos, 1) & temp_extract

                    End Select
                    StartPos = StartPos - 1
                End While
            End If

            If temp_extract.Equals("こ", StringComparison.Ordinal) Then
                Return ""
            End If

            'ここで中の余計な言語をとる
            temp_extract = 右に余計な文字があったら取る(temp_extract)

            '２bモードの場合Ａの第１前記ｎまでくっつくから

            If StartPos - 3 > 0 Then
                ' These are the three characters before the stopping character. When they lie
                ' inside the list of 各々の, 第Ｎの, 複数の, 所定の, 他の and similar prefixes, they are
                ' prepended to the word. A 第２の is further extended with a preceding 第１及び, 第１又は,
                ' 第１および or 第１または.
                Dim three As String = Mid(クレーム, StartPos - 3, 3)
                If InStr("各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の", three, vbBinaryCompare) > 0 Then
                    temp_extract = three & temp_extract
                    If Left(temp_extract, 3) = "第２の" Then
                        Dim wrd As String = Mid(クレーム, StartPos - 8, 5)
                        If Right(wrd, 4) = "第１及び" Then
                            temp_extract = "第１及び" & temp_extract
                        End If
                        If Right(wrd, 4) = "第１又は" Then
                            temp_extract = "第１又は" & temp_extract
                        End If
                        If Right(wrd, 5) = "第１および" Then
                            temp_extract = "第１および" & temp_extract
                        End If
                        If Right(wrd, 5) = "第１または" Then
                            temp_extract = "第１または" & temp_extract
                        End If
                    End If
                ElseIf Mid(three, 2, 1) <> "前" AndAlso Mid(three, 2, 1) <> "上" AndAlso Right(three, 1) = "記" Then
                    ' Otherwise, a 記 just before the stop that is not preceded by 前 or 上 is
                    ' prepended.
                    temp_extract = Right(three, 1) & temp_extract
                End If
            End If

            ' A leading 前記, 上記, 当該 or 乃至 is removed.
            If System.Text.RegularExpressions.Regex.IsMatch(Left(temp_extract, 2), "前記|上記|当該|乃至") Then
                temp_extract = Right(temp_extract, Len(temp_extract) - 2)
            End If

            ' A tail is compared only when it differs from the previous entry. A keyword is
            ' rejected when it equals a tail, starts with a tail that is followed by kana, or
            ' holds a tail right after a kana.
            If 末尾文字 IsNot Nothing Then
                Dim tailStr As String = " "
                For j = 1 To UBound(末尾文字)
                    If Not tailStr.Equals(末尾文字(j), StringComparison.Ordinal) Then
                        tailStr = 末尾文字(j)
                        If tailStr.Equals(temp_extract, StringComparison.Ordinal) Then
                            Return ""
                        End If
                        If tailStr.Length < temp_extract.Length Then
                            Dim tailPos As Integer = InStr(1, temp_extract, tailStr, vbBinaryCompare)
                            If tailPos <> 0 Then
                                If tailPos = 1 AndAlso Mid(temp_extract, Len(tailStr) + 1, 1) Like "[ぁ-んァ-ヴー]" Then
                                    Return ""
                                End If
                                If tailPos >= 2 AndAlso Mid(temp_extract, tailPos - 1, 1) Like "[ぁ-んァ-ヴー]" Then
                                    Return ""
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            Return temp_extract
        Catch
            Return ""
        End Try


    End Function


    ''' <summary>
    ''' 前記などを含む場合を引き抜く
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function キーワードの前記を取得する() As Extraction()

        ' Collects the words that follow 前記, treating 当該, 該 and 上記 the same way, and then the
        ' words that begin with 第１の through 第１０の, in that order. Element 0 stays empty when
        ' nothing is found.
        Dim KeywordsOfClaim2(0) As Extraction
        Dim KeywordStr As String
        Dim KeywordTemp As String
        Dim Pos1 As Integer
        Dim cntKeyword2 As Integer
        Dim StartPositionObj As Integer = 1
        Dim cnt1, cnt2, cnt3, cnt4, cnt5 As Integer


        ' 当該 is replaced before 該; in the other order 当該 would become 当前記.
        Dim temp_Claim As String = Replace(クレーム文字, "当該", "前記")
        temp_Claim = Replace(temp_Claim, "該", "前記")
        temp_Claim = Replace(temp_Claim, "上記", "前記")

        ' Handles at most 1000 occurrences, and each search starts one character after the
        ' previous hit.
        For cnt1 = 1 To 1000
            Pos1 = InStr(StartPositionObj, temp_Claim, "前記", vbTextCompare)
            If Pos1 <= 0 Then
                Exit For
            End If

            StartPositionObj = Pos1 + 1
            cnt2 = 0
            Do
                ' Reads forward from just after 前記 until a stop. A stop is one of the listed
                ' particles or brackets (except は directly followed by 第), or any two characters
                ' found in the second list. That list is searched as one string, so pairs that
                ' straddle two entries, such as とか, also stop the read. At most 101 characters are
                ' read.
                If (InStr(1, "にへをとではがだ、■（(", Mid(temp_Claim, Pos1 + cnt2 + 2, 1), vbBinaryCompare) > 0 AndAlso
                       Mid(temp_Claim, Pos1 + cnt2 + 2, 2) <> "は第") OrElse
                        InStr(1, "の前ごとからまでよりするしてさせのう前記", Mid(temp_Claim, Pos1 + cnt2 + 2, 2), vbBinaryCompare) > 0 Then
                    Exit Do
                End If
                cnt2 = cnt2 + 1
                If cnt2 > 100 Then
                    Exit Do
                End If
            Loop

            ''「、」はキーワードに含むとコンマつき名称を拾ってしまう
            KeywordTemp = Mid(temp_Claim, Pos1 + 2, cnt2)
            '前記、○○・・・・という形式に対応
            '（）の場合も考慮

            '余計な文字
            KeywordTemp = 右に余計な文字があったら取る(KeywordTemp)


            ' When the word plus its next character lies inside the prefix list, as with 第２ plus
            ' の, the stop came at the prefix's own の. Reading then continues past it to take the
            ' noun that follows.
            If InStr(1, "各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の", KeywordTemp & Mid(temp_Claim, Pos1 + 2 + cnt2, 1), vbBinaryCompare) > 0 Then
                For cnt3 = 0 To 100
                    If InStr(1, "にへをとではがだ、■（(", Mid(temp_Claim, Pos1 + cnt2 + cnt3 + 3, 1), vbBinaryCompare) > 0 OrElse
                    InStr(1, "の前ごとからまでよりするしてさせのう前記", Mid(temp_Claim, Pos1 + cnt2 + cnt3 + 3, 2), vbBinaryCompare) > 0 Then
                        Exit For
                    End If
                Next cnt3
                ' The length cnt2 + cnt3 + 1 covers the prefix, its next character and the noun
                ' read by the inner loop.
                KeywordTemp = Mid(temp_Claim, Pos1 + 2, cnt2 + cnt3 + 1)

                '余計な文字
                KeywordTemp = 右に余計な文字があったら取る(KeywordTemp)
            End If

            KeywordTemp = 末尾の削除文字を削除する(KeywordTemp)

            '接続助詞
            KeywordTemp = 接続助詞があったら取る(KeywordTemp)

            ' Cuts at the first 及び, および, 又は or または unless 第 follows it, so 第１及び第２の部材 is kept whole
            ' while 部材及び軸 becomes 部材.
            If InStr(KeywordTemp, "及び", vbBinaryCompare) > 0 AndAlso Mid(KeywordTemp, InStr(KeywordTemp, "及び", vbBinaryCompare) + 2, 1) <> "第" Then
                KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "及び", vbBinaryCompare) - 1)
            End If
            If InStr(KeywordTemp, "および", vbBinaryCompare) > 0 AndAlso Mid(KeywordTemp, InStr(KeywordTemp, "および", vbBinaryCompare) + 3, 1) <> "第" Then
                KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "および", vbBinaryCompare) - 1)
            End If
            If InStr(KeywordTemp, "又は", vbBinaryCompare) > 0 AndAlso Mid(KeywordTemp, InStr(KeywordTemp, "又は", vbBinaryCompare) + 2, 1) <> "第" Then
                KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "又は", vbBinaryCompare) - 1)
            End If
            If InStr(KeywordTemp, "または", vbBinaryCompare) > 0 AndAlso Mid(KeywordTemp, InStr(KeywordTemp, "または", vbBinaryCompare) + 3, 1) <> "第" Then
                KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "または", vbBinaryCompare) - 1)
            End If

            ' A bare 第, or 第 followed by a single digit, is not kept as a name.
            If Not KeywordTemp Like "第[0-9０-９]" AndAlso KeywordTemp <> "第" Then
                ReDim Preserve KeywordsOfClaim2(cntKeyword2)

                KeywordsOfClaim2(cntKeyword2).抽出文字 = KeywordTemp
                cntKeyword2 = cntKeyword2 + 1
            End If

        Next

        '第１のとか数字付きの前記の検索
        For cnt4 = 1 To 10
            ' Builds 第１の through 第１０の, with full-width digits from 文字化.
            KeywordStr = "第" & 文字化(cnt4) & "の"
            StartPositionObj = 1
            For cnt5 = 1 To 1000
                Pos1 = InStr(StartPositionObj, temp_Claim, KeywordStr, vbTextCompare)
                If Pos1 <= 0 Then
                    Exit For
                End If
                StartPositionObj = Pos1 + 1
                cnt2 = 0
                Do
                    ' Uses the same stop test as above but without the は第 exception. The word
                    ' keeps its 第Ｎの prefix.
                    If (InStr(1, "にへをとではがだ、■（(", Mid(temp_Claim, Pos1 + cnt2 + Len(KeywordStr), 1), vbBinaryCompare) > 0 OrElse
                    InStr(1, "の前ごとからまでよりするしてさせのう前記", Mid(temp_Claim, Pos1 + cnt2 + Len(KeywordStr), 2), vbBinaryCompare) > 0) Then
                        Exit Do
                    End If
                    cnt2 = cnt2 + 1

                    If cnt2 > 100 Then '100文字に変更
                        Exit Do
                    End If

                Loop


                KeywordTemp = KeywordStr & Mid(temp_Claim, Pos1 + Len(KeywordStr), cnt2)

                '余計な文字
                KeywordTemp = 右に余計な文字があったら取る(KeywordTemp)

                '接続助詞
                KeywordTemp = 接続助詞があったら取る(KeywordTemp)

                ' Here the cut at 及び or および applies even before 第, and 又は and または are not cut at
                ' all.
                If InStr(KeywordTemp, "及び", vbBinaryCompare) > 0 Then
                    KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "及び", vbBinaryCompare) - 1)
                End If
                If InStr(KeywordTemp, "および", vbBinaryCompare) > 0 Then
                    KeywordTemp = Left(KeywordTemp, InStr(KeywordTemp, "および", vbBinaryCompare) - 1)
                End If

                ReDim Preserve KeywordsOfClaim2(cntKeyword2)
                KeywordsOfClaim2(cntKeyword2).抽出文字 = KeywordTemp
                cntKeyword2 = cntKeyword2 + 1
            Next
        Next
        Return KeywordsOfClaim2
    End Function

    ''' <summary>
    ''' Drops a trailing 又, また, もしく or 若しく, which is what remains when reading stopped inside 又は,
    ''' または, もしくは or 若しくは. The checks run one after another on the shortened text.
    ''' </summary>
    Private Function 接続助詞があったら取る(Keyword As String) As String
        If Right(Keyword, 1) = "又" Then
            Keyword = Left(Keyword, Len(Keyword) - 1)
        End If

        If Right(Keyword, 2) = "また" Then
            Keyword = Left(Keyword, Len(Keyword) - 2)
        End If

        If Right(Keyword, 3) = "もしく" Or Right(Keyword, 3) = "若しく" Then
            Keyword = Left(Keyword, Len(Keyword) - 3)

        End If
        Return Keyword


    End Function

    ''' <summary>
    ''' Returns a number as full-width decimal text, so 12 gives １２. LTrim removes the leading space
    ''' that Str puts before positive numbers.
    ''' </summary>
    Private Function 文字化(ByVal 文字化する数字 As Integer) As String

        文字化 = StrConv(LTrim(Str(文字化する数字)), VbStrConv.Wide)

    End Function

    ''' <summary>
    ''' Joins the と keywords, the 前記 keywords and the Register names into one Extraction array,
    ''' splits entries at 乃至, trims them and runs ピボットを作成する. The result comes back as 名称 records
    ''' from index 0, with only 本体 set.
    ''' </summary>
    Private Function クレームと明細書から名称を抽出する(KeywordsOfClaim1() As Extraction, ByRef KeywordsOfClaim2() As Extraction) As 名称()


        Dim extract() As Extraction
        If Register Is Nothing Then
            ' Sized to hold every input entry. Empty, 第 and 第第 entries are skipped, so the slots
            ' past j stay empty.
            ReDim extract(KeywordsOfClaim1.Length - 1 + KeywordsOfClaim2.Length)
        Else
            ReDim extract(KeywordsOfClaim1.Length - 1 + KeywordsOfClaim2.Length + Register.Length)
        End If


        Dim j As Integer
        'クレームkeywordはでている　後は
        For i = 0 To KeywordsOfClaim1.Length - 1
            Dim Keyword As String = KeywordsOfClaim1(i).抽出文字

            If Not String.IsNullOrEmpty(Keyword) AndAlso
            Not Keyword.Equals("第", StringComparison.Ordinal) AndAlso
            Not Keyword.Equals("第第", StringComparison.Ordinal) Then
                extract(j).抽出文字 = Keyword
                j = j + 1
            End If
        Next
        For i = 0 To KeywordsOfClaim2.Length - 1
            Dim Keyword As String = KeywordsOfClaim2(i).抽出文字
            If Not String.IsNullOrEmpty(Keyword) AndAlso
            Not Keyword.Equals("第", StringComparison.Ordinal) AndAlso
            Not Keyword.Equals("第第", StringComparison.Ordinal) Then
                extract(j).抽出文字 = Keyword
                j = j + 1
            End If
        Next

        If Register IsNot Nothing Then
            For i = 0 To Register.Length - 1
                Dim Keyword As String = Register(i).名称
                If Not String.IsNullOrEmpty(Keyword) AndAlso
                   Not Keyword.Equals("第", StringComparison.Ordinal) AndAlso
                   Not Keyword.Equals("第第", StringComparison.Ordinal) Then
                    extract(j).抽出文字 = Keyword
                    j = j + 1
                End If
            Next
        End If

        ' The loop bound is fixed on entry, so parts appended inside this loop are not split
        ' again.
        For i As Integer = 0 To extract.Length - 1
            Dim PosCom As Integer = InStr(extract(i).抽出文字, "乃至", vbBinaryCompare)
            '「乃至」を含むキーワードを削除して名称を生成する
            If PosCom <> 0 Then
                ' A leading 乃至 is removed and a trailing one is cut off. When 乃至 is in the middle,
                ' the front stays in place and the back is appended as a new entry: Ａ乃至Ｂ gives Ａ
                ' here and Ｂ at the end of the array.
                If PosCom = 1 Then
                    extract(i).抽出文字 = Right(extract(i).抽出文字, Len(extract(i).抽出文字) - 2)
                Else
                    Dim cutFront As String = Left(extract(i).抽出文字, PosCom - 1)
                    'Right関数で2バイト削除は要注意**********
                    If PosCom + 1 >= Len(extract(i).抽出文字) Then
                        extract(i).抽出文字 = cutFront
                    Else
                        Dim cutBack As String = extract(i).抽出文字
                        extract(i).抽出文字 = cutFront
                        ReDim Preserve extract(extract.Length)
                        extract(UBound(extract)).抽出文字 = Right(cutBack, Len(cutBack) - PosCom - 1)
                    End If
                End If

            End If

        Next

        For i = 0 To extract.Length - 1
            If Not String.IsNullOrEmpty(extract(i).抽出文字) Then
                extract(i).抽出文字 = 先頭の削除文字を削除する(extract(i).抽出文字)
                extract(i).抽出文字 = 末尾の削除文字を削除する(extract(i).抽出文字)
            End If
        Next

        extract = ピボットを作成する(extract)

        Dim 抽出名称(UBound(extract)) As 名称

        For i = 0 To UBound(extract)
            抽出名称(i).本体 = extract(i).抽出文字
        Next

        Return 抽出名称

    End Function

    ''' <summary>
    ''' Blanks names that do not occur in クレーム文字, and one-character names listed in 一文字削除. Entries
    ''' are checked from index 1, and a Nothing array is returned as Nothing.
    ''' </summary>
    Private Function クレームにない名称を削除する(名称() As 名称) As 名称()

        Dim i2 As Integer
        If 名称 Is Nothing Then
            Return Nothing
        Else
            For i = 1 To UBound(名称)

                ' キーワードもとに名称を作るため、はじめから含まないものがある、
                '明細書のキーワードを義括弧で省くと単独名称が含まれない場合が出る

                If String.IsNullOrEmpty(名称(i).本体) OrElse InStr(クレーム文字, 名称(i).本体, vbBinaryCompare) = 0 Then
                    名称(i).本体 = ""

                ElseIf Len(名称(i).本体) = 1 Then
                    For i2 = 0 To 一文字削除.Count - 1
                        If 名称(i).本体.Equals(一文字削除(i2), StringComparison.Ordinal) Then
                            名称(i).本体 = ""
                        End If
                    Next

                End If

            Next
            Return 名称

        End If

    End Function

    ''' <summary>
    ''' Blanks each name from index 1 on that matches Like *entry* for any entry of 削除する請求項文字.
    ''' </summary>
    Private Function 名称から削除対象文字を削除する(名称() As 名称) As 名称()

        Dim i2 As Integer

        For i = 1 To UBound(名称)
            For i2 = 0 To 削除する請求項文字.Count - 1
                If 名称(i).本体 Like "*" & 削除する請求項文字(i2) & "*" Then
                    名称(i).本体 = ""
                    Exit For
                End If
            Next

        Next

        Return 名称

    End Function

    ''' <summary>
    ''' Removes CR and both kinds of space from each name, drops the empty ones, and sorts the rest
    ''' by length, shortest first. Only 本体 is copied, so 検索用 and the flags must be set afterwards.
    ''' With no names left, the result holds one empty record, and the cleaning also writes into the
    ''' caller's array.
    ''' </summary>
    Private Function 短い順にソートする(ByRef 名称() As 名称) As 名称()
        'ピボットのトリムいるなら
        Dim 名称2(0) As 名称


        Dim p As Integer

        'ソートユーティリティがないためバブル法でピボットをソート
        Dim i As Integer
        Dim j As Integer

        Dim wk As 名称

        For i = 0 To UBound(名称)
            If 名称(i).本体 IsNot Nothing Then
                名称(i).本体 = 名称(i).本体.Replace(vbCr, "")
                名称(i).本体 = 名称(i).本体.Replace("　", "")
                名称(i).本体 = 名称(i).本体.Replace(" ", "")
            End If

            If Not String.IsNullOrEmpty(名称(i).本体) Then
                ReDim Preserve 名称2(p)
                名称2(p).本体 = 名称(i).本体
                p = p + 1
            End If

        Next

        'ピボットは短い順に並び換え　短いのが含まれる場合を前方とする
        '前方一致にしないと「及び」で分岐しないから

        For i = 0 To UBound(名称2)
            ' For each i, j runs from the end down to i and entries are swapped whenever entry i
            ' is longer, which leaves the shortest remaining entry at i. Lengths 3, 1, 2 become 1,
            ' 2, 3. The contained-name pass in 四角付きのキーワードとクレームを作成する needs shorter names first.
            For j = UBound(名称2) To i Step -1
                If Len(名称2(i).本体) > Len(名称2(j).本体) Then
                    wk = 名称2(i)
                    名称2(i) = 名称2(j)
                    名称2(j) = wk
                End If
            Next
        Next


        Return 名称2


    End Function

    ''' <summary>
    ''' Sets each 検索用 to ■本体■, the form in which 四角をセットする writes names into the claims.
    ''' </summary>
    Private Function 検索用名称を作成する(名称() As 名称) As 名称()


        For i = 0 To UBound(名称)
            名称(i).検索用 = "■" & 名称(i).本体 & "■"

        Next

        Return 名称

    End Function

    ''' <summary>
    ''' Returns how many claims are numbered 【請求項１】, 【請求項２】 and so on without a gap, or -1 when the
    ''' number of 【請求項 headings in the widened text differs. With headings 1, 2 and 4, num stops at
    ''' 2 while three headings are counted, so the result is -1.
    ''' </summary>
    Private Function クレームを数える() As Integer

        '請求項の数を生成
        Dim num As Integer
        ' Widening lets half-width digits match the full-width numbers built by 文字化.
        Dim wideText As String = StrConv(クレーム文字, VbStrConv.Wide)

        Do
            num = num + 1
        Loop While InStr(wideText, "【請求項" & 文字化(num) & "】") <> 0
        ' The loop stops one past the last number it found.
        num = num - 1

        Dim maskedText As String
        ' Masks 【請求項の数】 so it is not counted as a claim heading.
        maskedText = Replace(wideText, "【請求項の数】", "【@@@の数】")

        Dim withoutHeaders As String = Replace(maskedText, "【請求項", "")
        ' Each removed 【請求項 shortens the text by 4 characters, so the length difference divided by
        ' 4 is the number of headings.
        Dim diff As Double = (Len(maskedText) - Len(withoutHeaders)) / 4
        If diff = num Then
            Return num
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Splits クレーム文字 at each 【 and takes parts 1 to NumberOfClaims as claims 1 to N. Part 0 is the
    ''' text before the first heading, and a claim body holding another 【 would shift every later
    ''' part.
    ''' </summary>
    Private Function 請求項を読み込む() As クレーム()

        Dim claim(NumberOfClaims) As クレーム

        '請求項の内容を登録
        Dim parts() As String = Split(クレーム文字, "【", , vbBinaryCompare)

        For i5 = 1 To NumberOfClaims
            With claim(i5)
                .本体 = "【" & parts(i5)
                '請求項の半角を全角に
                .加工なし = "【" & parts(i5)
                '請求項の内容のコピーを請求項の数だけ作成
                .加工あり = Trim(Right(parts(i5), Len(parts(i5)) - InStr(parts(i5), "】", vbBinaryCompare)))
                ' Widening comes before the replacements, so citations carry full-width digits,
                ' which .NET \d also matches.
                .加工あり = StrConv(.加工あり, VbStrConv.Wide)

                '正規表現で記載の前から前記に置換
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "当該|上記", "前記")
                '該が使われる場合
                .加工あり = Replace(.加工あり, "該", "前記")
                .加工あり = Replace(.加工あり, "，", "、")

                ' Unifies citation wording so that citation parsing sees only a few forms.
                ' 請求項２に記載された becomes 請求項２に記載の, 請求項１又は２に記載の becomes 請求項１又は請求項２に記載の, and
                ' 請求項１乃至３のいずれか１項に記載の becomes 請求項１から請求項３のいずれか１項に記載の.
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(\d+)(に記載された|に記載した|記載の|の記載の|にに記載の)", "$1に記載の")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(\d+)(のいずれかに記載|いずれかに記載)", "$1のいずれか１項に記載")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(\d+)(のいずれか１つ|のいずれか一つ|のいずれか１項|のいずれか一項|の何れか１つ|の何れか一つ|の何れか１項|の何れか一項|いずれか１つ|いずれか一つ|いずれか１項|いずれか一項|何れか１つ|何れか一つ|何れか１項|何れか一項)", "$1のいずれか１項")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(\d+)乃至請求項", "$1から請求項")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "請求項(\d+)(乃至|ないし|から|～|－)", "請求項$1から請求項")
                .加工あり = Replace(.加工あり, "いずれか一項に記載", "いずれか１項に記載")

                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(から|～|－|～請求項|－請求項)(\d+)のいずれか１項", "から請求項$2のいずれか１項")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(及び|又は|および|または|及び、|又は、|および、|または、)(\d+)のいずれか１項", "又は請求項$2のいずれか１項")
                .加工あり = System.Text.RegularExpressions.Regex.Replace(.加工あり, "(又は|及び|または|および|或いは|あるいは|若しくは|もしくは|並びに|ならびに|と|又は、|及び、|または、|および、|或いは、|あるいは、|若しくは、|もしくは、|並びに、|ならびに、|と、)(\d+)に記載の", "又は請求項$2に記載の")

                ' Collapses the 請求項請求項 left behind when the text already repeated 請求項, as in
                ' 請求項１から請求項２.
                .加工あり = Replace(.加工あり, "請求項請求項", "請求項")

            End With
        Next
        Return claim
    End Function

    ''' <summary>
    ''' Flags claims whose raw text holds no 。.
    ''' </summary>
    Private Function 各請求項の最後にマルがないかチェックする(クレーム() As クレーム) As クレーム()

        For i As Integer = 1 To UBound(クレーム)

            If Not クレーム(i).本体.Contains("。") Then
                クレーム(i).句点エラー = True
            End If
        Next
        Return クレーム
    End Function

    ''' <summary>
    ''' Finds each claim's header in NoRevDescription, after the previous claim: 開始 is the place of
    ''' the 【 of the header there (1-based), which 検索位置を読み替える counts from and maps through
    ''' revmap; 終了 the Word position of the end of the claim's text, before the breaks and spaces
    ''' that follow it.
    ''' </summary>
    Private Function 各請求項の開始と終了を取得する(クレーム() As クレーム) As クレーム()

        Dim 位置 As Integer
        ブロックの先頭を取得する(位置, クレーム先頭群, NoRevDescription, True)
        ' Each header is searched from the previous claim's trimmed end, so the headers are found
        ' in order.
        For i As Integer = 1 To UBound(クレーム)
            Dim 本体 As String = クレーム(i).本体
            位置 = InStr(Math.Max(位置, 1), NoRevDescription, Left(本体, InStr(本体, "】")), vbBinaryCompare)
            ' A header that is not found stops the loop, and the claims after it keep 開始 and 終了 at
            ' 0.
            If 位置 = 0 Then Exit For
            Dim 末尾 As Integer = 位置 + Len(本体) - 1
            ' Steps back over trailing characters that match 正規クレーム末尾, but never past the header's
            ' start.
            Do While 末尾 > 位置 AndAlso Mid(NoRevDescription, 末尾, 1) Like 正規クレーム末尾
                末尾 -= 1
            Loop
            クレーム(i).開始 = 位置
            クレーム(i).終了 = revmap(末尾)
            位置 = 末尾
        Next
        Return クレーム
    End Function


    ''' <summary>
    ''' Finds the first 請求項 at or after 開始位置 and reads digits from the three characters that follow
    ''' it. Returns a zeroed record when there is no 請求項 or no digit, or when the hit lies more than
    ''' 30 characters before 末尾位置.
    ''' </summary>
    Private Function 引用クレーム番号と開始位置を取得する(開始位置 As Integer, クレーム文字列 As String, 末尾位置 As Integer) As 引用クレーム

        Dim 結果 As 引用クレーム
        Dim number As String = ""
        '開始位置から最初に発見された【請求項Ｘ】の位置を.Find 0となしで比較

        Dim findok As Boolean
        Dim seekPos As Integer = InStr(開始位置, クレーム文字列, "請求項", vbTextCompare)
        Dim s As String

        If seekPos = 0 Then
            Return Nothing
        End If
        If 末尾位置 - seekPos > 30 Then
            Return Nothing
        End If
        '引用の検索に誤りがないか考える

        For j = seekPos + 3 To seekPos + 5
            ' Digits may start anywhere in this window, and the first non-digit after a digit ends
            ' the number, so 請求項１２に reads １２.
            s = Mid(クレーム文字列, j, 1)
            If s Like "[０-９0-9]" Then
                number = number & s
                findok = True
            Else
                If findok Then
                    Exit For
                End If
            End If
        Next

        If String.IsNullOrEmpty(number) Then
            Return Nothing
        Else
            '戻り値を定義用ナンバーと開始位置
            結果.クレーム番号 = CInt(number)
            結果.開始位置 = seekPos
            Return 結果
        End If

    End Function

    ''' <summary>
    ''' For each claim, parses its citations into ClaimMaps and sets either 独立項 or 引用エラー. Then every
    ''' claim that cites two or more claims, at least one of which also cites two or more, is marked
    ''' as multi-multi. Returns True when any citation error was found; multi-multi is reported only
    ''' through the ByRef flags.
    ''' </summary>
    Private Function クレーム展開処理をする(ByRef クレーム() As クレーム, 末尾文字() As String, ByRef ClaimMaps(,) As Boolean, ByRef マルチマルチあり As Boolean, ByRef マルチマルチ() As Boolean) As Boolean

        Dim QEnd As Integer
        Dim Cnt As Integer


        For i = 1 To NumberOfClaims

            Try
                QEnd = InStr(クレーム(i).加工あり, 末尾文字(i), vbBinaryCompare)

                'クレーム(i).加工ありの末尾を特定する

                Cnt = 0
                Dim refering(0) As 引用クレーム
                Dim start As Integer = 1

                Do
                    ' Citations are read left to right, and each search starts one past the
                    ' previous 請求項.
                    Dim 戻り値 As 引用クレーム = 引用クレーム番号と開始位置を取得する(start, クレーム(i).加工あり, QEnd)
                    If 戻り値.クレーム番号 = 0 Then
                        Exit Do
                    End If
                    ' Citing a number above the claim count, the claim itself or a later claim is
                    ' an error, and the rest of that claim's citations are not read.
                    If 戻り値.クレーム番号 > NumberOfClaims OrElse 戻り値.クレーム番号 >= i Then
                        クレーム(i).引用エラー = True
                        クレーム展開処理をする = True
                        GoTo ErrTag1
                    Else

                        ReDim Preserve refering(Cnt)
                        refering(Cnt) = 戻り値
                        Cnt = Cnt + 1
                        '引用クレームの数だけ配列が　配列には定義用クレーム番号と開始位置が入っている
                        start = 戻り値.開始位置 + 1

                    End If

                Loop

                'マルチマルチチェック
                If refering(0).クレーム番号 = 0 Then
                    クレーム(i).独立項 = True
                ElseIf UBound(refering) = 0 Then
                    ClaimMaps(i, refering(0).クレーム番号) = True

                Else
                    For j = 0 To UBound(refering) - 1
                        ' Two consecutive citations with から between them form a range: 請求項１から請求項３
                        ' maps claims 1, 2 and 3. Such a range needs いずれか１項 somewhere in the
                        ' claim, or it is a citation error. Other pairs map only the earlier
                        ' citation, and the last citation is mapped after the loop.
                        If Mid(クレーム(i).加工あり, refering(j).開始位置, refering(j + 1).開始位置 - refering(j).開始位置).Contains("から") Then
                            '開始位置から次のクレーム開始位置まで！！
                            Dim wkstart As Integer = refering(j).クレーム番号
                            Dim wkend As Integer = refering(j + 1).クレーム番号
                            For num = wkstart To wkend
                                ClaimMaps(i, num) = True
                            Next
                            If Not Regex.IsMatch(クレーム(i).加工あり, "いずれか１項") Then
                                クレーム展開処理をする = True
                                クレーム(i).引用エラー = True
                            End If
                        Else
                            '複数の前の項を複数のクレームに展開　AＢとか
                            ClaimMaps(i, refering(j).クレーム番号) = True

                        End If
                    Next
                    ClaimMaps(i, refering(UBound(refering)).クレーム番号) = True
                End If


            Catch
                クレーム(i).引用エラー = True
                クレーム展開処理をする = True
            End Try

ErrTag1:
        Next

        ' isMultiple(c) is set when claim c cites two or more claims.
        Dim isMultiple(NumberOfClaims) As Boolean
        For Claim = 1 To NumberOfClaims
            Dim sum As Integer = 0
            For i2 = 1 To NumberOfClaims
                If ClaimMaps(Claim, i2) Then
                    sum = sum + 1
                End If
            Next
            If sum >= 2 Then
                isMultiple(Claim) = True
            End If
        Next

        ' For example, claim 5 citing claims 1 and 4, where claim 4 cites claims 1 to 3, is marked
        ' in マルチマルチ.
        For Claim = 1 To NumberOfClaims
            If isMultiple(Claim) Then
                For i = 1 To NumberOfClaims
                    If ClaimMaps(Claim, i) AndAlso isMultiple(i) Then
                        マルチマルチ(Claim) = True
                        マルチマルチあり = True
                    End If
                Next
            End If


        Next
    End Function

    ''' <summary>
    ''' Groups each independent claim with the dependent claims after it, and returns Nothing when
    ''' claim 1 is not independent. Claims 1 (independent), 2, 3, 4 (independent) and 5 give group 1
    ''' from claim 1's start to claim 3's end and group 2 from claim 4's start to claim 5's end.
    ''' </summary>
    Private Function クレーム群を取得する(クレーム() As クレーム) As クレーム群()

        If クレーム(1).独立項 = False Then
            Return Nothing
        End If

        Dim result(1) As クレーム群


        result(1).開始 = クレーム(1).開始

        If NumberOfClaims = 1 Then
            result(1).終了 = クレーム(1).終了
            Return result
        End If

        Dim num As Integer = 1
        For idx = 2 To NumberOfClaims

            If クレーム(idx).独立項 Then
                result(num).終了 = クレーム(idx - 1).終了
                num = num + 1
                ReDim Preserve result(num)
                result(num).開始 = クレーム(idx).開始
            End If
        Next
        result(num).終了 = クレーム(NumberOfClaims).終了


        Return result

    End Function

    ''' <summary>
    ''' Fills 末尾文字 with each claim's tail and inserts ◆ into 加工あり, which is passed ByRef.
    ''' Independent claims are read after ことを特徴とする, and dependent claims after 記載の.
    ''' </summary>
    Private Sub 末尾を取得する(ByRef 末尾文字() As String, ByRef クレーム() As クレーム)

        '末尾を一旦入れる
        For i = 1 To NumberOfClaims
            末尾文字(i) = クレーム(i).加工あり

            If クレーム(i).独立項 Then
                Antecedent.末尾に使用される文字を特定して末尾識別符号と末尾をセットする(末尾文字(i), クレーム(i).加工あり, "ことを特徴とする")
            Else
                '末尾に使用されている文字の特定
                Antecedent.末尾に使用される文字を特定して末尾識別符号と末尾をセットする(末尾文字(i), クレーム(i).加工あり, "記載の")

            End If

        Next
    End Sub


    ''' <summary>
    ''' Sets 末尾文字 to the noun the claim ends in and inserts ◆ into クレーム文字 near that noun. The caller
    ''' passes the same text in both arguments, so markerPos is also a position in クレーム文字.
    ''' </summary>
    Friend Sub 末尾に使用される文字を特定して末尾識別符号と末尾をセットする(ByRef 末尾文字 As String, ByRef クレーム文字 As String, 末尾を特定する文字 As String)

        Dim markerPos As Integer = InStr(末尾文字, 末尾を特定する文字, vbBinaryCompare)
        Dim LenEndStr As Integer = Len(末尾を特定する文字)
        Dim front, rear As String


        ' When the marker is found, the tail starts after it and is then cut again after the last
        ' る, む, た, だ, う, い, な, 、 or line break before the final 。. For …ことを特徴とする装置。 the text after
        ' the marker is する装置。, the scan stops at る, and tidying leaves 装置.
        If markerPos > 0 Then

            末尾文字 = Right(クレーム文字, Len(クレーム文字) - (markerPos + LenEndStr) + 1)

            Dim scanStart As Integer

            If 末尾文字 Like "*[るむただういな、" & vbCr & "]*" Then

                scanStart = InStrRev(末尾文字, "。", , vbBinaryCompare)
                If scanStart = 0 Then
                    scanStart = Len(末尾文字)
                End If
                For j = scanStart To 1 Step -1
                    If Mid(末尾文字, j, 1) Like "[るむただういな、" & vbCr & "]" Then
                        末尾文字 = Mid(末尾文字, j + 1, Len(末尾文字) - j)
                        Exit For
                    End If
                Next
            End If

            末尾文字 = 末尾文字を整える(末尾文字)

            ' When the marker lies in the first half and the tail also appears there, ◆ goes after
            ' the marker plus the next Len(tail) characters. Otherwise ◆ goes right before the
            ' last occurrence of the tail.
            If markerPos < CInt(Len(クレーム文字) / 2) AndAlso Left(クレーム文字, CInt(Len(クレーム文字) / 2)).Contains(末尾文字) Then


                front = Left(クレーム文字, markerPos + LenEndStr - 1 + Len(末尾文字))
                rear = Right(クレーム文字, Len(クレーム文字) - (markerPos + LenEndStr) + 1 - Len(末尾文字))
                クレーム文字 = front & "◆" & rear
            Else
                '2回目以降の末尾を探す
                Dim lastTailPos As Integer = InStrRev(クレーム文字, 末尾文字, , vbBinaryCompare)
                If lastTailPos > 0 Then

                    クレーム文字 = Left(クレーム文字, lastTailPos - 1) & "◆" & Right(クレーム文字, Len(クレーム文字) - lastTailPos + 1)
                End If
            End If
        Else
            ' When there is no marker, the scan goes back from the character before the last 。 to
            ' one of the ending characters or めの, takes what follows as the tail and puts ◆ there,
            ' so …するための装置。 gives 装置. Without any 。 the loop does not run, and 末尾文字 keeps the whole
            ' text it was given.
            For i = InStrRev(クレーム文字, "。", , vbBinaryCompare) - 1 To 1 Step -1

                If Mid(クレーム文字, i, 1) Like "[るむただういな、" & vbCr & "]" Then
                    末尾文字 = Right(クレーム文字, Len(クレーム文字) - i)
                    末尾文字 = 末尾文字を整える(末尾文字)
                    クレーム文字 = Left(クレーム文字, i) & "◆" & Right(クレーム文字, Len(クレーム文字) - i)

                    Exit For
                ElseIf Mid(クレーム文字, i, 2).Equals("めの", StringComparison.Ordinal) Then
                    末尾文字 = Right(クレーム文字, Len(クレーム文字) - i - 1)
                    末尾文字 = 末尾文字を整える(末尾文字)
                    クレーム文字 = Left(クレーム文字, i + 1) & "◆" & Right(クレーム文字, Len(クレーム文字) - i - 1)

                    Exit For
                End If

            Next
        End If


    End Sub


    ''' <summary>
    ''' Removes line breaks, tabs, 。, form feeds, ◆, ■, 、 and Chr(1) from anywhere in the tail, then
    ''' trims spaces.
    ''' </summary>
    Private Function 末尾文字を整える(末尾文字 As String) As String
        末尾文字 = Replace(末尾文字, vbCr, "")
        末尾文字 = Replace(末尾文字, vbTab, "")
        末尾文字 = Replace(末尾文字, "。", "")
        末尾文字 = Replace(末尾文字, vbFormFeed, "")
        末尾文字 = Replace(末尾文字, "◆", "")
        末尾文字 = Replace(末尾文字, "■", "")
        末尾文字 = Replace(末尾文字, "、", "")
        末尾文字 = Replace(末尾文字, Chr(1), "")
        末尾文字 = Trim(末尾文字)
        Return 末尾文字
    End Function

    ''' <summary>
    ''' For each independent claim, lists every citation chain that starts at it and runs through
    ''' later dependent claims, encoded as in 展開クレーム.引用関係. The result is used from index 1.
    ''' </summary>
    Private Function 検索対象クレーム組を文字列化する(クレーム() As クレーム, ClaimMaps(,) As Boolean) As 展開クレーム()
        Dim j As Integer
        Dim num As Integer = 1
        Dim Keystr As String
        Dim cntExClaim As Integer
        Dim result() As 展開クレーム = Nothing
        For i = 1 To NumberOfClaims

            If クレーム(i).独立項 Then
                ReDim Preserve result(cntExClaim + 1)

                result(cntExClaim + 1).引用関係 = Chr(i + 48)


                ' For each later claim s+1, the current num chains are copied into a second half
                ' with s+1 appended, and then copies where s+1 follows a claim it does not cite
                ' are removed. With claim 2 citing 1 and claim 3 citing 2, the chains are 1 and 12
                ' after claim 2. After claim 3 they are 1, 12, 13 and 123, and 13 is dropped,
                ' leaving 1, 12 and 123.
                For s = i To NumberOfClaims - 1
                    Dim removedCount As Integer = 0
                    ReDim Preserve result(cntExClaim + num * 2)
                    For j = num + 1 To num * 2
                        result(j + cntExClaim).引用関係 = result(j - num + cntExClaim).引用関係 & Chr(48 + s + 1)
                    Next
                    For k = 1 To s + 1
                        If Not ClaimMaps(s + 1, k) Then
                            ' This is the pair claim k followed by claim s+1, built as Chr(k + 48)
                            ' then Chr(s + 49).
                            Keystr = Chr(k + 49 - 1) & Chr(48 + s + 1)
                            For j = num + 1 To num * 2
                                If InStr(result(j + cntExClaim).引用関係, Keystr, vbBinaryCompare) > 0 Then
                                    ' A removal shifts the later entries down one place and
                                    ' revisits the same index. The array is grown first so that
                                    ' result(m + 1) stays in range.
                                    ReDim Preserve result(num * 2 + 1 + cntExClaim)
                                    For m = j To num * 2
                                        result(m + cntExClaim) = result(m + 1 + cntExClaim)
                                    Next
                                    j = j - 1
                                    removedCount = removedCount + 1
                                End If
                            Next
                        End If
                    Next

                    ' After the loop, j equals num * 2 + 1, so the new count is the doubled count
                    ' minus the removals.
                    num = j - 1 - removedCount
                Next


                ' The chains of the next independent claim are appended after these.
                cntExClaim = cntExClaim + num
                num = 1

            End If
        Next
        ReDim Preserve result(cntExClaim)
        Return result
    End Function

    ''' <summary>
    ''' First marks names with ■ in every claim's 加工なし and 加工あり. Then it looks for longer names:
    ''' where a name occurs twice in a chain without 前記 before it, each occurrence is widened
    ''' leftward, and a widened text that is new is added as a name and marked in all claims. The
    ''' chain texts are rebuilt after each phase.
    ''' </summary>
    Private Sub 四角付きのキーワードとクレームを作成する(ByRef クレーム() As クレーム, ByRef 展開クレーム() As 展開クレーム, ByRef 名称() As 名称)
        '四角付きのクレームには末尾がない状態を作る　　＊＊＊＊

        '次にキーワード　の後ろにマースを入れる　ただし「乃至」などを含まない
        Dim Key(UBound(名称)) As String
        Dim NKey(UBound(名称)) As String
        '四角つきのキーワードを作成する

        'クレームに四角をつける
        For i = 0 To UBound(名称)
            Key(i) = 名称(i).本体
            NKey(i) = 名称(i).本体
        Next

        ' Pass 0 marks names without の and pass 1 marks names with の.
        For k = 0 To 1
            For i = 0 To UBound(名称)
                If Not String.IsNullOrEmpty(名称(i).本体) Then
                    Dim selected As Boolean = False

                    If k = 0 AndAlso InStr(名称(i).検索用, "の", vbBinaryCompare) = 0 Then
                        selected = True
                    End If
                    If k = 1 AndAlso InStr(名称(i).検索用, "の", vbBinaryCompare) > 0 Then
                        selected = True
                    End If
                    If selected Then
                        For j = 1 To NumberOfClaims
                            クレーム(j).加工なし = 四角をセットする(クレーム(j).加工なし, 名称(i).本体)
                            クレーム(j).加工あり = 四角をセットする(クレーム(j).加工あり, 名称(i).本体)
                        Next
                        ' Shorter names come earlier in the sorted list. For each shorter name j
                        ' contained in name i, Key(i) becomes name i with j boxed, which is how
                        ' name i now reads in the claims, and that text is replaced by ■name i■.
                        ' With 部材 marked before 第１部材, the claim text 第１■部材■ becomes ■第１部材■.
                        For j = i To 0 Step -1
                            If InStr(名称(i).本体, 名称(j).本体, vbBinaryCompare) > 0 And Not i = j Then

                                Key(i) = Replace(Key(i), Key(j), "■" & Key(j) & "■", , , vbBinaryCompare)
                                ' NKey(i) keeps the boxes of every inner name found so far, while
                                ' Key(i) is reset after each j. This way both the one-inner-name
                                ' form and the all-inner-names form are replaced.
                                NKey(i) = Replace(NKey(i), Replace(NKey(j), "■", ""), "■" & Replace(NKey(j), "■", "") & "■")
                                'クレームに四角をつける
                                'NkeyiとNKeyjの関係　■の有無を考える
                                For m = 1 To NumberOfClaims
                                    With クレーム(m)
                                        If InStr(.加工あり, Key(i), vbBinaryCompare) > 0 Then
                                            .加工なし = Replace(.加工なし, Key(i), 名称(i).検索用)
                                            .加工あり = Replace(.加工あり, Key(i), 名称(i).検索用)
                                        End If

                                        If InStr(.加工あり, NKey(i), vbBinaryCompare) > 0 Then
                                            .加工なし = Replace(.加工なし, NKey(i), 名称(i).検索用)
                                            .加工あり = Replace(.加工あり, NKey(i), 名称(i).検索用)
                                        End If
                                    End With
                                Next

                            End If
                            Key(i) = 名称(i).本体
                        Next
                    End If

                End If

            Next

        Next

        展開クレーム = 識別符号付展開クレームを作成する(クレーム, 展開クレーム)

        Dim TestStr, TestRet, KeyStr, MapKey As String
        Dim AttKey As Boolean


        Dim SStart, SEnd As Integer

        '前文字の構文が正しくないときの捜査（語句の包含関係からの）

        For CmNo = 1 To UBound(クレーム)

            TestStr = クレーム(CmNo).加工なし

            ' Joins each independent claim's 加工なし with the dependent claims that follow it and
            ' advances CmNo past them, so each group is tested once as one text.
            Do
                If CmNo + 1 > UBound(クレーム) OrElse クレーム(CmNo + 1).独立項 Then
                    Exit Do
                Else
                    TestStr = TestStr & クレーム(CmNo + 1).加工なし
                    CmNo = CmNo + 1
                End If
            Loop


            For KeyNo = 0 To UBound(名称)

                KeyStr = 名称(KeyNo).検索用

                AttKey = False


                For k = 1 To UBound(展開クレーム)


                    ' A name is a candidate when some chain text holds it twice or more and lacks
                    ' either 前記■name■ or 該■name■.
                    If 文字が含まれる個数(展開クレーム(k).識別符号付, KeyStr) >= 2 Then
                        'クレームの語句の間にある「物体」の物体として含まれるケース など
                        If 文字が含まれる個数(展開クレーム(k).識別符号付, "前記" & KeyStr) = 0 OrElse 文字が含まれる個数(展開クレーム(k).識別符号付, "該" & KeyStr) = 0 Then
                            AttKey = True
                            Exit For
                        End If


                    End If
                Next k
                If AttKey Then
                    SStart = 1
                    '条件に入った検索する　　まず　キーストリングを検索　見つかった場合Sstart をSstrt + keylenに　見つからない・・・抜ける
                    '見つかった場合キーワードを延ばす
                    '延ばした結果前記があるか結果、キーワードを延ばしたパターンでも前記はない場合、

                    Do While InStr(SStart, TestStr, KeyStr, vbTextCompare) > SStart

                        ' Walks the occurrences of the name in the group text. The loop goes on
                        ' only while the next occurrence begins after SStart.
                        SEnd = InStr(SStart, TestStr, KeyStr, vbTextCompare)
                        SStart = SEnd + Len(KeyStr)

                        MapKey = KeyStr

                        Dim backwarding As Boolean = False

                        ' キーワードを逆に延ばす depends only on SEnd and SStart, so a second call returns
                        ' the same text and the MapKey = TestRet test ends the loop. Each
                        ' occurrence is therefore widened at most once.
                        Do

                            TestRet = MapKey

                            MapKey = キーワードを逆に延ばす(TestStr, SEnd, SStart, MapKey)
                            'キーワードを前方に延ばし検索目標となるキーワードを決める

                            If InStr(MapKey, "前記", vbBinaryCompare) > 0 Then
                                ' When the widened text holds 前記 or 上記, the marker is removed and
                                ' the loop ends with backwarding still False, so nothing is added.
                                MapKey = Replace(MapKey, "前記", "")
                                Exit Do
                            ElseIf InStr(MapKey, "上記", vbBinaryCompare) > 0 Then
                                MapKey = Replace(MapKey, "上記", "")
                                Exit Do
                            ElseIf MapKey = TestRet Then
                                Exit Do

                            ElseIf 文字が含まれる個数(TestStr, MapKey) <= 1 Then
                                ' A widened text found at most once in the group falls back to the
                                ' previous key.
                                MapKey = TestRet
                                Exit Do
                            ElseIf SEnd <= 1 OrElse Mid(TestStr, SEnd - 1, 1) Like "[" & vbCr & "　記該、。】【]" Then
                                '「該」の場合　「前記」と同程度の判断
                                Exit Do
                            Else
                                ' Reached when the widened text repeats in the group and the key
                                ' is not directly preceded by a line break, full-width space, 記,
                                ' 該, 、, 。, 】 or 【.
                                backwarding = True
                            End If
                        Loop

                        ' Drops up to three leading characters that are not kanji, katakana, Latin
                        ' or Greek letters, digits, dashes or ■.
                        If Not Left(MapKey, 1) Like "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]" AndAlso Left(MapKey, 1) <> "■" Then
                            MapKey = Right(MapKey, Len(MapKey) - 1)
                        End If
                        If Not Left(MapKey, 1) Like "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]" AndAlso Left(MapKey, 1) <> "■" Then
                            MapKey = Right(MapKey, Len(MapKey) - 1)
                        End If
                        If Not Left(MapKey, 1) Like "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]" AndAlso Left(MapKey, 1) <> "■" Then
                            MapKey = Right(MapKey, Len(MapKey) - 1)
                        End If


                        MapKey = 先頭の削除文字を削除する(MapKey)
                        MapKey = 末尾の削除文字を削除する(MapKey)


                        Dim WithOutBoxMapKey As String = Replace(MapKey, "■", "")

                        ' A candidate is added only when it was widened, holds no ◆ and no 記載の,
                        ' does not end in 部, and is not already a name. It is then marked in every
                        ' claim. The KeyNo loop bound is fixed, so names added here are not
                        ' examined in this group.
                        If backwarding _
                            And InStr(MapKey, "◆", vbBinaryCompare) = 0 _
                            And InStr(MapKey, "記載の", vbBinaryCompare) = 0 _
                            And Not Right(MapKey, 1) Like "[部]" Then
                            '一次元の重複を確認する
                            If Not 一次元の重複を確認する(名称, WithOutBoxMapKey) Then


                                ReDim Preserve 名称(UBound(名称) + 1)

                                名称(UBound(名称)).本体 = WithOutBoxMapKey
                                名称(UBound(名称)).検索用 = "■" & WithOutBoxMapKey & "■"

                                For k = 1 To NumberOfClaims
                                    クレーム(k).加工あり = Replace(クレーム(k).加工あり, MapKey, "■" & WithOutBoxMapKey & "■")
                                    クレーム(k).加工なし = Replace(クレーム(k).加工なし, MapKey, "■" & WithOutBoxMapKey & "■")
                                Next

                            End If
                        End If
                    Loop

                End If

            Next

        Next

        展開クレーム = 識別符号付展開クレームを作成する(クレーム, 展開クレーム)

    End Sub

    ''' <summary>
    ''' Wraps each occurrence of 名称 in クレーム as ■名称■ unless it looks like part of a longer word. That
    ''' is the case when it is preceded by kanji, katakana or ー, followed by a さ-row kana, or
    ''' followed by kanji or katakana other than the listed position words or 及 and 又. A preceding
    ''' 前記, 上記, 乃至 or 該 cancels the first two tests but not the last one.
    ''' </summary>
    Private Function 四角をセットする(クレーム As String, 名称 As String) As String
        Dim pos As Integer
        Dim noReplace As Boolean = True

        pos = 1
        ' Runs at most Len(クレーム) rounds. After each occurrence the search resumes two characters
        ' on, which is past the inserted ■ or past the first character of a rejected match.
        For i = 1 To Len(クレーム)
            pos = InStr(pos, クレーム, 名称, vbBinaryCompare)
            If pos = 0 Then
                Exit For

            End If

            noReplace = True
            If Mid(クレーム, pos - 1, 1) Like "[一-鶴ァ-ヴー]" Then
                noReplace = False
            End If
            If Mid(クレーム, pos + Len(名称), 1) Like "[さしすせそざじずぜぞ]" Then
                noReplace = False
            End If

            ' Two characters are needed before the match to read 前記 or 上記.
            If pos > 2 Then
                If System.Text.RegularExpressions.Regex.IsMatch(Mid(クレーム, pos - 2, 2), "前記|上記|乃至") OrElse
                    Mid(クレーム, pos - 1, 1).Equals("該", StringComparison.Ordinal) Then
                    noReplace = True
                End If
            End If


            If Mid(クレーム, pos + Len(名称), 1) Like "[一-鶴ァ-ー]" _
                   AndAlso InStr(1, "外内中上下毎時以用側等の", Mid(クレーム, pos + Len(名称), 1), vbBinaryCompare) = 0 _
                   AndAlso InStr(1, "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士", Mid(クレーム, pos + Len(名称), 2), vbBinaryCompare) = 0 _
                   AndAlso Not Mid(クレーム, pos + Len(名称), 1) Like "[及又]" Then
                noReplace = False
            End If

            If noReplace Then
                クレーム = Left(クレーム, pos - 1) & "■" & 名称 & "■" & Right(クレーム, Len(クレーム) - pos - Len(名称) + 1)
            End If
            pos = pos + 2

        Next
        Return クレーム
    End Function

    ''' <summary>
    ''' 繋げた後の言語に含まれるキーワードの数をチェックする
    ''' </summary>
    ''' <param name="全体の文書"></param>
    ''' <param name="含まれる文字"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function 文字が含まれる個数(ByRef 全体の文書 As String, 含まれる文字 As String) As Integer

        ' Counts matches, overlapping ones included, because each search resumes one character
        ' after the start of the previous match: ああ in あああ counts 2.
        Dim Howmany As Integer
        Dim DocTemp As String = 全体の文書
        Dim foundPos As Integer

        Do While Len(DocTemp) > 0

            foundPos = InStr(DocTemp, 含まれる文字, vbBinaryCompare)
            If foundPos = 0 Then
                Exit Do
            End If
            DocTemp = Mid(DocTemp, foundPos + 1, Len(DocTemp) - foundPos)
            Howmany = Howmany + 1

        Loop
        Return Howmany
    End Function

    ''' <summary>
    ''' Returns the key widened leftward: the text from just after the nearest boundary on its left
    ''' up to PositionEnd. A key directly after 、 is returned unchanged.
    ''' </summary>
    Friend Function キーワードを逆に延ばす(obj As String, PositionStart As Integer, PositionEnd As Integer, Exkey As String) As String


        If Mid(obj, PositionStart - 1, 1) = "、" Then
            Return Exkey
        End If
        ' The scan starts two characters left of the key, so the character right before the key is
        ' taken without being tested.
        PositionStart = PositionStart - 2
        Do
            If InStr(1, vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。　】■", Mid(obj, PositionStart, 1), vbBinaryCompare) > 0 Then


                ' A ■ boundary is kept in the result when the number of ■ from it through
                ' PositionEnd is even.
                If Mid(obj, PositionStart, 1) = "■" And 文字が含まれる個数(Mid(obj, PositionStart, PositionEnd - PositionStart), "■") Mod 2 = 0 Then
                    '最初の四角がある＋手前にある四角の数がゼロか偶数のとき四角を延ばすことになる
                    PositionStart = PositionStart - 1
                End If
                Exit Do
            End If
            PositionStart = PositionStart - 1
            ' Reaching position 1 stops the scan, and the +1 below leaves the first character out.
            If PositionStart = 1 Then

                Exit Do
            End If
        Loop
        PositionStart = PositionStart + 1
        Exkey = Mid(obj, PositionStart, PositionEnd - PositionStart)

        ' Removes one leading full-width space, then one 、, then one line break, in that order.
        If Left(Exkey, 1) = "　" Then
            Exkey = Right(Exkey, Len(Exkey) - 1)
        End If
        If Left(Exkey, 1) = "、" Then
            Exkey = Right(Exkey, Len(Exkey) - 1)
        End If

        If Left(Exkey, 1) = vbCr Then
            Exkey = Right(Exkey, Len(Exkey) - 1)
        End If
        Return Exkey

    End Function

    ''' <summary>
    ''' True when Key equals 本体 of any entry from index 1 on.
    ''' </summary>
    Private Function 一次元の重複を確認する(名称() As 名称, ByRef Key As String) As Boolean

        For i = 1 To UBound(名称)

            If 名称(i).本体.Equals(Key, StringComparison.Ordinal) Then
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    ''' Fills each chain's 識別符号付 with its claims' 末尾なし texts joined in chain order, so chain 123
    ''' joins claims 1, 2 and 3.
    ''' </summary>
    Private Function 識別符号付展開クレームを作成する(クレーム() As クレーム, ByRef 展開クレーム() As 展開クレーム) As 展開クレーム()
        Dim j As Integer

        For i = 1 To UBound(展開クレーム)
            j = 1
            展開クレーム(i).識別符号付 = ""
            Do While j <= Len(展開クレーム(i).引用関係)
                展開クレーム(i).識別符号付 = 展開クレーム(i).識別符号付 & クレーム(Asc(Mid(展開クレーム(i).引用関係, j, 1)) - 49 + 1).末尾なし
                j = j + 1
            Loop
        Next

        Return 展開クレーム
    End Function

    ''' <summary>
    ''' For each name and each chain, walks the chain's claims in order and records the first 前記
    ''' problem. That is either a first mention that already carries 前記, an unprefixed occurrence
    ''' without 前記 after the name or its head word already appeared in the same claim, or a later
    ''' mention without 前記. Once エラー種別 is set, later findings for that name are ignored.
    ''' </summary>
    Private Function 前記が付いているかをチェックする(名称() As 名称, 展開クレーム() As 展開クレーム, クレーム() As クレーム) As 名称()
        '前記などを付与してないキーワードを捉える


        Dim headWord As String
        Dim firstOccurrence As Boolean

        Dim claimpos As Integer
        Dim QueueKey, QueueTemp As String
        Dim QueueFinalPos As Integer

        Dim CntQueue, cntclaimnum As Integer
        Dim tempClaimNum As Integer

        For n = 0 To UBound(名称)

            With 名称(n)
                ' The head word is the part of the name before its first particle; for example
                ' 第１の部材の端部 gives 第１の部材.
                headWord = のの左の文字(.本体)

                For i = 1 To UBound(展開クレーム)
                    ' Reset for each chain, so every chain is judged from its own first mention.
                    firstOccurrence = True
                    QueueTemp = ""
                    For cntQueue = 1 To Len(展開クレーム(i).引用関係)
                        tempClaimNum = Asc(Mid(展開クレーム(i).引用関係, cntQueue, 1)) - 49 + 1
                        QueueKey = クレーム(tempClaimNum).末尾なし

                        claimpos = 1

                        ' Holds the chain text up to and including the current claim.
                        QueueTemp = QueueTemp & QueueKey

                        cntclaimnum = 1
                        Do

                            claimpos = InStr(claimpos, QueueKey, .検索用, vbBinaryCompare)
                            ' A match at position 1 or 2, or no match, ends the scan of this
                            ' claim, because the 前記 test needs two characters before the match.
                            If claimpos < 3 Then
                                Exit Do
                            End If

                            If firstOccurrence Then
                                If Not String.IsNullOrEmpty(.検索用) Then
                                    ' Takes the chain text up to the first character of the name's
                                    ' first occurrence. If the head word already stands there as a
                                    ' word of its own, the current occurrence is not treated as a
                                    ' first mention. Dictionary names skip this test.
                                    Dim TempLeft As String = Left(QueueTemp, InStr(1, QueueTemp, .検索用, vbBinaryCompare))

                                    QueueFinalPos = 0
                                    If Not .辞書に登録された名称 Then
                                        QueueFinalPos = InStr(TempLeft, headWord, vbBinaryCompare)
                                    End If

                                    If QueueFinalPos > 0 Then
                                        If Not サ変名詞なのか(QueueFinalPos, TempLeft, headWord) AndAlso Not 漢字カナとくっついているのか(QueueFinalPos, TempLeft, headWord) Then
                                            firstOccurrence = False

                                        End If
                                    End If
                                End If


                            End If

                            If firstOccurrence Then

                                ' Checks whether the head word, or the name itself, occurs earlier
                                ' in this claim as a word of its own.
                                Dim wrd_front As Boolean = のの前文字あるか(claimpos, QueueKey, .本体)
                                Dim wrd_simple As Boolean = 前文字あるか(claimpos, QueueKey, .本体)

                                If Not wrd_front AndAlso Not wrd_simple AndAlso String.IsNullOrEmpty(.エラー種別) AndAlso Mid(QueueKey, claimpos - 2, 2).Equals("前記", StringComparison.Ordinal) Then
                                    '開始位置をセットする
                                    .エラー種別 = "先頭前記あり"
                                    .エラー引用関係 = 展開クレーム(i).引用関係
                                    .エラー請求項 = tempClaimNum

                                    ' Occurrence number cntclaimnum in 加工なし is turned into a
                                    ' Description position.
                                    .エラー位置 = 検索位置を読み替える(クレーム(tempClaimNum).開始, クレーム(tempClaimNum).加工なし, .検索用, cntclaimnum)
                                ElseIf Not .辞書に登録された名称 Then
                                    If wrd_front OrElse wrd_simple Then
                                        If String.IsNullOrEmpty(.エラー種別) AndAlso Not Mid(QueueKey, claimpos - 2, 2).Equals("前記", StringComparison.Ordinal) Then
                                            If Not 接頭語を含んでいる(QueueKey, claimpos) Then
                                                '複数あってもとりあえず追加した前記のエラーは含まない

                                                '開始位置をセットする
                                                .エラー種別 = "先頭前記以外が付与"
                                                .エラー引用関係 = 展開クレーム(i).引用関係
                                                .エラー請求項 = tempClaimNum
                                                .エラー位置 = 検索位置を読み替える(クレーム(tempClaimNum).開始, クレーム(tempClaimNum).加工なし, .検索用, cntclaimnum)

                                                Exit Do
                                            End If
                                        End If
                                    End If
                                End If
                                ' Whatever the outcome, later matches in this chain are treated as
                                ' repeat mentions.
                                firstOccurrence = False
                            Else
                                ' Occurrences preceded by a prefix such as 第１の or 複数の are not
                                ' errors.
                                If String.IsNullOrEmpty(.エラー種別) AndAlso Not Mid(QueueKey, claimpos - 2, 2).Equals("前記", StringComparison.Ordinal) Then
                                    '複数あってもとりあえず追加した前記のエラーは含まない
                                    If Not 接頭語を含んでいる(QueueKey, claimpos) Then

                                        '開始位置をセットする
                                        .エラー種別 = "２回目以降前記なし"
                                        .エラー引用関係 = 展開クレーム(i).引用関係
                                        .エラー請求項 = tempClaimNum
                                        .エラー位置 = 検索位置を読み替える(クレーム(tempClaimNum).開始, クレーム(tempClaimNum).加工なし, .検索用, cntclaimnum)
                                        Exit Do
                                    End If
                                End If
                            End If

                            claimpos = claimpos + 1
                            cntclaimnum = cntclaimnum + 1
                            ' At most 500 matches are examined per claim text.
                            If cntclaimnum > 500 Then
                                Exit Do
                            End If
                        Loop

                    Next
                Next
            End With
        Next
        Return 名称
    End Function

    ''' <summary>
    ''' Flags each name, index 0 included, that equals an 抽出辞書 entry.
    ''' </summary>
    Private Function 辞書に登録したワードではないか判定する(名称() As 名称) As 名称()

        Dim i As Integer
        For i = 0 To UBound(名称)
            For Each word As String In 抽出辞書
                If word.Equals(名称(i).本体, StringComparison.Ordinal) Then
                    名称(i).辞書に登録された名称 = True
                End If
            Next
        Next
        Return 名称
    End Function

    ''' <summary>
    ''' Converts the 検索回目-th occurrence of objname in objClaim into a position: the text up to the
    ''' occurrence's first character, with ■ removed, is counted from クレーム開始位置 and then mapped
    ''' through revmap. With 開始 at 100 and the text 【請求項１】前記■Ａ■, the hit is at 9. The first 9
    ''' characters lose one ■ and leave 8, so revmap(107) is read, which is the place of 記 just
    ''' before Ａ.
    ''' </summary>
    Friend Function 検索位置を読み替える(クレーム開始位置 As Integer, objClaim As String, objname As String, 検索回目 As Integer) As Integer
        Dim _pos As Integer
        Dim i As Integer
        Dim Key As String

        For i = 1 To 検索回目
            _pos = InStr(_pos + 1, objClaim, objname, vbBinaryCompare)
        Next
        Key = Left(objClaim, _pos)
        _pos = クレーム開始位置 + Len(Key.Replace("■", "")) - 1

        Return revmap(_pos)
    End Function

    ''' <summary>
    ''' Walks the claims in order. Each independent claim sets the reference tail, and a following
    ''' claim is flagged when its tail differs and its raw text does not contain 記載の plus the
    ''' reference tail. Claim 1 ending in 装置 and claim 2 ending in 方法, with no 記載の装置 in claim 2,
    ''' flags claim 2.
    ''' </summary>
    Private Function 末尾エラーを検出する(クレーム() As クレーム, 末尾文字() As String) As クレーム()

        'クレームに含まれる文字としてのマップを作成して比較

        Dim SrFinalClaim As String
        SrFinalClaim = ""

        For CmNo = 1 To NumberOfClaims

            'クレームkの定義用クレームナンバを抜き出して末尾を取得　取得した末尾がkと一致するか
            If クレーム(CmNo).独立項 Then
                SrFinalClaim = 末尾文字(CmNo)
            End If
            If Not SrFinalClaim.Equals(末尾文字(CmNo), StringComparison.Ordinal) Then
                If Not クレーム(CmNo).加工なし.Contains("記載の" & SrFinalClaim) Then
                    クレーム(CmNo).末尾エラー = True
                End If
            End If
        Next

        Return クレーム
    End Function

    ''' <summary>
    ''' True when the three characters before 検索位置 lie inside the prefix list of 各々の, 第Ｎの, 複数の, 所定の,
    ''' 他の and similar prefixes. Positions below 4 return False.
    ''' </summary>
    Private Function 接頭語を含んでいる(ClaimStr As String, 検索位置 As Integer) As Boolean


        If 検索位置 < 4 Then
            Return False
        ElseIf InStr("各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の", Mid(ClaimStr, 検索位置 - 3, 3), vbBinaryCompare) = 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The same test as 前文字あるか, applied to the head word of Keyword.
    ''' </summary>
    Private Function のの前文字あるか(CurrentPos As Integer, obj As String, Keyword As String) As Boolean

        Return 前文字あるか(CurrentPos, obj, のの左の文字(Keyword))

    End Function

    ''' <summary>
    ''' Looks in obj up to CurrentPos for Keyword standing as a word of its own, meaning not
    ''' followed by a さ-row kana and not glued to a neighbouring word. After a rejected match, the
    ''' text is cut to start two characters past the match start and searched again. A match at the
    ''' first character of the remaining text counts as none.
    ''' </summary>
    Private Function 前文字あるか(CurrentPos As Integer, obj As String, Keyword As String) As Boolean

        '掃引検索
        Dim sub_left As String = Left(obj, CurrentPos)
        Dim FindKey As Integer
        Do
            FindKey = InStr(sub_left, Keyword, vbBinaryCompare)
            If FindKey <= 1 Then
                Return False
            ElseIf FindKey > 0 Then
                If Not サ変名詞なのか(FindKey, sub_left, Keyword) AndAlso Not 漢字カナとくっついているのか(FindKey, sub_left, Keyword) Then
                    Return True
                End If
                'サ変名詞なのかを満たさない場合ループに残る
            End If
            sub_left = Right(sub_left, Len(sub_left) - FindKey - 1)
        Loop
        Return False


    End Function

    ''' <summary>
    ''' True when Keyword at CurrentPos is glued to a neighbouring word. On the left, that is a
    ''' kanji, katakana, digit or ー other than 記, 該, 各, 略, 第 or 至. On the right, it is a kanji or
    ''' katakana other than the listed position words, の, 及 or 又. One ■ on either side is looked
    ''' through, and position 1 also gives True.
    ''' </summary>
    Private Function 漢字カナとくっついているのか(CurrentPos As Integer, obj As String, Keyword As String) As Boolean


        If CurrentPos < 2 Then
            Return True
        End If

        Dim leftTxt As String = Mid(obj, CurrentPos - 1, 1)
        If leftTxt.Equals("■", StringComparison.Ordinal) AndAlso CurrentPos > 2 Then
            leftTxt = Mid(obj, CurrentPos - 2, 1)
        End If

        If Not leftTxt Like "[記該各略第至]" Then
            If leftTxt Like "[一-鶴ァ-ヴ０-９0-9ー]" Then
                Return True
            End If
        End If

        Dim Rightchar As String = Mid(obj, (CurrentPos + Len(Keyword)), 1)
        Dim Rightword As String = Mid(obj, (CurrentPos + Len(Keyword)), 2)

        If Rightchar.Equals("■", StringComparison.Ordinal) Then
            Rightchar = Mid(obj, (CurrentPos + Len(Keyword) + 1), 1)
            Rightword = Mid(obj, (CurrentPos + Len(Keyword) + 1), 2)
        End If

        If Rightchar Like "[一-鶴ァ-ヴー]" _
                   AndAlso InStr(1, "外内中上下毎時以用側等の及又", Rightchar, vbBinaryCompare) = 0 _
                   AndAlso InStr(1, "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士", Rightword, vbBinaryCompare) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Keyword up to its first particle, 、 or ■, but a の that completes a prefix such as
    ''' 第１の does not stop it, so 第１の部材の端部 gives 第１の部材. Unless the result lies inside the prefix
    ''' list, trailing position words are then removed.
    ''' </summary>
    Private Function のの左の文字(Keyword As String) As String
        '記載のＡに記載のＢ＝Ｂ
        '記載のＡによる作用　＊無視せざるを得ない
        Dim temp As String = ""

        For k = 1 To Len(Keyword)
            If InStr(1, "よとにへをではがだ、の■", Mid(Keyword, k, 1), vbBinaryCompare) > 0 AndAlso
                InStr(1, "各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の", Right(temp, 2), vbBinaryCompare) = 0 Then

                Exit For

            End If
            temp = temp & Mid(Keyword, k, 1)
        Next
        '先走りキーワード対策　削除した場合１文字も残さないとそれ以降の先頭からとして計算されるため
        If InStr(1, "各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の", temp, vbBinaryCompare) = 0 Then
            temp = 右に余計な文字があったら取る(temp)

        End If

        Return temp
    End Function


    ''' <summary>
    ''' Removes one trailing two-character position word such as 内側, 以下 or 乃至, then one trailing
    ''' character from 外内中上下毎時以用側等の. 装置の内側 becomes 装置の and then 装置. The lists are matched as
    ''' substrings, so a pair that straddles two entries also counts.
    ''' </summary>
    Private Function 右に余計な文字があったら取る(Keyword As String) As String
        Dim temp As String = Keyword
        If Len(temp) >= 2 AndAlso InStr(1, "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士", Right(temp, 2), vbBinaryCompare) > 0 Then
            '経由点の外の　とか先頭に来ないものは経由点の外⊂外　で判定しないと

            temp = Left(temp, Len(temp) - 2)

        End If

        If Len(temp) >= 1 AndAlso InStr(1, "外内中上下毎時以用側等の", Right(temp, 1), vbBinaryCompare) > 0 Then
            temp = Left(temp, Len(temp) - 1)
        End If

        Return temp
    End Function

    ''' <summary>
    ''' True when a さ-row kana follows Keyword, looking through one ■.
    ''' </summary>
    Private Function サ変名詞なのか(CurrentPos As Integer, obj As String, Keyword As String) As Boolean


        Dim Rightword As String = Mid(obj, CurrentPos + Len(Keyword), 1)
        '四角のチェク
        If Rightword <> "■" Then
            If Rightword Like "[さしすせそざじずぜぞ]" Then
                Return True
            End If
        ElseIf Mid(obj, CurrentPos + Len(Keyword) + 1, 1) Like "[さしすせそざじずぜぞ]" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clears the error kind and error chain of each name whose search form equals ■tail■ for some
    ''' tail in 末尾リスト. エラー位置 is left as it was, and ClaimAssist then paints the name as a plain
    ''' keyword.
    ''' </summary>
    Private Function 末尾で使用されている文字のエラーを外す(名称() As 名称, 末尾リスト() As String) As 名称()

        If 末尾リスト Is Nothing Then
            Return 名称
        End If
        '末尾で使われている名称を含む場合
        For n = 0 To UBound(名称)

            For i = 0 To UBound(末尾リスト)
                If 名称(n).検索用 = "■" & 末尾リスト(i) & "■" Then
                    名称(n).エラー種別 = ""

                    名称(n).エラー引用関係 = ""
                End If
            Next
        Next

        Return 名称
    End Function


End Module
