' Loads a list of case identifiers and passes each one, through the clipboard, to an AutoHotkey
' script, sorting the results into found and not-found lists. Input comes from a text file, the
' first column of an Excel sheet, or case numbers matched in PDF page text. For each row the
' number is put on the clipboard, the script is awaited, and ahk_result.txt in the avulsos folder
' is polled for a pipe-separated answer. A valid answer adds a row to dtFound; anything else adds
' one to dtNotFound. The shared processing flag keeps import, a second run and closing the form
' from overlapping a batch. Found rows export to Excel through Office Interop, not-found rows
' export to a tab-separated text file, and each step is appended to log.txt.
Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener

Public Class ProcessingForm
    ' Variables
    Dim dtInput As New DataTable()
    ''' <summary>
    ''' Holds one NUIPC column and gets every row that has no usable result, times out or throws
    ''' during a run; it is emptied at the start of each run.
    ''' </summary>
    Dim dtNotFound As New DataTable()
    ''' <summary>
    ''' Four string columns whose order matches the NUIPC followed by the three pipe-separated
    ''' fields of the result file.
    ''' </summary>
    Dim dtFound As New DataTable()
    ''' <summary>
    ''' True from the start of a run until its Finally block; the process button, the import button
    ''' and OnFormClosing check it to refuse re-entry and closing.
    ''' </summary>
    Dim processing As Boolean = False
    ''' <summary>
    ''' Folder named avulsos beside the executable; it holds the log, the result file and every
    ''' export, and it is where the import dialog opens.
    ''' </summary>
    Private ReadOnly baseDirectory As String = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "avulsos")
    ''' <summary>
    ''' Instance field initializers run in declaration order, so baseDirectory is already set when
    ''' this path is built.
    ''' </summary>
    Private ReadOnly logPath As String = Path.Combine(baseDirectory, "log.txt")

    ' Regex pattern for case numbers
    Private Shared ReadOnly CaseNumberPattern As String =
    "\d+[/-]\d{2}\s*\.\s*\d\s*(?:[a-zA-Z]{5}|[a-zA-Z]\d[a-zA-Z]{3})(?:-[a-zA-Z])?"

    Public Sub New()
        InitializeComponent()
        Control.CheckForIllegalCrossThreadCalls = False ' Temporary solution for cross-thread operations
        ' On a run where avulsos does not exist yet, Load has not created it, so this append fails
        ' inside LogMessage and the entry is silently dropped.
        LogMessage("Aplicação iniciada")
    End Sub

    ''' <summary>
    ''' ConfigureGrids must run before InitializeDataGridViews because it turns on
    ''' AutoGenerateColumns, which the binding relies on to create the columns that are then renamed
    ''' and sized. Any exception is logged and shown, and the form stays open.
    ''' </summary>
    Private Sub ProcessingForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LogMessage("Iniciando configuração do formulário")

            ' Ensure required directories exist
            EnsureDirectoryExists()

            ' Check environment with detailed logging
            CheckAhkEnvironment()

            ' Configure DataGridViews
            ConfigureGrids()

            ' Initialize DataTables
            InitializeDataGridViews()

            ' Default export prefix; both export paths also fall back to Lista001 when the box is
            ' empty.
            txtFilePrefix.Text = "Lista001"

            ' Adjust for current DPI
            AdjustForDpi()

            LogMessage("Formulário configurado com sucesso")
        Catch ex As Exception
            LogMessage($"Erro ao inicializar formulário: {ex.Message}", True)
            MessageBox.Show($"Erro ao inicializar formulário: {ex.Message}",
                          "Erro de Inicialização", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A close request during a batch is cancelled without calling the base handler, so the form
    ''' stays open until btnProcess_Click clears processing in its Finally block.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Try
            If processing Then
                e.Cancel = True
                MessageBox.Show("Por favor aguarde a conclusão do processamento atual.",
                              "Processamento em Curso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            LogMessage("Aplicação encerrada normalmente")
            MyBase.OnFormClosing(e)
        Catch ex As Exception
            LogMessage($"Erro ao fechar aplicação: {ex.Message}", True)
            MyBase.OnFormClosing(e)
        End Try
    End Sub

    Private Sub AdjustForDpi()
        Try
            ' Get current DPI scaling
            Dim scaleFactor As Single = CurrentAutoScaleDimensions.Width / 96.0F

            ' Adjust DataGridView row heights based on DPI and content
            Dim baseRowHeight As Integer = 22  ' Base row height for 96 DPI
            ' The scale is relative to 96: a value of 144 gives 1.5 and a row height of CInt(22 *
            ' 1.5) = 33. Math.Max keeps rows at 22 or more when the factor is below 1.
            ' ConfigureGrids uses the same formula.
            Dim scaledRowHeight As Integer = Math.Max(baseRowHeight, CInt(baseRowHeight * scaleFactor))

            ' Apply to all grids
            DataGridView1.RowTemplate.Height = scaledRowHeight
            DataGridView2.RowTemplate.Height = scaledRowHeight
            DataGridView3.RowTemplate.Height = scaledRowHeight

            ' Adjust button heights for higher DPI
            If scaleFactor > 1.5 Then
                ' Applies only above 1.5: a factor of 2.0 makes the buttons 50 pixels tall, and at
                ' exactly 1.5 they keep their designer height.
                btnImport.Height = CInt(25 * scaleFactor)
                btnProcess.Height = CInt(25 * scaleFactor)
                btnExportNotFound.Height = CInt(25 * scaleFactor)
                btnExportFound.Height = CInt(25 * scaleFactor)
            End If

            ' Adjust fonts for label (using the existing Label5 control)
            Label5.Font = New Font(Label5.Font.FontFamily, Math.Max(8.0F, 9.0F * (scaleFactor / 1.2F)), Label5.Font.Style)

            ' Label5's new size is 9 times factor/1.2 with a floor of 8, so a factor of 1.0 gives
            ' 7.5, raised to 8, and 1.5 gives 11.25.
            LogMessage($"Display adjusted for DPI: {CurrentAutoScaleDimensions.Width}, Scale Factor: {scaleFactor}")
        Catch ex As Exception
            LogError($"Error adjusting for DPI: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' A concrete delegate type is needed so that VB lambdas can be passed to Control.Invoke, which
    ''' takes a Delegate.
    ''' </summary>
    Private Delegate Sub VoidDelegate()

    ''' <summary>
    ''' In the click handler the awaits resume on the UI thread, so these calls normally run inline.
    ''' Exceptions from the action are logged and passed on to the caller.
    ''' </summary>
    Private Sub InvokeOnMainThread(action As VoidDelegate)
        Try
            ' Invoke blocks until the UI thread has run the action, so an exception thrown there
            ' comes back to this Catch and is rethrown to the caller.
            If InvokeRequired Then
                Invoke(action)
            Else
                action()
            End If
        Catch ex As Exception
            LogError($"Error in InvokeOnMainThread: {ex.Message}")
            Throw
        End Try
    End Sub

    Private Sub SetClipboardText(text As String)
        Try
            ' The Windows clipboard is reached only from the UI (STA) thread, so the call is
            ' routed through InvokeOnMainThread.
            InvokeOnMainThread(Sub() Clipboard.SetText(text))
        Catch ex As Exception
            LogError($"Error in SetClipboardText: {ex.Message}")
            Throw ' the number is not processed with the previous clipboard value
        End Try
    End Sub

    Private Sub EnsureDirectoryExists()
        Try
            If Not Directory.Exists(baseDirectory) Then
                Directory.CreateDirectory(baseDirectory)
                LogMessage($"Diretório base criado: {baseDirectory}")
            End If
        Catch ex As Exception
            LogMessage($"Erro ao criar diretório: {ex.Message}", True)
            MessageBox.Show($"Erro ao criar diretório: {ex.Message}",
                    "Erro de Inicialização", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Without this folder neither the log nor the AutoHotkey result file can be written,
            ' so a failure here ends the application after the message box.
            Application.Exit()
        End Try
    End Sub

    Private Sub CheckAhkEnvironment()
        Try
            LogMessage("Verificando ambiente AutoHotkey")

            ' Check if AHK scripts exist and copy them if needed
            Dim errorMessage = AhkScripts.VerifyRequiredFiles()

            ' VerifyRequiredFiles reports problems as text: a null or empty string means the check
            ' passed, and any other text is shown before the application exits.
            If Not String.IsNullOrEmpty(errorMessage) Then
                LogMessage($"Erro na verificação do AutoHotkey: {errorMessage}", True)
                MessageBox.Show(
                "Erro na verificação do ambiente AutoHotkey:" & vbCrLf & errorMessage,
                "Erro de Inicialização", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Application.Exit()
            End If

            LogMessage("Ambiente AutoHotkey verificado com sucesso")
        Catch ex As Exception
            LogMessage($"Erro ao verificar ambiente AutoHotkey: {ex.Message}", True)
            MessageBox.Show($"Erro ao verificar ambiente AutoHotkey: {ex.Message}",
                    "Erro de Inicialização", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try
    End Sub

    ''' <summary>
    ''' All three grids get the same settings: one selected row at a time, read-only with no user
    ''' adds or deletes, a fixed DPI-scaled row height and columns generated from the bound table.
    ''' </summary>
    Private Sub ConfigureGrids()
        ' Get current DPI for appropriate scaling
        Dim scaleFactor As Single = CurrentAutoScaleDimensions.Width / 96.0F
        Dim baseRowHeight As Integer = 22  ' Base row height for 96 DPI
        Dim scaledRowHeight As Integer = Math.Max(baseRowHeight, CInt(baseRowHeight * scaleFactor))

        ' Configure DataGridView1 for input table
        With DataGridView1
            ' Set default selection mode to FullRowSelect
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False

            ' Prevent adding, deleting and editing rows
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            ' InitializeDataGridViews depends on this, because it formats columns that exist only
            ' if binding generated them.
            .AutoGenerateColumns = True

            ' Set DPI-aware row height
            .RowTemplate.Height = scaledRowHeight
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

            ' Set column header auto-size mode
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        End With

        ' Configure DataGridView2 for not found results
        With DataGridView2
            ' Set default selection mode to FullRowSelect
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False

            ' Prevent adding, deleting and editing rows
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            .AutoGenerateColumns = True

            ' Set DPI-aware row height
            .RowTemplate.Height = scaledRowHeight
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

            ' Set column header auto-size mode
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        End With

        ' Configure DataGridView3 for found results
        With DataGridView3
            ' Set default selection mode to FullRowSelect
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False

            ' Prevent adding, deleting and editing rows
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            .AutoGenerateColumns = True

            ' Set DPI-aware row height
            .RowTemplate.Height = scaledRowHeight
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

            ' Set column header auto-size mode
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        End With
    End Sub

    ''' <summary>
    ''' Clearing the columns first means a repeated call ends with the same single schema instead of
    ''' duplicate columns.
    ''' </summary>
    Private Sub InitializeDataGridViews()
        ' Initialize Input DataTable and Grid
        dtInput.Columns.Clear()
        dtInput.Columns.Add("NUIPC", GetType(String))

        ' Bind to DataGridView directly
        DataGridView1.DataSource = Nothing
        ' Resetting DataSource to Nothing first makes the grid drop its old columns and regenerate
        ' them from the table schema.
        DataGridView1.DataSource = dtInput

        ' Set column header text and formatting
        If DataGridView1.Columns.Count > 0 Then
            DataGridView1.Columns(0).HeaderText = "NUIPC"
            DataGridView1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        ' Initialize Not Found DataTable and Grid
        dtNotFound.Columns.Clear()
        dtNotFound.Columns.Add("NUIPC", GetType(String))

        ' Bind to DataGridView directly
        DataGridView2.DataSource = Nothing
        DataGridView2.DataSource = dtNotFound

        ' Set column header text and formatting
        If DataGridView2.Columns.Count > 0 Then
            DataGridView2.Columns(0).HeaderText = "NUIPC"
            DataGridView2.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If

        ' Initialize Found DataTable and Grid
        dtFound.Columns.Clear()
        dtFound.Columns.Add("NUIPC", GetType(String))
        ' This order must match dtFound.Rows.Add(nuipc, parts(0), parts(1), parts(2)) in
        ' btnProcess_Click and the positional Columns(1) to Columns(3) header assignments below.
        dtFound.Columns.Add("Data Distribuição", GetType(String))
        dtFound.Columns.Add("Magistrado", GetType(String))
        dtFound.Columns.Add("Secção", GetType(String))

        ' Bind to DataGridView directly
        DataGridView3.DataSource = Nothing
        DataGridView3.DataSource = dtFound

        ' Set column header text and formatting
        If DataGridView3.Columns.Count > 0 Then
            DataGridView3.Columns(0).HeaderText = "NUIPC"
            DataGridView3.Columns(1).HeaderText = "Data Distribuição"
            DataGridView3.Columns(2).HeaderText = "Magistrado"
            DataGridView3.Columns(3).HeaderText = "Secção"

            For Each column As DataGridViewColumn In DataGridView3.Columns
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Next
        End If
    End Sub

    Private Sub LogMessage(message As String, Optional isError As Boolean = False)
        Try
            ' Fields are joined by " - ": timestamp, level, the Windows user name for errors only,
            ' then the message, e.g. "yyyy-MM-dd HH:mm:ss - ERROR - <user> - text".
            Dim logEntry = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} - {If(isError, "ERROR", "INFO")}{If(isError, " - " & Environment.UserName, "")} - {message}"

            ' One line per call. The empty Catch means a missing folder, a locked file or a full
            ' disk never interrupts the caller, and the entry is lost.
            File.AppendAllText(logPath, logEntry & vbCrLf)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub LogError(errorMessage As String)
        LogMessage(errorMessage, True)
    End Sub

    ' Progress update method with PDF scanning status
    Private Sub UpdatePdfStatus(currentPage As Integer, totalPagesCount As Integer)
        ' A call from another thread is re-sent through Invoke and returns early. On the UI thread
        ' the label is set and DoEvents lets it repaint, because the PDF import runs synchronously
        ' on the UI thread inside the import click handler.
        If InvokeRequired Then
            Invoke(New VoidDelegate(Sub() UpdatePdfStatus(currentPage, totalPagesCount)))
            Return
        End If

        ToolStripStatusLabel1.Text = $"A analisar PDF - página {currentPage} de {totalPagesCount}..."
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Walks every page in order, normalizes each pattern match and keeps the first occurrence of
    ''' each number, so the list comes back in document order without duplicates; status is updated
    ''' after each page.
    ''' </summary>
    Private Function ExtractCaseNumbersFromPdf(filePath As String, ByRef totalPages As Integer) As List(Of String)
        Dim results = New List(Of String)

        Try
            Using pdf As New PdfDocument(New PdfReader(filePath))
                totalPages = pdf.GetNumberOfPages()

                ' iText numbers pages from 1, so the loop runs from 1 to totalPages inclusive; a
                ' document with no pages returns an empty list.
                For pageNum = 1 To totalPages
                    ' Process each page
                    Dim page As PdfPage = pdf.GetPage(pageNum)

                    ' Get text from page using PdfTextExtractor
                    Dim strategy As ITextExtractionStrategy = New LocationTextExtractionStrategy()
                    ' A new strategy is created for each page so that each extraction returns only
                    ' that page's text, ordered by position on the page.
                    Dim pageText As String = PdfTextExtractor.GetTextFromPage(page, strategy)

                    ' Find all matches
                    Dim matches As MatchCollection = Regex.Matches(pageText, CaseNumberPattern)

                    ' CaseNumberPattern matches digits, a slash or hyphen, two digits, a dot, one
                    ' digit, then either five letters or a letter, a digit and three letters, with
                    ' an optional hyphen and letter. Spaces are allowed around the dot and before
                    ' the letter block.
                    For Each match As Match In matches
                        Dim caseNumber As String = match.Value.Trim()
                        ' Duplicates are compared after normalization, so "12-21.5ABCDE" and
                        ' "12/21 . 5ABCDE" both become "12/21.5ABCDE" and are kept once.
                        caseNumber = NormalizeCaseNumber(caseNumber)

                        ' Avoid duplicates
                        If Not results.Contains(caseNumber) Then
                            results.Add(caseNumber)
                        End If
                    Next

                    ' Update progress
                    UpdatePdfStatus(pageNum, totalPages)
                Next
            End Using
        Catch ex As Exception
            ' Any failure, including an unreadable or invalid file, is rethrown with a Portuguese
            ' prefix on the message and the original exception as InnerException.
            Throw New Exception($"Erro ao processar ficheiro PDF: {ex.Message}", ex)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Removes every space, then rewrites the part before the first dot as number/year with leading
    ''' zeros dropped. For example, "0123-21 . 5ABCDE" becomes "0123-21.5ABCDE", splits into
    ''' "0123-21" and "5ABCDE", and is rebuilt as "123/21.5ABCDE".
    ''' </summary>
    Private Function NormalizeCaseNumber(caseNumber As String) As String
        Try
            ' Remove spaces and convert to proper format
            Dim normalized = caseNumber.Replace(" ", "")
            Dim parts = normalized.Split("."c)

            ' Text with no dot comes back with its spaces removed and is otherwise unchanged.
            If parts.Length < 2 Then Return normalized

            ' Separate the main number part
            Dim mainNumber = parts(0)
            ' Only a split into exactly two pieces is rewritten; a main part with no separator, or
            ' with more than one, is kept as it is.
            Dim caseParts = mainNumber.Split({"/"c, "-"c})

            ' Rebuild the main number with a slash and a two-digit year
            If caseParts.Length = 2 Then
                ' Integer.Parse drops leading zeros. A digit run too long for Integer throws, and
                ' the Catch then returns the input exactly as received, spaces included.
                Dim number As String = Integer.Parse(caseParts(0)).ToString()
                Dim year As String = caseParts(1).PadLeft(2, "0"c)
                mainNumber = number & "/" & year
            End If

            ' The pieces after the first dot are joined again with dots, so that part of the
            ' number is not altered apart from the spaces already removed.
            Return mainNumber & "." & String.Join(".", parts.Skip(1))
        Catch ex As Exception
            LogError($"Error normalizing case number '{caseNumber}': {ex.Message}")
            Return caseNumber
        End Try

    End Function

    ''' <summary>
    ''' Resolves to ahk_result.txt in the same avulsos folder as baseDirectory. btnProcess_Click
    ''' deletes this file before each script run and polls for it afterwards.
    ''' </summary>
    Private Function GetAhkResultPath() As String
        Return Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location),
                            "avulsos",
                            "ahk_result.txt")
    End Function

    ''' <summary>
    ''' Task.Run moves the work to a pool thread, where InvokeRequired is true, so Clipboard.GetText
    ''' is sent back to the UI thread through Invoke. Any failure is logged and returns an empty
    ''' string instead of an exception.
    ''' </summary>
    Private Async Function GetClipboardTextAsync() As Task(Of String)
        Try
            ' Run on threadpool to avoid potential deadlocks
            Return Await Task.Run(Function()
                                      If InvokeRequired Then
                                          Return DirectCast(Invoke(New Func(Of String)(Function() Clipboard.GetText())), String)
                                      Else
                                          Return Clipboard.GetText()
                                      End If
                                  End Function)
        Catch ex As Exception
            LogError($"Error in GetClipboardTextAsync: {ex.Message}")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Rows are handled one at a time and in order. An exception in one row is logged, that NUIPC
    ''' goes to the not-found list, and the loop continues with the next row.
    ''' </summary>
    Private Async Sub btnProcess_Click(sender As Object, e As EventArgs) Handles btnProcess.Click
        If processing Then
            LogMessage("Tentativa de processamento durante execução")
            MessageBox.Show("Já existe um processamento em curso.",
                "Processamento em Curso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If dtInput.Rows.Count = 0 Then
            LogMessage("Tentativa de processamento sem dados")
            MessageBox.Show("Por favor importe dados primeiro.",
                "Sem Dados", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' Set inside the Try so that the Finally block always clears it and re-enables both
            ' buttons, even if the whole run fails.
            processing = True
            btnImport.Enabled = False
            btnProcess.Enabled = False

            ' Clear result tables but not the input table
            dtNotFound.Rows.Clear()
            dtFound.Rows.Clear()

            LogMessage($"Iniciando processamento de {dtInput.Rows.Count} registros")

            ' Configure progress bar
            ToolStripProgressBar1.Maximum = dtInput.Rows.Count
            ' Maximum equals the row count, so setting rowIndex + 1 after each row reaches it
            ' exactly on the last row.
            ToolStripProgressBar1.Value = 0

            ' Process each row
            For rowIndex As Integer = 0 To dtInput.Rows.Count - 1
                ' A DBNull cell converts to an empty string and is skipped without touching the
                ' progress bar or either result table.
                Dim nuipc As String = dtInput.Rows(rowIndex)(0).ToString()

                If String.IsNullOrEmpty(nuipc) Then
                    Continue For
                End If

                Try
                    ' Update status
                    ToolStripStatusLabel1.Text = $"A processar registo {rowIndex + 1} de {dtInput.Rows.Count}"

                    LogMessage($"Processando NUIPC: {nuipc}")

                    ' Force UI update
                    Application.DoEvents()

                    ' Get result path to check after execution
                    Dim resultPath = GetAhkResultPath()

                    ' Delete any existing result file before execution
                    If File.Exists(resultPath) Then
                        ' Removing a leftover file first means that a file found while polling was
                        ' written after this row started, not left over from the previous row.
                        File.Delete(resultPath)
                    End If

                    ' Set clipboard text BEFORE executing AHK script
                    SetClipboardText(nuipc)
                    ' Do not pause here or you will stack payloads on the clipboard
                    LogMessage($"Executando script AHK para NUIPC: {nuipc}")

                    ' Start AHK script
                    Await Task.Run(Function() AhkScripts.ExecuteScriptAsync(AhkScripts.ProcessarLinha, 15000))

                    ' Wait for AHK script to complete and create result file
                    ' Poll for result file every 1 second for up to 5 attempts
                    Dim hasResult As Boolean = False

                    ' Task.Run given a function that returns a Task unwraps it, so the await above
                    ' ends only when the script's own task completes. Polling then tries up to
                    ' five times, and every failed attempt, the last included, is followed by a
                    ' one-second wait, so a row with no usable result costs about five more
                    ' seconds.
                    For i As Integer = 1 To 5
                        LogMessage($"Tentativa {i} de ler resultados")

                        ' Check if result file exists
                        If File.Exists(GetAhkResultPath()) Then
                            Try
                                ' Gives the script another 200 ms after the file appears before
                                ' its contents are read.
                                Await Task.Delay(200)

                                ' Read the result
                                Dim resultContent = File.ReadAllText(resultPath, Encoding.GetEncoding(1252))
                                ' The file is deleted right after reading even if its content is
                                ' then rejected, so a later attempt in this loop succeeds only if
                                ' the file is written again.
                                File.Delete(resultPath)  ' Clean up after reading

                                Dim parts As String() = resultContent.Split("|"c)

                                ' Needs exactly three fields with the first two non-empty: "A|B|"
                                ' is accepted with an empty section, while "A||C" and "A|B|C|D"
                                ' are rejected. A trailing line break in the file stays in the
                                ' third field.
                                If parts.Length = 3 AndAlso
                                   Not String.IsNullOrEmpty(parts(0)) AndAlso
                                   Not String.IsNullOrEmpty(parts(1)) Then

                                    ' UI update on main thread
                                    InvokeOnMainThread(Sub()
                                                           dtFound.Rows.Add(nuipc, parts(0), parts(1), parts(2))
                                                       End Sub)

                                    LogMessage($"Dados Distribuidos: Data Distribuição={parts(0)}, Magistrado={parts(1)}, Secção={parts(2)}")
                                    hasResult = True
                                    ' Leaving here also skips the one-second wait of the current
                                    ' attempt.
                                    Exit For
                                End If
                            Catch ex As Exception
                                ' A read or delete error is logged, and the loop waits and checks
                                ' again on the next attempt.
                                LogMessage($"Erro ao ler arquivo de resultados: {ex.Message}", True)
                            End Try
                        End If

                        ' Wait a bit before trying again
                        Await Task.Delay(1000)
                    Next

                    ' If no result after 5 attempts, add to not-found list
                    If Not hasResult Then
                        ' UI update on main thread
                        InvokeOnMainThread(Sub()
                                               dtNotFound.Rows.Add(nuipc)
                                           End Sub)
                        LogMessage($"Papeis não Distribuidos para NUIPC: {nuipc}")
                    End If

                    ' Update progress bar
                    InvokeOnMainThread(Sub()
                                           ' Only rows that were actually processed set the bar; a
                                           ' skipped empty row is covered when the next processed
                                           ' row sets its own index.
                                           ToolStripProgressBar1.Value = rowIndex + 1
                                       End Sub)

                    ' Pause between records
                    Await Task.Delay(500)

                Catch ex As Exception
                    ' UI update on main thread
                    InvokeOnMainThread(Sub()
                                           ' Any exception for this row lands here, including a
                                           ' clipboard failure rethrown by SetClipboardText, and
                                           ' the NUIPC is recorded as not found.
                                           dtNotFound.Rows.Add(nuipc)
                                       End Sub)
                    LogMessage($"Erro ao processar NUIPC {nuipc}: {ex.Message}", True)
                End Try
            Next

            ' UI updates at the end of processing
            InvokeOnMainThread(Sub()
                                   ToolStripStatusLabel1.Text = "Processamento concluído"
                                   ' Both result tables were cleared when this run started, so
                                   ' these counts cover only the current run.
                                   MessageBox.Show($"Processamento concluído.{vbCrLf}Distribuidos: {dtFound.Rows.Count}{vbCrLf}Não Distribuidos: {dtNotFound.Rows.Count}",
                                                 "Concluído", MessageBoxButtons.OK, MessageBoxIcon.Information)
                               End Sub)

            LogMessage($"Processamento concluído. Distribuidos: {dtFound.Rows.Count}, Não Distribuidos: {dtNotFound.Rows.Count}")
        Catch ex As Exception
            LogMessage($"Erro durante o processamento: {ex.Message}", True)
            MessageBox.Show($"Erro durante o processamento: {ex.Message}",
                "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Use InvokeOnMainThread for final UI updates
            InvokeOnMainThread(Sub()
                                   processing = False
                                   btnImport.Enabled = True
                                   btnProcess.Enabled = True
                                   ToolStripProgressBar1.Value = 0
                               End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' The lowercased extension of the chosen file picks the importer. Each importer starts by
    ''' emptying dtInput, so an import replaces the list instead of extending it, and a failure
    ''' partway through leaves the rows added before it.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        If processing Then
            MessageBox.Show("Por favor aguarde que o processamento atual termine.",
            "Processamento em Curso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Using openFileDialog As New OpenFileDialog()
            ' Use same base directory for consistency
            openFileDialog.InitialDirectory = baseDirectory
            openFileDialog.Filter =
                "Todos os ficheiros suportados|*.txt;*.xlsx;*.xls;*.pdf|" &
                "Ficheiros de texto (*.txt)|*.txt|" &
                "Ficheiros Excel (*.xlsx;*.xls)|*.xlsx;*.xls|" &
                "Ficheiros PDF (*.pdf)|*.pdf|" &
                "Todos os ficheiros (*.*)|*.*"
            openFileDialog.FilterIndex = 1

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Try
                    LogMessage($"Importando arquivo: {openFileDialog.FileName}")
                    Cursor = Cursors.WaitCursor

                    ' Update UI without delay
                    ToolStripStatusLabel1.Text = "A importar dados..."
                    ' DoEvents repaints the status label before the import, which then runs
                    ' synchronously on the UI thread.
                    Application.DoEvents()

                    'Import file based on extension
                    Select Case Path.GetExtension(openFileDialog.FileName).ToLower()
                        Case ".txt"
                            ImportTextFile(openFileDialog.FileName)
                        Case ".xlsx", ".xls"
                            ImportExcelFile(openFileDialog.FileName)
                        Case ".pdf"
                            ImportPdfFile(openFileDialog.FileName)
                        ' Reached through the "all files" filter; dtInput is left unchanged.
                        Case Else
                            LogMessage($"Formato de arquivo não suportado: {openFileDialog.FileName}", True)
                            MessageBox.Show("Formato de ficheiro não suportado", "Erro de Importação",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Select

                    LogMessage($"Importação concluída: {dtInput.Rows.Count} registros")
                    ToolStripStatusLabel1.Text = $"Importados {dtInput.Rows.Count} registos"
                Catch ex As Exception
                    LogMessage($"Erro na importação: {ex.Message}", True)
                    MessageBox.Show($"Erro ao importar ficheiro: {ex.Message}", "Erro de Importação",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ToolStripStatusLabel1.Text = "Falha na importação"
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads one NUIPC per line in code page 1252. Surrounding whitespace is trimmed, empty and
    ''' whitespace-only lines are skipped, and duplicates are kept in file order.
    ''' </summary>
    Private Sub ImportTextFile(filePath As String)
        dtInput.Rows.Clear()

        Using reader As New StreamReader(filePath, Encoding.GetEncoding(1252))
            While Not reader.EndOfStream
                Dim line As String = reader.ReadLine()
                If String.IsNullOrEmpty(line) Then Continue While

                line = line.Trim()
                ' The second test catches lines that held only whitespace before Trim.
                If String.IsNullOrEmpty(line) Then Continue While

                dtInput.Rows.Add(line)
            End While
        End Using
    End Sub

    Private Sub ImportExcelFile(filePath As String)
        dtInput.Rows.Clear()
        ' .xlsx files use the ACE 12.0 provider and any other extension uses Jet 4.0, and the
        ' matching OLE DB provider must be installed. HDR=YES treats row 1 as column names, so the
        ' first row is never imported. IMEX=1 reads mixed-type columns as text.
        Dim sConnectionString As String = String.Empty

        Try
            LogMessage($"Importando arquivo Excel: {filePath}")

            ' Determine Excel format by file extension
            If Path.GetExtension(filePath).ToLower() = ".xlsx" Then
                ' Excel 2007 or later
                sConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filePath & ";Extended Properties='Excel 12.0 Xml;HDR=YES;IMEX=1'"
            Else
                ' Legacy Excel format
                sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filePath & ";Extended Properties='Excel 8.0;HDR=YES;IMEX=1'"
            End If

            Using objConn As New OleDbConnection(sConnectionString)
                objConn.Open()
                LogMessage("Conexão com Excel estabelecida")

                ' Create DataTable and get the first sheet name
                Dim dt As New DataTable()
                ' The sheet read is the first entry in the provider's table list, and the provider
                ' decides that order.
                Dim schemaTable As DataTable = objConn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)

                If schemaTable Is Nothing OrElse schemaTable.Rows.Count = 0 Then
                    Throw New Exception("Nenhuma planilha encontrada no arquivo")
                End If

                Dim firstSheetName As String = schemaTable.Rows(0)("TABLE_NAME").ToString()
                LogMessage($"Lendo planilha: {firstSheetName}")

                ' Query first sheet data
                Using objCmdSelect As New OleDbCommand("SELECT * FROM [" & firstSheetName & "]", objConn)
                    Using objAdapter1 As New OleDbDataAdapter(objCmdSelect)
                        objAdapter1.Fill(dt)
                    End Using
                End Using

                ' Process only first column 
                For Each row As DataRow In dt.Rows
                    ' Only column 0 is used; null cells and cells that are empty after trimming
                    ' are skipped, and duplicates are kept.
                    If Not row.IsNull(0) Then ' Use first column
                        Dim value As String = row(0).ToString().Trim()
                        If Not String.IsNullOrEmpty(value) Then
                            dtInput.Rows.Add(value)
                        End If
                    End If
                Next

                LogMessage($"Importação Excel concluída: {dtInput.Rows.Count} registros")
            End Using
        Catch ex As Exception
            LogMessage($"Erro na importação Excel: {ex.Message}", True)
            Throw
        End Try
    End Sub

    Private Sub ImportPdfFile(filePath As String)
        Try
            dtInput.Rows.Clear()
            LogMessage($"Iniciando importação de PDF: {filePath}")

            ' Extract case numbers
            Dim totalPages As Integer = 0
            ToolStripStatusLabel1.Text = "A analisar PDF..."
            Application.DoEvents()

            ' Unlike the text and Excel importers, the numbers arrive already normalized and
            ' without duplicates.
            Dim caseNumbers As List(Of String) = ExtractCaseNumbersFromPdf(filePath, totalPages)

            ' Add unique case numbers to input grid
            For Each caseNumber In caseNumbers
                dtInput.Rows.Add(caseNumber)
            Next

            LogMessage($"Importação PDF concluída. Distribuidos {caseNumbers.Count} números de processo em {totalPages} páginas")
            ToolStripStatusLabel1.Text = $"Importados {caseNumbers.Count} números de processo do PDF"
        Catch ex As Exception
            LogMessage($"Erro na importação do PDF: {ex.Message}", True)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ReleaseComObject drops this wrapper's reference to the COM object. The Finally block then
    ''' forces a garbage collection and waits for finalizers, so other wrappers that are no longer
    ''' referenced are released as well.
    ''' </summary>
    Private Sub ReleaseObject(obj As Object)
        Try
            If obj IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            End If
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
            LogMessage("Erro ao liberar objeto COM: " & ex.Message, True)
        Finally
            ' Runs even when the release fails, so each call ends with a full collection.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Requires Excel to be installed for Interop. Writes a header row of column names and one row
    ''' per found entry, then saves the workbook to avulsos as
    ''' &lt;prefix&gt;_Distribuidos_&lt;yyyyMMdd_HHmmss&gt;.xlsx. The inner Finally closes and
    ''' releases whatever Excel objects were created.
    ''' </summary>
    Private Sub btnExportFound_Click(sender As Object, e As EventArgs) Handles btnExportFound.Click
        If dtFound.Rows.Count = 0 Then
            LogMessage("Tentativa de exportar lista vazia de Distribuidos")
            MessageBox.Show("Não existem dados para exportar.",
            "Sem Dados", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' Get filename base from text box, minimal validation
            Dim baseFileName As String = If(String.IsNullOrEmpty(txtFilePrefix.Text), "Lista001", txtFilePrefix.Text)

            ' Use only .xlsx extension
            Dim sFilePath As String = Path.Combine(baseDirectory,
    $"{baseFileName}_Distribuidos_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx")

            LogMessage($"Iniciando exportação Excel para: {sFilePath}")
            Cursor = Cursors.WaitCursor

            ' Update UI
            ToolStripStatusLabel1.Text = "A exportar dados para Excel..."
            Application.DoEvents()

            ' Create Excel application objects with null handling
            Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
            Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

            Try
                ' Create new Excel instance
                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xlApp.Visible = False

                ' Create new workbook and add data
                xlWorkBook = xlApp.Workbooks.Add()
                ' Worksheets is indexed from 1, so this is the first sheet of the new workbook.
                xlWorkSheet = xlWorkBook.Worksheets(1)

                ' Add headers
                For i As Integer = 0 To dtFound.Columns.Count - 1
                    ' Excel rows and columns start at 1: table column i goes to row 1, column i +
                    ' 1.
                    xlWorkSheet.Cells(1, i + 1).Value = dtFound.Columns(i).ColumnName
                Next

                ' Format headers
                With xlWorkSheet.Range(xlWorkSheet.Cells(1, 1), xlWorkSheet.Cells(1, dtFound.Columns.Count))
                    .Font.Bold = True
                    .Interior.Color = RGB(200, 200, 200)
                End With

                ' Add data rows
                For rowIndex As Integer = 0 To dtFound.Rows.Count - 1
                    For colIndex As Integer = 0 To dtFound.Columns.Count - 1
                        ' Data starts at row 2, below the headers, so dtFound row 0, column 0
                        ' lands in cell (2, 1).
                        xlWorkSheet.Cells(rowIndex + 2, colIndex + 1).Value = dtFound.Rows(rowIndex)(colIndex)
                    Next
                Next

                ' Auto-fit columns
                xlWorkSheet.UsedRange.Columns.AutoFit()

                ' Save as xlsx
                xlWorkBook.SaveAs(sFilePath)

                LogMessage($"Exportação Excel concluída com sucesso: {dtFound.Rows.Count} registros")
                MessageBox.Show($"Dados exportados com sucesso para {sFilePath}",
            "Exportação Concluída", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                ' Cleanup: workbook, worksheet, then Excel
                If xlWorkBook IsNot Nothing Then
                    ' Closed without saving because SaveAs has already written the file; if SaveAs
                    ' failed, nothing partial is saved.
                    xlWorkBook.Close(False)
                    ReleaseObject(xlWorkBook)
                End If

                If xlWorkSheet IsNot Nothing Then
                    ReleaseObject(xlWorkSheet)
                End If

                If xlApp IsNot Nothing Then
                    xlApp.Quit()
                    ReleaseObject(xlApp)
                End If

                Cursor = Cursors.Default
                ToolStripStatusLabel1.Text = "Exportação concluída"
            End Try

        Catch ex As Exception
            LogMessage($"Erro na exportação Excel: {ex.Message}", True)
            MessageBox.Show($"Erro ao exportar dados: {ex.Message}",
        "Erro de Exportação", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Reset here as well because an exception thrown before the inner Try, for example
            ' while building the path, never reaches its Finally.
            Cursor = Cursors.Default
            ToolStripStatusLabel1.Text = "Erro na exportação"
        End Try
    End Sub

    Private Sub btnExportNotFound_Click(sender As Object, e As EventArgs) Handles btnExportNotFound.Click
        If dtNotFound.Rows.Count = 0 Then
            LogMessage("Tentativa de exportar lista vazia de não Distribuidos")
            MessageBox.Show("Não existem dados para exportar.",
               "Sem Dados", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Not-found rows are written as plain text through ExportToFile instead of Excel.
        ExportToFile(dtNotFound, "naoDistribuidos")
    End Sub

    ''' <summary>
    ''' Writes tab-separated text with no header. Every value, the last included, is followed by a
    ''' tab, and each row ends with a line break, so a one-column row "X" is written as X, tab,
    ''' CRLF. The file is saved in code page 1252 as
    ''' &lt;prefix&gt;_&lt;suffix&gt;_&lt;yyyyMMdd_HHmmss&gt;.txt in avulsos.
    ''' </summary>
    Private Sub ExportToFile(dt As DataTable, suffix As String)
        Try
            Dim baseFileName As String = If(String.IsNullOrEmpty(txtFilePrefix.Text), "Lista001", txtFilePrefix.Text)
            Dim sFilePath As String = IO.Path.Combine(baseDirectory,
                $"{baseFileName}_{suffix}_{DateTime.Now:yyyyMMdd_HHmmss}.txt")

            LogMessage($"Iniciando exportação para: {sFilePath}")

            ' Generate output file
            Dim sOutput As New StringBuilder()

            ' Data - no headers or separators
            For Each row As DataRow In dt.Rows
                For Each item As Object In row.ItemArray
                    sOutput.Append(item.ToString()).Append(vbTab)
                Next
                sOutput.AppendLine()
            Next

            ' Write to file
            File.WriteAllText(sFilePath, sOutput.ToString(), Encoding.GetEncoding(1252))

            LogMessage($"Exportação concluída com sucesso: {dt.Rows.Count} registros")
            MessageBox.Show($"Dados exportados com sucesso para {sFilePath}",
                "Exportação Concluída", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            LogMessage($"Erro na exportação: {ex.Message}", True)
            MessageBox.Show($"Erro ao exportar dados: {ex.Message}",
                "Erro de Exportação", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
