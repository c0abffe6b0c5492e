Imports System.Reflection
Imports MimeKit
Imports PdfSharp.Pdf.IO

''' <summary>
''' The export window (frmPesquisaN) and the pipeline behind it, driven through the
''' program's own handlers. A message filter answers the dialogs the handlers open (message boxes
''' Yes/OK, the file dialog with the chosen file, the PDF password prompt) on their first message.
''' </summary>
<Collection("Forms")>
Public Class ExportTests
    Implements IDisposable, IMessageFilter

    Private ReadOnly _dir As String = NewFolder("export_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _export As String = Path.Combine(_dir, "export")
    Private ReadOnly _output As String = Path.Combine(_dir, "output")
    Private ReadOnly _messages As New List(Of String)
    Private ReadOnly _answered As New HashSet(Of Form)
    Private _pickFile As String
    Private _form As frmPesquisaN

    Public Sub New()
        UseOwnContext()
        Directory.CreateDirectory(_export)
        Directory.CreateDirectory(_output)
        ' As the program's start does (qpdf into its folder); the pattern files fresh for each test.
        InstallationManager.CreateDirectories()
        InstallationManager.CopyResourceFiles()
        For Each name In {"regex_nuipc.txt", "regex_ref.txt", "f7alertas.txt"}
            File.Copy(Path.Combine(InstallationManager.ResourcesPath, name), Path.Combine(InstallationManager.ConfigPath, name), True)
        Next
        Application.AddMessageFilter(Me)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Application.RemoveMessageFilter(Me)
        _form?.Dispose()
    End Sub

    ' ---- helpers ------------------------------------------------------------------------------

    ''' <summary>The window as the program opens it (ShowForm / Instance), on the test's folders.</summary>
    Private Function OpenForm(Optional show As Boolean = False) As frmPesquisaN
        If show Then frmPesquisaN.ShowForm()
        Dim form = frmPesquisaN.Instance
        _form = form
        Find(Of TextBox)(form, "txtStrHeaderExport").Text = _export
        Find(Of TextBox)(form, "txtStrHeaderOutput").Text = _output
        Find(Of TextBox)(form, "txtStrHeaderQpdf").Text = InstallationManager.QpdfPath
        Find(Of CheckBox)(form, "chkSkipMergePDF").Checked = False
        Return form
    End Function

    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim f = Control.FromHandle(m.HWnd)?.FindForm()
        If f Is Nothing OrElse Not f.Visible OrElse TypeOf f Is frmPesquisaN OrElse Not _answered.Add(f) Then Return False
        If TypeOf f Is PasswordPromptForm Then
            CType(f, PasswordPromptForm).Password = "segredo"
            f.DialogResult = DialogResult.OK
        ElseIf _pickFile IsNot Nothing AndAlso f.GetType().Name = "DialogForm" Then
            PickInFileDialog(f, _pickFile)
            _pickFile = Nothing
        ElseIf f.GetType().Name = "MessageBoxForm" Then
            ' Mono draws the message itself, so its text is read from the form's string fields.
            _messages.Add(f.Text & ": " & String.Join(" | ", f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f))))
            f.DialogResult = If(AllControls(f).Any(Function(b) b.Text = "Yes"), DialogResult.Yes, DialogResult.OK)
        Else
            _answered.Remove(f)
        End If
        Return False
    End Function

    ''' <summary>Mono's file dialog: the editable combo takes the file name, then Open.</summary>
    Friend Shared Sub PickInFileDialog(dialog As Form, fileName As String)
        AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
        AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>Raises the control's event as a user does, so the handler's Handles join is exercised.</summary>
    Private Shared Sub Raise(c As Control, onMethod As String, args As EventArgs)
        c.GetType().GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {args.GetType()}, Nothing).Invoke(c, {args})
    End Sub

    Private Shared Sub Click(form As Form, name As String)
        Raise(form.Controls.Find(name, True)(0), "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Sub PumpUntil(done As Func(Of Boolean))
        Pump(done)
        Assert.True(done(), "the job did not finish")
    End Sub

    Private Shared Function Mail(subject As String, body As BodyBuilder) As MimeMessage
        Dim m As New MimeMessage With {.Subject = subject, .Body = body.ToMessageBody()}
        m.From.Add(New MailboxAddress("Tribunal", "t@x.pt"))
        m.To.Add(New MailboxAddress("Secção", "s@x.pt"))
        Return m
    End Function

    Private Shared Function PdfText(path As String) As String
        Using d = UglyToad.PdfPig.PdfDocument.Open(path)
            Return String.Join(" ", d.GetPages().Select(Function(p) p.Text))
        End Using
    End Function

    Private Shared Function Bookmarks(path As String) As String()
        Using pdf = PdfReader.Open(path, PdfDocumentOpenMode.Import)
            Return pdf.Outlines.Select(Function(o) o.Title).ToArray()
        End Using
    End Function

    ' ---- email processing ---------------------------------------------------------------------

    <Fact>
    Public Sub EmailContent_SavesPartsUnpacksEmbeddedAndDetects()
        Dim inner As New BodyBuilder With {.TextBody = "Mensagem reencaminhada sobre 77/23.1TELSB"}
        inner.Attachments.Add("nota.txt", System.Text.Encoding.UTF8.GetBytes("nota interna"))
        Dim outer As New BodyBuilder With {.HtmlBody = "<html><body><p>Processo n.º 123/24.5JAPRT</p></body></html>"}
        outer.Attachments.Add(MakePdf(Path.Combine(_dir, "oficio.pdf"), "Oficio com a referencia 912345678 do registo"))
        outer.Attachments.Add(New MessagePart With {.Message = Mail("interior", inner)})
        Dim eml = Path.Combine(_export, "download.eml")
        Mail("Pedido", outer).WriteTo(eml)

        Dim form = OpenForm()
        Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(eml), _export, eml)

        Dim names = Directory.GetFiles(_export).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal)
        Assert.Equal({"001-email.mht", "02-oficio.pdf", "999-MSG_email.mht", "9999-MSG_nota.txt"}, names)
        Assert.Contains("123/24.5JAPRT", File.ReadAllText(Path.Combine(_export, "001-email.mht")))
        Assert.Equal({"123/24.5JAPRT", "77/23.1TELSB"}, form.DetectedNuipcList.OrderBy(Function(s) s))
        Assert.Equal({"912345678"}, form.DetectedRefList)
        Assert.Equal(("123/24.5JAPRT", "912345678"), (form.DetectedNuipc, form.DetectedRef))
    End Sub

    ''' <summary>Two attached emails, the first with its own attached email and a plain-text body.</summary>
    <Fact>
    Public Sub EmbeddedEmails_EachSavedAndSearchedWithItsTextEncoded()
        Dim deepest As New BodyBuilder With {.TextBody = "Processo 11/22.3GBLSB"}
        Dim first As New BodyBuilder With {.TextBody = "Ver <anexo>" & vbCrLf & "linha"}
        first.Attachments.Add(New MessagePart With {.Message = Mail("fundo", deepest)})
        Dim second As New BodyBuilder With {.TextBody = "Processo 44/25.6PAVNG"}
        Dim outer As New BodyBuilder With {.HtmlBody = "<p>Dois emails</p>"}
        outer.Attachments.Add(New MessagePart With {.Message = Mail("um", first)})
        outer.Attachments.Add(New MessagePart With {.Message = Mail("dois", second)})
        Dim eml = Path.Combine(_export, "download.eml")
        Mail("Pedido", outer).WriteTo(eml)

        Dim form = OpenForm()
        Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(eml), _export, eml)

        Assert.Equal({"11/22.3GBLSB", "44/25.6PAVNG"}, form.DetectedNuipcList.OrderBy(Function(s) s))
        Assert.Empty(Directory.GetFiles(_export, "*.eml"))
        Assert.Contains(Directory.GetFiles(_export, "999-MSG_email*.mht"), Function(f) File.ReadAllText(f).Contains("<pre>Ver &lt;anexo&gt;"))
    End Sub

    ''' <summary>An attachment whose path runs past 255 characters, saved twice into one folder.</summary>
    <Fact>
    Public Sub LongPathSavedTwice_SecondGetsASuffixWithinTheLimit()
        Dim deep = Directory.CreateDirectory(Path.Combine(_export, New String("d"c, 60), New String("e"c, 60))).FullName
        Dim body As New BodyBuilder With {.TextBody = "Segue"}
        body.Attachments.Add(New String("n"c, 100) & ".txt", System.Text.Encoding.UTF8.GetBytes("nota"))
        Dim form = OpenForm()
        For Each round In {1, 2}
            Dim eml = Path.Combine(deep, "download.eml")
            Mail("Pedido", body).WriteTo(eml)
            Dim run = Task.Run(Sub() Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(eml), deep, eml))
            Assert.True(run.Wait(30000), "saving did not end")
        Next
        Dim saved = Directory.GetFiles(deep, "*nnn*")
        Assert.Equal(2, saved.Length)
        Assert.All(saved, Sub(f) Assert.True(f.Length <= 255))
        Assert.Single(saved, Function(f) f.EndsWith("_1.txt"))
    End Sub

    ' ---- export -------------------------------------------------------------------------------

    <Fact>
    Public Sub Export_MergesEveryPartInOrderWithHeaderBookmarksAndMails()
        Dim att = Directory.CreateDirectory(Path.Combine(_dir, "anexos")).FullName
        Using d = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(Path.Combine(att, "requerimento.docx"), DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            d.AddMainDocumentPart().Document = New DocumentFormat.OpenXml.Wordprocessing.Document(New DocumentFormat.OpenXml.Wordprocessing.Body(
                New DocumentFormat.OpenXml.Wordprocessing.Paragraph(New DocumentFormat.OpenXml.Wordprocessing.Run(New DocumentFormat.OpenXml.Wordprocessing.Text("Requerimento de junção")))))
        End Using
        Using wb As New ClosedXML.Excel.XLWorkbook()
            wb.AddWorksheet("Folha").Cell(1, 1).Value = "Montante"
            wb.SaveAs(Path.Combine(att, "folha.xlsx"))
        End Using
        File.WriteAllText(Path.Combine(att, "tabela.csv"), "Nome;Valor" & vbLf & "Custas;102")
        Using bmp As New Drawing.Bitmap(120, 60)
            bmp.Save(Path.Combine(att, "foto.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        MakePdf(Path.Combine(att, "oficio.pdf"), "Oficio anexo")
        Dim body As New BodyBuilder With {.HtmlBody = "<p>Segue em anexo.</p>"}
        For Each name In {"requerimento.docx", "folha.xlsx", "tabela.csv", "foto.jpg", "oficio.pdf"}
            body.Attachments.Add(Path.Combine(att, name))
        Next
        Dim eml = Path.Combine(_export, "download.eml")
        Mail("Envio", body).WriteTo(eml)

        Dim form = OpenForm()
        Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(eml), _export, eml)
        Find(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 2024-7"
        Find(Of TextBox)(form, "txtstrGroupEmail").Text = "grupo@tribunal.pt"
        Dim processor As New FileProcessor(form)
        Dim run = processor.SaveAndMergeEmailsAsync()
        PumpUntil(Function() run.IsCompleted)

        Dim merged = run.Result
        Assert.Equal(Path.Combine(_output, "REG 2024-7.pdf"), merged)
        Assert.Equal({"001-email", "02-requerimento", "03-folha", "04-tabela", "05-foto", "06-oficio"}, Bookmarks(merged))
        Dim text = PdfText(merged)
        For Each part In {"Registo de Entrada", "Referência: REG 2024-7", "Segue em anexo", "Requerimento de junção", "Montante", "Custas", "Oficio anexo"}
            Assert.Contains(part, text)
        Next
        Dim bar = AllControls(form).OfType(Of VerticalProgressBar)().Single()
        Assert.Equal((6, 6, False), (bar.Value, bar.Maximum, bar.Visible))

        ' "Email1": the merged PDF goes to the group address through Outlook.
        Dim outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
        Dim before = If(Directory.Exists(outbox), Directory.GetFiles(outbox).Length, 0)
        processor.EmailPDF(merged, "REG 2024-7")
        Assert.Equal(before + 1, Directory.GetFiles(outbox).Length)
        Dim sent = MimeMessage.Load(Directory.GetFiles(outbox).OrderBy(Function(f) File.GetLastWriteTime(f)).Last())
        Assert.Equal("grupo@tribunal.pt", sent.To.Mailboxes.Single().Address)
        Assert.StartsWith("REG 2024-7 - ", sent.Subject)
        Assert.Equal("REG 2024-7.pdf", sent.Attachments.OfType(Of MimePart)().Single().FileName)
    End Sub

    ''' <summary>
    ''' The merge rules the export rests on: a PDF with a user password goes through qpdf after the
    ''' prompt; "Não unir" copies the PDFs in name order, whatever the letter case of ".pdf".
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub MergeRules_ProtectedPdfThroughQpdf_NaoUnirCopiesInNameOrder(skipMerge As Boolean)
        MakePdf(Path.Combine(_export, "02-B.PDF"), "segunda")
        MakePdf(Path.Combine(_dir, "aberto.pdf"), "primeira")
        Process.Start("qpdf", $"--encrypt segredo dono 256 -- ""{Path.Combine(_dir, "aberto.pdf")}"" ""{Path.Combine(_export, "01-a.pdf")}""").WaitForExit()
        MakePdf(Path.Combine(_export, "10-c.pdf"), "terceira")
        Dim form = OpenForm()
        Find(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 9"
        Find(Of CheckBox)(form, "chkSkipMergePDF").Checked = skipMerge
        Dim run = New FileProcessor(form).SaveAndMergeEmailsAsync()
        PumpUntil(Function() run.IsCompleted)

        If skipMerge Then
            Assert.Equal({"REG 9.pdf", "REG 9_1.pdf", "REG 9_2.pdf"}, Directory.GetFiles(_output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
            Assert.Equal("segunda", PdfText(Path.Combine(_output, "REG 9_1.pdf")).Trim())
        Else
            Assert.Equal({"primeira", "segunda", "terceira"}, PdfText(run.Result).Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            Assert.False(File.Exists(Path.Combine(_export, "01-a_decrypted.pdf")))
        End If
    End Sub

    ''' <summary>
    ''' qpdf's error paths: a later file's wrong password leaves no decrypted copy behind; warnings
    ''' beyond a pipe's buffer (many damaged inputs) still let the merge end.
    ''' </summary>
    <Fact>
    Public Sub Qpdf_FailedDecryptionLeavesNoCopy_ManyWarningsStillMerge()
        MakePdf(Path.Combine(_dir, "aberto.pdf"), "primeira")
        Process.Start("qpdf", $"--encrypt segredo dono 256 -- ""{Path.Combine(_dir, "aberto.pdf")}"" ""{Path.Combine(_export, "01-a.pdf")}""").WaitForExit()
        Process.Start("qpdf", $"--encrypt outra dono 256 -- ""{Path.Combine(_dir, "aberto.pdf")}"" ""{Path.Combine(_export, "02-b.pdf")}""").WaitForExit()
        Dim form = OpenForm()
        Find(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 9"
        Dim run = New FileProcessor(form).SaveAndMergeEmailsAsync()
        PumpUntil(Function() run.IsCompleted)
        Assert.Equal("", run.Result)
        Assert.Empty(Directory.GetFiles(_export, "*_decrypted.pdf"))

        File.Delete(Path.Combine(_export, "02-b.pdf"))
        Dim damaged = File.ReadAllText(MakePdf(Path.Combine(_dir, "x.pdf"), "x")).Replace("startxref", "")
        For i = 1 To 300
            File.WriteAllText(Path.Combine(_export, $"{i + 100}-danificado.pdf"), damaged)
        Next
        run = New FileProcessor(form).SaveAndMergeEmailsAsync()
        PumpUntil(Function() run.IsCompleted)
        Assert.Equal(Path.Combine(_output, "REG 9.pdf"), run.Result)
    End Sub

    ''' <summary>Audio in an archive goes to the output folder, as audio beside the email does.</summary>
    <Fact>
    Public Sub AudioInAnArchive_ReachesTheOutputFolder()
        MakePdf(Path.Combine(_export, "01-oficio.pdf"), "oficio")
        Using zip = System.IO.Compression.ZipFile.Open(Path.Combine(_export, "02-gravacao.zip"), System.IO.Compression.ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("audiencia.mp3").Open())
                w.Write("ID3")
            End Using
        End Using
        Dim form = OpenForm()
        Find(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 9"
        Dim run = New FileProcessor(form).SaveAndMergeEmailsAsync()
        PumpUntil(Function() run.IsCompleted)
        Assert.True(File.Exists(Path.Combine(_output, "audiencia.mp3")))
    End Sub

    <Fact>
    Public Sub ExportWindow_ClosesAtLoadWithoutAutoHotkeyFiles()
        Dim uia = Path.Combine(InstallationManager.ResourcesPath, "UIA.ahk")
        File.Move(uia, uia & ".off")
        Try
            frmPesquisaN.ShowForm()
        Finally
            File.Move(uia & ".off", uia)
        End Try
        Assert.Contains(_messages, Function(m) m.StartsWith("Missing Required Files"))
        Assert.False(frmPesquisaN.IsActive)
    End Sub

    ' ---- local PDF ----------------------------------------------------------------------------

    <Fact>
    Public Sub LocalPdf_CopiedDetectedStampedShown()
        _pickFile = MakePdf(Path.Combine(_dir, "Digitalizado.pdf"), "Auto de noticia 55/24.0PBPRT com a referencia 911122233")
        ' Gravar first: the folders come back from config.txt with their trailing separator.
        Click(OpenForm(show:=True), "btnSave")
        frmPesquisaN.ShowForm()
        Dim form = frmPesquisaN.Instance
        _form = form
        Click(form, "btnLocalFolder")
        PumpUntil(Function() Find(Of TabControl)(form, "TabControl1").SelectedTab.Name = "TabPage6")

        Assert.Equal("MIME-Version: 1.0", File.ReadAllText(Path.Combine(_export, "001-email.mht")))
        Assert.True(Find(Of RadioButton)(form, "rdoDigitalizacao").Checked)
        Assert.Equal(("55/24.0PBPRT", "911122233"), (form.DetectedNuipc, form.DetectedRef))
        Dim text = PdfText(Path.Combine(_export, "Digitalizado.pdf"))
        For Each part In {$"Data: {Date.Now:dd-MM-yyyy}", "Existe Suporte Fisico", "Auto de noticia"}
            Assert.Contains(part, text)
        Next
    End Sub

    ' ---- sync ---------------------------------------------------------------------------------

    <Fact>
    Public Sub Sync_ScriptsRunAndFieldsFillFromClipboardWithF7Alert()
        Dim form = OpenForm(show:=True)
        ' Sincronizar F12: the NUIPC goes to the clipboard, the scripts run, F7 reads back and alerts.
        Find(Of TextBox)(form, "txtResultDetails").Text = "123/24.5JAPRT Arguido Preso"
        Click(form, "btnCopyResultDetails")
        PumpUntil(Function() _messages.Any(Function(m) m.Contains("Informação F7")))
        Assert.Equal("123/24.5JAPRT Arguido Preso", Find(Of TextBox)(form, "txtF7").Text)
        ' Importar Dados: tipo papel first, then every field from what the scripts leave on the clipboard.
        Dim tipo = CStr(Find(Of ComboBox)(form, "cboTipoPapel").SelectedItem)
        Find(Of TextBox)(form, "txtF7").Text = ""
        Click(form, "btnsync")
        PumpUntil(Function() Find(Of Button)(form, "btnExecute").Enabled AndAlso Find(Of TextBox)(form, "txtF7").Text <> "")
        For Each box In {"txtnstrHeaderText", "txtResultDetails", "txtResultDetails1", "txtMagistrado", "txtUnidadeOrganica", "txtAreaProcessual", "txtApresentante", "txtObservacoes", "txtF7"}
            Assert.Equal(tipo, Find(Of TextBox)(form, box).Text)
        Next
        Assert.Empty(Directory.GetFiles(InstallationManager.TempPath, "status_*"))
    End Sub

    ' ---- configuration ------------------------------------------------------------------------

    <Fact>
    Public Sub Configuration_SavedAndReloaded()
        File.WriteAllText(Path.Combine(_output, "antigo.pdf"), "x")
        Dim form = OpenForm(show:=True)
        Find(Of TextBox)(form, "txtStrHeaderUnidadeComarca").Text = "Comarca de Teste"
        Find(Of CheckBox)(form, "chkSkipMergePDF").Checked = True
        ' Reference pattern: build, test, save, the focus moving inside the tab as a user's does.
        Find(Of TabControl)(form, "TabControl1").SelectedTab = Find(Of TabPage)(form, "TabPage2")
        Find(Of TabControl)(form, "Tab2").SelectedTab = Find(Of TabPage)(form, "TabPage8")
        Find(Of TextBox)(form, "txtExemploReferencia").Focus()
        Find(Of TextBox)(form, "txtExemploReferencia").Text = "912345678"
        Find(Of ComboBox)(form, "cboTipoReferencia").SelectedIndex = 1
        Click(form, "btnGerarPadrao")
        Find(Of TextBox)(form, "txtTestarTexto").Focus()
        Find(Of TextBox)(form, "txtTestarTexto").Text = "ref 912345678 e 812345678"
        Click(form, "btnTestarPadrao")
        Assert.StartsWith("Encontradas 1 referências:", Find(Of TextBox)(form, "txtResultadoTeste").Text)
        Click(form, "btnGuardarPadrao")
        Assert.Equal("\b9\d{8}\b", File.ReadAllText(Path.Combine(InstallationManager.ConfigPath, "regex_ref.txt")))
        ' Digitalização list: one added and removed again; a default cannot be removed.
        Dim digi = Find(Of ListBox)(form, "lstDigiConfig")
        Find(Of TextBox)(form, "txtDigiInput").Text = "Cópia certificada"
        Click(form, "btnDigiAdd")
        Assert.Contains("Cópia certificada", File.ReadAllLines(Path.Combine(InstallationManager.ConfigPath, "digi_config.txt")))
        Assert.Contains("Cópia certificada", Find(Of ComboBox)(form, "cboDigiType").Items.Cast(Of String)())
        digi.SelectedItem = "Cópia certificada"
        Click(form, "btnDigiDelete")
        digi.SelectedIndex = 0
        Click(form, "btnDigiDelete")
        Assert.Equal({"Existe Suporte Fisico", "n.º 13 do art. 144 do CPC"}, digi.Items.Cast(Of String)())
        ' Tipo papel: a click on "Ofício" ticks or unticks it, and the combo follows.
        Dim grid = Find(Of DataGridView)(form, "dgvTipoPapel")
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = "Ofício")
        Dim ticked = Not CBool(row.Cells(0).Value)
        Raise(grid, "OnCellContentClick", New DataGridViewCellEventArgs(0, row.Index))
        Assert.Equal(ticked, Find(Of ComboBox)(form, "cboTipoPapel").Items.Contains("Ofício"))
        ' Limpar Pasta HabilusMail (answered Yes), then Gravar, which closes the window.
        Click(form, "Button3")
        Assert.Empty(Directory.GetFiles(_output))
        Click(form, "btnSave")
        Assert.True(form.IsDisposed)
        Assert.Contains(_messages, Function(m) m.Contains("guardado com sucesso"))
        Assert.Contains(_messages, Function(m) m.Contains("não pode ser eliminado"))

        form = frmPesquisaN.Instance
        _form = form
        Assert.Equal("Comarca de Teste", Find(Of TextBox)(form, "txtStrHeaderUnidadeComarca").Text)
        Assert.True(Find(Of CheckBox)(form, "chkSkipMergePDF").Checked, "Não unir reloaded")
        Assert.Equal(ticked, CBool(Find(Of DataGridView)(form, "dgvTipoPapel").Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = "Ofício").Cells(0).Value))
    End Sub

    ' ---- converters ---------------------------------------------------------------------------

    Private Shared Function WordTop(pdf As String, word As String) As Double
        Using d = UglyToad.PdfPig.PdfDocument.Open(pdf)
            Return d.GetPage(1).GetWords().First(Function(w) w.Text = word).BoundingBox.Top
        End Using
    End Function

    ''' <summary>Digitalização as the export window calls it (same PDF in and out): the page moves down
    ''' under the header; an unreadable PDF is reported to the caller.</summary>
    <Fact>
    Public Sub DigitalizacaoHeader_MovesContentDownInPlace_UnreadablePdfThrows()
        Dim pdf = MakePdf(Path.Combine(_export, "Digitalizado.pdf"), "Auto de noticia")
        Dim top = WordTop(pdf, "Auto")
        Dim header As New HeaderInfo With {.IsDigitalizacao = True, .HeaderText = "REG 5"}
        ConverterEmail.ConvertEmailToPDF(pdf, pdf, header)
        Assert.Contains("Referência: REG 5", PdfText(pdf))
        Assert.Equal(top - 50, WordTop(pdf, "Auto"), 1)
        File.WriteAllText(pdf, "%PDF-1.4 danificado")
        Assert.ThrowsAny(Of Exception)(Sub() ConverterEmail.ConvertEmailToPDF(pdf, pdf, header))
    End Sub

    <Theory>
    <InlineData("Nome;Valor;Obs", "Obs")>
    <InlineData("Nome;Valor;Obs" & vbLf & "Custas;102", "102")>
    Public Sub Csv_HeaderOnlyOrShortRowStillConverts(csv As String, expected As String)
        File.WriteAllText(Path.Combine(_dir, "tabela.csv"), csv)
        ConverterCsv.ConvertCsvToPdf(Path.Combine(_dir, "tabela.csv"), Path.Combine(_dir, "tabela.pdf"))
        Assert.Contains(expected, PdfText(Path.Combine(_dir, "tabela.pdf")))
    End Sub

    ''' <summary>A sheet whose first row is shorter than the table, measured as an .xlsb is (the
    ''' stand-in opens no .xlsb), kept with its headers and footers.</summary>
    <Fact>
    Public Sub Excel_XlsbWiderThanFirstRow_HeadersKeepTheirMargin()
        Using wb As New ClosedXML.Excel.XLWorkbook()
            Dim ws = wb.AddWorksheet("Folha")
            ws.Cell(1, 1).Value = "Mapa"
            ws.Cell(2, 1).InsertData({({"Nome", "Valor", "Data", "Obs"})})
            wb.SaveAs(Path.Combine(_dir, "mapa.xlsx"))
        End Using
        Dim workbook = ConverterExcel.OpenWorkbook(ConverterExcel.CreateExcelApplication(), Path.Combine(_dir, "mapa.xlsx"))
        ConverterExcel.ProcessAndExportWorkbook(workbook, Path.Combine(_dir, "mapa.pdf"), False, True)
        workbook.Close(False)
        Assert.Contains("Obs", PdfText(Path.Combine(_dir, "mapa.pdf")))
        Using d = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(_dir, "mapa.pdf"))
            Dim page = d.GetPage(1)
            Assert.True(page.GetWords().Max(Function(w) w.BoundingBox.Top) <= page.Height - 72, "data within the one-inch top margin")
        End Using
    End Sub

    <Fact>
    Public Sub Script_ThatDoesNotEndIsStoppedAtItsTimeout()
        ' A script writing into a pipe that nobody reads blocks, as one waiting for a window does.
        Dim fifo = Path.Combine(_dir, "pipe")
        Process.Start("mkfifo", $"""{fifo}""").WaitForExit()
        Dim run = AhkScripts.ExecuteScriptAsync($"FileAppend(""x"", ""{fifo}"")", 1000)
        Pump(Function() run.IsCompleted, 20)
        If Not run.IsCompleted Then File.ReadAllText(fifo) ' lets the script end
        Assert.IsType(Of TimeoutException)(run.Exception?.InnerException)
    End Sub

    <Fact>
    Public Sub Sync_AFieldWhoseScriptWritesNoStatusKeepsItsTextAndTheRestGoOn()
        ' A folder in the status file's place: the script cannot write it.
        Dim status = Directory.CreateDirectory(Path.Combine(InstallationManager.TempPath, "status_referencia.txt")).FullName
        Try
            Dim form = OpenForm(show:=True)
            Dim tipo = CStr(Find(Of ComboBox)(form, "cboTipoPapel").SelectedItem)
            Find(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 1"
            Find(Of TextBox)(form, "txtF7").Text = ""
            Click(form, "btnsync")
            Pump(Function() Find(Of Button)(form, "btnExecute").Enabled AndAlso Find(Of TextBox)(form, "txtF7").Text <> "", 40)
            Assert.Equal(("REG 1", tipo), (Find(Of TextBox)(form, "txtnstrHeaderText").Text, Find(Of TextBox)(form, "txtF7").Text))
        Finally
            Directory.Delete(status)
        End Try
    End Sub

    <Fact>
    Public Sub ClearHabilusFolder_MissingFolderListsNoFiles()
        Dim form = OpenForm(show:=True)
        Find(Of TextBox)(form, "txtStrHeaderOutput").Text = Path.Combine(_dir, "nenhuma")
        Click(form, "Button3")
        Assert.Empty(Find(Of TreeView)(form, "FolderTreeView").Nodes(0).Nodes)
    End Sub
End Class
