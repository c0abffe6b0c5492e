Imports System.IO

''' <summary>
''' The ticked "Tipo Papel" names, one a line in tipopapel_checked.txt in the config folder.
''' </summary>
Public Class TipoPapelConfig
    Private ReadOnly _filePath As String = Path.Combine(InstallationManager.ConfigPath, "tipopapel_checked.txt")

    Public Function LoadCheckedItems() As List(Of String)
        If Not File.Exists(_filePath) Then Return New List(Of String)
        Return File.ReadAllLines(_filePath).Where(Function(l) l.Trim() <> "").ToList()
    End Function

    Public Sub SaveCheckedItems(items As List(Of String))
        Directory.CreateDirectory(InstallationManager.ConfigPath)
        File.WriteAllLines(_filePath, items)
    End Sub
End Class
