' Stand-in for Word's Document (Microsoft.Office.Interop.Word.Document) and the objects hanging
' from it: stories, sections, headers and footers, fields, comments, revisions, page setup and the
' page background. One lock per document guards its state, since the add-in reads the document
' from worker tasks.
Imports System.Text

Namespace Microsoft.Office.Interop.Word

    Public Class Document
        Friend ReadOnly App As Application
        Friend ReadOnly Lock As New Object()
        Friend ReadOnly Main As Story
        Friend ReadOnly HeaderStories As New List(Of Story)
        Friend ReadOnly FooterStories As New List(Of Story)
        Friend ReadOnly CommentStory As Story
        Friend ReadOnly CommentList As New List(Of Comment)
        Friend Win As Window
        Friend ReadOnly WinList As New List(Of Window)
        Friend TableCount As Integer
        Friend InlineShapeCount As Integer
        Friend ShapeCount As Integer
        Friend NoLog As Boolean
        Private pending As List(Of UndoStep)
        Private ReadOnly undoStack As New Stack(Of List(Of UndoStep))
        Private editDepth As Integer
        Private _track As Boolean
        Private _show As Boolean = True
        Private _saved As Boolean = True
        Friend _fullName As String
        Friend _name As String
        Friend Visible As Boolean = True
        Private ReadOnly _pageSetup As New PageSetup()
        Private ReadOnly _background As New Shape()
        Private ReadOnly _sections As Sections

        Friend Sub New(app As Application, name As String)
            Me.App = app
            _name = name
            _fullName = name
            Main = New Story(Me, WdStoryType.wdMainTextStory)
            For i = 1 To 3
                HeaderStories.Add(New Story(Me, WdStoryType.wdPrimaryHeaderStory))
                FooterStories.Add(New Story(Me, WdStoryType.wdPrimaryFooterStory))
            Next
            CommentStory = New Story(Me, WdStoryType.wdCommentsStory)
            _sections = New Sections(Me)
        End Sub

        ' ---- edits and undo ----

        ''' <summary>Runs one edit under the document's lock; the changes it logs form one undo
        ''' step unless a custom undo record is being recorded.</summary>
        Friend Sub Edit(action As Action)
            SyncLock Lock
                editDepth += 1
                Try
                    action()
                Finally
                    editDepth -= 1
                    If editDepth = 0 AndAlso Not App.UndoRecord.IsRecordingCustomRecord Then CloseUndoGroup()
                End Try
            End SyncLock
        End Sub

        Friend Function Edit(Of T)(f As Func(Of T)) As T
            Dim r As T
            Edit(Sub() r = f())
            Return r
        End Function

        Friend Sub Logged(st As UndoStep)
            If NoLog Then Return
            _saved = False
            If pending Is Nothing Then
                pending = New List(Of UndoStep)
                If App.UndoRecord.IsRecordingCustomRecord Then App.UndoRecord.Joined(Me)
            End If
            pending.Add(st)
        End Sub

        Friend Sub CloseUndoGroup()
            SyncLock Lock
                If pending IsNot Nothing AndAlso pending.Count > 0 Then undoStack.Push(pending)
                pending = Nothing
            End SyncLock
        End Sub

        ''' <summary>Takes back the last Times edits (an undo record counts as one).</summary>
        Public Function Undo(Optional Times As Object = Nothing) As Boolean
            Dim n As Integer = If(Times Is Nothing OrElse TypeOf Times Is System.Reflection.Missing, 1, CInt(Times))
            Dim done As Boolean = False
            SyncLock Lock
                CloseUndoGroup()
                For k = 1 To n
                    If undoStack.Count = 0 Then Exit For
                    Dim g = undoStack.Pop()
                    NoLog = True
                    Try
                        For i = g.Count - 1 To 0 Step -1
                            Dim st = g(i)
                            Select Case st.Kind
                                Case 1
                                    st.Story.RawRemove(st.Pos, st.Pos + st.Length)
                                Case 2
                                    st.Story.RawInsert(st.Pos, st.Text, st.Fmts)
                                Case 3
                                    For j = 0 To st.Length - 1
                                        st.Story.Fmt(st.Pos + j) = st.Fmts(j)
                                    Next
                            End Select
                        Next
                    Finally
                        NoLog = False
                    End Try
                    _saved = False
                    done = True
                Next
            End SyncLock
            Return done
        End Function

        ' ---- text ----

        ''' <summary>A range of the main text; omitted bounds are the start and end of the story.</summary>
        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            SyncLock Lock
                Return Word.Range.Make(Main, If(IsGiven(Start), CInt(Start), 0), If(IsGiven([End]), CInt([End]), Main.Length))
            End SyncLock
        End Function

        Friend Shared Function IsGiven(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

        Public ReadOnly Property StoryRanges As StoryRanges
            Get
                Return New StoryRanges(Me)
            End Get
        End Property

        Public Sub [Select]()
            Range().Select()
        End Sub

        Public Property TrackRevisions As Boolean
            Get
                SyncLock Lock
                    Return _track
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Lock
                    _track = value
                End SyncLock
            End Set
        End Property

        ''' <summary>While False, deleted revisions are left out of Range.Text.</summary>
        Public Property ShowRevisions As Boolean
            Get
                SyncLock Lock
                    Return _show
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Lock
                    _show = value
                End SyncLock
            End Set
        End Property

        Public ReadOnly Property Revisions As Revisions
            Get
                Return Range().Revisions
            End Get
        End Property

        Public ReadOnly Property Comments As Comments
            Get
                Return New Comments(Me)
            End Get
        End Property

        Public Sub DeleteAllComments()
            Edit(Sub()
                     CommentList.Clear()
                     CommentStory.RawRemove(0, CommentStory.Length - 1)
                 End Sub)
        End Sub

        Public ReadOnly Property Sections As Sections
            Get
                Return _sections
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return _pageSetup
            End Get
        End Property

        ''' <summary>Tables, pictures and drawings: the stand-in keeps none of them, so these count
        ''' the ones found in the .docx file the document was read from.</summary>
        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(TableCount)
            End Get
        End Property

        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(InlineShapeCount)
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(ShapeCount)
            End Get
        End Property

        Public ReadOnly Property Background As Shape
            Get
                Return _background
            End Get
        End Property

        ' ---- windows and names ----

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return Win
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return New Windows(WinList.ToList())
            End Get
        End Property

        ''' <summary>Makes this the active document; Word then raises DocumentChange.</summary>
        Public Sub Activate()
            App.ActivateDocument(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        ''' <summary>The folder of the file, without a trailing separator; empty while unsaved.</summary>
        Public ReadOnly Property Path As String
            Get
                If _fullName = _name Then Return ""
                Return IO.Path.GetDirectoryName(_fullName)
            End Get
        End Property

        Public Property Saved As Boolean
            Get
                Return _saved
            End Get
            Set(value As Boolean)
                _saved = value
            End Set
        End Property

        Friend Sub MarkSaved(path As String)
            _fullName = path
            _name = IO.Path.GetFileName(path)
            _saved = True
        End Sub

        ' ---- files (WordFiles.vb does the reading and writing) ----

        Public Sub Save()
            ' Unlike Word, which shows the Save As dialog for a document that has never been
            ' saved, this stub throws.
            If Path = "" Then
                Throw New InvalidOperationException("The document has not been saved yet: use SaveAs2.")
            End If
            SyncLock Lock
                WordFiles.Write(Me, _fullName, WordFiles.FormatOf(_fullName, FileFormat))
                _saved = True
            End SyncLock
        End Sub

        ''' <summary>The format the document was read or last saved in (-1: none yet).</summary>
        Friend FileFormat As Integer = -1

        ''' <summary>
        ''' Only FileName and FileFormat are used here. Password, WritePassword, LockComments,
        ''' Encoding, AddToRecentFiles and the other arguments are ignored, whereas Word applies
        ''' them to the saved file.
        ''' </summary>
        Public Sub SaveAs2(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing, Optional LockComments As Object = Nothing,
                           Optional Password As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional WritePassword As Object = Nothing,
                           Optional ReadOnlyRecommended As Object = Nothing, Optional EmbedTrueTypeFonts As Object = Nothing,
                           Optional SaveNativePictureFormat As Object = Nothing, Optional SaveFormsData As Object = Nothing,
                           Optional SaveAsAOCELetter As Object = Nothing, Optional Encoding As Object = Nothing, Optional InsertLineBreaks As Object = Nothing,
                           Optional AllowSubstitutions As Object = Nothing, Optional LineEnding As Object = Nothing, Optional AddBiDiMarks As Object = Nothing,
                           Optional CompatibilityMode As Object = Nothing)
            Dim path As String = If(IsGiven(FileName), CStr(FileName), _fullName)
            path = WordFiles.FullPath(path, App)
            Dim fmt As Integer = If(IsGiven(FileFormat), CInt(FileFormat), -1)
            SyncLock Lock
                FileFormat = WordFiles.FormatOf(path, fmt)
                WordFiles.Write(Me, path, FileFormat)
                MarkSaved(path)
            End SyncLock
        End Sub

        ''' <summary>Closes the document as Word does: DocumentBeforeClose first (a handler may
        ''' cancel), then the document leaves Documents; when another document becomes active,
        ''' DocumentChange follows. SaveChanges True (or wdSaveChanges) saves first.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            ' In Word, an omitted SaveChanges prompts the user about a modified document. This
            ' stub closes it without saving and without asking. Any nonzero value saves without
            ' asking here, including wdPromptToSaveChanges. A document with no path is closed
            ' unsaved, where Word would ask for a file name.
            If IsGiven(SaveChanges) AndAlso CInt(SaveChanges) <> 0 AndAlso Not _saved AndAlso Path <> "" Then Save()
            App.CloseDocument(Me)
        End Sub

        ' ---- state for the host ----

        ''' <summary>The document as the host prints it: a paragraph a line (manual breaks shown as
        ''' ↵, page breaks as ⇟), under it the runs of non-automatic formatting and revisions, then
        ''' comments, headers, footers, page setup, background and view settings.</summary>
        Public Function DescribeState() As String
            SyncLock Lock
                Dim sb As New StringBuilder()
                sb.AppendLine("document " & _name & If(_saved, "", " (modified)") & ", track changes " & If(_track, "on", "off"))
                DescribeStory(sb, Main, "  ")
                For Each c In CommentList
                    sb.AppendLine("  comment [" & c.Scope.Start & "-" & c.Scope.End & "): " & c.Range.Text)
                Next
                Dim names = {"primary", "first page", "even pages"}
                For i = 0 To 2
                    If HeaderStories(i).Length > 1 OrElse HeaderStories(i).FieldList.Count > 0 Then
                        sb.AppendLine("header (" & names(i) & ", " & CType(HeaderStories(i).Para.Alignment, WdParagraphAlignment).ToString() & "):")
                        DescribeStory(sb, HeaderStories(i), "  ")
                    End If
                    If FooterStories(i).Length > 1 OrElse FooterStories(i).FieldList.Count > 0 Then
                        sb.AppendLine("footer (" & names(i) & ", " & CType(FooterStories(i).Para.Alignment, WdParagraphAlignment).ToString() & "):")
                        DescribeStory(sb, FooterStories(i), "  ")
                    End If
                Next
                With _pageSetup
                    sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture,
                        "page setup: {0}, text {1}, paper {2:0.#}x{3:0.#} mm, margins top {4:0.#} bottom {5:0.#} left {6:0.#} right {7:0.#} mm, layout {8}",
                        CType(.Orientation, WdOrientation).ToString(), CType(.TextOrientation, WdTextOrientation).ToString(),
                        .PageWidth / 72 * 25.4, .PageHeight / 72 * 25.4, .TopMargin / 72 * 25.4, .BottomMargin / 72 * 25.4,
                        .LeftMargin / 72 * 25.4, .RightMargin / 72 * 25.4, CType(.LayoutMode, WdLayoutMode).ToString()))
                End With
                With Main.Para
                    sb.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "paragraphs: {0}, line spacing {1} {2:0.##} pt",
                        CType(.Alignment, WdParagraphAlignment).ToString(), CType(.LineSpacingRule, WdLineSpacing).ToString(), .LineSpacing))
                End With
                With _background.Fill
                    sb.AppendLine("background: " & If(.Visible = Microsoft.Office.Core.MsoTriState.msoTrue, "fill " & ColorName(.ForeColor.RGB), "none"))
                End With
                If WinList.Count > 1 Then
                    sb.AppendLine("windows: " & WinList.Count & If(Win.Arranged >= 0, " (" & Win.Arranged.ToString() & ")", ""))
                End If
                If Win IsNot Nothing Then
                    With Win
                        sb.AppendLine("view: " & CType(.View.Type, WdViewType).ToString() & ", split " & If(.Split, "on (" & .Panes.Count & " panes)", "off") &
                            ", revisions " & If(_show, "shown", "hidden") & ", window " & CType(.WindowState, WdWindowState).ToString() &
                            ", selection [" & .Selection.Start & "-" & .Selection.End & ")" &
                            If(.Selection.story IsNot Main, " in " & CType(.Selection.story.Type, WdStoryType).ToString(), ""))
                    End With
                End If
                Return sb.ToString()
            End SyncLock
        End Function

        Private Shared Sub DescribeStory(sb As StringBuilder, st As Story, indent As String)
            Dim p As Integer = 0
            While p < st.Length
                Dim e = st.ParaEnd(p)
                Dim body = st.Text.ToString(p, e - p)
                If body.EndsWith(vbCr) Then body = body.Substring(0, body.Length - 1)
                sb.AppendLine(indent & body.Replace(ChrW(11), "↵").Replace(ChrW(12), "⇟"))
                ' runs of the same non-plain formatting
                Dim i = p
                While i < e
                    Dim f = st.Fmt(i)
                    Dim j = i + 1
                    While j < e AndAlso st.Fmt(j).SameLook(f)
                        j += 1
                    End While
                    Dim d = DescribeFmt(f)
                    If d <> "" Then sb.AppendLine(indent & "  [" & i & "-" & j & ") " & d)
                    i = j
                End While
                p = e
            End While
            For Each fl In st.FieldList
                sb.AppendLine(indent & "  field " & fl.CodeText.Trim() & " [" & fl.Result.Start & "-" & fl.Result.End & ")")
            Next
        End Sub

        Private Shared Function DescribeFmt(f As CharFmt) As String
            Dim parts As New List(Of String)
            If f.Color <> WdColor.wdColorAutomatic Then parts.Add("color=" & ColorName(f.Color))
            If f.Shading <> WdColor.wdColorAutomatic Then parts.Add("shading=" & ColorName(f.Shading))
            If f.Highlight <> 0 Then parts.Add("highlight=" & CType(f.Highlight, WdColorIndex).ToString())
            If f.Underline <> 0 Then parts.Add("underline=" & CType(f.Underline, WdUnderline).ToString())
            If f.Border <> 0 Then parts.Add("border=" & CType(f.Border, WdLineStyle).ToString() & If(f.BorderColor <> WdColor.wdColorAutomatic, " " & ColorName(f.BorderColor), ""))
            If f.Size <> 10.5F Then parts.Add("size=" & f.Size.ToString(Globalization.CultureInfo.InvariantCulture))
            If f.Rev = WdRevisionType.wdRevisionInsert Then parts.Add("ins")
            If f.Rev = WdRevisionType.wdRevisionDelete Then parts.Add("del")
            Return String.Join(" ", parts)
        End Function

        Friend Shared Function ColorName(c As Integer) As String
            If [Enum].IsDefined(GetType(WdColor), c) Then Return CType(c, WdColor).ToString()
            Return "#" & (c And &HFF).ToString("X2") & ((c >> 8) And &HFF).ToString("X2") & ((c >> 16) And &HFF).ToString("X2")
        End Function
    End Class

    ''' <summary>Document.StoryRanges: the whole of each story.</summary>
    Public Class StoryRanges
        Implements IEnumerable
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Default Public ReadOnly Property Item(Index As WdStoryType) As Range
            Get
                SyncLock doc.Lock
                    Dim st As Story
                    Select Case Index
                        Case WdStoryType.wdMainTextStory : st = doc.Main
                        Case WdStoryType.wdPrimaryHeaderStory : st = doc.HeaderStories(0)
                        Case WdStoryType.wdPrimaryFooterStory : st = doc.FooterStories(0)
                        Case WdStoryType.wdCommentsStory : st = doc.CommentStory
                        Case Else : Throw New ArgumentException("The requested member of the collection does not exist.")
                    End Select
                    Return Word.Range.Make(st, 0, st.Length)
                End SyncLock
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Enumerating yields only the main text story. Word enumerates the first story of each
            ' story type the document contains.
            Return New Range() {Item(WdStoryType.wdMainTextStory)}.GetEnumerator()
        End Function
    End Class

    Public Class Sections
        Implements IEnumerable
        Private ReadOnly one As Section

        Friend Sub New(doc As Document)
            one = New Section(doc)
        End Sub

        Default Public ReadOnly Property Item(Index As Integer) As Section
            Get
                ' The stub models a document with exactly one section. Word's Sections holds as
                ' many sections as the document has.
                If Index <> 1 Then Throw New ArgumentException("The requested member of the collection does not exist.")
                Return one
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New Section() {one}.GetEnumerator()
        End Function
    End Class

    Public Class Section
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property Headers As HeadersFooters
            Get
                Return New HeadersFooters(doc.HeaderStories)
            End Get
        End Property

        Public ReadOnly Property Footers As HeadersFooters
            Get
                Return New HeadersFooters(doc.FooterStories)
            End Get
        End Property
    End Class

    ''' <summary>The three headers (or footers) of a section: primary, first page, even pages.</summary>
    Public Class HeadersFooters
        Implements IEnumerable
        Private ReadOnly stories As List(Of Story)

        Friend Sub New(stories As List(Of Story))
            Me.stories = stories
        End Sub

        Default Public ReadOnly Property Item(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return New HeaderFooter(stories(CInt(Index) - 1))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return 3
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(1, 3).Select(Function(i) Item(CType(i, WdHeaderFooterIndex))).GetEnumerator()
        End Function
    End Class

    Public Class HeaderFooter
        Friend ReadOnly story As Story

        Friend Sub New(story As Story)
            Me.story = story
        End Sub

        Public ReadOnly Property Range As Range
            Get
                SyncLock story.Doc.Lock
                    Return Word.Range.Make(story, 0, story.Length)
                End SyncLock
            End Get
        End Property
    End Class

    ''' <summary>A field: its code and the range of its result text.</summary>
    Public Class Field
        Friend ReadOnly CodeText As String
        Friend ReadOnly Result As Range

        Friend Sub New(code As String, result As Range)
            CodeText = code
            Me.Result = result
        End Sub

    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly story As Story
        Private ReadOnly sel As Selection

        Friend Sub New(story As Story, sel As Selection)
            Me.story = story
            Me.sel = sel
        End Sub

        ''' <summary>Adds a field at Range (replacing its text): PAGE, NUMPAGES and the other codes
        ''' the add-in uses show their result. Added at the selection, the caret goes after it.</summary>
        Public Function Add(Range As Range, Optional Type As Object = Nothing, Optional Text As Object = Nothing, Optional PreserveFormatting As Object = Nothing) As Field
            Dim doc = Range.story.Doc
            Return doc.Edit(Function()
                                Dim t As WdFieldType = If(Document.IsGiven(Type), CType(CInt(Type), WdFieldType), WdFieldType.wdFieldEmpty)
                                Dim code As String = If(Document.IsGiven(Text), CStr(Text), "")
                                If t = WdFieldType.wdFieldPage Then code = "PAGE " & code
                                Dim kw = code.Trim().Split(" "c)(0).ToUpperInvariant()
                                Dim result As String
                                Dim line, page As Integer
                                ' The PAGE result comes from the page of the selection start when
                                ' the selection is in the main story, and otherwise from position
                                ' 0. It never comes from where the field itself is inserted.
                                ' Word's PAGE field shows the page that holds the field.
                                doc.Main.LineAndPage(If(doc.Win IsNot Nothing AndAlso doc.Win.Selection.story Is doc.Main, doc.Win.Selection.Start, 0), line, page)
                                Select Case kw
                                    Case "PAGE" : result = CStr(page)
                                    Case "NUMPAGES" : result = CStr(doc.Main.PageCount())
                                    ' Any code other than PAGE and NUMPAGES gets an empty result.
                                    ' Word evaluates field codes such as DATE or NUMWORDS when
                                    ' adding them.
                                    Case Else : result = ""
                                End Select
                                Dim at = Range.story.Replace(Range.Start, Range.End, result)
                                Dim r = Word.Range.Make(Range.story, at, at + result.Length)
                                Dim f As New Field(code, r)
                                story.FieldList.Add(f)
                                If sel IsNot Nothing Then sel.SetRange(r.End, r.End)
                                Return f
                            End Function)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return story.FieldList.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return story.FieldList.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Comment
        Friend Scope As Range
        Private ReadOnly _range As Range

        Friend Sub New(scope As Range, text As Range)
            Me.Scope = scope
            _range = text
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _range
            End Get
        End Property

        ''' <summary>
        ''' This only drops the comment from the list. Its text stays in the comments story, and the
        ''' removal is not logged for undo. Word deletes the comment's text along with it and lets
        ''' the deletion be undone.
        ''' </summary>
        Public Sub Delete()
            SyncLock Scope.story.Doc.Lock
                Scope.story.Doc.CommentList.Remove(Me)
            End SyncLock
        End Sub
    End Class

    Public Class Comments
        Implements IEnumerable
        Private ReadOnly doc As Document

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                SyncLock doc.Lock
                    Return doc.CommentList.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Comment
            Get
                SyncLock doc.Lock
                    Return doc.CommentList(Index - 1)
                End SyncLock
            End Get
        End Property

        Public Function Add(Range As Range, Optional Text As Object = Nothing) As Comment
            Return doc.Edit(Function()
                                ' The comment's text goes to the end of the comments story, a paragraph a comment.
                                Dim st = doc.CommentStory
                                Dim t As String = If(Document.IsGiven(Text), CStr(Text), "")
                                Dim at = st.Length - 1
                                If doc.CommentList.Count > 0 Then
                                    st.InsertText(st.Length - 1, vbCr, CharFmt.Plain)
                                    at = st.Length - 1
                                End If
                                st.InsertText(at, t, CharFmt.Plain)
                                Dim c As New Comment(Word.Range.Make(Range.story, Range.Start, Range.End), Word.Range.Make(st, at, at + t.Length))
                                doc.CommentList.Add(c)
                                Return c
                            End Function)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock doc.Lock
                Return doc.CommentList.ToList().GetEnumerator()
            End SyncLock
        End Function
    End Class

    ''' <summary>One tracked change: a run of inserted or deleted characters.</summary>
    Public Class Revision
        Private ReadOnly _range As Range
        Private ReadOnly _type As WdRevisionType
        Private ReadOnly _author As String

        Friend Sub New(range As Range, type As WdRevisionType, author As String)
            _range = range
            _type = type
            _author = author
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _range
            End Get
        End Property

        Public ReadOnly Property Type As WdRevisionType
            Get
                Return _type
            End Get
        End Property

    End Class

    ''' <summary>The revisions inside a range, listed when asked for.</summary>
    Public Class Revisions
        Implements IEnumerable
        Private ReadOnly rng As Range

        Friend Sub New(rng As Range)
            Me.rng = rng
        End Sub

        Private Function List() As List(Of Revision)
            Dim st = rng.story
            Dim res As New List(Of Revision)
            If st Is Nothing Then Return res
            SyncLock st.Doc.Lock
                Dim i = rng.s
                While i < rng.e
                    Dim f = st.Fmt(i)
                    If f.Rev = 0 Then
                        i += 1
                        Continue While
                    End If
                    Dim j = i + 1
                    While j < rng.e AndAlso st.Fmt(j).Rev = f.Rev AndAlso st.Fmt(j).RevAuthor = f.RevAuthor
                        j += 1
                    End While
                    res.Add(New Revision(Word.Range.Make(st, i, j), CType(f.Rev, WdRevisionType), f.RevAuthor))
                    i = j
                End While
            End SyncLock
            Return res
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Revision
            Get
                Return List()(Index - 1)
            End Get
        End Property

        ''' <summary>Inserted text stays as plain text, deleted text goes.</summary>
        Public Sub AcceptAll()
            Dim st = rng.story
            st.Doc.Edit(Sub()
                            For i = Math.Min(rng.e, st.Length) - 1 To rng.s Step -1
                                Dim r = st.Fmt(i).Rev
                                If r = WdRevisionType.wdRevisionDelete Then
                                    st.RawRemove(i, i + 1)
                                ElseIf r <> 0 Then
                                    st.SetFmt(i, i + 1, Function(f)
                                                            f.Rev = 0
                                                            f.RevAuthor = Nothing
                                                            Return f
                                                        End Function)
                                End If
                            Next
                        End Sub)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List().GetEnumerator()
        End Function
    End Class

    ''' <summary>The tables, pictures or drawings of a document: the model keeps only how many the
    ''' file held.</summary>
    Public MustInherit Class CountedObjects
        Private ReadOnly n As Integer

        Friend Sub New(n As Integer)
            Me.n = n
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return n
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits CountedObjects
        Friend Sub New(n As Integer)
            MyBase.New(n)
        End Sub
    End Class

    Public Class InlineShapes
        Inherits CountedObjects
        Friend Sub New(n As Integer)
            MyBase.New(n)
        End Sub
    End Class

    Public Class Shapes
        Inherits CountedObjects
        Friend Sub New(n As Integer)
            MyBase.New(n)
        End Sub
    End Class

    Public Class LineNumbering
        Public Property Active As Integer
    End Class

    ''' <summary>Page setup of the document's one section; sizes in points.</summary>
    Public Class PageSetup
        Public Property Orientation As WdOrientation = WdOrientation.wdOrientPortrait
        Friend Property TextOrientation As WdTextOrientation = WdTextOrientation.wdTextOrientationHorizontal
        Public Property TopMargin As Single = 99.25F
        Public Property BottomMargin As Single = 85.05F
        Public Property LeftMargin As Single = 85.05F
        Public Property RightMargin As Single = 85.05F
        Public Property Gutter As Single
        Public Property HeaderDistance As Single = 42.55F
        Public Property FooterDistance As Single = 49.6F
        Public Property PageWidth As Single = 595.3F
        Public Property PageHeight As Single = 841.9F
        Public Property FirstPageTray As WdPaperTray
        Public Property OtherPagesTray As WdPaperTray
        Public Property SectionStart As WdSectionStart = WdSectionStart.wdSectionNewPage
        Public Property OddAndEvenPagesHeaderFooter As Integer
        Public Property DifferentFirstPageHeaderFooter As Integer
        Public Property VerticalAlignment As WdVerticalAlignment
        Public Property SuppressEndnotes As Integer
        Public Property MirrorMargins As Integer
        Public Property TwoPagesOnOne As Boolean
        Public Property BookFoldPrinting As Boolean
        Public Property BookFoldRevPrinting As Boolean
        Public Property BookFoldPrintingSheets As Integer = 1
        Public Property GutterPos As WdGutterStyle
        Public Property LayoutMode As WdLayoutMode = WdLayoutMode.wdLayoutModeLineGrid
        Public ReadOnly Property LineNumbering As New LineNumbering()
    End Class

    ''' <summary>Document.Background: the page colour.</summary>
    Public Class Shape
        Public ReadOnly Property Fill As New FillFormat()
    End Class

    Public Class FillFormat
        Public Property Visible As Microsoft.Office.Core.MsoTriState = Microsoft.Office.Core.MsoTriState.msoFalse
        Public ReadOnly Property ForeColor As New ColorFormat()

        ''' <summary>Makes the fill a uniform colour.</summary>
        Public Sub Solid()
            Visible = Microsoft.Office.Core.MsoTriState.msoTrue
        End Sub
    End Class

    ''' <summary>A colour as RGB (Word's BGR integer) or as a theme colour of the default Office
    ''' theme (Text1 black, Background1 white), lightened or darkened by TintAndShade.</summary>
    Public Class ColorFormat
        Private _rgb As Integer = &HFFFFFF
        Private _theme As WdThemeColorIndex = WdThemeColorIndex.wdNotThemeColor
        Private _tint As Single

        Public Property RGB As Integer
            Get
                Return _rgb
            End Get
            Set(value As Integer)
                _rgb = value
                _theme = WdThemeColorIndex.wdNotThemeColor
                _tint = 0
            End Set
        End Property

        Public Property ObjectThemeColor As WdThemeColorIndex
            Get
                Return _theme
            End Get
            Set(value As WdThemeColorIndex)
                ' Only Text1 and Background1 change RGB here, and any other theme colour keeps the
                ' previous RGB. Word reports the theme's own colour for every theme colour index.
                Select Case value
                    Case WdThemeColorIndex.wdThemeColorText1 : _rgb = 0
                    Case WdThemeColorIndex.wdThemeColorBackground1 : _rgb = &HFFFFFF
                End Select
                _theme = value
                ApplyTint()
            End Set
        End Property

        Public Property TintAndShade As Single
            Get
                Return _tint
            End Get
            Set(value As Single)
                _tint = value
                ApplyTint()
            End Set
        End Property

        Private Sub ApplyTint()
            If _theme = WdThemeColorIndex.wdNotThemeColor Then Return
            Dim baseRgb As Integer = If(_theme = WdThemeColorIndex.wdThemeColorText1, 0, &HFFFFFF)
            Dim r As Integer = 0
            For k = 0 To 2
                Dim c As Double = (baseRgb >> (8 * k)) And &HFF
                If _tint > 0 Then c += (255 - c) * _tint Else c *= (1 + _tint)
                r = r Or (CInt(Math.Round(c)) << (8 * k))
            Next
            _rgb = r
        End Sub
    End Class

End Namespace
