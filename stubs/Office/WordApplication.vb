' Stand-in for Word's Application (Microsoft.Office.Interop.Word.Application) with its Documents,
' windows, panes, views, options and undo record. Application raises DocumentOpen, DocumentChange,
' DocumentBeforeClose, WindowSelectionChange and WindowBeforeDoubleClick when the user (the host)
' does what raises them in Word; the host-facing members (UserSelect, UserDoubleClick,
' RaiseSelectionChange, QuitCount) are marked as such.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Word
    Public Delegate Sub ApplicationEvents4_DocumentBeforeCloseEventHandler(Doc As Document, ByRef Cancel As Boolean)
    Public Delegate Sub ApplicationEvents4_WindowBeforeDoubleClickEventHandler(Sel As Selection, ByRef Cancel As Boolean)

    Public Class Application
        Public Event DocumentOpen(Doc As Document)
        Public Event DocumentChange()
        Public Event DocumentBeforeClose As ApplicationEvents4_DocumentBeforeCloseEventHandler
        Public Event WindowSelectionChange(Sel As Selection)
        Public Event WindowBeforeDoubleClick As ApplicationEvents4_WindowBeforeDoubleClickEventHandler

        Friend ReadOnly Docs As New List(Of Document)
        ''' <summary>Documents in the order they were last active, most recent last.</summary>
        Private ReadOnly activation As New List(Of Document)
        Private _active As Document
        Friend Clip As Clipping
        Friend ReadOnly FindState As New FindSettings()
        Friend CurrentFolder As String
        Friend ReadOnly UserName As String = Environment.UserName
        Private newCount As Integer
        Private nextHwnd As Integer = &H10010
        Private ReadOnly _documents As Documents
        Private ReadOnly _options As New Options()
        Private ReadOnly _undoRecord As New UndoRecord()
        Private _commandBars As Microsoft.Office.Core.CommandBars
        Private _quitCount As Integer

        Public Sub New()
            _documents = New Documents(Me)
        End Sub

        Friend Function NewHwnd() As Integer
            SyncLock Docs
                nextHwnd += &H10
                Return nextHwnd
            End SyncLock
        End Function

        Friend Function NewName() As String
            newCount += 1
            Return "文書" & newCount
        End Function

        Public ReadOnly Property Documents As Documents
            Get
                Return _documents
            End Get
        End Property

        ''' <summary>The active document; with none open Word raises an error.</summary>
        Public ReadOnly Property ActiveDocument As Document
            Get
                If _active Is Nothing Then Throw New COMException("This command is not available because no document is open.", &H800A1098)
                Return _active
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveDocument.Win
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return ActiveWindow.Selection
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                SyncLock Docs
                    Return New Windows(Docs.Where(Function(d) d.Visible).SelectMany(Function(d) d.WinList).ToList())
                End SyncLock
            End Get
        End Property

        Public Property ScreenUpdating As Boolean = True
        Public Property Width As Integer = 1210
        Public Property Height As Integer = 800

        Public ReadOnly Property Options As Options
            Get
                Return _options
            End Get
        End Property

        Public ReadOnly Property UndoRecord As UndoRecord
            Get
                Return _undoRecord
            End Get
        End Property

        ''' <summary>1 mm = 72 / 25.4 points.</summary>
        Public Function MillimetersToPoints(Millimeters As Single) As Single
            Return CSng(Millimeters * 72.0 / 25.4)
        End Function

        ''' <summary>The folder that relative file names are taken from.</summary>
        Public Sub ChangeFileOpenDirectory(Path As String)
            CurrentFolder = WordFiles.Native(Path)
        End Sub

        Public ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars
            Get
                If _commandBars Is Nothing Then _commandBars = New Microsoft.Office.Core.CommandBars(Me)
                Return _commandBars
            End Get
        End Property

        ''' <summary>Does on the document what Word does for a built-in command run by
        ''' CommandBars.ExecuteMso. MinimizeRibbon only folds the ribbon (its pressed state is
        ''' kept by CommandBars); the document is untouched.</summary>
        Friend Sub RunBuiltInCommand(id As String)
            Select Case id
                Case "MinimizeRibbon"
            End Select
        End Sub

        ''' <summary>
        ''' In this stub Quit only counts the call and ignores SaveChanges, OriginalFormat and
        ''' RouteDocument, so every document stays open and the application keeps running. Real Word
        ''' closes its documents, saving or prompting as SaveChanges says, and then exits.
        ''' </summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            _quitCount += 1
        End Sub

        ''' <summary>Host-facing: how many times Quit was called.</summary>
        Public ReadOnly Property QuitCount As Integer
            Get
                Return _quitCount
            End Get
        End Property

        ' ---- documents becoming active, opening and closing ----

        Friend Sub AddDocument(doc As Document)
            SyncLock Docs
                doc.Win = New Window(Me, doc)
                doc.WinList.Add(doc.Win)
                Docs.Add(doc)
            End SyncLock
        End Sub

        ''' <summary>Makes doc active and raises DocumentChange, as Word does.</summary>
        Friend Sub ActivateDocument(doc As Document)
            SyncLock Docs
                If Not Docs.Contains(doc) Then Return
                doc.Visible = True
                _active = doc
                ' The document's window comes to the front with the focus.
                NativeMethods.FocusWindow = New IntPtr(doc.Win.Hwnd)
                activation.Remove(doc)
                activation.Add(doc)
            End SyncLock
            RaiseEvent DocumentChange()
        End Sub

        Friend Sub RaiseOpen(doc As Document)
            RaiseEvent DocumentOpen(doc)
        End Sub

        Friend Sub CloseDocument(doc As Document)
            Dim cancel As Boolean = False
            RaiseEvent DocumentBeforeClose(doc, cancel)
            If cancel Then Return
            Dim wasActive As Boolean
            SyncLock Docs
                If Not Docs.Remove(doc) Then Return
                activation.Remove(doc)
                wasActive = _active Is doc
                If wasActive Then
                    _active = activation.LastOrDefault(Function(d) d.Visible)
                End If
            End SyncLock
            If wasActive Then RaiseEvent DocumentChange()
        End Sub

        ' ---- host-facing: the user at work ----

        ''' <summary>Host-facing: the user selects start..end of the active document with the
        ''' mouse; Word raises WindowSelectionChange.</summary>
        Public Sub UserSelect(start As Integer, [end] As Integer)
            Dim sel = Selection
            sel.SelectIn(ActiveDocument.Main, start, [end])
            RaiseEvent WindowSelectionChange(sel)
        End Sub

        ''' <summary>Host-facing: the user double-clicks at pos. The caret goes to pos, Word raises
        ''' WindowBeforeDoubleClick; unless a handler cancels, the word at pos (a run of one script
        ''' class: kanji, hiragana, katakana, latin and digits) is selected and
        ''' WindowSelectionChange follows.</summary>
        Public Sub UserDoubleClick(pos As Integer)
            Dim sel = Selection
            Dim st = ActiveDocument.Main
            sel.SelectIn(st, pos, pos)
            Dim cancel As Boolean = False
            RaiseEvent WindowBeforeDoubleClick(sel, cancel)
            If cancel Then Return
            Dim a As Integer, b As Integer
            SyncLock st.Doc.Lock
                a = Motion.WordStart(st, Math.Min(pos, st.Length - 1))
                b = a
                If b < st.Length Then
                    Dim k = Motion.ScriptClass(st.Text(b))
                    If k = 7 Then
                        b += 1
                    Else
                        While b < st.Length AndAlso Motion.ScriptClass(st.Text(b)) = k
                            b += 1
                        End While
                    End If
                End If
            End SyncLock
            sel.SelectIn(st, a, b)
            RaiseEvent WindowSelectionChange(sel)
        End Sub

        ''' <summary>Host-facing: raises WindowSelectionChange for the active window's selection
        ''' (after the host moved the caret by keys).</summary>
        Public Sub RaiseSelectionChange()
            RaiseEvent WindowSelectionChange(Selection)
        End Sub
    End Class

    Public Class Documents
        Implements IEnumerable
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                SyncLock app.Docs
                    Return app.Docs.Count
                End SyncLock
            End Get
        End Property

        ''' <summary>By 1-based index or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Document
            Get
                SyncLock app.Docs
                    If TypeOf Index Is String Then
                        Dim d = app.Docs.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                                                              String.Equals(x.FullName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                        If d Is Nothing Then Throw New COMException("The requested member of the collection does not exist.", &H800A16DD)
                        Return d
                    End If
                    ' An integer index outside 1..Count throws ArgumentOutOfRangeException from
                    ' the List in this stub. Word raises a COMException saying the requested
                    ' member of the collection does not exist.
                    Return app.Docs(CInt(Index) - 1)
                End SyncLock
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock app.Docs
                Return app.Docs.ToList().GetEnumerator()
            End SyncLock
        End Function

        ''' <summary>Opens a file (a .docx package, filtered HTML or text, told by its content).
        ''' Word raises DocumentChange as the document becomes active, then DocumentOpen; an
        ''' invisible document does not become active. A file already open is activated.</summary>
        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing, Optional PasswordTemplate As Object = Nothing,
                             Optional Revert As Object = Nothing, Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Encoding As Object = Nothing, Optional Visible As Object = Nothing,
                             Optional OpenAndRepair As Object = Nothing, Optional DocumentDirection As Object = Nothing, Optional NoEncodingDialog As Object = Nothing,
                             Optional XMLTransform As Object = Nothing) As Document
            ' This stub reads only FileName and Visible and ignores ReadOnly, the password
            ' arguments, Format, Encoding and the rest. Word opens the file read-only when
            ' ReadOnly is True and uses the password arguments to open protected files.
            Dim path = WordFiles.FullPath(CStr(FileName), app)
            Dim existing As Document
            SyncLock app.Docs
                existing = app.Docs.FirstOrDefault(Function(d) d.FullName = path)
            End SyncLock
            If existing IsNot Nothing Then
                existing.Activate()
                Return existing
            End If
            Dim doc As New Document(app, IO.Path.GetFileName(path))
            WordFiles.Read(doc, path)
            doc.MarkSaved(path)
            doc.Visible = Not Document.IsGiven(Visible) OrElse CBool(Visible)
            app.AddDocument(doc)
            If doc.Visible Then app.ActivateDocument(doc)
            app.RaiseOpen(doc)
            Return doc
        End Function

        ''' <summary>A new document, empty or (with Template) holding the template's text. Word
        ''' raises DocumentChange as it becomes active (NewDocument, not DocumentOpen).</summary>
        Public Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing,
                            Optional Visible As Object = Nothing) As Document
            Dim doc As New Document(app, app.NewName())
            ' If the template path does not exist, this stub silently leaves the new document
            ' empty, where Word raises an error. NewTemplate and DocumentType are ignored here, so
            ' NewTemplate True never gives a new template as it does in Word.
            If Document.IsGiven(Template) AndAlso CStr(Template) <> "" Then
                Dim path = WordFiles.FullPath(CStr(Template), app)
                If IO.File.Exists(path) Then WordFiles.Read(doc, path)
            End If
            doc.Saved = True
            doc.Visible = Not Document.IsGiven(Visible) OrElse CBool(Visible)
            app.AddDocument(doc)
            If doc.Visible Then app.ActivateDocument(doc)
            Return doc
        End Function
    End Class

    Public Class Windows
        Implements IEnumerable
        Private ReadOnly list As List(Of Window)

        Friend Sub New(list As List(Of Window))
            Me.list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Window
            Get
                Return list(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function

        ''' <summary>Tiles the windows over the application's area (columns x rows), or
        ''' cascades them.</summary>
        Public Sub Arrange(Optional ArrangeStyle As Object = Nothing)
            If list.Count = 0 Then Return
            Dim app = list(0).App
            Dim style As Integer = If(Document.IsGiven(ArrangeStyle), CInt(ArrangeStyle), WdArrangeStyle.wdTiled)
            Dim n = list.Count
            Dim cols = CInt(Math.Ceiling(Math.Sqrt(n)))
            Dim rows = CInt(Math.Ceiling(n / cols))
            For i = 0 To n - 1
                Dim w = list(i)
                w.WindowState = WdWindowState.wdWindowStateNormal
                If style = WdArrangeStyle.wdTiled Then
                    w.Width = app.Width \ cols
                    w.Height = app.Height \ rows
                    w.Left = (i Mod cols) * w.Width
                    w.Top = (i \ cols) * w.Height
                Else
                    w.Left = i * 20
                    w.Top = i * 20
                    w.Width = app.Width * 3 \ 4
                    w.Height = app.Height * 3 \ 4
                End If
                w.Arranged = CType(style, WdArrangeStyle)
            Next
        End Sub
    End Class

    ''' <summary>A document window: its selection, view, panes (split), size and state.</summary>
    Public Class Window
        Friend ReadOnly App As Application
        Private ReadOnly doc As Document
        Private ReadOnly _hwnd As Integer
        Private ReadOnly _selection As Selection
        Private ReadOnly _view As View
        Private ReadOnly _panes As Panes

        Friend Sub New(app As Application, doc As Document)
            Me.app = app
            Me.doc = doc
            _hwnd = app.NewHwnd()
            _selection = New Selection(Me, doc.Main)
            _view = New View(Me)
            _panes = New Panes(Me)
        End Sub

        ''' <summary>Host-facing: a distinct non-zero handle per window.</summary>
        Public ReadOnly Property Hwnd As Integer
            Get
                Return _hwnd
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return doc
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return _selection
            End Get
        End Property

        Public ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        Public ReadOnly Property Panes As Panes
            Get
                Return _panes
            End Get
        End Property

        Public ReadOnly Property ActivePane As Pane
            Get
                Return _panes.Active
            End Get
        End Property

        Friend Arranged As WdArrangeStyle = CType(-1, WdArrangeStyle)

        Public Sub Activate()
            doc.Win = Me
            doc.Activate()
        End Sub

        ''' <summary>Opens another window on the same document; it becomes the active window.</summary>
        Public Function NewWindow() As Window
            Dim w As New Window(app, doc)
            SyncLock doc.Lock
                doc.WinList.Add(w)
                doc.Win = w
            End SyncLock
            Return w
        End Function

        ''' <summary>Closes the window; closing a document's last window closes the document.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional RouteDocument As Object = Nothing)
            If doc.WinList.Count <= 1 Then
                doc.Close(SaveChanges)
                Return
            End If
            SyncLock doc.Lock
                doc.WinList.Remove(Me)
                If doc.Win Is Me Then doc.Win = doc.WinList(doc.WinList.Count - 1)
            End SyncLock
        End Sub

        Public Property WindowState As WdWindowState = WdWindowState.wdWindowStateMaximize
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Width As Integer = 1210
        Public Property Height As Integer = 800
        Public Property DocumentMap As Boolean
        Public Property DisplayVerticalScrollBar As Boolean = True
        Public Property VerticalPercentScrolled As Integer

        ''' <summary>True while the window is split into two panes.</summary>
        Public Property Split As Boolean
            Get
                Return _panes.Count > 1
            End Get
            Set(value As Boolean)
                _panes.SetCount(If(value, 2, 1))
            End Set
        End Property

    End Class

    Public Class Panes
        Implements IEnumerable
        Private ReadOnly win As Window
        Private ReadOnly list As New List(Of Pane)
        Friend Active As Pane

        Friend Sub New(win As Window)
            Me.win = win
            list.Add(New Pane(win))
            Active = list(0)
        End Sub

        Friend Sub SetCount(n As Integer)
            While list.Count < n
                list.Add(New Pane(win))
            End While
            While list.Count > n
                list.RemoveAt(list.Count - 1)
            End While
            If Not list.Contains(Active) Then Active = list(0)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Pane
            Get
                Return list(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function

    End Class

    Public Class Pane
        Private ReadOnly win As Window

        Friend Sub New(win As Window)
            Me.win = win
        End Sub

        ''' <summary>The panes of a window share its view settings.</summary>
        Public ReadOnly Property View As View
            Get
                Return win.View
            End Get
        End Property

        Public Sub Activate()
            win.Panes.Active = Me
        End Sub

    End Class

    Public Class View
        Private ReadOnly win As Window
        Private savedS As Integer
        Private savedE As Integer

        Friend Sub New(win As Window)
            Me.win = win
        End Sub

        Public Property Type As WdViewType = WdViewType.wdPrintView
        Public Property DisplayBackgrounds As Boolean
        Public Property SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone

        ''' <summary>Moves the selection into the header or footer of the current page, or back
        ''' to the main text. Word allows it only in Print Layout view.</summary>
        Public Property SeekView As WdSeekView
            Get
                Dim st = win.Selection.story
                Dim d = win.Document
                If d.HeaderStories.Contains(st) Then Return WdSeekView.wdSeekCurrentPageHeader
                If d.FooterStories.Contains(st) Then Return WdSeekView.wdSeekCurrentPageFooter
                Return WdSeekView.wdSeekMainDocument
            End Get
            Set(value As WdSeekView)
                If Type <> WdViewType.wdPrintView Then Throw New COMException("This command is not available.", &H800A11FD)
                Dim d = win.Document
                Dim sel = win.Selection
                If sel.story Is d.Main Then
                    savedS = sel.Start
                    savedE = sel.End
                End If
                Select Case value
                    Case WdSeekView.wdSeekMainDocument
                        sel.SelectIn(d.Main, savedS, savedE)
                    Case WdSeekView.wdSeekCurrentPageHeader, WdSeekView.wdSeekPrimaryHeader
                        ' This stub always goes to the first header story, whichever section holds
                        ' the selection. In Word the current-page header is the one belonging to
                        ' the section under the selection, and the same applies to footers below.
                        sel.SelectIn(d.HeaderStories(0), 0, 0)
                    Case WdSeekView.wdSeekCurrentPageFooter, WdSeekView.wdSeekPrimaryFooter
                        sel.SelectIn(d.FooterStories(0), 0, 0)
                    Case Else
                        Throw New COMException("This command is not available.", &H800A11FD)
                End Select
            End Set
        End Property
    End Class

    Public Class Options
        Public Property AutoFormatAsYouTypeApplyBulletedLists As Boolean = True
        Public Property AutoFormatAsYouTypeApplyNumberedLists As Boolean = True
        Public Property TabIndentKey As Boolean = True
    End Class

    ''' <summary>Application.UndoRecord: edits made between StartCustomRecord and EndCustomRecord
    ''' undo as one step (nested records join the outer one).</summary>
    Public Class UndoRecord
        Private depth As Integer
        Private ReadOnly members As New List(Of Document)

        Public ReadOnly Property IsRecordingCustomRecord As Boolean
            Get
                Return depth > 0
            End Get
        End Property

        ''' <summary>
        ''' This stub ignores Name. Word shows Name as the label of the single undo entry that the
        ''' custom record creates.
        ''' </summary>
        Public Sub StartCustomRecord(Optional Name As String = "")
            SyncLock members
                depth += 1
            End SyncLock
        End Sub

        Public Sub EndCustomRecord()
            Dim docs As List(Of Document)
            SyncLock members
                If depth = 0 Then Return
                depth -= 1
                If depth > 0 Then Return
                docs = members.ToList()
                members.Clear()
            End SyncLock
            For Each d In docs
                d.CloseUndoGroup()
            Next
        End Sub

        Friend Sub Joined(doc As Document)
            SyncLock members
                If Not members.Contains(doc) Then members.Add(doc)
            End SyncLock
        End Sub
    End Class

End Namespace
