Namespace FormulaParser

    ''' <summary>Splits a local formula into its tokens; Start reads the text, enumerating gives the tokens.</summary>
    Public Class tokens
        Implements IEnumerable
        ''' <summary>
        ''' The tokens from the last Start call; each Start clears them first.
        ''' </summary>
        Private ReadOnly mTokens As New ArrayList

        Public Sub Start(ByVal iText As String)
            mTokens.Clear()
            Dim i As Integer = 0
            While i < iText.Length
                Dim c As Char = iText(i)
                Dim lStart As Integer = i
                ' Whitespace only separates tokens and never makes one.
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf Char.IsDigit(c) OrElse c = "."c Then
                    ' The scan takes digits, at most one dot, then digits. So "2.5", ".5" and
                    ' "12." are each one number, and "1.2.3" splits into "1.2" and ".3".
                    While i < iText.Length AndAlso Char.IsDigit(iText(i))
                        i += 1
                    End While
                    If i < iText.Length AndAlso iText(i) = "."c Then i += 1
                    While i < iText.Length AndAlso Char.IsDigit(iText(i))
                        i += 1
                    End While
                    ' A lone dot with no digits is rejected. Positions in messages count from 1.
                    If i = lStart + 1 AndAlso c = "."c Then Throw New ToolsStopException("A number expected at position " & lStart + 1)
                    mTokens.Add(New NUMBER With {.yytext = iText.Substring(lStart, i - lStart)})
                ElseIf Char.IsLetter(c) Then
                    ' A name starts with a letter and goes on with letters, digits or underscores.
                    ' It always becomes a FUNCTION token, even if no bracket follows.
                    While i < iText.Length AndAlso (Char.IsLetterOrDigit(iText(i)) OrElse iText(i) = "_"c)
                        i += 1
                    End While
                    mTokens.Add(New [FUNCTION] With {.yytext = iText.Substring(lStart, i - lStart)})
                ElseIf c = "'"c Then
                    ' When there is no closing quote, IndexOf gives -1 and i becomes 0, which
                    ' marks the unclosed case. For "'A'" at 0, i becomes 3 and the token keeps
                    ' both quotes.
                    i = iText.IndexOf("'"c, i + 1) + 1
                    If i = 0 Then Throw New ToolsStopException("The member name at position " & lStart + 1 & " is not closed")
                    mTokens.Add(New MEMBER With {.yytext = iText.Substring(lStart, i - lStart)})
                Else
                    ' Any other character is a one-character operator, or the call throws.
                    mTokens.Add([Operator](c, lStart))
                    i += 1
                End If
            End While
        End Sub

        Private Shared Function [Operator](ByVal c As Char, ByVal iPosition As Integer) As SYMBOL
            Select Case c
                Case "+"c : Return New PLUS With {.yytext = c}
                Case "-"c : Return New MINUS With {.yytext = c}
                Case "*"c : Return New TIMES With {.yytext = c}
                Case "/"c : Return New BY With {.yytext = c}
                Case "^"c : Return New POWER With {.yytext = c}
                Case "("c : Return New OPENING_BRACKET With {.yytext = c}
                Case ")"c : Return New CLOSING_BRACKET With {.yytext = c}
            End Select
            ' Reached for any character the Select does not list, such as "%".
            Throw New ToolsStopException("Unexpected character '" & c & "' at position " & iPosition + 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' This enumerates the live list, so calling Start during an enumeration makes the
            ' ArrayList enumerator throw.
            Return mTokens.GetEnumerator
        End Function
    End Class

End Namespace
