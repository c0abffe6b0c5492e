Imports System.Text

''' <summary>
''' Utilitarios para interop com JavaScript/WebView2.
''' </summary>
Public NotInheritable Class JsInterop
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Escapa uma string para uso dentro de literais JavaScript.
    ''' Cobre backslash, aspas simples/duplas, controles de linha/tab/backspace/form feed
    ''' e os sinais &lt; e &gt;.
    ''' </summary>
    Public Shared Function EscapeJsString(value As String) As String
        If String.IsNullOrEmpty(value) Then Return String.Empty

        ' The extra capacity covers a few escape sequences before the builder has to grow.
        Dim sb As New StringBuilder(value.Length + 8)
        For Each c As Char In value
            Select Case c
                Case "\"c : sb.Append("\\")
                Case "'"c : sb.Append("\'")
                Case """"c : sb.Append("\""")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Tab : sb.Append("\t")
                Case ControlChars.Back : sb.Append("\b")
                Case ControlChars.FormFeed : sb.Append("\f")
                ' Angle brackets become hex escapes so that a "</script>" inside the value cannot
                ' end an enclosing script block.
                Case "<"c : sb.Append("\x3C")
                Case ">"c : sb.Append("\x3E")
                Case ChrW(&H2028) : sb.Append("\u2028")
                Case ChrW(&H2029) : sb.Append("\u2029")
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function
End Class
