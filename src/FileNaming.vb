''' <summary>
''' Utilitários puros de nomeação de arquivos e pastas.
''' </summary>
Public NotInheritable Class FileNaming
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Remove caracteres inválidos do nome de ficheiro de forma compatível com qualquer sistema.
    ''' </summary>
    Public Shared Function CleanFileName(fileName As String) As String
        If fileName Is Nothing Then Return "NewFile"

        Dim invalid As Char() = IO.Path.GetInvalidFileNameChars()
        ' Empty entries are dropped, so a run of invalid characters becomes one underscore and
        ' leading or trailing ones vanish, for example "a<>b?" becomes "a_b".
        Dim cleaned As String = String.Join("_",
            fileName.Split(invalid, StringSplitOptions.RemoveEmptyEntries)).TrimEnd("."c)

        ' An empty input, or one made only of invalid characters or dots, falls back to "NewFile".
        Return If(String.IsNullOrWhiteSpace(cleaned), "NewFile", cleaned)
    End Function

    ''' <summary>
    ''' Garante que um caminho termina com o separador de pastas do sistema (backslash no Windows).
    ''' </summary>
    Public Shared Function EnsureTrailingBackslash(path As String) As String
        ' Null and empty paths are returned unchanged, not turned into "\".
        If String.IsNullOrEmpty(path) Then Return path
        If path(path.Length - 1) <> IO.Path.DirectorySeparatorChar Then
            Return path & IO.Path.DirectorySeparatorChar
        End If
        Return path
    End Function

    ''' <summary>
    ''' Diz se dois caminhos nomeiam o mesmo ficheiro (caminhos completos, sem distinguir maiúsculas).
    ''' </summary>
    Public Shared Function IsSameFile(path1 As String, path2 As String) As Boolean
        Return String.Equals(IO.Path.GetFullPath(path1), IO.Path.GetFullPath(path2), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
