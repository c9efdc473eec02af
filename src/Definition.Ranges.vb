Imports Microsoft.Office.Interop

Partial Module Definition

    ''' <summary>
    ''' Fills InitialColor with defaults, loads each colour from the registry through GetSetting
    ''' under the Editor application and the rColor section, and sets up the template lists and
    ''' restore-file paths. The body runs only while InitialColor holds at most one entry, so once
    ''' the defaults are in, repeat calls do nothing.
    ''' </summary>
    Friend Sub 初期設定をする()

        ' 初めて起動した - 初期値を保存する
        If InitialColor.Count <= 1 Then
            ' Each key here is also the registry value name read below, so a key and its setting
            ' must be renamed together.
            InitialColor.Add("EmbKeyword", Word.WdColor.wdColorRose)
            InitialColor.Add("EmbWarning", Word.WdColor.wdColorViolet)
            InitialColor.Add("EmbError", Word.WdColor.wdColorSeaGreen)
            InitialColor.Add("EmbSubError", Word.WdColor.wdColorLightGreen)
            InitialColor.Add("EmbEnglish", Word.WdColor.wdColorGold)
            InitialColor.Add("EmbNumeric", Word.WdColor.wdColorPaleBlue)
            InitialColor.Add("EmbBracket", Word.WdColor.wdColorOrange)
            InitialColor.Add("ClaimKeyword", Word.WdColor.wdColorLightYellow)
            InitialColor.Add("ClaimWarning", Word.WdColor.wdColorLightGreen)
            InitialColor.Add("ClaimError", Word.WdColor.wdColorAqua)
            InitialColor.Add("MagicSelectColor", Word.WdColor.wdColorDarkRed)

            InitialColor.Add("WhiteBackReplaceMyFrame", Word.WdColor.wdColorTurquoise)
            InitialColor.Add("WhiteBackReplaceMyFont", Word.WdColor.wdColorTurquoise)
            InitialColor.Add("WhiteBackReplaceOtherFrames", Word.WdColor.wdColorGreen)
            InitialColor.Add("WhiteBackReplaceOtherFonts", Word.WdColor.wdColorGreen)
            InitialColor.Add("BlackBackReplaceMyFrame", Word.WdColor.wdColorTurquoise)
            InitialColor.Add("BlackBackReplaceMyFont", Word.WdColor.wdColorTurquoise)
            InitialColor.Add("BlackBackReplaceOtherFrames", Word.WdColor.wdColorYellow)
            InitialColor.Add("BlackBackReplaceOtherFonts", Word.WdColor.wdColorYellow)

            ' Every colour follows the same pattern: read the stored number with "0" as the
            ' default, and treat 0 as unset, replacing it with the InitialColor entry and writing
            ' that back. On a first run EmbKeyword reads "0", becomes wdColorRose, and that
            ' colour's number is saved, so the next start reads it directly. Because wdColorBlack
            ' is also 0, a stored black reads as unset. A stored string that is not a number makes
            ' CInt throw out of this method.
            EmbKeyword = CType(CInt(GetSetting("Editor", rColor, "EmbKeyword", "0")), Word.WdColor)
            If EmbKeyword = 0 Then
                EmbKeyword = InitialColor("EmbKeyword")
                SaveSetting("Editor", rColor, "EmbKeyword", CStr(CInt(EmbKeyword)))
            End If
            EmbEnglish = CType(CInt(GetSetting("Editor", rColor, "EmbEnglish", "0")), Word.WdColor)
            If EmbEnglish = 0 Then
                EmbEnglish = InitialColor("EmbEnglish")
                SaveSetting("Editor", rColor, "EmbEnglish", CStr(CInt(EmbEnglish)))
            End If
            EmbNumeric = CType(CInt(GetSetting("Editor", rColor, "EmbNumeric", "0")), Word.WdColor)
            If EmbNumeric = 0 Then
                EmbNumeric = InitialColor("EmbNumeric")
                SaveSetting("Editor", rColor, "EmbNumeric", CStr(CInt(EmbNumeric)))
            End If
            EmbBracket = CType(CInt(GetSetting("Editor", rColor, "EmbBracket", "0")), Word.WdColor)
            If EmbBracket = 0 Then
                EmbBracket = InitialColor("EmbBracket")
                SaveSetting("Editor", rColor, "EmbBracket", CStr(CInt(EmbBracket)))
            End If
            EmbWarning = CType(CInt(GetSetting("Editor", rColor, "EmbWarning", "0")), Word.WdColor)
            If EmbWarning = 0 Then
                EmbWarning = InitialColor("EmbWarning")
                SaveSetting("Editor", rColor, "EmbWarning", CStr(CInt(EmbWarning)))
            End If
            EmbError = CType(CInt(GetSetting("Editor", rColor, "EmbError", "0")), Word.WdColor)
            If EmbError = 0 Then
                EmbError = InitialColor("EmbError")
                SaveSetting("Editor", rColor, "EmbError", CStr(CInt(EmbError)))
            End If
            EmbSubError = CType(CInt(GetSetting("Editor", rColor, "EmbSubError", "0")), Word.WdColor)
            If EmbSubError = 0 Then
                EmbSubError = InitialColor("EmbSubError")
                SaveSetting("Editor", rColor, "EmbSubError", CStr(CInt(EmbSubError)))
            End If
            ClaimError = CType(CInt(GetSetting("Editor", rColor, "ClaimError", "0")), Word.WdColor)
            If ClaimError = 0 Then
                ClaimError = InitialColor("ClaimError")
                SaveSetting("Editor", rColor, "ClaimError", CStr(CInt(ClaimError)))
            End If
            ClaimWarning = CType(CInt(GetSetting("Editor", rColor, "ClaimWarning", "0")), Word.WdColor)
            If ClaimWarning = 0 Then
                ClaimWarning = InitialColor("ClaimWarning")
                SaveSetting("Editor", rColor, "ClaimWarning", CStr(CInt(ClaimWarning)))
            End If
            ClaimKeyword = CType(CInt(GetSetting("Editor", rColor, "ClaimKeyword", "0")), Word.WdColor)
            If ClaimKeyword = 0 Then
                ClaimKeyword = InitialColor("ClaimKeyword")
                SaveSetting("Editor", rColor, "ClaimKeyword", CStr(CInt(ClaimKeyword)))
            End If
            MagicSelectColor = CType(CInt(GetSetting("Editor", rColor, "MagicSelectColor", "0")), Word.WdColor)
            If MagicSelectColor = 0 Then
                MagicSelectColor = InitialColor("MagicSelectColor")
                SaveSetting("Editor", rColor, "MagicSelectColor", CStr(CInt(MagicSelectColor)))
            End If
            WhiteBackReplaceMyFrame = CType(CInt(GetSetting("Editor", rColor, "WhiteBackReplaceMyFrame", "0")), Word.WdColor)
            If WhiteBackReplaceMyFrame = 0 Then
                WhiteBackReplaceMyFrame = InitialColor("WhiteBackReplaceMyFrame")
                SaveSetting("Editor", rColor, "WhiteBackReplaceMyFrame", CStr(CInt(WhiteBackReplaceMyFrame)))
            End If
            WhiteBackReplaceMyFont = CType(CInt(GetSetting("Editor", rColor, "WhiteBackReplaceMyFont", "0")), Word.WdColor)
            If WhiteBackReplaceMyFont = 0 Then
                WhiteBackReplaceMyFont = InitialColor("WhiteBackReplaceMyFont")
                SaveSetting("Editor", rColor, "WhiteBackReplaceMyFont", CStr(CInt(WhiteBackReplaceMyFont)))
            End If
            WhiteBackReplaceOtherFrames = CType(CInt(GetSetting("Editor", rColor, "WhiteBackReplaceOtherFrames", "0")), Word.WdColor)
            If WhiteBackReplaceOtherFrames = 0 Then
                WhiteBackReplaceOtherFrames = InitialColor("WhiteBackReplaceOtherFrames")
                SaveSetting("Editor", rColor, "WhiteBackReplaceOtherFrames", CStr(CInt(WhiteBackReplaceOtherFrames)))
            End If
            WhiteBackReplaceOtherFonts = CType(CInt(GetSetting("Editor", rColor, "WhiteBackReplaceOtherFonts", "0")), Word.WdColor)
            If WhiteBackReplaceOtherFonts = 0 Then
                WhiteBackReplaceOtherFonts = InitialColor("WhiteBackReplaceOtherFonts")
                SaveSetting("Editor", rColor, "WhiteBackReplaceOtherFonts", CStr(CInt(WhiteBackReplaceOtherFonts)))
            End If
            BlackBackReplaceMyFrame = CType(CInt(GetSetting("Editor", rColor, "BlackBackReplaceMyFrame", "0")), Word.WdColor)
            If BlackBackReplaceMyFrame = 0 Then
                BlackBackReplaceMyFrame = InitialColor("BlackBackReplaceMyFrame")
                SaveSetting("Editor", rColor, "BlackBackReplaceMyFrame", CStr(CInt(BlackBackReplaceMyFrame)))
            End If
            BlackBackReplaceMyFont = CType(CInt(GetSetting("Editor", rColor, "BlackBackReplaceMyFont", "0")), Word.WdColor)
            If BlackBackReplaceMyFont = 0 Then
                BlackBackReplaceMyFont = InitialColor("BlackBackReplaceMyFont")
                SaveSetting("Editor", rColor, "BlackBackReplaceMyFont", CStr(CInt(BlackBackReplaceMyFont)))
            End If
            BlackBackReplaceOtherFrames = CType(CInt(GetSetting("Editor", rColor, "BlackBackReplaceOtherFrames", "0")), Word.WdColor)
            If BlackBackReplaceOtherFrames = 0 Then
                BlackBackReplaceOtherFrames = InitialColor("BlackBackReplaceOtherFrames")
                SaveSetting("Editor", rColor, "BlackBackReplaceOtherFrames", CStr(CInt(BlackBackReplaceOtherFrames)))
            End If
            BlackBackReplaceOtherFonts = CType(CInt(GetSetting("Editor", rColor, "BlackBackReplaceOtherFonts", "0")), Word.WdColor)
            If BlackBackReplaceOtherFonts = 0 Then
                BlackBackReplaceOtherFonts = InitialColor("BlackBackReplaceOtherFonts")
                SaveSetting("Editor", rColor, "BlackBackReplaceOtherFonts", CStr(CInt(BlackBackReplaceOtherFonts)))
            End If
            ' The active replace colours start from the white-background set; the black-background
            ' set is only loaded and saved here.
            ReplaceMyFrame = WhiteBackReplaceMyFrame
            ReplaceMyFont = WhiteBackReplaceMyFont
            ReplaceOtherFrames = WhiteBackReplaceOtherFrames
            ReplaceOtherFonts = WhiteBackReplaceOtherFonts

            ' The bracketed list is rebuilt with the same length as 末尾の削除する文字, each entry wrapped
            ' in ■ on both sides, so "X" becomes "■X■". An empty source gives an empty array.
            ReDim 末尾の削除する文字withSquare(末尾の削除する文字.Count - 1)
            For i As Integer = 0 To 末尾の削除する文字.Count - 1
                末尾の削除する文字withSquare(i) = "■" & 末尾の削除する文字(i) & "■"
            Next

            ' Five fixed template headings sit at indices 0 to 4. 符号 is set to an empty string on
            ' each, so no entry keeps Nothing there.
            ReDim テンプレート書類名(4)
            テンプレート書類名(0).名称 = "【書類名】明細書（特許）"
            テンプレート書類名(1).名称 = "【書類名】明細書（実用新案）"
            テンプレート書類名(2).名称 = "【書類名】特許請求の範囲"
            テンプレート書類名(3).名称 = "【書類名】実用新案登録請求の範囲"
            テンプレート書類名(4).名称 = "【書類名】請求の範囲（PCT）"
            For i As Integer = 0 To UBound(テンプレート書類名)
                テンプレート書類名(i).符号 = ""
            Next

            ' The five literature templates use the same layout, again with every 符号 emptied.
            ReDim 特許文献リスト(4)
            特許文献リスト(0).名称 = "【特許文献１】特開平－号公報"
            特許文献リスト(1).名称 = "【特許文献１】特許第号公報"
            特許文献リスト(2).名称 = "【特許文献１】国際公開第／号"
            特許文献リスト(3).名称 = "【特許文献１】実用新案登録第号公報"
            特許文献リスト(4).名称 = "【非特許文献】"
            For i As Integer = 0 To UBound(特許文献リスト)
                特許文献リスト(i).符号 = ""
            Next

            ' The same file name is placed in the temp folder and on the desktop. GetTempPath
            ' already ends in a separator, while the desktop path needs one added.
            Dim buff As String = "PatentBoothRestoredDocument.docx"
            TempFullPath = System.IO.Path.GetTempPath & buff
            RevivalFullPath = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & buff
        End If

    End Sub

    ''' <summary>
    ''' Opens an editing batch. It binds objApp, objDoc and objSelect when they are still Nothing,
    ''' starts the custom undo record, saves the document's revision settings, optionally turns
    ''' tracking off and freezes the screen, and records the selection range and scroll position. It
    ''' must be paired with EndProc, which restores what was saved here. On Error Resume Next lets
    ''' each later step run even when an earlier one fails.
    ''' </summary>
    Friend Sub StartProc(Optional ScreenStopFlag As Boolean = True, Optional Undoを開始する As Boolean = True,
                  Optional 変更履歴解除と変更履歴表示をする As Boolean = False,
                  Optional アクティブドキュメントに切り替える As Boolean = False)

        On Error Resume Next
        If objApp Is Nothing Then objApp = Globals.ThisAddIn.Application
        ' When switching is requested, both document and selection are re-read from the active
        ' window. Otherwise cached objects are kept and only filled in when Nothing.
        If アクティブドキュメントに切り替える Then
            objDoc = objApp.ActiveDocument
            objSelect = objDoc.ActiveWindow.Selection
        End If
        If objDoc Is Nothing Then objDoc = objApp.ActiveDocument
        If objSelect Is Nothing Then
            objSelect = objDoc.ActiveWindow.Selection
        End If
        ' The application's UndoRecord is fetched once and reused by UndoStart and UndoStop.
        If Undo Is Nothing Then
            Undo = objApp.UndoRecord
        End If

        If Undoを開始する Then
            UndoStart()
        End If
        ' The user's revision settings are saved before anything changes them, so EndProc can put
        ' back the state from before this call. 画面更新を停止する keeps its own separate copy.
        ExshowRevision = objDoc.ShowRevisions
        ExtrackRevision = objDoc.TrackRevisions

        If 変更履歴解除と変更履歴表示をする Then
            ' Tracking stays off and revisions stay shown for the whole batch; EndProc resets both
            ' from the values saved above.
            objDoc.TrackRevisions = False
            objDoc.ShowRevisions = True
        End If
        If ScreenStopFlag Then
            画面更新を停止する(True)
        End If
        ' Currng and scrollPosition are taken after the screen is frozen; EndProc selects Currng
        ' again only when setCurrng is True.
        Currng = objSelect.Range
        scrollPosition = objDoc.ActiveWindow.VerticalPercentScrolled
        ClearReplace()

    End Sub

    ''' <summary>
    ''' Closes a batch opened by StartProc. It reselects the saved range if asked and restarts the
    ''' screen, which first puts back the revision settings saved by 画面更新を停止する. It then restores
    ''' those saved by StartProc and ends the undo record. As in StartProc, errors are skipped line
    ''' by line.
    ''' </summary>
    Friend Sub EndProc(Optional ByRef setCurrng As Boolean = False, Optional ScreenStartFlag As Boolean = True,
                       Optional Undoを停止する As Boolean = True)

        On Error Resume Next

        If setCurrng AndAlso Currng IsNot Nothing Then Currng.Select()
        If ScreenStartFlag Then
            画面更新を開始する()
        End If

        ' Each property is written only when it differs, so an unchanged setting is left alone.
        If objDoc.ShowRevisions <> ExshowRevision Then
            objDoc.ShowRevisions = ExshowRevision
        End If
        If objDoc.TrackRevisions <> ExtrackRevision Then
            objDoc.TrackRevisions = ExtrackRevision
        End If

        ' UndoStop ends the record only if one is open, so calling EndProc with no matching
        ' StartProc does nothing here.
        If Undoを停止する Then
            UndoStop()
        End If

        ClearReplace()
    End Sub

    ''' <summary>
    ''' Saves the current tracking and display settings into trackRevision and showRevision, freezes
    ''' the screen, then turns tracking off if asked and makes revisions visible. 画面更新を開始する restores
    ''' from these fields. Two calls in a row without a restart in between therefore overwrite the
    ''' saved values with the already-changed ones.
    ''' </summary>
    Friend Sub 画面更新を停止する(Optional 変更履歴をOFFにする As Boolean = True)
        On Error Resume Next
        trackRevision = objDoc.TrackRevisions
        showRevision = objDoc.ShowRevisions
        ScreenUpdatingToFalse()
        If 変更履歴をOFFにする AndAlso trackRevision Then objDoc.TrackRevisions = False
        If showRevision = False Then objDoc.ShowRevisions = True
    End Sub

    ''' <summary>
    ''' Puts back the settings saved by 画面更新を停止する, then turns screen updating on again.
    ''' </summary>
    Friend Sub 画面更新を開始する()
        On Error Resume Next
        If objDoc.TrackRevisions <> trackRevision Then
            objDoc.TrackRevisions = trackRevision
        End If
        If objDoc.ShowRevisions <> showRevision Then
            objDoc.ShowRevisions = showRevision
        End If
        ScreenUpdatingToTrue()
    End Sub

    ''' <summary>
    ''' ScreenUpdating is written only when the value would actually change, in both this method and
    ''' the next.
    ''' </summary>
    Friend Sub ScreenUpdatingToTrue()
        If objApp.ScreenUpdating = False Then
            objApp.ScreenUpdating = True
        End If
    End Sub

    Friend Sub ScreenUpdatingToFalse()
        If objApp.ScreenUpdating = True Then
            objApp.ScreenUpdating = False
        End If
    End Sub

    ''' <summary>
    ''' IsRecordingCustomRecord keeps nested StartProc calls from opening a second record. They all
    ''' fall into the first "Main" record, which the first UndoStop then ends.
    ''' </summary>
    Friend Sub UndoStart()
        If Undo IsNot Nothing AndAlso Undo.IsRecordingCustomRecord = False Then
            Undo.StartCustomRecord("Main")
        End If
    End Sub

    Friend Sub UndoStop()
        If Undo IsNot Nothing AndAlso Undo.IsRecordingCustomRecord = True Then
            Undo.EndCustomRecord()
        End If
    End Sub

    ' 本文のクレーム範囲を取得する
    Friend Function クレーム範囲を取得する() As 文書範囲
        ' Finds the claims block in Description. The start is the CR ending the first heading
        ' found from クレーム先頭群, or failing that the line of 【請求項１】, and the end comes from
        ' ブロックの末尾を取得する. When no start is found, 末尾位置 stays 0, and any result whose end is not past
        ' its start is returned as 0/0.
        Dim 範囲 As 文書範囲
        Dim 先頭位置 As Integer
        Dim 末尾位置 As Integer
        If ブロックの先頭を取得する(先頭位置, クレーム先頭群, Description, True) Then
            末尾位置 = ブロックの末尾を取得する(先頭位置, Description)

        End If
        If 末尾位置 > 先頭位置 Then
            範囲.開始 = 先頭位置
            範囲.終了 = 末尾位置
        Else
            範囲.開始 = 0
            範囲.終了 = 0
        End If
        Return 範囲
    End Function

    ' 本文の要約書範囲を取得する
    Friend Function 要約書範囲を取得する() As 文書範囲
        ' If the list lookup or the range search throws, the current 要約書範囲 field is returned
        ' unchanged.
        Dim objWords() As 書類名 = 書類名リストを取得する()
        Try
            要約書範囲を取得する = 書類範囲を取得する("", objWords, False)
        Catch
            要約書範囲を取得する = 要約書範囲
        End Try
    End Function
    ''' <summary>
    ''' Returns the text of the block after the first heading found from 検出文字群, read from
    ''' NoRevDescription. The start is the position of the heading line's CR, so Mid begins one
    ''' character later: with the CR at 10 and the end at 25, the result is characters 11 to 25.
    ''' Form feeds are removed from the result.
    ''' </summary>
    Friend Function 文中文字を取得する(検出文字群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As String
        Dim 先頭位置 As Integer
        Dim 末尾位置 As Integer
        ' Empty or Nothing text gives an empty result before any search runs.
        If String.IsNullOrEmpty(NoRevDescription) Then Return ""
        ブロックの先頭を取得する(先頭位置, 検出文字群, NoRevDescription, True)
        末尾位置 = ブロックの末尾を取得する(先頭位置, NoRevDescription)
        ' The search result is not checked: when no heading matches, 先頭位置 is 0 and the end is
        ' still looked up from 0.
        Dim 文字 As String = ""
        If 末尾位置 > 先頭位置 Then
            文字 = Mid(NoRevDescription, 先頭位置 + 1, 末尾位置 - 先頭位置)
        End If
        Return Replace(文字, vbFormFeed, "")
    End Function

    ' 本文の実施形態範囲を取得する
    Friend Function 実施形態範囲を取得する() As 文書範囲
        ' Works like the claims lookup, but over 実施形態先頭群 and without the 【請求項１】 fallback.
        Dim 範囲 As 文書範囲
        Dim 先頭位置 As Integer
        Dim 末尾位置 As Integer
        If ブロックの先頭を取得する(先頭位置, 実施形態先頭群, Description, False) Then
            末尾位置 = ブロックの末尾を取得する(先頭位置, Description)
        End If
        If 末尾位置 > 先頭位置 Then
            範囲.開始 = 先頭位置
            範囲.終了 = 末尾位置
        Else
            範囲.開始 = 0
            範囲.終了 = 0
        End If
        Return 範囲
    End Function
    ''' <summary>
    ''' Derives the part of the description before the embodiment. It starts where 明細書範囲 starts and
    ''' ends one character before 実施形態範囲.開始 when that lies after the start, else at 明細書範囲.終了. With
    ''' 明細書範囲 at 100 to 900 and 実施形態範囲 starting at 400, the result is 100 to 399. Both fields must
    ''' already be current when this is called.
    ''' </summary>
    Friend Function 明細書前段範囲を取得する() As 文書範囲
        Dim 範囲 As 文書範囲
        範囲.開始 = 明細書範囲.開始

        If 実施形態範囲.開始 > 0 AndAlso 実施形態範囲.開始 > 明細書範囲.開始 Then
            範囲.終了 = 実施形態範囲.開始 - 1
        Else
            範囲.終了 = 明細書範囲.終了
        End If
        Return 範囲
    End Function
    ''' <summary>
    ''' Works like 文中文字を取得する, but over Description rather than NoRevDescription and without the
    ''' empty-text check.
    ''' </summary>
    Friend Function 実施形態文字を取得する() As String
        Dim 先頭位置 As Integer
        Dim 末尾位置 As Integer
        Dim 文字 As String = ""

        ブロックの先頭を取得する(先頭位置, 実施形態先頭群, Description, False)
        末尾位置 = ブロックの末尾を取得する(先頭位置, Description)
        If 末尾位置 > 先頭位置 Then
            文字 = Mid(Description, 先頭位置 + 1, 末尾位置 - 先頭位置)
        End If
        Return Replace(文字, vbFormFeed, "")
    End Function
    ''' <summary>
    ''' Returns the smallest span covering the description, claims and abstract ranges. When 明細書範囲
    ''' is 0/0, the whole of Description is returned instead.
    ''' </summary>
    Friend Function 明細書とクレームと要約書の結合範囲を取得する() As 文書範囲
        Dim 範囲 As 文書範囲

        If 明細書範囲.開始 = 0 AndAlso 明細書範囲.終了 = 0 Then
            範囲.開始 = 0
            範囲.終了 = Len(Description)
            Return 範囲
        End If

        ' The start is the lower and the end the higher of the description and claim ranges, so 50
        ' to 800 and 810 to 1000 give 50 to 1000.
        If 明細書範囲.開始 < クレーム範囲.開始 Then
            範囲.開始 = 明細書範囲.開始
        Else
            範囲.開始 = クレーム範囲.開始
        End If

        If 明細書範囲.終了 > クレーム範囲.終了 Then
            範囲.終了 = 明細書範囲.終了
        Else
            範囲.終了 = クレーム範囲.終了
        End If


        ' The abstract widens the span only when both its ends are non-zero; with it at 1010 to
        ' 1200, the example above becomes 50 to 1200.
        If 要約書範囲.開始 <> 0 AndAlso 要約書範囲.終了 <> 0 Then
            If 要約書範囲.開始 < 範囲.開始 Then
                範囲.開始 = 要約書範囲.開始
            End If
            If 要約書範囲.終了 > 範囲.終了 Then
                範囲.終了 = 要約書範囲.終了
            End If
        End If
        Return 範囲
    End Function
    ''' <summary>
    ''' Works like the claims lookup, but the block ends at the next heading as found by 次の項目名
    ''' rather than at the end from ブロックの末尾を取得する.
    ''' </summary>
    Friend Function 文書範囲を取得する(先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As 文書範囲
        Dim 範囲 As 文書範囲
        Dim 先頭位置 As Integer
        Dim 末尾位置 As Integer
        If ブロックの先頭を取得する(先頭位置, 先頭群, Description, False) Then
            末尾位置 = 次の項目名(先頭位置)

        End If
        If 末尾位置 > 先頭位置 Then
            範囲.開始 = 先頭位置
            範囲.終了 = 末尾位置
        Else
            範囲.開始 = 0
            範囲.終了 = 0
        End If
        Return 範囲
    End Function
    ''' <summary>
    ''' Returns the position just before the next heading after StartPosition, meaning a 【 whose
    ''' following character matches the 正規漢字 pattern. Brackets followed by anything else are
    ''' skipped. With a matching 【 at 40 the result is 39, and if none follows, the length of
    ''' Description is returned.
    ''' </summary>
    Public Function 次の項目名(StartPosition As Integer) As Integer
        Dim 位置 As Integer
        Dim tmpinstr As Integer
        ' A start of 0 or less, as left by a failed heading search, returns 0, which callers turn
        ' into a 0/0 range.
        If StartPosition <= 0 Then Return 0
        tmpinstr = StartPosition + 1
        Do
            tmpinstr = InStr(tmpinstr, Description, "【", vbTextCompare)
            If tmpinstr = 0 Then
                位置 = Len(Description)
                Exit Do
            ElseIf Mid(Description, tmpinstr + 1, 1) Like 正規漢字 Then
                位置 = tmpinstr - 1
                Exit Do
            End If
            tmpinstr += 1
        Loop
        Return 位置
    End Function
    ''' <summary>
    ''' Collects the figure lines listed under 【図面の簡単な説明】 in NoRevDescription. Each entry runs from
    ''' its 【図 to just before the line's CR, and IndexOfDrawings gathers each label up to its 】,
    ''' converted to full-width at the end. Scanning stops at the first 【図 past 実施形態範囲.開始, so that
    ''' field must be set first; when it is 0, the loop stops at the first match.
    ''' </summary>
    Friend Function 図面の説明文字を取得する() As String()
        Dim Startposition As Integer
        Dim Endposition As Integer
        Dim DrawIndex As Integer
        IndexOfDrawings = ""
        Dim 図面の説明(0) As String
        Startposition = InStr(1, NoRevDescription, "【図面の簡単な説明】", vbTextCompare)
        ' Without the heading, the one-element array is returned with its entry still Nothing.
        If Startposition = 0 Then Return 図面の説明
        Do
            ' Starting 3 characters on skips the 【図 that begins the heading itself; later rounds
            ' start 3 characters past the previous line's CR.
            Startposition = InStr(Startposition + 3, NoRevDescription, "【図", vbTextCompare)
            If Startposition = 0 Then Exit Do
            If Startposition > 実施形態範囲.開始 Then
                Exit Do
            Else
                ' The array grows by one slot per figure line found.
                ReDim Preserve 図面の説明(DrawIndex)
                Endposition = InStr(Startposition, NoRevDescription, "】", vbTextCompare)
                IndexOfDrawings = IndexOfDrawings & Mid(NoRevDescription, Startposition, Endposition - Startposition + 1)
                Endposition = InStr(Startposition, NoRevDescription, vbCr, vbTextCompare)
                図面の説明(DrawIndex) = Mid(NoRevDescription, Startposition, Endposition - Startposition)
                Startposition = Endposition
            End If
            DrawIndex = DrawIndex + 1
        Loop

        IndexOfDrawings = StrConv(IndexOfDrawings, vbWide)
        Return 図面の説明
    End Function

    ' ドキュメントのブロックの先頭の位置を取得する
    Friend Function ブロックの先頭を取得する(ByRef Startposition As Integer,
        objWords As System.Collections.ObjectModel.ReadOnlyCollection(Of String), Description As String,
        Optional 見つからない場合は請求項を検出する As Boolean = False) As Boolean
        ' Each word in objWords is tried in order and the first one found in the text wins, so the
        ' collection's order sets priority. Startposition becomes the position of the CR ending
        ' that heading's line, so the block starts after the heading. If no CR follows,
        ' Startposition is 0 but True is still returned.
        Startposition = 0
        For Each aWord As String In objWords
            Startposition = InStr(1, Description, aWord, vbTextCompare)
            If Startposition > 0 Then
                Startposition = InStr(Startposition, Description, vbCr, vbTextCompare)
                Return True
            End If
        Next
        ' This fallback is used by the claims lookups. Startposition moves back to the CR before
        ' 【請求項１】, so the block starts at the beginning of that line; InStrRev gives 0 when no CR
        ' precedes it.
        If 見つからない場合は請求項を検出する = True Then
            Startposition = InStr(1, Description, "【請求項１】", vbTextCompare)
            If Startposition <> 0 Then
                Startposition = InStrRev(Description, vbCr, Startposition)
                Return True
            End If
        End If
        Return False
    End Function

    ' 書類名のリストを取得する
    Friend Function 書類名リストを取得する() As 書類名()
        ' Lists every 【書類名】 heading in Description in order of position. Nothing is returned when
        ' the text has no CR, when no heading is found (the first slot's 加工なし then stays Nothing),
        ' or when anything throws.
        Dim Startposition As Integer
        Dim Endposition As Integer
        Dim StartNum As Integer
        Dim objWords(0) As 書類名
        Dim StartPtr As Integer
        StartPtr = 1
        If Description.Contains(vbCr) = False Then Return Nothing
        Try
            Do
                Startposition = InStr(StartPtr, Description, "【書類名】", vbTextCompare)
                If Startposition = 0 Then Exit Do
                ' A heading with no CR after it gives Endposition 0 and a negative Mid length,
                ' which throws and makes the whole result Nothing.
                Endposition = InStr(Startposition, Description, vbCr, vbTextCompare)
                ReDim Preserve objWords(StartNum)
                objWords(StartNum).開始位置 = Startposition
                objWords(StartNum).加工なし = Mid(Description, Startposition, Endposition - Startposition)
                objWords(StartNum).書類名のみ = objWords(StartNum).加工なし.Replace("【書類名】", "")
                objWords(StartNum).書類名のみ = objWords(StartNum).書類名のみ.Replace("　", "")
                objWords(StartNum).書類名のみ = objWords(StartNum).書類名のみ.Replace(" ", "")
                objWords(StartNum).書類名のみ = objWords(StartNum).書類名のみ.Replace(vbCr, "")

                StartNum = StartNum + 1
                ' The next search begins just after this heading's CR.
                StartPtr = Endposition + 1
            Loop
            If String.IsNullOrEmpty(objWords(0).加工なし) Then Return Nothing
            Return objWords
        Catch
            Return Nothing
        End Try
    End Function

End Module
