Imports System.IO
Imports System.Net
Imports System.Text.Json

''' <summary>
''' A newer version as the update description at config.txt's update_url gives it, e.g.
''' {"Version": "1.2.0", "DownloadUrl": "LANNERIOMail-1.2.0.exe", "Changelog": ["..."]}.
''' </summary>
Public Class UpdateInfo
    Public Property Version As String
    Public Property DownloadUrl As String
    Public Property Changelog As New List(Of String)
End Class

Public Class UpdateChecker

    ''' <summary>Nothing when no address is set or the described version is not newer.</summary>
    Public Shared Async Function CheckForUpdateAsync() As Task(Of UpdateInfo)
        Dim feedUrl As String = AppConfig.GetString("update_url")
        If feedUrl = "" Then Return Nothing
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Dim info = JsonSerializer.Deserialize(Of UpdateInfo)(Await client.DownloadStringTaskAsync(feedUrl),
                                                                 New JsonSerializerOptions With {.PropertyNameCaseInsensitive = True})
            If New Version(info.Version) <= Reflection.Assembly.GetExecutingAssembly().GetName().Version Then Return Nothing
            ' A package address may be given relative to the description's.
            info.DownloadUrl = New Uri(New Uri(feedUrl), info.DownloadUrl).AbsoluteUri
            Return info
        End Using
    End Function

    ''' <summary>
    ''' Downloads the package into the updates folder, reporting 0-100 on the caller's thread,
    ''' and starts it; the package takes over the installation.
    ''' </summary>
    Public Shared Async Function DownloadAndInstallUpdateAsync(info As UpdateInfo, progress As Action(Of Integer)) As Task(Of Boolean)
        Try
            Directory.CreateDirectory(InstallationManager.UpdatesPath)
            Dim target As String = Path.Combine(InstallationManager.UpdatesPath, Path.GetFileName(New Uri(info.DownloadUrl).LocalPath))
            progress(0)
            Using client As New WebClient()
                AddHandler client.DownloadProgressChanged, Sub(s, e) progress(e.ProgressPercentage)
                Await client.DownloadFileTaskAsync(info.DownloadUrl, target)
            End Using
            progress(100)
            Process.Start(target)
            Return True
        Catch ex As Exception
            AppLogger.Error("Erro ao transferir ou instalar a atualização", ex)
            MessageBox.Show($"Erro ao instalar a atualização: {ex.Message}", "Erro de Atualização", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Class
