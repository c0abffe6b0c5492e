' Implements IExportUi on the form, so export code reads its paths, merge flag and detection
' results straight from form controls, and calls back for PDF detection, password prompts and
' progress display. Calls that may come from a worker thread are moved to the UI thread with
' Invoke. Load checks and starts the AutoHotkey files first, then restores the saved option,
' output tree and digi list from files. Every header checkbox or textbox change replaces the
' shared fileProcessor, so later calls use an instance built after the last change. The rest
' handles the digi list, reference patterns and clipboard reads.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports Microsoft.Web.WebView2.Core

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form
    Implements IExportUi

#Region "Fields"

#End Region

#Region "Controls"

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Steps run in a fixed order. The AutoHotkey checks come first, and each failure shows a
    ''' message, closes the form and returns before any other setup. Any exception in the later
    ''' steps is sorted by the Catch blocks below: an access error, then an I/O error, then anything
    ''' else. Each one is shown, logged and closes the form. Because a Catch matches in order, the
    ''' general Exception handler must stay last or it would hide the specific messages.
    ''' </summary>
    Private Sub FrmPesquisaN_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Critical file verification
            Dim missingFiles = AhkScripts.VerifyRequiredFiles()
            ' VerifyRequiredFiles returns an empty or null string when nothing is missing. Any
            ' other text is shown to the user as the list of problems.
            If Not String.IsNullOrEmpty(missingFiles) Then
                MessageBox.Show(
                    $"{missingFiles}" & vbCrLf & vbCrLf &
                    "Please ensure AutoHotkey64.exe and required libraries are in the Resources folder.",
                    "Missing Required Files",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
                Me.Close()
                Return
            End If

            ' Initialize AutoHotkey environment
            If Not AhkScripts.Initialize() Then
                MessageBox.Show(
                    "Failed to initialize AutoHotkey environment." & vbCrLf &
                    "Please check if AutoHotkey64.exe and required libraries are accessible.",
                    "Initialization Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
                Me.Close()
                Return
            End If

            ' Initialize paper type and reference detection components
            InitializeTipoPapelComponents()
            InitializeRefDetection()

            ' Load saved selection with validation
            Dim configPath As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config")
            Dim selectedOptionPath As String = Path.Combine(configPath, "SelectedOption.txt")

            ' Ensure config directory and file exist
            If Not File.Exists(selectedOptionPath) Then
                ' The folder is created before the write, because File.WriteAllText does not
                ' create missing folders.
                Directory.CreateDirectory(configPath)
                File.WriteAllText(selectedOptionPath, "DontPrint")
            End If

            ' Read and validate option
            Dim selectedOption As String = File.ReadAllText(selectedOptionPath)
            ' The match is exact and case-sensitive. File text such as "Email" followed by a
            ' newline, or "email", matches no Case and falls through to DontPrint.
            Select Case selectedOption
                Case "Print"
                    rdoPrint.Checked = True
                Case "Email"
                    rdoEmail.Checked = True
                Case "Email1"
                    rdoEmail1.Checked = True
                Case "DontPrint"
                    rdoDontPrint.Checked = True
                Case "Digitalizacao"
                    rdoDigitalizacao.Checked = True
                Case Else
                    ' Default to DontPrint if invalid option
                    rdoDontPrint.Checked = True
            End Select
            ' Called after the radio state is set, so the colours reflect the restored choice.
            UpdateRadioButtonColors()

            ' Set version label text
            Dim appVersion As Version = Assembly.GetExecutingAssembly().GetName().Version
            Label17.Text = "V." & appVersion.ToString()

            ' Load and expand folder structure
            Dim rootOutputFolder As String = txtStrHeaderOutput.Text
            ' The tree is built only when the output textbox already holds an existing folder at
            ' load time. The root node text is that full path.
            If Directory.Exists(rootOutputFolder) Then
                Dim rootNode As New TreeNode(rootOutputFolder)
                FolderTreeView.Nodes.Add(rootNode)
                PopulateTreeViewWithFiles(rootOutputFolder, rootNode)
                FolderTreeView.ExpandAll()
            End If

            LoadDigiConfig()

            ' Initialize core folder structure
            Dim directories As String() = {
                InstallationManager.TempPath,
                InstallationManager.ConfigPath,
                InstallationManager.QpdfPath
            }

            ' Creates each core folder that does not exist yet. CreateDirectory also builds any
            ' missing parent folders.
            For Each dir As String In directories
                If Not Directory.Exists(dir) Then
                    Directory.CreateDirectory(dir)
                End If
            Next

        Catch ex As UnauthorizedAccessException
            MessageBox.Show(
                "Access denied to required folders. Please run the application with appropriate permissions." & vbCrLf & vbCrLf &
                ex.Message,
                "Access Error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            LogError($"Access denied error during form load: {ex.Message}")
            Me.Close()
        Catch ex As IOException
            MessageBox.Show(
                "Error accessing required files or folders." & vbCrLf & vbCrLf &
                ex.Message,
                "File Access Error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            LogError($"IO error during form load: {ex.Message}")
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(
                $"An unexpected error occurred while loading the form: {ex.Message}",
                "Error",
                MessageBoxButtons.OK,
                MessageBoxIcon.Error)
            LogError($"Unexpected error during form load: {ex.Message}")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to whichever FileProcessor instance UpdateHeaderInfo created last.
    ''' </summary>
    Private Sub SaveAndMergeEmails()
        ' fileProcessor is assigned in the constructor and again in UpdateHeaderInfo on each
        ' header change.
        fileProcessor.SaveAndMergeEmails()
    End Sub

    Private Sub FrmPesquisaN_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Any exception while saving is logged and swallowed, so a failed save never cancels
            ' the form closing.
            SaveCheckedState()
        Catch ex As Exception
            LogError(ex.ToString())
        End Try
    End Sub

