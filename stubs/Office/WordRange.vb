' Stand-in for Word's Range (Microsoft.Office.Interop.Word.Range): a live span of a story. Edits
' anywhere in the story move its bounds as in Word; setting Text replaces the span and the range
' then covers the new text.
Imports System.Text

Namespace Microsoft.Office.Interop.Word

    Public Class Range
        Friend story As Story
        Friend s As Integer
        Friend e As Integer
        Private _find As Find

        Friend Sub New(story As Story, s As Integer, e As Integer)
            Me.story = story
            Me.s = s
            Me.e = e
            story.Track(Me)
        End Sub

        ''' <summary>A tracked range of story; bounds past the end are cut to the story's end, a
        ''' negative bound is an error as in Word.</summary>
        Friend Shared Function Make(story As Story, s As Integer, e As Integer) As Range
            If s < 0 OrElse e < 0 Then Throw New System.Runtime.InteropServices.COMException("Value out of range", &H800A1200)
            s = story.Clamp(s)
            e = story.Clamp(e)
            If e < s Then
                Dim t = s
                s = e
                e = t
            End If
            Return New Range(story, s, e)
        End Function

        Friend ReadOnly Property Doc As Document
            Get
                Return story.Doc
            End Get
        End Property

        Friend Sub SetBounds(a As Integer, b As Integer)
            SyncLock story.Doc.Lock
                s = story.Clamp(a)
                e = story.Clamp(Math.Max(a, b))
            End SyncLock
        End Sub

        ''' <summary>Setting Start past End moves End with it; setting End before Start moves Start.</summary>
        Public Property Start As Integer
            Get
                Return s
            End Get
            Set(value As Integer)
                SyncLock story.Doc.Lock
                    s = story.Clamp(value)
                    If e < s Then e = s
                End SyncLock
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return e
            End Get
            Set(value As Integer)
                SyncLock story.Doc.Lock
                    e = story.Clamp(value)
                    If s > e Then s = e
                End SyncLock
            End Set
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return story.Doc
            End Get
        End Property

        ''' <summary>The text of the span; deleted revisions are left out while the document's
        ''' ShowRevisions is False. Setting it replaces the span (tracked when Track Changes is on)
        ''' and the range then covers the new text.</summary>
        Public Property Text As String
            Get
                SyncLock story.Doc.Lock
                    Return story.GetText(s, e)
                End SyncLock
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                story.Doc.Edit(Sub()
                                   Dim at = story.Replace(s, e, value)
                                   s = at
                                   e = at + value.Length
                               End Sub)
            End Set
        End Property

        Public Sub InsertAfter(Text As String)
            If String.IsNullOrEmpty(Text) Then Return
            story.Doc.Edit(Sub()
                               Dim a = s
                               Dim f = story.BaseFmt(e, e)
                               Dim at = e
                               If at >= story.Length Then at = story.Length - 1
                               story.InsertText(at, Text, f)
                               s = Math.Min(a, at)
                               e = at + Text.Length
                           End Sub)
        End Sub

        ''' <summary>Deletes the span, or Count characters after (Count &lt; 0: before) a collapsed
        ''' range; returns the number of characters deleted.</summary>
        Public Function Delete(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
            Return story.Doc.Edit(Function()
                                      Dim a = s, b = e
                                      If a = b Then
                                          ' Unit is ignored here, so Count always counts
                                          ' characters, whereas Word also deletes by other units
                                          ' such as wdWord.
                                          Dim n As Integer = If(Document.IsGiven(Count), CInt(Count), 1)
                                          If n >= 0 Then b = Math.Min(story.Length - 1, a + n) Else a = Math.Max(0, a + n)
                                      End If
                                      If b <= a Then Return 0
                                      Dim remain = story.DeleteSpan(a, b)
                                      s = a
                                      e = a + remain
                                      If remain > 0 Then
                                          s = a + remain
                                          e = s
                                      End If
                                      Return b - a
                                  End Function)
        End Function

        Public Sub Collapse(Optional Direction As Object = Nothing)
            SyncLock story.Doc.Lock
                Dim d As Integer = If(Document.IsGiven(Direction), CInt(Direction), WdCollapseDirection.wdCollapseStart)
                If d = WdCollapseDirection.wdCollapseEnd Then
                    ' Collapsing a range that ends with the final paragraph mark puts it before the mark.
                    If e = story.Length AndAlso e > s Then e -= 1
                    s = e
                Else
                    e = s
                End If
            End SyncLock
        End Sub

        ''' <summary>Makes this span the selection of the document's window.</summary>
        Public Sub [Select]()
            Dim w = story.Doc.Win
            If w Is Nothing Then Return
            w.Selection.SelectIn(story, s, e)
        End Sub

        Public Function MoveStart(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
            SyncLock story.Doc.Lock
                Dim n As Integer = If(Document.IsGiven(Count), CInt(Count), 1)
                Dim u As Integer = If(Document.IsGiven(Unit), CInt(Unit), WdUnits.wdCharacter)
                Dim old = s
                s = Motion.Move(story, s, u, n)
                If s > e Then e = s
                Return Motion.Units(story, old, s, u)
            End SyncLock
        End Function

        Public Function MoveEnd(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
            SyncLock story.Doc.Lock
                Dim n As Integer = If(Document.IsGiven(Count), CInt(Count), 1)
                Dim u As Integer = If(Document.IsGiven(Unit), CInt(Unit), WdUnits.wdCharacter)
                Dim old = e
                e = Motion.Move(story, e, u, n)
                If e < s Then s = e
                Return Motion.Units(story, old, e, u)
            End SyncLock
        End Function

        ''' <summary>Widens the range to whole units (a line, paragraph, word or the story).</summary>
        Public Function Expand(Optional Unit As Object = Nothing) As Integer
            SyncLock story.Doc.Lock
                Dim u As Integer = If(Document.IsGiven(Unit), CInt(Unit), WdUnits.wdWord)
                Dim a = s, b = e
                Motion.Expand(story, u, a, b)
                Dim grown = (s - a) + (b - e)
                s = a
                e = b
                Return grown
            End SyncLock
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Function() Me, Nothing)
            End Get
        End Property

        Public Property HighlightColorIndex As WdColorIndex
            Get
                Return CType(Font.Uniform(Function(f) f.Highlight), WdColorIndex)
            End Get
            Set(value As WdColorIndex)
                Font.Apply(Function(f)
                               f.Highlight = value
                               Return f
                           End Function)
            End Set
        End Property

        ''' <summary>Borders of the characters of the range.</summary>
        Public ReadOnly Property Borders As Borders
            Get
                Return Font.Borders
            End Get
        End Property

        ''' <summary>Full width when every character is full width, half width when none is.
        ''' Setting it converts the characters (StrConv Wide / Narrow).</summary>
        Public Property CharacterWidth As WdCharacterWidth
            Get
                SyncLock story.Doc.Lock
                    Dim t = story.Text.ToString(s, e - s)
                    If t = StrConv(t, VbStrConv.Wide) Then Return WdCharacterWidth.wdWidthFullWidth
                    If t = StrConv(t, VbStrConv.Narrow) Then Return WdCharacterWidth.wdWidthHalfWidth
                    Return CType(9999999, WdCharacterWidth)
                End SyncLock
            End Get
            Set(value As WdCharacterWidth)
                Dim conv = If(value = WdCharacterWidth.wdWidthFullWidth, VbStrConv.Wide, VbStrConv.Narrow)
                story.Doc.Edit(Sub()
                                   Dim a = s
                                   Dim b = e
                                   Dim tracked = story.Doc.TrackRevisions AndAlso story.Type = WdStoryType.wdMainTextStory
                                   Dim edits As New List(Of Tuple(Of Integer, Integer, String, IList(Of CharFmt)))
                                   Dim i = b - 1
                                   While i >= a
                                       ' a run of characters that change, converted in one step
                                       Dim j = i + 1
                                       While i >= a AndAlso Convertible(i, conv)
                                           i -= 1
                                       End While
                                       Dim k = i + 1
                                       If k < j Then
                                           Dim sb As New StringBuilder()
                                           Dim fl As New List(Of CharFmt)
                                           For x = k To j - 1
                                               Dim t As String = StrConv(story.Text(x), conv)
                                               sb.Append(t)
                                               For y = 1 To t.Length
                                                   fl.Add(story.Fmt(x))
                                               Next
                                           Next
                                           If tracked Then
                                               Dim f = story.Fmt(k)
                                               Dim at = story.Replace(k, j, "")
                                               story.InsertFormatted(at, sb.ToString(), fl)
                                               b += sb.Length + (at - k) - (j - k)
                                           Else
                                               edits.Insert(0, Tuple.Create(k, j, sb.ToString(), CType(fl, IList(Of CharFmt))))
                                               b += sb.Length - (j - k)
                                           End If
                                       End If
                                       i -= 1
                                   End While
                                   story.RawReplaceMany(edits)
                                   s = a
                                   e = Math.Max(a, b)
                               End Sub)
            End Set
        End Property

        Private Function Convertible(i As Integer, conv As VbStrConv) As Boolean
            Dim c = story.Text(i)
            If Story.IsLineEnd(c) OrElse story.Fmt(i).Rev = WdRevisionType.wdRevisionDelete Then Return False
            Return StrConv(c, conv) <> c
        End Function

        Public ReadOnly Property Find As Find
            Get
                If _find Is Nothing Then _find = New Find(story.Doc.App, Me, Nothing)
                Return _find
            End Get
        End Property

        Public ReadOnly Property Revisions As Revisions
            Get
                Return New Revisions(Me)
            End Get
        End Property

        ' ---- paragraph, section and page ----

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                ' Every range of the story gets this one shared format object, so a setting made
                ' through it is not limited to the paragraphs of the range as it is in Word.
                Return story.Para
            End Get
        End Property

        Public ReadOnly Property ListFormat As ListFormat
            Get
                ' Each call gives a new ListFormat whose RemoveNumbers does nothing, whereas Word
                ' removes the numbers or bullets of the range's paragraphs.
                Return New ListFormat()
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return story.Doc.PageSetup
            End Get
        End Property

        ''' <summary>Text direction of the section holding the range.</summary>
        Public Property Orientation As WdTextOrientation
            Get
                Return story.Doc.PageSetup.TextOrientation
            End Get
            Set(value As WdTextOrientation)
                story.Doc.PageSetup.TextOrientation = value
            End Set
        End Property

        ' ---- clipboard ----

        Public Sub Copy()
            SyncLock story.Doc.Lock
                ' The clipping goes only to the application object's Clip, not to the system
                ' clipboard as in Word, so only Paste and PasteAndFormat of this stub can read it
                ' back.
                story.Doc.App.Clip = Clipping.Take(story, s, e)
            End SyncLock
        End Sub

        Public Sub Cut()
            story.Doc.Edit(Sub()
                               Copy()
                               Delete()
                           End Sub)
        End Sub

        ''' <summary>Replaces the range by the clipboard's text with its formatting and revisions;
        ''' the range then covers the pasted text.</summary>
        Public Sub Paste()
            Dim c = story.Doc.App.Clip
            If c Is Nothing Then Return
            story.Doc.Edit(Sub()
                               Dim at = story.Replace(s, e, "")
                               story.InsertFormatted(at, c.Text, c.Fmts)
                               s = at
                               e = at + c.Text.Length
                           End Sub)
        End Sub

        ''' <summary>The text with its formatting; setting it copies another range's text and
        ''' formatting over this one.</summary>
        Public Property FormattedText As Range
            Get
                Return Me
            End Get
            Set(value As Range)
                Dim c As Clipping
                SyncLock value.story.Doc.Lock
                    c = Clipping.Take(value.story, value.s, value.e)
                End SyncLock
                story.Doc.Edit(Sub()
                                   Dim at = story.Replace(s, e, "")
                                   ' the final paragraph mark of the story stays as it is
                                   Dim t = c.Text
                                   Dim fl = c.Fmts
                                   If at = story.Length - 1 AndAlso t.EndsWith(vbCr) Then
                                       t = t.Substring(0, t.Length - 1)
                                       fl = fl.Take(t.Length).ToArray()
                                   End If
                                   story.InsertFormatted(at, t, fl)
                                   s = at
                                   e = at + t.Length
                               End Sub)
            End Set
        End Property
    End Class

    ''' <summary>What Copy puts on the (in-process) clipboard: text with formatting and revision marks.</summary>
    Friend Class Clipping
        Public Text As String
        Public Fmts As CharFmt()

        Friend Shared Function Take(st As Story, a As Integer, b As Integer) As Clipping
            Return New Clipping With {.Text = st.Text.ToString(a, b - a), .Fmts = st.Fmt.GetRange(a, b - a).ToArray()}
        End Function
    End Class

    ''' <summary>Moving by units, lines and the Information values.</summary>
    Friend Module Motion
        ''' <summary>The script class of a character for word selection: kanji, hiragana,
        ''' katakana, latin and digits, other.</summary>
        Friend Function ScriptClass(c As Char) As Integer
            Dim u = AscW(c)
            If (u >= &H4E00 AndAlso u <= &H9FFF) OrElse (u >= &H3400 AndAlso u <= &H4DBF) OrElse u = &H3005 OrElse (u >= &HF900 AndAlso u <= &HFAFF) Then Return 1
            If u >= &H3041 AndAlso u <= &H309F Then Return 2
            If (u >= &H30A0 AndAlso u <= &H30FF) OrElse (u >= &HFF66 AndAlso u <= &HFF9F) OrElse u = &H30FC Then Return 3
            If Char.IsLetterOrDigit(c) OrElse c = "_"c Then Return 4
            If c = " "c OrElse c = "　"c Then Return 5
            If Story.IsLineEnd(c) Then Return 7
            Return 6
        End Function

        Friend Function WordStart(st As Story, p As Integer) As Integer
            If p >= st.Length Then Return st.Length
            Dim k = ScriptClass(st.Text(p))
            If k = 7 Then Return p
            While p > 0 AndAlso ScriptClass(st.Text(p - 1)) = k
                p -= 1
            End While
            Return p
        End Function

        Friend Function WordEnd(st As Story, p As Integer) As Integer
            If p >= st.Length Then Return st.Length
            Dim k = ScriptClass(st.Text(p))
            If k = 7 Then Return p + 1
            While p < st.Length AndAlso ScriptClass(st.Text(p)) = k
                p += 1
            End While
            ' trailing spaces belong to the word, as in Word
            While p < st.Length AndAlso k <> 5 AndAlso ScriptClass(st.Text(p)) = 5
                p += 1
            End While
            Return p
        End Function

        Friend Function Move(st As Story, p As Integer, unit As Integer, n As Integer) As Integer
            Select Case unit
                Case WdUnits.wdCharacter
                    p += n
                Case WdUnits.wdWord
                    For k = 1 To Math.Abs(n)
                        If n > 0 Then
                            p = WordEnd(st, p)
                        ElseIf p > 0 Then
                            p = WordStart(st, p - 1)
                        End If
                    Next
                Case WdUnits.wdParagraph
                    For k = 1 To Math.Abs(n)
                        If n > 0 Then
                            p = st.ParaEnd(p)
                        ElseIf p > 0 Then
                            p = st.ParaStart(If(st.ParaStart(p) = p, p - 1, p))
                        End If
                    Next
                Case WdUnits.wdLine
                    For k = 1 To Math.Abs(n)
                        If n > 0 Then
                            p = Math.Min(st.Length, st.LineEnd(p) + 1)
                        ElseIf p > 0 Then
                            p = st.LineStart(If(st.LineStart(p) = p, p - 1, p))
                        End If
                    Next
                Case WdUnits.wdStory
                    p = If(n > 0, st.Length, 0)
                ' Units with no case above, such as wdSentence or wdSection, move by Count
                ' characters here, unlike Word, which moves by the named unit.
                Case Else
                    p += n
            End Select
            Return st.Clamp(p)
        End Function

        Friend Function Units(st As Story, a As Integer, b As Integer, unit As Integer) As Integer
            If unit = WdUnits.wdCharacter Then Return b - a
            ' For any unit but characters only the sign of the move (-1, 0 or 1) is returned, so
            ' moving three words forward gives 1, while Word returns the number of units actually
            ' moved.
            Return Math.Sign(b - a)
        End Function

        Friend Sub Expand(st As Story, unit As Integer, ByRef a As Integer, ByRef b As Integer)
            ' A unit with no case below, such as wdSentence, leaves the bounds unchanged and the
            ' caller reports 0, whereas Word widens to that unit.
            Select Case unit
                Case WdUnits.wdLine
                    ' the line without the mark that ends it
                    a = st.LineStart(a)
                    b = st.LineEnd(Math.Max(a, If(b > a, b - 1, b)))
                Case WdUnits.wdParagraph
                    a = st.ParaStart(a)
                    b = st.ParaEnd(Math.Max(a, If(b > a, b - 1, b)))
                Case WdUnits.wdWord
                    a = WordStart(st, a)
                    b = WordEnd(st, Math.Max(a, If(b > a, b - 1, b)))
                Case WdUnits.wdStory
                    a = 0
                    b = st.Length
                Case WdUnits.wdCharacter
                    If a = b Then b = Math.Min(st.Length, a + 1)
            End Select
        End Sub

        Friend Function Information(st As Story, s As Integer, e As Integer, type As WdInformation) As Object
            SyncLock st.Doc.Lock
                Dim line, page As Integer
                Select Case type
                    Case WdInformation.wdActiveEndPageNumber
                        st.LineAndPage(e, line, page)
                        Return page
                    Case WdInformation.wdFirstCharacterLineNumber
                        st.LineAndPage(s, line, page)
                        Return line
                    Case WdInformation.wdInCommentPane
                        Return st.Type = WdStoryType.wdCommentsStory
                    Case Else
                        ' Every WdInformation value other than the three above gives -1 here,
                        ' while Word answers each with its own value.
                        Return -1
                End Select
            End SyncLock
        End Function
    End Module

    Public Class ListFormat
        ''' <summary>The stand-in's documents carry no list numbering, so there is none to remove.</summary>
        Public Sub RemoveNumbers(Optional NumberType As Object = Nothing)
        End Sub
    End Class

    ''' <summary>Paragraph formatting, kept per story (the add-in formats whole stories).</summary>
    Public Class ParagraphFormat
        Friend ReadOnly story As Story

        Friend Sub New(story As Story)
            Me.story = story
        End Sub

        Public Property Alignment As WdParagraphAlignment = WdParagraphAlignment.wdAlignParagraphJustify
        Public Property SpaceBeforeAuto As Integer
        Public Property SpaceAfterAuto As Integer
        Public Property FarEastLineBreakControl As Integer = -1
        Public Property WordWrap As Integer = -1
        Public Property HangingPunctuation As Integer = -1
        Public Property HalfWidthPunctuationOnTopOfLine As Integer
        Public Property AddSpaceBetweenFarEastAndAlpha As Integer = -1
        Public Property AddSpaceBetweenFarEastAndDigit As Integer = -1
        Public Property LeftIndent As Single
        Public Property RightIndent As Single
        Public Property FirstLineIndent As Single
        Public Property SpaceBefore As Single
        Public Property SpaceAfter As Single
        Public Property WidowControl As Integer = -1
        Public Property KeepWithNext As Integer
        Public Property KeepTogether As Integer
        Public Property PageBreakBefore As Integer
        Public Property NoLineNumber As Integer
        Public Property Hyphenation As Integer = -1
        Public Property OutlineLevel As WdOutlineLevel = WdOutlineLevel.wdOutlineLevelBodyText
        Public Property CharacterUnitLeftIndent As Single
        Public Property CharacterUnitRightIndent As Single
        Public Property CharacterUnitFirstLineIndent As Single
        Public Property LineUnitBefore As Single
        Public Property LineUnitAfter As Single
        Public Property MirrorIndents As Integer
        Public Property TextboxTightWrap As WdTextboxTightWrap
        Public Property AutoAdjustRightIndent As Integer = -1
        Public Property BaseLineAlignment As WdBaselineAlignment = WdBaselineAlignment.wdBaselineAlignAuto
        Public Property DisableLineHeightGrid As Integer
        Public Property LineSpacingRule As WdLineSpacing = WdLineSpacing.wdLineSpaceSingle
        Public Property LineSpacing As Single = 12
    End Class

End Namespace
