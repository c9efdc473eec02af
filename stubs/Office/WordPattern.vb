' Part of the stand-in for Word's Find/Replace (Microsoft.Office.Interop.Word): turns Word's find
' and replace syntax, plain text or "Use wildcards", into .NET regular expressions and the
' replacement strings that Regex.Replace / Match.Result take.
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Word

    Friend Module WordPattern

        ' A ^ code: ^0nnn / ^nnn (a character code) or ^ and one character.
        Private ReadOnly CaretCode As New Regex("\G\^(0\d{1,3}|\d{1,3}|[\s\S])")

        ' Characters that make up a Latin (Greek, Cyrillic) word, for "Find whole words only".
        Private Const WordChar As String = "[0-9A-Za-z_\u00C0-\u024F\u0370-\u03FF\u0400-\u04FF]"

        ''' <summary>
        ''' Word's find text as a regular expression. Without wildcards the text is literal apart
        ''' from the ^ codes; with wildcards Word's ? * @ [ ] [! ] {n,m} &lt; &gt; ( ) and \ apply,
        ''' and the search is always case sensitive, as in Word.
        ''' </summary>
        Function ToRegex(findText As String, matchWildcards As Boolean, matchCase As Boolean, matchWholeWord As Boolean) As Regex
            Dim t As String = If(findText, "")
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < t.Length
                Dim c As Char = t(i)
                If c = "^"c Then
                    Dim code As String = Nothing
                    Dim ch As String = Caret(t, i, code, "?#$w")
                    Select Case If(ch Is Nothing, code, Nothing)
                        Case "?" : sb.Append("[\s\S]")                        ' ^? any character
                        Case "#" : sb.Append("[0-9]")                         ' ^# any digit
                        Case "$" : sb.Append("[\p{Lu}\p{Ll}]")                ' ^$ any letter
                        Case "w" : sb.Append("[ \t\u00A0\u3000]+")            ' ^w white space
                        Case Else : sb.Append(Regex.Escape(ch))
                    End Select
                    Continue Do
                End If
                i += 1
                If Not matchWildcards Then
                    sb.Append(Regex.Escape(c))
                    Continue Do
                End If
                Select Case c
                    Case "\"c
                        If i < t.Length Then sb.Append(Regex.Escape(t(i))) : i += 1 Else sb.Append("\\")
                    Case "?"c : sb.Append("[\s\S]")
                    Case "*"c : sb.Append("[\s\S]*?")
                    Case "@"c : sb.Append("+")
                    Case "<"c : sb.Append("\b(?=\w)")
                    Case ">"c : sb.Append("(?<=\w)\b")
                    Case "("c, ")"c : sb.Append(c)
                    Case "["c : sb.Append(CharSet(t, i))
                    Case "{"c
                        Dim close As Integer = t.IndexOf("}"c, i)
                        Dim m As Match = If(close < 0, Match.Empty, Regex.Match(t.Substring(i, close - i), "^(\d*)(?:[,;](\d*))?$"))
                        If Not m.Success OrElse (m.Groups(1).Value = "" AndAlso Not m.Groups(2).Success) Then Throw Invalid(t, "{")
                        sb.Append("{" & If(m.Groups(1).Value = "", "0", m.Groups(1).Value))
                        If m.Groups(2).Success Then sb.Append("," & m.Groups(2).Value)
                        sb.Append("}")
                        i = close + 1
                    Case Else : sb.Append(Regex.Escape(c))
                End Select
            Loop

            Dim pattern As String = sb.ToString()
            If matchWholeWord AndAlso Not matchWildcards Then
                pattern = "(?<!" & WordChar & ")" & pattern & "(?!" & WordChar & ")"
            End If
            Dim options As RegexOptions = RegexOptions.None
            If Not matchCase AndAlso Not matchWildcards Then options = RegexOptions.IgnoreCase
            Try
                Return New Regex(pattern, options)
            Catch ex As ArgumentException
                Throw Invalid(t, ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Word's replacement text for Regex.Replace / Match.Result: ^&amp; is the found text, the ^
        ''' codes give their characters, and with wildcards \1..\9 are the groups and \x is x.
        ''' </summary>
        Function ToReplacement(replaceText As String, matchWildcards As Boolean) As String
            Dim t As String = If(replaceText, "")
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < t.Length
                Dim c As Char = t(i)
                If c = "^"c Then
                    Dim code As String = Nothing
                    Dim ch As String = Caret(t, i, code, "&")
                    sb.Append(If(ch Is Nothing, "$0", ch.Replace("$", "$$")))
                    Continue Do
                End If
                i += 1
                If c = "\"c AndAlso matchWildcards AndAlso i < t.Length Then
                    c = t(i)
                    i += 1
                    If c >= "1"c AndAlso c <= "9"c Then sb.Append("${" & c & "}") : Continue Do
                End If
                sb.Append(If(c = "$"c, "$$", c.ToString()))
            Loop
            Return sb.ToString()
        End Function

        ' Reads the ^ code at t(i) and moves i past it. Returns the character it stands for, or
        ' Nothing with the code in code for one of classes (^? ^# ^$ ^w, ^&). A ^ that starts no
        ' such code is a literal ^.
        Private Function Caret(t As String, ByRef i As Integer, ByRef code As String, classes As String) As String
            Dim m As Match = CaretCode.Match(t, i)
            code = m.Groups(1).Value
            i += If(m.Success, m.Length, 1)
            If code = "" Then Return "^"
            If Char.IsDigit(code(0)) Then Return ChrW(CInt(code))
            Select Case code
                Case "p" : Return vbCr
                Case "l" : Return ChrW(11)
                Case "t" : Return vbTab
                Case "m" : Return ChrW(12)
                Case "^" : Return "^"
            End Select
            If classes.Contains(code) Then Return Nothing
            i -= m.Length - 1
            Return "^"
        End Function

        ' The wildcard set that starts after the "[" at t(i - 1): [abc], [a-z], [!a-z]. Inside it
        ' only \, - , ^ codes and a leading ! are special; ranges go by code point. Moves i past "]".
        Private Function CharSet(t As String, ByRef i As Integer) As String
            Dim sb As New StringBuilder("[")
            If i < t.Length AndAlso t(i) = "!"c Then sb.Append("^") : i += 1
            Dim count As Integer = 0
            Do
                If i >= t.Length Then Throw Invalid(t, "[")
                If t(i) = "]"c AndAlso count > 0 Then Exit Do
                sb.Append(SetChar(t, i))
                If i + 1 < t.Length AndAlso t(i) = "-"c AndAlso t(i + 1) <> "]"c Then
                    i += 1
                    sb.Append("-" & SetChar(t, i))
                End If
                count += 1
            Loop
            i += 1
            Return sb.Append("]").ToString()
        End Function

        ' One character of a wildcard set at t(i), escaped for a .NET character class.
        Private Function SetChar(t As String, ByRef i As Integer) As String
            Dim ch As String
            If t(i) = "^"c Then
                ch = Caret(t, i, Nothing, "")
            Else
                If t(i) = "\"c AndAlso i + 1 < t.Length Then i += 1
                ch = t(i)
                i += 1
            End If
            If "\]-[^".Contains(ch) Then Return "\" & ch
            Return ch
        End Function

        ' Word refuses a find or replace text it cannot read; so does the stand-in.
        Private Function Invalid(text As String, what As String) As ArgumentException
            Return New ArgumentException("The Find What or Replace With text contains a pattern match expression which is not valid (" & what & "): " & text)
        End Function

    End Module

End Namespace
