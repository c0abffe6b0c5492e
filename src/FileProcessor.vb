' Converts every file in an export folder to PDF, then either merges the PDFs into one document
' named from the header text or copies them to the output folder under that name, moves audio and
' video files across, and puts the result's file name on the clipboard. CaptureUiState must run
' first: it snapshots the UI values into fields, and RunBatch and its helpers read only those
' fields. RunBatch opens one OfficeSession for the whole batch, hands its Word, Excel and
' PowerPoint instances to the converters, and disposes it when the batch ends. Archives are
' extracted into a temporary subfolder, converted recursively, and their PDFs and media are lifted
' back into the export folder before merging. Failures are logged, and the user-facing message is
' kept in LastError, while an empty returned path signals that the batch failed.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports CsvHelper.TypeConversion
Imports iText.IO.Source
Imports iText.Kernel.Exceptions
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Navigation
Imports iText.Kernel.Pdf.Xobject
Imports iText.Layout
Imports iText.Layout.Element
Imports MimeKit
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Rar
Imports SharpCompress.Common
Imports SharpCompress.Readers
Imports System.Text.Json
Imports System.Threading.Tasks
Imports System.Web
Imports System.Xml.Serialization

Public Class FileProcessor

    Private ReadOnly _ui As IExportUi
    ''' <summary>
    ''' Created at the start of RunBatch and disposed and cleared in its Finally block, so it is
    ''' Nothing outside a batch and the converters then receive Nothing through the null-conditional
    ''' accesses.
    ''' </summary>
    Private _office As OfficeSession
    ''' <summary>
    ''' Header data, folders and the skip-merge flag are copied from the UI by CaptureUiState, so
    ''' the worker thread never reads the UI controls itself.
    ''' </summary>
    Private _headerInfo As HeaderInfo
    Private _exportPath As String
    Private _outputPath As String
    Private _qpdfPath As String
    Private _skipMerge As Boolean

    ''' <summary>
    ''' RunBatch clears this at the start of each batch. MergePDFs and CopyPDFsToOutput set a
    ''' specific message, and RunBatch's own catch fills it only when it is still empty, so the more
    ''' specific message wins.
    ''' </summary>
    Private _LastError As String = ""
    Public ReadOnly Property LastError As String
        Get
            Return _LastError
        End Get
    End Property



    Public Sub New(ui As IExportUi)
        _ui = ui
    End Sub

    ' Runs the full export + merge on a dedicated STA background thread.
    Public Function SaveAndMergeEmailsAsync() As System.Threading.Tasks.Task(Of String)
        CaptureUiState()
        Dim tcs As New System.Threading.Tasks.TaskCompletionSource(Of String)()
        Dim t As New System.Threading.Thread(Sub()
            Try
                tcs.SetResult(RunBatch())
            Catch ex As Exception
                tcs.SetException(ex)
            End Try
        End Sub)
        ' A background thread does not keep the process alive if the application closes mid-batch.
        t.IsBackground = True
        t.SetApartmentState(System.Threading.ApartmentState.STA)
        t.Start()
        Return tcs.Task
    End Function

    ' Synchronous entry point
    Public Function SaveAndMergeEmails() As String
        CaptureUiState()
        Return RunBatch()
    End Function

    Private Sub CaptureUiState()
        _headerInfo = _ui.CreateHeaderInfo()
        _exportPath = _ui.ExportPath
        _outputPath = _ui.OutputPath
        _qpdfPath = _ui.QpdfPath
        _skipMerge = _ui.SkipMerge
    End Sub

    ''' <summary>
    ''' Order matters: folders are created, every top-level file is converted, the PDFs are merged
    ''' or copied, media files are moved, and only then is the file name copied to the clipboard.
    ''' Any exception in these steps ends the batch with an empty path.
    ''' </summary>
    Private Function RunBatch() As String
        Dim exportPath As String = _exportPath
        Dim outputPath As String = _outputPath
        Dim mergedPdfPath As String = String.Empty
        ' Clearing this lets the message checks below tell this batch's errors apart from an
        ' earlier batch's.
        _LastError = ""

        Try
            ' Show progress UI
            _ui.ShowProgress()

            ' *** OPEN OFFICE ONCE for the whole batch ***
            _office = New OfficeSession()
            ' Create output directory
            If Not Directory.Exists(exportPath) Then
                ' A freshly created export folder is empty, so the merge step then finds no PDFs
                ' and the batch fails with the no-PDF message.
                Directory.CreateDirectory(exportPath)
            End If

            If Not Directory.Exists(outputPath) Then
                Directory.CreateDirectory(outputPath)
            End If

            ' Get all files in export directory
            Dim files() As String = Directory.GetFiles(exportPath)

            ' Update progress bar
            _ui.UpdateProgress(0, files.Length)
            ' Convert each file to PDF
            Dim processedFiles As Integer = 0
            ' The file list is taken before any conversion, so PDFs written during the loop and
            ' files lifted out of archives are not iterated again. ConvertFileToPDF catches most
            ' conversion errors itself, so the counter also advances for files that produced no
            ' PDF.
            For Each file As String In files
                Try
                    ConvertFileToPDF(file, exportPath)
                    processedFiles += 1
                    _ui.UpdateProgress(processedFiles, files.Length)
                Catch ex As Exception
                    AppLogger.Error($"Error converting file to PDF: {file}. Error: {ex.Message}")
                End Try
            Next

            ' This name is overwritten by the path returned from either branch below. The
            ' clipboard name is taken from that returned path, not from this value.
            Dim fileName As String = $"{CleanFileName(_headerInfo.HeaderText)}.pdf"

            mergedPdfPath = Path.Combine(outputPath, fileName)

            ' With SkipMerge set, the PDFs are copied out individually and the path of the first
            ' copy stands in for the merged file.
            If _skipMerge Then
                mergedPdfPath = CopyPDFsToOutput(exportPath, outputPath)
            Else
                mergedPdfPath = MergePDFs(exportPath, outputPath)
            End If

            ' Check if PDFs were successfully merged
            If String.IsNullOrEmpty(mergedPdfPath) Then
                ' The helpers return an empty path on failure and usually set LastError first, so
                ' this generic text reaches LastError only when no helper supplied a message.
                Throw New Exception("Failed to merge or copy PDFs.")
            End If

            ' Move audio and video files
            MoveAudioVideoFiles(exportPath, outputPath)

            ' Update progress to complete
            _ui.UpdateProgress(files.Length, files.Length)

            ' Copy filename to clipboard
            fileName = Path.GetFileName(mergedPdfPath)
            ' CopyNameToClipboard throws when the clipboard stays locked. That exception lands in
            ' the catch below, so the batch reports failure even though the PDF has already been
            ' written.
            CopyNameToClipboard(fileName)
            AppLogger.Info($"Filename '{fileName}' copied to clipboard")
            Return mergedPdfPath
        Catch ex As Exception
            AppLogger.Error($"Error in SaveAndMergeEmails: {ex.Message}")
            ' Keeps a message already set by MergePDFs or CopyPDFsToOutput instead of replacing it
            ' with the outer exception text.
            If _LastError = "" Then
                _LastError = ex.Message
            End If

            Return String.Empty
        Finally
            ' Runs on success and on failure, so Office is closed and the progress UI is hidden in
            ' every case.
            If _office IsNot Nothing Then
                _office.Dispose()
                _office = Nothing
            End If
            _ui.HideProgress()
        End Try
    End Function

    ''' <summary>
    ''' The PDF is written beside the source under the same base name. For example,
    ''' C:\exp\Report.docx becomes C:\exp\Report.pdf, which the merge step later collects from the
    ''' same folder.
    ''' </summary>
    Private Sub ConvertFileToPDF(filePath As String, outputFolderPath As String)
        Dim extension As String = Path.GetExtension(filePath).ToLower()
        Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(filePath)
        Dim outputPDFPath As String = Path.Combine(outputFolderPath, fileNameWithoutExtension & ".pdf")


        ' Existing PDFs need no conversion; the merge or copy step picks them up as they are.
        If extension = ".pdf" Then
            Return
        Else
            ' Media files are not converted. A modal warning is shown for each one, and
            ' MoveAudioVideoFiles moves them to the output folder later.
            If MediaTypes.IsAudioVideo(filePath) Then
                MsgBox("Atenção: Video/audio detectados, verifique a pasta HabilusMail", vbExclamation)
                Return
            End If

            ' Try convert to PDF
            Try
                ' The extension is already lower-cased, so matching is case-insensitive.
                ' Exceptions from a converter are logged and not rethrown, so a failed file simply
                ' leaves no PDF behind and the batch continues.
                Select Case extension
                    Case ".mht" : ConverterEmail.ConvertEmailToPDF(filePath, outputPDFPath, _headerInfo)
                    Case ".doc", ".docx", ".dot", ".dotx", ".docm", ".dotm", ".docb", ".rtf", ".txt", ".wps", ".odt", ".xml", ".html", ".htm", ".mhtml", ".epub", ".eml"
                        ConverterWord.ConvertWordToPDF(filePath, outputPDFPath, _office?.WordApp)
                    Case ".xls", ".xlsx", ".xlsm", ".xlsb", ".xlt", ".xltx", ".xltm", ".ods", ".prn", ".slk", ".dif", ".xlam", ".xla", ".xlw", ".xlr", ".xlk"
                        ConverterExcel.ConvertExcelToPDF(filePath, outputPDFPath, True, _office?.ExcelApp)
                    Case ".csv" : ConverterCsv.ConvertCsvToPdf(filePath, outputPDFPath)
                    Case ".ppt", ".pptx" : ConverterPowerPoint.ConvertPowerPointToPDF(filePath, outputPDFPath, _office?.PptApp)
                    Case ".jpg", ".jpeg", ".bmp", ".gif", ".png", ".svg", ".webp", ".tif", ".tiff", ".emf", ".wmf", ".dib", ".rle", ".ico", ".icon", ".pcx", ".eps", ".raw"
                        ConverterImage.ConvertImageToPDF(filePath, outputPDFPath, _office?.WordApp)
                    ' Archives are expanded into a temporary subfolder, and the resulting PDFs and
                    ' audio/video files are moved up into outputFolderPath.
                    Case ".zip", ".7z", ".rar" : ProcessArchiveFile(filePath, outputFolderPath)
                    ' Unknown extensions are only logged; the file is still counted as processed
                    ' by RunBatch.
                    Case Else
                        AppLogger.Info($"Unsupported file type: {extension}")
                End Select
            Catch ex As Exception
                AppLogger.Error($"Error in ConvertFileToPDF: {ex.Message}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Extracts into a randomly named subfolder of the target folder, for example
    ''' C:\exp\k3x9q1ab.zfe. That folder is created after RunBatch took its file list, so it is
    ''' never iterated at the top level. The Finally block deletes it with whatever remains inside,
    ''' even when extraction fails part-way.
    ''' </summary>
    Private Sub ProcessArchiveFile(archiveFilePath As String, outputFolderPath As String)
        Dim extractionFolder As String = Path.Combine(outputFolderPath, Path.GetRandomFileName())

        Try

            Directory.CreateDirectory(extractionFolder)

            ' ArchiveFactory picks the reader from the archive's content. Directory entries are
            ' skipped because ExtractFullPath recreates the inner folder structure from each file
            ' entry's path, and Overwrite lets duplicate entry names replace earlier ones.
            Using archive As IArchive = ArchiveFactory.OpenArchive(archiveFilePath, Nothing)
                For Each entry As IArchiveEntry In archive.Entries
                    If Not entry.IsDirectory Then
                        entry.WriteToDirectory(extractionFolder, New ExtractionOptions() With {
                        .ExtractFullPath = True,
                        .Overwrite = True
                    })
                    End If
                Next
            End Using


            ' Converts everything extracted and moves the resulting PDFs and media up into
            ' outputFolderPath before the temporary folder is deleted.
            ProcessDirectory(extractionFolder, outputFolderPath)


        Catch ex As Exception
            AppLogger.Error($"Error processing archive file {archiveFilePath}: {ex.Message}")
        Finally
            If Directory.Exists(extractionFolder) Then
                Directory.Delete(extractionFolder, True)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' First converts each non-PDF file in place, so its PDF lands beside it. The folder is then
    ''' listed again, so newly created PDFs and any files lifted out of nested archives are moved up
    ''' to mainDir. Subfolders are handled the same way recursively, always moving into the same
    ''' mainDir.
    ''' </summary>
    Private Sub ProcessDirectory(directoryPath As String, mainDir As String)
        For Each file As String In Directory.GetFiles(directoryPath)

            ' PDFs from the archive are not converted; the move loop below picks them up directly.
            If (Path.GetExtension(file).ToLower() <> ".pdf") Then


                ConvertFileToPDF(file, directoryPath)

            End If
        Next

        ' Audio and video go up with the PDFs, so MoveAudioVideoFiles finds them in the export folder.
        For Each movedFile As String In Directory.GetFiles(directoryPath).Where(Function(f) Path.GetExtension(f).ToLower() = ".pdf" OrElse MediaTypes.IsAudioVideo(f))
            ' Name clashes get a numbered suffix before the last dot. For example, if C:\exp\a.pdf
            ' exists, the file becomes C:\exp\a (1).pdf, and then a (2).pdf if that also exists.
            Dim destPath As String = Path.Combine(mainDir, Path.GetFileName(movedFile))
            Try
                If File.Exists(destPath) Then
                    Dim counter As Integer = 1
                    Dim newDestPath As String = destPath.Insert(destPath.LastIndexOf("."), $" ({counter})")
                    While File.Exists(newDestPath)
                        counter += 1
                        newDestPath = destPath.Insert(destPath.LastIndexOf("."), $" ({counter})")
                    End While
                    destPath = newDestPath
                End If
                ' A failed move is logged and that file is left behind, so it is deleted with the
                ' temporary folder.
                File.Move(movedFile, destPath)
            Catch ex As Exception
                AppLogger.Error($"Error moving {movedFile} to {destPath}. Error: {ex.Message}")
            End Try
        Next

        ' Each subfolder reached here was created by extraction; nested archives already removed
        ' their own temporary folders in ProcessArchiveFile's Finally block.
        For Each subDirectory As String In Directory.GetDirectories(directoryPath)
            ProcessDirectory(subDirectory, mainDir)
        Next
    End Sub

    ''' <summary>
    ''' Tries up to 5 times. After each of the first four IOException failures it waits 1 s, so the
    ''' total wait is about 4 s. After the fifth failure it logs and returns without throwing. Any
    ''' other exception shows a message box and stops the retries at once.
    ''' </summary>
    Private Sub DeleteFileWithRetry(filePath As String)
        Dim retryCount As Integer = 0
        Dim maxRetries As Integer = 5
        Dim delayMilliseconds As Integer = 1000

        While retryCount < maxRetries
            Try
                File.Delete(filePath)

                Exit While
            Catch ioEx As IOException
                retryCount += 1
                If retryCount = maxRetries Then
                    AppLogger.Error($"Failed to delete file after {maxRetries} attempts: {filePath}")
                Else
                    System.Threading.Thread.Sleep(delayMilliseconds)
                End If
            Catch ex As Exception
                AppLogger.Error($"Unexpected error while deleting file {filePath}: {ex.Message}")
                MessageBox.Show($"Unexpected error while deleting file: {ex.Message}", "File Delete Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit While
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Returns False only when the file opens without a password and its first page copies cleanly
    ''' into a throwaway in-memory document. Any error during that copy, including a document with
    ''' no page 1, counts as protected. Opening errors count as protected only for
    ''' BadPasswordException or an iText I/O message containing "password" or "encrypted"; any other
    ''' error returns False.
    ''' </summary>
    Public Function IsProtectedPDF(filePath As String) As Boolean
        Try
            Using reader As New PdfReader(filePath)
                Using pdfDoc As New PdfDocument(reader)
                    Try
                        ' Initialize a new PdfDocument to test copy operations
                        Using testDoc As New PdfDocument(New PdfWriter(New MemoryStream()))
                            ' Attempt to copy the first page only
                            Dim page As PdfPage = pdfDoc.GetPage(1)
                            page.CopyTo(testDoc)
                        End Using
                        AppLogger.Info($"Fully unprotected PDF: {filePath}")
                        Return False
                    Catch badPasswordEx As BadPasswordException
                        ' This indicates the PDF has owner restrictions but no user password
                        AppLogger.Info($"PDF with owner restrictions detected: {filePath}")
                        Return True
                    Catch copyEx As Exception
                        ' General exception indicating potential protection
                        AppLogger.Error($"Potentially protected PDF (error during copy test): {filePath}")
                        AppLogger.Error($"Error: {copyEx.Message}")
                        Return True
                    End Try
                End Using
            End Using
        Catch badPasswordEx As BadPasswordException
            ' This is the most common way to detect user password protection
            AppLogger.Info($"Protected PDF detected (requires user password): {filePath}")
            Return True
        Catch ioEx As iText.IO.Exceptions.IOException When ioEx.Message.Contains("password") OrElse ioEx.Message.Contains("encrypted")
            ' Less specific but still indicates password-related protection
            AppLogger.Error($"Protected PDF detected (password-related I/O exception): {filePath}")
            Return True
        Catch ex As Exception
            ' Catch-all for other errors
            AppLogger.Error($"Error checking PDF protection (not password-related): {filePath}")
            AppLogger.Error($"Error: {ex.Message}")
            Return False ' Assume not protected if it's not a password issue
        End Try
    End Function
    ''' <summary>
    ''' Applies the same opening test as IsProtectedPDF but without the copy test, so only files
    ''' that cannot be opened without a password return True. MergeWithQPDF uses this to decide
    ''' which files need a password prompt.
    ''' </summary>
    Public Function RequiresUserPassword(filePath As String) As Boolean
        Try
            Using reader As New PdfReader(filePath)
                Using pdfDoc As New PdfDocument(reader)
                    Return False
                End Using
            End Using
        Catch badPasswordEx As BadPasswordException
            Return True
        Catch ioEx As iText.IO.Exceptions.IOException When ioEx.Message.Contains("password") OrElse ioEx.Message.Contains("encrypted")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the folder's PDFs, checks whether any of them is protected, and merges them into one
    ''' file named from the header text. A single protected file sends the whole set to QPDF;
    ''' otherwise iText is used. Any exception, including the locked-output IOException from
    ''' WaitUntilWritable, becomes LastError and an empty return value.
    ''' </summary>
    Private Function MergePDFs(strFolderPath As String, outputFolderPath As String) As String
        Try
            AppLogger.Info("Starting PDF merge process")

            AppLogger.Info($"Input folder: {strFolderPath}")
            AppLogger.Info($"Output folder: {outputFolderPath}")

            ' The ordinal case-insensitive sort fixes the merge order. For example, a.pdf, B.pdf
            ' and c.pdf come out in that order, and 10.pdf sorts before 2.pdf.
            Dim pdfFiles() As String = Directory.GetFiles(strFolderPath).Where(Function(f) Path.GetExtension(f).ToLower() = ".pdf").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToArray()
            AppLogger.Info($"Found {pdfFiles.Length} PDF files")

            If pdfFiles.Length = 0 Then
                AppLogger.Error($"Error: No PDF files found to merge in {strFolderPath}.")
                ' Setting LastError here gives RunBatch a specific message instead of its generic
                ' failure text.
                _LastError = "Nenhum ficheiro foi convertido para PDF."
                Return String.Empty
            End If

            Dim fileName As String = $"{CleanFileName(_headerInfo.HeaderText)}.pdf"
            Dim outputFile As String = Path.Combine(outputFolderPath, fileName)

            AppLogger.Info($"Output file will be: {outputFile}")

            ' Ensure the output folder exists
            If Not Directory.Exists(outputFolderPath) Then
                ' Normally unreachable from RunBatch, which creates this folder first; it guards
                ' direct calls with a missing folder.
                AppLogger.Error($"Error: Output folder path {outputFolderPath} does not exist.")
                _LastError = $"A pasta {outputFolderPath} não existe."
                Return String.Empty
            End If

            ' Wait until the output file is writable
            WaitUntilWritable(outputFile)

            ' Check if we have PDFs that need QPDF for merging
            Dim hasProtectedFiles As Boolean = False
            ' The loop stops at the first protected file, since one is enough to choose QPDF.
            For Each file As String In pdfFiles
                AppLogger.Info($"Checking file: {file}")
                If IsProtectedPDF(file) Then
                    hasProtectedFiles = True
                    AppLogger.Info($"Protected PDF detected: {file}")
                    Exit For
                End If
            Next

            AppLogger.Info($"Has protected files: {hasProtectedFiles}")

            ' Use QPDF if we have protected PDFs, otherwise iText7
            If hasProtectedFiles Then
                AppLogger.Info("Using QPDF for merging (protected PDFs detected)")
                ' Throws on any failure; the exception is caught below and becomes LastError.
                MergeWithQPDF(pdfFiles, outputFile)
            Else
                AppLogger.Info("Using iText7 for merging (all PDFs unprotected)")
                ' Unreadable files are logged and skipped inside MergeWithIText7, so a single bad
                ' file does not stop the merge.
                MergeWithIText7(pdfFiles, outputFile)
            End If

            AppLogger.Info($"PDFs merged successfully. Output file: {outputFile}")
            AppLogger.Info("PDF merge process completed successfully")
            Return outputFile
        Catch ex As Exception
            ' The inner exception carries the original IOException when WaitUntilWritable gave up
            ' on a locked output file.
            AppLogger.Error($"Error merging PDFs: {ex.Message}")
            If ex.InnerException IsNot Nothing Then
                AppLogger.Error($"Inner Exception: {ex.InnerException.Message}")
            End If
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
            ' Expose the merge error to the user
            _LastError = ex.Message
            Return String.Empty
        End Try
    End Function


    ' Helper function to ensure the file is writable
    Private Shared Sub WaitUntilWritable(filePath As String)
        ' Wait until the file is writable
        If File.Exists(filePath) Then
            ' Skipped when the file does not exist. Otherwise it tries an exclusive read-write
            ' open up to 10 times, 500 ms apart, which is about 4.5 s in total. If the last
            ' attempt fails, it throws an IOException whose user-facing message asks for the file
            ' to be closed.
            Dim retryCount As Integer = 0
            Dim maxRetries As Integer = 10
            While retryCount < maxRetries
                Try
                    Using stream As New FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                        ' Successfully opened for writing
                    End Using
                    Exit While
                Catch ex As IOException
                    retryCount += 1
                    If retryCount = maxRetries Then
                        Throw New IOException($"O ficheiro {filePath} está aberto noutro programa (leitor de PDF, janela de Upload do Citius...). Feche-o e tente novamente.", ex)
                    End If
                    System.Threading.Thread.Sleep(500)
                End Try
            End While
        End If
    End Sub

    ''' <summary>
    ''' Tries a shared read open up to 10 times, 500 ms apart, and then gives up silently. A missing
    ''' file raises FileNotFoundException, which is an IOException, so it also retries for about 4.5
    ''' s before returning, and the caller's own open then fails and is logged.
    ''' </summary>
    Private Shared Sub WaitUntilReadable(filePath As String)
        Dim retryCount As Integer = 0
        Dim maxRetries As Integer = 10
        While retryCount < maxRetries
            Try
                Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    ' Successfully opened for reading
                End Using
                Exit While
            Catch ex As IOException
                retryCount += 1
                If retryCount = maxRetries Then Exit Sub
                System.Threading.Thread.Sleep(500)
            End Try
        End While
    End Sub

    ' Copy a string to the Windows clipboard. Retries briefly because
    ' OpenClipboard fails when another app holds the clipboard lock.
    Private Shared Sub CopyNameToClipboard(name As String)
        Try
            ' Copy=True keeps the text on the clipboard after the application exits. The data
            ' object is retried up to 10 times, 100 ms apart, before an exception is raised.
            System.Windows.Forms.Clipboard.SetDataObject(name, True, 10, 100)
        Catch comEx As Exception
            ' Throw an explicit Portuguese message for the UI instead of the
            ' raw COM error.
            Throw New Exception("Não foi possível copiar o nome do PDF para a área de transferência, que está a ser usada por outro programa. Tente novamente.", comEx)
        End Try
    End Sub

    ' Quote a single command-line argument so that spaces and quotes stay inside it
    Private Shared Function QuoteArgument(value As String) As String
        ' Follows the Windows command-line parsing rules. Backslashes before a quote are doubled
        ' plus one so the quote stays literal, backslashes at the end are doubled before the
        ' closing quote, and all other backslashes pass through unchanged. For example, a"b\
        ' becomes "a\"b\\".
        Dim sb As New System.Text.StringBuilder("""")
        Dim backslashes As Integer = 0
        For Each ch As Char In value
            If ch = "\"c Then
                backslashes += 1
            ElseIf ch = """"c Then
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(""""c)
                backslashes = 0
            Else
                sb.Append("\"c, backslashes)
                sb.Append(ch)
                backslashes = 0
            End If
        Next
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function


    ' Use QPDF for protected PDFs
    Public Sub MergeWithQPDF(ByVal pdfFiles As String(), ByVal outputPath As String)
        ' qpdf.exe is expected directly inside the configured QPDF folder.
        Dim qpdfPath = Path.Combine(_qpdfPath, "qpdf.exe")

        ' Starts as a copy of the input list. Decrypted temporary paths replace entries at the
        ' same index, so the merge keeps the original page order.
        Dim decryptedFiles As New List(Of String)(pdfFiles)
        Try
            If Not File.Exists(qpdfPath) Then
                Throw New FileNotFoundException($"QPDF not found at: {qpdfPath}")
            End If

            ' Handle password-protected files
            For i As Integer = 0 To pdfFiles.Length - 1
                ' Only files that cannot be opened without a password trigger a prompt. An empty
                ' or cancelled entry aborts the whole merge.
                If RequiresUserPassword(pdfFiles(i)) Then
                    Dim password = PromptForPassword(pdfFiles(i))
                    If String.IsNullOrEmpty(password) Then
                        Throw New Exception($"Password entry canceled for {pdfFiles(i)}")
                    End If

                    ' The decrypted copy sits beside the original. For example, X.pdf becomes
                    ' X_decrypted.pdf in the export folder.
                    Dim decryptedFile = Path.Combine(Path.GetDirectoryName(pdfFiles(i)),
                                             Path.GetFileNameWithoutExtension(pdfFiles(i)) & "_decrypted.pdf")

                    ' The password comes from the user and may contain spaces or quotes, so it is
                    ' escaped with QuoteArgument; the file paths are simply wrapped in quotes.
                    Dim decryptArgs = $"{QuoteArgument("--password=" & password)} --decrypt ""{pdfFiles(i)}"" ""{decryptedFile}"""
                    Dim decryptProcess As New Process()

                    With decryptProcess.StartInfo
                        .FileName = qpdfPath
                        .Arguments = decryptArgs
                        .UseShellExecute = False
                        .RedirectStandardOutput = True
                        .RedirectStandardError = True
                        .CreateNoWindow = True
                    End With

                    decryptProcess.Start()
                    ' Both outputs are read in the background, so neither pipe fills up while the
                    ' 60 s limit below runs.
                    Dim decryptOutput = decryptProcess.StandardOutput.ReadToEndAsync()
                    Dim decryptError = decryptProcess.StandardError.ReadToEndAsync()
                    ' After 60 s the process is killed and a timeout ends the merge; the decrypted
                    ' copies made so far are removed in the Finally block.
                    If Not decryptProcess.WaitForExit(60000) Then
                        decryptProcess.Kill()
                        Throw New TimeoutException($"Decryption timed out for {pdfFiles(i)}")
                    End If

                    ' QPDF's error output becomes the exception message and, through MergePDFs,
                    ' the user-facing LastError.
                    If decryptProcess.ExitCode <> 0 Then
                        Throw New Exception($"Decryption failed for {pdfFiles(i)}: {decryptError.Result}")
                    End If

                    AppLogger.Info($"Decrypted {pdfFiles(i)} to {decryptedFile}")
                    decryptedFiles(i) = decryptedFile
                End If
            Next

            ' Prepare merge arguments with support for protected files
            Dim mergeArgs As New System.Text.StringBuilder("--empty --pages")
            ' Produces arguments such as --empty --pages "a.pdf" "b_decrypted.pdf" -- "out.pdf".
            ' QPDF then builds a new document from all pages of each listed file in order.
            For Each pdfFile As String In decryptedFiles
                ' Quote each file path
                mergeArgs.Append($" ""{pdfFile}""")
            Next
            mergeArgs.Append($" -- ""{outputPath}""")

            ' Run merge process
            Dim mergeProcess As New Process()
            With mergeProcess.StartInfo
                .FileName = qpdfPath
                .Arguments = mergeArgs.ToString()
                .UseShellExecute = False
                .RedirectStandardOutput = True
                .RedirectStandardError = True
                .CreateNoWindow = True
            End With
            mergeProcess.Start()
            ' Both streams are drained asynchronously before waiting, as for the decryption step
            ' above.
            Dim mergeOutput = mergeProcess.StandardOutput.ReadToEndAsync()
            Dim errorOutput = mergeProcess.StandardError.ReadToEndAsync()

            If Not mergeProcess.WaitForExit(60000) Then
                mergeProcess.Kill()
                Throw New TimeoutException("Merge process timed out")
            End If

            If mergeProcess.ExitCode <> 0 Then
                Throw New Exception($"Merge failed: {errorOutput.Result}")
            End If

            ' A zero exit code alone is not trusted; the output file must also exist. Its name
            ' goes to the clipboard here, and RunBatch copies it again after the merge returns.
            If File.Exists(outputPath) Then
                AppLogger.Info($"Merged PDF created: {outputPath}")
                CopyNameToClipboard(System.IO.Path.GetFileName(outputPath))
            Else
                Throw New Exception("Output file not created")
            End If

        Catch ex As Exception
            AppLogger.Error($"MergeWithQPDF Error: {ex.Message}")
            If ex.InnerException IsNot Nothing Then
                AppLogger.Error($"Inner Exception: {ex.InnerException.Message}")
            End If
            ' Rethrowing lets MergePDFs record the message in LastError and return an empty path.
            Throw
        Finally
            ' Clean up decrypted temporary files
            For Each tempFile As String In decryptedFiles
                ' The suffix limits cleanup to the temporary copies. This cleanup also runs when
                ' the merge failed, so no decrypted copy is merged again in the next batch.
                If tempFile.EndsWith("_decrypted.pdf") AndAlso File.Exists(tempFile) Then
                    Try
                        File.Delete(tempFile)
                        AppLogger.Info($"Cleaned up: {tempFile}")
                    Catch ex As IOException
                        AppLogger.Error($"Failed to delete {tempFile}: {ex.Message}")
                    End Try
                End If
            Next
        End Try
    End Sub


    ' Password prompt for protected PDFs
    Private Function PromptForPassword(pdfFilePath As String) As String
        ' Any exception from the UI prompt becomes an empty string, which MergeWithQPDF treats as
        ' a cancelled entry.
        Try
            Return _ui.PromptPassword(pdfFilePath)
        Catch ex As Exception
            AppLogger.Error($"Error in password prompt: {ex.Message}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Appends every page of each source in order and adds one top-level bookmark per source, named
    ''' after the file and pointing at that source's first page. For example, with a.pdf of 3 pages
    ''' and b.pdf of 2 pages, bookmark "a" targets page 1 and bookmark "b" targets page 4. A file
    ''' that throws is logged and the loop moves on to the next one.
    ''' </summary>
    Public Sub MergeWithIText7(ByVal pdfFiles As String(), ByVal outputPath As String)

        Using writer As New PdfWriter(outputPath)
            Using pdfDoc As New PdfDocument(writer)
                ' False returns the existing outline root without reading outlines from a source;
                ' the per-file bookmarks are added under it.
                Dim outlines As PdfOutline = pdfDoc.GetOutlines(False)
                Dim currentPageIndex As Integer = 0 ' Global page index to track position across all PDFs

                For Each pdfFile In pdfFiles
                    Try
                        AppLogger.Info($"Processing file: {pdfFile}")

                        ' Ensure the file is readable
                        WaitUntilReadable(pdfFile)

                        ' The file is opened without a password, which is sufficient because this
                        ' path is chosen only when IsProtectedPDF found no protection.
                        Using srcDoc As New PdfDocument(New PdfReader(pdfFile))
                            Dim pageCount As Integer = srcDoc.GetNumberOfPages()
                            AppLogger.Info($"Number of pages in {pdfFile}: {pageCount}")

                            ' Get the file name without extension for the root node
                            Dim rootTitle = Path.GetFileNameWithoutExtension(pdfFile)


                            Dim rootOutline As PdfOutline = outlines.AddOutline(rootTitle)


                            ' Copy each page from the source document
                            For i As Integer = 1 To pageCount
                                Dim page As PdfPage = srcDoc.GetPage(i)
                                Dim copiedPage As PdfPage = page.CopyTo(pdfDoc)
                                ' CopyTo creates a copy of the page that belongs to the merged
                                ' document, and AddPage appends it after all pages copied so far.
                                pdfDoc.AddPage(copiedPage)

                                AppLogger.Info($"Copied page {i} from {pdfFile}")
                            Next

                            ' Destination: first page of this PDF in the merged document
                            Dim destination = PdfExplicitDestination.CreateFit(pdfDoc.GetPage(currentPageIndex + 1))


                            ' Add a destination entry to the root outline node
                            rootOutline.AddDestination(destination)

                            ' Update the global page index for the next PDF's pages
                            currentPageIndex += pageCount
                        End Using
                    Catch ex As Exception
                        AppLogger.Error($"Error processing file {pdfFile}: {ex.Message}")
                        AppLogger.Info($"Stack Trace: {ex.StackTrace}")
                    End Try
                Next

                AppLogger.Info($"Total pages in merged document: {pdfDoc.GetNumberOfPages()}")
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Uses the same ordinal case-insensitive order as the merge. The first PDF takes the
    ''' header-based name and later ones get an index suffix; for example, a header of Case X gives
    ''' Case X.pdf, Case X_1.pdf and Case X_2.pdf. Existing files are overwritten after
    ''' WaitUntilWritable.
    ''' </summary>
    Private Function CopyPDFsToOutput(inputFolderPath As String, outputFolderPath As String) As String
        Try
            ' Fetch header information to create the filename
            Dim fileName As String = $"{CleanFileName(_headerInfo.HeaderText)}.pdf"
            Dim firstFilePath = Path.Combine(outputFolderPath, fileName)

            ' Get all PDFs in the input folder
            Dim pdfFiles As String() = Directory.GetFiles(inputFolderPath).Where(Function(f) Path.GetExtension(f).ToLower() = ".pdf").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToArray()

            If pdfFiles.Length > 0 Then
                ' Copy each PDF file to the output folder with appropriate naming
                For fileIndex = 0 To pdfFiles.Length - 1
                    Dim fileNameToCopy As String
                    If fileIndex = 0 Then
                        ' First file uses the standard filename
                        fileNameToCopy = fileName
                    Else
                        ' Subsequent files get a numbered suffix
                        fileNameToCopy = $"{Path.GetFileNameWithoutExtension(fileName)}_{fileIndex}.pdf"
                    End If

                    ' Full output path for the file
                    Dim outputFilePath As String = Path.Combine(outputFolderPath, fileNameToCopy)

                    ' Ensure the file is writable before copying
                    WaitUntilWritable(outputFilePath)

                    ' Copy the PDF file (overwrite if exists)
                    File.Copy(pdfFiles(fileIndex), outputFilePath, True)
                    AppLogger.Info($"Copied PDF to output: {outputFilePath}")
                Next

                ' The first copy's path is what RunBatch reports and copies to the clipboard.
                Return firstFilePath ' Return the path of the first copied file
            Else
                AppLogger.Info("No PDF files found to copy.")
                ' No LastError is set here, so RunBatch falls back to its generic failure message.
                Return String.Empty
            End If
        Catch ex As Exception
            AppLogger.Error($"Error copying PDFs: {ex.Message}")
            _LastError = ex.Message
            Return String.Empty
        End Try
    End Function
    Private Function CleanFileName(fileName As String) As String
        ' All output names go through FileNaming.CleanFileName, so the merge, copy and RunBatch
        ' paths produce the same name from the same header text.
        Return FileNaming.CleanFileName(fileName)
    End Function

    ''' <summary>
    ''' The shell "print" verb hands the file to whatever application is registered for PDFs. The
    ''' call does not wait for printing, and start errors are shown in a message box instead of
    ''' being thrown.
    ''' </summary>
    Public Sub PrintPDF(pdfPath As String)
        Try
            Dim printProcess As New Process()
            printProcess.StartInfo.FileName = pdfPath
            printProcess.StartInfo.UseShellExecute = True
            printProcess.StartInfo.Verb = "print"
            printProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            printProcess.Start()

        Catch ex As Exception
            MessageBox.Show($"Error printing PDF: {ex.Message}", "Print Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads fresh header data from the UI rather than the batch snapshot and sends the message
    ''' directly, without showing it. For example, a subject X with area A and apresentante B gives
    ''' the subject "X - A - B". The COM objects are released and a garbage collection is forced
    ''' afterwards.
    ''' </summary>
    Public Sub EmailPDF(pdfPath As String, emailSubject As String)
        Dim outlookApp As Microsoft.Office.Interop.Outlook.Application = Nothing
        Dim mail As Microsoft.Office.Interop.Outlook.MailItem = Nothing

        Dim info = _ui.CreateHeaderInfo()

        Dim recipient As String = info.GroupEmail

        Try
            outlookApp = New Microsoft.Office.Interop.Outlook.Application()
            mail = CType(outlookApp.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem),
                     Microsoft.Office.Interop.Outlook.MailItem)

            With mail
                .To = recipient
                .Subject = emailSubject & " - " & info.AreaProcessual & " - " & info.Apresentante
                .Body = info.AreaProcessual & " - " & info.Apresentante & " - " & info.Observacoes
                .Attachments.Add(pdfPath)
                .Send()
            End With

            AppLogger.Info("Email sent successfully")
        Catch ex As Exception
            MessageBox.Show($"Error sending email: {ex.Message}", "Email Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If mail IsNot Nothing Then ConverterExcel.SafeReleaseComObject(mail)
            If outlookApp IsNot Nothing Then ConverterExcel.SafeReleaseComObject(outlookApp)
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub
    ''' <summary>
    ''' Only the top level of the source folder is scanned; media lifted out of archives is already
    ''' there. An existing file at the destination is deleted before the move. Errors are not caught
    ''' here, so they end RunBatch through its catch even though the PDF already exists.
    ''' </summary>
    Private Sub MoveAudioVideoFiles(sourceFolderPath As String, destinationFolderPath As String)
        Dim files As String() = Directory.GetFiles(sourceFolderPath)
        For Each mediaFile As String In files
            If MediaTypes.IsAudioVideo(mediaFile) Then
                Dim destinationFilePath As String = Path.Combine(destinationFolderPath, Path.GetFileName(mediaFile))
                If File.Exists(destinationFilePath) Then
                    File.Delete(destinationFilePath)
                End If
                File.Move(mediaFile, destinationFilePath)
                AppLogger.Info($"Moved audio/video file: {mediaFile} to {destinationFilePath}")
            End If
        Next
    End Sub

End Class
