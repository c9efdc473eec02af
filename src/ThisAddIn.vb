' Word application-event handlers that decide, per document, whether the assist features run, and
' that route selection changes and double-clicks into the MagicSelect, MagicReplace and
' ClaimAssist routines. A per-document flag is read and written with GetSetting/SaveSetting under
' "Editor"/"Run", keyed by the document's full name. Opening or switching to a document turns
' RunAssist on only when that flag is "True"; closing the tracked document hands tracking to
' another open document or, for the last one, removes the keyboard and mouse hooks. The handlers
' share module-level state such as objApp, objDoc, objSelect, RunAssist and several Busy flags,
' and most of them skip their work while a Busy flag shows another operation is under way, so the
' add-in's own edits do not re-enter them. The lower region is the VSTO host wiring that obtains
' the Word Application, fills Globals and raises Startup.
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

''' <summary>
''' The FullTrust demand and the startup-object index are part of the VSTO host contract; the class
''' itself is created only through the factory constructor at the end of the file.
''' </summary>
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Standard Win32 virtual-key codes for the four arrow keys and Enter, passed to GetKeyState in
    ''' Application_WindowSelectionChange to tell keyboard navigation from mouse selection.
    ''' </summary>
    Friend Const VK_LEFT As Integer = &H25
    Friend Const VK_UP As Integer = &H26
    Friend Const VK_RIGHT As Integer = &H27
    Friend Const VK_DOWN As Integer = &H28
    Friend Const VK_RETURN As Integer = &HD

    ''' <summary>
    ''' Runs before Word closes any document, but acts only when the closing document is the one
    ''' tracked in objDoc and no open/close or shading removal is in progress.
    ''' </summary>
    Private Sub Application_DocumentBeforeClose(ByVal Doc As Word.Document, ByRef Cancel As Boolean) Handles Application.DocumentBeforeClose
        If RunAssisted = True AndAlso BusyOpenClose = False AndAlso BusyRemoveShading = False Then
            Try
                ' Closing an untracked document leaves all tracking state as it is.
                If Not (objDoc Is Nothing) AndAlso objDoc Is Doc Then
                    RunAssist = False
                    RunMagicReplace = False
                    RunMagicSelect = False
                    ' With other documents still open, tracking moves to the first document that
                    ' is not active, which is normally any document other than the one being
                    ' closed.
                    If objApp.Documents.Count > 1 Then
                        For Each openDoc As Word.Document In objApp.Documents
                            If openDoc IsNot objApp.ActiveDocument Then
                                objDoc = openDoc
                                objSelect = objDoc.ActiveWindow.Selection
                                Try
                                    ' A document qualifies for assist only when its stored flag is
                                    ' exactly "True", its name contains ".doc", its name lacks the
                                    ' fixed new-document text, and カーソルが本文にある reports the cursor
                                    ' in the body.
                                    Dim run As Boolean = String.Equals(GetSetting("Editor", "Run", objDoc.FullName, "Nothing"), "True", StringComparison.Ordinal)
                                    Dim isDoc As Boolean = objDoc.Name.Contains(".doc")
                                    Dim notNew As Boolean = Not (objDoc.Name.Contains("新規 Microsoft Word 文書"))
                                    Dim cursorOnText As Boolean = カーソルが本文にある(objDoc)
                                    If run AndAlso isDoc AndAlso notNew AndAlso cursorOnText Then
                                        SaveSetting("Editor", "Run", objDoc.FullName, "True")
                                        RunAssist = True
                                        ' A False result from 切り替える means assist could not be
                                        ' switched on, so the stored flag is reset to "False" and
                                        ' the ribbon group and tab are hidden.
                                        If 切り替える(False) = False Then
                                            SaveSetting("Editor", "Run", objDoc.FullName, "False")
                                            RunAssist = False
                                            Globals.Ribbons.Ribbon1.Group1.Visible = False
                                            Globals.Ribbons.Ribbon1.Tab1.Visible = False
                                        End If
                                    ElseIf objDoc Is objApp.ActiveDocument Then
                                        アシストボタン無効化()
                                    Else
                                        Globals.Ribbons.Ribbon1.Group1.Visible = False
                                        Globals.Ribbons.Ribbon1.Tab1.Visible = False
                                    End If
                                    ' Only the first non-active document is examined; the loop
                                    ' ends whether or not that document qualified.
                                    Exit For
                                Catch
                                    ' Any COM failure while reading the candidate document hides
                                    ' the ribbon instead of letting the exception reach Word.
                                    Globals.Ribbons.Ribbon1.Group1.Visible = False
                                    Globals.Ribbons.Ribbon1.Tab1.Visible = False
                                    Exit For
                                End Try
                            End If
                        Next
                    Else
                        ' Closing the last document removes the hooks and clears objDoc, so the
                        ' DocumentChange handler stops acting until a document is opened again.
                        Thisaddinによる初期設定を解除する()
                        objDoc = Nothing
                    End If
                End If
                ' The close is never cancelled; the handler only updates add-in state.
                Cancel = False
                ' objApp may still be unset if no DocumentOpen ran first, so the host Application
                ' is used as a fallback.
                If objApp Is Nothing Then objApp = Me.Application
                ' Documents.Count still includes the closing document here, so a count of 1 means
                ' the last document is closing; SkipDocChange then stops
                ' Application_DocumentChange from running against it.
                If objApp.Documents.Count = 1 Then
                    SkipDocChange = True
                End If
            Catch

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Raised when the active document changes; it shows the ribbon group and tab only while the
    ''' tracked document is the active one.
    ''' </summary>
    Private Sub Application_DocumentChange() Handles Application.DocumentChange
        If Not (objDoc Is Nothing) AndAlso SkipDocChange = False Then
            With Globals.Ribbons.Ribbon1
                Try
                    ' Without an application object there is nothing to compare against, so assist
                    ' is switched off and the ribbon hidden before leaving.
                    If objApp Is Nothing Then
                        RunAssist = False
                        .Group1.Visible = False
                        .Tab1.Visible = False
                        Exit Sub
                    End If
                Catch
                End Try
                Try
                    ' A count of zero or less means every document is closed.
                    If objApp.Documents.Count <= 0 Then
                        RunAssist = False
                        .Group1.Visible = False
                        .Tab1.Visible = False
                    ElseIf objDoc Is objApp.ActiveDocument Then
                        .Group1.Visible = True
                        .Tab1.Visible = True
                        ' Re-enabling checks only the stored flag and the new-document name, not
                        ' the ".doc" or cursor conditions used on open; RunAssist is left
                        ' unchanged when the check fails.
                        If Not (objDoc.FullName.Contains("新規 Microsoft Word 文書")) AndAlso GetSetting("Editor", "Run", objDoc.FullName, "Nothing").Equals("True", StringComparison.Ordinal) Then
                            RunAssist = True
                        End If
                    Else
                        ' Any other active document hides the ribbon and pauses assist; switching
                        ' back to the tracked document restores it through the branch above.
                        RunAssist = False
                        .Group1.Visible = False
                        .Tab1.Visible = False
                    End If
                Catch
                    ' Errors, such as touching a document that is closing, fall back to the
                    ' hidden, inactive state.
                    RunAssist = False
                    .Group1.Visible = False
                    .Tab1.Visible = False
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Every opened document becomes the tracked objDoc, unless an open/close or shading removal is
    ''' already running.
    ''' </summary>
    Private Sub Application_DocumentOpen(ByVal Doc As Word.Document) Handles Application.DocumentOpen
        If BusyOpenClose = False AndAlso BusyRemoveShading = False Then
            Try
                If objApp Is Nothing Then
                    objApp = Me.Application
                End If
                objDoc = Doc
                ' Same four-part test as in Application_DocumentBeforeClose; the stored value must
                ' be exactly "True", ordinal comparison, so "true" does not pass.
                Dim run As Boolean = GetSetting("Editor", "Run", objDoc.FullName, "Nothing").Equals("True", StringComparison.Ordinal)
                Dim isDoc As Boolean = objDoc.Name.Contains(".doc")
                Dim notNew As Boolean = Not (objDoc.Name.Contains("新規 Microsoft Word 文書"))
                Dim cursorOnText As Boolean = カーソルが本文にある(objDoc)
                If run AndAlso isDoc AndAlso notNew AndAlso cursorOnText Then
                    SaveSetting("Editor", "Run", objDoc.FullName, "True")
                    ' Hooks and forms must exist before the assist buttons are checked and 切り替える
                    ' is called.
                    Thisaddinによる初期設定()
                    Globals.Ribbons.Ribbon1.アシストボタン1.Checked = True
                    Globals.Ribbons.Ribbon1.アシストボタン2.Checked = True
                    RunAssist = True
                    ' If switching fails, the stored flag becomes "False", so the document will
                    ' not try to start assist on its next open.
                    If 切り替える(False) = False Then
                        SaveSetting("Editor", "Run", objDoc.FullName, "False")
                        RunAssist = False
                        Globals.Ribbons.Ribbon1.Group1.Visible = False
                        Globals.Ribbons.Ribbon1.Tab1.Visible = False
                    End If
                Else
                    RunAssist = False
                    ' A document that does not qualify hides the ribbon, except the active one,
                    ' which keeps it visible through アシストボタン無効化.
                    If objDoc Is objApp.ActiveDocument Then
                        アシストボタン無効化()
                    Else
                        Globals.Ribbons.Ribbon1.Group1.Visible = False
                        Globals.Ribbons.Ribbon1.Tab1.Visible = False
                    End If
                End If
            Catch
                ' Any failure while inspecting the new document hides the ribbon for it.
                Globals.Ribbons.Ribbon1.Group1.Visible = False
                Globals.Ribbons.Ribbon1.Tab1.Visible = False
            End Try
        End If
    End Sub

    Private Sub Thisaddinによる初期設定()
        ' ActHook is 0 when nothing is installed and 1 when it is, so a second set of hooks and
        ' forms is never created. Forms left from an earlier start are disposed as new ones replace
        ' them.
        If ActHook = ActHookNothing Then
            ' Hooks are created before the forms; ActHook is set only after every step, so an
            ' exception part-way leaves it at ActHookNothing and the next call retries the setup.
            objKeyhook = New KeyHook
            objMousehook = New MouseHook
            objInit = New Init
            If ShortWindow IsNot Nothing Then ShortWindow.Dispose()
            If LargeWindow IsNot Nothing Then LargeWindow.Dispose()
            If MagicSelectLabel IsNot Nothing Then MagicSelectLabel.Dispose()
            ShortWindow = New Form小ウィンドウ()
            LargeWindow = New Form大ウィンドウ()
            MagicSelectLabel = New Form件数()
            ' Runs after the three forms exist, as the last step before ActHook is marked.
            Main.ボタンのライセンスセット()
            ActHook = ActHookInThisaddin
        End If
    End Sub

    Private Sub Thisaddinによる初期設定を解除する()
        ' Hooks are unhooked before their references are dropped. The forms created at setup are
        ' kept until the next setup replaces them.
        If ActHook = ActHookInThisaddin Then
            ' Acts only on the ActHookInThisaddin value; any other ActHook value is left
            ' untouched.
            objKeyhook.UnHook()
            objMousehook.UnHook()
            objKeyhook = Nothing
            objMousehook = Nothing
            objInit = Nothing
            ' Resetting ActHook lets a later Thisaddinによる初期設定 install fresh hooks.
            ActHook = ActHookNothing
        End If
    End Sub

    ''' <summary>
    ''' Takes over Word's double-click only while assist runs on the tracked, active document with
    ''' the mark button checked and no shading removal under way.
    ''' </summary>
    Private Sub Application_WindowBeforeDoubleClick(ByVal Sel As Word.Selection, ByRef Cancel As Boolean) Handles Application.WindowBeforeDoubleClick
        If RunAssist = True AndAlso objDoc Is objApp.ActiveDocument AndAlso マークボタンChecked = True AndAlso BusyRemoveShading = False Then
            ' While MagicReplace is already running, Word handles the double-click normally.
            If RunMagicReplace = False Then
                ' Cancelling stops Word's own word selection, so the range restored below stays as
                ' the user clicked it.
                Cancel = True
                ' An empty recorded click range (start equal to end) leaves Word's selection
                ' unchanged.
                If ClickSelectionStart <> ClickSelectionEnd Then
                    Sel.Start = ClickSelectionStart
                    Sel.End = ClickSelectionEnd
                End If
                画面更新を停止する(True)
                シェーディングを削除する(MagicSelectColor)
                ' The selection object is fetched again because the shading removal may have
                ' changed it.
                objSelect = objDoc.ActiveWindow.Selection
                Try
                    ' Revision tracking and display are put back to the values kept in
                    ' trackRevision and showRevision; errors are ignored, since a protected
                    ' document can refuse the change.
                    If objDoc.TrackRevisions <> trackRevision Then objDoc.TrackRevisions = trackRevision
                    If objDoc.ShowRevisions <> showRevision Then objDoc.ShowRevisions = showRevision
                Catch
                End Try
                ' The MagicSelect range and flag are cleared before StartMagicReplace so the
                ' selection handler does not treat the replace as a MagicSelect exit.
                MagicSelectStartPosition = 0
                MagicSelectEndPosition = 0
                RunMagicSelect = False
                MagicReplace.StartMagicReplace()
            Else
                Cancel = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips every change made while the add-in is editing (the Busy flags), while keys are
    ''' buffered, or while Ctrl is held.
    ''' </summary>
    Private Sub Application_WindowSelectionChange(ByVal Sel As Word.Selection) Handles Application.WindowSelectionChange
        If RunAssist = True AndAlso IgnoreWindowselectchange = False AndAlso BusyMagicReplace = False AndAlso BusyRemoveShading = False AndAlso _
            BusyComp = False AndAlso BusyUndo = False AndAlso BusyBackandForth = False AndAlso _
            BusySelectChange = False AndAlso KeyBufferEnable = False AndAlso My.Computer.Keyboard.CtrlKeyDown = False Then
            Dim KeyPress As Integer = 0
            ' The high bit (&H8000) of GetKeyState means the key is down; only the first key found
            ' in the order Left, Up, Right, Down, Enter is kept, and only whether it is non-zero
            ' matters.
            If Convert.ToBoolean((NativeMethods.GetKeyState(VK_LEFT)) And &H8000) Then
                KeyPress = VK_LEFT
            ElseIf Convert.ToBoolean((NativeMethods.GetKeyState(VK_UP)) And &H8000) Then
                KeyPress = VK_UP
            ElseIf Convert.ToBoolean((NativeMethods.GetKeyState(VK_RIGHT)) And &H8000) Then
                KeyPress = VK_RIGHT
            ElseIf Convert.ToBoolean((NativeMethods.GetKeyState(VK_DOWN)) And &H8000) Then
                KeyPress = VK_DOWN
            ElseIf Convert.ToBoolean((NativeMethods.GetKeyState(VK_RETURN)) And &H8000) Then
                KeyPress = VK_RETURN
            End If
            ' A selection move made by an arrow or Enter key is treated as navigation and does not
            ' trigger coloring or mode changes.
            If KeyPress <> 0 Then
                LeftClicked = False
                Exit Sub
            Else
                ' With the document map closed, BusyNav is cleared.
                If objApp.ActiveWindow.DocumentMap = False Then
                    BusyNav = False
                End If
                ' The window that has keyboard focus is recorded in ActiveWindowHandle.
                ActiveWindowHandle = NativeMethods.GetFocus()
                Try
                    Dim WStart As Integer = Sel.Start
                    Dim [WEnd] As Integer = Sel.End
                    ' At position 0 there is no preceding character, so Range(WStart - 1, WStart)
                    ' is not read.
                    If WStart = 0 Then
                        LeftClicked = False
                        Exit Sub
                    End If
                    ' A vbCr just before the selection means it starts a paragraph; only a running
                    ' MagicReplace is checked, and nothing is colored.
                    If objDoc.Range(WStart - 1, WStart).Text = vbCr Then
                        If RunMagicReplace = True Then
                            ' The selection is outside when it starts before OriginalRange or ends
                            ' at or past ExOriginalRange's end; with 100 and 120, a start of 95 or
                            ' an end of 120 ends the replace, while 110–115 keeps it.
                            If WStart < OriginalRange.Start OrElse ExOriginalRange.End <= [WEnd] Then
                                MagicReplace.OriginalRangeを再定義する()
                                MagicReplace.EndMagicReplace()
                            End If
                        End If
                        Exit Sub
                    End If
                    Dim adjustedCursor As Boolean = False
                    ' After a mouse click with a stored earlier position, coloring uses that
                    ' position instead of the new selection end.
                    If LeftClicked = True AndAlso 一つ前の選択位置 > 0 Then adjustedCursor = True
                    ' Set before any edit so the selection changes those edits cause are dropped
                    ' by the guard at the top; every later exit clears it again.
                    BusySelectChange = True
                    If マークボタンChecked = False Then
                        ' A pending ClaimDeleteCounter is handled here even with the mark button
                        ' off.
                        If ClaimDeleteCounter > 0 Then
                            ' Each step from here pairs with the reverse step below (cursor, key
                            ' buffer, undo, screen update), so the pairs must stay in this order;
                            ' ClaimAssist errors are swallowed so every pair is still closed.
                            CursorToNormal()
                            KeyHook.KeyBufferStart()
                            UndoStart()
                            画面更新を停止する(True)
                            Description = GetDescription()
                            NoRevDescription = GetNoRevDescription()
                            Try
                                ClaimAssist()
                            Catch
                            End Try
                            画面更新を開始する()
                            UndoStop()
                            KeyHook.KeyBufferStop(System.Windows.Forms.Keys.None)
                            CursorClear()
                            ' Clearing the counter keeps the same pending work from running again
                            ' on the next selection change.
                            ClaimDeleteCounter = 0
                        End If
                        BusySelectChange = False
                        LeftClicked = False
                        Exit Sub
                    End If
                    ' HaikeiOff marks this change as used by a mode change, so no coloring
                    ' follows.
                    Dim HaikeiOff As Boolean = False
                    Try
                        If RunMagicReplace = True Then
                            If WStart < OriginalRange.Start OrElse ExOriginalRange.End <= [WEnd] Then
                                MagicReplace.OriginalRangeを再定義する()
                                MagicReplace.EndMagicReplace()
                                HaikeiOff = True
                            End If
                        ElseIf RunMagicSelect = True AndAlso (WStart < MagicSelectStartPosition OrElse MagicSelectEndPosition <= [WEnd]) Then
                            If LeftClicked = True Then
                                RunMagicSelect = False
                                MagicSelect.MagicSelectStart()
                                HaikeiOff = True
                            Else
                                MagicSelect.MagicSelectEnd()
                                HaikeiOff = True
                            End If
                        ElseIf LeftClicked = True AndAlso RunMagicReplace = False AndAlso RunMagicSelect = False Then
                            ' A plain click with neither mode running starts MagicSelect, then
                            ' runs any pending ClaimAssist work in the same bracketed order as
                            ' above.
                            MagicSelect.MagicSelectStart()
                            If ClaimDeleteCounter > 0 Then
                                CursorToNormal()
                                KeyHook.KeyBufferStart()
                                UndoStart()
                                画面更新を停止する(True)
                                Description = GetDescription()
                                NoRevDescription = GetNoRevDescription()
                                Try
                                    ClaimAssist()
                                Catch
                                End Try
                                画面更新を開始する()
                                UndoStop()
                                KeyHook.KeyBufferStop(System.Windows.Forms.Keys.None)
                                CursorClear()
                                ClaimDeleteCounter = 0
                            End If
                            HaikeiOff = True
                        End If
                    Catch
                        ' A failure during a mode change still counts as handled, so coloring is
                        ' skipped.
                        HaikeiOff = True
                    End Try
                    ' The called routines may change RunAssist or the mode flags, so they are
                    ' tested again after the changes above.
                    If HaikeiOff = True OrElse RunAssist = False OrElse RunMagicSelect = True OrElse RunMagicReplace = True Then
                        BusySelectChange = False
                        LeftClicked = False
                        Exit Sub
                    End If
                    ' Coloring is wrapped in the key buffer and undo brackets like the ClaimAssist
                    ' steps.
                    KeyHook.KeyBufferStart()
                    UndoStart()
                    If adjustedCursor = True Then
                        入力した文字の色を変更する(一つ前の選択位置, True, 10)
                    Else
                        入力した文字の色を変更する([WEnd], False, 10)
                    End If
                    ' UndoStop and KeyBufferStop run in reverse order of their start calls.
                    UndoStop()
                    KeyHook.KeyBufferStop(System.Windows.Forms.Keys.None)
                Catch
                    ' On error the tracked document and selection are rebuilt from the active
                    ' document when they are Nothing, so later handlers have objects to work with.
                    If objDoc Is Nothing Then
                        objDoc = objApp.ActiveDocument
                    End If
                    If objSelect Is Nothing Then
                        objSelect = objDoc.ActiveWindow.Selection
                    End If
                End Try
            End If
            ' Reached after both normal completion and the Catch, so BusySelectChange and
            ' LeftClicked are cleared whatever happened.
            BusySelectChange = False
            LeftClicked = False
        End If
    End Sub

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        ' Holding Shift while the add-in loads runs ゾンビプロセスを強制終了する; otherwise startup does nothing
        ' extra.
        If My.Computer.Keyboard.ShiftKeyDown = True Then
            ゾンビプロセスを強制終了する()
        End If
    End Sub
