Imports System.IO

Namespace Código.Logging
    ''' <summary>
    ''' Appends timestamped lines to a daily log file under InstallationManager.LogsPath. Never throws:
    ''' a failed write is dropped, so callers may log from Catch blocks and resolvers.
    ''' </summary>
    Public NotInheritable Class AppLogger
        Private Shared ReadOnly SyncRoot As New Object()

        Private Sub New()
        End Sub

        Public Shared Sub Info(message As String)
            Write("INFO", message, Nothing)
        End Sub

        Public Shared Sub [Error](message As String, Optional ex As Exception = Nothing)
            Write("ERROR", message, ex)
        End Sub

        Private Shared Sub Write(level As String, message As String, ex As Exception)
            Try
                Dim line As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} [{level}] {message}"
                If ex IsNot Nothing Then line &= $"{Environment.NewLine}{ex}"
                SyncLock SyncRoot
                    Directory.CreateDirectory(InstallationManager.LogsPath)
                    File.AppendAllText(Path.Combine(InstallationManager.LogsPath, $"log_{DateTime.Now:yyyyMMdd}.txt"), line & Environment.NewLine)
                End SyncLock
            Catch
            End Try
        End Sub
    End Class
End Namespace
