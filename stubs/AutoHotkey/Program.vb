' Stand-in for AutoHotkey64.exe (AutoHotkey v2): the windows its scripts drive cannot be had here, so it
' runs no script. It writes the files the script's FileAppend lines name, with the script's literal text:
' string literals and variables assigned from them, A_Clipboard as the clipboard holds it; what would be
' read from the driven program's windows is empty. Control flow is not followed.
Imports System.Text
Imports System.Text.RegularExpressions

Module Program
    Private Const Term As String = """[^""]*""|'[^']*'|(?>[A-Za-z_]\w*)"
    Private ReadOnly Vars As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    <STAThread>
    Function Main(args As String()) As Integer
        Try
            Vars("A_Clipboard") = Windows.Forms.Clipboard.GetText()
        Catch
        End Try
        For Each line In File.ReadAllLines(args(0)).Select(Function(l) l.Trim())
            Dim m = Regex.Match(line, "^([A-Za-z_]\w*)\s*:=\s*(.*)$")
            If m.Success Then Vars(m.Groups(1).Value) = Eval(m.Groups(2).Value)
            m = Regex.Match(line, "^FileAppend(?:\s*\((.*)\)|\s+(.*))$")
            If Not m.Success Then Continue For
            Dim parts = Regex.Split(m.Groups(1).Value & m.Groups(2).Value, ",(?=(?:[^""]*""[^""]*"")*[^""]*$)")
            If parts.Length < 2 Then Continue For
            Dim target = Regex.Replace(Eval(parts(1)), "\\+", Path.DirectorySeparatorChar)
            File.AppendAllText(target, Eval(parts(0)), Encoding.GetEncoding(1252))
        Next
        Return 0
    End Function

    ' Literals and variables joined by "." or by spaces; anything else (calls, window reads) is empty.
    Private Function Eval(expr As String) As String
        If Not Regex.IsMatch(expr, $"^\s*(?:{Term})(?:(?:\s*\.\s*|\s*)(?:{Term}))*\s*$") Then Return ""
        Dim sb As New StringBuilder
        For Each t As Match In Regex.Matches(expr, Term)
            Dim v = t.Value
            If v.StartsWith("""") OrElse v.StartsWith("'") Then
                sb.Append(v.Substring(1, v.Length - 2))
            ElseIf Vars.ContainsKey(v) Then
                sb.Append(Vars(v))
            End If
        Next
        Return sb.ToString()
    End Function
End Module
