' Stand-in for Word's Find and Replacement (Microsoft.Office.Interop.Word.Find, Replacement). As in
' Word the find and replace settings are kept between uses (one set per application). Execute
' searches the story of its range or selection with Word's plain or wildcard syntax (WordPattern
' turns it into a regular expression), optionally limited to characters with the formatting set
' on Find.Font; the found text becomes the range or the selection. Replace one or all applies the
' replacement text and the formatting set on Replacement.Font.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Word

    Friend Class FindSettings
        Public Text As String = ""
        Public ReplText As String = ""
        Public Forward As Boolean = True
        Public Wrap As WdFindWrap = WdFindWrap.wdFindStop
        Public Format As Boolean
        Public MatchCase As Boolean
        Public MatchWholeWord As Boolean
        Public MatchWildcards As Boolean
        Public MatchFuzzy As Boolean
        Public MatchByte As Boolean
        Public MatchSoundsLike As Boolean
        Public MatchAllWordForms As Boolean
        Public MatchPrefix As Boolean
        Public MatchSuffix As Boolean
        Public MatchPhrase As Boolean
        Public MatchKashida As Boolean
        Public MatchDiacritics As Boolean
        Public MatchAlefHamza As Boolean
        Public MatchControl As Boolean
        Public IgnoreSpace As Boolean
        Public IgnorePunct As Boolean
        Public Font As New FontCond()
        Public ReplFont As New FontCond()
    End Class

    Public Class Find
        Private ReadOnly app As Application
        Private ReadOnly rng As Range
        Private ReadOnly sel As Selection
        Private lastStory As Story
        Private lastS As Integer = -1
        Private lastE As Integer = -1
        Private _found As Boolean

        Friend Sub New(app As Application, rng As Range, sel As Selection)
            Me.app = app
            Me.rng = rng
            Me.sel = sel
        End Sub

        Private ReadOnly Property S As FindSettings
            Get
                Return app.FindState
            End Get
        End Property

        Public Property Text As String
            Get
                Return S.Text
            End Get
            Set(value As String)
                S.Text = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Replacement As Replacement
            Get
                Return New Replacement(S)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(S.Font)
            End Get
        End Property

        Public Property Forward As Boolean
            Get
                Return S.Forward
            End Get
            Set(value As Boolean)
                S.Forward = value
            End Set
        End Property

        Public Property Wrap As WdFindWrap
            Get
                Return S.Wrap
            End Get
            Set(value As WdFindWrap)
                S.Wrap = value
            End Set
        End Property

        Public Property Format As Boolean
            Get
                Return S.Format
            End Get
            Set(value As Boolean)
                S.Format = value
            End Set
        End Property

        Public Property MatchCase As Boolean
            Get
                Return S.MatchCase
            End Get
            Set(value As Boolean)
                S.MatchCase = value
            End Set
        End Property

        Public Property MatchWholeWord As Boolean
            Get
                Return S.MatchWholeWord
            End Get
            Set(value As Boolean)
                S.MatchWholeWord = value
            End Set
        End Property

        Public Property MatchWildcards As Boolean
            Get
                Return S.MatchWildcards
            End Get
            Set(value As Boolean)
                S.MatchWildcards = value
            End Set
        End Property

        ''' <summary>Japanese fuzzy matching: kept as a setting; the search itself is exact.</summary>
        Public Property MatchFuzzy As Boolean
            Get
                Return S.MatchFuzzy
            End Get
            Set(value As Boolean)
                S.MatchFuzzy = value
            End Set
        End Property

        Public Property MatchByte As Boolean
            Get
                Return S.MatchByte
            End Get
            Set(value As Boolean)
                S.MatchByte = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only: Run never reads it, so the search stays literal, while Word also finds
        ''' words that sound like the search text.
        ''' </summary>
        Public Property MatchSoundsLike As Boolean
            Get
                Return S.MatchSoundsLike
            End Get
            Set(value As Boolean)
                S.MatchSoundsLike = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only: Run never reads it, while Word also finds the other inflected forms of the
        ''' word.
        ''' </summary>
        Public Property MatchAllWordForms As Boolean
            Get
                Return S.MatchAllWordForms
            End Get
            Set(value As Boolean)
                S.MatchAllWordForms = value
            End Set
        End Property

        ''' <summary>
        ''' MatchPrefix and MatchSuffix, like MatchPhrase, MatchByte and the options below, are
        ''' stored but never read by Run, so they do not narrow or widen the search as they do in
        ''' Word.
        ''' </summary>
        Public Property MatchPrefix As Boolean
            Get
                Return S.MatchPrefix
            End Get
            Set(value As Boolean)
                S.MatchPrefix = value
            End Set
        End Property

        Public Property MatchSuffix As Boolean
            Get
                Return S.MatchSuffix
            End Get
            Set(value As Boolean)
                S.MatchSuffix = value
            End Set
        End Property

        Public Property MatchPhrase As Boolean
            Get
                Return S.MatchPhrase
            End Get
            Set(value As Boolean)
                S.MatchPhrase = value
            End Set
        End Property

        Public Property MatchKashida As Boolean
            Get
                Return S.MatchKashida
            End Get
            Set(value As Boolean)
                S.MatchKashida = value
            End Set
        End Property

        Public Property MatchDiacritics As Boolean
            Get
                Return S.MatchDiacritics
            End Get
            Set(value As Boolean)
                S.MatchDiacritics = value
            End Set
        End Property

        Public Property MatchAlefHamza As Boolean
            Get
                Return S.MatchAlefHamza
            End Get
            Set(value As Boolean)
                S.MatchAlefHamza = value
            End Set
        End Property

        Public Property MatchControl As Boolean
            Get
                Return S.MatchControl
            End Get
            Set(value As Boolean)
                S.MatchControl = value
            End Set
        End Property

        ''' <summary>Removes the formatting conditions (Find.Font).</summary>
        Public Sub ClearFormatting()
            S.Font = New FontCond()
        End Sub

        ''' <summary>Turns off the Japanese fuzzy options.</summary>
        Public Sub ClearAllFuzzyOptions()
            S.MatchFuzzy = False
        End Sub

        ''' <summary>The stand-in highlights no hits on screen, so there is none to clear.</summary>
        Public Function ClearHitHighlight() As Boolean
            Return True
        End Function

        ''' <summary>Runs the search (and replacement). Given arguments set the matching settings
        ''' first, as in Word.</summary>
        Public Function Execute(Optional FindText As Object = Nothing, Optional MatchCase As Object = Nothing, Optional MatchWholeWord As Object = Nothing,
                                Optional MatchWildcards As Object = Nothing, Optional MatchSoundsLike As Object = Nothing, Optional MatchAllWordForms As Object = Nothing,
                                Optional Forward As Object = Nothing, Optional Wrap As Object = Nothing, Optional Format As Object = Nothing,
                                Optional ReplaceWith As Object = Nothing, Optional Replace As Object = Nothing, Optional MatchKashida As Object = Nothing,
                                Optional MatchDiacritics As Object = Nothing, Optional MatchAlefHamza As Object = Nothing, Optional MatchControl As Object = Nothing) As Boolean
            ' The MatchKashida, MatchDiacritics, MatchAlefHamza and MatchControl arguments are
            ' accepted but neither stored nor used, while Word's Execute applies them to the
            ' search.
            If Document.IsGiven(FindText) Then S.Text = CStr(FindText)
            If Document.IsGiven(MatchCase) Then S.MatchCase = CBool(MatchCase)
            If Document.IsGiven(MatchWholeWord) Then S.MatchWholeWord = CBool(MatchWholeWord)
            If Document.IsGiven(MatchWildcards) Then S.MatchWildcards = CBool(MatchWildcards)
            If Document.IsGiven(MatchSoundsLike) Then S.MatchSoundsLike = CBool(MatchSoundsLike)
            If Document.IsGiven(MatchAllWordForms) Then S.MatchAllWordForms = CBool(MatchAllWordForms)
            If Document.IsGiven(Forward) Then S.Forward = CBool(Forward)
            If Document.IsGiven(Wrap) Then S.Wrap = CType(CInt(Wrap), WdFindWrap)
            If Document.IsGiven(Format) Then S.Format = CBool(Format)
            If Document.IsGiven(ReplaceWith) Then S.ReplText = CStr(ReplaceWith)
            Dim mode As WdReplace = If(Document.IsGiven(Replace), CType(CInt(Replace), WdReplace), WdReplace.wdReplaceNone)

            Dim r As Range = If(sel IsNot Nothing, sel.rng, rng)
            Dim st = r.story
            Dim doc = st.Doc
            _found = doc.Edit(Function() Run(r, st, mode))
            Return _found
        End Function

        Private Function Run(r As Range, st As Story, mode As WdReplace) As Boolean
            cacheText = Nothing
            ' Only the conditions of Find.Font count as formatting here; Word's search also
            ' matches the paragraph formatting, style and highlight set on Find.
            Dim useFormat = S.Format AndAlso Not S.Font.IsEmpty
            If S.Text = "" AndAlso Not useFormat Then Return False
            Dim re As Regex = Nothing
            If S.Text <> "" Then re = WordPattern.ToRegex(S.Text, S.MatchWildcards, S.MatchCase, S.MatchWholeWord)

            If mode = WdReplace.wdReplaceAll Then
                Dim a As Integer, b As Integer
                If r.s = r.e Then
                    a = If(S.Forward, r.s, 0)
                    b = If(S.Forward, st.Length, r.s)
                    If S.Wrap = WdFindWrap.wdFindContinue Then
                        a = 0
                        b = st.Length
                    End If
                Else
                    a = r.s
                    b = r.e
                End If
                Dim hits = AllMatches(st, re, a, b, useFormat)
                If hits.Count = 0 Then Return False
                Dim replFormat = S.Format AndAlso Not S.ReplFont.IsEmpty
                If st.Doc.TrackRevisions AndAlso st.Type = WdStoryType.wdMainTextStory OrElse (S.ReplText = "" AndAlso replFormat) Then
                    For i = hits.Count - 1 To 0 Step -1
                        ReplaceHit(st, hits(i))
                    Next
                    Return True
                End If
                ' without Track Changes all hits are replaced in one pass
                Dim edits As New List(Of Tuple(Of Integer, Integer, String, IList(Of CharFmt)))
                For Each h In hits
                    Dim repl = ReplacementText(st, h)
                    Dim f = st.BaseFmt(h.Start, h.Start + h.Length)
                    If replFormat Then f = S.ReplFont.ApplyTo(f)
                    edits.Add(Tuple.Create(h.Start, h.Start + h.Length, repl, CType(Enumerable.Repeat(f, repl.Length).ToList(), IList(Of CharFmt))))
                Next
                ' the final paragraph mark stays
                Dim lastEd = edits(edits.Count - 1)
                If lastEd.Item2 = st.Length AndAlso Not lastEd.Item3.EndsWith(vbCr) Then
                    edits(edits.Count - 1) = Tuple.Create(lastEd.Item1, lastEd.Item2, lastEd.Item3 & vbCr, CType(lastEd.Item4.Concat({st.Fmt(st.Length - 1)}).ToList(), IList(Of CharFmt)))
                End If
                st.RawReplaceMany(edits)
                Return True
            End If

            ' one hit: a fresh, non-empty range is searched inside; a collapsed one (or the
            ' previous hit) searches on from its position, wrapping round with wdFindContinue.
            Dim hit As Hit = Nothing
            Dim again As Boolean = lastStory Is st AndAlso r.s = lastS AndAlso r.e = lastE
            If r.s <> r.e AndAlso Not again Then
                hit = FirstMatch(st, re, r.s, r.e, useFormat, S.Forward)
                ' a selection is searched first, then (wdFindContinue) the rest of the story
                If hit Is Nothing AndAlso sel IsNot Nothing AndAlso S.Wrap = WdFindWrap.wdFindContinue Then
                    hit = FirstMatch(st, re, If(S.Forward, r.e, 0), If(S.Forward, st.Length, r.s), useFormat, S.Forward)
                    If hit Is Nothing Then hit = FirstMatch(st, re, 0, st.Length, useFormat, S.Forward)
                End If
            ElseIf S.Forward Then
                hit = FirstMatch(st, re, r.e, st.Length, useFormat, True)
                ' wdFindAsk behaves like wdFindStop here, because only wdFindContinue starts the
                ' second search; Word instead displays a message asking whether to search the rest
                ' of the document.
                If hit Is Nothing AndAlso S.Wrap = WdFindWrap.wdFindContinue Then hit = FirstMatch(st, re, 0, st.Length, useFormat, True)
            Else
                hit = FirstMatch(st, re, 0, r.s, useFormat, False)
                If hit Is Nothing AndAlso S.Wrap = WdFindWrap.wdFindContinue Then hit = FirstMatch(st, re, 0, st.Length, useFormat, False)
            End If
            If hit Is Nothing Then Return False
            Dim hs = hit.Start, he = hit.Start + hit.Length
            If mode = WdReplace.wdReplaceOne Then
                Dim n = ReplaceHit(st, hit)
                hs = n.Key
                he = n.Value
            End If
            If sel IsNot Nothing Then
                sel.SelectIn(st, hs, he)
            Else
                r.SetBounds(hs, he)
            End If
            lastStory = st
            lastS = r.s
            lastE = r.e
            If sel IsNot Nothing Then
                lastS = sel.Start
                lastE = sel.End
            End If
            Return True
        End Function

        Private Class Hit
            Public Start As Integer
            Public Length As Integer
            Public M As Match
        End Class

        Private cacheText As String
        Private cacheStory As Story
        Private cacheVersion As Integer

        Private Function FormatOk(st As Story, a As Integer, b As Integer) As Boolean
            For i = a To b - 1
                If Not S.Font.Matches(st.Fmt(i)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>Non-overlapping hits inside a..b, in order.</summary>
        Private Function AllMatches(st As Story, re As Regex, a As Integer, b As Integer, useFormat As Boolean) As List(Of Hit)
            Dim res As New List(Of Hit)
            Dim p = a
            While p < b
                Dim h = NextMatch(st, re, p, b, useFormat)
                If h Is Nothing Then Exit While
                res.Add(h)
                p = h.Start + Math.Max(1, h.Length)
            End While
            Return res
        End Function

        Private Function FirstMatch(st As Story, re As Regex, a As Integer, b As Integer, useFormat As Boolean, forward As Boolean) As Hit
            If forward Then Return NextMatch(st, re, a, b, useFormat)
            Dim last As Hit = Nothing
            For Each h In AllMatches(st, re, a, b, useFormat)
                last = h
            Next
            Return last
        End Function

        Private Function NextMatch(st As Story, re As Regex, a As Integer, b As Integer, useFormat As Boolean) As Hit
            If b > st.Length Then b = st.Length
            If re Is Nothing Then
                ' formatting only: the next run of characters with that formatting
                Dim i = a
                While i < b AndAlso Not S.Font.Matches(st.Fmt(i))
                    i += 1
                End While
                If i >= b Then Return Nothing
                Dim j = i
                While j < b AndAlso S.Font.Matches(st.Fmt(j))
                    j += 1
                End While
                Return New Hit With {.Start = i, .Length = j - i}
            End If
            If cacheText Is Nothing OrElse cacheVersion <> st.Text.Length OrElse cacheStory IsNot st Then
                cacheText = st.Text.ToString()
                cacheStory = st
                cacheVersion = st.Text.Length
            End If
            Dim text = cacheText
            Dim p = a
            While p < b
                Dim m = re.Match(text, p)
                If Not m.Success OrElse m.Index + m.Length > b Then Return Nothing
                If m.Length > 0 AndAlso (Not useFormat OrElse FormatOk(st, m.Index, m.Index + m.Length)) Then
                    Return New Hit With {.Start = m.Index, .Length = m.Length, .M = m}
                End If
                p = m.Index + 1
            End While
            Return Nothing
        End Function

        ''' <summary>Replaces one hit; with empty replacement text and replacement formatting the
        ''' hit only gets that formatting. Returns the bounds of the result.</summary>
        Private Function ReplaceHit(st As Story, h As Hit) As KeyValuePair(Of Integer, Integer)
            Dim replFormat = S.Format AndAlso Not S.ReplFont.IsEmpty
            Dim a = h.Start, b = h.Start + h.Length
            If S.ReplText = "" AndAlso replFormat Then
                st.SetFmt(a, b, AddressOf S.ReplFont.ApplyTo)
                Return New KeyValuePair(Of Integer, Integer)(a, b)
            End If
            Dim repl = ReplacementText(st, h)
            Dim at = st.Replace(a, b, repl)
            If replFormat Then st.SetFmt(at, at + repl.Length, AddressOf S.ReplFont.ApplyTo)
            Return New KeyValuePair(Of Integer, Integer)(at, at + repl.Length)
        End Function

        Private Function ReplacementText(st As Story, h As Hit) As String
            Dim a = h.Start, b = h.Start + h.Length
            Dim repl As String
            Dim pattern = WordPattern.ToReplacement(S.ReplText, S.MatchWildcards)
            If h.M IsNot Nothing Then
                ' \n for a group the pattern does not have gives nothing
                Dim groups = h.M.Groups.Count
                pattern = Regex.Replace(pattern, "(?<!\$)((?:\$\$)*)\$\{(\d+)\}", Function(m) If(CInt(m.Groups(2).Value) < groups, m.Value, m.Groups(1).Value))
                repl = h.M.Result(pattern)
            Else
                ' a formatting-only hit has no groups: $0 is the found text
                repl = Regex.Replace(pattern, "\$(\$|\{\d+\}|\d+)", Function(m) If(m.Groups(1).Value = "$", "$", If(m.Groups(1).Value = "0", st.Text.ToString(a, b - a), "")))
            End If
            Return repl
        End Function
    End Class

    Public Class Replacement
        Private ReadOnly s As FindSettings

        Friend Sub New(s As FindSettings)
            Me.s = s
        End Sub

        Public Property Text As String
            Get
                Return s.ReplText
            End Get
            Set(value As String)
                s.ReplText = If(value, "")
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(s.ReplFont)
            End Get
        End Property

        Public Sub ClearFormatting()
            s.ReplFont = New FontCond()
        End Sub
    End Class

End Namespace
