Imports System.IO

''' <summary>
''' Reads flat "key=value" lines from "config.txt" in the configuration folder.
''' Blank lines and lines starting with "#" or ";" are ignored.
''' </summary>
Public NotInheritable Class AppConfig
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property ConfigFilePath As String
        Get
            Return Path.Combine(InstallationManager.ConfigPath, "config.txt")
        End Get
    End Property

    ''' <summary>
    ''' Reads the file again on every call, so edits apply without a restart. Any read failure
    ''' is logged and yields an empty, case-insensitive dictionary rather than an exception.
    ''' </summary>
    Public Shared Function Load() As Dictionary(Of String, String)
        Try
            If Not File.Exists(ConfigFilePath) Then Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Return Parse(File.ReadAllLines(ConfigFilePath))
        Catch ex As Exception
            AppLogger.Error("AppConfig.Load failed", ex)
            Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End Try
    End Function

    Public Shared Function Parse(lines As IEnumerable(Of String)) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If lines Is Nothing Then Return dict

        For Each rawLine As String In lines
            If rawLine Is Nothing Then Continue For

            Dim trimmed As String = rawLine.Trim()
            If trimmed.Length = 0 OrElse trimmed.StartsWith("#") OrElse trimmed.StartsWith(";") Then
                Continue For
            End If

            ' Splits at the first "=", so values may contain "=": "url = a=b" gives key "url"
            ' and value "a=b". A line without "=" is skipped.
            Dim idx As Integer = trimmed.IndexOf("="c)
            If idx < 0 Then Continue For

            Dim key As String = trimmed.Substring(0, idx).Trim()
            Dim val As String = trimmed.Substring(idx + 1).Trim()
            ' An empty key is dropped, an empty value is kept, and a repeated key keeps its
            ' last value.
            If key.Length > 0 Then dict(key) = val
        Next

        Return dict
    End Function

    ''' <summary>
    ''' Returns the value for <paramref name="key"/> when present, or
    ''' <paramref name="fallback"/> otherwise.
    ''' </summary>
    Public Shared Function GetString(key As String, Optional fallback As String = "") As String
        Dim cfg = Load()
        Dim v As String = Nothing
        If Not cfg.TryGetValue(key, v) Then Return fallback
        Return v
    End Function

    ''' <summary>
    ''' Parsed boolean value using <see cref="Boolean.TryParse"/>; missing or
    ''' unrecognised input falls back to <paramref name="fallback"/>.
    ''' </summary>
    Public Shared Function GetBool(key As String, Optional fallback As Boolean = False) As Boolean
        ' Nothing as fallback tells a missing key apart from an empty value. TryParse accepts
        ' only "true" or "false" in any letter case, so "1" or "yes" return the fallback.
        Dim s As String = GetString(key, Nothing)
        If s Is Nothing Then Return fallback
        Dim v As Boolean
        If Boolean.TryParse(s, v) Then Return v
        Return fallback
    End Function

End Class
