' Stand-in for Word's Selection (Microsoft.Office.Interop.Word.Selection): the live selection or
' caret of a window, with the typing, editing and caret-moving methods the add-in and the host
' (playing the user) call. Typing replaces the selection and leaves the caret after the text.
Namespace Microsoft.Office.Interop.Word

    Public Class Selection
        Friend ReadOnly win As Window
        Friend rng As Range
        ''' <summary>Formatting set on a collapsed selection: used by the text typed next.</summary>
        Friend pending As CharFmt?
        ''' <summary>True when the end is the active end (the one Shift+arrows move).</summary>
        Private activeEnd As Boolean = True
        Private _find As Find

        Friend Sub New(win As Window, story As Story)
            Me.win = win
            rng = New Range(story, 0, 0)
        End Sub

        Friend ReadOnly Property story As Story
            Get
                Return rng.story
            End Get
        End Property

        Private ReadOnly Property Lock As Object
            Get
                Return rng.story.Doc.Lock
            End Get
        End Property

        Friend Sub SelectIn(st As Story, a As Integer, b As Integer)
            SyncLock st.Doc.Lock
                If st IsNot rng.story Then
                    rng = New Range(st, 0, 0)
                End If
                a = st.Clamp(a)
                b = st.Clamp(b)
                If b < a Then
                    Dim t = a
                    a = b
                    b = t
                End If
                rng.s = a
                rng.e = b
                pending = Nothing
                activeEnd = True
            End SyncLock
        End Sub

        Friend Sub SetRange(a As Integer, b As Integer)
            SelectIn(rng.story, a, b)
        End Sub

        Public Property Start As Integer
            Get
                Return rng.s
            End Get
            Set(value As Integer)
                SyncLock Lock
                    rng.Start = value
                    pending = Nothing
                End SyncLock
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return rng.e
            End Get
            Set(value As Integer)
                SyncLock Lock
                    rng.End = value
                    pending = Nothing
                End SyncLock
            End Set
        End Property

        ''' <summary>A new range over the selected text (moving it does not move the selection).</summary>
        Public ReadOnly Property Range As Range
            Get
                SyncLock Lock
                    Return New Range(rng.story, rng.s, rng.e)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return rng.story.Doc
            End Get
        End Property

        ''' <summary>Setting Text replaces the selection; the selection then covers the new text.</summary>
        Public Property Text As String
            Get
                Return rng.Text
            End Get
            Set(value As String)
                rng.Text = value
                pending = Nothing
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Function() rng, Me)
            End Get
        End Property

        Public ReadOnly Property Find As Find
            Get
                If _find Is Nothing Then _find = New Find(rng.story.Doc.App, Nothing, Me)
                Return _find
            End Get
        End Property

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                Return rng.story.Para
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return rng.story.Doc.PageSetup
            End Get
        End Property

        Public Property Orientation As WdTextOrientation
            Get
                Return rng.Orientation
            End Get
            Set(value As WdTextOrientation)
                rng.Orientation = value
            End Set
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(rng.story, Me)
            End Get
        End Property

        Public ReadOnly Property Information(Type As WdInformation) As Object
            Get
                Return Motion.Information(rng.story, rng.s, rng.e, Type)
            End Get
        End Property

        ''' <summary>Removes the character formatting of the selected text.</summary>
        Public Sub ClearFormatting()
            Dim st = rng.story
            ' Only character formatting is reset; Word's ClearFormatting also removes the
            ' paragraph formatting of the selection.
            st.Doc.Edit(Sub() st.SetFmt(rng.s, rng.e, Function(f)
                                                          Dim p = CharFmt.Plain
                                                          p.Rev = f.Rev
                                                          p.RevAuthor = f.RevAuthor
                                                          Return p
                                                      End Function))
            pending = Nothing
        End Sub

        Public Sub Collapse(Optional Direction As Object = Nothing)
            rng.Collapse(Direction)
            pending = Nothing
        End Sub

        Public Function Expand(Optional Unit As Object = Nothing) As Integer
            pending = Nothing
            Return rng.Expand(Unit)
        End Function

        ''' <summary>Selects the whole story (Ctrl+A).</summary>
        Public Sub WholeStory()
            SelectIn(rng.story, 0, rng.story.Length)
        End Sub

        ' ---- typing and editing ----

        ''' <summary>Types text: it replaces the selection, and the caret ends after it.</summary>
        Public Sub TypeText(Text As String)
            If Text Is Nothing Then Text = ""
            Dim st = rng.story
            st.Doc.Edit(Sub()
                            Dim f = If(pending, st.BaseFmt(rng.s, rng.e))
                            f.Rev = 0
                            Dim at = st.Replace(rng.s, rng.e, "")
                            st.InsertText(at, Text, f)
                            rng.s = at + Text.Length
                            rng.e = rng.s
                        End Sub)
            pending = Nothing
            activeEnd = True
        End Sub

        Public Sub TypeParagraph()
            TypeText(vbCr)
        End Sub

        ''' <summary>Backspace: deletes the selection, or the character before the caret.</summary>
        Public Sub TypeBackspace()
            Dim st = rng.story
            st.Doc.Edit(Sub()
                            If rng.s <> rng.e Then
                                Dim remain = st.DeleteSpan(rng.s, rng.e)
                                rng.e = rng.s
                                If remain > 0 Then rng.s = rng.s
                            ElseIf rng.s > 0 Then
                                Dim a = rng.s - 1
                                st.DeleteSpan(a, a + 1)
                                rng.s = a
                                rng.e = a
                            End If
                        End Sub)
            pending = Nothing
        End Sub

        ''' <summary>Delete: deletes the selection, or Count characters after the caret.</summary>
        Public Function Delete(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
            pending = Nothing
            Return rng.Delete(Unit, Count)
        End Function

        ''' <summary>Inserts text after the selection and extends the selection over it.</summary>
        Public Sub InsertAfter(Text As String)
            rng.InsertAfter(Text)
            pending = Nothing
        End Sub

        ''' <summary>Replaces the selection by a break (page break by default); the caret goes after it.</summary>
        Public Sub InsertBreak(Optional Type As Object = Nothing)
            Dim t As Integer = If(Document.IsGiven(Type), CInt(Type), WdBreakType.wdPageBreak)
            ' Every break type but wdLineBreak is typed as a form feed character, so a column or
            ' section break does not start a new column or section as it does in Word.
            TypeText(If(t = WdBreakType.wdLineBreak, ChrW(11), ChrW(12)))
        End Sub

        Public Sub Copy()
            rng.Copy()
        End Sub

        Public Sub Cut()
            rng.Cut()
            pending = Nothing
        End Sub

        ''' <summary>Pastes the clipboard over the selection; the caret ends after the pasted text.</summary>
        Public Sub Paste()
            rng.Paste()
            rng.s = rng.e
            pending = Nothing
        End Sub

        ''' <summary>wdFormatPlainText pastes the text only, formatted like the insertion point.</summary>
        Public Sub PasteAndFormat(Type As WdRecoveryType)
            If Type <> WdRecoveryType.wdFormatPlainText Then
                Paste()
                Return
            End If
            Dim c = rng.story.Doc.App.Clip
            If c Is Nothing Then Return
            TypeText(c.Text)
        End Sub

        ' ---- moving the caret ----

        Private Function MoveBy(forward As Boolean, unit As Integer, count As Integer, extend As Integer) As Integer
            Dim st = rng.story
            SyncLock st.Doc.Lock
                pending = Nothing
                If extend = WdMovementType.wdExtend Then
                    Dim p = If(activeEnd, rng.e, rng.s)
                    Dim anchor = If(activeEnd, rng.s, rng.e)
                    Dim q = Step1(st, p, forward, unit, count)
                    If q >= anchor Then
                        rng.s = anchor
                        rng.e = q
                        activeEnd = True
                    Else
                        rng.s = q
                        rng.e = anchor
                        activeEnd = False
                    End If
                    Return Math.Abs(Motion.Units(st, p, q, unit))
                End If
                Dim moved As Integer = 0
                Dim start As Integer
                If rng.s <> rng.e Then
                    start = If(forward, rng.e, rng.s)
                    count -= 1
                    moved = 1
                Else
                    start = rng.s
                End If
                Dim dest = If(count > 0, Step1(st, start, forward, unit, count), start)
                rng.s = dest
                rng.e = dest
                activeEnd = True
                Return moved + Math.Abs(Motion.Units(st, start, dest, unit))
            End SyncLock
        End Function

        Private Shared Function Step1(st As Story, p As Integer, forward As Boolean, unit As Integer, count As Integer) As Integer
            If unit = WdUnits.wdLine Then
                For k = 1 To count
                    Dim ls = st.LineStart(p)
                    ' The column is kept as a count of characters from the line start, not as the
                    ' horizontal position Word keeps, so moving between lines of wide and narrow
                    ' characters lands elsewhere than in Word.
                    Dim col = p - ls
                    If forward Then
                        Dim nextStart = st.LineEnd(p) + 1
                        If nextStart >= st.Length Then Exit For
                        p = Math.Min(nextStart + col, st.LineEnd(nextStart))
                    Else
                        If ls = 0 Then Exit For
                        Dim prevStart = st.LineStart(ls - 1)
                        p = Math.Min(prevStart + col, ls - 1)
                    End If
                Next
                Return p
            End If
            Dim q = Motion.Move(st, p, unit, If(forward, count, -count))
            ' the caret does not go past the final paragraph mark
            If q > st.Length - 1 Then q = Math.Max(0, st.Length - 1)
            Return q
        End Function

        Private Shared Function Arg(o As Object, dflt As Integer) As Integer
            Return If(Document.IsGiven(o), CInt(o), dflt)
        End Function

        Public Function MoveLeft(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return MoveBy(False, Arg(Unit, WdUnits.wdCharacter), Arg(Count, 1), Arg(Extend, WdMovementType.wdMove))
        End Function

        Public Function MoveRight(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return MoveBy(True, Arg(Unit, WdUnits.wdCharacter), Arg(Count, 1), Arg(Extend, WdMovementType.wdMove))
        End Function

        Public Function MoveUp(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return MoveBy(False, Arg(Unit, WdUnits.wdLine), Arg(Count, 1), Arg(Extend, WdMovementType.wdMove))
        End Function

        Public Function MoveDown(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return MoveBy(True, Arg(Unit, WdUnits.wdLine), Arg(Count, 1), Arg(Extend, WdMovementType.wdMove))
        End Function

        ''' <summary>Home: to the start of the line (or of the story).</summary>
        Public Function HomeKey(Optional Unit As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return KeyTo(False, Arg(Unit, WdUnits.wdLine), Arg(Extend, WdMovementType.wdMove))
        End Function

        ''' <summary>End: to the end of the line, before the mark that ends it (or of the story).</summary>
        Public Function EndKey(Optional Unit As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Return KeyTo(True, Arg(Unit, WdUnits.wdLine), Arg(Extend, WdMovementType.wdMove))
        End Function

        Private Function KeyTo(toEnd As Boolean, unit As Integer, extend As Integer) As Integer
            Dim st = rng.story
            SyncLock st.Doc.Lock
                pending = Nothing
                Dim p = If(extend = WdMovementType.wdExtend, If(activeEnd, rng.e, rng.s), If(toEnd, rng.e, rng.s))
                Dim q As Integer
                Select Case unit
                    Case WdUnits.wdStory
                        q = If(toEnd, Math.Max(0, st.Length - 1), 0)
                    Case WdUnits.wdParagraph
                        q = If(toEnd, st.ParaEnd(p) - 1, st.ParaStart(p))
                    Case Else
                        q = If(toEnd, st.LineEnd(p), st.LineStart(p))
                End Select
                If extend = WdMovementType.wdExtend Then
                    Dim anchor = If(activeEnd, rng.s, rng.e)
                    rng.s = Math.Min(anchor, q)
                    rng.e = Math.Max(anchor, q)
                    activeEnd = q >= anchor
                Else
                    rng.s = q
                    rng.e = q
                    activeEnd = True
                End If
                Return Math.Abs(q - p)
            End SyncLock
        End Function
    End Class

End Namespace
