Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports LANNERIO.Mail.SharedMethods
Imports System.Text.Json
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Kernel.Pdf
Imports iText.Layout.Properties
Imports SharpCompress
Imports System.Net.Http

Partial Public Class MainForm
    Inherits Form

    Private Async Sub Custas_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        ' Check if this is a WebView2 sender and the event is from Custas
        If TypeOf sender Is WebView2 Then
            Try
                Dim webView = CType(sender, WebView2)

                ' Add logging for debugging purposes
                LogCustasMessage("Navigation completed, setting up credentials handler")

                ' The current username is your logged-in user (adjust the format if necessary):
                Dim currentWindowsUser As String = String.Format("justica\{0}", System.Environment.UserName)

                ' Retrieve the stored credentials
                Dim credentials = SecureCredentialsManager.GetCredentials()
    
                ' The user name and password are taken once here. A basic-auth challenge from the
                ' Custas site's own host then gets them, with the second item of the stored
                ' credentials as the password; other hosts get the browser's own prompt.
                Dim custasHost As String = New Uri(AppConfig.GetString("custas_url")).Host
                AddHandler webView.CoreWebView2.BasicAuthenticationRequested, _
                    Sub(s, authEvent)
                        If New Uri(authEvent.Uri).Host <> custasHost Then Return
                        ' Use the current Windows user and the retrieved secure password
                        authEvent.Response.UserName = currentWindowsUser
                        authEvent.Response.Password = credentials.Item2
                    End Sub

                webView.CoreWebView2.Settings.IsPasswordAutosaveEnabled = True
                webView.CoreWebView2.Settings.AreDefaultScriptDialogsEnabled = True
                
                ' Now inject the export button script with logging
                LogCustasMessage("Injecting export button script")
                RemoveHandler webView.WebMessageReceived, AddressOf Custas_WebMessageReceived
                AddHandler webView.WebMessageReceived, AddressOf Custas_WebMessageReceived
                ' The handler is attached before the script runs so the LOG messages the script
                ' posts while it is injected are received; taken off first, so a reload leaves one.
                ' Every message starts with LOG: or TABLE:, which is how the handler tells progress
                ' notes from the exported table.
                ' The script checks for an existing exportButton, so running it again on the same
                ' page adds no second button. The first table matching the class, the id or the
                ' first-row text wins, and the page is searched before its iframes. Reading a
                ' frame's document can throw, so each frame is tried on its own and the error is
                ' logged.
                Await webView.CoreWebView2.ExecuteScriptAsync("
                if (!document.getElementById('exportButton')) {
                    window.chrome.webview.postMessage('LOG:Creating export button');
                    var button = document.createElement('button');
                    button.id = 'exportButton';
                    button.innerHTML = 'Exportar Para PDF';
                    button.style.position = 'fixed';
                    button.style.top = '100px';
                    button.style.right = '10px';
                    button.style.zIndex = '9999';
                    button.style.padding = '10px';
                    button.style.backgroundColor = '#007bff';
                    button.style.color = 'white';
                    button.style.border = 'none';
                    button.style.borderRadius = '5px';
                    button.style.cursor = 'pointer';
                    
                    button.addEventListener('mouseover', function() {
                        this.style.backgroundColor = '#0056b3';
                    });
                    
                    button.addEventListener('mouseout', function() {
                        this.style.backgroundColor = '#007bff';
                    });
                    
                    button.onclick = function() {
                        window.chrome.webview.postMessage('LOG:Export button clicked');
                        
                        function findAndExtractTable(doc) {
                            let tables = doc.getElementsByTagName('table');
                            window.chrome.webview.postMessage('LOG:Found tables: ' + tables.length);
                            
                            for(let i = 0; i < tables.length; i++) {
                                let table = tables[i];
                                window.chrome.webview.postMessage('LOG:Checking table ' + (i + 1));
                                
                                if (table.className === 'TabelaMain' || 
                                    table.id === 'tableContent' || 
                                    (table.rows.length > 0 && table.rows[0].textContent.includes('Detalhe do Pedido'))) {
                                    
                                    window.chrome.webview.postMessage('LOG:Found matching table');
                                    return table;
                                }
                            }
                            return null;
                        }

                        let table = findAndExtractTable(document);
                        
                        if (!table) {
                            let frames = document.getElementsByTagName('iframe');
                            for(let i = 0; i < frames.length && !table; i++) {
                                try {
                                    if (frames[i].contentDocument) {
                                        table = findAndExtractTable(frames[i].contentDocument);
                                    }
                                } catch(e) {
                                    window.chrome.webview.postMessage('LOG:Error accessing frame ' + i + ': ' + e.message);
                                }
                            }
                        }

                        if (table) {
                            window.chrome.webview.postMessage('LOG:Found table, preparing to send');
                            try {
                                window.chrome.webview.postMessage('TABLE:' + table.outerHTML);
                                window.chrome.webview.postMessage('LOG:Message sent successfully');
                            } catch(e) {
                                window.chrome.webview.postMessage('LOG:Error sending message: ' + e.message);
                                alert('Erro ao enviar a tabela: ' + e.message);
                            }
                        } else {
                            window.chrome.webview.postMessage('LOG:No table found');
                            alert('Não foi possível encontrar a tabela.');
                        }
                    };
                    
                    document.body.appendChild(button);
                    window.chrome.webview.postMessage('LOG:Export button added');
                }
            ")
                LogCustasMessage("Script injected successfully")
            Catch ex As Exception
                LogCustasError(ex, "Navigation Completed")
                MessageBox.Show("Error injecting export button: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ' Set once the close has sent the final stats and cleaned up.
    Private _closeCleanedUp As Boolean

    Protected Overrides Async Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.WindowsShutDown OrElse _closeCleanedUp Then
            ' On Windows shutdown no stats are sent and no cleanup runs, so shutdown is not held
            ' up. The close that Application.Exit raises after cleanup goes straight on.
            Return
        End If

        Try
            If e.CloseReason = CloseReason.UserClosing Then
                ' The close is cancelled before the first Await, because once the method yields,
                ' the caller has already read e.Cancel. The form is then shut through
                ' Application.Exit after cleanup.
                e.Cancel = True
            End If

            ' Stop the timer before sending final stats
            StatsTracker.Instance.StopTimer()

            ' Create a cancellation token with a timeout
            Using cts As New System.Threading.CancellationTokenSource()
                cts.CancelAfter(5000) ' 5 second timeout

                Try
                    ' Try to send final stats with a timeout
                    Dim statsTask = StatsTracker.Instance.SendFinalStatsAsync()
                    ' WhenAny returns once the stats task ends or five seconds pass, whichever is
                    ' first. It does not rethrow a fault or cancellation from either task, so
                    ' closing goes on at most about five seconds later.
                    Await Task.WhenAny(statsTask, Task.Delay(5000, cts.Token))

                    ' Check the task status
                    If statsTask.IsCompleted Then
                        ' Success or controlled failure
                    End If
                Catch ex As OperationCanceledException
                    ' Timeout occurred, but we'll continue with closing
                End Try
            End Using

            ' Clean up resources
            If unreadCountTimer IsNot Nothing Then
                ' The timer is stopped and unhooked before disposal so no Tick reaches the form
                ' while it closes.
                unreadCountTimer.Stop()
                RemoveHandler unreadCountTimer.Tick, AddressOf UpdateAllTabsUnreadCount
                unreadCountTimer.Dispose()
            End If

            ' Cleanup WebView2 instances
            For Each page As TabPage In TabControl.TabPages
                If page.Controls.Count > 0 AndAlso TypeOf page.Controls(0) Is WebView2 Then
                    ' Only the first control of each tab is checked. Disposing the WebView2
                    ' releases its browser processes before exit.
                    CType(page.Controls(0), WebView2).Dispose()
                End If
            Next
            _closeCleanedUp = True

            ' Explicitly close the application if user chose to close
            If e.CloseReason = CloseReason.UserClosing Then
                ' Only a user close was cancelled above, so only that case needs an explicit exit.
                ' Other close reasons carry on with the normal close.
                Application.Exit()
            End If
        Catch ex As Exception
            ' If anything goes wrong during cleanup, just force the application to exit
            Application.Exit()
        End Try

        MyBase.OnFormClosing(e)
    End Sub

    Private Sub UpdateProgressBar(progress As Integer)
        ' The status form is looked up by the name Form2 among open forms. If it is not open or
        ' has no progressBar1, the call does nothing.
        Dim statusForm As Form = Application.OpenForms.Item("Form2")
        If statusForm IsNot Nothing Then
            Dim statusProgressBar As ProgressBar = DirectCast(statusForm.Controls("progressBar1"), ProgressBar)
            If statusProgressBar Is Nothing Then Exit Sub
            ' Make sure we're on the UI thread of the status form
            If statusForm.InvokeRequired Then
                ' Invoke blocks until the value is set. A value outside the bar's Minimum to
                ' Maximum range throws.
                statusForm.Invoke(New MethodInvoker(Sub() statusProgressBar.Value = progress))
            Else
                statusProgressBar.Value = progress
            End If
        End If
    End Sub

    Private Async Function WaitForNavigationAsync(targetWebView As WebView2) As Task
        Dim navigationCompletedTcs = New TaskCompletionSource(Of Boolean)()
        Dim navigationHandler As EventHandler(Of CoreWebView2NavigationCompletedEventArgs) = Nothing

        ' The variable is declared before the lambda is assigned so the lambda can remove itself.
        navigationHandler = Sub(sender, e)
                                ' Only a navigation that lands on the web mail's mail pages
                                ' completes the task. Other navigations leave it waiting, and
                                ' there is no timeout.
                                If targetWebView.CoreWebView2.Source.StartsWith("https://outlook.office.com/mail/") OrElse targetWebView.CoreWebView2.Source.StartsWith("https://outlook.cloud.microsoft/mail/") Then
                                    ' The handler removes itself after the first match.
                                    ' TrySetResult also tolerates a second completion.
                                    RemoveHandler targetWebView.NavigationCompleted, navigationHandler
                                    navigationCompletedTcs.TrySetResult(True)
                                End If
                            End Sub
        AddHandler targetWebView.NavigationCompleted, navigationHandler

        Await navigationCompletedTcs.Task
    End Function

    Private Sub FileDownloadCompleted(filePath As String)
        ' Wrap everything in a try-catch to catch any errors
        Try
            AppLogger.Info($"File download completed: {filePath}")
            AppLogger.Info($"File exists: {File.Exists(filePath)}")
            
            ' ToLower makes the extension check ignore case, so .EML also counts.
            If Path.GetExtension(filePath).ToLower() = ".eml" Then
                Dim outputFolder = Path.GetDirectoryName(filePath)
                AppLogger.Info($"Processing file: {filePath}")
                AppLogger.Info($"Output folder: {outputFolder}")
                
                If _betaMode Then
                    ' BeginInvoke queues the beta path and returns at once. The other path uses
                    ' Invoke, which holds the calling thread until the search form is shown and
                    ' the message is processed.
                    BeginInvoke(Sub() OpenBetaWithEmail(filePath, outputFolder))
                Else
                    Invoke(Sub()
                        frmPesquisaN.ShowForm()
                        ProcessEmail(filePath, outputFolder, frmPesquisaN.Instance)
                    End Sub)
                End If
            Else
                AppLogger.Info($"File is not an .eml file. Extension: {Path.GetExtension(filePath)}")
                Invoke(Sub() MessageBox.Show($"Download completed: {filePath}", "Download Complete", MessageBoxButtons.OK, MessageBoxIcon.Information))
            End If
        Catch ex As Exception
            AppLogger.Error($"Error in FileDownloadCompleted: {ex.Message}")
            Invoke(Sub() MessageBox.Show($"Error processing download: {ex.Message}{Environment.NewLine}File path: {filePath}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error))
        End Try
    End Sub

    ''' <summary>
    ''' The name match ignores case and the unread count in the title, and only the first matching tab is used.
    ''' </summary>
    Private Sub SelectTabAndSendControlShift9(name As String)
        ' Loop through the TabPages in the TabControl
        Dim tabFound As Boolean = False
        For Each page As TabPage In TabControl.TabPages
            ' Check if the TabPage's text matches the given name
            If TabBaseName(page.Text).Equals(TabBaseName(name), StringComparison.OrdinalIgnoreCase) Then
                AppLogger.Info($"Found matching tab: {page.Text}")
                tabFound = True

                ' Select the matching tab
                TabControl.SelectedTab = page
                AppLogger.Info("Selected the matching tab")

                ' Ensure the form has focus using older .NET methods
                Dim result As Boolean = False
                ' Up to three attempts, 100 ms apart, to bring the window forward. The method
                ' carries on even if all three fail.
                For i = 1 To 3
                    result = ForceWindowToForeground()
                    If result Then
                        AppLogger.Info("Successfully brought window to foreground")
                        Exit For
                    End If
                    Threading.Thread.Sleep(100)
                Next

                If Not result Then
                    AppLogger.Error("Warning: Failed to bring window to foreground")
                    ' Continue anyway, as we can't do more if the window doesn't come to front
                End If

                ' Find the first WebView2 control in the tab and focus it
                Dim webView As WebView2 = TryCast(page.Controls(0), WebView2)
                If webView IsNot Nothing Then
                    ' Focus must be on the web view before Ctrl+Shift+9 is sent, because SendWait
                    ' types into whatever has focus. The 50 ms pause lets focus settle first.
                    webView.Focus()
                    AppLogger.Info("Focused on the WebView2 control")

                    ' Small delay to ensure focus is applied
                    Threading.Thread.Sleep(50)

                    ' Send the shortcut with SendKeys
                    SendKeys.SendWait("^+9")
                    AppLogger.Info("Sent Control+Shift+9 key combination")
                Else
                    AppLogger.Error("Error: WebView2 control not found in the tab")
                    ' The WebView control might be in a different location
                End If

                Exit For
            End If
        Next

        ' Optional: Log an error message if the TabPage was not found
        If Not tabFound Then
            AppLogger.Error($"Error: Tab with name '{name}' not found")
        End If
    End Sub

    Private Sub DIGIFileDownloadCompleted(filePath As String)
        ' Wrap everything in a try-catch to catch any errors
        Try
            AppLogger.Info($"File download completed: {filePath}")
            AppLogger.Info($"File exists: {File.Exists(filePath)}")

            If Path.GetExtension(filePath).ToLower() = ".eml" Then
                Dim outputFolder = Path.GetDirectoryName(filePath)
                AppLogger.Info($"Processing file: {filePath}")
                AppLogger.Info($"Output folder: {outputFolder}")
                Invoke(Sub()
                           ' The message is passed on only while the scanning form is active;
                           ' otherwise it is dropped without notice. The whole file is read into
                           ' memory as text.
                           If frmDigitalizacao.IsActive Then
                               frmDigitalizacao.Instance.DIGIProcessEmailContent(File.ReadAllText(filePath), outputFolder)
                           End If
                       End Sub)
            Else
                AppLogger.Info($"File is not an .eml file. Extension: {Path.GetExtension(filePath)}")
                Invoke(Sub() MessageBox.Show($"Download completed: {filePath}", "Download Complete", MessageBoxButtons.OK, MessageBoxIcon.Information))
            End If
        Catch ex As Exception
            AppLogger.Error($"Error in DIGIFileDownloadCompleted: {ex.Message}")
            Invoke(Sub() MessageBox.Show($"Error processing download: {ex.Message}{Environment.NewLine}File path: {filePath}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error))
        End Try
    End Sub

End Class
