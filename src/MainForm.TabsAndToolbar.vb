Imports System.IO
Imports System.Text.Json
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Set by the constructor, so it holds the most recently created MainForm for code that has no
    ''' reference to it.
    ''' </summary>
    Public Shared Property Instance As MainForm

    Private mainAccountEmail As String
    ''' <summary>
    ''' Created anew by InitializeApplicationAsync before the main tab is added.
    ''' MainAccount_NavigationCompleted completes it on every main-tab navigation; TrySetResult
    ''' makes every completion after the first a no-op.
    ''' </summary>
    Private mainAccountLoadedTcs As TaskCompletionSource(Of Boolean)
    ' Start address of the main account's web mail; config.txt may point it elsewhere.
    Private ReadOnly OutlookUrl As String = AppConfig.GetString("outlook_url", "https://outlook.office.com/mail/")
    ' Extra (shared) mailboxes open at this address followed by "<email>/".
    Friend mainAccountOutlookUrl As String = "https://outlook.office.com/mail/"
    ' Tab index to the account name the tab was opened with.
    Private ReadOnly settingsAccountTabs As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Cleared when a download leaves the InProgress state.
    ''' </summary>
    Private _betaMode As Boolean
    ''' <summary>
    ''' Guards DownloadButton_Click against overlapping exports. It is cleared when TriggerSaveAs
    ''' throws, or when the started download leaves InProgress.
    ''' </summary>
    Private _isDownloadInProgress As Boolean
    ''' <summary>
    ''' Ticks every 30000 ms, which is 30 s. The constructor attaches UpdateAllTabsUnreadCount to
    ''' it.
    ''' </summary>
    Private ReadOnly unreadCountTimer As New Timer With {.Interval = 30000}
    ' Tab and host pairs where the stored credentials were already submitted once.
    Private ReadOnly autoLoginTried As New HashSet(Of String)

    ''' <summary>
    ''' Finds the first tree item whose title or text begins with Inbox or Caixa de Entrada and
    ''' returns its first run of digits as a string, or '0' when there is none.
    ''' </summary>
    Private Const UnreadCountScript As String =
        "(function(){var t=[...document.querySelectorAll('[role=treeitem]')].find(function(e){return /^(Inbox|Caixa de Entrada)/i.test(e.getAttribute('title')||e.textContent)});" &
        "var m=t&&t.textContent.match(/\d+/);return m?m[0]:'0';})()"
    ''' <summary>
    ''' Returns true only when a button labelled More actions or Mais ações was found and clicked.
    ''' </summary>
    Private Const MoreActionsScript As String =
        "(function(){var b=[...document.querySelectorAll('button[aria-label]')].find(function(e){return /^(More actions|Mais ações)/i.test(e.getAttribute('aria-label'))});" &
        "if(b){b.click();return true;}return false;})()"
    Private Const SaveAsScript As String =
        "(function(){var i=[...document.querySelectorAll('[role=menuitem]')].find(function(e){return /^(Save as|Guardar como)/i.test(e.textContent.trim())});" &
        "if(i){i.click();return true;}return false;})()"
    ''' <summary>
    ''' A function expression, not a call: AutoLogin appends the argument list. The user field is
    ''' filled only when empty, but the password always is. The input event lets the page's scripts
    ''' see the new values. Submit is clicked if either field exists.
    ''' </summary>
    Private Const LoginScript As String =
        "(function(u,p){function set(e,v){e.focus();e.value=v;e.dispatchEvent(new Event('input',{bubbles:true}));}" &
        "var user=document.querySelector('input[type=email],input[name*=user i],input[name*=login i]'),pass=document.querySelector('input[type=password]');" &
        "if(user&&!user.value)set(user,u);if(pass)set(pass,p);var b=document.querySelector('input[type=submit],button[type=submit]');if(b&&(user||pass))b.click();})"

    ''' <summary>
    ''' InitializeComponent must run first, because the designer creates TabControl and the toolbar
    ''' controls used by the handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Instance = Me
        AddHandler unreadCountTimer.Tick, AddressOf UpdateAllTabsUnreadCount
    End Sub

#Region "Tabs"

    ''' <summary>
    ''' Puts each tab's unread count after its account name, e.g. "joao (3)"; no count, no
    ''' brackets.
    ''' </summary>
    Private Async Sub UpdateAllTabsUnreadCount(sender As Object, e As EventArgs)
        ' Any exception stops the update for the remaining tabs and is only logged.
        Try
            ' The snapshot keeps the loop valid if tabs are closed while a script is awaited.
            For Each page As TabPage In TabControl.TabPages.Cast(Of TabPage).ToList()
                Dim name As String = Nothing
                Dim webView = TryCast(page.Controls(0), WebView2)
                ' The index is looked up at this point because closing a tab shifts the tabs after
                ' it.
                If webView?.CoreWebView2 Is Nothing OrElse Not settingsAccountTabs.TryGetValue(TabControl.TabPages.IndexOf(page), name) Then Continue For
                Dim count As Integer
                ' ExecuteScriptAsync returns JSON, so "3" arrives with quotes, e.g. "\"3\"" is
                ' trimmed to 3. If parsing fails, count is 0.
                Integer.TryParse((Await webView.CoreWebView2.ExecuteScriptAsync(UnreadCountScript)).Trim(""""c), count)
                name = name.Split("@"c)(0)
                ' The name comes from settingsAccountTabs, not page.Text, so an old count is never
                ' carried over. Count 3 gives "joao (3)" and 0 gives "joao".
                page.Text = If(count > 0, $"{name} ({count})", name)
            Next
        Catch ex As Exception
            AppLogger.Error("Erro ao actualizar mensagens não lidas", ex)
        End Try
    End Sub

    ''' <summary>A tab title without the unread count that UpdateAllTabsUnreadCount adds.</summary>
    Private Shared Function TabBaseName(title As String) As String
        ' Only a trailing space-bracketed number is removed: "joao (3)" becomes "joao", while
        ' "joao (x)" stays as it is.
        Return System.Text.RegularExpressions.Regex.Replace(title, " \(\d+\)$", "")
    End Function

    Private Sub CloseTabButton_Click(sender As Object, e As EventArgs) Handles CloseTabButton.Click
        Dim index As Integer = TabControl.SelectedIndex
        If index < 0 Then Return
        ' Tab 0 holds the main account, which WaitForMainAccountLoadAsync reads as TabPages(0).
        If index = 0 Then
            MessageBox.Show("O separador da conta principal não pode ser fechado.", "Fechar Separador", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim page As TabPage = TabControl.TabPages(index)
        TabControl.TabPages.RemoveAt(index)
        ' RemoveAt does not dispose the page, so its WebView2 is released here.
        page.Dispose()
        ' The tabs after the closed one move down one place, and so do their names.
        For i = index To TabControl.TabPages.Count - 1
            ' Example: four tabs (keys 0–3), close index 1. Count becomes 3, keys 1 and 2 take the
            ' names of 2 and 3, and key 3 is removed below.
            settingsAccountTabs(i) = settingsAccountTabs(i + 1)
        Next
        settingsAccountTabs.Remove(TabControl.TabPages.Count)
    End Sub

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Dim webView = TryCast(TabControl.SelectedTab?.Controls(0), WebView2)
        ' Reloads by navigating to the current address. When there is no selected tab or the core
        ' is not initialized, nothing happens.
        webView?.CoreWebView2?.Navigate(webView.CoreWebView2.Source)
    End Sub

    Private Sub WebView2_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' Only failed navigations are logged. The sender is the WinForms control because
        ' InitializeWebViewAsync attaches this handler to the control's event.
        If Not e.IsSuccess Then AppLogger.Error($"Falha ao abrir {CType(sender, WebView2).CoreWebView2?.Source}")
    End Sub

    Private Async Sub WebView2_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        ' Handled stops WebView2 from opening its own window. The page opens as a new tab titled
        ' with the target's host name.
        e.Handled = True
        Await AddNewTab(e.Uri, New Uri(e.Uri).Host, False)
    End Sub

    Private Sub MainAccount_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' The sender is a CoreWebView2 because this handler is attached to the core's event.
        AutoLogin(CType(sender, CoreWebView2))
        mainAccountLoadedTcs?.TrySetResult(True)
    End Sub

    Private Sub AdditionalAccount_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        AutoLogin(CType(sender, CoreWebView2))
    End Sub

    ''' <summary>
    ''' On a sign-in page fills in the stored e-mail and password and submits them, once per tab
    ''' and host, so a refused password is not sent again and again.
    ''' </summary>
    Private Async Sub AutoLogin(core As CoreWebView2)
        Try
            Dim host As String = New Uri(core.Source).Host
            ' Only the two sign-in hosts get the stored credentials. Any other page returns here.
            If host <> "sia.mj.pt" AndAlso host <> "login.microsoftonline.com" Then Return
            ' The key pairs the core's hash code with the host. A second attempt on the same pair
            ' is skipped for as long as the program runs.
            If Not autoLoginTried.Add($"{core.GetHashCode()}|{host}") Then Return
            Dim credentials = SecureCredentialsManager.GetCredentials()
            ' JsonSerializer.Serialize turns each value into a quoted, escaped JavaScript string
            ' literal, so quotes or backslashes in the credentials stay inside the arguments.
            Await core.ExecuteScriptAsync($"{LoginScript}({JsonSerializer.Serialize(credentials.Item1)},{JsonSerializer.Serialize(credentials.Item2)})")
        Catch ex As Exception
            AppLogger.Error("Erro no início de sessão automático", ex)
        End Try
    End Sub

    Private Async Sub CustasButton_Click(sender As Object, e As EventArgs) Handles CustasButton.Click
        Dim url As String = AppConfig.GetString("custas_url")
        If url = "" Then
            MessageBox.Show("O endereço das Custas não está definido (custas_url em config.txt).", "Custas", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Await AddNewTab(url, "Custas", False)
        ' AddNewTab selected the new tab and started navigation before returning, so SelectedTab
        ' is taken to be the Custas tab here.
        AddHandler CType(TabControl.SelectedTab.Controls(0), WebView2).NavigationCompleted, AddressOf Custas_NavigationCompleted
    End Sub

#End Region

#Region "Menu and toolbar"

    Private Sub mnuSettings_Click(sender As Object, e As EventArgs) Handles mnuSettings.Click
        Using settingsForm As New SettingsForm()
            ' Passing Me makes the main form the dialog's owner.
            settingsForm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        frmDigitalizacao.ShowForm()
    End Sub

#End Region

#Region "Download Methods"

    Private Async Sub DownloadButton_Click(sender As Object, e As EventArgs) Handles DownloadButton.Click
        If _isDownloadInProgress Then Return
        _isDownloadInProgress = True
        ' On success the flag stays set until WebView2_DownloadStarting's StateChanged handler
        ' clears it.
        Try
            Await TriggerSaveAs(TryCast(TabControl.SelectedTab?.Controls(0), WebView2))
        Catch ex As Exception
            _isDownloadInProgress = False
            MessageBox.Show($"Erro no download: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the web mail to save the open message as .eml ("More actions", then "Save as");
    ''' the file then arrives through WebView2_DownloadStarting.
    ''' </summary>
    Private Async Function TriggerSaveAs(webView As WebView2) As Task
        If webView?.CoreWebView2 Is Nothing Then Throw New InvalidOperationException("O separador não tem nenhuma página aberta.")
        ' ExecuteScriptAsync returns JSON, so a found button gives the text true.
        If Await webView.CoreWebView2.ExecuteScriptAsync(MoreActionsScript) <> "true" Then
            Throw New InvalidOperationException("Abra a mensagem a exportar (botão 'Mais ações' não encontrado).")
        End If
        ' The 500 ms pause lets the menu render before its items are searched.
        Await Task.Delay(500)
        If Await webView.CoreWebView2.ExecuteScriptAsync(SaveAsScript) <> "true" Then
            Throw New InvalidOperationException("Opção 'Guardar como' não encontrada.")
        End If
    End Function

    ''' <summary>
    ''' Every download goes into the export folder; when it completes the file goes to Registo PD
    ''' while that form is active, else to the export.
    ''' </summary>
    Private Sub WebView2_DownloadStarting(sender As Object, e As CoreWebView2DownloadStartingEventArgs)
        ' The folder comes from strHeaderExport in the config, with InstallationManager.TempPath
        ' as the default.
        Dim exportFolder As String = AppConfig.GetString("strHeaderExport", InstallationManager.TempPath)
        Directory.CreateDirectory(exportFolder)
        ' Each message starts from an empty export folder (Registo PD keeps its own folder rules).
        If Not frmDigitalizacao.IsActive Then Array.ForEach(Directory.GetFiles(exportFolder), AddressOf File.Delete)
        ' The file keeps the name WebView2 suggested but is written to the export folder.
        e.ResultFilePath = Path.Combine(exportFolder, Path.GetFileName(e.ResultFilePath))
        Dim operation = e.DownloadOperation
        AddHandler operation.StateChanged,
            Sub(s, args)
                If operation.State = CoreWebView2DownloadState.InProgress Then Return
                ' Only a completed download hands its file on. An interrupted one just resets the
                ' flags. Whether frmDigitalizacao is active is checked now, at completion, and may
                ' differ from the check above at the start.
                If operation.State = CoreWebView2DownloadState.Completed Then
                    If frmDigitalizacao.IsActive Then
                        DIGIFileDownloadCompleted(operation.ResultFilePath)
                    Else
                        FileDownloadCompleted(operation.ResultFilePath)
                    End If
                End If
                _isDownloadInProgress = False
                _betaMode = False
            End Sub
    End Sub

    Private Sub ProcessEmail(emlPath As String, outputFolder As String, form As frmPesquisaN)
        ' MimeKit parses the saved .eml file into a message.
        Dim message = MimeKit.MimeMessage.Load(emlPath)
        Dim processor As New EmailContentProcessor(form)
        processor.ProcessEmailContent(message, outputFolder, emlPath)
    End Sub

    ''' <summary>
    ''' Processes the message like the export form does and opens the beta form with what was
    ''' detected in it.
    ''' </summary>
    Private Sub OpenBetaWithEmail(filePath As String, outputFolder As String)
        Try
            Dim frm = frmPesquisaN.Instance
            ' Detection is reset before processing, so earlier results are not mixed in. After the
            ' values are copied into the beta form, it is reset again.
            frm.ResetDetection()
            ProcessEmail(filePath, outputFolder, frm)
            Dim betaForm As New ExportEmailBetaForm()
            betaForm.PrefillDetection(frm.DetectedNuipc, frm.DetectedRef, frm.DetectedNuipcList, frm.DetectedRefList)
            frm.ResetDetection()
            betaForm.Show()
        Catch ex As Exception
            AppLogger.Error("Erro ao abrir a exportação (beta)", ex)
            MessageBox.Show($"Erro ao processar o email (beta): {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Called off the UI thread: waits, then goes to the tab on the UI thread.</summary>
    Public Sub SendControlShift9ToTabAfterDelay(tabName As String, delayMs As Integer)
        ' Sleep blocks the calling thread, hence the requirement to call this off the UI thread.
        ' Invoke then runs the tab switch on the UI thread and waits for it.
        Threading.Thread.Sleep(delayMs)
        Invoke(Sub() SelectTabAndSendControlShift9(tabName))
    End Sub

    Private Function ForceWindowToForeground() As Boolean
        ' A minimized form is restored first; activating it alone would leave it minimized.
        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
        Show()
        BringToFront()
        Activate()
        ' Reports whether activation actually took effect: the form is active or one of its
        ' controls has focus.
        Return Form.ActiveForm Is Me OrElse ContainsFocus
    End Function

#End Region

End Class
