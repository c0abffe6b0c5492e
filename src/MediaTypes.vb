''' <summary>
''' Tells whether a file path names audio or video by its extension, looked up case-insensitively in
''' a fixed set.
''' </summary>
Public NotInheritable Class MediaTypes
    Private Sub New()
    End Sub

    Public Shared ReadOnly AudioVideoExtensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        ".mp4", ".mkv", ".flv", ".avi", ".wmv", ".mp3", ".wav", ".flac", ".aac", ".ogg",
        ".mov", ".m4v", ".3gp", ".webm", ".mpeg", ".mpg", ".vob", ".ogv", ".rm", ".rmvb",
        ".asf", ".ts", ".divx", ".dat", ".swf", ".mts", ".m2ts", ".dv", ".wma", ".m4a",
        ".alac", ".aiff", ".dsd", ".mid", ".midi", ".ra", ".ape", ".opus", ".amr", ".ac3",
        ".au", ".mp2", ".pcm"
    }

    Public Shared Function IsAudioVideo(filePath As String) As Boolean
        If String.IsNullOrEmpty(filePath) Then Return False
        ' GetExtension keeps the dot and only the last suffix, so "a.MP3" matches and "clip" gives
        ' empty, returning False.
        Return AudioVideoExtensions.Contains(IO.Path.GetExtension(filePath))
    End Function
End Class