#End Region

#Region "Detection Functions"

    ''' <summary>
    ''' Each call builds a new HeaderInfo from the form's current state, rather than returning a
    ''' cached object.
    ''' </summary>
    Private Function IExportUi_CreateHeaderInfo() As HeaderInfo Implements IExportUi.CreateHeaderInfo
        Return New HeaderInfo(Me)
    End Function

    ''' <summary>
    ''' Same construction as IExportUi_CreateHeaderInfo, exposed publicly for callers that do not
    ''' use the interface.
    ''' </summary>
    Public Function GetCurrentHeaderInfo() As HeaderInfo
        Return New HeaderInfo(Me)
    End Function

#Region "Export functions"

    ''' <summary>
    ''' These properties read control values at the moment of the call and are not marshalled, so
    ''' callers get whatever the controls hold then.
    ''' </summary>
    Public ReadOnly Property ExportPath As String Implements IExportUi.ExportPath
        Get
            Return txtStrHeaderExport.Text
        End Get
    End Property

    Public ReadOnly Property OutputPath As String Implements IExportUi.OutputPath
        Get
            Return txtStrHeaderOutput.Text
        End Get
    End Property

    Public ReadOnly Property QpdfPath As String Implements IExportUi.QpdfPath
        Get
            Return txtStrHeaderQpdf.Text
        End Get
    End Property

    Public Overloads ReadOnly Property SkipMerge As Boolean Implements IExportUi.SkipMerge
        Get
            Return chkSkipMergePDF.Checked
        End Get
    End Property

    ''' <summary>
    ''' Holds the first detected value, upper-cased, after DetectFromPdf runs. It is empty after
    ''' ResetDetection.
    ''' </summary>
    Public ReadOnly Property DetectedNuipc As String Implements IExportUi.DetectedNuipc
        Get
            Return txtResultDetails.Text
        End Get
    End Property

    Public ReadOnly Property DetectedRef As String Implements IExportUi.DetectedRef
        Get
            Return txtResultDetailsRef.Text
        End Get
    End Property

#End Region

