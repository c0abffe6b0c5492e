Imports System.Reflection
Imports System.Threading
Imports MimeKit
Imports PdfSharp.Pdf.IO

''' <summary>
''' Jobs 12-16: the export window (frmPesquisaN) and the pipeline behind it, driven through the
''' program's own handlers on a Windows Forms thread. Message boxes the handlers show are answered.
''' </summary>
<Collection("UI")>
Public Class ExportTests
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "exporttests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _export As String = Path.Combine(_dir, "export")
    Private ReadOnly _output As String = Path.Combine(_dir, "output")
    Private ReadOnly _messages As New List(Of String)
    Private _pickFile As String

    Public Sub New()
        Directory.CreateDirectory(_export)
        Directory.CreateDirectory(_output)
        Directory.CreateDirectory(InstallationManager.ConfigPath)
        ' The runner shadow-copies the program, so its bin\Resources comes from the test output folder.
        Dim resources = Path.Combine(Path.GetDirectoryName(New Uri(GetType(ExportTests).Assembly.CodeBase).LocalPath), "bin", "Resources")
        Directory.CreateDirectory(InstallationManager.ResourcesPath)
        For Each f In Directory.GetFiles(resources).Where(Function(x) resources <> InstallationManager.ResourcesPath)
            File.Copy(f, Path.Combine(InstallationManager.ResourcesPath, Path.GetFileName(f)), True)
        Next
        ' The program's own pattern files, as its start copies them from bin\Resources.
        For Each name In {"regex_nuipc.txt", "regex_ref.txt", "f7alertas.txt"}
            File.Copy(Path.Combine(InstallationManager.ResourcesPath, name), Path.Combine(InstallationManager.ConfigPath, name), True)
        Next
    End Sub

    ' ---- helpers ------------------------------------------------------------------------------

    ''' <summary>Runs body on an STA thread with a message loop; dialogs that open are answered.</summary>
    Private Sub OnUi(body As Func(Of frmPesquisaN, Task), Optional show As Boolean = False)
        Dim failure As Exception = Nothing
        Dim t As New Thread(
            Sub()
                If show Then frmPesquisaN.ShowForm()
                Dim form = frmPesquisaN.Instance
                CType(form.Controls.Find("txtStrHeaderExport", True)(0), TextBox).Text = _export
                CType(form.Controls.Find("txtStrHeaderOutput", True)(0), TextBox).Text = _output
                Dim answer As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler answer.Tick, Sub() AnswerDialogs(form)
                answer.Start()
                Dim start As New System.Windows.Forms.Timer With {.Interval = 10}
                AddHandler start.Tick, Async Sub()
                                           start.Stop()
                                           Try
                                               Await body(form)
                                           Catch ex As Exception
                                               failure = ex
                                           Finally
                                               answer.Stop()
                                               If Not form.IsDisposed Then form.Dispose()
                                               Application.ExitThread()
                                           End Try
                                       End Sub
                start.Start()
                Application.Run()
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(TimeSpan.FromMinutes(3)), "UI thread did not finish")
        If failure IsNot Nothing Then Throw New Exception("UI body failed", failure)
    End Sub

    ''' <summary>Message boxes are answered Yes/OK and recorded; the password prompt gets "segredo".</summary>
    Private Sub AnswerDialogs(main As Form)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f Is main OrElse Not f.Visible Then Continue For
            If TypeOf f Is PasswordPromptForm Then
                CType(f, PasswordPromptForm).Password = "segredo"
                f.DialogResult = DialogResult.OK
            ElseIf _pickFile IsNot Nothing AndAlso f.GetType().Name = "DialogForm" Then
                ' Mono's file dialog: the editable combo takes the file name, then Open.
                AllControls(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = _pickFile
                _pickFile = Nothing
                AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
            ElseIf f.GetType().Name.Contains("MessageBox") Then
                _messages.Add(String.Join(" | ", AllControls(f).Select(Function(c) c.Text)))
                Dim yes = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                f.DialogResult = If(yes IsNot Nothing, DialogResult.Yes, DialogResult.OK)
            End If
        Next
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    Private Shared Function Ctl(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Raises the control's event the way a user does, so the Handles join is exercised.</summary>
    Private Shared Sub Raise(c As Control, onMethod As String, args As EventArgs)
        c.GetType().GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {args.GetType()}, Nothing).Invoke(c, {args})
    End Sub

    Private Shared Sub Click(form As Form, name As String)
        Raise(form.Controls.Find(name, True)(0), "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>A one-page PDF with the given text, written through the program's iText API.</summary>
    Private Shared Sub MakePdf(path As String, text As String)
        Using w As New iText.Kernel.Pdf.PdfWriter(path)
            Using pdf As New iText.Kernel.Pdf.PdfDocument(w)
                Dim doc As New iText.Layout.Document(pdf)
                doc.Add(New iText.Layout.Element.Paragraph(text))
                doc.Close()
            End Using
        End Using
    End Sub

    Private Shared Async Function Until(condition As Func(Of Boolean), Optional seconds As Integer = 60) As Task
        Dim limit = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > limit Then Throw New TimeoutException("condition not reached")
            Await Task.Delay(100)
        End While
    End Function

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

    ' ---- job 12 ------------------------------------------------------------------------------

    <Fact>
    Public Sub Job12_EmailContent_SavesPartsUnpacksEmbeddedAndDetects()
        Dim pdfPath = Path.Combine(_dir, "oficio.pdf")
        MakePdf(pdfPath, "Oficio com a referencia 912345678 do registo")
        Dim inner As New BodyBuilder With {.TextBody = "Mensagem reencaminhada sobre 77/23.1TELSB"}
        inner.Attachments.Add("nota.txt", System.Text.Encoding.UTF8.GetBytes("nota interna"))
        Dim innerMsg = Mail("interior", inner)
        Dim outer As New BodyBuilder With {.HtmlBody = "<html><body><p>Processo n.º 123/24.5JAPRT</p></body></html>"}
        outer.Attachments.Add(pdfPath)
        outer.Attachments.Add(New MessagePart With {.Message = innerMsg})
        Dim msg = Mail("Pedido", outer)
        Dim eml = Path.Combine(_export, "download.eml")
        msg.WriteTo(eml)

        OnUi(Function(form)
                 Dim processor As New EmailContentProcessor(form)
                 processor.ProcessEmailContent(MimeMessage.Load(eml), _export, eml)
                 Dim names = Directory.GetFiles(_export).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
                 Assert.Equal({"001-email.mht", "02-oficio.pdf", "999-MSG_email.mht", "9999-MSG_nota.txt"}, names)
                 Assert.Contains("123/24.5JAPRT", File.ReadAllText(Path.Combine(_export, "001-email.mht")))
                 Assert.Equal({"123/24.5JAPRT", "77/23.1TELSB"}, form.DetectedNuipcList.OrderBy(Function(s) s).ToArray())
                 Assert.Equal({"912345678"}, form.DetectedRefList)
                 Assert.Equal("123/24.5JAPRT", form.DetectedNuipc)
                 Assert.Equal("912345678", form.DetectedRef)
                 Return Task.CompletedTask
             End Function)
    End Sub

    ' ---- job 13 ------------------------------------------------------------------------------

    <Fact>
    Public Sub Job13_Export_MergesEveryPartInOrderWithHeaderBookmarksAndMails()
        Dim att = Path.Combine(_dir, "anexos")
        Directory.CreateDirectory(att)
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

        OnUi(Async Function(form)
                 Call New EmailContentProcessor(form).ProcessEmailContent(MimeMessage.Load(eml), _export, eml)
                 Ctl(Of TextBox)(form, "txtnstrHeaderText").Text = "REG 2024-7"
                 Ctl(Of TextBox)(form, "txtstrGroupEmail").Text = "grupo@tribunal.pt"
                 Dim processor As New FileProcessor(form)
                 Dim merged = Await processor.SaveAndMergeEmailsAsync()

                 Assert.Equal(Path.Combine(_output, "REG 2024-7.pdf"), merged)
                 Using pdf = PdfReader.Open(merged, PdfDocumentOpenMode.Import)
                     Assert.Equal({"001-email", "02-requerimento", "03-folha", "04-tabela", "05-foto", "06-oficio"},
                                  pdf.Outlines.Select(Function(o) o.Title).ToArray())
                     Assert.Equal(6, pdf.PageCount)
                 End Using
                 Dim text = PdfText(merged)
                 For Each part In {"Registo de Entrada", "Referência: REG 2024-7", "Segue em anexo", "Requerimento de junção", "Montante", "Custas", "Oficio anexo"}
                     Assert.Contains(part, text)
                 Next
                 Dim bar = AllControls(form).OfType(Of VerticalProgressBar)().Single()
                 Assert.Equal((6, 6, False), (bar.Value, bar.Maximum, bar.Visible))

                 Dim outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
                 Dim before = If(Directory.Exists(outbox), Directory.GetFiles(outbox).Length, 0)
                 processor.EmailPDF(merged, "REG 2024-7")
                 Dim sent = MimeMessage.Load(Directory.GetFiles(outbox).OrderBy(Function(f) File.GetLastWriteTime(f)).Last())
                 Assert.Equal(before + 1, Directory.GetFiles(outbox).Length)
                 Assert.Equal("grupo@tribunal.pt", sent.To.Mailboxes.Single().Address)
                 Assert.StartsWith("REG 2024-7 - ", sent.Subject)
                 Assert.Equal("REG 2024-7.pdf", sent.Attachments.OfType(Of MimePart)().Single().FileName)
             End Function)
    End Sub

    <Fact>
    Public Sub Job14_LocalPdf_CopiedDetectedStampedShown()
        Dim picked = Path.Combine(_dir, "Digitalizado.pdf")
        MakePdf(picked, "Auto de noticia 55/24.0PBPRT com a referencia 911122233")
        _pickFile = picked
        OnUi(Async Function(form)
                 Click(form, "btnLocalFolder")
                 Dim tabs = Ctl(Of TabControl)(form, "TabControl1")
                 Await Until(Function() tabs.SelectedTab.Name = "TabPage6")
                 Dim copy = Path.Combine(_export, "Digitalizado.pdf")
                 Assert.Equal("MIME-Version: 1.0", File.ReadAllText(Path.Combine(_export, "001-email.mht")))
                 Assert.True(Ctl(Of RadioButton)(form, "rdoDigitalizacao").Checked)
                 Assert.Equal(("55/24.0PBPRT", "911122233"), (form.DetectedNuipc, form.DetectedRef))
                 Dim text = PdfText(copy)
                 Assert.Contains($"Data: {Date.Now:dd-MM-yyyy}", text)
                 Assert.Contains("Existe Suporte Fisico", text)
                 Assert.Contains("Auto de noticia", text)
             End Function, show:=True)
    End Sub
End Class
