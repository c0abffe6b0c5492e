Imports System.Text
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the table form that is currently open, or Nothing. A TABLE message replaces it, and
    ''' the form's own FormClosed handler sets it back to Nothing.
    ''' </summary>
    Private _custasForm As CustasForm
    ''' <summary>
    ''' Busy flag shared by every path of the message handler. It is set for each message that is
    ''' not a LOG message. It is cleared on empty content, on a message that is not a table, on an
    ''' exception, or when the shown form closes.
    ''' </summary>
    Private _isProcessingCustas As Boolean

    ''' <summary>
    ''' Routes each web message by prefix. "LOG:" is only logged. "TABLE:" opens a CustasForm
    ''' holding the HTML, unless a request is already busy. Anything else is logged and released.
    ''' </summary>
    Private Sub Custas_WebMessageReceived(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        Try
            Dim message As String = e.TryGetWebMessageAsString()

            ' LOG messages are handled before the busy check, so page logging is never skipped. A
            ' null message yields Nothing here, which counts as false, and ends up in the "Not a
            ' table message" branch.
            If message?.StartsWith("LOG:") Then
                ' Drops the 4-character "LOG:" prefix, e.g. "LOG:ready" is logged as "JavaScript:
                ' ready".
                LogCustasMessage($"JavaScript: {message.Substring(4)}")
                Return
            End If

            LogCustasMessage($"Message received: {message}")

            ' The busy flag stays set after a table form is shown and is cleared only when that
            ' form closes, so further TABLE messages are skipped while one is open.
            If _isProcessingCustas Then
                LogCustasMessage("Already processing a request, skipping...")
                Return
            End If

            ' The flag is set before the prefix test, so every branch below must clear it again
            ' unless it ends by showing a form.
            _isProcessingCustas = True

            If message?.StartsWith("TABLE:") Then

                LogCustasMessage("Table message detected")
                ' Strips the 6-character "TABLE:" prefix, e.g. "TABLE:<table>…" becomes
                ' "<table>…".
                Dim htmlContent As String = message.Substring(6)
                LogCustasMessage($"HTML content length: {htmlContent?.Length}")

                ' A message that is exactly "TABLE:" leaves an empty string here and takes this
                ' branch.
                If String.IsNullOrEmpty(htmlContent) Then
                    LogCustasMessage("HTML content was empty")
                    ' No form will be created, so nothing else would clear the flag.
                    _isProcessingCustas = False
                    Return
                End If

                ' Close previous form if it exists
                If _custasForm IsNot Nothing Then
                    LogCustasMessage("Closing existing form")
                    ' Invoke runs synchronously on the form's thread, where forms must be closed
                    ' and created.
                    Invoke(Sub()
                               If Not _custasForm.IsDisposed Then
                                   _custasForm.Close()
                               End If
                               _custasForm.Dispose()
                               _custasForm = Nothing
                           End Sub)
                End If

                LogCustasMessage("Creating new form")
                ' The form is created and wired inside Invoke, so it is owned by the form's thread
                ' rather than by the thread that raised the event.
                Invoke(Sub()
                           _custasForm = New CustasForm(htmlContent)
                           ' This handler is what releases the busy flag once the form has been
                           ' shown.
                           AddHandler _custasForm.FormClosed, Sub(s, args)
                                                                  LogCustasMessage("Form closed")
                                                                  _custasForm = Nothing
                                                                  _isProcessingCustas = False
                                                              End Sub
                           ' Show is non-modal, so Invoke returns at once and the busy flag stays
                           ' set until the user closes this form.
                           _custasForm.Show()
                       End Sub)
            Else
                LogCustasMessage("Not a table message")
                ' Any other text, e.g. "HELLO", is only logged, and the flag is released at once.
                _isProcessingCustas = False
            End If
        Catch ex As Exception
            LogCustasError(ex, "WebMessageReceived Error")
            ' Invoke waits for the modal box to be dismissed, so the flag below is cleared only
            ' after the user closes the error.
            Invoke(Sub() MessageBox.Show($"Erro ao processar mensagem: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error))
            ' Clearing the flag here keeps one failed message from blocking all later ones.
            _isProcessingCustas = False
        End Try
    End Sub

    Private Sub LogCustasMessage(message As String)
        ' Every entry is prefixed, e.g. "Form closed" is written as "Custas: Form closed".
        AppLogger.Info($"Custas: {message}")
    End Sub

    Private Sub LogCustasError(ex As Exception, context As String)
        ' The context is prefixed the same way and passed with the exception, e.g. "Custas:
        ' WebMessageReceived Error".
        AppLogger.Error($"Custas: {context}", ex)
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click

        ' Each click opens a new non-modal instance.
        Dim processingForm As New ProcessingForm()
        processingForm.Show()
    End Sub

#Region "Download Methods"


    ''' <summary>
    ''' BETA: Triggers the "Save As" export for the current tab.
    ''' This is a separate button for testing purposes.
    ''' </summary>
    Private Async Sub BetaExportButton_Click(sender As Object, e As EventArgs) Handles BetaExportButton.Click
        ' Set beta mode flag
        If _isDownloadInProgress Then Return
        ' Both flags are set before the await. This method clears them only on failure, and on
        ' success they stay set here.
        _betaMode = True
        ' While this flag is set, a further click returns at the first line without doing
        ' anything.
        _isDownloadInProgress = True

        Try
            Dim page As TabPage = Me.TabControl.SelectedTab
            ' With no selected tab, or a tab with no controls, nothing is exported and no error is
            ' shown.
            If page IsNot Nothing AndAlso page.Controls.Count > 0 Then
                ' Only the tab's first control is considered. TryCast gives Nothing if it is not a
                ' WebView2.
                Dim webView As WebView2 = TryCast(page.Controls(0), WebView2)

                ' Trigger "Save As"
                Await TriggerSaveAs(webView)
            End If

        Catch ex As Exception
            ' Both flags are reset so that a later click is accepted after a failed export.
            _betaMode = False
            _isDownloadInProgress = False
            MessageBox.Show($"Erro no download (beta): {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' As an Async Sub event handler, Load returns at the first Await, so the form appears while
    ''' the update check runs.
    ''' </summary>
    Private Async Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The update check finishes before the unread-count timer starts.
        Await CheckForUpdatesAsync()

        ' Starts on every path once CheckForUpdatesAsync returns, including after a successful
        ' install, because that method never rethrows.
        unreadCountTimer.Start()

    End Sub

    Private Async Function CheckForUpdatesAsync() As Task
        Try
            ' A result of Nothing is treated as no update available and skips straight to
            ' initialization.
            Dim updateInfo As UpdateInfo = Await UpdateChecker.CheckForUpdateAsync()

            If updateInfo IsNot Nothing Then
                Dim sb As New System.Text.StringBuilder()
                sb.AppendLine($"Está disponível uma nova versão ({updateInfo.Version}). Deseja transferir e instalar?")
                sb.AppendLine()
                sb.AppendLine("Novidades:")
                ' Each changelog entry becomes one bullet line, e.g. two entries give two lines
                ' that start with "• ".
                For Each line In updateInfo.Changelog
                    sb.AppendLine($"• {line}")
                Next

                Dim result = MessageBox.Show(sb.ToString(), "Atualização Disponível", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                If result = DialogResult.Yes Then
                    ' Only a True result skips initialization. A False result falls through to
                    ' InitializeApplicationAsync like a declined update.
                    Dim success = Await DownloadAndInstallUpdateAsync(updateInfo)
                    If success Then
                        ' A successful install returns without running InitializeApplicationAsync.
                        Return
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show($"Erro ao verificar atualizações: {ex.Message}", "Erro de Atualização", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Reached when there is no update, the user declines, the install fails, or the check
        ' throws.
        Await InitializeApplicationAsync()

    End Function

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The components container is disposed only on an explicit Dispose, not from a
            ' finalizer. The base form is disposed in every case through Finally.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.DownloadButton = New System.Windows.Forms.ToolStripButton()
        Me.BetaExportButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseTabButton = New System.Windows.Forms.ToolStripButton()
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton()
        Me.CustasButton = New System.Windows.Forms.ToolStripButton()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        Me.TabControl.Appearance = System.Windows.Forms.TabAppearance.Buttons
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl.Location = New System.Drawing.Point(0, 52)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(7)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1079, 398)
        Me.TabControl.TabIndex = 0
        '
        'ToolStrip
        '
        Me.ToolStrip.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DownloadButton, Me.BetaExportButton, Me.ToolStripButton1, Me.ToolStripButton4, Me.ToolStripSeparator, Me.CloseTabButton, Me.RefreshButton, Me.CustasButton})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1079, 28)
        Me.ToolStrip.TabIndex = 1
        Me.ToolStrip.Text = "ToolStrip"
        '
        'DownloadButton
        '
        Me.DownloadButton.Image = CType(resources.GetObject("DownloadButton.Image"), System.Drawing.Image)
        Me.DownloadButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.Size = New System.Drawing.Size(130, 25)
        Me.DownloadButton.Text = "Exportar Email"
        '
        'BetaExportButton
        '
        Me.BetaExportButton.Name = "BetaExportButton"
        Me.BetaExportButton.Size = New System.Drawing.Size(100, 25)
        Me.BetaExportButton.Text = "Exportar (beta)"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(102, 25)
        Me.ToolStripButton1.Text = "RegistoPD"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(203, 25)
        Me.ToolStripButton4.Text = "Processar Papeis Avulsos"
        '
        'ToolStripSeparator
        '
        Me.ToolStripSeparator.Name = "ToolStripSeparator"
        Me.ToolStripSeparator.Size = New System.Drawing.Size(6, 28)
        '
        'CloseTabButton
        '
        Me.CloseTabButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.CloseTabButton.Image = CType(resources.GetObject("CloseTabButton.Image"), System.Drawing.Image)
        Me.CloseTabButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloseTabButton.Name = "CloseTabButton"
        Me.CloseTabButton.Size = New System.Drawing.Size(152, 25)
        Me.CloseTabButton.Text = "Fechar Separador"
        '
        'RefreshButton
        '
        Me.RefreshButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RefreshButton.Image = CType(resources.GetObject("RefreshButton.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.Size = New System.Drawing.Size(174, 25)
        Me.RefreshButton.Text = "Actualizar Separador"
        '
        'CustasButton
        '
        Me.CustasButton.Image = CType(resources.GetObject("CustasButton.Image"), System.Drawing.Image)
        Me.CustasButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CustasButton.Name = "CustasButton"
        Me.CustasButton.Size = New System.Drawing.Size(76, 25)
        Me.CustasButton.Text = "Custas"
        Me.CustasButton.ToolTipText = "Custas"
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(1079, 24)
        Me.MenuStrip.TabIndex = 2
        Me.MenuStrip.Text = "MenuStrip"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSettings, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(74, 20)
        Me.FileToolStripMenuItem.Text = "&Definições"
        '
        'mnuSettings
        '
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(175, 22)
        Me.mnuSettings.Text = "&Definições Outlook"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.ExitToolStripMenuItem.Text = "&Fechar"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1079, 450)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "MainForm"
        Me.Text = "OJ.Mail"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Designer-created controls. WithEvents is what lets the Handles clauses above, such as
    ''' ToolStripButton4.Click and BetaExportButton.Click, attach to them.
    ''' </summary>
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents BetaExportButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CloseTabButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Unlike the other controls, this button is declared Private, so code outside MainForm cannot
    ''' reach it.
    ''' </summary>
    Private WithEvents CustasButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
End Class
