Imports System.Text
Imports Microsoft.Office.Interop.Word
Imports WordAddIn1.Assist
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Partial Module Definition
    ''' <summary>
    ''' Character class of the full-width and half-width brackets. At 281 it decides which
    ''' characters get the EmbBracket colour.
    ''' </summary>
    Friend Const 正規括弧forRegEx As String = "[（）＜＞『』「」［］\(\)\<\>\[\]]"
    ''' <summary>
    ''' Character class of full-width digits, Latin letters, slash, hyphen and period. It is paired
    ''' with 自動半角 at 273 to turn such a character to half width.
    ''' </summary>
    Friend Const 正規半角変換 As String = "[０-９ａ-ｚＡ-Ｚ／－．]"
    ''' <summary>
    ''' Character class of the half-width counterparts. It is paired with 自動全角 at 271 to turn such a
    ''' character to full width.
    ''' </summary>
    Friend Const 正規全角変換 As String = "[0-9a-zA-Z/\-.]"
    ''' <summary>
    ''' Closes the document and recreates it with Documents.Add from the file on disk, then saves
    ''' the new document over the same path, so the file's stored attributes start over. Edits not
    ''' yet saved to disk are not carried over, because Add reads the file and the original closes
    ''' without saving.
    ''' </summary>
    Friend Sub ResetEditTime()
        If objApp Is Nothing Then objApp = Globals.ThisAddIn.Application
        objDoc = objApp.ActiveDocument
        If objSelect Is Nothing Then objSelect = objDoc.ActiveWindow.Selection
        ' The hidden autosave copy is closed and released first. The BusyOpenClose flag is set
        ' around the close, and DoEvents lets the events raised by the close run before the main
        ' document is replaced.
        If Not CopyDoc Is Nothing Then
            BusyOpenClose = True
            CopyDoc.Close()
            CopyDoc = Nothing
            BusyOpenClose = False
            System.Windows.Forms.Application.DoEvents()
        End If
        ' The path is kept here because objDoc is closed before SaveAs2 needs it.
        Dim FullName As String = objDoc.FullName
        BusyOpenClose = True
        ResetDoc = objApp.Documents.Add(objDoc.FullName)
        Dim isBlack As Boolean = False
        ' A background fill colour of RGB 0 is noted before the original closes, so 背景色を変える(1) can
        ' reapply it to the new document.
        If objDoc.Background.Fill.ForeColor.RGB = 0 Then isBlack = True
        objDoc.Close(False)
        ResetDoc.Activate()
        ResetDoc = Nothing
        ' The old objDoc and objSelect refer to the closed document, so both are rebound to the
        ' new active one.
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        If isBlack Then 背景色を変える(1)

        objDoc.SaveAs2(FullName, FileFormat:=WdSaveFormat.wdFormatDocumentDefault, LockComments:=False, Password:="", AddToRecentFiles:=True, WritePassword:="", ReadOnlyRecommended:=False, EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False, SaveAsAOCELetter:=False, CompatibilityMode:=0)
        BusyOpenClose = False
        MsgBox("総編集時間等の属性情報の削除が完了しました。")
    End Sub
    Friend Sub Revival()
        ' Restores the backup only if one exists: any previous restored copy is deleted, then the
        ' backup is copied over and opened. File.Copy without overwrite would fail if the target
        ' still existed.
        If IO.File.Exists(TempFullPath) Then
            Try
                IO.File.Delete(RevivalFullPath)
            Catch
                MsgBox("復活済みファイルを閉じてからもう一度実行してください。")
                Exit Sub
            End Try

            IO.File.Copy(TempFullPath, RevivalFullPath)
            objApp.Documents.Open(RevivalFullPath)
        Else
            MsgBox("バックアップファイルが保存されていません")
        End If
    End Sub
    ''' <summary>
    ''' Keeps one hidden document (Visible False) for the life of the add-in, and on each call
    ''' copies the whole formatted body into it and saves it to TempFullPath. Every error is
    ''' swallowed, so a failed autosave never interrupts editing.
    ''' </summary>
    Friend Sub AutoSave()
        If 自動保存ボタンChecked Then
            Try
                If CopyDoc Is Nothing Then
                    BusyOpenClose = True
                    CopyDoc = objApp.Documents.Add(, , , False)
                    BusyOpenClose = False
                End If
                ' The hidden document is still created when Description is empty; only the copy
                ' and save are skipped.
                If String.IsNullOrEmpty(Description) Then Exit Sub
                CopyDoc.Range.FormattedText = objDoc.Range.FormattedText
                CopyDoc.SaveAs2(TempFullPath, FileFormat:=WdSaveFormat.wdFormatDocumentDefault, LockComments:=False, Password:="", AddToRecentFiles:=False, WritePassword:="", ReadOnlyRecommended:=False, EmbedTrueTypeFonts:=False, SaveNativePictureFormat:=False, SaveFormsData:=False, SaveAsAOCELetter:=False, CompatibilityMode:=0)
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Windows Forms clipboard calls need an STA thread, so each clipboard operation runs on its
    ''' own STA thread. Join blocks the caller until the thread finishes, so ClipBoardData is ready
    ''' when this returns.
    ''' </summary>
    Public Sub GetClip()
        Dim GetClipboardThread As New Thread(AddressOf GetClipboardText)
        GetClipboardThread.SetApartmentState(ApartmentState.STA)
        GetClipboardThread.Start()
        GetClipboardThread.Join()
    End Sub
    Private Sub GetClipboardText()
        ' Stores only the RTF form of the clipboard; an empty string results when no RTF is
        ' present.
        ClipBoardData = Clipboard.GetText(TextDataFormat.Rtf)
    End Sub
    Public Sub SetClip()
        Dim SetClipboardThread As New Thread(AddressOf SetClipboardText)
        SetClipboardThread.SetApartmentState(ApartmentState.STA)
        SetClipboardThread.Start()
        SetClipboardThread.Join()
    End Sub
    Private Sub SetClipboardText()
        ' Null or empty data leaves the clipboard unchanged.
        If Not String.IsNullOrEmpty(ClipBoardData) Then Clipboard.SetText(ClipBoardData, TextDataFormat.Rtf)
    End Sub
    Public Sub SetClipWithPlain()
        Dim SetClipboardThread As New Thread(AddressOf SetClipboardTextWithPlain)
        SetClipboardThread.SetApartmentState(ApartmentState.STA)
        SetClipboardThread.Start()
        SetClipboardThread.Join()
    End Sub
    Private Sub SetClipboardTextWithPlain()
        ' The RichTextBox turns the stored RTF into plain text. ClipBoardData is overwritten with
        ' that text, so after this call it no longer holds RTF.
        Using rtb As New RichTextBox() With {.Rtf = ClipBoardData}
            ClipBoardData = rtb.Text
            If Not String.IsNullOrEmpty(ClipBoardData) Then Clipboard.SetText(ClipBoardData, TextDataFormat.Text)
        End Using
    End Sub
    Public Sub ClearClip()
        Dim ClearClipboardThread As New Thread(AddressOf ClearClipboardText)
        ClearClipboardThread.SetApartmentState(ApartmentState.STA)
        ClearClipboardThread.Start()
        ClearClipboardThread.Join()
    End Sub
    Private Sub ClearClipboardText()
        Clipboard.Clear()
    End Sub
    ''' <summary>
    ''' In a document other than the tracked one this is an ordinary paste. In the tracked document
    ''' the paste is plain text only, and BusyRemoveShading blocks re-entry while the paste raises
    ''' events.
    ''' </summary>
    Friend Sub 書式削除貼付け()
        If Not objDoc Is objApp.ActiveDocument Then
            objApp.ActiveDocument.ActiveWindow.Selection.Paste()
        Else
            If BusyRemoveShading Then Exit Sub
            ' With On Error Resume Next, a failed paste still reaches the line that clears the
            ' flag.
            On Error Resume Next
            BusyRemoveShading = True
            With objSelect
                .PasteAndFormat(WdRecoveryType.wdFormatPlainText)
            End With
            BusyRemoveShading = False
        End If
    End Sub
    Friend Sub 貼付けの際に着色する()
        ' Runs only when keyboard focus is on the tracked window and the tracked document is
        ' active.
        If ActiveWindowHandle <> NativeMethods.GetFocus() OrElse Not objDoc Is objApp.ActiveDocument Then Exit Sub
        BusySelectChange = True
        画面更新を停止する(True)
        ' The text before the paste is kept so the comparison below detects whether the paste
        ' changed anything.
        PreDescriptionThisaddin = Description
        Description = GetDescription()
        If Not String.IsNullOrEmpty(Description) AndAlso Not Description.Equals(PreDescriptionThisaddin) Then
            CursorToNormal()
            UndoStart()
            Try
                Dim 書類名() As Definition.書類名 = 書類名リストを取得する()
                明細書範囲 = 書類範囲を取得する("", 書類名, True)
                選択位置 = objSelect.End
                ' Strict comparisons: a caret exactly on a range boundary counts as outside the
                ' description, and the claim and summary checks are tried instead.
                If 明細書範囲.開始 < 選択位置 AndAlso 選択位置 < 明細書範囲.終了 Then
                    部分的に着色する(選択位置, True, False, True)
                    入力した文字の色を変更する(選択位置, True, 10)
                Else
                    'クレームか
                    クレーム範囲 = クレーム範囲を取得する()
                    If クレーム範囲.開始 < 選択位置 AndAlso 選択位置 < クレーム範囲.終了 Then
                        ' NoRevDescription is refreshed just before ClaimAssist and the summary
                        ' check.
                        NoRevDescription = GetNoRevDescription()
                        ClaimAssist()
                    Else
                        '要約書のチェック
                        要約書範囲 = 書類範囲を取得する("", 書類名, False)
                        If 要約書範囲.開始 < 選択位置 AndAlso 選択位置 < 要約書範囲.終了 Then
                            NoRevDescription = GetNoRevDescription()
                            要約書をチェックする(NoRevDescription)
                        End If
                    End If
                End If
            Catch
            Finally
                ' Runs even if a step above throws, so the undo group always closes and the
                ' pointer is always cleared.
                UndoStop()
                CursorClear()
            End Try
        End If
        画面更新を開始する()
        BusySelectChange = False
    End Sub
    Friend Sub コピー()
        If BusyRemoveShading Then Exit Sub
        Dim CurSel As Selection = objApp.ActiveDocument.ActiveWindow.Selection
        ' Copy does nothing for an empty selection.
        If CurSel.Start = CurSel.End Then Exit Sub
        CurSel = Nothing
        BusyRemoveShading = True
        If Not objDoc Is objApp.ActiveDocument Then
            objApp.ActiveDocument.ActiveWindow.Selection.Copy()
        Else
            With objSelect
                ScreenUpdatingToFalse()
                Try
                    ' The shading is set to automatic only for the copy and then restored, so the
                    ' clipboard carries the text without the add-in's background marks.
                    Dim bk As WdColor = .Range.Font.Shading.BackgroundPatternColor
                    .Range.Font.Shading.BackgroundPatternColor = WdColor.wdColorAutomatic
                    .Copy()
                    .Range.Font.Shading.BackgroundPatternColor = bk
                Catch
                End Try
                ScreenUpdatingToTrue()
            End With
        End If
        ' The cached text and parameters are refreshed after every copy, whichever document was
        ' active.
        Description = GetDescription()
        管理パラメータを取得する(True)
        BusyRemoveShading = False
    End Sub
    Friend Sub 切り取り()
        If BusyRemoveShading Then Exit Sub
        Dim CurSel As Selection = objApp.ActiveDocument.ActiveWindow.Selection
        If CurSel.Start = CurSel.End Then Exit Sub
        CurSel = Nothing
        BusyRemoveShading = True
        If Not objDoc Is objApp.ActiveDocument Then
            objApp.ActiveDocument.ActiveWindow.Selection.Cut()
        Else
            With objSelect
                ScreenUpdatingToFalse()
                Try
                    Dim bk As WdColor = .Range.Font.Shading.BackgroundPatternColor
                    .Range.Font.Shading.BackgroundPatternColor = WdColor.wdColorAutomatic
                    ' Cut does not restore the shading because the text has left the document.
                    .Cut()
                Catch
                End Try
                ScreenUpdatingToTrue()
            End With
        End If
        Description = GetDescription()
        管理パラメータを取得する(True)
        BusyRemoveShading = False
    End Sub
    Friend Sub 戻る()
        On Error Resume Next
        ' BusyUndo makes 矢印を処理する skip while Undo moves the selection.
        BusyUndo = True
        objApp.ActiveDocument.Undo()
        BusyUndo = False
    End Sub
    ''' <summary>
    ''' Walks backward one character at a time from Position, for up to 修正文字数 + 1 characters (11 by
    ''' default), removing doubled punctuation, converting width and setting each character's colour
    ''' by class.
    ''' </summary>
    Friend Sub 入力した文字の色を変更する(Position As Integer, 直前の入力についても色変更する As Boolean, Optional 修正文字数 As Integer = 10)
        Dim Track As Boolean
        Try
            Track = objDoc.TrackRevisions
            ' Tracking is paused so the recolouring and deletions are not recorded as revisions;
            ' 292 turns it back on only if it was on here.
            If Track Then objDoc.TrackRevisions = False : Track = True
        Catch
        End Try
        Dim i, j As Integer
        Try
            ' Position is clamped to the cached text length, and the loop stops once i drops below
            ' 5.
            If Position > Len(Description) Then Position = Len(Description)
            i = Position
            Dim BeforeCaracter As String = ""
            Dim CaracterFound As String = ""
            For j = 0 To 修正文字数
                If i < 5 Then Exit For
                Dim CaracterRange As Range
                CaracterRange = objDoc.Range(i - 1, i - 0)
                BeforeCaracter = CaracterFound
                CaracterFound = CaracterRange.Text
                Dim CaracterColor As WdColor = CaracterRange.Font.Color
                ' A paragraph mark ends the walk, except on the first step, so a caret just after
                ' Enter still gets processed.
                If String.IsNullOrEmpty(CaracterFound) OrElse CaracterColor = False OrElse (CaracterFound.Equals(vbCr) AndAlso j > 0) Then
                    Exit For
                ElseIf CaracterFound.Equals("。") Then
                    If CaracterColor <> WdColor.wdColorAutomatic Then CaracterRange.Font.Color = WdColor.wdColorAutomatic
                    Dim CaracterBefore2 As String = objDoc.Range(i - 2, i - 1).Text
                    If CaracterBefore2.Equals(".") Then
                        objDoc.Range(i - 2, i - 1).Text = ""
                    ElseIf CaracterBefore2.Equals("。") Then
                        objDoc.Range(i - 2, i - 1).Text = ""
                    End If
                End If
                ' BeforeCaracter is the character after the current one. A "," or "、" directly
                ' before a "、" is deleted, so "、、" becomes "、"; i steps back past the deleted
                ' character.
                If BeforeCaracter.Equals("、") AndAlso (CaracterFound.Equals(",") OrElse CaracterFound.Equals("、")) Then
                    CaracterRange.Text = ""
                    i -= 1
                    Continue For
                End If
                ' Width conversion applies to the nearest four characters (j 0 to 3) only when the
                ' flag is set; from the fifth character back it always applies.
                If 直前の入力についても色変更する OrElse j >= 4 Then
                    ' A character whose length equals its Shift_JIS byte count is single-byte
                    ' there, so it is half width.
                    If 自動全角 AndAlso CaracterFound.Length = Encoding.GetEncoding("shift_jis").GetByteCount(CaracterFound) AndAlso Regex.IsMatch(CaracterFound, Definition.正規全角変換) Then
                        CaracterRange.CharacterWidth = WdCharacterWidth.wdWidthFullWidth
                    ElseIf 自動半角 AndAlso CaracterFound.Length <> Encoding.GetEncoding("shift_jis").GetByteCount(CaracterFound) AndAlso Regex.IsMatch(CaracterFound, Definition.正規半角変換) Then
                        CaracterRange.CharacterWidth = WdCharacterWidth.wdWidthHalfWidth
                    End If
                End If
                ' Letters get EmbEnglish under the same condition as the width conversion; digits
                ' and brackets are coloured at every step. Other coloured text returns to
                ' automatic unless it carries one of the listed marking colours.
                If CaracterFound Like Definition.正規英字 Then
                    If (直前の入力についても色変更する OrElse j >= 4) AndAlso (CaracterColor <> EmbEnglish AndAlso CaracterColor <> EmbWarning) Then CaracterRange.Font.Color = EmbEnglish
                ElseIf CaracterFound Like Definition.正規数字 Then
                    If CaracterColor <> EmbNumeric AndAlso CaracterColor <> Definition.ReplaceMyFont Then CaracterRange.Font.Color = EmbNumeric
                ElseIf Regex.IsMatch(CaracterFound, Definition.正規括弧forRegEx) Then
                    If CaracterColor <> EmbBracket AndAlso CaracterColor <> Definition.ReplaceMyFont Then CaracterRange.Font.Color = EmbBracket
                ElseIf CaracterColor <> WdColor.wdColorAutomatic AndAlso CaracterColor <> EmbError AndAlso CaracterColor <> EmbSubError AndAlso CaracterColor <> EmbKeyword AndAlso CaracterColor <> EmbWarning AndAlso CaracterColor <> Definition.ReplaceMyFont AndAlso CaracterColor <> Definition.ClaimError AndAlso CaracterColor <> Definition.ClaimWarning AndAlso CaracterColor <> Definition.ClaimKeyword Then
                    CaracterRange.Font.Color = WdColor.wdColorAutomatic
                End If
                CaracterRange = Nothing
                i -= 1
            Next j
        Catch
        End Try
        Try
            If Track AndAlso Not objDoc.TrackRevisions Then objDoc.TrackRevisions = True
        Catch
        End Try
    End Sub
    Public Sub 要約書をチェックする(NoRevDesp As String)
        Try
            ' The summary runs from its heading to the next "【書" or to the end of the text. For
            ' example, a start of 100 and the next "【書" at 600 give a 500-character slice.
            Dim SummaryStart As Integer = InStr(1, NoRevDesp, "【書類名】要", CompareMethod.Text)
            If SummaryStart > 0 Then
                Dim SummaryEnd As Integer = InStr(SummaryStart + 1, NoRevDesp, "【書", CompareMethod.Text)
                If SummaryEnd > 0 Then
                    SummaryEnd -= 1
                Else
                    SummaryEnd = Len(NoRevDesp)
                End If
                Dim Summary As String = Mid(NoRevDesp, SummaryStart, SummaryEnd - SummaryStart + 1)
                Summary = Summary.Replace(vbVerticalTab, "")
                Summary = Summary.Replace(vbCr, "")
                Summary = Summary.Replace(" ", "")
                Summary = Summary.Replace("　", "")
                ' The 400-character limit counts the heading too, after vertical tabs, returns and
                ' both kinds of spaces are removed.
                If Not String.IsNullOrEmpty(Summary) AndAlso Len(Summary) > 400 Then
                    Dim bk As Boolean = objDoc.TrackRevisions
                    If bk Then objDoc.TrackRevisions = False
                    ' Shading covers 要約書範囲 set by the caller, starting one character before its
                    ' 開始; tracking is paused so no revision is recorded.
                    objDoc.Range(要約書範囲.開始 - 1, 要約書範囲.終了).Font.Shading.BackgroundPatternColor = MagicSelectColor
                    If bk Then objDoc.TrackRevisions = True
                ElseIf シェーディングがある(MagicSelectColor) Then
                    Dim bk As Boolean = objDoc.TrackRevisions
                    If bk Then objDoc.TrackRevisions = False
                    シェーディングを削除する(MagicSelectColor)
                    If bk Then objDoc.TrackRevisions = True
                End If
            End If
        Catch
        End Try
    End Sub
    Friend Sub ゾンビプロセスを強制終了する()
        On Error Resume Next
        Dim plist As Process() = Process.GetProcessesByName("WINWORD")
        For Each p As Process In plist
            ' Kills Word processes that have no main window and no title and started more than 5
            ' seconds ago, so a process still starting up is spared. On Error Resume Next moves
            ' past a process that cannot be read.
            If p.MainWindowHandle = IntPtr.Zero AndAlso p.MainWindowTitle = "" AndAlso p.StartTime.AddSeconds(5) < Now() Then
                p.Kill()
                p.WaitForExit()
            End If
        Next
    End Sub
    Friend Sub ワードを強制終了する()
        Try
            Dim plist As Process() = Process.GetProcessesByName("WINWORD")
            For Each p As Process In plist
                ' Every Word process older than 5 seconds is killed, which can include the one
                ' hosting this add-in.
                If p.StartTime.AddSeconds(5) < Now() Then
                    p.Kill()
                    p.WaitForExit()
                End If
            Next
        Catch
        End Try
    End Sub
    Friend Sub 矢印を処理する(Arrow As Keys)
        ' Any busy flag, the key buffer, or focus elsewhere returns at once, and PreArrow is left
        ' unchanged.
        If IgnoreWindowselectchange OrElse BusyMagicReplace OrElse BusyRemoveShading OrElse BusyComp OrElse BusyUndo OrElse BusyBackandForth OrElse BusySelectChange OrElse KeyBufferEnable OrElse ActiveWindowHandle <> NativeMethods.GetFocus() Then Exit Sub
        Try
            Dim Start As Integer = objSelect.Start
            Dim [End] As Integer = objSelect.End
            If MagicReplace.RunMagicReplace Then
                ' Moving before the original range or reaching the end of its extended range ends
                ' the magic replace.
                If Start < MagicReplace.OriginalRange.Start OrElse MagicReplace.ExOriginalRange.End <= [End] Then
                    MagicReplace.OriginalRangeを再定義する()
                    MagicReplace.EndMagicReplace()
                    PreArrow = Arrow
                    Exit Sub
                ElseIf Not LeftClicked AndAlso (Start < MagicSelectStartPosition OrElse MagicSelectEndPosition <= [End]) Then
                    Call MagicSelect.MagicSelectEnd()
                    PreArrow = Arrow
                    Exit Sub
                End If
            End If
        Catch
            ' If a reference was Nothing, it is rebound before leaving.
            If objDoc Is Nothing Then objDoc = objApp.ActiveDocument
            If objSelect Is Nothing Then objSelect = objDoc.ActiveWindow.Selection
            Exit Sub
        End Try
        ' Only the first arrow press after a non-arrow key does the work, so a held arrow key
        ' repeats without recolouring. A modifier key jumps past the PreArrow update.
        If Arrow <> PreArrow AndAlso PreArrow = 0 Then
            If My.Computer.Keyboard.AltKeyDown OrElse My.Computer.Keyboard.ShiftKeyDown OrElse My.Computer.Keyboard.CtrlKeyDown Then GoTo Abort
            If RunAssist Then
                BusySelectChange = True
                CursorToNormal()
                ' Keys typed during the edit go to a buffer, and 400 replays them after the
                ' changes end.
                KeyHook.KeyBufferStart()      '文字列置換中の入力をバッファに取り込む
                UndoStart()
                画面更新を停止する(True)
                Try
                    Description = GetDescription()
                    If Not Description.Equals(PreDescriptionThisaddin) Then
                        ' With a known previous caret the recent characters are recoloured too;
                        ' otherwise only those from the fifth back are.
                        If 一つ前の選択位置 > 0 Then
                            入力した文字の色を変更する(一つ前の選択位置, True, 10)
                        Else
                            入力した文字の色を変更する(選択位置, False, 10)
                        End If
                        ' These bounds are inclusive, unlike the strict ones in 貼付けの際に着色する.
                        If 一つ前の選択位置 >= 明細書範囲.開始 AndAlso 一つ前の選択位置 <= 明細書範囲.終了 Then
                            部分的に着色する(一つ前の選択位置, True, True, False)
                        End If
                        'クレームをチェックする
                        If クレーム範囲.開始 < 選択位置 AndAlso 選択位置 < クレーム範囲.終了 Then
                            NoRevDescription = GetNoRevDescription()
                            ClaimAssist()
                        End If
                    End If
                    ' The baseline is updated even when nothing changed.
                    PreDescriptionThisaddin = Description
                Catch
                End Try
                画面更新を開始する()
                UndoStop()
                KeyHook.KeyBufferStop(Keys.None)        '文字列置換中に取り込んだバッファをキーボードに入力する
                CursorClear()
                BusySelectChange = False
            End If
        End If
        PreArrow = Arrow
Abort:
    End Sub
End Module
