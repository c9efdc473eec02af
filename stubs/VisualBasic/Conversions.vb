' Stand-in for part of the Visual Basic runtime: Microsoft.VisualBasic.CompilerServices.Conversions,
' the class the compiler calls for CInt, CDbl, CBool, CDate and CStr. Japanese specifications
' write numbers in full-width digits (１０, 【図１】); on Japanese Windows the runtime narrows them
' before it converts a string, Mono's runtime throws. Compiled into the add-in, this class takes
' the runtime's place for the conversions the compiler emits there: each member narrows the
' full-width digits of a String value and hands on to the runtime's own member. It holds only the
' members that the add-in's compiled code calls.
Option Strict On

Namespace Global.Microsoft.VisualBasic.CompilerServices

    Friend NotInheritable Class Conversions

        Private Shared ReadOnly Runtime As Type = GetType(Microsoft.VisualBasic.Strings).Assembly.GetType("Microsoft.VisualBasic.CompilerServices.Conversions")
        Private Shared ReadOnly ObjectToBoolean As Func(Of Object, Boolean) = HandOn(Of Func(Of Object, Boolean))("ToBoolean", GetType(Object))
        Private Shared ReadOnly StringToDate As Func(Of String, Date) = HandOn(Of Func(Of String, Date))("ToDate", GetType(String))
        Private Shared ReadOnly StringToDouble As Func(Of String, Double) = HandOn(Of Func(Of String, Double))("ToDouble", GetType(String))
        Private Shared ReadOnly ObjectToInteger As Func(Of Object, Integer) = HandOn(Of Func(Of Object, Integer))("ToInteger", GetType(Object))
        Private Shared ReadOnly StringToInteger As Func(Of String, Integer) = HandOn(Of Func(Of String, Integer))("ToInteger", GetType(String))
        Private Shared ReadOnly CharToString As Func(Of Char, String) = HandOn(Of Func(Of Char, String))("ToString", GetType(Char))
        Private Shared ReadOnly IntegerToString As Func(Of Integer, String) = HandOn(Of Func(Of Integer, String))("ToString", GetType(Integer))

        ''' <summary>The runtime's own member of that name and parameter type.</summary>
        Private Shared Function HandOn(Of T)(name As String, parameter As Type) As T
            Return DirectCast(CObj([Delegate].CreateDelegate(GetType(T), Runtime.GetMethod(name, {parameter}))), T)
        End Function

        ''' <summary>A String value with its full-width digits made half-width; any other value as it is.</summary>
        Private Shared Function Narrow(Value As Object) As Object
            Dim s = TryCast(Value, String)
            If s Is Nothing Then Return Value
            Dim chars = s.ToCharArray()
            For i = 0 To chars.Length - 1
                If chars(i) >= "０"c AndAlso chars(i) <= "９"c Then chars(i) = ChrW(AscW(chars(i)) - AscW("０"c) + AscW("0"c))
            Next
            Return New String(chars)
        End Function

        Public Shared Function ToBoolean(Value As Object) As Boolean
            Return ObjectToBoolean(Narrow(Value))
        End Function

        Public Shared Function ToDate(Value As String) As Date
            Return StringToDate(DirectCast(Narrow(Value), String))
        End Function

        Public Shared Function ToDouble(Value As String) As Double
            Return StringToDouble(DirectCast(Narrow(Value), String))
        End Function

        Public Shared Function ToInteger(Value As Object) As Integer
            Return ObjectToInteger(Narrow(Value))
        End Function

        Public Shared Function ToInteger(Value As String) As Integer
            Return StringToInteger(DirectCast(Narrow(Value), String))
        End Function

        Public Shared Shadows Function ToString(Value As Char) As String
            Return CharToString(Value)
        End Function

        Public Shared Shadows Function ToString(Value As Integer) As String
            Return IntegerToString(Value)
        End Function

    End Class

End Namespace
