Imports System.ComponentModel
Imports Microsoft.Web.WebView2.Core
Imports System.Web
Imports System.Threading.Tasks
Imports System.Security.Cryptography
Imports Microsoft.Web.WebView2.WinForms

Partial Public Class MainForm
    Inherits Form

    ' Update and installation methods
    Private Async Function DownloadAndInstallUpdateAsync(updateInfo As UpdateInfo) As Task(Of Boolean)
        ' Create and show progress form
        Dim progressForm As New Form With {
            .Text = "A transferir atualização",
            .Width = 350,
            .Height = 100,
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .StartPosition = FormStartPosition.CenterParent,
            .Owner = Me
        }

        ' The progress callback sets Value directly, so reported values must stay within 0–100.
        ' ProgressBar throws ArgumentOutOfRangeException otherwise.
        Dim progressBar As New ProgressBar With {
            .Minimum = 0,
            .Maximum = 100,
            .Width = 300,
            .Height = 20
        }

        progressForm.Controls.Add(progressBar)
        ' Centred on the outer form size, title bar included. For example, x = (350 − 300) \ 2 =
        ' 25 and y = (100 − 20) \ 2 = 40.
        progressBar.Location = New Point((progressForm.Width - progressBar.Width) \ 2,
                                        (progressForm.Height - progressBar.Height) \ 2)
        ' Show is used instead of ShowDialog so the await below runs while the window is up.
        progressForm.Show()

        ' Download and install with progress reporting
        Dim result As Boolean = Await UpdateChecker.DownloadAndInstallUpdateAsync(updateInfo,
                                    Sub(progress) progressBar.Value = progress)

        progressForm.Close()
        If result Then
            ' The downloaded package installs the update; the program closes
            Application.Exit()
            ' Application.Exit does not stop execution here, so the method still returns True to
            ' its caller.
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Async Sub cannot be awaited, so callers cannot observe when posting finishes or whether it
    ''' fails.
    ''' </summary>
    Private Async Sub PostStats()
        ' Post usage statistics
        Await StatsTracker.Instance.PostStatsAsync()
    End Sub

    ' Handles application initialization
    Private Async Function InitializeApplicationAsync() As Task
        ' Post usage statistics on startup
        Await StatsTracker.Instance.PostStatsAsync()

        ' Load stored credentials
        Dim credentials = SecureCredentialsManager.GetCredentials()
        ' ShowDialog blocks until the settings window closes, so the reload reads whatever it
        ' stored. The reloaded values are used as they are, without a second check.
        If String.IsNullOrEmpty(credentials.Item1) Or String.IsNullOrEmpty(credentials.Item2) Then
            ' If no credentials found, open the settings window
            Using settingsForm As New SettingsForm()
                settingsForm.ShowDialog()
            End Using
            ' Reload credentials after settings form closes
            credentials = SecureCredentialsManager.GetCredentials()
        End If
        mainAccountEmail = credentials.Item1
        ' The source must exist before the main tab is added, because WaitForMainAccountLoadAsync
        ' awaits this task. A new source is created on every initialization.
        mainAccountLoadedTcs = New TaskCompletionSource(Of Boolean)()

        ' First, sign in to the main account
        Await AddNewTab(OutlookUrl, mainAccountEmail, True)

        ' Wait for the main account to load completely before adding additional accounts
        Await WaitForMainAccountLoadAsync()

        ' Now add additional accounts
        Await LoadAdditionalAccountsAsync()
    End Function

    ' Waits for the main account to load without blocking the UI
    Private Async Function WaitForMainAccountLoadAsync() As Task
        ' Wait until the main account has been marked as loaded
        Await mainAccountLoadedTcs.Task

        ' Try to find the main WebView2
        Dim mainWebView As WebView2 = TryCast(TabControl.TabPages(0).Controls(0), WebView2)

        If mainWebView IsNot Nothing Then
            ' Check if we're on the login page
            Dim currentUrl As String = mainWebView.CoreWebView2.Source

            ' The main tab is taken to be TabPages(0), so tabs must not be inserted in front of
            ' it. Any URL other than the two prefixes falls through without further waiting.
            If currentUrl.StartsWith("https://sia.mj.pt/") Then
                ' We're on the login page, wait for user to complete login
                Await WaitForLoginCompletionAsync(mainWebView)
            ElseIf currentUrl.StartsWith("https://outlook.cloud.microsoft/mail/") Then
                ' We've successfully logged in
                mainAccountLoadedTcs.TrySetResult(True)
            End If
        End If
    End Function

    ''' <summary>
    ''' Completes on the first NavigationCompleted whose URL no longer starts with the portal
    ''' prefix. Navigations that stay inside the portal keep it waiting.
    ''' </summary>
    Private Async Function WaitForLoginCompletionAsync(webView As WebView2) As Task
        ' Create a task completion source that will complete when we navigate away from login page
        Dim tcs As New TaskCompletionSource(Of Boolean)()

        ' Handle navigation completed
        Dim navHandler As EventHandler(Of CoreWebView2NavigationCompletedEventArgs) = Nothing
        ' The variable is declared as Nothing first so the lambda can refer to itself and detach
        ' after the first qualifying navigation.
        navHandler =
        Sub(sender, e)
            Dim navUrl As String = webView.CoreWebView2.Source
            If Not navUrl.StartsWith("https://sia.mj.pt/") Then
                ' Remove the handler after completion
                RemoveHandler webView.NavigationCompleted, navHandler
                tcs.TrySetResult(True)
            End If
        End Sub

        AddHandler webView.NavigationCompleted, navHandler

        ' Wait for navigation away from login page
        Await tcs.Task
    End Function

    ' Loads the additional accounts
    Private Async Function LoadAdditionalAccountsAsync() As Task
        ' Get additional accounts
        Dim additionalAccounts As List(Of AdditionalAccount) = SecureCredentialsManager.GetAdditionalAccounts()

        ' Tabs open one at a time in list order, each followed by a 2 s pause. For example, three
        ' accounts take at least 6 s plus load time.
        For Each account In additionalAccounts
            ' Skip accounts that should not be opened in a new tab
            If Not account.OpenInNewTab Then Continue For

            ' Construct the URL for the additional account
            Dim accountUrl As String = $"{mainAccountOutlookUrl}{account.Email}/"

            ' Create a new tab for this account
            Await AddNewTab(accountUrl, account.Email, False)

            ' Small delay between tab creations to prevent UI freezing
            Await Task.Delay(2000)
        Next
    End Function

    ' Method to add a new tab with a WebView2 control
    Public Async Function AddNewTab(url As String, displayName As String, isMainAccount As Boolean) As Task
        ' Get the username part of the email for the tab title
        Dim tabTitle As String = displayName
        If displayName.Contains("@") Then
            tabTitle = displayName.Split("@"c)(0)
        End If

        ' Create a new TabPage
        Dim tabPage As New TabPage(tabTitle)

        ' Create a new WebView2 control
        Dim webView As New WebView2

        webView.Dock = DockStyle.Fill

        ' Add the WebView2 to the TabPage
        tabPage.Controls.Add(webView)

        ' Add the TabPage to the TabControl
        TabControl.TabPages.Add(tabPage)

        ' Make the new tab the selected tab
        TabControl.SelectedTab = tabPage

        ' Store the original display name in the settingsAccountTabs dictionary
        ' so it can be properly retrieved when refreshing tabs later
        settingsAccountTabs(TabControl.TabPages.Count - 1) = displayName

        ' Initialize the WebView2 control
        Await InitializeWebViewAsync(webView, url, isMainAccount)
    End Function

    ' Method to initialize a WebView2 control
    Private Async Function InitializeWebViewAsync(webView As WebView2, url As String, isMainAccount As Boolean) As Task
        ' Any failure is shown in a message box and not rethrown, so AddNewTab's caller continues
        ' as if the tab had loaded.
        Try
            ' Ensure CoreWebView2 is initialized before using it
            Await webView.EnsureCoreWebView2Async(Nothing)

            ' Make sure CoreWebView2 is available
            If webView.CoreWebView2 Is Nothing Then
                Throw New InvalidOperationException("CoreWebView2 is not initialized")
            End If

            ' Tag SharePoint tabs with their title
            If TypeOf webView.Parent Is TabPage Then
                Dim tabPage As TabPage = CType(webView.Parent, TabPage)
                ' The Tag is set only for tabs whose title carries this prefix.
                If tabPage.Text.StartsWith("SharePoint:") Then
                    webView.Tag = tabPage.Text
                End If
            End If

            ' Navigate to the URL
            webView.CoreWebView2.Navigate(url)

            ' NavigationCompleted event
            AddHandler webView.NavigationCompleted, AddressOf WebView2_NavigationCompleted

            ' Add event handlers
            AddHandler webView.CoreWebView2.DownloadStarting, AddressOf WebView2_DownloadStarting
            AddHandler webView.CoreWebView2.NewWindowRequested, AddressOf WebView2_NewWindowRequested

            ' Check if we should automatically login
            If isMainAccount Then
                ' Add event handler for main account auto-login
                AddHandler webView.CoreWebView2.NavigationCompleted, AddressOf MainAccount_NavigationCompleted
            Else
                ' Add event handler for additional account auto-login
                AddHandler webView.CoreWebView2.NavigationCompleted, AddressOf AdditionalAccount_NavigationCompleted
            End If
        Catch ex As Exception
            ' Show error message
            MessageBox.Show($"Error initializing WebView2: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Class
