Imports System.IO

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form
    Implements IExportUi

    Private Async Sub btnLocalFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLocalFolder.Click

        'Abrir novo PDF:
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Filter = "Ficheiros PDF (*.pdf)|*.pdf"
        openFileDialog.Title = "Selecionar um Ficheiro PDF"

        ' An empty or missing saved folder makes Directory.Exists return False, so the dialog
        ' falls back to Documents.
        Dim initialDirectory As String = My.Settings.LastOpenedFolder
        If Directory.Exists(initialDirectory) Then
            openFileDialog.InitialDirectory = initialDirectory
        Else
            openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If


        ' Caso o utilizador selecione um Ficheiro:
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            ' The folder is saved right away, so the next dialog starts there even if later steps
            ' fail.
            My.Settings.LastOpenedFolder = Path.GetDirectoryName(openFileDialog.FileName)
            My.Settings.Save()

            ' Results from the previous file are cleared first, so an early return never leaves
            ' stale matches on screen.
            lstResults.Items.Clear()
            lstResultsRef.Items.Clear()
            txtResultDetailsRef.Clear()
            txtResultDetails.Clear()

            ' Obtém o caminho do ficheiro selecionado
            Dim selectedFilePath As String = openFileDialog.FileName
            Dim TempDir As String = txtStrHeaderExport.Text
            Dim targetFilePath As String

            ' Limpar a Pasta Temporaria
            Try

                ' Eliminar todos os ficheiros na pasta temporária
                Dim filesTemp As String() = Directory.GetFiles(TempDir)
                ' Only top-level files are removed, not subfolders. If a delete fails, the error
                ' is only logged and the copy still goes ahead. A file picked from this folder is kept.
                For Each fileTemp As String In filesTemp
                    If FileNaming.IsSameFile(fileTemp, selectedFilePath) Then Continue For
                    File.Delete(fileTemp)
                Next
                AppLogger.Info("Todos os ficheiros na pasta temporária foram eliminados com sucesso.")
            Catch ex As Exception
                AppLogger.Info($"Erro ao eliminar ficheiros na pasta temporária: {ex.Message}")
            End Try

            ' Copia o ficheiro selecionado para a pasta temporária com o nome correto
            targetFilePath = Path.Combine(TempDir, Path.GetFileName(selectedFilePath))
            Try
                ' Overwrite is on because a file with the same name can survive a failed cleanup.
                If Not FileNaming.IsSameFile(targetFilePath, selectedFilePath) Then File.Copy(selectedFilePath, targetFilePath, True)
                AppLogger.Info($"Ficheiro copiado para: {targetFilePath}")
            Catch ex As Exception
                AppLogger.Info($"Erro ao copiar ficheiro para a pasta temporária: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Criar ficheiro 001-email.mht na pasta temporária com texto "MIME-Version: 1.0"
            Dim mhtPath As String = Path.Combine(TempDir, "001-email.mht")
            Try
                File.WriteAllText(mhtPath, "MIME-Version: 1.0")
                AppLogger.Info($"Ficheiro 001-email.mht criado em: {mhtPath}")
            Catch ex As Exception
                AppLogger.Info($"Erro ao criar ficheiro 001-email.mht: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Ativar botão de radio para digitalização
            rdoDigitalizacao.Checked = True

            ' Extrair patterns do ficheiro de texto
            Dim pdfText As String
            Try
                ' Text is read from the working copy, not from the file the user picked.
                pdfText = PDFProcessor.ExtractTextFromPDF(targetFilePath)

            Catch ex As Exception
                AppLogger.Info($"Erro ao extrair texto do PDF: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Caminhos para os ficheiros de configuração de padrões
            Dim patternFilePath As String = Path.Combine(InstallationManager.ConfigPath, "regex_nuipc.txt")
            Dim patternRefFilePath As String = Path.Combine(InstallationManager.ConfigPath, "regex_ref.txt")

            Dim patterns(), patternsRef() As String
            Try
                patterns = System.IO.File.ReadAllLines(patternFilePath)
                patternsRef = System.IO.File.ReadAllLines(patternRefFilePath)
            Catch ex As Exception
                AppLogger.Info($"Erro ao ler ficheiros de padrões: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Obter resultados da pesquisa dos padroes de nuipc e ref
            Dim emailProcessor As New EmailContentProcessor(Me)
            ' The nuipc patterns run first, then the ref patterns. Blank lines in either file are
            ' passed on as patterns.
            For Each pattern As String In patterns.Concat(patternsRef)
                emailProcessor.SearchPattern(pattern, Path.GetFileName(targetFilePath), pdfText, Me, patternsRef, True)
            Next

            ' Caso tenha mensagens com ref:
            If lstResultsRef.Items.Count > 0 Then
                ' Only the first match is used, in upper case. btnExecuteD_Click later reads
                ' txtResultDetails as the nuipc.
                txtResultDetailsRef.Text = lstResultsRef.Items(0).ToString.ToUpper()
            End If

            If lstResults.Items.Count > 0 Then
                txtResultDetails.Text = lstResults.Items(0).ToString().ToUpper()
            End If

            ' Input and output are the same path, so the header is written into the working copy
            ' in place.
            Try
                ' Atualizar o PDF para indicar que é digitalização
                Dim headerInfo As HeaderInfo = GetCurrentHeaderInfo()
                headerInfo.IsDigitalizacao = True ' Adiciona um campo na HeaderInfo para indicar digitalização

                ' Adicionar metadados ao PDF
                ConverterEmail.ConvertEmailToPDF(targetFilePath, targetFilePath, headerInfo)

                AppLogger.Info("PDF processado com sucesso.")
            Catch ioEx As IOException
                AppLogger.Info($"Erro de acesso ao arquivo: {ioEx.Message}")
                Return ' Saída antecipada em caso de erro
            Catch ex As Exception
                AppLogger.Info($"Erro ao processar PDF: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Exibir o PDF no WebView2
            Dim displayCopyPath As String = Path.Combine(Path.GetTempPath(), "display_copy.pdf")
            ' The viewer gets a separate copy in the system temp folder, overwritten on each run,
            ' so the working file in TempDir is never held open by the viewer.
            Try
                ' Copia o ficheiro final para o diretório temporário onde o WebView pode acedê-lo

                File.Copy(targetFilePath, displayCopyPath, True)

                AppLogger.Info($"Cópia para exibição criada em: {displayCopyPath}")
            Catch ex As Exception
                AppLogger.Info($"Erro ao criar cópia para exibição: {ex.Message}")
                Return ' Saída antecipada em caso de erro
            End Try

            ' Exibir o PDF no WebView2
            Try
                ' A failure here is only logged, so the tab switch below still happens even when
                ' the viewer shows nothing.
                Await DisplayPDFInWebView2(displayCopyPath)
                AppLogger.Info("PDF exibido com sucesso no WebView2")
            Catch ex As Exception
                AppLogger.Info($"Erro ao exibir PDF: {ex.Message}")
            End Try

            TabControl1.SelectedTab = TabPage6 ' Seleciona o separador 6
        End If

    End Sub

    Private Async Function DisplayPDFInWebView2(ByVal pdfPath As String) As Task
        ' Certifique-se de que o WebView2 está inicializado antes de tentar usá-lo
        If WebView2_1.CoreWebView2 Is Nothing Then
            ' CoreWebView2 stays Nothing until this initialisation finishes, so Navigate below
            ' would fail without it.
            Await WebView2_1.EnsureCoreWebView2Async(Nothing)
        End If

        ' Cria um arquivo HTML simples que incorpora o PDF
        Dim htmlPath As String = Path.Combine(Path.GetTempPath(), "pdfviewer.html")
        ' The file URI is HTML-encoded because the page puts it in a single-quoted attribute. New
        ' Uri needs an absolute path, which the temp-folder path always is.
        Dim htmlContent As String = $"<html><body><embed src='{System.Net.WebUtility.HtmlEncode(New Uri(pdfPath).AbsoluteUri)}' type='application/pdf' width='100%' height='100%' /></body></html>"

        ' Escreve o conteúdo HTML no arquivo
        System.IO.File.WriteAllText(htmlPath, htmlContent)

        ' Navega até o arquivo HTML
        WebView2_1.CoreWebView2.Navigate(New Uri(htmlPath).AbsoluteUri)

        ' Adiciona um manipulador de evento para quando a navegação for concluída
        AddHandler WebView2_1.CoreWebView2.NavigationCompleted, AddressOf OnPdfDisplayCompleted

    End Function


    Private Async Sub btnExecuteD_Click(sender As Object, e As EventArgs) Handles btnExecuteD.Click

        Dim pdfPath As String
        nstrnuipc = txtResultDetails.Text
        nstrHeaderText = txtnstrHeaderText.Text

        ' Increment execute count
        StatsTracker.Instance.IncrementExecuteCount()

        ' Reset the selected option
        _selectedOption = ""
        pdfPath = ""

        ' Retrieve the selected radio button value
        If rdoPrint.Checked Then
            _selectedOption = "Print"
        ElseIf rdoEmail.Checked Then
            _selectedOption = "Email"
        ElseIf rdoEmail1.Checked Then
            _selectedOption = "Email1"
        ElseIf rdoDontPrint.Checked Then
            _selectedOption = "DontPrint"
        ElseIf rdoDigitalizacao.Checked Then
            _selectedOption = "Digitalizacao" ' Adiciona suporte para Digitalização
        Else
            ' This return happens before the Try, so the form stays open and the script does not
            ' run.
            MsgBox("Por favor, marque uma opção.")
            Return
        End If

        ' Save and merge emails into PDF
        Try
            Try
                btnExecute.Enabled = False
                btnExecutefull.Enabled = False
                btnExecuteD.Enabled = False
                ' The header has to be refreshed before merging so the merged PDF uses the current
                ' values.
                UpdateHeaderInfo()
                pdfPath = Await fileProcessor.SaveAndMergeEmailsAsync()

                ' An empty path counts as a failure. LastError is shown when present, otherwise a
                ' generic message.
                If String.IsNullOrEmpty(pdfPath) Then
                    Throw New Exception(If(fileProcessor.LastError <> "", fileProcessor.LastError, "Failed to save and merge emails."))
                End If

                ' Perform actions based on selected options
                Select Case _selectedOption
                    Case "Print"
                        fileProcessor.PrintPDF(pdfPath)
                    Case "Email"
                        ' "Email" both prints and emails; "Email1" only emails. "Digitalizacao"
                        ' falls to Case Else and does neither.
                        fileProcessor.PrintPDF(pdfPath)
                        fileProcessor.EmailPDF(pdfPath, nstrHeaderText)
                    Case "Email1"
                        fileProcessor.EmailPDF(pdfPath, nstrHeaderText)
                    Case "DontPrint"
                        ' Do nothing, as the option DontPrint means no action is required here
                    Case Else
                        ' Do nothing special
                End Select

                ' Update radio button colors before executing AutoHotkey script
                UpdateRadioButtonColors()

                _tabName = MainForm.Instance.TabControl.SelectedTab.Text
                ' Set only when merging and the actions succeeded.
                _executeFullAfterClose = True
            Catch ex As Exception
                MessageBox.Show($"An error occurred: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            btnExecute.Enabled = True
            btnExecutefull.Enabled = True
            btnExecuteD.Enabled = True
            ' The Finally runs on success and on failure alike, so the form always closes and
            ' ExecuteAfterCloseD always runs after a merge attempt.
            Me.Close()
            ' Execute Script AHK 2
            ExecuteAfterCloseD()
        End Try

    End Sub

    ''' <summary>
    ''' This is an Async Sub that callers cannot await, so every exception has to be caught and
    ''' logged here.
    ''' </summary>
    Private Async Sub ExecutefullD()
        Try
            ' Aguarde 1 segundo antes de executar o script
            Await Task.Delay(1000)

            ' Execute script UploadPdfD.ahk only; its own waits can take about 22 s, so it gets 30 s.
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdfD, 30000)

        Catch ex As Exception
            LogError($"Error in ExecutefullD: {ex.Message}")
        End Try
    End Sub

End Class
