Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports MimeKit
Imports ZXing

''' <summary>What the form tests share: config keys, a message loop that answers message boxes, private members, inputs.</summary>
Friend Module FormTest
    ''' <summary>
    ''' Removes every line that starts with key= and appends key=value at the end, creating the
    ''' folder and the file when missing. For example, an old strHeaderOutput line is dropped and
    ''' the new one written last.
    ''' </summary>
    Sub SetConfig(key As String, value As String)
        Dim configFile = Path.Combine(InstallationManager.ConfigPath, "config.txt")
        Directory.CreateDirectory(InstallationManager.ConfigPath)
        Dim lines = If(File.Exists(configFile), File.ReadAllLines(configFile).Where(Function(l) Not l.StartsWith(key & "=")).ToList(), New List(Of String))
        lines.Add(key & "=" & value)
        File.WriteAllLines(configFile, lines)
    End Sub

    ''' <summary>A timer on this thread that answers every message box (they run their own modal loop).</summary>
    Function MessageBoxAnswerer(Optional captions As List(Of String) = Nothing) As Windows.Forms.Timer
        ' Every 100 ms, all open message boxes are closed, and their captions are recorded when a
        ' list is given.
        Dim answerer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answerer.Tick, Sub()
                                      For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                          captions?.Add(box.Text)
                                          box.Close()
                                      Next
                                  End Sub
        answerer.Start()
        Return answerer
    End Function

    ''' <summary>
    ''' Puts on this thread a context whose Await continuations come back to it: Mono's
    ''' WindowsFormsSynchronizationContext posts to the thread that first touched it, which may be gone.
    ''' </summary>
    Sub UseOwnContext()
        ' Keeps Windows Forms from installing its own context when a control is created, which
        ' would replace the one set below.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Dim current = TryCast(SynchronizationContext.Current, ParkingContext)
        ' An existing ParkingContext is kept only if its control belongs to this thread
        ' (InvokeRequired is False); otherwise a new one is made.
        If current IsNot Nothing AndAlso Not current.Parking.InvokeRequired Then Return
        Dim parking As New Control()
        ' The handle has to exist on this thread before BeginInvoke can route work to it.
        parking.CreateControl()
        SynchronizationContext.SetSynchronizationContext(New ParkingContext(parking))
    End Sub

    Friend Class ParkingContext
        Inherits SynchronizationContext
        Public ReadOnly Parking As Control
        Public Sub New(parking As Control)
            Me.Parking = parking
        End Sub
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            ' Posted work is queued to the parking control's thread and runs when that thread next
            ' pumps, e.g. in Pump's DoEvents.
            Parking.BeginInvoke(d, state)
        End Sub
        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            Parking.Invoke(d, state)
        End Sub
        Public Overrides Function CreateCopy() As SynchronizationContext
            ' Copies are the same instance, so continuations from any copy still reach the same
            ' thread.
            Return Me
        End Function
    End Class

    ''' <summary>Runs the message loop until done() or the time is up.</summary>
    Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 90)
        ' Stops quietly at the deadline (90 s by default); callers assert on the state afterwards.
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > deadline
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Calls a private method, or reads a private field when args is empty and no method has that name.</summary>
    Function Priv(target As Object, name As String, ParamArray args As Object()) As Object
        ' Only non-public instance methods are found. An exception inside an invoked method comes
        ' back wrapped in TargetInvocationException, which the locked-file test relies on.
        Dim method = target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If method IsNot Nothing Then Return method.Invoke(target, args)
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Function Find(Of T As Control)(form As Form, name As String) As T
        ' Searches all nested controls and takes the first match; an empty result throws at index
        ' 0.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Function NewFolder(name As String) As String
        ' Each folder lives under the temp folder and is emptied on every call, so each test
        ' instance starts clean.
        Dim folder = Path.Combine(Path.GetTempPath(), "lanneriotests", name)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function BarcodeImage(folder As String, fileName As String, code As String, Optional format As ImageFormat = Nothing) As String
        ' A CODE_128 barcode of 500×150 with a margin of 20, saved as PNG unless another format is
        ' given.
        Dim writer As New BarcodeWriter With {.Format = BarcodeFormat.CODE_128, .Options = New Common.EncodingOptions With {.Width = 500, .Height = 150, .Margin = 20}}
        Dim filePath = Path.Combine(folder, fileName)
        Using bmp = writer.Write(code)
            bmp.Save(filePath, If(format, ImageFormat.Png))
        End Using
        Return filePath
    End Function

    ''' <summary>A one-page PDF whose text is the given lines (Helvetica).</summary>
    Function MakePdf(filePath As String, ParamArray lines As String()) As String
        ' The content stream uses Helvetica at 12 pt with 14 pt leading, starts at (50, 780), and
        ' shows each line followed by T* to move to the next line.
        Dim content = "BT /F1 12 Tf 14 TL 50 780 Td " & String.Join(" ", lines.Select(Function(l) $"({l}) Tj T*")) & " ET"
        Dim objects = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
            $"<< /Length {content.Length} >>{vbLf}stream{vbLf}{content}{vbLf}endstream", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i = 0 To objects.Length - 1
            ' Each object's start offset is taken before it is appended. The text is ASCII, so a
            ' character offset is also a byte offset.
            offsets.Add(pdf.Length)
            pdf.Append($"{i + 1} 0 obj{vbLf}{objects(i)}{vbLf}endobj{vbLf}")
        Next
        Dim xref = pdf.Length
        ' The xref lists object 0 as the free head plus one entry per object. Each entry ends in
        ' CRLF so that it is 20 bytes long.
        pdf.Append($"xref{vbLf}0 {objects.Length + 1}{vbLf}0000000000 65535 f{vbCrLf}")
        offsets.ForEach(Sub(o) pdf.Append($"{o:D10} 00000 n{vbCrLf}"))
        ' startxref gives the byte offset at which the xref section begins.
        pdf.Append($"trailer << /Size {objects.Length + 1} /Root 1 0 R >>{vbLf}startxref{vbLf}{xref}{vbLf}%%EOF")
        File.WriteAllText(filePath, pdf.ToString(), Encoding.ASCII)
        Return filePath
    End Function
End Module

''' <summary>Registo PD through frmDigitalizacao's own code.</summary>
Public Class RegistoPdTests
    Implements IDisposable

    Private ReadOnly exportFolder As String = NewFolder("registo_export")
    Private ReadOnly outputFolder As String = NewFolder("registo_pdf")
    Private ReadOnly imagesFolder As String = NewFolder("registo_imagens")
    Private form As frmDigitalizacao
    Private ReadOnly captions As New List(Of String)
    ''' <summary>
    ''' Its captions list lets a test check which message boxes were shown.
    ''' </summary>
    Private ReadOnly answerer As Windows.Forms.Timer = MessageBoxAnswerer(captions)

    Public Sub New()
        UseOwnContext()
        SetConfig("strHeaderExport", exportFolder) ' a folder of the user's own, not the scripts' temp folder
        ' The temp folder is emptied, so files copied by earlier tests do not show up in this one.
        If Directory.Exists(InstallationManager.TempPath) Then Directory.Delete(InstallationManager.TempPath, True)
        Directory.CreateDirectory(InstallationManager.TempPath) ' as the program's start makes it
        SetConfig("strHeaderOutput", outputFolder)
        frmDigitalizacao.ShowForm()
        form = frmDigitalizacao.Instance
        Pump(Function() form.IsHandleCreated, 5)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        answerer.Dispose()
    End Sub

    Private ReadOnly Property Rows As Dictionary(Of String, String)
        Get
            ' Maps each file to "barcode/manual", skipping the grid's new-row placeholder. A read
            ' code gives "RE…/" and a hand-typed one gives "/RE…".
            Return Find(Of DataGridView)(form, "DataGridView1").Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                ToDictionary(Function(r) CStr(r.Cells("File").Value), Function(r) $"{r.Cells("BarcodeValue").Value}/{r.Cells("ManualBarcode").Value}")
        End Get
    End Property

    Private ReadOnly Property Failed As String()
        Get
            Return Find(Of ListBox)(form, "lstFailed").Items.Cast(Of String)().ToArray()
        End Get
    End Property

    ''' <summary>The two coded images and a blank one, loaded as the folder button does after its dialog.</summary>
    Private Sub LoadFolder(Optional withBlank As Boolean = True)
        BarcodeImage(imagesFolder, "a.png", "RE123456789PT")
        BarcodeImage(imagesFolder, "b.jpg", "RR987654321PT", ImageFormat.Jpeg)
        If withBlank Then
            ' A white image with no code, which should end up in the failed list.
            Using blank As New Bitmap(400, 300)
                Graphics.FromImage(blank).Clear(Color.White)
                blank.Save(Path.Combine(imagesFolder, "c.png"), ImageFormat.Png)
            End Using
        End If
        ' The private method is called with the file list directly, skipping the folder dialog.
        Priv(form, "ProcessLocalNetworkFiles", Directory.GetFiles(imagesFolder).AsEnumerable())
    End Sub

    <Fact> Sub RegistoPdOpensOneWindowWithGridsAndVersion()
        frmDigitalizacao.ShowForm()
        Assert.Same(form, frmDigitalizacao.Instance)
        Assert.True(form.Visible AndAlso frmDigitalizacao.IsActive)
        Assert.Equal(3, Find(Of DataGridView)(form, "DataGridView1").Columns.Count)
        Assert.Equal(7, Find(Of DataGridView)(form, "DataGridView2").Columns.Count)
        Assert.StartsWith("V. 1.0.0", Find(Of Label)(form, "Label5").Text)
        Assert.Equal("Anexos: 0", Find(Of Label)(form, "lblAttachmentsCount").Text)
    End Sub

    <Fact> Sub FolderImagesAreCopiedAndTheirCodesRead()
        LoadFolder()
        ' The image whose code could not be read still gets a row.
        Assert.Equal({"a.png", "b.jpg", "c.png"}, Rows.Keys.OrderBy(Function(k) k))
        Assert.Equal("RE123456789PT/", Rows("a.png"))
        Assert.Equal("RR987654321PT/", Rows("b.jpg"))
        Assert.Equal({"c.png"}, Failed)
        ' Folder images are copied into the export folder from config.txt.
        Assert.True(File.Exists(Path.Combine(exportFolder, "b.jpg")))
        Assert.Equal("Não Detectados: 1", Find(Of Label)(form, "lblFailedCount").Text)
    End Sub

    <Fact> Sub DownloadedEmailImageAndPdfAttachmentsAreListed()
        Dim body As New BodyBuilder With {.TextBody = "Devolvidos"}
        ' The attachments are a barcode image, a PDF whose text holds a code, and a text file,
        ' which must not be listed.
        body.Attachments.Add("a.png", File.ReadAllBytes(BarcodeImage(imagesFolder, "a.png", "RE123456789PT")))
        body.Attachments.Add("aviso.pdf", File.ReadAllBytes(MakePdf(Path.Combine(imagesFolder, "aviso.pdf"), "Registo RE111222333PT")))
        body.Attachments.Add("nota.txt", Encoding.UTF8.GetBytes("texto"))
        Dim message As New MimeMessage With {.Subject = "Devolvidos", .Body = body.ToMessageBody()}
        message.From.Add(New MailboxAddress("CTT", "ctt@example.pt"))
        Dim emlPath = Path.Combine(exportFolder, "devolvidos.eml")
        message.WriteTo(emlPath)

        ' The raw message text is handed to the form, together with the export folder to save
        ' into.
        form.DIGIProcessEmailContent(File.ReadAllText(emlPath), exportFolder)

        Assert.Equal({"a.png", "aviso.pdf"}, Rows.Keys.OrderBy(Function(k) k))
        Assert.Equal("RE123456789PT/", Rows("a.png"))
        Assert.Equal("RE111222333PT/", Rows("aviso.pdf"))
    End Sub

    <Fact> Sub FailedItemFixedByHandInImagePreviewForm()
        LoadFolder()
        Dim lst = Find(Of ListBox)(form, "lstFailed")
        lst.SelectedItem = "c.png"
        Dim shownImage As Image = Nothing
        ' Polls for the preview form and stops itself on first sight, so it answers only once. It
        ' fills the single text box and clicks the accept button.
        Dim answer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    Dim preview = Application.OpenForms.OfType(Of ImagePreviewForm)().FirstOrDefault()
                                    If preview Is Nothing Then Return
                                    answer.Stop()
                                    shownImage = FindAll(Of PictureBox)(preview).Single().Image
                                    FindAll(Of TextBox)(preview).Single().Text = "RE555666777PT"
                                    CType(preview.AcceptButton, Button).PerformClick()
                                End Sub
        answer.Start()
        ' The private double-click handler is invoked with a two-click left-button event.
        Priv(form, "lstFailed_MouseDoubleClick", lst, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))

        Assert.NotNull(shownImage)
        ' The typed code lands in the manual column, and the item leaves the failed list.
        Assert.Equal("/RE555666777PT", Rows("c.png"))
        Assert.Empty(Failed)
    End Sub

    <Fact> Sub EachRowBecomesBarcodePdf()
        LoadFolder(withBlank:=False)
        Find(Of Button)(form, "buttonSaveAsPDF").PerformClick()
        For Each code In {"RE123456789PT", "RR987654321PT"}
            ' One PDF per row, named after its code.
            Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(outputFolder, code & ".pdf")))
        Next
    End Sub

    <Fact> Sub RegistarMovesUsedCodesAndRegistersTheRest()
        LoadFolder(withBlank:=False)
        ' RE123456789PT is already used in the court's program: checkpd finds its registo there.
        File.WriteAllText(Path.Combine(InstallationManager.TempPath, "RE123456789PT.txt"), "12345/2024")
        ' ExecuteCount is read from the settings first; the run should raise it by one.
        Dim before = ExecuteCount()

        Find(Of Button)(form, "buttonProcessBarcodes").PerformClick()
        Dim ok = Find(Of ListBox)(form, "lstOKBarcodes")
        Dim grid2 = Find(Of DataGridView)(form, "DataGridView2")
        ' Waits for one OK item and a data row in the second grid beyond its new-row placeholder.
        Pump(Function() ok.Items.Count = 1 AndAlso grid2.Rows.Count > 1)

        Assert.Equal({"b.jpg"}, ok.Items.Cast(Of String)())
        Assert.True(File.Exists(Path.Combine(outputFolder, "RR987654321PT.pdf")))
        ' The used code goes to the second grid, with its file name and code in the first two
        ' cells.
        Assert.Equal({"a.png", "RE123456789PT"}, grid2.Rows(0).Cells.Cast(Of DataGridViewCell)().Take(2).Select(Function(c) CStr(c.Value)))
        Assert.Equal(before + 1, ExecuteCount())
    End Sub

    ''' <summary>A new user opens Registo PD before the export form has first written config.txt: the defaults it would write are used.</summary>
    <Fact> Sub RegistoPdWorksBeforeConfigTxtExists()
        ' config.txt is kept in memory and written back in Finally, so later tests find it
        ' unchanged.
        Dim saved = File.ReadAllText(AppConfig.ConfigFilePath)
        form.Close()
        File.Delete(AppConfig.ConfigFilePath)
        Try
            frmDigitalizacao.ShowForm()
            form = frmDigitalizacao.Instance
            LoadFolder(withBlank:=False)
            Assert.Equal("Anexos: 2", Find(Of Label)(form, "lblAttachmentsCount").Text)
            ' With no config.txt, images are copied into the program's temp folder as the export
            ' folder.
            Assert.True(File.Exists(Path.Combine(InstallationManager.TempPath, "b.jpg")))
        Finally
            File.WriteAllText(AppConfig.ConfigFilePath, saved)
        End Try
    End Sub

    Private Shared Function ExecuteCount() As Integer
        ' Reads the settings object through reflection, by its full type name and its Default
        ' property.
        Dim settings = GetType(frmDigitalizacao).Assembly.GetType("LANNERIO.Mail.My.MySettings").GetProperty("Default").GetValue(Nothing)
        Return CInt(settings.GetType().GetProperty("ExecuteCount").GetValue(settings))
    End Function

    Private Shared Function FindAll(Of T As Control)(parent As Control) As IEnumerable(Of T)
        ' Returns matching children first, then recursively every descendant's matches.
        Return parent.Controls.OfType(Of T)().Concat(parent.Controls.Cast(Of Control)().SelectMany(Function(c) FindAll(Of T)(c)))
    End Function

    ''' <summary>A declared name with folders or a whole path is saved by its file name in the temp folder.</summary>
    <Fact> Sub EmailAttachmentNamedWithAPathStaysInTempFolder()
        Dim elsewhere = Path.Combine(NewFolder("registo_fora"), "a.png")
        Dim body As New BodyBuilder With {.TextBody = "Devolvidos"}
        ' The attachment's declared file name is a full path in another folder; the test checks
        ' that nothing is written there.
        body.Attachments.Add("a.png", File.ReadAllBytes(BarcodeImage(imagesFolder, "a.png", "RE123456789PT"))).ContentDisposition.FileName = elsewhere
        Dim message As New MimeMessage With {.Subject = "Devolvidos", .Body = body.ToMessageBody()}
        Using eml As New MemoryStream()
            message.WriteTo(eml)
            form.DIGIProcessEmailContent(Encoding.UTF8.GetString(eml.ToArray()), exportFolder)
        End Using
        Assert.False(File.Exists(elsewhere))
        Assert.Equal("RE123456789PT/", Rows("a.png"))
    End Sub

    ''' <summary>A PDF attachment that cannot be converted is not registered, and the run is not reported complete.</summary>
    <Fact> Sub RegistarSkipsUnconvertedPdfAndDoesNotReportAllProcessed()
        BarcodeImage(imagesFolder, "a.png", "RE123456789PT")
        MakePdf(Path.Combine(imagesFolder, "aviso.pdf"), "Registo RE111222333PT")
        Priv(form, "ProcessLocalNetworkFiles", Directory.GetFiles(imagesFolder).AsEnumerable())
        ' The private method returns a Task, which is pumped until it completes.
        Dim run = CType(Priv(form, "ProcessBarcodes", outputFolder, "registarpd"), Task)
        Pump(Function() run.IsCompleted)
        ' Only the image is registered, and no "Processamento Completo" box appears.
        Assert.Equal({"a.png"}, Find(Of ListBox)(form, "lstOKBarcodes").Items.Cast(Of String)())
        Assert.DoesNotContain("Processamento Completo", captions)
    End Sub

    ''' <summary>A folder file that cannot be copied reaches the folder button, which tells the user.</summary>
    <Fact> Sub LockedFolderFileIsReported()
        BarcodeImage(imagesFolder, "a.png", "RE123456789PT")
        ' FileShare.None locks the second image during the call. Reflection wraps the copy failure
        ' in a TargetInvocationException whose InnerException is the IOException.
        Using locked As New FileStream(BarcodeImage(imagesFolder, "b.png", "RR987654321PT"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() Priv(form, "ProcessLocalNetworkFiles", Directory.GetFiles(imagesFolder).AsEnumerable()))
            Assert.IsAssignableFrom(Of IOException)(ex.InnerException)
        End Using
    End Sub
End Class
