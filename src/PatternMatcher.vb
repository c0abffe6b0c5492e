Imports System.Text.RegularExpressions

''' <summary>
''' Utilitários para busca e normalização de padrões em texto.
''' </summary>
Public NotInheritable Class PatternMatcher
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A hyphen is matched only when a digit or whitespace is on both sides, so "AB-12" keeps its
    ''' hyphen.
    ''' </summary>
    Private Shared ReadOnly DashBetweenNumbersOrSpaces As New Regex("(?<=[0-9]|\s)-(?=[0-9]|\s)")

    ''' <summary>
    ''' Encontra matches normalizados de um padrão regex em múltiplos textos.
    ''' </summary>
    Public Shared Function FindNormalizedMatches(pattern As String, ParamArray sources() As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)
        ' The regex is built from the caller's pattern, so an invalid pattern throws here instead
        ' of returning an empty set.
        If String.IsNullOrEmpty(pattern) OrElse sources Is Nothing Then Return result

        Dim regex As New Regex(pattern)
        For Each source In sources
            If source IsNot Nothing Then
                For Each m As Match In regex.Matches(source)
                    ' Normalizing before adding merges matches that differ only in spacing,
                    ' separator or letter case.
                    result.Add(Normalize(m.Value))
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Normaliza um valor: substitui hífens entre dígitos/espaços por barras,
    ''' remove espaços e converte para maiúsculo.
    ''' </summary>
    Public Shared Function Normalize(value As String) As String
        If value Is Nothing Then Return ""
        ' Only plain spaces are removed. Example: "12 - 34a" becomes "12 / 34a", then "12/34A".
        Return DashBetweenNumbersOrSpaces.Replace(value, "/").Replace(" ", "").ToUpper()
    End Function
End Class
