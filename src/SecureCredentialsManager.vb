Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class SecureCredentialsManager
    Private Shared ReadOnly ConfigPath As String = InstallationManager.ConfigPath
    Private Shared ReadOnly CredentialsFile As String = Path.Combine(ConfigPath, "credentials.bin")
    Private Shared ReadOnly EntropyFile As String = Path.Combine(ConfigPath, "entropy.bin")
    Private Shared ReadOnly AdditionalAccountsFile As String = Path.Combine(ConfigPath, "additional_accounts.bin")
    Private Shared ReadOnly SharePointSitesFile As String = Path.Combine(ConfigPath, "sharepoint_sites.bin")

    Public Shared Sub SaveCredentials(email As String, password As String)
        If Not Directory.Exists(ConfigPath) Then Directory.CreateDirectory(ConfigPath)

        ' Random entropy is made once and then kept: the additional accounts are encrypted with it too
        Dim entropy(15) As Byte
        If File.Exists(EntropyFile) Then
            entropy = File.ReadAllBytes(EntropyFile)
        Else
            Using rng As New RNGCryptoServiceProvider()
                rng.GetBytes(entropy)
            End Using
        End If

        ' Encrypt credentials
        Dim combined = String.Format("{0}|{1}", email, password)
        Dim encrypted = ProtectedData.Protect(Encoding.UTF8.GetBytes(combined), entropy, DataProtectionScope.CurrentUser)

        File.WriteAllBytes(CredentialsFile, encrypted)
        File.WriteAllBytes(EntropyFile, entropy)
    End Sub

    Public Shared Function GetCredentials() As (Email As String, Password As String)
        If Not File.Exists(CredentialsFile) OrElse Not File.Exists(EntropyFile) Then
            Return ("", "")
        End If

        Try
            Dim encrypted = File.ReadAllBytes(CredentialsFile)
            Dim entropy = File.ReadAllBytes(EntropyFile)
            Dim decrypted = ProtectedData.Unprotect(encrypted, entropy, DataProtectionScope.CurrentUser)
            Dim parts = Encoding.UTF8.GetString(decrypted).Split(New Char() {"|"c}, 2)

            If parts.Length = 2 Then Return (parts(0), parts(1))
        Catch ex As Exception
            AppLogger.Error($"Error reading credentials: {ex.Message}", Nothing)
        End Try

        Return ("", "")
    End Function

    Public Shared Sub SaveAdditionalAccounts(accounts As List(Of AdditionalAccount))
        If Not Directory.Exists(ConfigPath) Then Directory.CreateDirectory(ConfigPath)

        ' Ensure entropy file exists
        If Not File.Exists(EntropyFile) Then
            AppLogger.Info("Entropy file not found. Cannot save additional accounts.")
            Return
        End If

        Try
            ' Serialize and encrypt accounts
            Dim serializedAccounts = String.Join("|", accounts.Select(Function(a) $"{a.Email},{a.OpenInNewTab}"))
            Dim plainBytes = Encoding.UTF8.GetBytes(serializedAccounts)

            Dim entropy = File.ReadAllBytes(EntropyFile)
            Dim encrypted = ProtectedData.Protect(plainBytes, entropy, DataProtectionScope.CurrentUser)

            File.WriteAllBytes(AdditionalAccountsFile, encrypted)
        Catch ex As Exception
            AppLogger.Error($"Error saving additional accounts: {ex.Message}", Nothing)
        End Try
    End Sub

    Public Shared Function GetAdditionalAccounts() As List(Of AdditionalAccount)
        If Not File.Exists(AdditionalAccountsFile) OrElse Not File.Exists(EntropyFile) Then
            AppLogger.Info("Additional accounts file or entropy file not found. Returning empty list.")
            Return New List(Of AdditionalAccount)()
        End If

        Try
            ' Decrypt and deserialize accounts
            Dim encrypted = File.ReadAllBytes(AdditionalAccountsFile)
            Dim entropy = File.ReadAllBytes(EntropyFile)
            Dim decrypted = ProtectedData.Unprotect(encrypted, entropy, DataProtectionScope.CurrentUser)

            Dim serializedAccounts = Encoding.UTF8.GetString(decrypted)

            ' Handle empty data
            If String.IsNullOrEmpty(serializedAccounts) Then
                AppLogger.Info("No additional accounts found. Returning empty list.")
                Return New List(Of AdditionalAccount)()
            End If

            ' Deserialize accounts, skipping malformed entries
            Return serializedAccounts.Split("|"c).
                Select(Function(a) As AdditionalAccount?
                           Dim parts = a.Split(","c)

                           ' Validate the parts array
                           If parts.Length = 2 AndAlso Boolean.TryParse(parts(1), Nothing) Then
                               Return New AdditionalAccount(parts(0), Boolean.Parse(parts(1)))
                           Else
                               AppLogger.Info($"Invalid account data: {a}")
                               Return Nothing
                           End If
                       End Function).
                Where(Function(a) a.HasValue).
                Select(Function(a) a.Value).
                ToList()
        Catch ex As Exception
            AppLogger.Error($"Error reading additional accounts: {ex.Message}", Nothing)
            Return New List(Of AdditionalAccount)()
        End Try
    End Function
End Class
