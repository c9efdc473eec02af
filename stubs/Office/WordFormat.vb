' Stand-in for Word's character formatting objects (Microsoft.Office.Interop.Word.Font, Shading,
' Borders, Border). On a range they read and write the formatting of its characters (a mixed
' value reads as wdUndefined, 9999999); on Find and Replacement they hold the formatting to look
' for or to apply.
Namespace Microsoft.Office.Interop.Word

    ''' <summary>Formatting conditions of Find, or formatting a Replacement applies; Nothing = not set.</summary>
    Friend Class FontCond
        Public Color As Integer?
        Public Shading As Integer?
        Public Highlight As Integer?
        Public Underline As Integer?
        Public Border As Integer?
        Public BorderColor As Integer?
        Public Size As Single?

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Not (Color.HasValue OrElse Shading.HasValue OrElse Highlight.HasValue OrElse Underline.HasValue OrElse
                    Border.HasValue OrElse BorderColor.HasValue OrElse Size.HasValue)
            End Get
        End Property

        Friend Function Matches(f As CharFmt) As Boolean
            If Color.HasValue AndAlso f.Color <> Color.Value Then Return False
            If Shading.HasValue AndAlso f.Shading <> Shading.Value Then Return False
            If Highlight.HasValue AndAlso f.Highlight <> Highlight.Value Then Return False
            If Underline.HasValue AndAlso f.Underline <> Underline.Value Then Return False
            If Border.HasValue AndAlso f.Border <> Border.Value Then Return False
            If Size.HasValue AndAlso f.Size <> Size.Value Then Return False
            Return True
        End Function

        Friend Function ApplyTo(f As CharFmt) As CharFmt
            If Color.HasValue Then f.Color = Color.Value
            If Shading.HasValue Then f.Shading = Shading.Value
            If Highlight.HasValue Then f.Highlight = Highlight.Value
            If Underline.HasValue Then f.Underline = Underline.Value
            If Border.HasValue Then f.Border = Border.Value
            If BorderColor.HasValue Then f.BorderColor = BorderColor.Value
            If Size.HasValue Then f.Size = Size.Value
            Return f
        End Function

        Friend Function Clone() As FontCond
            Return DirectCast(MemberwiseClone(), FontCond)
        End Function
    End Class

    ''' <summary>
    ''' Only the colour, size, underline, shading and borders are modelled here, whereas Word's Font
    ''' also has Name, Bold, Italic and many more members.
    ''' </summary>
    Public Class Font
        Private ReadOnly getRange As Func(Of Range)
        Private ReadOnly sel As Selection
        Friend ReadOnly cond As FontCond

        Friend Const Undefined As Integer = 9999999

        ''' <summary>The font of a range (sel: of the selection, whose collapsed font is the
        ''' formatting of the text typed next).</summary>
        Friend Sub New(getRange As Func(Of Range), sel As Selection)
            Me.getRange = getRange
            Me.sel = sel
        End Sub

        Friend Sub New(cond As FontCond)
            Me.cond = cond
        End Sub

        Friend Function Uniform(pick As Func(Of CharFmt, Integer)) As Integer
            Dim r = getRange()
            Dim st = r.story
            SyncLock st.Doc.Lock
                If r.s = r.e Then
                    If sel IsNot Nothing AndAlso sel.pending.HasValue Then Return pick(sel.pending.Value)
                    Dim p = If(r.s > 0 AndAlso st.Text(r.s - 1) <> vbCr(0), r.s - 1, r.s)
                    If p >= st.Length Then Return pick(CharFmt.Plain)
                    Return pick(st.Fmt(p))
                End If
                Dim v = pick(st.Fmt(r.s))
                For i = r.s + 1 To r.e - 1
                    If pick(st.Fmt(i)) <> v Then Return Undefined
                Next
                Return v
            End SyncLock
        End Function

        ''' <summary>Sets formatting; wdUndefined (a mixed value read back) changes nothing.</summary>
        Friend Sub Apply(change As Func(Of CharFmt, CharFmt), Optional value As Integer = 0)
            If value = Undefined Then Return
            Dim r = getRange()
            Dim st = r.story
            If r.s = r.e Then
                If sel IsNot Nothing Then
                    SyncLock st.Doc.Lock
                        sel.pending = change(If(sel.pending, st.BaseFmt(r.s, r.s)))
                    End SyncLock
                End If
                Return
            End If
            st.Doc.Edit(Sub() st.SetFmt(r.s, r.e, change))
        End Sub

        Public Property Color As WdColor
            Get
                If cond IsNot Nothing Then Return CType(If(cond.Color, WdColor.wdColorAutomatic), WdColor)
                Return CType(Uniform(Function(f) f.Color), WdColor)
            End Get
            Set(value As WdColor)
                If cond IsNot Nothing Then
                    cond.Color = value
                    Return
                End If
                Apply(Function(f)
                          f.Color = value
                          Return f
                      End Function, CInt(value))
            End Set
        End Property

        Public Property Size As Single
            Get
                If cond IsNot Nothing Then Return If(cond.Size, 0)
                Dim v = Uniform(Function(f) CInt(f.Size * 2))
                Return If(v = Undefined, Undefined, v / 2.0F)
            End Get
            Set(value As Single)
                If cond IsNot Nothing Then
                    cond.Size = value
                    Return
                End If
                Apply(Function(f)
                          f.Size = value
                          Return f
                      End Function, CInt(value))
            End Set
        End Property

        Public Property Underline As WdUnderline
            Get
                If cond IsNot Nothing Then Return CType(If(cond.Underline, Undefined), WdUnderline)
                Return CType(Uniform(Function(f) f.Underline), WdUnderline)
            End Get
            Set(value As WdUnderline)
                If cond IsNot Nothing Then
                    cond.Underline = value
                    Return
                End If
                Apply(Function(f)
                          f.Underline = value
                          Return f
                      End Function, CInt(value))
            End Set
        End Property

        Public ReadOnly Property Shading As Shading
            Get
                Return New Shading(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property
    End Class

    ''' <summary>Character shading: the background colour behind the characters.</summary>
    Public Class Shading
        Private ReadOnly font As Font

        Friend Sub New(font As Font)
            Me.font = font
        End Sub

        ''' <summary>
        ''' Only the background colour exists in this stub, whereas Word's Shading object also has
        ''' Texture and ForegroundPatternColor.
        ''' </summary>
        Public Property BackgroundPatternColor As WdColor
            Get
                If font.cond IsNot Nothing Then Return CType(If(font.cond.Shading, WdColor.wdColorAutomatic), WdColor)
                Return CType(font.Uniform(Function(f) f.Shading), WdColor)
            End Get
            Set(value As WdColor)
                If font.cond IsNot Nothing Then
                    font.cond.Shading = value
                    Return
                End If
                font.Apply(Function(f)
                               f.Shading = value
                               Return f
                           End Function, CInt(value))
            End Set
        End Property
    End Class

    ''' <summary>The border round the characters (Word draws one character border; each side
    ''' reads and writes it).</summary>
    Public Class Borders
        Implements IEnumerable
        Private ReadOnly font As Font

        Friend Sub New(font As Font)
            Me.font = font
        End Sub

        Default Public ReadOnly Property Item(Index As WdBorderType) As Border
            Get
                Return New Border(font)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New Border() {New Border(font)}.GetEnumerator()
        End Function
    End Class

    Public Class Border
        Private ReadOnly font As Font

        Friend Sub New(font As Font)
            Me.font = font
        End Sub

        Public Property LineStyle As WdLineStyle
            Get
                If font.cond IsNot Nothing Then Return CType(If(font.cond.Border, 0), WdLineStyle)
                Return CType(font.Uniform(Function(f) f.Border), WdLineStyle)
            End Get
            Set(value As WdLineStyle)
                If font.cond IsNot Nothing Then
                    font.cond.Border = value
                    Return
                End If
                font.Apply(Function(f)
                               f.Border = value
                               If value = WdLineStyle.wdLineStyleNone Then f.BorderColor = WdColor.wdColorAutomatic
                               Return f
                           End Function, CInt(value))
            End Set
        End Property

        Public Property Color As WdColor
            Get
                If font.cond IsNot Nothing Then Return CType(If(font.cond.BorderColor, WdColor.wdColorAutomatic), WdColor)
                Return CType(font.Uniform(Function(f) f.BorderColor), WdColor)
            End Get
            Set(value As WdColor)
                If font.cond IsNot Nothing Then
                    font.cond.BorderColor = value
                    Return
                End If
                font.Apply(Function(f)
                               f.BorderColor = value
                               If f.Border = 0 Then f.Border = WdLineStyle.wdLineStyleSingle
                               Return f
                           End Function, CInt(value))
            End Set
        End Property
    End Class

End Namespace