#Region "Detected All"

    ''' <summary>
    ''' Returns a new array copied from the list at call time. Later changes to the list do not
    ''' affect an array already returned.
    ''' </summary>
    Public ReadOnly Property DetectedNuipcList As String() Implements IExportUi.DetectedNuipcList
        Get
            Return lstResults.Items.Cast(Of Object).
                       Select(Function(i) i.ToString()).
                       ToArray()
        End Get
    End Property

    Public ReadOnly Property DetectedRefList As String() Implements IExportUi.DetectedRefList
        Get
            Return lstResultsRef.Items.Cast(Of Object).
                       Select(Function(i) i.ToString()).
                       ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Clearing txtResultDetails fires its TextChanged handler when the box had text, which also
    ''' rebuilds fileProcessor.
    ''' </summary>
    Public Sub ResetDetection() Implements IExportUi.ResetDetection
        lstResults.Items.Clear()
        lstResultsRef.Items.Clear()
        txtResultDetailsRef.Clear()
        txtResultDetails.Clear()
    End Sub

    ''' <summary>
    ''' Clears old results, extracts the PDF text, then runs every line of regex_nuipc.txt followed
    ''' by every line of regex_ref.txt through EmailContentProcessor.SearchPattern. That method
    ''' fills lstResults and lstResultsRef. The first entry of each list, upper-cased, becomes the
    ''' single detected value, and both are returned as a tuple. File.ReadAllLines throws if either
    ''' pattern file is missing, and this method does not catch it.
    ''' </summary>
    Public Function DetectFromPdf(destFilePath As String) As (String, String) Implements IExportUi.DetectFromPdf
        ResetDetection()

        Dim emailContent As String = PDFProcessor.ExtractTextFromPDF(destFilePath)
        Dim patterns As String() = File.ReadAllLines(Path.Combine(InstallationManager.ConfigPath, "regex_nuipc.txt"))
        Dim patternsRef As String() = File.ReadAllLines(Path.Combine(InstallationManager.ConfigPath, "regex_ref.txt"))

        Dim processor As New EmailContentProcessor(Me)


        ' Both pattern sets go through the same loop. patternsRef is also passed on each call, so
        ' SearchPattern can tell which set a pattern came from.
        For Each pattern As String In patterns.Concat(patternsRef)
            processor.SearchPattern(pattern, Path.GetFileName(destFilePath), emailContent, Me, patternsRef, True)
        Next

        If lstResultsRef.Items.Count > 0 Then
            ' Only index 0 is used. For example, if the list holds "ab12" and "cd34", the detail
            ' box gets "AB12" and the second value is ignored.
            txtResultDetailsRef.Text = lstResultsRef.Items(0).ToString.ToUpper
        End If
        If lstResults.Items.Count > 0 Then
            ' Setting this text fires txtResultDetails_TextChanged, so fileProcessor is rebuilt
            ' after the detected value is known.
            txtResultDetails.Text = lstResults.Items(0).ToString.ToUpper
        End If

        Return (txtResultDetails.Text, txtResultDetailsRef.Text)
    End Function

    ''' <summary>
    ''' On a non-UI thread, the call re-enters itself through Invoke and blocks until the dialog
    ''' closes on the UI thread. A cancelled or closed dialog returns String.Empty, so callers
    ''' cannot tell a cancel from an empty password.
    ''' </summary>
    Public Function PromptPassword(pdfFilePath As String) As String Implements IExportUi.PromptPassword
        If InvokeRequired Then
            Return DirectCast(Invoke(New Func(Of String)(Function() PromptPassword(pdfFilePath))), String)
        Else
            Using passwordForm As New PasswordPromptForm(pdfFilePath)
                If passwordForm.ShowDialog() = DialogResult.OK Then
                    Return passwordForm.Password
                Else
                    Return String.Empty
                End If
            End Using
        End If
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Replaces the shared fileProcessor with one built from the form. Every handler below calls
    ''' it, so any header edit takes effect for the next file operation.
    ''' </summary>
    Private Sub UpdateHeaderInfo()
        fileProcessor = New FileProcessor(Me)
    End Sub

    Private Sub chkEnableHeader_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableHeader.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUnidadeComarca_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeComarca.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUnidadeNucleo_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeNucleo.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUnidadeseccao_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUnidadeseccao.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayUserName_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayUserName.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayDataRegisto_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayDataRegisto.CheckedChanged
        UpdateHeaderInfo()

    End Sub

    Private Sub chkDisplayNuipcText_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayNuipcText.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub chkDisplayReferencia_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayReferencia.CheckedChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeComarca_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeComarca.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeNucleo_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeNucleo.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtStrHeaderUnidadeseccao_TextChanged(sender As Object, e As EventArgs) Handles txtStrHeaderUnidadeseccao.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtAreaProcessual_TextChanged(sender As Object, e As EventArgs) Handles txtAreaProcessual.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtApresentante_TextChanged(sender As Object, e As EventArgs) Handles txtApresentante.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtMagistrado_TextChanged(sender As Object, e As EventArgs) Handles txtMagistrado.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtUnidadeOrganica_TextChanged(sender As Object, e As EventArgs) Handles txtUnidadeOrganica.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtObservacoes_TextChanged(sender As Object, e As EventArgs) Handles txtObservacoes.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtResultDetails_TextChanged(sender As Object, e As EventArgs) Handles txtResultDetails.TextChanged
        UpdateHeaderInfo()
    End Sub

    Private Sub txtnstrHeaderText_TextChanged(sender As Object, e As EventArgs) Handles txtnstrHeaderText.TextChanged
        UpdateHeaderInfo()
    End Sub

    ''' <summary>
    ''' Meant as a one-time NavigationCompleted handler. It deletes the two temp files used for
    ''' display, then detaches itself. RemoveHandler sits outside the Try, so the handler is removed
    ''' even when a delete fails, and later navigations do not delete files again.
    ''' </summary>
    Private Sub OnPdfDisplayCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        Try
            ' Clean up temporary viewer files
            Dim tempViewerPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "pdfviewer.html")
            If File.Exists(tempViewerPath) Then
                File.Delete(tempViewerPath)
            End If

            ' Clean up copied PDF
            Dim tempPdfPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "display_copy.pdf")
            If File.Exists(tempPdfPath) Then
                File.Delete(tempPdfPath)
            End If
        Catch ex As Exception
            AppLogger.Error($"Error cleaning up temporary files: {ex.Message}", Nothing)
        End Try

        ' Remove the event handler after cleanup
        RemoveHandler WebView2_1.CoreWebView2.NavigationCompleted, AddressOf OnPdfDisplayCompleted
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only input is ignored. The list is saved and the combo box is refilled
    ''' after each add, so all three stay in step. Existing entries are not checked, so the same
    ''' text can be added twice.
    ''' </summary>
    Private Sub btnDigiAdd_Click(sender As Object, e As EventArgs) Handles btnDigiAdd.Click
        If Not String.IsNullOrWhiteSpace(txtDigiInput.Text) Then
            lstDigiConfig.Items.Add(txtDigiInput.Text)
            txtDigiInput.Clear()
            SaveDigiConfig()
            UpdateDigiComboBox()
        End If
    End Sub

    Private Sub btnDigiDelete_Click(sender As Object, e As EventArgs) Handles btnDigiDelete.Click
        If lstDigiConfig.SelectedIndex <> -1 Then
            ' Default items are refused here. SaveDigiConfig never writes them and LoadDigiConfig
            ' always re-adds them, so they could not be removed for good anyway.
            If DEFAULT_ITEMS.Contains(lstDigiConfig.SelectedItem.ToString()) Then
                MessageBox.Show("Este item não pode ser eliminado.", "Aviso",
                              MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                lstDigiConfig.Items.RemoveAt(lstDigiConfig.SelectedIndex)
                SaveDigiConfig()
                UpdateDigiComboBox()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The default items always come first, then saved lines that are not defaults, in file order.
    ''' If the file is missing, only the defaults remain. Any error is logged, and the list keeps
    ''' whatever was added before the failure.
    ''' </summary>
    Private Sub LoadDigiConfig()
        Try
            Dim configFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config", "digi_config.txt")
            lstDigiConfig.Items.Clear()

            ' Add all default items first
            For Each defaultItem In DEFAULT_ITEMS
                lstDigiConfig.Items.Add(defaultItem)
            Next

            If File.Exists(configFile) Then
                Dim savedItems() As String = File.ReadAllLines(configFile)
                For Each item In savedItems
                    ' Skipping defaults keeps them from appearing twice if the file ever holds
                    ' one.
                    If Not DEFAULT_ITEMS.Contains(item) Then
                        lstDigiConfig.Items.Add(item)
                    End If
                Next
            End If

            UpdateDigiComboBox()

        Catch ex As Exception
            LogError($"Error loading digi config: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Writes only custom items, one per line, replacing the whole file. For example, a list
    ''' holding the defaults plus "X" and "Y" produces a file with just "X" and "Y". The config
    ''' folder is not created here, so if it is missing the write throws and the error is only
    ''' logged.
    ''' </summary>
    Private Sub SaveDigiConfig()
        Try
            Dim configFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config", "digi_config.txt")
            Dim itemsToSave As New List(Of String)

            ' Save only non-default items
            For Each item In lstDigiConfig.Items
                If Not DEFAULT_ITEMS.Contains(item.ToString()) Then
                    itemsToSave.Add(item.ToString())
                End If
            Next

            File.WriteAllLines(configFile, itemsToSave.ToArray())

        Catch ex As Exception
            LogError($"Error saving digi config: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the combo box from the list box. Cast(Of String) works because only strings are
    ''' ever added to lstDigiConfig.
    ''' </summary>
    Private Sub UpdateDigiComboBox()
        Try
            ' Clear current items
            cboDigiType.Items.Clear()

            ' Get items from listbox
            cboDigiType.Items.AddRange(lstDigiConfig.Items.Cast(Of String)().ToArray())

            ' Set default selection
            Dim defaultIndex = cboDigiType.Items.IndexOf("Existe Suporte Fisico")
            ' Prefers "Existe Suporte Fisico" when present, otherwise the first item. An empty
            ' list leaves no selection.
            If defaultIndex >= 0 Then
                cboDigiType.SelectedIndex = defaultIndex
            ElseIf cboDigiType.Items.Count > 0 Then
                cboDigiType.SelectedIndex = 0
            End If

        Catch ex As Exception
            LogError($"Error updating digi combo box: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current _selectedOption to SelectedOption.txt under
    ''' InstallationManager.ConfigPath, then does the follow-up work on a new thread so the caller
    ''' is not blocked.
    ''' </summary>
    Private Sub ExecuteAfterCloseD()
        Dim configPath As String = InstallationManager.ConfigPath
        Dim selectedOptionPath As String = Path.Combine(configPath, "SelectedOption.txt")

        ' Ensure config directory exists
        If Not Directory.Exists(configPath) Then
            Directory.CreateDirectory(configPath)
        End If

        ' Save selected option
        File.WriteAllText(selectedOptionPath, _selectedOption)

        ' Create and start a new thread to handle the task execution
        Dim executionThread As New Threading.Thread(Sub()
                                                        ' The lambda runs on the new thread. The one-second
                                                        ' sleep delays ExecutefullD after the call on
                                                        ' MainForm.Instance, and ExecutefullD runs on this
                                                        ' background thread rather than the UI thread.
                                                        MainForm.Instance.SendControlShift9ToTabAfterDelay(_tabName, 250)
                                                        Threading.Thread.Sleep(1000)
                                                        If _executeFullAfterClose Then
                                                            ExecutefullD()
                                                        End If
                                                    End Sub)
        executionThread.Start()
    End Sub

#Region "Progress"

    Private verticalProgressBar As VerticalProgressBar

    ''' <summary>
    ''' The bar starts hidden at 0 of 100 and fills its TableLayoutPanel19 cell. ShowProgress,
    ''' HideProgress and UpdateProgress all use this field, so it must be created before any of them
    ''' runs.
    ''' </summary>
    Private Sub InitializeVerticalProgressBar()
        verticalProgressBar = New VerticalProgressBar()
        With verticalProgressBar
            .Dock = DockStyle.Fill
            .BarColor = Color.MediumTurquoise
            .BorderColor = Color.DarkGray
            .TextColor = Color.Black
            .BackColor = Color.White
            .Font = New Font("Segoe UI", 6.5F, FontStyle.Bold)
            .ShowText = True
            .Maximum = 100
            .Value = 0
            .Visible = False
        End With
        TableLayoutPanel19.Controls.Add(verticalProgressBar)
    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so a worker thread calling this waits until the bar is actually
    ''' visible.
    ''' </summary>
    Public Sub ShowProgress() Implements IExportUi.ShowProgress
        If Me.InvokeRequired Then
            Me.Invoke(Sub() ShowProgress())
        Else
            verticalProgressBar.Visible = True
        End If
    End Sub

    Public Sub HideProgress() Implements IExportUi.HideProgress
        If Me.InvokeRequired Then
            Me.Invoke(Sub() HideProgress())
        Else
            verticalProgressBar.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Re-enters on the UI thread when needed. The new Maximum is applied before Value, so a caller
    ''' can move to a larger range and a value beyond the old maximum in a single call.
    ''' </summary>
    Public Sub UpdateProgress(value As Integer, maxValue As Integer) Implements IExportUi.UpdateProgress
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateProgress(value, maxValue))
        Else
            verticalProgressBar.Maximum = maxValue
            verticalProgressBar.Value = value
        End If
    End Sub

#End Region

#Region "Referencias"

    ' Initialize reference detection components
    Private Sub InitializeRefDetection()
        ' Populate pattern type dropdown
        cboTipoReferencia.Items.Clear()
        ' The order of these entries matters. SelectedIndex is passed straight to
        ' ReferencePatternBuilder.Build, so reordering or inserting items changes which pattern
        ' type each index builds.
        cboTipoReferencia.Items.Add("Número exato (123456789 apenas)")
        cboTipoReferencia.Items.Add("Fixar primeiro número (ex: 1XXXXXXXX)")
        cboTipoReferencia.Items.Add("Fixar 2 primeiros números (ex: 12XXXXXXX)")
        cboTipoReferencia.Items.Add("Qualquer número com mesmo tamanho")
        ' Index 3 selects the same-length option by default, before any saved pattern is loaded.
        cboTipoReferencia.SelectedIndex = 3
        ' Load saved pattern if it exists
        CarregarPadraoReferenciaSalvo()
    End Sub

    ' Load saved reference pattern
    Private Sub CarregarPadraoReferenciaSalvo()
        ' Loads the whole file as one text into the pattern box. A missing file leaves the box
        ' unchanged, and read errors are only logged.
        Try
            Dim configFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config", "regex_ref.txt")

            If File.Exists(configFile) Then
                txtPadraoGerado.Text = File.ReadAllText(configFile)
            End If
        Catch ex As Exception
            LogError($"Erro ao carregar padrão de referência: {ex.Message}")
        End Try
    End Sub

    ' Generate reference pattern based on example and selected type
    Private Sub BtnGerarPadrao_Click(sender As Object, e As EventArgs) Handles btnGerarPadrao.Click
        Try
            ' Build returns a tuple: Item1 is the pattern and Item2 an error message. A
            ' non-Nothing Item2 means the example or type was rejected, and the previously
            ' generated pattern stays in the box.
            Dim buildResult = ReferencePatternBuilder.Build(txtExemploReferencia.Text.Trim(), cboTipoReferencia.SelectedIndex)
            If buildResult.Item2 IsNot Nothing Then
                MessageBox.Show(buildResult.Item2, "Entrada inválida", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            txtPadraoGerado.Text = buildResult.Item1
        Catch ex As Exception
            MessageBox.Show("Erro ao gerar o padrão: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError($"Erro ao gerar padrão: {ex.Message}")
        End Try
    End Sub
    ' Test generated pattern against sample text
    Private Sub BtnTestarPadrao_Click(sender As Object, e As EventArgs) Handles btnTestarPadrao.Click
        Try
            If String.IsNullOrEmpty(txtPadraoGerado.Text) Then
                MessageBox.Show("Por favor, gere um padrão primeiro.", "Padrão em falta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            If String.IsNullOrEmpty(txtTestarTexto.Text) Then
                MessageBox.Show("Por favor, introduza algum texto para testar.", "Texto em falta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' The Regex constructor throws on an invalid pattern. The Catch below shows that
            ' message in the result box instead of a dialog.
            Dim patternRegex As New Regex(txtPadraoGerado.Text)
            Dim matches As MatchCollection = patternRegex.Matches(txtTestarTexto.Text)
            If matches.Count > 0 Then
                Dim resultBuilder As New StringBuilder()
                resultBuilder.AppendLine($"Encontradas {matches.Count} referências:")

                ' Shows at most 10 matches. With 13 matches, Math.Min gives 10, so entries 1 to 10
                ' are listed, followed by a line reporting 3 more.
                For i As Integer = 0 To Math.Min(matches.Count, 10) - 1 ' Limited to first 10 matches
                    resultBuilder.AppendLine($"{i + 1}. {matches(i).Value}")
                Next
                If matches.Count > 10 Then
                    resultBuilder.AppendLine($"... e mais {matches.Count - 10} resultados.")
                End If
                txtResultadoTeste.Text = resultBuilder.ToString()
                txtResultadoTeste.BackColor = Color.LightGreen
            Else
                txtResultadoTeste.Text = "Nenhuma referência encontrada com este padrão."
                txtResultadoTeste.BackColor = Color.MistyRose
            End If
        Catch ex As Exception
            txtResultadoTeste.Text = "Erro no padrão: " & ex.Message
            txtResultadoTeste.BackColor = Color.MistyRose
            LogError($"Erro ao testar padrão: {ex.Message}")
        End Try
    End Sub

    ' Save the generated pattern
    Private Sub BtnGuardarPadrao_Click(sender As Object, e As EventArgs) Handles btnGuardarPadrao.Click
        ' Overwrites regex_ref.txt beside the executable with the box text as is. DetectFromPdf
        ' reads a regex_ref.txt line by line, so each line of the saved text becomes a separate
        ' pattern there.
        Try
            If String.IsNullOrEmpty(txtPadraoGerado.Text) Then
                MessageBox.Show("Por favor, gere um padrão antes de guardar.", "Padrão em falta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim configFile As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config", "regex_ref.txt")
            Dim configDir As String = Path.GetDirectoryName(configFile)
            If Not Directory.Exists(configDir) Then
                Directory.CreateDirectory(configDir)
            End If
            File.WriteAllText(configFile, txtPadraoGerado.Text)
            MessageBox.Show("Padrão de deteção guardado com sucesso!", "Operação concluída", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Erro ao guardar o padrão: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogError($"Erro ao guardar padrão: {ex.Message}")
        End Try
    End Sub

    ' Mono raises Enter on the page again for each focus move inside it; the saved pattern is
    ' loaded only when the focus comes from outside the page, as on .NET.
    Private focusInTabPage8 As Boolean

    ' Handle tab entering to load configuration
    Private Sub TabPage8_Enter(sender As Object, e As EventArgs) Handles TabPage8.Enter
        ' Load the saved pattern
        If Not focusInTabPage8 Then CarregarPadraoReferenciaSalvo()
        ' Set after the check, so only the first Enter since the last Leave reloads the pattern.
        ' This keeps unsaved edits in the pattern box while the focus moves within the page.
        focusInTabPage8 = True
    End Sub

    Private Sub TabPage8_Leave(sender As Object, e As EventArgs) Handles TabPage8.Leave
        ' Clearing the flag lets the next entry from outside the page reload the saved pattern.
        focusInTabPage8 = False
    End Sub

#End Region

#Region "Clipboard"

    ' Read clipboard text on the UI thread
    Private Async Function GetClipboardTextAsync() As Task(Of String)
        ' The read is started on a pool thread. When the form's handle exists, InvokeRequired is
        ' true there, and the Clipboard call runs on the UI thread. Any failure is logged and
        ' returns an empty string, the same value as an empty clipboard.
        Try
            Return Await Task.Run(Function()
                                      Dim clipboardText As String
                                      If Me.InvokeRequired Then
                                          clipboardText = DirectCast(Me.Invoke(New Func(Of String)(Function() Clipboard.GetText())), String)
                                      Else
                                          clipboardText = Clipboard.GetText()
                                      End If
                                      Return clipboardText
                                  End Function)
        Catch ex As Exception
            LogError(ex.ToString())
            Return ""
        End Try
    End Function

#End Region

End Class
