Imports System.Text.RegularExpressions

Partial Module Definition


    ''' <summary>
    ''' Builds the patent filing HTML in three stages. First it collects the drawing descriptions
    ''' and the user's image files, and it stops with a message if their counts differ. Next it
    ''' saves a filtered-HTML copy of the document as PatentApplication.htm beside it. Last it
    ''' rewrites that copy so a 【書類名】図面 section, listing each description followed by its image,
    ''' sits just before the closing tags. EndProc(False, True, True) runs on every exit path.
    ''' </summary>
    Friend Sub 特許出願用ファイルを出力する()

        StartProc(True, True, False, True)

        Description = GetDescription()

        NoRevDescription = GetNoRevDescription()

        実施形態範囲 = 実施形態範囲を取得する()

        図面文字 = 図面の説明文字を取得する()

        ' IndexOfDrawings must hold text by this point, since the drawing entries are cut from it.
        If String.IsNullOrEmpty(IndexOfDrawings) Then
            MsgBox("【図面の説明】から図番を取得できませんでした。")
            EndProc(False, True, True)
            Exit Sub
        End If

        ' An "@" goes between each directly adjacent "】【" pair, and the text is split there. For
        ' example, "X】【Y】【Z" gives "X】", "【Y】" and "【Z", one piece per drawing entry.
        IndexOfDrawings = Replace(IndexOfDrawings, "】【", "】@【")
        Dim 図面解説() As String = Split(IndexOfDrawings, "@")
        Dim 画像ファイル() = 図面ファイルを取得する()

        ' When the dialog is cancelled, 図面ファイルを取得する returns a one-element array holding Nothing,
        ' so checking element 0 detects the cancel.
        If String.IsNullOrEmpty(画像ファイル(0)) Then
            EndProc(False, True, True)
            Exit Sub
        End If

        ' Descriptions and images are paired by index when the HTML is built, so their counts must
        ' match exactly.
        If 図面解説.Length <> 画像ファイル.Length Then
            MsgBox("図面の画像ファイルの数と明細書の図面の数が一致しません。")
            EndProc(False, True, True)
            Exit Sub
        End If

        Dim RefKeyword(UBound(画像ファイル)) As Keyword

        ' 符号 keeps the full file name for the IMG tag. The key is built from the base name with
        ' everything but letters and digits removed. If stripping leaves nothing, the key falls
        ' back to the whole base name.
        For i As Integer = 0 To UBound(画像ファイル)
            RefKeyword(i).符号 = System.IO.Path.GetFileName(画像ファイル(i))
            Dim str = System.IO.Path.GetFileNameWithoutExtension(画像ファイル(i))
            Dim keystr = 英数字以外を削除する(System.IO.Path.GetFileNameWithoutExtension(画像ファイル(i)))
            If String.IsNullOrEmpty(keystr) Then keystr = str
            RefKeyword(i).key = 符号数字変換(keystr)
        Next

        ' The order after sorting by key decides which image goes under which description: image i
        ' goes with description i.
        RefKeyword = SortKeywordsOfKeyFrom0(RefKeyword)

        ' The paths are converted so that File.Copy and the stream classes receive a local
        ' file-system path rather than a cloud address.
        Dim CurrentFile = ConvertPath(objDoc.FullName)
        Dim NewFile = ConvertPath(objDoc.Path & "\PatentApplication.htm")

        Dim newhtmcode As String

        Dim enc As System.Text.Encoding =
            System.Text.Encoding.GetEncoding("Shift_JIS")
        ' The IMG SRC values are bare file names, so the browser resolves them relative to the
        ' folder of PatentApplication.htm.
        Dim drawingHtml As String = "【書類名】図面<br>" & vbCr
        Htmlファイルを作成する(CurrentFile, NewFile)

        Try
            Using sr As New System.IO.StreamReader(NewFile, enc)
                Dim oldcode As String = sr.ReadToEnd()
                ' The heading produced by Word is removed, because drawingHtml adds its own
                ' 【書類名】図面 heading at the end. "</body>" is also dropped so the section can be
                ' placed inside the body.
                oldcode = oldcode.Replace("【書類名】図面", "")
                oldcode = oldcode.Replace("</body>", "")
                For i = 0 To UBound(図面解説)
                    drawingHtml &= 図面解説(i) & "<br>" & vbCr & "<IMG SRC=""" & RefKeyword(i).符号 & """ ><br>" & vbCr
                Next
                drawingHtml &= "</body>" & vbCr & "</html>"
                ' The drawing section, together with fresh closing tags, takes the place of
                ' "</html>". If that tag were missing, nothing would be appended.
                newhtmcode = oldcode.Replace("</html>", drawingHtml)
                sr.Close()
            End Using
        Catch
            MsgBox("htmファイルの読込みに失敗しました。")
            EndProc(False, True, True)
            Exit Sub
        End Try

        Try
            ' The file is overwritten (append = False) in the same Shift_JIS encoding it was read
            ' with.
            Using wr As New System.IO.StreamWriter(NewFile, False, enc)
                wr.WriteLine(newhtmcode)
                wr.Close()
            End Using
        Catch
            MsgBox("htmファイルの更新に失敗しました。")
            EndProc(False, True, True)
            Exit Sub
        End Try

        MsgBox("出願ソフト読み込み用ファイルを作成しました")

        EndProc(False, True, True)

    End Sub

    ''' <summary>
    ''' Works like the patent export, but the captions are drawing titles found after the 【書類名】図面
    ''' line. Those titles are removed from the Word copy and written back in wide form above each
    ''' image. There may be more images than titles; the images left over are not listed.
    ''' </summary>
    Friend Sub 意匠出願用ファイルを出力する()
        StartProc(True, True, False, True)

        ' When no heading line is found, 意匠の図題を取得する returns Nothing.
        Dim 図題() As 図題 = 意匠の図題を取得する()
        If 図題 Is Nothing OrElse 図題.Length = 0 Then
            MsgBox("【書類名】図面の欄、又はそれに続く図題を検出できませんでした。")
            EndProc(False, True, True)
            Exit Sub
        End If

        Dim 画像ファイル() = 図面ファイルを取得する()

        If String.IsNullOrEmpty(画像ファイル(0)) Then
            EndProc(False, True, True)
            Exit Sub
        End If

        If 図題.Length > 画像ファイル.Length Then
            MsgBox("図面の画像ファイルの数と明細書の図面の数が一致しません。")
            EndProc(False, True, True)
            Exit Sub
        End If

        Dim RefKeyword(UBound(画像ファイル)) As Keyword
        For i As Integer = 0 To UBound(画像ファイル)
            RefKeyword(i).符号 = System.IO.Path.GetFileName(画像ファイル(i))
            Dim str = System.IO.Path.GetFileNameWithoutExtension(画像ファイル(i))
            Dim keystr = 英数字以外を削除する(System.IO.Path.GetFileNameWithoutExtension(画像ファイル(i)))
            If String.IsNullOrEmpty(keystr) Then keystr = str
            RefKeyword(i).key = 符号数字変換(keystr)
        Next

        RefKeyword = SortKeywordsOfKeyFrom0(RefKeyword)

        Dim CurrentFile = ConvertPath(objDoc.FullName)
        Dim NewFile = ConvertPath(objDoc.Path & "\DesignApplication.htm")

        Dim newhtmcode As String

        Dim enc As System.Text.Encoding =
            System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim drawingHtml As String = ""
        ' The titles are passed in so their text is deleted from the copy before it is saved as
        ' HTML.
        Htmlファイルを作成する(CurrentFile, NewFile, 図題)

        Try
            Using sr As New System.IO.StreamReader(NewFile, enc)
                Dim oldcode As String = sr.ReadToEnd()
                oldcode = oldcode.Replace("</body>", "")
                For i = 0 To UBound(図題)
                    ' StrConv Wide turns half-width characters into full-width ones; "1" becomes
                    ' "１".
                    drawingHtml &= StrConv(図題(i).名前, VbStrConv.Wide) & "<br>" & vbCr & "<IMG SRC=""" & RefKeyword(i).符号 & """ ><br>" & vbCr
                Next
                drawingHtml &= "</body>" & vbCr & "</html>"
                newhtmcode = oldcode.Replace("</html>", drawingHtml)
            End Using
        Catch
            MsgBox("htmファイルの読込みに失敗しました。")
            EndProc(False, True, True)
            Exit Sub
        End Try

        Try
            Using wr As New System.IO.StreamWriter(NewFile, False, enc)
                wr.WriteLine(newhtmcode)
            End Using
        Catch
            MsgBox("htmファイルの更新に失敗しました。")
            EndProc(False, True, True)
            Exit Sub
        End Try

        MsgBox("出願ソフト読み込み用ファイルを作成しました")

        EndProc(False, True, True)
    End Sub

    ''' <summary>
    ''' Asks for the drawing images with a multi-select dialog that opens in the document's folder.
    ''' OK returns the chosen paths. Cancel returns a one-element array holding Nothing, which
    ''' callers test through element 0.
    ''' </summary>
    Friend Function 図面ファイルを取得する() As String()
        MsgBox("図面を選択してください")

        Dim ofd As New System.Windows.Forms.OpenFileDialog()
        ofd.Multiselect = True
        ofd.InitialDirectory = ConvertPath(objDoc.Path)
        ofd.Filter =
            "画像ファイル|*.png;*.jpg;*.jpeg;*.bmp"
        ofd.FilterIndex = 1
        ofd.Title = "図面の画像ファイルを選択してください"
        ofd.RestoreDirectory = True
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True

        Dim imageFiles As String()

        Dim result = ofd.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            ofd.Dispose()
            imageFiles = ofd.FileNames
        ElseIf result = Windows.Forms.DialogResult.Cancel Then
            ofd.Dispose()
            imageFiles = {Nothing}
        Else
            ofd.Dispose()
            Return Nothing
        End If

        Return imageFiles

    End Function

    ''' <summary>
    ''' Maps a path that starts with "https" to a local path: the text after "/Documents/" is placed
    ''' under the user profile plus OneDriveFolderPath. Any other path is returned unchanged.
    ''' </summary>
    Friend Function ConvertPath(path As String) As String
        If Left(path, 5) = "https" Then
            path = Replace(path, "%20", " ")
            Dim i As Integer = InStr(path, "/Documents/")
            If i Then
                Dim httpPath As String = "\" & Right(path, Len(path) - i - 10)
                httpPath = Replace(httpPath, "/", "\")
                Return Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & OneDriveFolderPath & httpPath
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Saves the document and copies it to NewFile. It then opens the copy hidden, optionally
    ''' deletes title ranges, and saves the copy over itself as filtered HTML. The caller then reads
    ''' and edits that HTML. BusyOpenClose stays True for the whole open/close sequence.
    ''' </summary>
    Friend Sub Htmlファイルを作成する(ByVal CurrentFile As String, ByVal NewFile As String, ByVal Optional 図題() As 図題 = Nothing)

        BusyOpenClose = True

        ' The document is saved first so the copy holds its current content.
        objDoc.Save()

        System.IO.File.Copy(CurrentFile, NewFile, True)

        Dim Newdoc As Microsoft.Office.Interop.Word.Document =
            objApp.Documents.Open(FileName:=NewFile, Visible:=False)

        If 図題 IsNot Nothing Then

            ' Deletion runs from the last title to the first, so the positions of earlier titles
            ' stay valid.
            For i = UBound(図題) To 0 Step -1
                ' The stored positions are 1-based, while Range is 0-based. For 開始 = 10 and 終了 =
                ' 14, Range(9, 15) covers the 【 through the 】 and one more character after it.
                Newdoc.Range(図題(i).開始 - 1, 図題(i).終了 + 1).Text = ""
            Next

        End If

        objApp.ChangeFileOpenDirectory(ConvertPath(objDoc.Path))

        Newdoc.SaveAs2(FileName:=NewFile, FileFormat:=Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatFilteredHTML, LockComments:=False, Password:="", AddToRecentFiles:=True, WritePassword:="", ReadOnlyRecommended:=False, EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False, SaveAsAOCELetter:=False, CompatibilityMode:=0)

        Newdoc.Close()

        objDoc.Activate()

        BusyOpenClose = False

    End Sub

    ''' <summary>
    ''' Finds the last line whose text, with spaces removed, contains 【書類名】図面. It then collects
    ''' every 【…】 pair that follows that point in Description, recording each pair's text and
    ''' 1-based positions.
    ''' </summary>
    Friend Function 意匠の図題を取得する() As 図題()
        Dim 結果(0) As 図題
        Description = GetDescription()
        Dim 件数 As Integer, 開始位置 As Integer, 終了位置 As Integer

        With objSelect.Find
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = "【書類名】"
            .Format = False
            .Forward = True
            .Wrap = Microsoft.Office.Interop.Word.WdFindWrap.wdFindStop
            .MatchFuzzy = False
            .MatchWildcards = True
            ' Each hit is widened to the whole line so the check also matches headings written
            ' with spaces inside. The selection then collapses to its end so the next Execute
            ' searches further on. A later heading line overwrites 開始位置.
            Do While .Execute()
                objSelect.HomeKey(Microsoft.Office.Interop.Word.WdUnits.wdLine, Microsoft.Office.Interop.Word.WdMovementType.wdMove)
                objSelect.EndKey(Microsoft.Office.Interop.Word.WdUnits.wdLine, Microsoft.Office.Interop.Word.WdMovementType.wdExtend)
                If 空白を削除する(objSelect.Text).Contains("【書類名】図面") Then
                    開始位置 = objSelect.End
                End If
                objSelect.Collapse(Microsoft.Office.Interop.Word.WdCollapseDirection.wdCollapseEnd)
            Loop
        End With

        If 開始位置 = 0 Then
            MsgBox("文書内に、『【書類名】図面』から始まる図題を記載してください")
            Return Nothing
        Else
            Do
                開始位置 = InStr(開始位置 + 1, Description, "【", CompareMethod.Text)
                If 開始位置 = 0 OrElse 開始位置 > Len(Description) Then Exit Do
                終了位置 = InStr(開始位置, Description, "】", CompareMethod.Text)
                If 終了位置 = 0 Then Exit Do
                ReDim Preserve 結果(件数)
                結果(件数).名前 = Mid(Description, 開始位置, 終了位置 - 開始位置 + 1)
                結果(件数).開始 = 開始位置
                結果(件数).終了 = 終了位置
                開始位置 = 終了位置
                件数 += 1
            Loop
            Return 結果
        End If
    End Function

    Friend Function 空白を削除する(ObjStr As String) As String
        ' Both half-width and full-width spaces are removed.
        Return Replace(Replace(ObjStr, " ", ""), "　", "")
    End Function

    Friend Sub MakeWindow(Left As Integer, Top As Integer, Width As Integer, Hight As Integer, Optional ナビゲーションパネルを表示する As Boolean = False)
        With objApp.ActiveWindow
            ' The window is set to the normal state before its position and size are applied.
            .WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal
            .Left = Left
            .Top = Top
            .Width = Width
            .Height = Hight
        End With
    End Sub

    ''' <summary>
    ''' Toggles paragraph numbers in the specification range. If any 【dddd】 number exists, all
    ''' numbers are removed. Otherwise a 【＃＃＃＃＃】 placeholder paragraph is put before each body
    ''' paragraph and heading, and the placeholders are then replaced in order with 【0001】, 【0002】
    ''' and so on. IgnoreWindowselectchange blocks re-entry while this runs.
    ''' </summary>
    Friend Sub MakeParagraphNumber()
        If Not IgnoreWindowselectchange Then
            IgnoreWindowselectchange = True
            Dim スクロールバー表示 As Boolean = objApp.ActiveWindow.DisplayVerticalScrollBar
            objApp.ActiveWindow.DisplayVerticalScrollBar = False
            StartProc(True, True, False, True)
            レイアウトを規定されたものにする("縦")
            Description = GetDescription()
            Dim 書類名一覧() As 書類名 = 書類名リストを取得する()
            明細書範囲 = 書類範囲を取得する("", 書類名一覧, True)
            Dim rng As Microsoft.Office.Interop.Word.Range

            Try
                rng = objDoc.Range(明細書範囲.開始, 明細書範囲.終了)
                If Regex.IsMatch(rng.Text, "【[０-９0-9][０-９0-9][０-９0-9][０-９0-9]】") Then
                    If objDoc.ShowRevisions Then
                        objDoc.ShowRevisions = False
                    End If
                    ' Numbers preceded by a full-width space are removed first, then any bare
                    ' ones. If this step fails, the scroll bar and the re-entry flag are restored
                    ' before exiting; otherwise later calls would stay blocked.
                    If Not ReplaceWild("　【[０-９0-9][０-９0-9][０-９0-9][０-９0-9]】" & vbCr, "") Then
                        MsgBox("エラーが発生しました。この機能はお使いいただけません。")
                        EndProc(True, True, True)
                        objApp.ActiveWindow.DisplayVerticalScrollBar = スクロールバー表示
                        IgnoreWindowselectchange = False
                        Exit Sub
                    End If
                    ReplaceWild("【[０-９0-9][０-９0-9][０-９0-9][０-９0-9]】" & vbCr, "")
                Else
                    Dim 段落記号 As String = "【＃＃＃＃＃】"
                    Dim 段落 As String = vbCr & 段落記号 & vbCr
                    Dim 番号 As Integer = 0
                    If 明細書範囲.開始 <> 0 AndAlso 明細書範囲.終了 <> 0 Then
                        ReplaceWildRng(vbCr & " ([一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9])", 段落 & "　\1", rng)
                        ReplaceWildRng(vbCr & "　([一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9])", 段落 & "　\1", rng)
                        ' "(" and "<" are wildcard operators, so they are escaped here.
                        ReplaceWildRng(vbCr & "\(", 段落 & "(", rng)
                        ReplaceWildRng(vbCr & "（", 段落 & "（", rng)
                        ReplaceWildRng(vbCr & "\<", 段落 & "<", rng)
                        ReplaceWildRng(vbCr & "＜", 段落 & "＜", rng)
                        ReplaceWildRng("【符号の説明】" & vbCr, "【符号の説明】" & 段落, rng)
                        ReplaceWildRng("【特許文献】" & vbCr, "【特許文献】" & 段落, rng)
                        ReplaceWildRng("【非特許文献】" & vbCr, "【非特許文献】" & 段落, rng)
                        ReplaceWildRng("【図面の簡単な説明】" & vbCr, "【図面の簡単な説明】" & 段落, rng)
                        If Description.Contains("【発明を実施するための最良の形態】") Then
                            ReplaceWildRng("【発明を実施するための最良の形態】" & vbCr, "【発明を実施するための最良の形態】" & 段落, rng)
                        End If
                        If Description.Contains("【発明を実施するための形態】") Then
                            ReplaceWildRng("【発明を実施するための形態】" & vbCr, "【発明を実施するための形態】" & 段落, rng)
                        End If
                        If Description.Contains("【考案を実施するための形態】") Then
                            ReplaceWildRng("【考案を実施するための形態】" & vbCr, "【考案を実施するための形態】" & 段落, rng)
                        End If
                        ' A placeholder that follows a paragraph ending in a full-width space is
                        ' removed again, so that paragraph gets no number.
                        ReplaceWildRng("　" & 段落, "　" & vbCr, rng)
                        ' Two placeholders separated only by a paragraph mark are merged into one.
                        ReplaceWildRng(段落記号 & vbCr & 段落記号, 段落記号, rng)
                        ' Description is re-read because the edits above have changed the text.
                        Description = GetDescription()
                        If Regex.IsMatch(Description, "【数|【表|【化") Then
                            ダブルスペースをセットする("【数", 段落記号, rng)
                            ダブルスペースをセットする("【表", 段落記号, rng)
                            ダブルスペースをセットする("【化", 段落記号, rng)
                            Description = GetDescription()
                        End If
                        objDoc.Range(0, 0).Select()
                        If GetSetting("Editor", "Assist", "Width", "") = "Half" Then
                            Do
                                番号 += 1
                                If Not SelectNextString(段落記号) Then Exit Do
                                objApp.Selection.Text = "　【" & StrConv(Format(番号, "0000"), VbStrConv.Narrow) & "】"
                            Loop
                        Else
                            Do
                                番号 += 1
                                If Not SelectNextString(段落記号) Then Exit Do
                                objApp.Selection.Text = "　【" & StrConv(Format(番号, "0000"), VbStrConv.Wide) & "】"
                            Loop
                        End If
                    End If
                End If
                If RunAssist Then
                    ReplaceWildColor(正規括弧, EmbBracket, 0, 0)
                End If
                If RunAssist Then
                    ReplaceWildColor(正規数字, EmbNumeric, 0, 0)
                End If
            Catch
                MsgBox("エラーが発生しました。この機能はお使いいただけません。")
            End Try

            EndProc(True, True, True)
            objApp.ActiveWindow.DisplayVerticalScrollBar = スクロールバー表示
            IgnoreWindowselectchange = False
        End If
    End Sub

    ''' <summary>
    ''' Removes spaces that sit just before obj; the three repeats per space type clear stacked
    ''' spaces. It then places a placeholder paragraph and two full-width spaces before each obj, so
    ''' "【数１】" is numbered as a paragraph of its own.
    ''' </summary>
    Private Sub ダブルスペースをセットする(obj As String, Paragraph As String, ByRef rng As Microsoft.Office.Interop.Word.Range)
        ReplaceWildRng("　" & obj, obj, rng)
        ReplaceWildRng("　" & obj, obj, rng)
        ReplaceWildRng("　" & obj, obj, rng)
        ReplaceWildRng(" " & obj, obj, rng)
        ReplaceWildRng(" " & obj, obj, rng)
        ReplaceWildRng(" " & obj, obj, rng)
        ReplaceWildRng(obj, Paragraph & vbCr & "　　" & obj, rng)
    End Sub

    Friend Sub SetLayout(Optional アクティブドキュメントに切り替える As Boolean = False)
        StartProc(True, True, False, アクティブドキュメントに切り替える)
        objDoc.ActiveWindow.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
        ' The layout is flipped: a portrait page gets "横" and any other orientation gets "縦".
        If objSelect.PageSetup.Orientation = Microsoft.Office.Interop.Word.WdOrientation.wdOrientPortrait Then
            レイアウトを規定されたものにする("横")
        Else
            レイアウトを規定されたものにする("縦")
        End If
        EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' Splits the screen into up to four tiled windows on the active document: each call opens one
    ''' more window until there are four, then each call closes one until one is left again.
    ''' </summary>
    Friend Sub WindowDivide()
        If objApp Is Nothing Then objApp = Globals.ThisAddIn.Application
        objDoc = objApp.ActiveDocument
        ' WindowIncrease persists between calls and changes only at the bounds of 4 and 1 windows,
        ' so each call keeps going in the same direction until a bound is reached.
        If objDoc.Windows.Count >= 4 Then WindowIncrease = False
        If objDoc.Windows.Count <= 1 Then WindowIncrease = True
        If WindowIncrease Then
            objDoc.ActiveWindow.NewWindow()
        Else
            objDoc.ActiveWindow.Close()
        End If
        objApp.Windows.Arrange(Microsoft.Office.Interop.Word.WdArrangeStyle.wdTiled)
        ' objSelect is refreshed because opening or closing a window changes the active window.
        objSelect = objDoc.ActiveWindow.Selection
    End Sub

    ''' <summary>
    ''' Assist and mark mode do not work on a document holding tables or pictures, inline or
    ''' floating: such a document is refused with a message. 本文 is the text the caller has read.
    ''' </summary>
    Friend Function 表や画像がドキュメントにあって使用できないドキュメント(ByVal 本文 As String) As Boolean
        ' The body, inline pictures and floating shapes are counted separately, and a document
        ' with any of them is refused.
        If objDoc.Tables.Count > 0 OrElse objDoc.InlineShapes.Count > 0 OrElse objDoc.Shapes.Count > 0 Then
            MsgBox("表や画像があるドキュメントでは使用できません。")
            Return True
        End If
        Return False
    End Function

End Module
