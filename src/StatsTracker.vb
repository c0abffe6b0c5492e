' Counts program runs in persisted user settings and regularly reports them to a remote endpoint
' as AES-encrypted JSON. The shared instance reads unit names and an opt-out flag from AppConfig,
' then starts a timer whose ticks call PostStatsAsync. Callers raise the count through
' IncrementExecuteCount and can call SendFinalStatsAsync before exit. The reported count is
' subtracted only after the server replies with status success, so failed sends leave runs pending
' for the next attempt.
Imports System.IO
Imports System.Net.Http
Imports System.Text.Json
Imports System.Security.Cryptography
Imports System.Text

Public Class StatsTracker
    Private ReadOnly _apiUrl As String = "https://telemetry.example/sts/api/mail_stats.php"
    Private Const API_KEY As String = "YOUR_API_KEY"
    Private Const ENCRYPTION_KEY As String = "YOUR-32-CHARACTER-ENCRYPTION-KEY"
    Private WithEvents statsTimer As New Timer
    ''' <summary>
    ''' Created when the type initializes, so the first use of Instance runs the constructor, which
    ''' reads config and starts the timer.
    ''' </summary>
    Private Shared ReadOnly _instance As New StatsTracker
    Private ReadOnly _configPath As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "config", "config.txt")
    Private _comarca As String = ""
    Private _nucleo As String = ""
    Private _seccao As String = ""
    Private _telemetryEnabled As Boolean = True

    Private Sub New()
        LoadConfig()
        InitializeTimer()
    End Sub

    Private Sub InitializeTimer()
        statsTimer.Interval = 7200000  ' 2 hours in milliseconds
        statsTimer.Start()
    End Sub

    Public Sub StopTimer()
        If statsTimer IsNot Nothing Then
            statsTimer.Stop()
            statsTimer.Dispose()
        End If
    End Sub

    Public Shared ReadOnly Property Instance As StatsTracker
        Get
            Return _instance
        End Get
    End Property

    Public Sub IncrementExecuteCount()
        ' Saving on every run keeps unreported runs across restarts.
        My.Settings.ExecuteCount += 1
        My.Settings.Save()
    End Sub

    Private Sub LoadConfig()
        Try
            Dim config = AppConfig.Load()

            _comarca = If(config.ContainsKey("strHeaderUnidadeComarca"),
                         config("strHeaderUnidadeComarca"),
                         "")
            _nucleo = If(config.ContainsKey("strHeaderUnidadeNucleo"),
                                config("strHeaderUnidadeNucleo"),
                                "")
            _seccao = If(config.ContainsKey("strHeaderUnidadeseccao"),
                        config("strHeaderUnidadeseccao"),
                        "")

            ' A missing or unparsable flag leaves telemetry on: "false" turns it off, while "no"
            ' fails Boolean.TryParse and gives True. If AppConfig.Load throws, every field keeps
            ' its earlier value.
            Dim telemetryStatus = If(config.ContainsKey("telemetry_enabled"),
                                          config("telemetry_enabled"),
                                          "True")
            Dim enabled As Boolean
            _telemetryEnabled = If(Boolean.TryParse(telemetryStatus, enabled), enabled, True)
        Catch ex As Exception
            LogError($"Error loading config: {ex.Message}")
        End Try
    End Sub
  
    Private Sub DeductSentCount(sentCount As Integer)
        ' Runs counted while the post was under way are kept for the next send.
        My.Settings.ExecuteCount -= sentCount
        ' LastSync is set only here, after a confirmed successful post.
        My.Settings.LastSync = DateTime.Now
        My.Settings.Save()
    End Sub
    

    Private Function EncryptData(data As Object) As String
        Try
            ' Serialize data to JSON
            Dim jsonData = JsonSerializer.Serialize(data)

            ' Generate random IV
            Dim iv(15) As Byte
            Using rng As New RNGCryptoServiceProvider()
                rng.GetBytes(iv)
            End Using

            ' Create AES encryption
            Using aesAlg As Aes = Aes.Create()
                ' Aes accepts only 16, 24 or 32 key bytes; any other length throws, which the
                ' catch turns into an empty result and PostStatsAsync turns into False.
                aesAlg.Key = Encoding.UTF8.GetBytes(ENCRYPTION_KEY)
                aesAlg.IV = iv
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7

                ' The output is the 16-byte IV followed by the CBC ciphertext, so the receiver
                ' reads the IV from the first 16 bytes.
                Using ms As New MemoryStream()
                    ' Write IV first
                    ms.Write(iv, 0, iv.Length)

                    Using encryptor As ICryptoTransform = aesAlg.CreateEncryptor()
                        Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                            ' Disposing the writer closes the CryptoStream, which writes the final
                            ' padded block before ToArray runs; MemoryStream still allows ToArray
                            ' once closed.
                            Using writer As New StreamWriter(cs)
                                writer.Write(jsonData)
                            End Using
                        End Using
                    End Using

                    ' Convert to Base64
                    Return Convert.ToBase64String(ms.ToArray())
                End Using
            End Using
        Catch ex As Exception
            LogError($"Encryption error: {ex.Message}")
            Return String.Empty
        End Try
    End Function

    Private Sub LogError(message As String)
        AppLogger.Error($"Estatísticas: {message}", Nothing)
    End Sub


    ''' <summary>
    ''' The Boolean result is dropped here, and failures are already logged inside PostStatsAsync.
    ''' </summary>
    Private Async Sub StatsTimer_Tick(sender As Object, e As EventArgs) Handles statsTimer.Tick
        Await PostStatsAsync()
    End Sub

    Public Async Function PostStatsAsync() As Task(Of Boolean)
        Try
            ' Config is read again on each call, so a changed flag or unit name takes effect
            ' without a restart.
            LoadConfig()

            ' Disabled telemetry and a zero count both count as success, since there is nothing to
            ' send or retry.
            If Not _telemetryEnabled Then
                Return True
            End If

            If My.Settings.ExecuteCount = 0 Then
                Return True
            End If

            ' The count is captured here as a string, and this snapshot is what gets deducted
            ' later. Example: 5 captured, 2 runs during the post, 7 minus 5 leaves 2.
            Dim statsData As New Dictionary(Of String, String) From {
            {"execute_count", My.Settings.ExecuteCount.ToString()},
            {"network_username", Environment.UserName},
            {"comarca", _comarca},
            {"nucleo", _nucleo},
            {"seccao", _seccao},
            {"app_version", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()}
        }

            Dim credentials = SecureCredentialsManager.GetCredentials()
            If Not String.IsNullOrEmpty(credentials.Item1) Then
                statsData.Add("email", credentials.Item1)
            End If

            Dim encryptedData = EncryptData(statsData)
            If String.IsNullOrEmpty(encryptedData) Then
                Return False
            End If

            Using client As New HttpClient()
                client.DefaultRequestHeaders.Add("X-API-Key", API_KEY)
                Dim response = Await client.PostAsync(_apiUrl, New StringContent(encryptedData))

                If response.IsSuccessStatusCode Then
                    Dim jsonResponse = Await response.Content.ReadAsStringAsync()
                    ' A reply that is not a flat JSON object of string values makes Deserialize
                    ' throw, which ends in the catch and returns False.
                    Dim result = JsonSerializer.Deserialize(Of Dictionary(Of String, String))(jsonResponse)
                    If result.ContainsKey("status") AndAlso result("status") = "success" Then
                        ' The sent runs come off the count only after the server replies with status
                        ' success. Any other outcome keeps the count, so it is added to the next send.
                        DeductSentCount(CInt(statsData("execute_count")))
                        Return True
                    End If
                End If
            End Using

            Return False
        Catch ex As Exception
            LogError($"Error posting stats: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors are logged rather than thrown, so shutdown code can await this without handling
    ''' failures.
    ''' </summary>
    Public Async Function SendFinalStatsAsync() As Task
        Try
            If My.Settings.ExecuteCount > 0 Then
                Await PostStatsAsync()
            End If
        Catch ex As Exception
            LogError($"Error sending final stats: {ex.Message}")
        End Try
    End Function
End Class
