' Hosts an HTML page and answers the JSON messages it posts. HandleMessage routes each action to a
' handler, which reads or writes small text files under InstallationManager.ConfigPath, runs
' scripts through AhkScripts, or posts results back with PostJson. The form also implements
' IExportUi, so during RunExport a FileProcessor pulls paths, header data, progress updates and
' password prompts from this window. Shared state ties the steps together. StoreInputs fills
' _inputs from the page, ImportLocalPdf and RunExport set _selectedOption and _digiType, and
' CreateHeaderInfo reads all three. PrefillDetection values are sent to the page when it asks for
' its configuration. An export stores the inputs, merges the PDF, then prints or e-mails it
' according to the chosen option, saves that option, closes the window and starts the trailing
' automation.
Imports System.IO
Imports System.Text
Imports System.Text.Json
Imports System.Threading
Imports System.Text.RegularExpressions

''' <summary>BETA host for the HTML "Email Export" page.</summary>
Public Class ExportEmailBetaForm
    Inherits HtmlHostForm
    Implements IExportUi

    Public Sub New()
        MyBase.New("ExportEmailBeta.html", "Exportar Email para PDF (beta)", 761, 739)
    End Sub

    ''' <summary>
    ''' Loaded lazily by Cfg on first use. RunExport replaces it with a fresh ConfigModel.Load, so
    ''' an export uses the settings as they are saved at that moment.
    ''' </summary>
    Private _config As ConfigModel
    ''' <summary>
    ''' Keys compare case-insensitively. Only StoreInputs and ImportLocalPdf (for "nuipcExport")
    ''' write to it, and Inp reads it, returning "" for any absent key.
    ''' </summary>
    Private ReadOnly _inputs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' PrefillDetection coalesces every argument, so these four fields hold "" or an empty array
    ''' rather than Nothing, and loadConfig can test Length without a null check.
    ''' </summary>
    Private _prefillNuipc As String = ""
    Private _prefillRef As String = ""
    Private _prefillNuipcs As String() = {}
    Private _prefillRefs As String() = {}
    ''' <summary>
    ''' Set by ImportLocalPdf and RunExport. CreateHeaderInfo compares it case-insensitively with
    ''' "Digitalizacao" to set IsDigitalizacao.
    ''' </summary>
    Private _selectedOption As String = ""
    Private _digiType As String = ""
    ''' <summary>
    ''' Virtual host name mapped onto ExportPath in OnCoreInitialized. ImportLocalPdf builds https
    ''' URLs on this host so the page can display PDFs from the work folder.
    ''' </summary>
    Private Const PdfHost As String = "ojpdf.local"

    ''' <summary>
    ''' Always placed in the checked set that TipoPapelChecked returns. SetTipoPapel cannot toggle
    ''' it, and LoadLastTipoPapel falls back to it.
    ''' </summary>
    Private Const DefaultTipoPapel As String = "E-Mail - Recibos"
    ' Immutable default items shown at the top of the digitalization combo list;
    ' persisted custom items follow.
    Private Shared ReadOnly DigiDefaults As String() =
        {"Existe Suporte Fisico", "n.º 13 do art. 144 do CPC"}

    ''' <summary>
    ''' The export folder is created before it is mapped, so the mapping targets an existing
    ''' directory. Any failure is only logged and the window carries on, but showPdf URLs on PdfHost
    ''' would then have no folder behind them.
    ''' </summary>
    Protected Overrides Sub OnCoreInitialized()
        Try
            Directory.CreateDirectory(ExportPath)
            MapVirtualHost(PdfHost, ExportPath)
        Catch ex As Exception
            AppLogger.Error("MapVirtualHost failed", ex)
        End Try
    End Sub

    Public Sub PrefillDetection(nuipc As String, reference As String,
                                Optional nuipcs As String() = Nothing,
                                Optional refs As String() = Nothing)
        ' Nothing arguments become "" or an empty array. ResetDetection relies on this by passing
        ' only the two strings.
        _prefillNuipc = If(nuipc, "")
        _prefillRef = If(reference, "")
        _prefillNuipcs = If(nuipcs, {})
        _prefillRefs = If(refs, {})
    End Sub

    ' The detection this window holds; the search in a PDF is frmPesquisaN's, as in ImportLocalPdf.
    Public ReadOnly Property DetectedNuipc As String Implements IExportUi.DetectedNuipc
        Get
            Return _prefillNuipc
        End Get
    End Property

    Public ReadOnly Property DetectedRef As String Implements IExportUi.DetectedRef
        Get
            Return _prefillRef
        End Get
    End Property

    Public ReadOnly Property DetectedNuipcList As String() Implements IExportUi.DetectedNuipcList
        Get
            Return _prefillNuipcs
        End Get
    End Property

    Public ReadOnly Property DetectedRefList As String() Implements IExportUi.DetectedRefList
        Get
            Return _prefillRefs
        End Get
    End Property

    Public Sub ResetDetection() Implements IExportUi.ResetDetection
        ' The optional arrays default to Nothing, which PrefillDetection turns into empty arrays,
        ' so this single call clears all four detection values.
        PrefillDetection("", "")
    End Sub

    ''' <summary>
    ''' Delegates the search to the shared frmPesquisaN instance. Its NUIPC and reference lists are
    ''' copied into this window before that instance is reset, so the result survives the reset and
    ''' the shared form starts clean on its next use.
    ''' </summary>
    Public Function DetectFromPdf(destFilePath As String) As (String, String) Implements IExportUi.DetectFromPdf
        Dim frm = frmPesquisaN.Instance
        Dim found = frm.DetectFromPdf(destFilePath)
        PrefillDetection(found.Item1, found.Item2, frm.DetectedNuipcList, frm.DetectedRefList)
        frm.ResetDetection()
        Return found
    End Function

    ''' <summary>
    ''' Actions that match no Case are ignored silently.
    ''' </summary>
    Protected Overrides Sub HandleMessage(action As String, message As JsonElement)
        Select Case action
            Case "loadConfig"
                PostJson(New With {.type = "version", .text = "OJMail  v" & Me.GetType().Assembly.GetName().Version.ToString()})
                PostJson(New With {.type = "config", .data = ConfigModel.Load()})
                ' LoadSelectedOption always returns one of five known values, with "DontPrint" as
                ' the fallback.
                PostJson(New With {.type = "selectTipo", .value = LoadSelectedOption()})
                ' The detection is sent only when something was pre-filled, for example by a
                ' PrefillDetection call made before the page loaded. With nothing detected, the
                ' page keeps its own fields.
                If _prefillNuipc <> "" OrElse _prefillRef <> "" _
                        OrElse _prefillNuipcs.Length > 0 OrElse _prefillRefs.Length > 0 Then
                    PostJson(New With {.type = "detection", .nuipc = _prefillNuipc, .reference = _prefillRef,
                                       .nuipcs = _prefillNuipcs, .refs = _prefillRefs})
                End If
            Case "saveConfig"
                Dim data = message.GetProperty("data")
                ' Case-insensitive matching lets the page's property casing bind to ConfigModel's
                ' property names. Only the saved file changes here; _config keeps its old value
                ' until Cfg or RunExport loads again.
                Dim config = JsonSerializer.Deserialize(Of ConfigModel)(
                    data.GetRawText(),
                    New JsonSerializerOptions With {.PropertyNameCaseInsensitive = True})
                config.Save()
                AppLogger.Info("Config saved from beta HTML window.")
                PostJson(New With {.type = "configSaved"})
            Case "buildPattern"
                Try
                    Dim example = MsgStr(message, "example").Trim()
                    ' The example text is trimmed first. If "mode" is missing or is not an
                    ' integer, GetProperty or GetInt32 throws, and the Catch below reports that as
                    ' a pattern error.
                    Dim result = ReferencePatternBuilder.Build(example, message.GetProperty("mode").GetInt32())
                    ' A non-Nothing ErrorMessage means the example was rejected. The user sees a
                    ' warning and nothing is posted, so the page keeps its previous pattern.
                    If result.ErrorMessage IsNot Nothing Then
                        MessageBox.Show(Me, result.ErrorMessage, "Entrada inválida",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        PostJson(New With {.type = "patternBuilt", .pattern = result.Pattern})
                    End If
                Catch ex As Exception
                    MessageBox.Show(Me, "Erro ao gerar o padrão: " & ex.Message,
                                    "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    AppLogger.Error($"Erro ao gerar padrão: {ex.Message}", Nothing)
                End Try
            Case "testPattern"
                TestRefPattern(MsgStr(message, "pattern"), MsgStr(message, "text"))
            Case "loadRefPattern"
                ' Pushes the saved reference detection regex for the pre-filled
                ' configuration form.
                PostJson(New With {.type = "refPattern", .pattern = LoadRefPattern()})
            Case "saveRefPattern"
                SaveRefPattern(MsgStr(message, "pattern"))
            Case "loadDigi"
                PostDigi()
            Case "addDigi"
                AddDigi(MsgStr(message, "value"))
            Case "deleteDigi"
                DeleteDigi(MsgStr(message, "value"))
            Case "loadTipoPapel"
                PostTipoPapel()
            Case "setTipoPapel"
                ' Toggle a TipoPapel checkbox; persists the checked set.
                Dim checkedProp As JsonElement
                ' Checked is True only when "checked" is present and is the JSON literal true. A
                ' missing property, false or any other value unchecks the item.
                SetTipoPapel(MsgStr(message, "value"),
                             message.TryGetProperty("checked", checkedProp) AndAlso
                             checkedProp.ValueKind = JsonValueKind.True)
            Case "loadHabilus"
                ' The listing always reads the fixed C:\_HabilusMail folder, even when the
                ' configured OutputPath points somewhere else.
                PostJson(New With {.type = "habilus", .folder = "C:\_HabilusMail", .files = ListHabilusFiles()})
            Case "clearHabilus"
                ClearHabilus()
                ' The list is posted again whether the user confirmed or declined, so the page
                ' matches what is left on disk.
                PostJson(New With {.type = "habilus", .folder = "C:\_HabilusMail", .files = ListHabilusFiles()})
            Case "importLocal"
                ' Store the latest form values before importing.
                Dim pendingInputs As JsonElement
                ' Unlike "export", inputs are optional here. When they are absent, _inputs keeps
                ' whatever the last StoreInputs call left.
                If message.TryGetProperty("inputs", pendingInputs) Then StoreInputs(pendingInputs)
                ImportLocalPdf(MsgStr(message, "digiType"))
            Case "saveLastTipoPapel"
                SaveLastTipoPapel(MsgStr(message, "value"))
            Case "export"
                ' The inputs must be stored before RunExport starts, because RunExport and
                ' CreateHeaderInfo both read them through Inp.
                StoreInputs(message.GetProperty("inputs"))
                Dim opP = message.GetProperty("op")
                Dim selP = message.GetProperty("selectedOption")
                ' RunExport is an Async Sub, so this call returns at its first Await and
                ' HandleMessage finishes while the merge is still running.
                RunExport(opP.GetString(), selP.GetString())
            Case "copy"
                CopyToClipboard(MsgStr(message, "value"))
            Case "paste"
                ' The requesting field id is echoed back, so the page knows which input should
                ' receive the clipboard text.
                PostJson(New With {.type = "paste", .field = MsgStr(message, "field"), .value = ReadClipboard()})
            Case "syncNuipc"
                SyncNuipc(message.GetProperty("mode").GetInt32(), MsgStr(message, "value"))
            Case "syncRef"
                SyncRef(MsgStr(message, "value"))
            Case "sync"
                SyncImport(MsgStr(message, "tipoPapel"))
            Case "openFile"
                ' Open a copied habilus attachment (C:\_HabilusMail) with the
                ' default app.
                OpenHabilusFile(MsgStr(message, "name"))
            Case "close"
                Me.Close()
        End Select
    End Sub

    Private Sub StoreInputs(data As JsonElement)
        ' Clearing first makes any key absent from this message read as "" afterwards, including a
        ' "nuipcExport" that ImportLocalPdf stored earlier.
        _inputs.Clear()
        For Each k In {"nuipc", "nuipcExport", "numeroRegisto", "digiType",
                       "valMagistrado", "valUnidadeOrganica", "valAreaProcessual",
                       "valApresentante", "valObservacoes"}
            Dim v As JsonElement
            ' A JSON null becomes "". A number or boolean value would make GetString throw,
            ' because GetString accepts only strings and null.
            If data.TryGetProperty(k, v) Then _inputs(k) = If(v.GetString(), "")
        Next
    End Sub

    ''' <summary>
    ''' The raw option is written without checks. LoadSelectedOption validates it when it is read
    ''' back.
    ''' </summary>
    Private Shared Sub SaveSelectedOption(opt As String)
        Try
            Directory.CreateDirectory(InstallationManager.ConfigPath)
            File.WriteAllText(Path.Combine(InstallationManager.ConfigPath, "SelectedOption.txt"), opt)
        Catch ex As Exception
            AppLogger.Error("SaveSelectedOption failed", ex)
        End Try
    End Sub

    ''' <summary>
    ''' RunExport calls this before Me.Close. The result is "" when there is no main form, no tab
    ''' control or no selected tab, or when reading them throws.
    ''' </summary>
    Private Shared Function GetActiveTabName() As String
        Try
            Dim selected As TabPage = MainForm.Instance?.TabControl?.SelectedTab
            Return If(selected IsNot Nothing, selected.Text, "")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Runs the mail-tab automation on a background thread after this
    ''' window closes.</summary>
    Private Shared Sub RunAfterClose(tabName As String, op As String)
        ' Background thread, so it never keeps the process alive. It waits 250 ms before the key
        ' combination is sent, then 1000 ms before the upload script (given 30 s, as its own waits
        ' can take about 22 s). An op other than "full" or "distribuicao" only sends the key
        ' combination.
        Dim worker As New Thread(Sub()
                                     Try
                                         MainForm.Instance.SendControlShift9ToTabAfterDelay(tabName, 250)
                                         Thread.Sleep(1000)
                                         If op = "full" Then
                                             AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdf, 30000).Wait()
                                         ElseIf op = "distribuicao" Then
                                             AhkScripts.ExecuteScriptAsync(AhkScripts.UploadPdfD, 30000).Wait()
                                         End If
                                     Catch ex As Exception
                                         AppLogger.Error("RunAfterClose failed", ex)
                                     End Try
                                 End Sub) With {.IsBackground = True}
        ' SetApartmentState has to run before Start, because the apartment cannot be changed once
        ' the thread is running.
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
    End Sub

    Private Shared Function ListHabilusFiles() As String()
        Try
            If Directory.Exists("C:\_HabilusMail") Then
                ' Only file names are returned, not full paths; OpenHabilusFile joins them back
                ' onto the folder. Subfolders are not listed.
                Return Directory.GetFiles("C:\_HabilusMail").Select(Function(f) Path.GetFileName(f)).ToArray()
            End If
        Catch ex As Exception
            AppLogger.Error("ListHabilusFiles failed", ex)
        End Try
        Return New String() {}
    End Function

    Private Sub ClearHabilus()
        Try
            If Not Directory.Exists("C:\_HabilusMail") Then Return
            ' This confirmation has no owner window, unlike the other message boxes in this form.
            If MessageBox.Show("Apagar todos os ficheiros da pasta HabilusMail?", "Confirmar",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            For Each filePath In Directory.GetFiles("C:\_HabilusMail")
                ' Each delete has its own Try, so a locked file is logged and the remaining files
                ' are still removed.
                Try
                    File.Delete(filePath)
                Catch ex As Exception
                    AppLogger.Error($"Could not delete {filePath}", ex)
                End Try
            Next
        Catch ex As Exception
            AppLogger.Error("ClearHabilus failed", ex)
        End Try
    End Sub

    Private Sub ImportLocalPdf(digiType As String)
        Dim dialog As New OpenFileDialog With {
            .Filter = "Ficheiros PDF (*.pdf)|*.pdf",
            .Title = "Selecionar um Ficheiro PDF"
        }

        Dim lastFolder = My.Settings.LastOpenedFolder
        ' Uses the last folder only if it still exists; otherwise the dialog opens in the user's
        ' Documents folder.
        If Not String.IsNullOrEmpty(lastFolder) AndAlso Directory.Exists(lastFolder) Then
            dialog.InitialDirectory = lastFolder
        Else
            dialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If

        If dialog.ShowDialog(Me) = DialogResult.OK Then
            Try
                ' The folder is remembered before any processing, so it is saved even if the
                ' import then fails.
                My.Settings.LastOpenedFolder = Path.GetDirectoryName(dialog.FileName)
                My.Settings.Save()

                ' Clear existing work files
                Dim workFolder = ExportPath
                ' Everything in the work folder is removed so only the imported PDF and the dummy
                ' .mht are merged. Files that cannot be deleted are logged and left in place. A PDF
                ' picked from the work folder itself is kept.
                For Each f As String In Directory.GetFiles(workFolder)
                    ' Without this check, picking a PDF that already sits in the work folder would
                    ' delete the file about to be imported.
                    If FileNaming.IsSameFile(f, dialog.FileName) Then Continue For
                    Try
                        File.Delete(f)
                    Catch ex As Exception
                        AppLogger.Info($"Erro ao eliminar {f}: {ex.Message}")
                    End Try
                Next

                Dim pdfPath = Path.Combine(workFolder, Path.GetFileName(dialog.FileName))
                ' The copy overwrites any file of the same name. It is skipped when the chosen PDF
                ' is already the work-folder file, since copying a file onto itself would fail.
                If Not FileNaming.IsSameFile(pdfPath, dialog.FileName) Then File.Copy(dialog.FileName, pdfPath, True)

                ' Dummy .mht beside the imported PDF in the work folder
                File.WriteAllText(Path.Combine(workFolder, "001-email.mht"), "MIME-Version: 1.0")

                ' Detect the reference/NUIPC from the PDF, so the references and
                ' the home-page NUIPC are pre-filled.
                Dim frm = frmPesquisaN.Instance
                ' The same detect, read lists, reset sequence as DetectFromPdf, but the values go
                ' straight into _inputs and the page instead of into the prefill fields.
                Dim detected = frm.DetectFromPdf(pdfPath)
                Dim nuipcList = frm.DetectedNuipcList
                Dim refList = frm.DetectedRefList
                frm.ResetDetection()

                ' Stored so that CreateHeaderInfo below, and a later export, use the detected
                ' NUIPC for ResultDetails and as the HeaderText fallback.
                _inputs("nuipcExport") = detected.Item1
                _selectedOption = "Digitalizacao"   ' matches loadConfig's selectTipo
                _digiType = digiType
                PostJson(New With {.type = "detection", .nuipc = detected.Item1, .reference = detected.Item2,
                                   .nuipcs = nuipcList, .refs = refList})
                PostJson(New With {.type = "selectTipo", .value = "Digitalizacao"})

                ' Optional digi-type prefix
                Dim header = CreateHeaderInfo()
                header.IsDigitalizacao = True
                header.DigiType = digiType

                ' Source and destination are the same path, so the PDF the page shows next is the
                ' one this call has just processed.
                ConverterEmail.ConvertEmailToPDF(pdfPath, pdfPath, header)

                ' The file name is URL-escaped for the virtual host. The changing Ticks value
                ' makes each URL different, so the page reloads the file rather than showing a
                ' cached copy of an earlier import with the same name.
                Dim url = $"https://{PdfHost}/{Uri.EscapeDataString(Path.GetFileName(pdfPath))}?t={DateTime.Now.Ticks}"
                PostJson(New With {.type = "showPdf", .url = url})
            Catch ex As Exception
                AppLogger.Error("ImportLocalPdf failed", ex)
                MessageBox.Show(Me, $"Erro ao importar PDF: {ex.Message}",
                                "Abrir Pasta Local", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Loads the configuration once and reuses it. Saving from the page does not reset it;
    ''' RunExport reloads it explicitly.
    ''' </summary>
    Private Function Cfg() As ConfigModel
        If _config Is Nothing Then _config = ConfigModel.Load()
        Return _config
    End Function

    Private Function Inp(key As String) As String
        Dim v As String = Nothing
        If Not _inputs.TryGetValue(key, v) Then Return ""
        Return v
    End Function

    ''' <summary>
    ''' Falls back to InstallationManager.TempPath when no export folder is configured. For example,
    ''' an empty Export value sends all work files to TempPath.
    ''' </summary>
    Public ReadOnly Property ExportPath As String Implements IExportUi.ExportPath
        Get
            Return If(Not String.IsNullOrEmpty(Cfg().Export), Cfg().Export, InstallationManager.TempPath)
        End Get
    End Property

    Public ReadOnly Property OutputPath As String Implements IExportUi.OutputPath
        Get
            ' Falls back to the same C:\_HabilusMail folder that the listing and clearing actions
            ' use.
            Return If(Not String.IsNullOrEmpty(Cfg().Output), Cfg().Output, "C:\_HabilusMail")
        End Get
    End Property

    Public ReadOnly Property QpdfPath As String Implements IExportUi.QpdfPath
        Get
            Return If(Not String.IsNullOrEmpty(Cfg().Qpdf), Cfg().Qpdf, InstallationManager.QpdfPath)
        End Get
    End Property

    Public ReadOnly Property SkipMerge As Boolean Implements IExportUi.SkipMerge
        Get
            Return Cfg().SkipMergePDF
        End Get
    End Property

    ''' <summary>
    ''' Combines display switches and unit names from the configuration with the per-export values
    ''' the page sent. HeaderText prefers numeroRegisto and falls back to nuipcExport, so
    ''' numeroRegisto "" with nuipcExport "A1" gives HeaderText "A1".
    ''' </summary>
    Public Function CreateHeaderInfo() As HeaderInfo Implements IExportUi.CreateHeaderInfo
        Dim c = Cfg()
        Return New HeaderInfo With {
            .EnableHeader = c.EnableHeader,
            .DisplayUnidadeComarca = c.DisplayUnidadeComarca,
            .DisplayUnidadeNucleo = c.DisplayUnidadeNucleo,
            .DisplayUnidadeSeccao = c.DisplayUnidadeSeccao,
            .DisplayUserName = c.DisplayUserName,
            .DisplayDataRegisto = c.DisplayDataRegisto,
            .DisplayNuipcText = c.DisplayNuipcText,
            .DisplayReferencia = c.DisplayReferencia,
            .DisplayAreaProcessual = c.AreaProcessual,
            .DisplayApresentante = c.Apresentante,
            .DisplayMagistrado = c.Magistrado,
            .DisplayUnidadeOrganica = c.UnidadeOrganica,
            .DisplayObservacoes = c.Observacoes,
            .UnidadeComarca = c.UnidadeComarca,
            .UnidadeNucleo = c.UnidadeNucleo,
            .UnidadeSeccao = c.UnidadeSeccao,
            .GroupEmail = c.GroupEmail,
            .SkipMergePDF = c.SkipMergePDF,
            .Magistrado = Inp("valMagistrado"),
            .UnidadeOrganica = Inp("valUnidadeOrganica"),
            .AreaProcessual = Inp("valAreaProcessual"),
            .Apresentante = Inp("valApresentante"),
            .Observacoes = Inp("valObservacoes"),
            .ResultDetails = Inp("nuipcExport"),
            .ResultDetails1 = Inp("nuipc"),
            .HeaderText = If(String.IsNullOrEmpty(Inp("numeroRegisto")), Inp("nuipcExport"), Inp("numeroRegisto")),
            .DigiType = _digiType,
            .IsDigitalizacao = String.Equals(_selectedOption, "Digitalizacao", StringComparison.OrdinalIgnoreCase)
        }
    End Function

    Public Sub ShowProgress() Implements IExportUi.ShowProgress
        ' Zero for both value and maximum marks the start of the progress display.
        PostProgress(0, 0)
    End Sub

    ''' <summary>
    ''' Nothing is sent here; the page gets no separate message to hide its progress.
    ''' </summary>
    Public Sub HideProgress() Implements IExportUi.HideProgress
    End Sub

    Public Sub UpdateProgress(value As Integer, maxValue As Integer) Implements IExportUi.UpdateProgress
        PostProgress(value, maxValue)
    End Sub

    Private Sub PostProgress(value As Integer, maxValue As Integer)
        ' When called off the form's thread, the method re-enters itself through Invoke, so
        ' PostJson always runs on the UI thread.
        If Me.InvokeRequired Then
            Me.Invoke(Sub() PostProgress(value, maxValue))
            Return
        End If
        PostJson(New With {.type = "progress", .value = value, .max = maxValue})
    End Sub

    Public Function PromptPassword(pdfFilePath As String) As String Implements IExportUi.PromptPassword
        If Me.InvokeRequired Then
            ' The prompt is marshalled to the UI thread the same way, and the caller blocks until
            ' it is answered.
            Return DirectCast(Me.Invoke(Function() PromptPassword(pdfFilePath)), String)
        End If

        Using prompt As New PasswordPromptForm(pdfFilePath)
            ' A cancelled or closed prompt returns String.Empty instead of Nothing.
            Return If(prompt.ShowDialog(Me) = DialogResult.OK, prompt.Password, String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Returns "" when the key is missing or holds anything other than a string, such as a number
    ''' or null. Handlers can therefore test one empty value instead of catching exceptions.
    ''' </summary>
    Private Shared Function MsgStr(m As JsonElement, key As String) As String
        Dim v As JsonElement
        Return If(m.TryGetProperty(key, v) AndAlso v.ValueKind = JsonValueKind.String,
                  v.GetString(), "")
    End Function

    Private Shared Sub CopyToClipboard(value As String)
        Try
            ' Empty text is skipped because Clipboard.SetText rejects null or empty strings.
            If Not String.IsNullOrEmpty(value) Then Clipboard.SetText(value)
        Catch ex As Exception
            AppLogger.Error("Clipboard set failed", ex)
        End Try
    End Sub

    Private Shared Function ReadClipboard() As String
        Try
            Return If(Clipboard.ContainsText(), Clipboard.GetText(), "")
        Catch ex As Exception
            AppLogger.Error("Clipboard get failed", ex)
            Return ""
        End Try
    End Function

    ''' <summary>Copies a HabilusMail attachment to TEMP and opens it in the
    ''' default app.</summary>
    Private Shared Sub OpenHabilusFile(fileName As String)
        Try
            If String.IsNullOrEmpty(fileName) Then Return
            Dim original = Path.Combine("C:\_HabilusMail", fileName)
            If File.Exists(original) Then
                ' The copy in the temp folder overwrites any earlier copy with the same name, and
                ' that copy is what gets opened. A name that does not exist in the folder does
                ' nothing.
                Dim tempPath = Path.Combine(Path.GetTempPath(), fileName)
                File.Copy(original, tempPath, True)
                Process.Start(tempPath)
            End If
        Catch ex As Exception
            AppLogger.Error("OpenHabilusFile failed", ex)
        End Try
    End Sub

    ' --- Digitalization combo list -------------------------------------------
    Private Shared Function DigiConfigPath() As String
        Return Path.Combine(InstallationManager.ConfigPath, "digi_config.txt")
    End Function

    ''' <summary>Immutable defaults first, then persisted custom items.</summary>
    Private Shared Function LoadDigiItems() As String()
        ' The list starts with the defaults, so they always come first and cannot be duplicated.
        ' Matching is exact and case-sensitive. For example, file lines "", "X", "Existe Suporte
        ' Fisico" and "X" produce the two defaults followed by "X".
        Dim lista As New List(Of String)(DigiDefaults)
        Try
            Dim configFile = DigiConfigPath()
            If File.Exists(configFile) Then
                For Each line In File.ReadAllLines(configFile)
                    If String.IsNullOrWhiteSpace(line) Then Continue For
                    If DigiDefaults.Contains(line) Then Continue For
                    If Not lista.Contains(line) Then lista.Add(line)
                Next
            End If
        Catch ex As Exception
            AppLogger.Error("LoadDigiItems failed", ex)
        End Try
        Return lista.ToArray()
    End Function

    Private Shared Sub SaveDigiItems(allItems As IEnumerable(Of String))
        Try
            Directory.CreateDirectory(InstallationManager.ConfigPath)
            ' Defaults are filtered out, so the file holds only custom items and LoadDigiItems can
            ' add the defaults back without duplicates.
            File.WriteAllLines(DigiConfigPath(), allItems.Where(Function(i) Not DigiDefaults.Contains(i)).ToArray())
        Catch ex As Exception
            AppLogger.Error("SaveDigiItems failed", ex)
        End Try
    End Sub

    Private Sub PostDigi()
        PostJson(New With {.type = "digi", .defaults = DigiDefaults, .items = LoadDigiItems()})
    End Sub

    Private Sub AddDigi(value As String)
        ' The value is trimmed and blank input is ignored. Re-adding a default is harmless,
        ' because SaveDigiItems filters it out of the file.
        value = (If(value, "")).Trim()
        If value = "" Then Return

        Dim lista = LoadDigiItems().ToList()
        If Not lista.Contains(value) Then lista.Add(value)
        SaveDigiItems(lista)
        PostDigi()
    End Sub

    Private Sub DeleteDigi(value As String)
        If String.IsNullOrEmpty(value) Then Return
        ' The value is compared untrimmed, while AddDigi trims before storing.
        If DigiDefaults.Contains(value) Then
            MessageBox.Show(Me, "Este item não pode ser eliminado.", "Aviso",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim lista = LoadDigiItems().ToList()
        ' Removing a value that is not in the list changes nothing; the list is still saved and
        ' posted again.
        lista.Remove(value)
        SaveDigiItems(lista)
        PostDigi()
    End Sub

    ' --- TipoPapel list -------------------------------------------------------
    ''' <summary>Checked (selected) items, always including the immutable default.</summary>
    Private Shared Function TipoPapelChecked() As List(Of String)
        ' The default is added only to the returned list, not written back. The stored set itself
        ' never needs to contain it.
        Dim checkedLista = New TipoPapelConfig().LoadCheckedItems()
        If Not checkedLista.Contains(DefaultTipoPapel) Then checkedLista.Add(DefaultTipoPapel)
        Return checkedLista
    End Function

    Private Sub PostTipoPapel()
        PostJson(New With {.type = "tipoPapel", .all = New TipoPapelManager().GetTipoPapelList(),
                           .checked = TipoPapelChecked(), .defaultItem = DefaultTipoPapel,
                           .lastUsed = LoadLastTipoPapel()})
    End Sub

    ' --- Last/current tipo papel (auto-selected in the export combo) ----------
    Private Shared Function LastTipoPapelPath() As String
        Return Path.Combine(InstallationManager.ConfigPath, "lastused_tipopapel.txt")
    End Function

    Private Shared Function LoadLastTipoPapel() As String
        Try
            ' The content is trimmed. A file that exists but is empty returns "", not the default;
            ' only a missing file or a read error gives DefaultTipoPapel.
            If File.Exists(LastTipoPapelPath()) Then Return File.ReadAllText(LastTipoPapelPath()).Trim()
        Catch ex As Exception
            AppLogger.Error("LoadLastTipoPapel failed", ex)
        End Try
        Return DefaultTipoPapel
    End Function

    Private Shared Sub SaveLastTipoPapel(value As String)
        If String.IsNullOrEmpty(value) Then Return
        Try
            Directory.CreateDirectory(InstallationManager.ConfigPath)
            File.WriteAllText(LastTipoPapelPath(), value)
        Catch ex As Exception
            AppLogger.Error("SaveLastTipoPapel failed", ex)
        End Try
    End Sub

    ''' <summary>Read-and-validate the last exported option from
    ''' ConfigPath\SelectedOption.txt (Print/Email/Email1/DontPrint/Digitalizacao);
    ''' falls back to DontPrint.</summary>
    Private Shared Function LoadSelectedOption() As String
        ' On first use the file is created with "DontPrint". Values are matched case-sensitively,
        ' so "print" is rejected and the function returns "DontPrint".
        Try
            Dim optionFile = Path.Combine(InstallationManager.ConfigPath, "SelectedOption.txt")
            If Not File.Exists(optionFile) Then
                Directory.CreateDirectory(InstallationManager.ConfigPath)
                File.WriteAllText(optionFile, "DontPrint")
            End If

            Dim value = File.ReadAllText(optionFile).Trim()
            If value = "Print" OrElse value = "Email" OrElse value = "Email1" OrElse
               value = "DontPrint" OrElse value = "Digitalizacao" Then Return value
        Catch ex As Exception
            AppLogger.Error("LoadSelectedOption failed", ex)
        End Try

        Return "DontPrint"
    End Function

    ''' <summary>Adds or removes <paramref name="value"/> in the persisted
    ''' checked set. The immutable default is never changed.</summary>
    Private Sub SetTipoPapel(value As String, isChecked As Boolean)
        ' Ignores the default in both directions, so unchecking it can never remove it from what
        ' TipoPapelChecked returns.
        If String.IsNullOrEmpty(value) OrElse value = DefaultTipoPapel Then Return

        Dim papelConfig As New TipoPapelConfig()
        Dim checkedLista = papelConfig.LoadCheckedItems()
        If isChecked Then
            If Not checkedLista.Contains(value) Then checkedLista.Add(value)
        Else
            checkedLista.Remove(value)
        End If

        papelConfig.SaveCheckedItems(checkedLista)
        PostTipoPapel()
    End Sub

    ' --- Reference detection pattern -----------------------------------------
    Private Shared Function RefPatternPath() As String
        Return Path.Combine(InstallationManager.ConfigPath, "regex_ref.txt")
    End Function

    Private Shared Function LoadRefPattern() As String
        Try
            Dim p = RefPatternPath()
            ' Returns Nothing when no pattern has been saved, so the page receives a null pattern
            ' for the "refPattern" message.
            If File.Exists(p) Then Return File.ReadAllText(p)
        Catch ex As Exception
            AppLogger.Error("LoadRefPattern failed", ex)
        End Try
        Return Nothing
    End Function

    Private Sub TestRefPattern(pattern As String, sample As String)
        If String.IsNullOrEmpty(pattern) Then
            MessageBox.Show(Me, "Por favor, gere um padrão primeiro.", "Padrão em falta",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If String.IsNullOrEmpty(sample) Then
            MessageBox.Show(Me, "Por favor, introduza algum texto para testar.", "Texto em falta",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            ' An invalid pattern makes the Regex constructor throw ArgumentException, which the
            ' Catch below turns into a failed "patternTested" reply.
            Dim rx As New Regex(pattern)
            Dim matches As MatchCollection = rx.Matches(sample)
            If matches.Count > 0 Then
                Dim sb As New System.Text.StringBuilder()
                sb.AppendLine($"Encontradas {matches.Count} referências:")
                For i As Integer = 0 To Math.Min(matches.Count - 1, 9)
                    sb.AppendLine($"{i + 1}. {matches(i).Value}")
                Next
                If matches.Count > 10 Then sb.AppendLine($"... e mais {matches.Count - 10} resultados.")
                PostJson(New With {.type = "patternTested", .text = sb.ToString(), .ok = True})
            Else
                PostJson(New With {.type = "patternTested", .text = "Nenhuma referência encontrada com este padrão.", .ok = False})
            End If
        Catch ex As Exception
            PostJson(New With {.type = "patternTested", .text = "Erro no padrão: " & ex.Message, .ok = False})
            AppLogger.Error($"Erro ao testar padrão: {ex.Message}", Nothing)
        End Try
    End Sub

    Private Sub SaveRefPattern(pattern As String)
        If String.IsNullOrEmpty(pattern) Then
            MessageBox.Show(Me, "Por favor, gere um padrão antes de guardar.", "Padrão em falta",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Directory.CreateDirectory(InstallationManager.ConfigPath)
            ' The text is written as given, without compiling it first. TestRefPattern is the step
            ' that checks it against sample text.
            File.WriteAllText(RefPatternPath(), pattern)
            MessageBox.Show(Me, "Padrão de deteção guardado com sucesso!", "Operação concluída",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            AppLogger.Error("SaveRefPattern failed", ex)
            MessageBox.Show(Me, $"Erro ao guardar o padrão: {ex.Message}", "Erro",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ═══════════════════════════════════════════════════════════════════
    '  EXPORT — drives a FileProcessor whose UI is this window (IExportUi)
    '  and then prints and/or e-mails the merged PDF.
    ' ═══════════════════════════════════════════════════════════════════
    Private Async Sub RunExport(op As String, selectedOption As String)
        Try
            ' Reloaded so the merge, the paths and the header all use the current saved
            ' configuration, and _digiType is taken from the inputs StoreInputs just stored.
            _config = ConfigModel.Load()
            _selectedOption = selectedOption
            _digiType = Inp("digiType")

            Dim fileProcessor As New FileProcessor(Me)

            Dim pdfPath = Await fileProcessor.SaveAndMergeEmailsAsync()

            If String.IsNullOrEmpty(pdfPath) Then
                ' An empty result means nothing was merged. The page then gets the processor's
                ' LastError or a generic "nothing to export" message, and the window stays open.
                PostJson(New With {.type = "exportError",
                                   .message = If(fileProcessor.LastError <> "",
                                                 fileProcessor.LastError,
                                                 "Nada para exportar (a pasta de trabalho pode estar vazia).")})
                Return
            End If

            ' "DontPrint" and "Digitalizacao" match no Case, so they only merge the PDF. "Email"
            ' prints and then e-mails it, while "Email1" only e-mails it.
            Select Case selectedOption
                Case "Print"
                    fileProcessor.PrintPDF(pdfPath)
                Case "Email"
                    fileProcessor.PrintPDF(pdfPath)
                    fileProcessor.EmailPDF(pdfPath, Inp("numeroRegisto"))
                Case "Email1"
                    fileProcessor.EmailPDF(pdfPath, Inp("numeroRegisto"))
            End Select

            SaveSelectedOption(selectedOption)
            ' The op drives the trailing upload script, run after the window
            ' has closed.
            Dim tab = GetActiveTabName()
            PostJson(New With {.type = "exportDone", .path = Path.GetFileName(pdfPath)})
            Me.Close()
            RunAfterClose(tab, op)
        Catch ex As Exception
            AppLogger.Error("Beta export failed", ex)
            PostJson(New With {.type = "exportError", .message = ex.Message})
        End Try
    End Sub

    ' ═══════════════════════════════════════════════════════════════════
    '  SYNC — AutoHotkey scripts whose results fill this window's HTML
    '  inputs.
    ' ═══════════════════════════════════════════════════════════════════

    ''' <summary>Runs an AutoHotkey script that copies a value from the court's
    ''' program to the clipboard, waits for the script's status file and posts
    ''' the value to the given field. Returns an empty string when the script fails.</summary>
    Private Async Function AutoTask(script As String, statusFileName As String, fieldId As String) As Task(Of String)
        ' Stays "" on any failure, so callers such as SyncImport can use the result without a
        ' check.
        Dim value = ""

        Try
            ' The clipboard is cleared first, so a script that signals but copies nothing yields
            ' "" rather than whatever was on the clipboard before.
            Clipboard.Clear()
            Await AhkScripts.ExecuteScriptAsync(script, 5000)
            Await Task.Delay(500)

            Dim filePath As String = Path.Combine(InstallationManager.TempPath, statusFileName)
            ' Polls every 100 ms, at most the script's 5000 ms, until the script writes its status
            ' file. Deleting it afterwards makes the next run wait for a fresh file instead of
            ' finding this one.
            Dim deadline = Date.Now.AddMilliseconds(5000)
            Do Until File.Exists(filePath)
                If Date.Now > deadline Then Throw New TimeoutException($"{statusFileName} was not written")
                Await Task.Delay(100)
            Loop
            ' When the wait times out, the exception skips the read and the post, so the page's
            ' field is left unchanged.
            File.Delete(filePath)

            ' The value is read only once the script has signalled, so a failed script returns "".
            value = ReadClipboard()
            PostJson(New With {.type = "setField", .field = fieldId, .value = value})
        Catch ex As Exception
            AppLogger.Error($"AutoTask ({statusFileName}): {ex.Message}", Nothing)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Mode 4 runs the F4 variant of the script and any other mode runs the default one; the error
    ''' text labels these 4 and 12. The NUIPC is put on the clipboard for the script to read, and
    ''' after a 2 s pause the F7 information is checked for alerts.
    ''' </summary>
    Private Async Sub SyncNuipc(mode As Integer, nuipc As String)
        If String.IsNullOrEmpty(nuipc) Then Return

        Try
            Clipboard.SetText(nuipc)
            Await AhkScripts.ExecuteScriptAsync(If(mode = 4, AhkScripts.ScSyncNuipcF4, AhkScripts.ScSyncNuipc), 5000)
            Await Task.Delay(2000)
            Await CheckF7Alerts()
        Catch ex As Exception
            MessageBox.Show($"Error in Syncscf{If(mode = 4, 4, 12)}: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AppLogger.Error($"Error in Syncscf{If(mode = 4, 4, 12)}: {ex.Message}", Nothing)
        End Try
    End Sub

    Private Async Sub SyncRef(reference As String)
        ' Same sequence as SyncNuipc: clipboard, script, 2 s pause, then the F7 alert check.
        If String.IsNullOrEmpty(reference) Then Return

        Try
            Clipboard.SetText(reference)
            Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScSyncReferencia, 5000)
            Await Task.Delay(2000)
            Await CheckF7Alerts()
        Catch ex As Exception
            MessageBox.Show($"Error in Syncscreferencia: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AppLogger.Error($"Error in Syncscreferencia: {ex.Message}", Nothing)
        End Try
    End Sub

    Private Async Sub SyncImport(tipoPapel As String)
        Try
            ' The busy flag is always cleared in Finally, even when the sync fails partway
            ' through.
            PostJson(New With {.type = "syncBusy", .busy = True})

            ' Paper type first, before the field scripts.
            If Not String.IsNullOrEmpty(tipoPapel) Then
                Clipboard.SetText(tipoPapel)
                Await AhkScripts.ExecuteScriptAsync(AhkScripts.ScTipoPapel, 5000)
                Await Task.Delay(500)
            End If

            ' AutoTask catches its own errors, so a field whose script fails stays unchanged and
            ' the remaining scripts still run in this fixed order.
            Await AutoTask(AhkScripts.ScReferencia, "status_referencia.txt", "numeroRegisto")

            Dim nuipc = Await AutoTask(AhkScripts.ScNuipc, "status_nuipc.txt", "nuipcExport")
            ' The same NUIPC also fills the "nuipc" field, and "" is posted to it when the script
            ' fails.
            PostJson(New With {.type = "setField", .field = "nuipc", .value = nuipc})

            Await AutoTask(AhkScripts.ScMagistrado, "status_SCMagistrado.txt", "valMagistrado")
            ' The unit script is built from a configuration flag, which is read fresh from disk
            ' here.
            Await AutoTask(AhkScripts.ScUnidadeOrganica(ConfigModel.Load().UnidadeOrganicaCompleta), "status_SCUnidadeOrganicaV1.txt", "valUnidadeOrganica")
            Await AutoTask(AhkScripts.ScAreaProcessual, "status_SCAreaProcessual.txt", "valAreaProcessual")
            Await AutoTask(AhkScripts.ScApresentante, "status_SCApresentante.txt", "valApresentante")
            Await AutoTask(AhkScripts.ScObservacoes, "status_SCObservacoes.txt", "valObservacoes")

            Await AutoTask(AhkScripts.ScF7, "status_SCf7.txt", "f7Info")
        Catch ex As Exception
            AppLogger.Error($"Error during sync: {ex.Message}", Nothing)
            MessageBox.Show($"Error during sync: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            PostJson(New With {.type = "syncBusy", .busy = False})
        End Try
    End Sub

    Private Async Function CheckF7Alerts() As Task
        Try
            Dim f7Info = Await AutoTask(AhkScripts.ScF7, "status_SCf7.txt", "f7Info")
            Dim lastLine = ""
            ' Both CRLF and LF are treated as line breaks, and only the last line is kept. For
            ' example, "a\r\nb" gives "b", while text ending in a newline gives an empty last line
            ' and so raises no alert.
            Dim lines As String() = f7Info.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            If lines.Length > 0 Then lastLine = lines(lines.Length - 1)
            Dim f7alertasFilePath As String = Path.Combine(InstallationManager.ConfigPath, "f7alertas.txt")
            If File.Exists(f7alertasFilePath) AndAlso Not String.IsNullOrWhiteSpace(lastLine) Then
                For Each linha In File.ReadAllLines(f7alertasFilePath)
                    ' Each non-blank line of f7alertas.txt is searched for as a case-insensitive
                    ' substring of the last F7 line. The first match shows a single alert and
                    ' stops the loop.
                    If Not String.IsNullOrWhiteSpace(linha) AndAlso lastLine.IndexOf(linha, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        MessageBox.Show($"Atenção !!!! Informação F7: {lastLine}", "Alerta F7", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            AppLogger.Error($"Error in CheckF7Alerts: {ex.Message}", Nothing)
        End Try
    End Function
End Class
