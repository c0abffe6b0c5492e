' Sets up the application's working folders beside the running assembly, fills them with bundled
' files, and carries settings over from an older per-user location. CreateDirectories makes the
' qpdf, config, temp and updates folders plus a fixed folder on drive C. MigrateOldConfig copies
' old settings into config only while config.txt is absent, then repoints three path keys.
' CopyResourceFiles refreshes qpdf binaries and rule files from bin\Resources when the bundled
' copy is newer. Each public entry catches its own exceptions and logs them, so callers never see
' a failure, and the migration and copy writes only land if CreateDirectories has already made the
' target folders.
Imports System.IO

Public Class InstallationManager
    Public Const HabilusMailPath As String = "C:\_HabilusMail"

    ''' <summary>
    ''' Old file names looked up in the older shared config folder and imported one by one alongside
    ''' the contents of OldConfigPath.
    ''' </summary>
    Private Shared ReadOnly OldCustasFiles As String() = {
        "apresentantes.txt",
        "lastused_apresentante.txt",
        "backup_directory.txt"
    }

    ''' <summary>
    ''' Every new path hangs off the executing assembly's folder, not the working directory, so the
    ''' paths don't move when the process starts from elsewhere.
    ''' </summary>
    Private Shared ReadOnly Property AppBasePath As String
        Get
            Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        End Get
    End Property

    Public Shared ReadOnly Property QpdfPath As String
        Get
            Return Path.Combine(AppBasePath, "qpdf")
        End Get
    End Property

    Public Shared ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(AppBasePath, "config")
        End Get
    End Property

    Public Shared ReadOnly Property TempPath As String
        Get
            Return Path.Combine(AppBasePath, "temp")
        End Get
    End Property

    Public Shared ReadOnly Property LogsPath As String
        Get
            Return Path.Combine(AppBasePath, "logs")
        End Get
    End Property

    Public Shared ReadOnly Property UpdatesPath As String
        Get
            Return Path.Combine(AppBasePath, "updates")
        End Get
    End Property

    Public Shared ReadOnly Property ResourcesPath As String
        Get
            Return Path.Combine(AppBasePath, "bin", "Resources")
        End Get
    End Property

    ''' <summary>
    ''' Legacy location under the user's Documents folder (SpecialFolder.Personal).
    ''' </summary>
    Private Shared ReadOnly Property OldBasePath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "OJTools", "ExportarEmails")
        End Get
    End Property

    Private Shared ReadOnly Property OldConfigPath As String
        Get
            Return Path.Combine(OldBasePath, "config")
        End Get
    End Property

    Private Shared ReadOnly Property OldCustasConfigPath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "OJTools", "Config")
        End Get
    End Property

    Private Shared Function GetDirectories() As String()
        ' LogsPath and ResourcesPath are not in this list, so CreateDirectories does not create
        ' them.
        Return {QpdfPath, ConfigPath, TempPath, UpdatesPath}
    End Function

    Public Shared Sub CreateDirectories()
        Try
            For Each dirPath In GetDirectories()
                If Not Directory.Exists(dirPath) Then
                    Directory.CreateDirectory(dirPath)
                End If
            Next

            If Not Directory.Exists(HabilusMailPath) Then
                Directory.CreateDirectory(HabilusMailPath)
            End If
        Catch ex As Exception
            LogError($"Error creating directories: {ex.Message}")
        End Try
    End Sub

    Public Shared Sub MigrateOldConfig()
        Try
            Dim newConfigFile As String = Path.Combine(ConfigPath, "config.txt")
            ' An existing config.txt means settings are already in place, so old files are never
            ' layered over a live configuration on later runs.
            If File.Exists(newConfigFile) Then Return

            If Directory.Exists(OldConfigPath) Then
                Dim files = Directory.GetFiles(OldConfigPath)
                For Each oldFile In files
                    ' The OldConfigPath folder is imported before OldCustasFiles, and
                    ' ImportIfMissing never overwrites. If the same name exists in both old
                    ' folders, the OldConfigPath copy is kept.
                    ImportIfMissing(oldFile)
                Next
            End If

            For Each fileName In OldCustasFiles
                ImportIfMissing(Path.Combine(OldCustasConfigPath, fileName))
            Next

            ' Only reached with a config.txt present if one was imported from the old folder just
            ' above.
            If File.Exists(newConfigFile) Then
                RewriteConfigPaths(newConfigFile)
            End If
        Catch ex As Exception
            LogError($"Error migrating old config: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file into the config folder under the same name. A missing source is skipped
    ''' silently, and an existing target is left as is.
    ''' </summary>
    Private Shared Sub ImportIfMissing(sourceFile As String)
        If Not File.Exists(sourceFile) Then Return

        Dim targetFile As String = Path.Combine(ConfigPath, Path.GetFileName(sourceFile))
        If Not File.Exists(targetFile) Then
            File.Copy(sourceFile, targetFile)
        End If
    End Sub

    Private Shared Sub RewriteConfigPaths(configFile As String)
        Dim lines As String() = File.ReadAllLines(configFile)

        For i As Integer = 0 To lines.Length - 1
            ' Splits at the first '='. For example, "strHeaderQpdf=D:\old\qpdf\" gives the key
            ' "strHeaderQpdf", and its value becomes the app's qpdf folder with a trailing
            ' separator. Lines without '=' and unlisted keys are kept verbatim, and the key is not
            ' trimmed, so " strHeaderQpdf" would not match.
            Dim equalsIndex As Integer = lines(i).IndexOf("="c)
            If equalsIndex >= 0 Then
                Dim key As String = lines(i).Substring(0, equalsIndex)

                Select Case key
                    Case "strHeaderExport"
                        lines(i) = $"{key}={WithTrailingSlash(TempPath)}"
                    Case "strHeaderLog"
                        lines(i) = $"{key}={WithTrailingSlash(ConfigPath)}"
                    Case "strHeaderQpdf"
                        lines(i) = $"{key}={WithTrailingSlash(QpdfPath)}"
                End Select
            End If
        Next

        ' The whole file is written back even when no key matched.
        File.WriteAllLines(configFile, lines)
    End Sub

    Private Shared Function WithTrailingSlash(path As String) As String
        ' "C:\App\temp" becomes "C:\App\temp\" (the platform's separator). An empty path or one
        ' already ending in it is returned unchanged.
        Return FileNaming.EnsureTrailingBackslash(path)
    End Function

    Public Shared Sub CopyResourceFiles()
        Try
            CopyFilesToDirectory(GetQpdfFiles(), ResourcesPath, QpdfPath)
            CopyFilesToDirectory(GetConfigFiles(), ResourcesPath, ConfigPath)
        Catch ex As Exception
            LogError($"Error copying files: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' A file is copied when the target is missing or the source's last write time is strictly
    ''' later. For example, a source at 10:05 and a target at 10:00 is copied, while equal times are
    ''' skipped. The per-file Try lets one locked or failing file be logged without stopping the
    ''' rest.
    ''' </summary>
    Private Shared Sub CopyFilesToDirectory(files() As String, sourceDir As String, targetDir As String)
        For Each fileName In files
            Dim sourcePath As String = Path.Combine(sourceDir, fileName)
            Dim targetPath As String = Path.Combine(targetDir, fileName)

            Try
                If File.Exists(sourcePath) Then
                    Dim shouldCopy As Boolean = True
                    If File.Exists(targetPath) Then
                        Dim sourceModified = File.GetLastWriteTime(sourcePath)
                        Dim targetModified = File.GetLastWriteTime(targetPath)
                        shouldCopy = sourceModified > targetModified
                    End If

                    If shouldCopy Then
                        File.Copy(sourcePath, targetPath, True)
                    End If
                End If
            Catch ex As Exception
                LogError($"Error copying file {fileName}: {ex.Message}")
            End Try
        Next
    End Sub

    Private Shared Sub LogError(message As String)
        ' Every message gets the "Instalação: " prefix and is passed to the logger with no
        ' exception object.
        AppLogger.Error($"Instalação: {message}", Nothing)
    End Sub

    Private Shared Function GetQpdfFiles() As String()
        ' The qpdf executable, its helper tools and the runtime DLLs it loads, all copied flat
        ' into the qpdf folder.
        Return {
            "zlib-flate.exe",
            "concrt140.dll",
            "fix-qdf.exe",
            "msvcp140.dll",
            "msvcp140_1.dll",
            "msvcp140_2.dll",
            "msvcp140_atomic_wait.dll",
            "msvcp140_codecvt_ids.dll",
            "qpdf.exe",
            "qpdf29.dll",
            "vcruntime140.dll",
            "vcruntime140_1.dll"
        }
    End Function

    Private Shared Function GetConfigFiles() As String()
        ' Text files copied from Resources into the config folder under the same newer-wins rule
        ' as the qpdf files.
        Return {
            "regex_nuipc.txt",
            "regex_ref.txt",
            "f7alertas.txt"
        }
    End Function

End Class
