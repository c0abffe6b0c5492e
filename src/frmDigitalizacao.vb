Imports MimeKit
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices
Imports iText.Kernel.Pdf
Imports iText.Layout
Imports iText.IO.Image
Imports iText.Layout.Element
Imports iText.Kernel.Pdf.Canvas
Imports iText.Layout.Properties
Imports iText.Kernel.Colors
Imports System.Threading
Imports System.IO.Pipes
Imports System.Text
Imports System.Text.Json
''' <summary>
''' Form for handling digitalization of email attachments and barcode processing.
''' </summary>
Public Class frmDigitalizacao
    ' Inicialização da lista e eventos
    Private barcodesOrMessages As New List(Of String)
    ''' <summary>
    ''' Holds the single cached form. Instance and ShowForm both create a new one when it is Nothing
    ''' or already disposed, so a closed form is replaced rather than reused.
    ''' </summary>
    Private Shared _instance As frmDigitalizacao
    ''' <summary>
    ''' Only ShowForm sets this True and only OnFormClosing sets it False; nothing else in this
    ''' class reads or writes it.
    ''' </summary>
    Public Shared Property IsActive As Boolean = False

    ''' <summary>
    ''' Lazily creates the form on first access and again after disposal. Callers always get a live
    ''' instance, but it may not be shown yet.
    ''' </summary>
    Public Shared ReadOnly Property Instance As frmDigitalizacao
        Get
            If _instance Is Nothing OrElse _instance.IsDisposed Then
                _instance = New frmDigitalizacao()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' The constructor is private, so instances come only from Instance or ShowForm.
    ''' </summary>
    Private Sub New()
        InitializeComponent() ' Inicializa os componentes do form
    End Sub

    ''' <summary>
    ''' Creates the form if needed, shows it if hidden, restores it from minimized, then raises and
    ''' focuses it. Calling it while the form is already open just brings that window forward.
    ''' </summary>
    Public Shared Sub ShowForm()
        If _instance Is Nothing OrElse _instance.IsDisposed Then
            _instance = New frmDigitalizacao()
        End If
        ' Garante que a janela seja mostrada e ativada
        If Not _instance.Visible Then
            _instance.Show()
        End If
        ' Restoring happens before BringToFront and Activate, so the window is normal-sized when
        ' it takes focus instead of staying minimized on the taskbar.
        If _instance.WindowState = FormWindowState.Minimized Then
            _instance.WindowState = FormWindowState.Normal
        End If
        _instance.BringToFront()
        _instance.Activate()
        IsActive = True
    End Sub

    ''' <summary>
    ''' The base handler runs first; the flag is cleared afterwards.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        IsActive = False
    End Sub

    Private attachmentsTable As DataTable
    Private attachmentsBindingSource As BindingSource

    ''' <summary>
    ''' Builds both grids and wires tab selection before anything else. It then empties the export
    ''' folder by deleting and recreating it, so each session starts with no attachment files and an
    ''' empty table. Errors in that cleanup are logged and do not stop the version labels from being
    ''' filled.
    ''' </summary>
    Private Sub frmDigitalizacao_Load(sender As Object, e As EventArgs) Handles Me.Load
        LogExecution("")
        LogExecution("##########################################")
        LogExecution("FORMULÁRIO DIGITALIZAÇÃO CARREGADO")
        LogExecution($"Data/Hora: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")

        InitializeDataGridView()
        InitializeDataGridView2()
        ' TabControl1_Selected has no Handles clause, so this AddHandler is what makes selecting
        ' the flashing tab stop the flashing.
        AddHandler TabControl1.Selected, AddressOf TabControl1_Selected

        Try
            ' Limpa os buffers na inicialização
            Dim strHeaderExport As String = GetConfigValue("strHeaderExport")
            LogExecution($"Caminho de exportação: {strHeaderExport}")

            ' The recursive delete removes every file and subfolder left from an earlier session.
            ' Grid rows refer to files in this folder by name only, so the folder and the table
            ' are reset together.
            If Directory.Exists(strHeaderExport) Then
                Directory.Delete(strHeaderExport, True)
                LogExecution("Diretório de exportação existente removido")
            End If
            Directory.CreateDirectory(strHeaderExport)
            LogExecution("Diretório de exportação criado")

            ' InitializeDataGridView has just created this table empty; clearing it here keeps the
            ' table empty in step with the recreated folder.
            attachmentsTable.Clear()
            UpdateLabelsCount()
            UpdateLblOKBarcodesCount()
            UpdatelblFailedCount()
            LogExecution("Interface inicializada com sucesso")
        Catch ex As Exception
            LogExecution($"ERRO ao carregar formulário: {ex.Message}")
            LogError(ex.ToString())
        End Try

        ' Exibir a versão da aplicação atual
        Dim currentVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' The same version string goes on two labels, presumably one on each tab page.
        Label5.Text = $"V. {currentVersion.ToString()}"
        Label6.Text = $"V. {currentVersion.ToString()}"

        LogExecution($"Versão da aplicação: {currentVersion}")
        LogExecution("##########################################")
        LogExecution("")
    End Sub

    ''' <summary>
    ''' Builds the DataTable that backs DataGridView1. It has one row per attachment, with the file
    ''' name, the auto-detected barcode and a manually entered barcode, all stored as strings.
    ''' </summary>
    Private Sub InitializeDataGridView()
        attachmentsTable = New DataTable()
        attachmentsTable.Columns.Add("File", GetType(String))
        attachmentsTable.Columns.Add("BarcodeValue", GetType(String))
        attachmentsTable.Columns.Add("ManualBarcode", GetType(String))

        ' Making File the key means adding a second row with an existing file name throws
        ' ConstraintException, which both loaders catch and log as a duplicate. A standalone
        ' DataTable compares keys without case by default, so "Scan.JPG" and "scan.jpg" collide.
        attachmentsTable.PrimaryKey = {attachmentsTable.Columns("File")}

        attachmentsBindingSource = New BindingSource With {.DataSource = attachmentsTable}

        With DataGridView1
            .AllowUserToAddRows = False ' rows come from the files; Mono's new row also swallows the first bound row
            ' With auto-generation off, only the three columns declared below appear.
            .AutoGenerateColumns = False
            .Columns.Clear()

            ' Grid column names equal the DataTable column names, and later code reads cells by
            ' these names, as in row.Cells("File") and row.Cells("ManualBarcode").
            .Columns.Add("File", "Anexo")
            .Columns("File").DataPropertyName = "File"

            .Columns.Add("BarcodeValue", "Detecção Auto")
            .Columns("BarcodeValue").DataPropertyName = "BarcodeValue"

            .Columns.Add("ManualBarcode", "Registo Manual")
            .Columns("ManualBarcode").DataPropertyName = "ManualBarcode"
            .DataSource = attachmentsBindingSource ' after the columns: Mono binds a column when it meets the data source

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With
    End Sub

    ''' <summary>
    ''' No data source is attached to DataGridView2. UpdateDataGridView2 builds its rows cell by
    ''' cell, so these DataPropertyName values are not used by the shown code.
    ''' </summary>
    Private Sub InitializeDataGridView2()
        With DataGridView2
            .Columns.Clear()
            .AutoGenerateColumns = False

            ' The file column is named File1 here; UpdateDataGridView2 checks for this exact name
            ' before adding any row.
            .Columns.Add("File1", "Anexo")
            .Columns("File1").DataPropertyName = "FileName"

            .Columns.Add("BarcodeValue", "Codigo")
            .Columns("BarcodeValue").DataPropertyName = "BarcodeValue"

            .Columns.Add("Registo", "Registo")
            .Columns("Registo").DataPropertyName = "Registo"

            .Columns.Add("Apresentante", "Apresentante")
            .Columns("Apresentante").DataPropertyName = "Apresentante"

            .Columns.Add("NUIPC", "NUIPC")
            .Columns("NUIPC").DataPropertyName = "NUIPC"

            .Columns.Add("TipoPapel", "Tipo Papel")
            .Columns("TipoPapel").DataPropertyName = "TipoPapel"

            ' The Registar check box has no slot in the update tuples, so every new row starts
            ' unchecked. CellFormatting then decides whether the user may tick it.
            Dim checkBoxColumn As New DataGridViewCheckBoxColumn With {
            .HeaderText = "Registar",
            .Name = "Registar",
            .FlatStyle = FlatStyle.Standard,
            .ThreeState = False
        }
            .Columns.Add(checkBoxColumn)
            checkBoxColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells ' after Add: Mono sizes it before the new row has its cell

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With
    End Sub

    ''' <summary>
    ''' Runs on every repaint of each cell but only acts on the Registar column. It makes the check
    ''' box read-only and grey when the row's TipoPapel contains "prova" or "aviso", ignoring case;
    ''' for example "Aviso de Receção" becomes locked. Every other row stays editable.
    ''' CheckIfAllRowsProcessed relies on this ReadOnly flag.
    ''' </summary>
    Private Sub DataGridView2_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView2.CellFormatting
        If e.ColumnIndex >= 0 AndAlso e.RowIndex >= 0 Then
            Dim tipoPapelIndex As Integer = DataGridView2.Columns("TipoPapel").Index
            Dim registarIndex As Integer = DataGridView2.Columns("Registar").Index

            If e.ColumnIndex = registarIndex Then
                ' Convert.ToString turns an empty (Nothing) cell into an empty string, so a row
                ' without TipoPapel falls into the editable branch.
                Dim tipoPapelValue As String = Convert.ToString(DataGridView2.Rows(e.RowIndex).Cells(tipoPapelIndex).Value).ToLower()

                ' This is the same "prova"/"aviso" test that UpdateDataGridView2 uses when
                ' counting rows for the tab title.
                If tipoPapelValue.Contains("prova") OrElse tipoPapelValue.Contains("aviso") Then
                    Dim cell As DataGridViewCheckBoxCell = CType(DataGridView2.Rows(e.RowIndex).Cells(registarIndex), DataGridViewCheckBoxCell)
                    cell.FlatStyle = FlatStyle.Flat
                    cell.Style.ForeColor = System.Drawing.Color.DarkGray
                    cell.ReadOnly = True
                Else
                    Dim cell As DataGridViewCheckBoxCell = CType(DataGridView2.Rows(e.RowIndex).Cells(registarIndex), DataGridViewCheckBoxCell)
                    cell.FlatStyle = FlatStyle.Standard
                    cell.Style.ForeColor = DataGridView2.DefaultCellStyle.ForeColor
                    cell.ReadOnly = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts a name only by its ending, ignoring case, so "a.PDF" and "b.Jpeg" pass while ".tif",
    ''' ".gif" or an empty name do not.
    ''' </summary>
    Private Function IsImageOrPdfAttachment(fileName As String) As Boolean
        Dim lowercaseFileName = fileName.ToLower()
        Return lowercaseFileName.EndsWith(".jpg") OrElse lowercaseFileName.EndsWith(".jpeg") OrElse
           lowercaseFileName.EndsWith(".png") OrElse lowercaseFileName.EndsWith(".pdf")
    End Function

    ''' <summary>
    ''' Public entry for a raw message. It parses the EML text, writes matching attachments to the
    ''' temp folder, copies them into outputFolder, reads barcodes into the grid and refreshes the
    ''' counters. Any exception is logged and shown in a message box instead of being thrown to the
    ''' caller.
    ''' </summary>
    Public Sub DIGIProcessEmailContent(emlContent As String, outputFolder As String)
        Try
            LogExecution("")
            LogExecution("========== PROCESSAMENTO DE EMAIL INICIADO ==========")
            LogExecution($"Tamanho do conteúdo EML: {emlContent.Length} caracteres")
            LogExecution($"Pasta de saída: {outputFolder}")

            Dim message As MimeMessage
            ' The text is encoded back to UTF-8 bytes only so MimeMessage.Load can read it from a
            ' stream.
            Using emlStream As New MemoryStream(Encoding.UTF8.GetBytes(emlContent))
                message = MimeMessage.Load(emlStream)
            End Using
            LogExecution("MimeMessage carregado com sucesso")
            LogExecution($"Assunto: {message.Subject}")
            LogExecution($"De: {message.From}")

            ' Attachments are written to the temp folder before outputFolder is checked. With an
            ' empty outputFolder the method returns after that extraction, adds no rows and leaves
            ' the labels untouched.
            Dim attachmentPaths As List(Of String) = ExtractAttachments(message)
            LogExecution($"Anexos extraídos: {attachmentPaths.Count}")

            If String.IsNullOrEmpty(outputFolder) Then
                LogExecution("AVISO: Pasta de saída é nula ou vazia")
                Return
            End If

            For i As Integer = 0 To attachmentPaths.Count - 1
                LogExecution($"  Anexo {i + 1}: {Path.GetFileName(attachmentPaths(i))}")
            Next

            ' ProcessLocalFiles adds each row through Invoke, so this method may run off the UI
            ' thread as long as the form's handle exists.
            ProcessLocalFiles(attachmentPaths, outputFolder)
            LogExecution("ProcessLocalFiles concluído")

            UpdateLabelsCount()
            UpdateLblOKBarcodesCount()
            UpdatelblFailedCount()
            LogExecution("Interface atualizada")
            LogExecution("========== PROCESSAMENTO DE EMAIL CONCLUÍDO ==========")
            LogExecution("")
        Catch ex As Exception
            LogExecution($"ERRO no processamento de email: {ex.Message}")
            LogExecution($"Stack trace: {ex.StackTrace}")
            AppLogger.Error($"Error in DIGIProcessEmailContent: {ex.Message}", Nothing)
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
            MessageBox.Show($"Error processing email: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Walks message.Attachments and keeps only MimePart entries whose file name ends in an image
    ''' or PDF extension. Each one is decoded into the system temp folder. A part without a file
    ''' name yields an empty name, fails the extension test and is skipped. Two attachments with the
    ''' same name write to the same path, with the later one overwriting the earlier, and that path
    ''' is listed twice.
    ''' </summary>
    Private Function ExtractAttachments(message As MimeMessage) As List(Of String)
        Dim tempFolderPath As String = Path.GetTempPath()
        Dim attachmentFiles As New List(Of String)

        For Each attachment As MimeEntity In message.Attachments
            If TypeOf attachment Is MimePart Then
                Dim part = CType(attachment, MimePart)
                Dim fileName As String = Path.GetFileName(If(part.FileName, String.Empty)) ' kept inside the temp folder

                If IsImageOrPdfAttachment(fileName) Then
                    Dim filePath As String = Path.Combine(tempFolderPath, fileName)

                    Using stream = New FileStream(filePath, FileMode.Create)
                        ' DecodeTo removes the transfer encoding, such as base64, so the file on
                        ' disk holds the original bytes.
                        part.Content.DecodeTo(stream)
                    End Using

                    attachmentFiles.Add(filePath)
                End If
            End If
        Next

        Return attachmentFiles
    End Function

    ''' <summary>
    ''' Retries only IOException, such as a file still locked by another process. It makes up to
    ''' five attempts one second apart; any other exception fails at once. For example, a file
    ''' locked for 2.5 s fails at 0, 1 and 2 s and copies at about 3 s. Sleeping blocks the calling
    ''' thread, and the full failure path sleeps about 5 s.
    ''' </summary>
    Private Function TryCopyFile(sourceFilePath As String, destinationFilePath As String) As Boolean
        Dim retryCount As Integer = 0
        While retryCount < 5 ' Maximum number of retries
            Try
                ' Overwrite is allowed, so importing the same name again replaces the earlier copy
                ' in the output folder.
                File.Copy(sourceFilePath, destinationFilePath, True)
                Return True
            Catch ex As IOException ' Catching specific IO exceptions
                AppLogger.Error($"Attempt {retryCount + 1} failed to copy file from '{sourceFilePath}' to '{destinationFilePath}'. Retrying in {1000} ms...", Nothing)
                AppLogger.Error($"IOException Details: {ex.Message}", Nothing)
                Threading.Thread.Sleep(1000) ' Wait for 1 second before retrying
            Catch ex As Exception ' Catching other exceptions
                AppLogger.Error($"Unexpected error copying file from '{sourceFilePath}' to '{destinationFilePath}': {ex.Message}", Nothing)
                Return False
            End Try
            ' This is reached only after an IOException, because every other path returns inside
            ' the Try.
            retryCount += 1
        End While
        AppLogger.Error($"Failed to copy file after {5} attempts from '{sourceFilePath}' to '{destinationFilePath}'.", Nothing)
        Return False ' Return False after exceeding max retries
    End Function

    ''' <summary>
    ''' For each accepted file: copy it into outputFolder, read the barcode from that copy, check
    ''' its format, then add a grid row on the UI thread. Files that fail the format check are also
    ''' listed in lstFailed. Counters are refreshed at the end even if the loop stops on an error.
    ''' </summary>
    Private Sub ProcessLocalFiles(selectedFiles As IEnumerable(Of String), outputFolder As String)
        Try
            For Each filePath In selectedFiles
                Dim fileName = Path.GetFileName(filePath)
                AppLogger.Info($"Processing file: {fileName}")
                If IsImageOrPdfAttachment(fileName) Then
                    Dim destinationFilePath As String = Path.Combine(outputFolder, fileName)
                    If TryCopyFile(filePath, destinationFilePath) Then
                        ' Ler o código de barras da imagem
                        AppLogger.Info($"File copied to: {destinationFilePath}")
                        Dim barcode As String = BarcodeReader.ReadBarcodeFromFile(destinationFilePath)
                        ' The whole string must be two letters, nine digits and two letters.
                        ' "RR123456789PT" passes; "RR12345678PT" (eight digits) or an empty read
                        ' does not. A failing value is stored as empty, never as the raw text.
                        Dim formatOk As Boolean = Not String.IsNullOrWhiteSpace(barcode) AndAlso Regex.IsMatch(barcode, "^[A-Za-z]{2}\d{9}[A-Za-z]{2}$")
                        ' The table is bound to DataGridView1, so the row is added on the UI
                        ' thread. Invoke also waits, so rows appear in file order.
                        Invoke(Sub()
                                   Try
                                       Dim row = attachmentsTable.NewRow()
                                       row("File") = fileName
                                       row("BarcodeValue") = If(formatOk, barcode, String.Empty)
                                       row("ManualBarcode") = String.Empty

                                       attachmentsTable.Rows.Add(row)

                                       ' lstFailed holds file names. The Contains check keeps one
                                       ' entry per name, and RemoveFromFailedList and the
                                       ' double-click preview both use these names as keys.
                                       If Not formatOk AndAlso Not lstFailed.Items.Contains(fileName) Then
                                           lstFailed.Items.Add(fileName)
                                       End If
                                   Catch exRow As ConstraintException
                                       AppLogger.Info($"Duplicate entry attempted: {fileName}")
                                   End Try
                               End Sub)
                    Else
                        AppLogger.Error($"Failed to copy file: {fileName}", Nothing)
                    End If
                End If
            Next
        Catch ex As Exception
            AppLogger.Error($"Error in ProcessLocalFiles: {ex.Message}", Nothing)
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        End Try

        ' These updates sit after the Try, so they run whether or not the loop completed.
        UpdateLabelsCount()
        UpdateLblOKBarcodesCount()
        UpdatelblFailedCount()
    End Sub


    ''' <summary>
    ''' Lets the user pick a folder, remembers it in My.Settings for next time, then loads every
    ''' image or PDF found in it and all subfolders. Access errors and other failures from loading
    ''' are shown in message boxes.
    ''' </summary>
    Private Sub btnLoadImagesFromFolder_Click(sender As Object, e As EventArgs) Handles btnLoadImagesFromFolder.Click
        Using dialog As New FolderBrowserDialog()
            dialog.Description = "Select the folder containing the images"
            dialog.RootFolder = Environment.SpecialFolder.Desktop
            dialog.ShowNewFolderButton = False
            ' Set initial directory if previously set
            If Not String.IsNullOrEmpty(My.Settings.LastImageFolder) Then
                dialog.SelectedPath = My.Settings.LastImageFolder
            End If
            If dialog.ShowDialog() = DialogResult.OK Then
                Dim selectedPath As String = dialog.SelectedPath

                ' Save the selected path in settings for future use
                My.Settings.LastImageFolder = selectedPath
                My.Settings.Save()
                Try
                    ' Fetch all image files recursively
                    Dim imageFiles = Directory.GetFiles(selectedPath, "*.*", SearchOption.AllDirectories).
                                Where(Function(foundPath) IsImageOrPdfAttachment(Path.GetFileName(foundPath)))

                    ' Any() runs the extension filter once here, and ProcessLocalNetworkFiles
                    ' enumerates the query again.
                    If Not imageFiles.Any() Then
                        MessageBox.Show("No image files found in the selected folder.", "No Images", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If

                    ' Process each file and display results
                    ProcessLocalNetworkFiles(imageFiles)

                    UpdateLabelsCount()
                    UpdateLblOKBarcodesCount()
                    UpdatelblFailedCount()

                Catch ex As UnauthorizedAccessException
                    MessageBox.Show("Access to the selected folder is denied. Please check your permissions and try again.", "Access Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As Exception
                    MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Mirrors ProcessLocalFiles but always copies into the configured export folder and uses a
    ''' single File.Copy with no retries. Subfolders are flattened, so two files with the same name
    ''' in different subfolders overwrite each other, and the second then hits the duplicate key. An
    ''' exception is logged and rethrown to the folder button's handler.
    ''' </summary>
    Private Sub ProcessLocalNetworkFiles(selectedFiles As IEnumerable(Of String))
        Dim outputFolder As String = GetConfigValue("strHeaderExport")
        Try

            For Each filePath In selectedFiles
                Dim fileName = Path.GetFileName(filePath)
                If IsImageOrPdfAttachment(fileName) Then
                    Dim destinationFilePath As String = Path.Combine(outputFolder, fileName)
                    File.Copy(filePath, destinationFilePath, True)
                    Dim barcode As String = BarcodeReader.ReadBarcodeFromFile(destinationFilePath)
                    Dim formatOk As Boolean = Not String.IsNullOrWhiteSpace(barcode) AndAlso
                                              Regex.IsMatch(barcode, "^[A-Za-z]{2}\d{9}[A-Za-z]{2}$")
                    Invoke(Sub()
                               Try
                                   Dim row = attachmentsTable.NewRow()
                                   row("File") = fileName
                                   row("BarcodeValue") = If(formatOk, barcode, String.Empty)
                                   row("ManualBarcode") = String.Empty

                                   attachmentsTable.Rows.Add(row)

                                   If Not formatOk AndAlso Not lstFailed.Items.Contains(fileName) Then
                                       lstFailed.Items.Add(fileName)
                                   End If
                               Catch exRow As ConstraintException
                                   AppLogger.Info($"Duplicate entry attempted: {fileName}")
                               End Try
                           End Sub)
                End If
            Next
        Catch ex As Exception
            LogError(ex.ToString())
            Throw ' the folder button tells the user
        End Try
        UpdateLabelsCount()
        UpdateLblOKBarcodesCount()
        UpdatelblFailedCount()
    End Sub


    ''' <summary>
    ''' Loads the image with System.Drawing first; only if that succeeds is the PDF writer opened.
    ''' Any exception is logged and swallowed, including one from a file System.Drawing cannot
    ''' decode, so callers find out about failure only by checking whether the PDF exists.
    ''' </summary>
    Private Sub ConvertImageToPDF(imagePath As String, pdfFilePath As String)

        Try
            Dim sourceImage As System.Drawing.Image = Nothing
            Try
                sourceImage = System.Drawing.Image.FromFile(imagePath) ' Load the image

                If sourceImage Is Nothing Then
                    Throw New InvalidOperationException("Image could not be loaded from the path: " & imagePath)
                End If

                Using pdf As New PdfDocument(New PdfWriter(pdfFilePath))
                    Dim newPage As PdfPage = pdf.AddNewPage()
                    Dim pageCanvas As New PdfCanvas(newPage)
                    Dim imgData As ImageData = ImageDataFactory.Create(imagePath)
                    Dim imagePdf As New iText.Layout.Element.Image(imgData)

                    ' The image is stretched to the page size minus 50 points in each direction,
                    ' matching the 25-point margins below. On iText's default A4 page (595 × 842
                    ' pt) that gives 545 × 792 pt, whatever the image's own aspect ratio.
                    imagePdf.SetWidth(newPage.GetPageSize().GetWidth() - 50)
                    imagePdf.SetHeight(newPage.GetPageSize().GetHeight() - 50)

                    Dim layoutDoc As New iText.Layout.Document(pdf)
                    layoutDoc.SetMargins(25, 25, 25, 25) ' Set margins
                    layoutDoc.Add(imagePdf)
                End Using
            Finally
                If sourceImage IsNot Nothing Then
                    sourceImage.Dispose()
                End If
            End Try
        Catch ex As Exception
            LogError(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Copies inputPath to outputPath while drawing the same text block on every page. The stamp
    ''' values are joined by newlines and set in red, 8-point type at 70% opacity. Reader and writer
    ''' are open at the same time, so the two paths must differ. iText numbers pages from 1, hence
    ''' the loop bounds.
    ''' </summary>
    Private Sub AddStampToPdf(inputPath As String, outputPath As String, stampValues As String())
        Using reader As New PdfReader(inputPath)
            Using writer As New PdfWriter(outputPath)
                Using stampedDocument As New PdfDocument(reader, writer)
                    Using layoutDocument As New iText.Layout.Document(stampedDocument)
                        Dim numberOfPages As Integer = stampedDocument.GetNumberOfPages()
                        For i As Integer = 1 To numberOfPages

                            Dim page As PdfPage = stampedDocument.GetPage(i)
                            Dim pageSize As iText.Kernel.Geom.Rectangle = page.GetPageSize()
                            Dim pageCanvas As New PdfCanvas(page)
                            Dim layoutCanvas As New iText.Layout.Canvas(pageCanvas, pageSize)
                            Dim stampText As String = String.Join(Environment.NewLine, stampValues)
                            Dim stampContent As New iText.Layout.Element.Text(stampText)
                            Dim stampParagraph As New Paragraph(stampContent)
                            stampParagraph.SetFontColor(ColorConstants.RED)
                            stampParagraph.SetFontSize(8)
                            stampParagraph.SetOpacity(0.7F)
                            ' Position the stamp near the top right corner with transparency
                            layoutCanvas.ShowTextAligned(stampParagraph, pageSize.GetWidth() - 10, pageSize.GetHeight() - 10, i, TextAlignment.RIGHT, VerticalAlignment.TOP, 0)
                            ' Closing the canvas each pass writes that page's stamp before moving
                            ' to the next page.
                            layoutCanvas.Close()
                        Next
                    End Using
                End Using
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' For every grid row, writes "&lt;barcode&gt;.pdf" into the output folder from the attachment
    ''' of the same name in the export folder. Rows with no barcode, or whose file is missing, each
    ''' raise their own message box and are skipped. Two rows with the same barcode write the same
    ''' PDF, and the later one replaces the earlier.
    ''' </summary>
    Private Sub buttonSaveAsPDF_Click(sender As Object, e As EventArgs) Handles buttonSaveAsPDF.Click
        Dim outputFolder As String = GetConfigValue("strHeaderExport") ' Carrega o local de salvamento do arquivo de configuração
        Dim pdfSaveDirectory As String = GetConfigValue("strHeaderOutput")

        If Not Directory.Exists(pdfSaveDirectory) Then
            Directory.CreateDirectory(pdfSaveDirectory)
        End If

        For Each row As DataGridViewRow In DataGridView1.Rows
            If Not row.IsNewRow Then
                Dim attachFileName As String = Convert.ToString(row.Cells("File").Value)
                Dim detectedBarcode As String = Convert.ToString(row.Cells("BarcodeValue").Value)
                Dim manualBarcode As String = Convert.ToString(row.Cells("ManualBarcode").Value)
                ' A manual entry wins over the detected one; a manual value of only spaces counts
                ' as absent.
                Dim selectedBarcode As String = If(Not String.IsNullOrWhiteSpace(manualBarcode), manualBarcode, detectedBarcode)

                If String.IsNullOrWhiteSpace(selectedBarcode) Then
                    MessageBox.Show($"No valid barcode available for file: {attachFileName}", "Barcode Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Continue For
                End If

                Dim pdfFileName As String = $"{selectedBarcode}.pdf"
                Dim pdfFilePath As String = Path.Combine(pdfSaveDirectory, pdfFileName)
                Dim imagePath As String = Path.Combine(outputFolder, attachFileName)

                If File.Exists(imagePath) Then
                    ConvertImageToPDF(imagePath, pdfFilePath)
                Else
                    MessageBox.Show($"File {attachFileName} not found in the attachment directory.", "File Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts rows having either barcode column non-empty and shows it next to the total row count.
    ''' Example: three rows where one was detected, one has only a manual code and one has neither
    ''' give "Anexos: 3" and "Detectados: 2".
    ''' </summary>
    Private Sub UpdateLabelsCount()
        Dim barcodesCount As Integer = 0
        For Each tableRow As DataRow In attachmentsTable.Rows
            Dim value As String = Convert.ToString(tableRow("BarcodeValue"))
            Dim manual As String = Convert.ToString(tableRow("ManualBarcode"))
            If Not String.IsNullOrEmpty(value) OrElse Not String.IsNullOrEmpty(manual) Then
                barcodesCount += 1
            End If
        Next
        lblAttachmentsCount.Text = $"Anexos: {attachmentsTable.Rows.Count}"  ' Display total number of attachments
        lblBarcodesCount.Text = $"Detectados: {barcodesCount}"  ' Display total number of barcodes
    End Sub

    Private Sub UpdatelblFailedCount()
        lblFailedCount.Text = $"Não Detectados: {lstFailed.Items.Count}"  ' Display total number of failed items
    End Sub

    Private Sub UpdateLblOKBarcodesCount()
        lblOKBarcodesCount.Text = $"Processados: {lstOKBarcodes.Items.Count}"    ' Display count of processed records
    End Sub


    ''' <summary>
    ''' Moves itself onto the UI thread when needed, then appends one row per tuple. Item1 is the
    ''' attachment file name and Items 2 to 6 are the five fields read from the REG file. Afterwards
    ''' it recounts the pending rows across the whole grid, not just the new ones, retitles TabPage2
    ''' and starts flashing when any are pending.
    ''' </summary>
    Private Sub UpdateDataGridView2(updates As List(Of Tuple(Of String, String, String, String, String, String)))
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateDataGridView2(updates))
            Return
        End If

        Try
            For Each update As Tuple(Of String, String, String, String, String, String) In updates
                If DataGridView2.Columns.Contains("File1") Then
                    ' Cloning the template and calling CreateCells gives a detached row with one
                    ' cell per column, including Registar, so values can be set by column index
                    ' before the row is added.
                    Dim newRow As DataGridViewRow = CType(DataGridView2.RowTemplate.Clone(), DataGridViewRow)
                    newRow.CreateCells(DataGridView2)
                    newRow.Cells(DataGridView2.Columns("File1").Index).Value = update.Item1
                    newRow.Cells(DataGridView2.Columns("BarcodeValue").Index).Value = update.Item2
                    newRow.Cells(DataGridView2.Columns("Registo").Index).Value = update.Item3
                    newRow.Cells(DataGridView2.Columns("Apresentante").Index).Value = update.Item4
                    newRow.Cells(DataGridView2.Columns("NUIPC").Index).Value = update.Item5
                    newRow.Cells(DataGridView2.Columns("TipoPapel").Index).Value = update.Item6
                    DataGridView2.Rows.Add(newRow)
                End If
            Next
        Catch ex As Exception
            LogError($"Error updating DataGridView2: {ex.Message}")
        End Try

        ' A row counts when its TipoPapel is present and contains neither "prova" nor "aviso",
        ' ignoring case. Example: rows "Prova", "Devolvida" and an empty one give 1. The empty row
        ' is not counted here, although CellFormatting leaves it editable.
        countDevolvida = DataGridView2.Rows.Cast(Of DataGridViewRow)().Count(Function(row)
                                                                                 Return Not row.IsNewRow AndAlso
                                       row.Cells("TipoPapel").Value IsNot Nothing AndAlso
                                       Not row.Cells("TipoPapel").Value.ToString().ToLower().Contains("prova") AndAlso
                                       Not row.Cells("TipoPapel").Value.ToString().ToLower().Contains("aviso")
                                                                             End Function)


        ' This plain title is what the timer starts from; ToggleTabTitleVisibility replaces it on
        ' the first tick.
        TabPage2.Text = $"Registo Manual ({countDevolvida})"

        ' StartFlashingTab does nothing if flashing is already running, so repeated updates never
        ' stack timer handlers.
        If countDevolvida > 0 Then
            StartFlashingTab()
        End If
    End Sub

    Private Function GetConfigValue(key As String) As String
        ' Until the export form first writes config.txt, the defaults it writes there.
        Return AppConfig.GetString(key, If(key = "strHeaderOutput", InstallationManager.HabilusMailPath, InstallationManager.TempPath))
    End Function

    ''' <summary>
    ''' Compares only the detected barcode column, ignoring case, so manual entries are never
    ''' matched. Blank input or any error returns False.
    ''' </summary>
    Private Function DataGridViewRowExistsByBarcode(barcode As String) As Boolean
        Try
            ' Check if the barcode is null or empty first
            If String.IsNullOrWhiteSpace(barcode) Then Return False

            For Each row As DataGridViewRow In DataGridView1.Rows
                ' Ensure the cell value is not null before attempting to call ToString()
                If row.Cells("BarcodeValue").Value IsNot Nothing AndAlso
               row.Cells("BarcodeValue").Value.ToString().Equals(barcode, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next

            Return False  ' Return False if no match is found
        Catch ex As Exception
            LogError(ex.ToString())
            Return False  ' Return False in case of an error
        End Try
    End Function

    ''' <summary>
    ''' Both log helpers prefix the text so this form's entries can be told apart in the shared
    ''' AppLogger output.
    ''' </summary>
    Private Sub LogError(errorMessage As String)
        AppLogger.Error($"Digitalização: {errorMessage}", Nothing)
    End Sub

    Private Sub LogExecution(message As String)
        AppLogger.Info($"Digitalização: {message}")
    End Sub

    ''' <summary>
    ''' The column list is written at error level through LogError.
    ''' </summary>
    Private Sub LogDataGridView2ColumnNames()

        ' Join the column names into a single string for logging
        Dim columnNames As String = String.Join(", ", DataGridView2.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))

        LogError($"DataGridView2 Column Names: {columnNames}")
    End Sub
    ''' <summary>
    ''' Guards the single AddHandler in StartFlashingTab. Two attached handlers would toggle the
    ''' title twice per tick and cancel each other out.
    ''' </summary>
    Private flashing As Boolean = False
    ''' <summary>
    ''' Set by UpdateDataGridView2 and shown by the flashing and restored tab titles.
    ''' </summary>
    Private countDevolvida As Integer = 0

    ''' <summary>
    ''' -1 can never equal a real TabPageIndex, so selecting a tab while nothing flashes has no
    ''' effect.
    ''' </summary>
    Private flashingTabPageIndex As Integer = -1       ' Track which tab should flash

    Private Sub StartFlashingTab()
        If Not flashing Then
            ' Store the index of TabPage2
            flashingTabPageIndex = TabControl1.TabPages.IndexOf(TabPage2)
            flashing = True
            AddHandler Timer1.Tick, AddressOf ToggleTabTitleVisibility
            Timer1.Start()
        End If
    End Sub

    ''' <summary>
    ''' The leading space marks which text is showing. The upper-case text starts with a space and
    ''' the lower-case one does not, so each tick flips between them. The first tick after "Registo
    ''' Manual (n)" always shows the upper-case text.
    ''' </summary>
    Private Sub ToggleTabTitleVisibility(sender As Object, e As EventArgs)
        ' Always flashes TabPage2
        TabPage2.Text = If(TabPage2.Text.StartsWith(" "), $"alerta tem ({countDevolvida}) registos para processar", $" ALERTA TEM ({countDevolvida}) REGISTOS PARA PROCESSAR")
    End Sub

    ''' <summary>
    ''' Stops the flashing once the user opens the tab that was flashing.
    ''' </summary>
    Private Sub TabControl1_Selected(sender As Object, e As TabControlEventArgs)

        ' Check if the user has selected the tab that was flashing
        If e.TabPageIndex = flashingTabPageIndex Then
            StopFlashingTab()
        End If
    End Sub

    ''' <summary>
    ''' Acts only while Timer1 runs. Removing the same handler that StartFlashingTab added, and
    ''' clearing the flag, lets the next start attach exactly one handler again.
    ''' </summary>
    Private Sub StopFlashingTab()
        If Timer1.Enabled Then
            Timer1.Stop()
            RemoveHandler Timer1.Tick, AddressOf ToggleTabTitleVisibility
            TabPage2.Text = $"Registo Normal ({countDevolvida})"
            flashing = False
            flashingTabPageIndex = -1 ' Reset the tab index
        End If
    End Sub

    ''' <summary>
    ''' For check-box cells, any ticked box that is still editable means work remains. For text
    ''' cells, the value must appear in lstOKBarcodes. Other cell types are ignored, and an empty
    ''' grid counts as complete. In ProcessBarcodes this runs on DataGridView1's File column, so
    ''' three files with only two registered show no message.
    ''' </summary>
    Private Sub CheckIfAllRowsProcessed(grid As DataGridView, columnName As String, displayName As String)
        Dim allProcessed As Boolean = True
        For Each row As DataGridViewRow In grid.Rows
            If Not row.IsNewRow Then
                Dim cell As DataGridViewCell = row.Cells(columnName)
                If TypeOf cell Is DataGridViewCheckBoxCell Then
                    Dim checkBoxCell As DataGridViewCheckBoxCell = CType(cell, DataGridViewCheckBoxCell)
                    If Not checkBoxCell.ReadOnly AndAlso Convert.ToBoolean(checkBoxCell.Value) Then
                        allProcessed = False
                        Exit For
                    End If
                ElseIf TypeOf cell Is DataGridViewTextBoxCell Then
                    ' ListBox Contains compares the cell's string with each item by ordinary
                    ' string equality, so case must match exactly.
                    If String.IsNullOrEmpty(cell.Value?.ToString()) OrElse Not lstOKBarcodes.Items.Contains(cell.Value) Then
                        allProcessed = False
                        Exit For
                    End If
                End If
            End If
        Next
        If allProcessed Then
            MessageBox.Show($"Todos os Registos em {displayName} foram processados.", "Processamento Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Sets the manual barcode on the first row whose file name matches, ignoring case; with no
    ''' match nothing changes. Writing the grid cell updates the bound DataRow, but the counters are
    ''' not refreshed here.
    ''' </summary>
    Public Sub AddToBarcodesList(barcode As String, attachmentFileName As String)
        For Each row As DataGridViewRow In DataGridView1.Rows
            If row.Cells("File").Value.ToString().Equals(attachmentFileName, StringComparison.OrdinalIgnoreCase) Then
                row.Cells("ManualBarcode").Value = barcode ' Update manual barcode only
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Remove does nothing when the value is not in the list; the counters are recomputed either
    ''' way.
    ''' </summary>
    Public Sub RemoveFromFailedList(value As String)
        If Me.InvokeRequired Then
            Me.Invoke(Sub() lstFailed.Items.Remove(value))
        Else
            lstFailed.Items.Remove(value)
        End If

        Call UpdateLabelsCount()
        Call UpdatelblFailedCount()
    End Sub

    ''' <summary>
    ''' Opens the failed file from the export folder in a modal preview. The list entry is removed
    ''' only when the preview reports ItemRemoved.
    ''' </summary>
    Private Sub lstFailed_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lstFailed.MouseDoubleClick
        If lstFailed.SelectedItem IsNot Nothing Then
            Dim itemText As String = lstFailed.SelectedItem.ToString()
            Dim fullPath As String = Path.Combine(GetConfigValue("strHeaderExport"), itemText)
            Dim previewForm As New ImagePreviewForm With {
            .ImagePath = fullPath,
            .FailedItemIdentifier = itemText
        }
            previewForm.ShowDialog()

            ' Check if the item was removed
            If previewForm.ItemRemoved Then
                lstFailed.Items.Remove(itemText)
            End If
            previewForm.Dispose() ' a dialog is not disposed by closing
        End If
    End Sub

    ''' <summary>
    ''' Runs the conversion on a thread-pool thread so the UI stays responsive; errors are still
    ''' swallowed inside ConvertImageToPDF.
    ''' </summary>
    Private Async Function ConvertImageToPDFAsync(imagePath As String, pdfFilePath As String) As Task
        Await Task.Run(Sub() ConvertImageToPDF(imagePath, pdfFilePath))
    End Function

    ''' <summary>
    ''' One handler serves four buttons, and the button's Name selects which registration script
    ''' ProcessBarcodes runs. Renaming a button in the designer without updating the Select Case
    ''' below leaves scriptName empty.
    ''' </summary>
    Private Async Sub buttonProcessBarcodes_Click(sender As Object, e As EventArgs) _
    Handles buttonProcessBarcodes.Click, buttonProcessBarcodes2.Click, buttonProcessBarcodes3.Click, buttonProcessBarcodes4.Click

        ' ==================== LOG: INÍCIO DO PROCESSAMENTO ====================
        Dim clickedButton = CType(sender, Button)
        Dim buttonName = clickedButton.Name

        LogExecution("")
        LogExecution("========================================")
        LogExecution($"BOTÃO CLICADO: {buttonName}")
        LogExecution($"Data/Hora: {DateTime.Now:yyyy-MM-dd HH:mm:ss}")

        ' Configura diretórios
        Dim pdfSaveDirectory = GetConfigValue("strHeaderOutput")
        LogExecution($"Diretório de saída configurado: {pdfSaveDirectory}")

        If Not Directory.Exists(pdfSaveDirectory) Then
            Directory.CreateDirectory(pdfSaveDirectory)
            LogExecution($"Diretório de saída criado: {pdfSaveDirectory}")
        Else
            LogExecution("Diretório de saída já existe")
        End If

        ' Only a key is chosen here; ProcessBarcodes maps it to the matching AhkScripts path.
        Dim scriptName As String = String.Empty
        Select Case buttonName
            Case "buttonProcessBarcodes" : scriptName = "registarpd"
            Case "buttonProcessBarcodes2" : scriptName = "registarpr"
            Case "buttonProcessBarcodes3" : scriptName = "registarar"
            Case "buttonProcessBarcodes4" : scriptName = "registarav"
        End Select

        LogExecution($"Script selecionado: {scriptName}")

        ' ==================== LOG: INÍCIO DO LOOP DE PROCESSAMENTO ====================
        If InvokeRequired Then
            Invoke(Function() ProcessBarcodes(pdfSaveDirectory, scriptName))
        Else
            Await ProcessBarcodes(pdfSaveDirectory, scriptName)
        End If
    End Sub

    ''' <summary>
    ''' Handles each DataGridView1 row that has a usable barcode: put the barcode on the clipboard,
    ''' run the check script, then read "&lt;barcode&gt;.txt" from TempPath. If that file is missing
    ''' the row is skipped. If it has text, the five fields from "REG&lt;barcode&gt;.txt" are queued
    ''' for DataGridView2. If it is empty, the image becomes a PDF, the chosen registration script
    ''' runs and the file is marked processed. Grid 2 is updated after the loop, and the
    ''' completeness check runs in Finally.
    ''' </summary>
    Private Async Function ProcessBarcodes(pdfSaveDirectory As String, scriptName As String) As Task
        Try
            LogExecution("========== INÍCIO DO PROCESSAMENTO ==========")
            LogExecution($"Script selecionado: {scriptName}")
            LogExecution($"Diretório de saída PDF: {pdfSaveDirectory}")

            Dim attachmentsDirectory = GetConfigValue("strHeaderExport")
            LogExecution($"Diretório de anexos: {attachmentsDirectory}")

            Dim updates As New List(Of Tuple(Of String, String, String, String, String, String))()

            For Each row As DataGridViewRow In DataGridView1.Rows
                If row.IsNewRow Then Continue For

                ' Both loaders store String.Empty rather than Nothing in these columns, so
                ' ToString is safe on rows that came from them.
                Dim attachmentFile = row.Cells("File").Value.ToString()
                Dim value = row.Cells("BarcodeValue").Value.ToString().Trim()
                Dim manual = row.Cells("ManualBarcode").Value.ToString().Trim()

                If String.IsNullOrWhiteSpace(value) AndAlso String.IsNullOrWhiteSpace(manual) Then
                    Continue For
                End If

                Dim barcodeText As String = If(Not String.IsNullOrWhiteSpace(manual), manual, value)

                ' Rows whose text equals "erro na leitura", ignoring case, are passed over.
                If String.IsNullOrWhiteSpace(barcodeText) OrElse barcodeText.Equals("erro na leitura", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                LogExecution($"---------- Processando arquivo: {attachmentFile} ----------")
                LogExecution($"Código de barras: {barcodeText}")
                LogExecution($"Origem: {If(Not String.IsNullOrWhiteSpace(manual), "Manual", "Detectado")}")

                ' For "RR123456789PT" these are TempPath\RR123456789PT.txt and
                ' TempPath\REGRR123456789PT.txt. This method only reads them; it never creates or
                ' deletes them.
                Dim outputFilePath = Path.Combine(InstallationManager.TempPath, $"{barcodeText}.txt")
                Dim regFilePath = Path.Combine(InstallationManager.TempPath, $"REG{barcodeText}.txt")


                ' Copia para Clipboard
                Invoke(Sub()

                           Clipboard.Clear()
                           Clipboard.SetText(barcodeText)
                       End Sub)
                LogExecution($"Copiado para clipboard: {barcodeText}")

                LogExecution("Executando script checkpd...")
                Dim startCheck As DateTime = DateTime.Now
                Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScCheckPd, 10000)
                Dim durationCheck = DateTime.Now - startCheck
                LogExecution($"Script checkpd concluído. Duração: {durationCheck.TotalSeconds:F2}s")

                LogExecution($"Verificando arquivo de saída: {outputFilePath}")
                ' Which of the three branches runs depends only on this file after the check
                ' script finishes: missing, non-empty, or empty.
                If File.Exists(outputFilePath) Then
                    Dim extractedValue = File.ReadAllText(outputFilePath)
                    LogExecution($"Arquivo {barcodeText}.txt encontrado. Tamanho: {extractedValue.Length} caracteres")

                    If Not String.IsNullOrWhiteSpace(extractedValue) Then

                        LogExecution($"Verificando arquivo REG: {regFilePath}")
                        If File.Exists(regFilePath) Then

                            ' The REG file is decoded as ISO-8859-1, while the .txt file above
                            ' uses File.ReadAllText's default decoding.
                            Dim regText = File.ReadAllText(regFilePath, Encoding.GetEncoding("ISO-8859-1"))
                            LogExecution($"Arquivo REG{barcodeText}.txt encontrado. Tamanho: {regText.Length} caracteres")

                            If Not String.IsNullOrWhiteSpace(regText) Then

                                ' Splitting keeps empty fields, so positions stay fixed.
                                ' "a||b||c||d||e" gives five parts, which become the tuple (file,
                                ' a, b, c, d, e); parts beyond the fifth are dropped, and "a||b"
                                ' only logs a warning. If the REG file is missing or blank, the
                                ' row is neither registered nor queued.
                                Dim parts = regText.Split(New String() {"||"}, StringSplitOptions.None)
                                LogExecution($"Dados parseados: {parts.Length} partes encontradas")

                                If parts.Length >= 5 Then
                                    updates.Add(Tuple.Create(attachmentFile, parts(0), parts(1), parts(2), parts(3), parts(4)))
                                    LogExecution($"Dados adicionados para atualização: {parts(0)} | {parts(1)} | {parts(2)}")
                                Else
                                    LogExecution($"AVISO: Número insuficiente de partes ({parts.Length}). Esperado >= 5")
                                End If

                                Continue For

                            End If
                        Else
                            LogExecution($"Arquivo REG não encontrado: {regFilePath}")
                        End If
                    Else
                        LogExecution($"Arquivo {barcodeText}.txt está vazio. Iniciando processo de registro...")

                        ' The PDF is named after the barcode, while the source is found by the
                        ' attachment's file name in the export folder.
                        Dim pdfFilePath = Path.Combine(pdfSaveDirectory, $"{barcodeText}.pdf")
                        Dim imageFilePath = Path.Combine(attachmentsDirectory, attachmentFile)

                        LogExecution("Convertendo imagem para PDF...")
                        LogExecution($"Origem: {imageFilePath}")
                        LogExecution($"Destino: {pdfFilePath}")

                        Await ConvertImageToPDFAsync(imageFilePath, pdfFilePath)

                        LogExecution($"Conversão concluída. PDF criado: {File.Exists(pdfFilePath)}")
                        ' Conversion errors are swallowed, so a missing PDF is the only failure
                        ' signal; the registration script is then skipped for this row.
                        If Not File.Exists(pdfFilePath) Then Continue For

                        Dim scriptFilePath As String = String.Empty
                        Select Case scriptName
                            Case "registarpd" : scriptFilePath = AhkScripts.ScRegistarPd
                            Case "registarpr" : scriptFilePath = AhkScripts.ScRegistarPr
                            Case "registarar" : scriptFilePath = AhkScripts.ScRegistarAr
                            Case "registarav" : scriptFilePath = AhkScripts.ScRegistarAv
                        End Select

                        LogExecution($"Executando script {scriptName}...")
                        Dim startRegisto As DateTime = DateTime.Now
                        Await AhkScripts.ExecuteScriptAsync(scriptFilePath, 15000)
                        Dim durationRegisto = DateTime.Now - startRegisto
                        LogExecution($"Script {scriptName} concluído. Duração: {durationRegisto.TotalSeconds:F2}s")
                        LogExecution($"Arquivo processado com sucesso: {attachmentFile}")
                        ' Called straight from the click handler, the awaits resume on the UI
                        ' thread, so the list box can be updated directly. lstOKBarcodes holds
                        ' file names, which CheckIfAllRowsProcessed compares against the File
                        ' column.
                        lstOKBarcodes.Items.Add(attachmentFile)
                        UpdateLblOKBarcodesCount()

                        ' Incrementar estatísticas
                        StatsTracker.Instance.IncrementExecuteCount()
                    End If
                Else
                    LogExecution($"Arquivo de saída NÃO encontrado: {outputFilePath}")
                End If
            Next

            LogExecution("---------- Processamento de loop concluído ----------")

            ' ==================== LOG: ATUALIZAÇÃO DO DATAGRIDVIEW2 ====================
            If updates.Any() Then
                LogExecution($"Atualizando DataGridView2 com {updates.Count} registros...")
                ' BeginInvoke queues the grid update for later. The check in Finally reads only
                ' DataGridView1, so it does not depend on this update having run.
                Me.BeginInvoke(Sub() UpdateDataGridView2(updates))
            Else
                LogExecution("Nenhum registro para atualizar no DataGridView2")
            End If

            LogExecution("========== FIM DO PROCESSAMENTO ==========")
            LogExecution("")

        Catch ex As Exception
            LogExecution($"ERRO CRÍTICO: {ex.Message}")
            LogExecution($"Stack trace: {ex.StackTrace}")
            LogError(ex.ToString())
        Finally
            ' Because this sits in Finally, the completeness message can still appear after an
            ' error part-way through the loop.
            If Me.InvokeRequired Then
                Me.Invoke(Sub() CheckIfAllRowsProcessed(DataGridView1, "File", "Registo com Codigo Barras"))
            Else
                CheckIfAllRowsProcessed(DataGridView1, "File", "Registo com Codigo Barras")
            End If
        End Try
    End Function

End Class
