' Stand-in for the text store behind Word's object model (Microsoft.Office.Interop.Word): a story
' (main text, header, footer, comments) is its text plus the formatting and revision mark of every
' character. Every Range made on a story is tracked, and edits shift or shrink it as Word does.
' Edits are logged so that Document.Undo can take them back.
Imports System.Text

Namespace Microsoft.Office.Interop.Word

    ''' <summary>The formatting and revision mark of one character.</summary>
    Friend Structure CharFmt
        Public Color As Integer
        Public Shading As Integer
        Public Highlight As Integer
        Public Underline As Integer
        Public Border As Integer
        Public BorderColor As Integer
        Public Size As Single
        Public Rev As Integer
        Public RevAuthor As String

        Friend Shared ReadOnly Plain As New CharFmt With {.Color = WdColor.wdColorAutomatic, .Shading = WdColor.wdColorAutomatic,
            .Highlight = 0, .Underline = 0, .Border = 0, .BorderColor = WdColor.wdColorAutomatic, .Size = 10.5F, .Rev = 0}

        Friend Function SameLook(o As CharFmt) As Boolean
            Return Color = o.Color AndAlso Shading = o.Shading AndAlso Highlight = o.Highlight AndAlso Underline = o.Underline AndAlso
                Border = o.Border AndAlso BorderColor = o.BorderColor AndAlso
                Size = o.Size AndAlso Rev = o.Rev
        End Function
    End Structure

    ''' <summary>One logged change, undone by putting the old state back.</summary>
    Friend Class UndoStep
        Public Story As Story
        Public Kind As Integer          ' 1 = text inserted, 2 = text removed, 3 = formatting changed
        Public Pos As Integer
        Public Length As Integer
        Public Text As String
        Public Fmts As CharFmt()
    End Class

    Friend Class Story
        Friend ReadOnly Doc As Document
        Friend ReadOnly Type As WdStoryType
        Friend ReadOnly Text As New StringBuilder()
        Friend ReadOnly Fmt As New List(Of CharFmt)
        Private ReadOnly tracked As New List(Of WeakReference(Of Range))
        Friend ReadOnly Para As ParagraphFormat
        Friend ReadOnly FieldList As New List(Of Field)

        Friend Sub New(doc As Document, type As WdStoryType)
            Me.Doc = doc
            Me.Type = type
            Para = New ParagraphFormat(Me)
            Text.Append(vbCr)
            Fmt.Add(CharFmt.Plain)
        End Sub

        Friend ReadOnly Property Length As Integer
            Get
                Return Text.Length
            End Get
        End Property

        Friend Sub Track(r As Range)
            SyncLock Doc.Lock
                If tracked.Count > 256 AndAlso tracked.Count Mod 256 = 0 Then
                    tracked.RemoveAll(Function(w)
                                          Dim x As Range = Nothing
                                          Return Not w.TryGetTarget(x)
                                      End Function)
                End If
                tracked.Add(New WeakReference(Of Range)(r))
            End SyncLock
        End Sub

        Private Function LiveRanges() As List(Of Range)
            Dim list As New List(Of Range)
            Dim dead As Boolean = False
            For Each w In tracked
                Dim x As Range = Nothing
                If w.TryGetTarget(x) Then
                    If x.story Is Me Then list.Add(x)
                Else
                    dead = True
                End If
            Next
            If dead Then
                tracked.RemoveAll(Function(w)
                                      Dim x As Range = Nothing
                                      Return Not w.TryGetTarget(x)
                                  End Function)
            End If
            Return list
        End Function

        ' ---- raw edits: change the store, move the tracked ranges, log the step ----

        Friend Sub RawInsert(pos As Integer, s As String, fmts As IList(Of CharFmt))
            If s.Length = 0 Then Return
            Text.Insert(pos, s)
            Fmt.InsertRange(pos, fmts)
            Dim n As Integer = s.Length
            For Each r In LiveRanges()
                ' Text inserted at a range's start goes before it; at its end, after it; a
                ' collapsed range at the insertion point ends up after the new text.
                Dim collapsed As Boolean = r.s = r.e
                If r.s >= pos Then r.s += n
                If r.e > pos OrElse (collapsed AndAlso r.e = pos) Then r.e += n
            Next
            Doc.Logged(New UndoStep With {.Story = Me, .Kind = 1, .Pos = pos, .Length = n})
        End Sub

        Friend Sub RawRemove(a As Integer, b As Integer)
            If b <= a Then Return
            Dim st As New UndoStep With {.Story = Me, .Kind = 2, .Pos = a, .Length = b - a,
                .Text = Text.ToString(a, b - a), .Fmts = Fmt.GetRange(a, b - a).ToArray()}
            Text.Remove(a, b - a)
            Fmt.RemoveRange(a, b - a)
            Dim n As Integer = b - a
            For Each r In LiveRanges()
                r.s = Shift(r.s, a, b, n)
                r.e = Shift(r.e, a, b, n)
            Next
            Doc.Logged(st)
        End Sub

        ''' <summary>Several in-place replacements (ascending, not overlapping) done in one pass;
        ''' positions inside a replaced span keep their offset.</summary>
        Friend Sub RawReplaceMany(edits As List(Of Tuple(Of Integer, Integer, String, IList(Of CharFmt))))
            If edits.Count = 0 Then Return
            Dim first = edits(0).Item1
            Dim last = edits(edits.Count - 1).Item2
            Doc.Logged(New UndoStep With {.Story = Me, .Kind = 2, .Pos = first, .Length = last - first,
                .Text = Text.ToString(first, last - first), .Fmts = Fmt.GetRange(first, last - first).ToArray()})
            Dim sb As New StringBuilder(Text.Length)
            Dim fl As New List(Of CharFmt)(Fmt.Count)
            Dim p = 0
            Dim oldText = Text.ToString()
            For Each ed In edits
                sb.Append(oldText, p, ed.Item1 - p)
                fl.AddRange(Fmt.GetRange(p, ed.Item1 - p))
                sb.Append(ed.Item3)
                fl.AddRange(ed.Item4)
                p = ed.Item2
            Next
            sb.Append(oldText, p, oldText.Length - p)
            fl.AddRange(Fmt.GetRange(p, oldText.Length - p))
            Text.Clear()
            Text.Append(sb.ToString())
            Fmt.Clear()
            Fmt.AddRange(fl)
            ' where each edit starts in the new text
            Dim starts(edits.Count - 1) As Integer
            Dim shift = 0
            For i = 0 To edits.Count - 1
                starts(i) = edits(i).Item1 + shift
                shift += edits(i).Item3.Length - (edits(i).Item2 - edits(i).Item1)
            Next
            Dim keys = edits.Select(Function(x) x.Item1).ToArray()
            Dim map = Function(x As Integer) As Integer
                          ' the last edit starting before x
                          Dim k = Array.BinarySearch(keys, x)
                          If k < 0 Then k = (Not k) - 1 Else k -= 1
                          If k < 0 Then Return x
                          Dim ed = edits(k)
                          If x >= ed.Item2 Then Return starts(k) + ed.Item3.Length + (x - ed.Item2)
                          Return starts(k) + Math.Min(x - ed.Item1, ed.Item3.Length)
                      End Function
            For Each r In LiveRanges()
                r.s = map(r.s)
                r.e = map(r.e)
            Next
            Doc.Logged(New UndoStep With {.Story = Me, .Kind = 1, .Pos = first, .Length = last - first + shift})
        End Sub

        Private Shared Function Shift(x As Integer, a As Integer, b As Integer, n As Integer) As Integer
            If x >= b Then Return x - n
            If x > a Then Return a
            Return x
        End Function

        Friend Sub SetFmt(a As Integer, b As Integer, change As Func(Of CharFmt, CharFmt))
            If b <= a Then Return
            Dim old = Fmt.GetRange(a, b - a).ToArray()
            Dim changed As Boolean = False
            For i = a To b - 1
                Dim f = change(Fmt(i))
                If Not f.SameLook(Fmt(i)) Then changed = True
                Fmt(i) = f
            Next
            If changed Then Doc.Logged(New UndoStep With {.Story = Me, .Kind = 3, .Pos = a, .Length = b - a, .Fmts = old})
        End Sub

        ' ---- edits as Word does them, honouring Track Changes ----

        ''' <summary>The formatting new text at pos takes: that of the character replaced, or the
        ''' one before it, or (at a paragraph start) the one after it.</summary>
        Friend Function BaseFmt(a As Integer, b As Integer) As CharFmt
            Dim f As CharFmt
            If b > a AndAlso a < Length Then
                f = Fmt(a)
            ElseIf a > 0 AndAlso Text(a - 1) <> vbCr(0) AndAlso Text(a - 1) <> ChrW(12) Then
                f = Fmt(a - 1)
            ElseIf a < Length Then
                f = Fmt(a)
            Else
                f = CharFmt.Plain
            End If
            f.Rev = 0
            f.RevAuthor = Nothing
            Return f
        End Function

        ''' <summary>Deletes a..b; with Track Changes the characters are marked deleted and stay
        ''' (text the same revisions inserted is removed at once). Returns how many characters of
        ''' a..b remain in the story.</summary>
        Friend Function DeleteSpan(a As Integer, b As Integer) As Integer
            If b > Length - 1 AndAlso a < Length Then b = Math.Max(a, Length - 1)     ' the final paragraph mark stays
            If b <= a Then Return 0
            If Doc.TrackRevisions AndAlso Type = WdStoryType.wdMainTextStory Then
                Dim remain As Integer = b - a
                For i = b - 1 To a Step -1
                    If Fmt(i).Rev = WdRevisionType.wdRevisionInsert Then
                        RawRemove(i, i + 1)
                        remain -= 1
                    ElseIf Fmt(i).Rev <> WdRevisionType.wdRevisionDelete Then
                        SetFmt(i, i + 1, Function(f)
                                             f.Rev = WdRevisionType.wdRevisionDelete
                                             f.RevAuthor = Doc.App.UserName
                                             Return f
                                         End Function)
                    End If
                Next
                Return remain
            End If
            RawRemove(a, b)
            Return 0
        End Function

        ''' <summary>Inserts s at pos with formatting f (marked inserted under Track Changes).</summary>
        Friend Sub InsertText(pos As Integer, s As String, f As CharFmt)
            If String.IsNullOrEmpty(s) Then Return
            If Doc.TrackRevisions AndAlso Type = WdStoryType.wdMainTextStory Then
                f.Rev = WdRevisionType.wdRevisionInsert
                f.RevAuthor = Doc.App.UserName
            End If
            Dim fl As New List(Of CharFmt)(s.Length)
            For i = 1 To s.Length
                fl.Add(f)
            Next
            RawInsert(pos, s, fl)
        End Sub

        ''' <summary>Inserts characters with their own formatting (paste).</summary>
        Friend Sub InsertFormatted(pos As Integer, s As String, fmts As IList(Of CharFmt))
            If String.IsNullOrEmpty(s) Then Return
            Dim fl As New List(Of CharFmt)(fmts)
            If Doc.TrackRevisions AndAlso Type = WdStoryType.wdMainTextStory Then
                For i = 0 To fl.Count - 1
                    Dim f = fl(i)
                    If f.Rev <> WdRevisionType.wdRevisionDelete Then
                        f.Rev = WdRevisionType.wdRevisionInsert
                        f.RevAuthor = Doc.App.UserName
                    End If
                    fl(i) = f
                Next
            End If
            RawInsert(pos, s, fl)
        End Sub

        ''' <summary>Replaces a..b by s as Range.Text does; returns where the new text starts. A
        ''' range that began where the replaced text began still begins there.</summary>
        Friend Function Replace(a As Integer, b As Integer, s As String) As Integer
            Dim f = BaseFmt(a, b)
            Dim last As Boolean = b >= Length AndAlso a < Length
            Dim starting = LiveRanges().Where(Function(r) r.s = a AndAlso r.e > a).ToList()
            Dim remain = DeleteSpan(a, b)
            Dim at As Integer = a + remain
            If last AndAlso at > Length - 1 Then at = Length - 1
            InsertText(at, s, f)
            For Each r In starting
                r.s = Math.Min(r.s, at)
            Next
            Return at
        End Function

        ''' <summary>Text of a..b, leaving out deleted revisions unless revisions are shown.</summary>
        Friend Function GetText(a As Integer, b As Integer) As String
            If b <= a Then Return ""
            If Doc.ShowRevisions Then Return Text.ToString(a, b - a)
            Dim sb As New StringBuilder(b - a)
            For i = a To b - 1
                If Fmt(i).Rev <> WdRevisionType.wdRevisionDelete Then sb.Append(Text(i))
            Next
            Return sb.ToString()
        End Function

        Friend Function Clamp(p As Integer) As Integer
            If p < 0 Then Return 0
            If p > Length Then Return Length
            Return p
        End Function

        ''' <summary>Start of the line holding pos: a line is a paragraph or the part between
        ''' manual line or page breaks.</summary>
        Friend Function LineStart(pos As Integer) As Integer
            Dim i = Math.Min(pos, Length)
            While i > 0 AndAlso Not IsLineEnd(Text(i - 1))
                i -= 1
            End While
            Return i
        End Function

        ''' <summary>Position of the mark that ends the line holding pos.</summary>
        Friend Function LineEnd(pos As Integer) As Integer
            Dim i = Math.Max(0, pos)
            While i < Length AndAlso Not IsLineEnd(Text(i))
                i += 1
            End While
            Return Math.Min(i, Math.Max(0, Length - 1))
        End Function

        Friend Shared Function IsLineEnd(c As Char) As Boolean
            Return c = vbCr(0) OrElse c = ChrW(11) OrElse c = ChrW(12)
        End Function

        Friend Function ParaStart(pos As Integer) As Integer
            Dim i = Math.Min(pos, Length)
            While i > 0 AndAlso Text(i - 1) <> vbCr(0)
                i -= 1
            End While
            Return i
        End Function

        Friend Function ParaEnd(pos As Integer) As Integer
            ' end just after the paragraph mark
            Dim i = Math.Max(0, pos)
            While i < Length AndAlso Text(i) <> vbCr(0)
                i += 1
            End While
            Return Math.Min(i + 1, Length)
        End Function

        ''' <summary>Line number (1-based, lines as LineStart counts them) and page of pos: a page
        ''' holds 50 lines, a page break starts a new page.</summary>
        Friend Sub LineAndPage(pos As Integer, ByRef line As Integer, ByRef page As Integer)
            line = 1
            page = 1
            For i = 0 To Math.Min(pos, Length) - 1
                Dim c = Text(i)
                If c = ChrW(12) Then
                    page += 1
                    line = 1
                ElseIf c = vbCr(0) OrElse c = ChrW(11) Then
                    line += 1
                    If line > 50 Then
                        page += 1
                        line = 1
                    End If
                End If
            Next
        End Sub

        Friend Function PageCount() As Integer
            Dim l, p As Integer
            LineAndPage(Math.Max(0, Length - 1), l, p)
            Return p
        End Function

    End Class

End Namespace