#Region "VSTO で生成されたコード"

    '''<summary>
    '''VSTO Designer サポートに必要なメソッドです。
    '''コード エディターを使って変更をしないでください。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        ' Both collections are created through Globals.Factory, which the constructor sets, with
        ' this add-in as owner.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", DirectCast(Me, Object))
        Me.VstoSmartTags = Globals.Factory.CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", DirectCast(Me, Object))
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Assigning the WithEvents Application field attaches every Handles Application.* handler
        ' above, so Word events reach this class only from this point.
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Word.Application)(GetType(Microsoft.Office.Interop.Word.Application), "Application")
        ' Other code reaches the add-in through Globals.ThisAddIn, so it must be set before
        ' startup code runs.
        Globals.ThisAddIn = Me
        ' Visual styles are turned on before any Windows Forms window, such as the ones created in
        ' Thisaddinによる初期設定, is shown.
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        ' Data binding is wrapped in BeginInit/EndInit calls on the add-in and its collections.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' Cached data is filled only when a DataHost exists and its cache is initialized.
        If (Not (Me.DataHost) Is Nothing) AndAlso Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Caching requests are passed to DataHost with this add-in as owner.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        ' Passes to DataHost like StartCaching.
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        ' Answer comes straight from DataHost.
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        ' The add-in begins initialization before its two collections.
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
        Me.VstoSmartTags.BeginInit()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        ' EndInit runs in the reverse order of BeginInitialization, collections first and the
        ' add-in last.
        Me.VstoSmartTags.EndInit()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        ' Answer comes straight from DataHost.
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    '''<summary>
    '''VSTO Designer で生成されたコードは、LinkDemand に従いません。
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' Both collections are disposed before the base shutdown runs.
        Me.VstoSmartTags.Dispose()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Created in InitializeControls and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents VstoSmartTags As Global.Microsoft.Office.Tools.SmartTagCollection

    ''' <summary>
    ''' Filled in Initialize; its events drive every Handles Application.* method in this class.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0")> _
    Friend WithEvents Application As Global.Microsoft.Office.Interop.Word.Application

    ''' <summary>
    ''' Runs before Initialize, so the factory is already in Globals when InitializeControls uses
    ''' it.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Word.ApplicationFactory, ByVal serviceProvider As Global.System.IServiceProvider)
        ' The two strings name the host item and this add-in to the VSTO base class.
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Globals.Factory is the factory InitializeControls later uses to build the collections.
        Globals.Factory = factory
    End Sub


#End Region

End Class
