' The host: a stand-in for Word itself. It starts the Word object model stand-in, loads the add-in
' as the VSTO runtime does, opens a document and performs the user's actions given on the command
' line, then prints the state and quits Word through the ribbon's Close.
'   WordHost.exe DOCUMENT [ACTION]...   (see README.md for the actions)
Imports System.Drawing
Imports System.Reflection
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Tools.Ribbon
Imports WinApp = System.Windows.Forms.Application

Public Module Host

    Private app As Microsoft.Office.Interop.Word.Application
    Private runtime As Microsoft.Office.Tools.AddInRuntime
    Private ReadOnly actions As New Queue(Of String)
    ''' <summary>Actions that a program running the host in its own process adds (the tests).</summary>
    Public ReadOnly ExtraActions As New Dictionary(Of String, Action(Of String))
    Private running As Integer
    Private posted As Boolean
    Private ctx As Form
    Private lastActivity As DateTime = DateTime.Now
    Private waitUntil As DateTime = DateTime.Now
    Private dialogSeen As New Dictionary(Of Form, DateTime)
    Private Const Settle As Integer = 300
    Private imeText As String = ""
    Private Const DialogTimeout As Integer = 1500

    Private ReadOnly KeyCodes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"Enter", &HD}, {"Back", &H8}, {"Tab", &H9}, {"Escape", &H1B}, {"Space", &H20}, {"Delete", &H2E},
        {"Left", &H25}, {"Up", &H26}, {"Right", &H27}, {"Down", &H28}, {"Home", &H24}, {"End", &H23},
        {"Ctrl", &H11}, {"Shift", &H10}, {"Alt", &H12}, {"Insert", &H2D}}

    <STAThread>
    Public Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("usage: WordHost.exe DOCUMENT [ACTION]...")
            Return 2
        End If
        Console.OutputEncoding = New System.Text.UTF8Encoding(False)
        ' A Windows profile always has a desktop folder; the add-in writes files there.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        WinApp.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler WinApp.ThreadException, Sub(s, e) Report(e.Exception)
        ctx = New Form()
        Dim h = ctx.Handle
        System.Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        app = New Microsoft.Office.Interop.Word.Application()
        NativeMethods.KeyTarget = AddressOf WordWindowKey
        Try
            runtime = New Microsoft.Office.Tools.AddInRuntime(GetType(WordAddIn1.ThisAddIn).Assembly, app)
        Catch ex As Exception
            Report(ex)
        End Try
        actions.Enqueue("open=" & args(0))
        For Each a In args.Skip(1)
            actions.Enqueue(a)
        Next
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
        WinApp.Run()
        timer.Stop()
        Return 0
    End Function

    Private Sub Report(ex As Exception)
        Console.WriteLine("[exception] " & ex.GetType().Name & ": " & ex.Message)
        Dim st = If(ex.StackTrace, "").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Take(6)
        For Each l In st
            Console.WriteLine("    " & l.Trim())
        Next
    End Sub

    ''' <summary>Runs the next action when the add-in's work has settled; answers dialogs.</summary>
    Private Sub Tick(sender As Object, e As EventArgs)
        If posted Then Return
        Dim modal = WinApp.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).LastOrDefault()
        If modal IsNot Nothing Then
            If Not dialogSeen.ContainsKey(modal) Then
                dialogSeen(modal) = DateTime.Now
                Console.WriteLine("[dialog] " & modal.Text & ": " & DialogText(modal))
            End If
            If actions.Count > 0 AndAlso actions.Peek().StartsWith("answer=") Then
                Answer(modal, actions.Dequeue().Substring(7))
                Return
            End If
            If actions.Count > 0 AndAlso actions.Peek().StartsWith("files=") AndAlso Not IsMessageBox(modal) Then
                ' Mono's file dialog first makes its thumbnails; pressing Open before then hangs it.
                If (DateTime.Now - dialogSeen(modal)).TotalMilliseconds > 1000 Then PickFiles(modal, actions.Dequeue().Substring(6))
                Return
            End If
            ' A pick list or other form of the add-in takes the next key or mouse action.
            If actions.Count > 0 AndAlso Not IsMessageBox(modal) AndAlso DateTime.Now > waitUntil Then
                Post()
                Return
            End If
            If (DateTime.Now - dialogSeen(modal)).TotalMilliseconds > DialogTimeout AndAlso DateTime.Now > waitUntil Then
                Answer(modal, "")
            End If
            Return
        End If
        If running > 0 OrElse DateTime.Now < waitUntil Then Return
        If (DateTime.Now - lastActivity).TotalMilliseconds < Settle Then Return
        If actions.Count = 0 Then
            Finish()
            Return
        End If
        Post()
    End Sub

    ''' <summary>Runs the next action from the message loop, not inside the timer's Tick, so that
    ''' the timer goes on ticking while an action waits in a modal form.</summary>
    Private Sub Post()
        posted = True
        ctx.BeginInvoke(New MethodInvoker(AddressOf RunNext))
    End Sub

    Private Sub RunNext()
        posted = False
        Dim a = actions.Dequeue()
        running += 1
        Try
            Perform(a)
        Catch ex As Exception
            Report(ex)
        Finally
            running -= 1
            lastActivity = DateTime.Now
            FocusWord()
        End Try
    End Sub

    Private Function IsMessageBox(f As Form) As Boolean
        Return f.GetType().Name.Contains("MessageBox")
    End Function

    Private Function DialogText(f As Form) As String
        Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fld IsNot Nothing Then Return CStr(fld.GetValue(f))
        ' Labels say what they say; a list shows its items, the chosen one marked with *.
        Return String.Join(" ", AllControls(f).Select(Function(c) If(TypeOf c Is Label, c.Text, If(TypeOf c Is ListBox,
            String.Join(" | ", DirectCast(c, ListBox).Items.Cast(Of Object)().Select(Function(x, i) If(DirectCast(c, ListBox).GetSelected(i), "*", "") & x.ToString())), Nothing))).Where(Function(t) t IsNot Nothing))
    End Function

    ''' <summary>Closes a dialog with the named button (Yes, No, OK, Cancel); the default one when empty.</summary>
    Private Sub Answer(f As Form, name As String)
        Dim buttons = AllControls(f).OfType(Of Button)().ToList()
        Dim b = buttons.FirstOrDefault(Function(x) String.Equals(x.DialogResult.ToString(), name, StringComparison.OrdinalIgnoreCase) OrElse
                                           String.Equals(x.Text.Replace("&", ""), name, StringComparison.OrdinalIgnoreCase))
        ' A message box takes its default button; a form of the add-in without one is closed.
        If b Is Nothing AndAlso name = "" Then b = If(TryCast(f.AcceptButton, Button), If(IsMessageBox(f), buttons.FirstOrDefault(), Nothing))
        Console.WriteLine("[dialog] answered " & If(b Is Nothing, "(closed)", b.Text.Replace("&", "")))
        If b IsNot Nothing Then
            b.PerformClick()
        Else
            f.Close()
        End If
        lastActivity = DateTime.Now
    End Sub

    ''' <summary>Answers a file dialog as a user does: types the files, quoted, into its file name
    ''' box and presses Open (Mono's dialog is a form whose owner is the FileDialog).</summary>
    Private Sub PickFiles(f As Form, paths As String)
        Dim owner = f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)
        If Not TypeOf owner Is FileDialog Then
            Console.WriteLine("[dialog] not a file dialog for files=" & paths)
            Return
        End If
        Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
        DirectCast(field("fileNameComboBox"), ComboBox).Text = String.Join(" ", paths.Split(";"c).Select(Function(p) """" & IO.Path.GetFullPath(p) & """"))
        Console.WriteLine("[dialog] files " & paths)
        DirectCast(field("openSaveButton"), Button).PerformClick()
        lastActivity = DateTime.Now
    End Sub

    Private Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>The Word window has the focus, with the caret drawn at the selection.</summary>
    Private Sub FocusWord()
        If app.Documents.Count = 0 Then Return
        NativeMethods.FocusWindow = New IntPtr(app.ActiveWindow.Hwnd)
        NativeMethods.SetCaret(PointAt(app.Selection.Start))
    End Sub

    Private Sub Perform(action As String)
        Dim i = action.IndexOf("="c)
        Dim verb = If(i < 0, action, action.Substring(0, i))
        Dim arg = If(i < 0, "", action.Substring(i + 1))
        Select Case verb
            Case "open"
                app.Documents.Open(IO.Path.GetFullPath(arg))
            Case "click"
                ClickControl(arg)
            Case "type"
                ' What has no key of its own goes through the IME, which commits each run of it
                ' at once, as one VK_PROCESSKEY press.
                Dim run = ""
                For Each ch In arg
                    If OwnKey(ch) = 0 Then
                        run &= ch
                    Else
                        ImeCommit(run)
                        run = ""
                        TypeChar(ch)
                    End If
                Next
                ImeCommit(run)
            Case "key"
                PressChord(arg)
            Case "select"
                Dim p = arg.Split("-"c)
                MouseSelect(CInt(p(0)), CInt(p(1)))
            Case "click-at"
                MouseSelect(CInt(arg), CInt(arg))
            Case "dblclick-at"
                MouseSelect(CInt(arg), CInt(arg))
                NativeMethods.SendMouse(NativeMethods.WM_LBUTTONDBLCLK, PointAt(CInt(arg)))
                app.UserDoubleClick(CInt(arg))
                NativeMethods.SendMouse(NativeMethods.WM_LBUTTONUP, PointAt(CInt(arg)))
            Case "track"
                app.ActiveDocument.TrackRevisions = (arg = "on")
            Case "comment"
                app.ActiveDocument.Comments.Add(app.Selection.Range, arg)
            Case "save"
                app.ActiveDocument.Save()
            Case "saveas"
                app.ActiveDocument.SaveAs2(IO.Path.GetFullPath(arg))
            Case "close"
                app.ActiveDocument.Close()
            Case "wait"
                waitUntil = DateTime.Now.AddMilliseconds(CInt(arg))
            Case "answer"
                Console.WriteLine("[dialog] none open for answer=" & arg)
            Case "files"
                Console.WriteLine("[dialog] no file dialog open for files=" & arg)
            Case "shot"
                Dim p = Process.Start("import", "-window root """ & IO.Path.GetFullPath(arg) & """")
                p.WaitForExit()
            Case "print"
                PrintState()
            Case "form-click", "form-text"
                FormControl(verb, arg)
            Case "color"
                ' The colour dialog's own form holds the dialog as its owner; the user picks the colour.
                Dim f = WinApp.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso x.Modal)
                Dim cd = TryCast(f?.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), ColorDialog)
                If cd Is Nothing Then
                    Console.WriteLine("[host] no colour dialog open for color=" & arg)
                Else
                    cd.Color = ColorTranslator.FromHtml("#" & arg)
                End If
            Case Else
                If ExtraActions.ContainsKey(verb) Then
                    ExtraActions(verb)(arg)
                Else
                    Console.WriteLine("[host] unknown action: " & action)
                End If
        End Select
    End Sub

    ''' <summary>Clicks a button (form-click=NAME) or enters text, or picks a list item by its text
    ''' (form-text=NAME=TEXT), in the open dialog of the add-in; refused when hidden or disabled.</summary>
    Private Sub FormControl(verb As String, arg As String)
        Dim name = arg.Split("="c)(0)
        Dim f = WinApp.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso x.Modal)
        Dim c = If(f Is Nothing, Nothing, AllControls(f).FirstOrDefault(Function(x) x.Name = name))
        If c Is Nothing Then
            Console.WriteLine("[host] no control " & name & " in an open dialog")
        ElseIf Not (c.Visible AndAlso c.Enabled) Then
            Console.WriteLine("[host] refused: " & name & " is " & If(c.Visible, "disabled", "hidden"))
        ElseIf verb = "form-click" Then
            DirectCast(c, IButtonControl).PerformClick()
        Else
            c.Text = arg.Substring(name.Length + 1)
        End If
    End Sub

    Private Function PointAt(pos As Integer) As Point
        Return New Point(10 + pos Mod 40 * 12, 10 + pos \ 40 * 18)
    End Function

    Private Sub MouseSelect(s As Integer, e As Integer)
        NativeMethods.SendMouse(NativeMethods.WM_LBUTTONDOWN, PointAt(s))
        app.UserSelect(s, e)
        NativeMethods.SendMouse(NativeMethods.WM_LBUTTONUP, PointAt(e))
    End Sub

    ''' <summary>The virtual key of a character that has its own key; 0 for what the IME commits.</summary>
    Private Function OwnKey(ch As Char) As Integer
        If ch >= "a"c AndAlso ch <= "z"c Then Return AscW(Char.ToUpperInvariant(ch))
        If (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = " "c Then Return AscW(ch)
        Return 0
    End Function

    ''' <summary>A key press for a character that has its own key.</summary>
    Private Sub TypeChar(ch As Char)
        NativeMethods.SendKey(OwnKey(ch), True, ch)
        NativeMethods.SendKey(OwnKey(ch), False, ch)
        WinApp.DoEvents()
    End Sub

    ''' <summary>The IME commits text: the key that commits it comes as VK_PROCESSKEY, and Word
    ''' inserts the whole text.</summary>
    Private Sub ImeCommit(text As String)
        If text = "" Then Return
        imeText = text
        NativeMethods.SendKey(&HE5, True)
        NativeMethods.SendKey(&HE5, False)
        WinApp.DoEvents()
    End Sub

    Private Sub PressChord(chord As String)
        Dim parts = chord.Split("+"c)
        Dim codes = parts.Select(Function(p) If(KeyCodes.ContainsKey(p), KeyCodes(p), AscW(Char.ToUpperInvariant(p(0))))).ToList()
        For Each c In codes
            NativeMethods.SendKey(c, True)
        Next
        For Each c In Enumerable.Reverse(codes)
            NativeMethods.SendKey(c, False)
        Next
        WinApp.DoEvents()
    End Sub

    Private Function Held(vk As Integer) As Boolean
        Return (NativeMethods.GetKeyState(vk) And &H8000) <> 0
    End Function

    ''' <summary>What the Word window does with a key that no hook swallowed.</summary>
    Private Sub WordWindowKey(vk As Integer, down As Boolean, ch As Char)
        If Not down OrElse app.Documents.Count = 0 Then Return
        Dim sel = app.Selection
        Dim ctrl = Held(&H11), shift = Held(&H10), alt = Held(&H12)
        If ctrl Then
            Select Case vk
                Case AscW("C"c) : sel.Copy()
                Case AscW("X"c) : sel.Cut()
                Case AscW("V"c) : sel.Paste()
                Case AscW("Z"c) : app.ActiveDocument.Undo()
                Case AscW("A"c) : sel.WholeStory() : app.RaiseSelectionChange()
            End Select
            Return
        End If
        If alt Then Return
        Dim ext = If(shift, WdMovementType.wdExtend, WdMovementType.wdMove)
        Select Case vk
            Case &HD : sel.TypeParagraph()
            Case &H8 : sel.TypeBackspace()
            Case &H2E : sel.Delete()
            Case &H25 : sel.MoveLeft(WdUnits.wdCharacter, 1, ext) : app.RaiseSelectionChange()
            Case &H27 : sel.MoveRight(WdUnits.wdCharacter, 1, ext) : app.RaiseSelectionChange()
            Case &H26 : sel.MoveUp(WdUnits.wdLine, 1, ext) : app.RaiseSelectionChange()
            Case &H28 : sel.MoveDown(WdUnits.wdLine, 1, ext) : app.RaiseSelectionChange()
            Case &H24 : sel.HomeKey(WdUnits.wdLine, ext) : app.RaiseSelectionChange()
            Case &H23 : sel.EndKey(WdUnits.wdLine, ext) : app.RaiseSelectionChange()
            Case &H9 : sel.TypeText(vbTab)
            Case &H10, &H11, &H12, &H1B
            Case &HE5 : sel.TypeText(imeText)
            Case Else
                If ch <> Nothing Then sel.TypeText(ch.ToString())
        End Select
    End Sub

    Public Iterator Function AllRibbonControls() As IEnumerable(Of (tab As RibbonTab, group As RibbonGroup, ctl As RibbonControl))
        If runtime Is Nothing Then Return
        For Each r In runtime.Ribbons
            For Each t In r.Tabs
                For Each g In t.Groups
                    For Each c In g.Items
                        Yield (t, g, c)
                    Next
                Next
            Next
        Next
    End Function

    Private Sub ClickControl(name As String)
        Dim found = AllRibbonControls().FirstOrDefault(Function(x) x.ctl.Name = name)
        If found.ctl Is Nothing Then
            Console.WriteLine("[host] no ribbon control " & name)
        ElseIf Not (found.tab.Visible AndAlso found.group.Visible AndAlso found.ctl.Visible) Then
            Console.WriteLine("[host] refused: " & name & " is hidden")
        ElseIf Not found.ctl.Enabled Then
            Console.WriteLine("[host] refused: " & name & " is disabled")
        ElseIf TypeOf found.ctl Is RibbonToggleButton Then
            DirectCast(found.ctl, RibbonToggleButton).PerformClick()
        ElseIf TypeOf found.ctl Is RibbonButton Then
            DirectCast(found.ctl, RibbonButton).PerformClick()
        End If
    End Sub

    Private Sub PrintState()
        Console.WriteLine("== ribbon ==")
        If runtime IsNot Nothing Then
            For Each r In runtime.Ribbons
                For Each t In r.Tabs
                    Console.WriteLine("tab " & t.Name & " (" & t.Label & ")" & If(t.Visible, "", " hidden"))
                    If Not t.Visible Then Continue For
                    For Each g In t.Groups
                        Console.WriteLine("  group " & g.Name & " (" & g.Label & ")" & If(g.Visible, "", " hidden"))
                        If Not g.Visible Then Continue For
                        For Each c In g.Items.Where(Function(x) x.Visible AndAlso Not TypeOf x Is RibbonSeparator)
                            Dim tb = TryCast(c, RibbonToggleButton)
                            Console.WriteLine("    " & c.Name & If(tb Is Nothing, "", If(tb.Checked, " [x]", " [ ]")) & " """ & c.Label & """" & If(c.Enabled, "", " disabled"))
                        Next
                    Next
                Next
            Next
        End If
        ' The add-in's windows that show beside the document, with what their labels say.
        For Each f In WinApp.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot ctx AndAlso Not x.Modal)
            Console.WriteLine("form " & f.Name & ": " & DialogText(f))
        Next
        Console.WriteLine("== hooks == keyboard " & NativeMethods.HookCount(NativeMethods.WH_KEYBOARD) & ", mouse " & NativeMethods.HookCount(NativeMethods.WH_MOUSE))
        Console.WriteLine("== documents ==")
        For Each d As Document In app.Documents
            Console.WriteLine("-- " & d.FullName & If(d Is app.ActiveDocument, " (active)", ""))
            Console.WriteLine(d.DescribeState())
        Next
    End Sub

    ''' <summary>Word quits: it closes each open document (DocumentBeforeClose), then unloads the add-in.</summary>
    Private Sub Finish()
        PrintState()
        Try
            For Each d As Document In app.Documents
                d.Close()
            Next
            If runtime IsNot Nothing Then runtime.Shutdown()
        Catch ex As Exception
            Report(ex)
        End Try
        Console.WriteLine("== quit ==")
        Console.WriteLine("Word quit " & app.QuitCount & " time(s), hooks left: keyboard " & NativeMethods.HookCount(NativeMethods.WH_KEYBOARD) & ", mouse " & NativeMethods.HookCount(NativeMethods.WH_MOUSE))
        WinApp.Exit()
    End Sub

End Module
