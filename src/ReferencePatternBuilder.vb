Imports System.Text.RegularExpressions

Public NotInheritable Class ReferencePatternBuilder
    Private Sub New()
    End Sub

    Private Shared ReadOnly OnlyDigits As New Regex("^\d+$")

    ''' <summary>
    ''' Constrói um padrão regex a partir de um exemplo numérico e um modo de fixação.
    ''' </summary>
    ''' <param name="example">Número de referência de exemplo (apenas dígitos).</param>
    ''' <param name="mode">0 = fixar tudo, 1 = fixar o 1.º, 2 = fixar os 2 primeiros.</param>
    ''' <returns>Tupla com o pattern resultante e mensagem de erro (Nothing se OK).</returns>
    Public Shared Function Build(example As String, mode As Integer) As (pattern As String, errorMessage As String)
        ' Trimming first stops surrounding whitespace or a trailing newline from failing the
        ' digits-only check.
        Dim trimmed = (If(example, "")).Trim()

        If trimmed.Length = 0 Then
            Return (Nothing, "Por favor, introduza um número de referência.")
        End If

        If Not OnlyDigits.IsMatch(trimmed) Then
            Return (Nothing, "O exemplo deve conter apenas números. Por exemplo: 123456789")
        End If

        Select Case mode
            Case 0
                ' Word boundaries prevent matches inside a longer run of digits.
                Return ($"\b{Regex.Escape(trimmed)}\b", Nothing)

            Case 1
                If trimmed.Length < 2 Then
                    Return (Nothing, "O exemplo deve ter pelo menos 2 dígitos para fixar o primeiro número.")
                End If
                ' The doubled braces are literal regex braces. Example: "123456789" gives
                ' \b1\d{8}\b.
                Return ($"\b{trimmed.Substring(0, 1)}\d{{{trimmed.Length - 1}}}\b", Nothing)

            Case 2
                If trimmed.Length < 3 Then
                    Return (Nothing, "O exemplo deve ter pelo menos 3 dígitos para fixar os dois primeiros números.")
                End If
                ' Example: "123456789" gives \b12\d{7}\b.
                Return ($"\b{trimmed.Substring(0, 2)}\d{{{trimmed.Length - 2}}}\b", Nothing)

            Case Else
                ' Any unknown mode fixes only the length. Example: "123456789" gives \b\d{9}\b.
                Return ($"\b\d{{{trimmed.Length}}}\b", Nothing)
        End Select
    End Function
End Class
