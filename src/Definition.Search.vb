' Helpers for locating and cutting out pieces of the application text held in the module's
' Description string and in the open Word document. Section ranges come from a list of 書類名 entries
' with start positions, and block ends come from the nearest following heading marker. Position
' scanners then walk left or right from an index with Like patterns or regular expressions.
' Reference signs become Double sort keys, and Keyword arrays are sorted and checked for
' duplicates. The rest reads the main story with revisions shown, toggles the ribbon and page
' background through objApp and objDoc, and switches an add-in's registry LoadBehavior.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Partial Module Definition
    ''' <summary>
    ''' Like-pattern classes that each test one character: 正規数字 matches a full- or half-width digit,
    ''' and 正規英字 matches a full- or half-width Latin or Greek letter.
    ''' </summary>
    Friend Const 正規数字 As String = "[０-９0-9]"
    Friend Const 正規英字 As String = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
    ''' <summary>
    ''' Returns the start and end offsets of the section named ObjStr. A section runs from its
    ''' entry's 開始位置 to one before the next entry's start, or to Len(Description) for the last
    ''' entry. The flag matters only when the list is Nothing; a name that is not found, or any
    ''' exception, gives 0 to 0. The loops do not stop at a match, so if a name occurs twice the
    ''' last occurrence wins.
    ''' </summary>
    Friend Function 書類範囲を取得する(ByVal ObjStr As String, ByVal 書類名リスト() As 書類名, Optional ByVal 検出されない場合には全範囲を返す As Boolean = False) As 文書範囲
        Dim DocSentense As 文書範囲
        Try
            If 書類名リスト Is Nothing Then
                If 検出されない場合には全範囲を返す Then
                    DocSentense.開始 = 0
                    DocSentense.終了 = Len(Description)
                    Return DocSentense
                Else
                    DocSentense.開始 = 0
                    DocSentense.終了 = 0
                    Return DocSentense
                End If
            Else
                ' Asking for 特許願 also accepts a 実用新案登録願 entry, so both application kinds are found
                ' under one name.
                If ObjStr.Equals("特許願") Then
                    For iCount As Integer = 0 To UBound(書類名リスト)
                        If 書類名リスト(iCount).書類名のみ.Equals("特許願") OrElse 書類名リスト(iCount).書類名のみ.Equals("実用新案登録願") Then
                            DocSentense.開始 = 書類名リスト(iCount).開始位置
                            If iCount = UBound(書類名リスト) Then
                                DocSentense.終了 = Len(Description)
                            Else
                                ' Example: with entries starting at 1, 300 and 900, matching the
                                ' second entry gives 300 to 899.
                                DocSentense.終了 = 書類名リスト(iCount + 1).開始位置 - 1
                            End If
                        End If
                    Next
                Else
                    For iCount As Integer = 0 To UBound(書類名リスト)
                        If 書類名リスト(iCount).書類名のみ.Equals(ObjStr) Then
                            DocSentense.開始 = 書類名リスト(iCount).開始位置
                            If iCount = UBound(書類名リスト) Then
                                DocSentense.終了 = Len(Description)
                            Else
                                DocSentense.終了 = 書類名リスト(iCount + 1).開始位置 - 1
                            End If
                        End If
                    Next
                End If
            End If
            Return DocSentense
        Catch ex As Exception
            DocSentense.開始 = 0
            DocSentense.終了 = 0
            Return DocSentense
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based position where the block after StartPosition ends. The English claims
    ''' heading is used only when both it and the Abstruct marker are found after StartPosition and
    ''' the claims heading comes first. Otherwise the earliest of the Japanese heading and
    ''' document-name markers wins, and Len(Desc) is returned when none is found. StartPosition is
    ''' ByRef but is not changed.
    ''' </summary>
    Friend Function ブロックの末尾を取得する(ByRef StartPosition As Integer, ByVal Desc As String) As Integer
        Dim EndPos As Integer = InStr(StartPosition + 1, Desc, "What is claimed is", vbTextCompare)
        Dim NextPos As Integer = InStr(StartPosition + 1, Desc, "Abstruct", vbTextCompare)
        If EndPos < NextPos AndAlso EndPos > 0 Then
            Return EndPos
        Else
            Dim NextStartPosition As Integer
            If StartPosition <> 0 Then
                NextStartPosition = StartPosition + 1
            Else
                NextStartPosition = 1
            End If
            ' Markers other than the 【 headings are preceded by vbCr, so those words count only at
            ' a line start. Each InStr yields 0 when its marker is absent, and the loop below
            ' skips those zeros.
            Dim arrayEndPos() As Integer = {
                InStr(NextStartPosition, Desc, "【書類", vbTextCompare),
                InStr(NextStartPosition, Desc, "【発明", vbTextCompare),
                InStr(NextStartPosition, Desc, "【考案", vbTextCompare),
                InStr(NextStartPosition, Desc, "【課題", vbTextCompare),
                InStr(NextStartPosition, Desc, "【図面", vbTextCompare),
                InStr(NextStartPosition, Desc, "【符号", vbTextCompare),
                InStr(NextStartPosition, Desc, "【産業", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "（意見", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "（補正", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "　（意見", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "特許願" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "実用新案登録願" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "意匠願" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "商標登録願" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "補正書", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "意見書", vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "特許請求の範囲" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "請求の範囲" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "実用新案登録請求の範囲" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "要約書" & vbCr, vbTextCompare),
                InStr(NextStartPosition, Desc, vbCr & "図面" & vbCr, vbTextCompare)
}
            ' 1000000 is a sentinel meaning no marker was found, so a hit at or beyond that offset
            ' is also ignored. Example: hits of 0, 120 and 85 give 85.
            Dim MinEndPos As Integer = 1000000
            ' The loop reuses EndPos as its control variable; its earlier value is no longer
            ' needed on this path.
            For Each EndPos In arrayEndPos
                If EndPos <> 0 AndAlso EndPos < MinEndPos Then
                    MinEndPos = EndPos
                End If
            Next
            If MinEndPos = 1000000 Then
                Return Len(Desc)
            Else
                Return MinEndPos
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the main story text with tracked revisions shown, passed through 改行を整える, and then
    ''' restores the previous ShowRevisions setting. If Word raises an error, the Description
    ''' already held by the module is returned instead.
    ''' </summary>
    Friend Function GetDescription() As String
        Try
            ' The setting is captured first, so it is switched back off only when it was off on
            ' entry.
            Dim ShowRevisions As Boolean = objDoc.ShowRevisions
            If ShowRevisions = False Then objDoc.ShowRevisions = True
            Dim SWStr As String = 改行を整える(objDoc.StoryRanges(Word.WdStoryType.wdMainTextStory).Text)
            If ShowRevisions = False Then objDoc.ShowRevisions = False
            Return SWStr
        Catch
            Return Description
        End Try
    End Function

    ''' <summary>
    ''' Reports whether HKCU\Software\VB and VBA Program Settings\RKey1 has a direct subkey named
    ''' exactly RKey2; a missing RKey1 key gives False. This is the registry area that VB's
    ''' SaveSetting writes to.
    ''' </summary>
    Friend Function RegSubkeyCheck(ByRef RKey1 As String, ByRef RKey2 As String) As Boolean

        Dim FRet = False

        Dim SubKeyPath As String = "Software\VB and VBA Program Settings\" & RKey1

        Dim ResKey As Microsoft.Win32.RegistryKey

        ResKey = Registry.CurrentUser.OpenSubKey(SubKeyPath)

        If ResKey Is Nothing = False Then

            Dim SubKeyStr As String() = ResKey.GetSubKeyNames
            ' The key can be closed before the loop because only the returned name array is used.
            ResKey.Close()

            For Each Str As String In SubKeyStr
                If Str = RKey2 Then
                    FRet = True
                End If
            Next Str
        End If

        Return FRet

    End Function

    ''' <summary>
    ''' Rewrites the add-in's LoadBehavior under HKCU only when it is exactly 3, writing 2. A
    ''' missing value reads as 0 through CInt and, like any other value, is left as is.
    ''' </summary>
    Friend Sub ライト版アドインの読み込みを停止する()
        Dim PbSubkey As String = "SOFTWARE\Microsoft\Office\Word\Addins\PatentBoothLite"
        Dim LoadKey As String = "LoadBehavior"

        Dim LoadBehavior As Integer
        Dim ReadKey As RegistryKey = Registry.CurrentUser.OpenSubKey(PbSubkey, False)
        If ReadKey IsNot Nothing Then
            LoadBehavior = CInt(ReadKey.GetValue(LoadKey))
            ReadKey.Close()
            If LoadBehavior = 3 Then
                Dim WriteKey As RegistryKey = Registry.CurrentUser.OpenSubKey(PbSubkey, True)
                WriteKey.SetValue(LoadKey, 2)
                WriteKey.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the method above: it changes LoadBehavior from exactly 2 to 3 and leaves every
    ''' other value alone.
    ''' </summary>
    Friend Sub ライト版アドインの読み込みを開始する()
        Dim PbSubkey As String = "SOFTWARE\Microsoft\Office\Word\Addins\PatentBoothLite"
        Dim LoadKey As String = "LoadBehavior"

        Dim LoadBehavior As Integer
        Dim ReadKey As RegistryKey = Registry.CurrentUser.OpenSubKey(PbSubkey, False)
        If ReadKey IsNot Nothing Then
            LoadBehavior = CInt(ReadKey.GetValue(LoadKey))
            ReadKey.Close()
            If LoadBehavior = 2 Then
                Dim WriteKey As RegistryKey = Registry.CurrentUser.OpenSubKey(PbSubkey, True)
                WriteKey.SetValue(LoadKey, 3)
                WriteKey.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns a reference sign into a Double sort key. With one to five leading digits, the number
    ''' is the integer part, and each following character up to 、 adds its narrowed Asc code times
    ''' 0.01 raised to its 1-based position; for example, "10a" gives 10 + 97 × 0.01^3 = 10.000097.
    ''' Otherwise every character up to 、 is weighted that way times 10^15; for example, "A" gives
    ''' 65 × 10^13 = 6.5 × 10^14, which sorts such signs after the numeric ones.
    ''' </summary>
    Friend Function 符号数字変換(符号 As String) As Double
        Dim sg As String = ""
        Dim rtn As Double = 0
        Dim j As Integer
        For j = 1 To Len(符号)
            If Mid(符号, j, 1) Like 正規数字 Then
                sg = sg & Mid(符号, j, 1)
            Else
                Exit For
            End If
        Next
        ' Here j is still the position of the first non-digit, so the suffix loop starts there. If
        ' the whole sign was digits, j is past the end and no suffix is added.
        If String.IsNullOrEmpty(sg) = False And Len(sg) < 6 Then
            rtn = CDbl(sg)
            For j = j To Len(符号)
                If Mid(符号, j, 1) = "、" Then
                    Exit For
                ElseIf Mid(符号, j, 1) Like 正規英字 Then
                    rtn = rtn + Asc(StrConv(Mid(符号, j, 1), vbNarrow)) * 0.01 ^ j
                Else
                    rtn = rtn + Asc(StrConv(Mid(符号, j, 1), vbNarrow)) * 0.01 ^ j
                End If
            Next
        Else
            For j = 1 To Len(符号)
                If Mid(符号, j, 1) = "、" Then
                    Exit For
                ElseIf Mid(符号, j, 1) Like 正規英字 Then
                    rtn = rtn + Asc(StrConv(Mid(符号, j, 1), vbNarrow)) * (10 ^ 15) * 0.01 ^ j
                Else
                    rtn = rtn + Asc(StrConv(Mid(符号, j, 1), vbNarrow)) * (10 ^ 15) * 0.01 ^ j
                End If
            Next
        End If
        Return rtn
    End Function


    ''' <summary>
    ''' Counts case-insensitive occurrences by cutting the text just after the start of each hit, so
    ''' overlapping hits count: "aaa" holds "aa" twice. With the stop flag the count ends at 2 as
    ''' soon as a second hit is seen. An empty search string matches at every position, so the
    ''' result is the text length.
    ''' </summary>
    Friend Function 文字の個数を調べる(ByVal 全体の文書 As String, ByVal 含まれる文字 As String, Optional ByVal 複数あることが分かったらそこでストップ As Boolean = False) As Integer
        Dim 名前格納用文書 As String = 全体の文書
        Dim 検出文字の場所 As Integer
        Dim 検出文字数 As Integer = 0
        Do While Len(名前格納用文書) > 0
            検出文字の場所 = InStr(1, 名前格納用文書, 含まれる文字, vbTextCompare)
            If 検出文字の場所 = 0 Then
                Exit Do
            Else
                名前格納用文書 = Mid(名前格納用文書, 検出文字の場所 + 1, Len(名前格納用文書) - 検出文字の場所)
                検出文字数 += 1
                If 複数あることが分かったらそこでストップ AndAlso 検出文字数 > 1 Then
                    Exit Do
                End If
            End If
        Loop
        Return 検出文字数
    End Function

    ''' <summary>
    ''' Drops everything before the last occurrence of 検出文字. Example with "abc、def" and "、": the hit
    ''' is at 4, so True returns "def" and False returns "、def". True removes only the first
    ''' character of the match, so a longer 検出文字 keeps its tail. If サーチ対象 is not longer than 検出文字,
    ''' or there is no hit, the input is returned unchanged.
    ''' </summary>
    Public Function 検出文字から左を削除する(ByVal サーチ対象 As String, ByVal 検出文字 As String, Optional ByVal 検出文字を含む As Boolean = False) As String
        If Len(サーチ対象) - Len(検出文字) <= 0 Then
            Return サーチ対象
        End If
        Dim 開始位置 As Integer = InStrRev(サーチ対象, 検出文字)
        If 開始位置 = 0 Then
            Return サーチ対象
        Else
            If 検出文字を含む Then
                Return Right(サーチ対象, Len(サーチ対象) - 開始位置)
            Else
                Return Right(サーチ対象, Len(サーチ対象) - 開始位置 + 1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the run of characters ending at EndPosition that match the Like pattern, found by
    ''' stepping left until a character fails or the start is passed. The character at EndPosition
    ''' is itself not tested and is included whenever EndPosition is in range. Example: with "図10の",
    ''' EndPosition 3 and 正規数字, position 2 matches and position 1 fails, so "10" is returned. An
    ''' out-of-range EndPosition gives an empty string.
    ''' </summary>
    Friend Function 逆の逆検索で取得する(ByRef Sentense As String, ByRef EndPosition As Integer, 取得する文字の正規表現 As String) As String
        逆の逆検索で取得する = ""
        Dim searchStartPosition As Integer = EndPosition
        Do
            searchStartPosition -= 1
        Loop While searchStartPosition >= 1 AndAlso Mid(Sentense, searchStartPosition, 1) Like 取得する文字の正規表現
        searchStartPosition += 1
        If searchStartPosition > 0 And EndPosition <= Len(Sentense) And EndPosition - searchStartPosition >= 0 Then
            逆の逆検索で取得する = Mid(Sentense, searchStartPosition, EndPosition - searchStartPosition + 1)
        End If
    End Function

    ''' <summary>
    ''' The opposite walk: it steps left from EndPosition until a character matches the cut pattern.
    ''' It returns the text after that character up to EndPosition, or from the start when no cut
    ''' character is found. Example: with "本発明の装置10", EndPosition 8 and pattern [の], the の at 4
    ''' stops the walk, so "装置10" is returned.
    ''' </summary>
    Friend Function 逆検索で取得する(ByRef Sentense As String, ByRef EndPosition As Integer, 切断キーワードの正規表現 As String) As String

        逆検索で取得する = ""

        Dim searchStartPosition As Integer = EndPosition
        Do
            searchStartPosition -= 1
        Loop While searchStartPosition <> 0 AndAlso Not Mid(Sentense, searchStartPosition, 1) Like 切断キーワードの正規表現
        searchStartPosition += 1
        If searchStartPosition > 0 AndAlso EndPosition <= Len(Sentense) AndAlso EndPosition - searchStartPosition >= 0 Then
            逆検索で取得する = Mid(Sentense, searchStartPosition, EndPosition - searchStartPosition + 1)
        End If

    End Function

    ''' <summary>
    ''' Finds the nearest window of 判定文字数 characters to the left that contains a regex match, and
    ''' returns the position of that window's last character. The first window tested ends at
    ''' CurrentPosition - 2, and each later window is one character further left. Example: with
    ''' width 1 and CurrentPosition 10, positions 8, 7 and so on are tested, and a hit at 5 returns
    ''' 5. If the walk reaches the start without a hit, the result is 判定文字数 - 1.
    ''' </summary>
    Friend Function 前方の位置を取得する(ByVal Sentense As String, ByVal CurrentPosition As Integer, 正規表現 As String, 判定文字数 As Integer) As Integer

        Dim BasePosition As Integer = CurrentPosition - 判定文字数
        Do
            BasePosition -= 1
        Loop While BasePosition >= 1 AndAlso Not Regex.IsMatch(Mid(Sentense, BasePosition, 判定文字数), 正規表現)
        Return BasePosition + 判定文字数 - 1

    End Function

    ''' <summary>
    ''' Scans right from CurrentPosition + 1 and returns the start of the first window that contains
    ''' a regex match, whereas the backward version returns a window's end. If nothing matches
    ''' earlier, Len(Sentense) is returned without being tested. Example: with "ABC12",
    ''' CurrentPosition 1, pattern \d and width 1, B and C fail and 1 at position 4 matches, so the
    ''' result is 4.
    ''' </summary>
    Friend Function 後方の位置を取得する(ByVal Sentense As String, ByVal CurrentPosition As Integer, 正規表現 As String, 判定文字数 As Integer) As Integer

        Dim BasePosition As Integer = CurrentPosition
        Dim SentenseLen As Integer = Len(Sentense)
        Do
            BasePosition += 1
        Loop While BasePosition < SentenseLen AndAlso Not Regex.IsMatch(Mid(Sentense, BasePosition, 判定文字数), 正規表現)
        Return BasePosition

    End Function

    ''' <summary>
    ''' Returns the index of the arrayIndex entry whose last case-insensitive occurrence in Sentense
    ''' lies furthest right. On equal positions the later index wins. When nothing is found the
    ''' result is 0, the same as a hit for entry 0. Example: {"図1","図2"} in "図1と図2" gives 1.
    ''' </summary>
    Friend Function 最も近いIndexOf図番を取得する(Sentense As String, arrayIndex() As String) As Integer
        Dim MinIndexOf As Integer
        Dim MinIndex As Integer
        For i As Integer = 0 To UBound(arrayIndex)
            Dim IndexOfFig As Integer = InStrRev(Sentense, arrayIndex(i), -1, vbTextCompare)
            If IndexOfFig <> 0 AndAlso IndexOfFig >= MinIndexOf Then
                MinIndexOf = IndexOfFig
                MinIndex = i
            End If
        Next
        最も近いIndexOf図番を取得する = MinIndex
    End Function

    ''' <summary>
    ''' Exchange sort, ascending by 距離: each outer pass swaps the smallest remaining value into
    ''' position pass1. The caller's array is reordered and also returned. Equal distances may
    ''' change order, and an empty array passes through untouched.
    ''' </summary>
    Friend Function SortKeywordsOf距離(ArrayValue() As Keyword) As Keyword()

        If ArrayValue Is Nothing Then
            Throw New ArgumentNullException("ArrayValue")
        End If
        For pass1 As Integer = 0 To UBound(ArrayValue)
            For pass2 As Integer = UBound(ArrayValue) To pass1 Step -1
                If ArrayValue(pass1).距離 > ArrayValue(pass2).距離 Then
                    Dim memory As Keyword = ArrayValue(pass1)
                    ArrayValue(pass1) = ArrayValue(pass2)
                    ArrayValue(pass2) = memory
                End If
            Next pass2
        Next pass1
        Return ArrayValue

    End Function

    ''' <summary>
    ''' Same exchange sort by key, but starting at index 1, so element 0 stays in place. This
    ''' matches the duplicate checks below, which also skip index 0.
    ''' </summary>
    Friend Function SortKeywordsOfKeyFrom1(ByRef arrayValue() As Keyword) As Keyword()

        If arrayValue Is Nothing Then
            Throw New ArgumentNullException("arrayValue")
        End If

        Dim Memory As Keyword

        For pass1 As Integer = 1 To UBound(arrayValue)

            For pass2 As Integer = UBound(arrayValue) To pass1 Step -1

                If arrayValue(pass1).key > arrayValue(pass2).key Then

                    Memory = arrayValue(pass1)
                    arrayValue(pass1) = arrayValue(pass2)
                    arrayValue(pass2) = Memory

                End If

            Next pass2

        Next pass1

        Return arrayValue

    End Function

    ''' <summary>
    ''' Same as SortKeywordsOfKeyFrom1, except that element 0 takes part in the sort.
    ''' </summary>
    Friend Function SortKeywordsOfKeyFrom0(ByRef arrayValue() As Keyword) As Keyword()

        If arrayValue Is Nothing Then
            Throw New ArgumentNullException("arrayValue")
        End If

        Dim Memory As Keyword

        For pass1 As Integer = 0 To UBound(arrayValue)

            For pass2 As Integer = UBound(arrayValue) To pass1 Step -1

                If arrayValue(pass1).key > arrayValue(pass2).key Then

                    Memory = arrayValue(pass1)
                    arrayValue(pass1) = arrayValue(pass2)
                    arrayValue(pass2) = Memory

                End If

            Next pass2

        Next pass1

        Return arrayValue

    End Function

    ''' <summary>
    ''' True when any Keyword from index 1 upward has exactly this 名称. Index 0 is never compared.
    ''' </summary>
    Friend Function 名称の重複を確認する(Keyword() As Keyword, 名称 As String) As Boolean
        Dim FResult As Boolean = False
        For i As Integer = 1 To UBound(Keyword)
            If 名称 = Keyword(i).名称 Then
                FResult = True
                Exit For
            End If
        Next
        Return FResult
    End Function

    ''' <summary>
    ''' Same check as 名称の重複を確認する, applied to 符号.
    ''' </summary>
    Friend Function 符号の重複を確認する(Keyword() As Keyword, 符号 As String) As Boolean
        Dim FResult As Boolean = False
        For i As Integer = 1 To UBound(Keyword)
            If 符号 = Keyword(i).符号 Then
                FResult = True
                Exit For
            End If
        Next
        Return FResult

    End Function

    ''' <summary>
    ''' GetPressedMso on MinimizeRibbon is True while the ribbon is minimized, so the toggle runs
    ''' only when that state equals リボン. True expands a minimized ribbon, and False minimizes an
    ''' expanded one. The state read before toggling is kept in the module's Ribbon field, and COM
    ''' errors are ignored.
    ''' </summary>
    Friend Sub リボンを出す(ByVal リボン As Boolean)
        If objApp Is Nothing Then Exit Sub
        Try
            Ribbon = objApp.CommandBars.GetPressedMso("MinimizeRibbon")
            If Ribbon.Equals(リボン) Then
                objApp.CommandBars.ExecuteMso("MinimizeRibbon")
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' 黒色にする selects the background: 1 is black, -1 is white, and 0 toggles based on whether the
    ''' fill's ForeColor is currently black. Other values leave the background as it is. The fill is
    ''' set in web view and again in print view, and the window's starting view type is restored at
    ''' the end. Any error is swallowed.
    ''' </summary>
    Friend Sub 背景色を変える(Optional 黒色にする As Integer = 0)
        Try
            If objDoc Is Nothing Then Exit Sub
            Const ThemeIndex1 = Microsoft.Office.Interop.Word.WdThemeColorIndex.wdThemeColorText1
            Const ThemeIndex2 = Microsoft.Office.Interop.Word.WdThemeColorIndex.wdThemeColorBackground1
            Const BlackPane = Microsoft.Office.Interop.Word.WdViewType.wdWebView
            Const WhitePaper = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
            ' 開始時の仮想原稿用紙
            Dim Paper As Microsoft.Office.Interop.Word.WdViewType = objDoc.ActiveWindow.View.Type
            With objDoc.Background.Fill
                If 黒色にする = 1 OrElse (黒色にする = 0 And Not .ForeColor.RGB = RGB(0, 0, 0)) Then                      '黒背景にする
                    objDoc.ActiveWindow.View.Type = BlackPane '黒色にするため
                    .Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                    .ForeColor.RGB = RGB(0, 0, 0)
                    objDoc.ActiveWindow.View.Type = WhitePaper    '白色にするため
                    objDoc.ActiveWindow.View.DisplayBackgrounds = True
                    ' In print view the black case uses theme colour Text1 rather than the fixed
                    ' RGB value set in web view.
                    .ForeColor.ObjectThemeColor = ThemeIndex1
                    .ForeColor.TintAndShade = 0
                    .Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                    .Solid()
                ElseIf 黒色にする = -1 OrElse (黒色にする = 0 And .ForeColor.RGB = RGB(0, 0, 0)) Then                                  '白背景にする
                    objDoc.ActiveWindow.View.Type = BlackPane '黒色にするため
                    .ForeColor.ObjectThemeColor = ThemeIndex2
                    .ForeColor.TintAndShade = 0
                    .Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                    .Solid()
                    objDoc.ActiveWindow.View.Type = WhitePaper    '白色にするため
                    objDoc.ActiveWindow.View.DisplayBackgrounds = True
                    .ForeColor.ObjectThemeColor = ThemeIndex2
                    .ForeColor.TintAndShade = 0
                    .Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                    .Solid()
                End If
            End With
            ' 開始時の表示に戻る
            objDoc.ActiveWindow.View.Type = Paper
        Catch
        End Try

    End Sub

End Module
