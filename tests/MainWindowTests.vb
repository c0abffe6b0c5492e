Imports System.Reflection
Imports System.Threading
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

' The main window, driven through the window's own controls under xvfb.
Public Class MainWindowTests
    ''' <summary>
    ''' Fixtures are written into this temp folder, and config.txt points the export folder at its
    ''' "export" subfolder. Fixture overwrites files by name and nothing here empties the folder, so
    ''' files from earlier tests stay unless a test removes them.
    ''' </summary>
    Private Shared ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "mainwin-tests")
    ' Dialog handlers by form type; message boxes are closed and their captions kept.
    Private ReadOnly dialogs As New Dictionary(Of Type, Action(Of Form))
    ''' <summary>
    ''' Captions of the message boxes that OnUi closed, in the order the timer saw them. xUnit
    ''' builds a fresh class instance for each test, so each test starts with an empty list and its
    ''' own dialog handlers.
    ''' </summary>
    Private ReadOnly captions As New List(Of String)

#Region "Helpers"

    ''' <summary>Runs body on an STA thread with a message pump, answering dialogs as it goes.</summary>
    Private Sub OnUi(body As Func(Of Task))
        ' Holds whatever the UI thread threw, so it can be rethrown on the test thread after Join.
        ' An exception left unhandled on that thread would not become a test failure.
        Dim failure As Exception = Nothing
        Dim thread As New Thread(
            Sub()
                Try
                    ' Awaits inside body then resume on this thread, which is also the thread
                    ' running the DoEvents loop below. Without this, continuations could be posted
                    ' to a thread that no longer pumps.
                    UseOwnContext()
                    ' The timer ticks every 100 ms and a dialog stays open across several ticks.
                    ' Recording each form once keeps its handler from being queued again on every
                    ' tick.
                    Dim seen As New HashSet(Of Form)
                    Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                    AddHandler timer.Tick,
                        Sub()
                            ' ToList takes a snapshot because closing or opening forms changes
                            ' OpenForms during the loop.
                            For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                If Not seen.Add(f) Then Continue For
                                ' Queued, not run here: Mono does not tick a timer again while its Tick runs.
                                If f.GetType().Name = "MessageBoxForm" Then
                                    ' Message boxes are matched by their runtime type name, not by
                                    ' a type. They are closed, never answered, so code after them
                                    ' sees the default result.
                                    captions.Add(f.Text) : f.BeginInvoke(New Action(AddressOf f.Close))
                                ElseIf dialogs.ContainsKey(f.GetType()) Then
                                    ' The lookup uses the exact runtime type, so a form derived
                                    ' from a registered type gets no handler.
                                    Dim handler = dialogs(f.GetType())
                                    f.BeginInvoke(Sub() handler(f))
                                End If
                            Next
                        End Sub
                    timer.Start()
                    ' Body starts on this thread and runs until its first Await. From then on it
                    ' moves forward only through continuations that DoEvents runs in the loop
                    ' below.
                    Dim task = body()
                    ' This stands in for Application.Run: the loop pumps messages, timer ticks and
                    ' posted continuations until the task ends. The 10 ms sleep keeps it from
                    ' spinning.
                    While Not task.IsCompleted
                        Application.DoEvents() : Thread.Sleep(10)
                    End While
                    timer.Dispose()
                    ' GetResult rethrows the body's own exception rather than an
                    ' AggregateException. The Catch then stores it for the test thread.
                    task.GetAwaiter().GetResult()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        ' Windows Forms and the WebView2 control expect a single-threaded apartment, and this must
        ' be set before Start.
        thread.SetApartmentState(ApartmentState.STA)
        ' There is no timeout: a body whose task never completes keeps the test thread blocked in
        ' Join.
        thread.Start() : thread.Join()
        ' Rethrown on the caller's thread with the original kept as InnerException, so its stack
        ' trace survives.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>
    ''' Polls condition every 50 ms. It awaits between polls, so OnUi's loop keeps pumping and the
    ''' condition is checked on the UI thread. After ms milliseconds (20 s by default) it returns
    ''' False instead of throwing, so callers can wrap it in Assert.True with a message.
    ''' </summary>
    Private Shared Async Function Until(condition As Func(Of Boolean), Optional ms As Integer = 20000) As Task(Of Boolean)
        Dim watch = Diagnostics.Stopwatch.StartNew()
        While Not condition()
            If watch.ElapsedMilliseconds > ms Then Return False
            Await Task.Delay(50)
        End While
        Return True
    End Function

    ''' <summary>Fresh stored account (and extra accounts) and config.txt for one test.</summary>
    Private Shared Sub Setup(email As String, extras As String(), ParamArray config As String())
        ' As the start does: folders made, pattern files copied from bin/Resources.
        InstallationManager.CreateDirectories()
        InstallationManager.CopyResourceFiles()
        ' Removes the stored main account, its entropy and the extra accounts, so each test starts
        ' with no account. File.Delete does not throw for a file that is not there.
        For Each name In {"credentials.bin", "entropy.bin", "additional_accounts.bin"}
            File.Delete(Path.Combine(InstallationManager.ConfigPath, name))
        Next
        ' config.txt is rewritten whole each time: telemetry off, the export folder under Work,
        ' then any key=value lines the test passes.
        File.WriteAllLines(AppConfig.ConfigFilePath, {"telemetry_enabled=false", $"strHeaderExport={Path.Combine(Work, "export")}"}.Concat(config))
        ' With no email, nothing is stored and extras is never read, so callers may pass Nothing.
        ' On start the window then has no account to open.
        If email Is Nothing Then Return
        SecureCredentialsManager.SaveCredentials(email, "segredo")
        ' Each extra account is stored with OpenInNewTab set. This is why StartMain is given one
        ' tab per extra plus the main tab, e.g. two extras give StartMain(3).
        SecureCredentialsManager.SaveAdditionalAccounts(extras.Select(Function(x) New AdditionalAccount(x, True)).ToList())
    End Sub

    ''' <summary>
    ''' The wait ends only when there are exactly tabCount tabs and each one's CoreWebView2 has a
    ''' Source other than about:blank. CoreWebView2 is Nothing until the control initializes, so the
    ''' ?. and the about:blank fallback keep the wait going until then.
    ''' </summary>
    Private Shared Async Function StartMain(tabCount As Integer) As Task(Of MainForm)
        Dim form As New MainForm()
        form.Show()
        Assert.True(Await Until(Function() Tabs(form).TabCount = tabCount AndAlso
            Enumerable.Range(0, tabCount).All(Function(i) If(View(form, i).CoreWebView2?.Source, "about:blank") <> "about:blank")), "tabs opened")
        Return form
    End Function

    Private Shared Function Tabs(f As Form) As TabControl
        Return CType(f.Controls("TabControl"), TabControl)
    End Function

    Private Shared Function Titles(f As Form) As String()
        Return Tabs(f).TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray()
    End Function

    Private Shared Function View(f As Form, index As Integer) As WebView2
        ' Assumes the WebView2 is the first control on each tab page.
        Return CType(Tabs(f).TabPages(index).Controls(0), WebView2)
    End Function

    ''' <summary>
    ''' Tries the tool strip and the first menu's drop-down under the same name. The ?. makes a
    ''' missing item a no-op, so one helper serves both, and an item of that name in both places
    ''' would be clicked twice.
    ''' </summary>
    Private Shared Sub ClickItem(f As Form, name As String)
        CType(f.Controls("ToolStrip"), ToolStrip).Items(name)?.PerformClick()
        CType(f.Controls("MenuStrip"), MenuStrip).Items.Cast(Of ToolStripMenuItem).First().DropDownItems(name)?.PerformClick()
    End Sub

    ''' <summary>
    ''' Writes content to a named file in Work, replacing any file of that name, and returns the
    ''' full path. Tests turn that path into a file URI for the browser or for config.txt.
    ''' </summary>
    Private Shared Function Fixture(name As String, content As String) As String
        Directory.CreateDirectory(Work)
        Dim file = Path.Combine(Work, name)
        IO.File.WriteAllText(file, content)
        Return file
    End Function

#End Region

    <Fact>
    Public Sub FirstRunAsksForTheAccountThenOpensMainAndExtraTabs()
        ' No stored account, so the settings dialog the window opens at start is answered by the
        ' handler below.
        Setup(Nothing, Nothing)
        Dim settings As Form = Nothing
        ' The handler is registered before the window exists. The OnUi timer queues it with
        ' BeginInvoke once it sees the settings form, so it runs while that form is shown.
        dialogs(GetType(SettingsForm)) =
            Sub(s)
                settings = s
                Find(Of TextBox)(s, "txtMainEmail").Text = "joao.silva@tribunais.org.pt"
                Find(Of TextBox)(s, "txtMainPassword").Text = "segredo"
                Find(Of TextBox)(s, "txtAdditionalEmail").Text = "seccao@tribunais.org.pt"
                ' Adding the typed extra address before saving is what yields a second tab, so
                ' StartMain waits for two.
                Find(Of Button)(s, "btnAddAccount").PerformClick()
                Find(Of Button)(s, "btnSave").PerformClick()
            End Sub
        OnUi(Async Function()
                 Dim f = Await StartMain(2)
                 ' Disposed, so no finalizer of it runs later (Mono's fails and ends the program).
                 Assert.True(settings.IsDisposed)
                 ' Tab titles are the part of each address before the @.
                 Assert.Equal({"joao.silva", "seccao"}, Titles(f))
                 Assert.Equal("https://outlook.office.com/mail/seccao@tribunais.org.pt/", View(f, 1).CoreWebView2.Source)
                 Assert.Same(f, MainForm.Instance)
                 ' Start-up does not wait forever for the main tab: the unread timer starts after it.
                 Assert.True(Await Until(Function() CType(Priv(f, "unreadCountTimer"), Windows.Forms.Timer).Enabled))
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub SettingsSavesAccountsThatAreReadBack()
        ' One extra account is stored first; the settings dialog adds a second one, which the row
        ' count later checks.
        Setup("joao.silva@tribunais.org.pt", {"um@tribunais.org.pt"})
        Dim rows As New List(Of String)
        dialogs(GetType(SettingsForm)) =
            Sub(s)
                Find(Of TextBox)(s, "txtMainPassword").Text = "nova"
                Find(Of TextBox)(s, "txtAdditionalEmail").Text = "dois@tribunais.org.pt"
                Find(Of Button)(s, "btnAddAccount").PerformClick()
                Find(Of Button)(s, "btnSave").PerformClick()
            End Sub
        OnUi(Async Function()
                 Dim f = Await StartMain(2)
                 ' This first opening uses the handler above, which changes the password, adds an
                 ' account and saves. The handler below replaces it for the second opening.
                 ClickItem(f, "mnuSettings")
                 ' Opened again, the form shows what was stored.
                 dialogs(GetType(SettingsForm)) =
                     Sub(s)
                         ' Column 1 of each grid row holds the account address. The rows go into a
                         ' list declared outside OnUi, so they can be checked after the UI thread
                         ' ends.
                         rows.AddRange(Find(Of DataGridView)(s, "dgvAccounts").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
                         s.Close()
                     End Sub
                 ClickItem(f, "mnuSettings")
                 f.Dispose()
             End Function)
        ' The main address is unchanged and the password is the one typed in the dialog.
        Assert.Equal(("joao.silva@tribunais.org.pt", "nova"), SecureCredentialsManager.GetCredentials())
        Assert.Equal({"um@tribunais.org.pt", "dois@tribunais.org.pt"}, rows)
        Assert.True(SecureCredentialsManager.GetAdditionalAccounts().All(Function(a) a.OpenInNewTab))
        ' The main account saved again: the extra accounts stay readable.
        SecureCredentialsManager.SaveCredentials("joao.silva@tribunais.org.pt", "outra")
        ' After the main credentials are stored again, both extra accounts still read back.
        Assert.Equal(2, SecureCredentialsManager.GetAdditionalAccounts().Count)
    End Sub

    <Fact>
    Public Sub FecharCleansUpAndCloses()
        Setup("joao.silva@tribunais.org.pt", {"um@tribunais.org.pt"})
        OnUi(Async Function()
                 Dim f = Await StartMain(2)
                 ' Both views are captured before exit, since their tab pages go away with the
                 ' form.
                 Dim views = {View(f, 0), View(f, 1)}
                 ClickItem(f, "ExitToolStripMenuItem")
                 ' Until is used because the exit may finish after the click returns.
                 Assert.True(Await Until(Function() f.IsDisposed))
                 Assert.True(views.All(Function(v) v.IsDisposed))
             End Function)
        ' Mono posts Application.Exit's WM_QUIT to the thread that first opened a window (here, the
        ' runner's); taken off here so that its next dialog does not end at once.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub CloseAndRefreshTab_NamesStayWithTheirTabs()
        ' Two extra accounts give three tabs, so closing the middle one shows how the remaining
        ' names shift.
        Setup("joao.silva@tribunais.org.pt", {"um@tribunais.org.pt", "dois@tribunais.org.pt"})
        OnUi(Async Function()
                 Dim f = Await StartMain(3)
                 ' Closes the first extra account's tab. The titles at indexes 0 and 2 become
                 ' indexes 0 and 1.
                 Tabs(f).SelectedIndex = 1
                 ClickItem(f, "CloseTabButton")
                 Assert.Equal({"joao.silva", "dois"}, Titles(f))
                 ' The unread update names each tab from settingsAccountTabs, which moved along.
                 Priv(f, "UpdateAllTabsUnreadCount", Nothing, EventArgs.Empty)
                 Assert.True(Await Until(Function() Titles(f)(1) = "dois"))
                 ' Key 1 of the private map now names the second extra account, so the keys were
                 ' renumbered after the removal.
                 Assert.Equal("dois@tribunais.org.pt", CType(Priv(f, "settingsAccountTabs"), Dictionary(Of Integer, String))(1))
                 ' The main account's tab stays.
                 Tabs(f).SelectedIndex = 0
                 ' Closing index 0, the main account's tab, is refused: the count stays 2 and the
                 ' refusal's message box caption is recorded.
                 ClickItem(f, "CloseTabButton")
                 Assert.Equal(2, Tabs(f).TabCount)
                 Assert.Contains("Fechar Separador", captions)
                 ' Refresh loads the selected tab again.
                 Dim reloaded = False
                 ' Attached before the click, so a navigation that completes quickly is not
                 ' missed.
                 AddHandler View(f, 1).NavigationCompleted, Sub() reloaded = True
                 Tabs(f).SelectedIndex = 1
                 ClickItem(f, "RefreshButton")
                 Assert.True(Await Until(Function() reloaded))
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub UnreadCountInTitle_TabStillFoundByName()
        Setup("joao.silva@tribunais.org.pt", {"seccao@tribunais.org.pt"})
        OnUi(Async Function()
                 Dim f = Await StartMain(2)
                 ' A page that shows no unread count leaves the bare account name.
                 Tabs(f).TabPages(1).Text = "seccao (3)"
                 Priv(f, "UpdateAllTabsUnreadCount", Nothing, EventArgs.Empty)
                 Assert.True(Await Until(Function() Titles(f)(1) = "seccao"))
                 ' The export form names the tab as it was; the count may have changed since.
                 Tabs(f).TabPages(1).Text = "seccao (2)"
                 Tabs(f).SelectedIndex = 0
                 ' Runs on a pool thread so the UI loop keeps pumping meanwhile; 100 is passed as
                 ' its delay. The given title carries a count that differs from the tab's current
                 ' one, so the tab can only be found by the account name before the parenthesis.
                 Dim worker = Task.Run(Sub() f.SendControlShift9ToTabAfterDelay("seccao (5)", 100))
                 Assert.True(Await Until(Function() Tabs(f).SelectedIndex = 1 AndAlso worker.IsCompleted))
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub ExportarEmail_WithNoMessageOpen_SaysSoAndFreesTheButtons()
        ' No extra accounts, so there is one tab with no message open in it.
        Setup("joao.silva@tribunais.org.pt", {})
        OnUi(Async Function()
                 Dim f = Await StartMain(1)
                 ClickItem(f, "DownloadButton")
                 ' Each export attempt has to produce its own error box before the next button is
                 ' clicked.
                 Assert.True(Await Until(Function() captions.Count = 1))
                 ClickItem(f, "BetaExportButton")
                 Assert.True(Await Until(Function() captions.Count = 2))
                 Assert.Equal({"Erro", "Erro"}, captions)
                 ' Both in-progress flags are back to False after the failures, so the buttons
                 ' work again.
                 Assert.False(CBool(Priv(f, "_isDownloadInProgress")) OrElse CBool(Priv(f, "_betaMode")))
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub PageAskingForANewWindow_OpensItInANewTab()
        Setup("joao.silva@tribunais.org.pt", {})
        OnUi(Async Function()
                 Dim f = Await StartMain(1)
                 Dim core = View(f, 0).CoreWebView2
                 Dim args As New CoreWebView2NewWindowRequestedEventArgs With {.Uri = "https://www.citius.mj.pt/portal/"}
                 ' Reads the private delegate behind NewWindowRequested and invokes it directly,
                 ' as the browser would raise the event. The args carry only the requested Uri.
                 CType(GetType(CoreWebView2).GetField("NewWindowRequestedEvent", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(core), [Delegate]).DynamicInvoke(core, args)
                 ' Handled is set by the window's own handler, meaning it took the request itself.
                 Assert.True(args.Handled)
                 Assert.True(Await Until(Function() Tabs(f).TabCount = 2 AndAlso View(f, 1).CoreWebView2?.Source = args.Uri))
                 ' The new tab is titled with the host of the requested address.
                 Assert.Equal("www.citius.mj.pt", Titles(f)(1))
                 f.Dispose()
             End Function)
    End Sub

    ''' <summary>
    ''' A minimal text message with CRLF line ends and an empty line between headers and body. The
    ''' NUIPC appears in both the subject and the body.
    ''' </summary>
    Private Const Email As String =
        "From: ministerio@tribunais.org.pt" & vbCrLf & "To: seccao@tribunais.org.pt" & vbCrLf &
        "Subject: Processo 1234/24.5PBLSB" & vbCrLf & "MIME-Version: 1.0" & vbCrLf &
        "Content-Type: text/plain; charset=utf-8" & vbCrLf & vbCrLf &
        "Remete-se o auto do NUIPC 1234/24.5PBLSB." & vbCrLf

    <Fact>
    Public Sub ExportarEmail_OpensExportFormWithTheNuipc()
        Dim eml = Fixture("mensagem.eml", Email)
        ' outlook_url points the main tab at the .eml file, so the message loads at start.
        ' StartMain is not used because the test waits for the export form rather than for the
        ' tab's navigation.
        Setup("joao.silva@tribunais.org.pt", {}, $"outlook_url={New Uri(eml).AbsoluteUri}")
        OnUi(Async Function()
                 Dim f As New MainForm()
                 f.Show()
                 Assert.True(Await Until(Function() frmPesquisaN.IsActive AndAlso frmPesquisaN.Instance.DetectedNuipc <> ""), "export form with NUIPC")
                 Assert.Equal("1234/24.5PBLSB", frmPesquisaN.Instance.DetectedNuipc)
                 ' The exported message lands in the export folder that Setup put in config.txt.
                 Assert.True(File.Exists(Path.Combine(Work, "export", "001-email.mht")))
                 Assert.False(CBool(Priv(f, "_isDownloadInProgress")))
                 frmPesquisaN.Instance.Close()
                 ' The next message starts from an empty export folder.
                 Await f.AddNewTab(New Uri(Fixture("segunda.eml", Email.Replace("1234/", "5678/"))).AbsoluteUri, "segunda", False)
                 Assert.True(Await Until(Function() frmPesquisaN.IsActive AndAlso frmPesquisaN.Instance.DetectedNuipc = "5678/24.5PBLSB"), "second message")
                 ' Only one file remains, still numbered 001, so the earlier export was removed
                 ' before the second one was written.
                 Assert.Equal({"001-email.mht"}, Directory.GetFiles(Path.Combine(Work, "export")).Select(AddressOf Path.GetFileName))
                 frmPesquisaN.Instance.Close()
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub ExportarBeta_OpensBetaFormWithTheDetection()
        Dim eml = Fixture("beta.eml", Email)
        Setup("joao.silva@tribunais.org.pt", {})
        OnUi(Async Function()
                 Dim f = Await StartMain(1)
                 ' As after "Exportar (beta)" asked the page for the message.
                 f.GetType().GetField("_betaMode", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, True)
                 Await f.AddNewTab(New Uri(eml).AbsoluteUri, "beta", False)
                 Assert.True(Await Until(Function() Application.OpenForms.OfType(Of ExportEmailBetaForm).Any()), "beta form")
                 Dim beta = Application.OpenForms.OfType(Of ExportEmailBetaForm).First()
                 ' The beta form receives the detected NUIPC as its prefill, and the main form
                 ' then clears the beta flag.
                 Assert.Equal("1234/24.5PBLSB", Priv(beta, "_prefillNuipc"))
                 Assert.False(CBool(Priv(f, "_betaMode")))
                 beta.Close()
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub Custas_TableFromThePageExportedToPdf()
        Dim page = Fixture("custas.html", "<html><body>Custas</body></html>")
        Dim pdfFolder = Path.Combine(Work, "custas")
        ' The PDF folder is removed first, so the Single below can only see this run's file.
        If Directory.Exists(pdfFolder) Then Directory.Delete(pdfFolder, True)
        Setup("joao.silva@tribunais.org.pt", {}, $"custas_url={New Uri(page).AbsoluteUri}")
        ' backup_directory.txt names the folder the PDF is written to, as the later search shows.
        File.WriteAllText(Path.Combine(InstallationManager.ConfigPath, "backup_directory.txt"), pdfFolder)
        OnUi(Async Function()
                 Dim f = Await StartMain(1)
                 ClickItem(f, "CustasButton")
                 ' The injected button posts the table, as the page would, once the page has loaded.
                 Dim received = GetType(WebView2).GetField("WebMessageReceivedEvent", BindingFlags.Instance Or BindingFlags.NonPublic)
                 ' The wait requires a handler on the second view's WebMessageReceived, found
                 ' through its private delegate field. Raising the message before the form has
                 ' subscribed would reach nobody.
                 Assert.True(Await Until(Function() Tabs(f).TabCount = 2 AndAlso Titles(f)(1) = "Custas" AndAlso received.GetValue(View(f, 1)) IsNot Nothing))
                 Dim raise = CType(received.GetValue(View(f, 1)), [Delegate])
                 ' The message is "TABLE:" followed by the table's HTML. The &euro; entity has to
                 ' come out as € in the PDF text.
                 raise.DynamicInvoke(View(f, 1), New CoreWebView2WebMessageReceivedEventArgs(
                     "TABLE:<table class='TabelaMain'><tr><th colspan='2'>Detalhe do Pedido</th></tr><tr><td>Taxa de justiça</td><td>102,00 &euro;</td></tr></table>"))
                 Assert.True(Await Until(Function() Application.OpenForms.OfType(Of CustasForm).Any()), "table form")
                 Dim custas = Application.OpenForms.OfType(Of CustasForm).First()
                 ' The table form has a single button, and clicking it writes the PDF.
                 custas.Controls.OfType(Of Button).Single().PerformClick()
                 custas.Close()
                 f.Dispose()
             End Function)
        Dim pdf = Directory.GetFiles(pdfFolder, "Custas_*.pdf").Single()
        Using doc As New iText.Kernel.Pdf.PdfDocument(New iText.Kernel.Pdf.PdfReader(pdf))
            ' The text comes from page 1 using the location-based strategy, which follows the
            ' layout of the drawn table.
            Dim text = iText.Kernel.Pdf.Canvas.Parser.PdfTextExtractor.GetTextFromPage(doc.GetPage(1), New iText.Kernel.Pdf.Canvas.Parser.Listener.LocationTextExtractionStrategy())
            Assert.Contains("Detalhe do Pedido", text)
            Assert.Contains("102,00 €", text)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateFoundDownloadedAndStarted()
        ' The package: a small managed program of Mono's that exits quietly; Mono starts it as Windows would.
        Dim package = Path.Combine(Path.GetDirectoryName(GetType(Object).Assembly.Location), "mono-shlib-cop.exe")
        ' The copy sits beside update.json, and the feed's DownloadUrl is only a file name. The
        ' byte comparison at the end shows the update was fetched from that copy.
        File.Copy(package, Path.Combine(Work, "Instalar.exe"), True)
        ' A feed whose version is far above the program's own, so an update is reported.
        Dim feed = Fixture("update.json", "{""Version"": ""99.0.0"", ""DownloadUrl"": ""Instalar.exe"", ""Changelog"": [""Custas em PDF"", ""Separadores""]}")
        Setup("joao.silva@tribunais.org.pt", {}, $"update_url={New Uri(feed).AbsoluteUri}")
        Dim target = Path.Combine(InstallationManager.UpdatesPath, "Instalar.exe")
        ' The target is removed first, so matching bytes prove a fresh download.
        File.Delete(target)
        Dim progress As New List(Of Integer)
        OnUi(Async Function()
                 Dim info = Await UpdateChecker.CheckForUpdateAsync()
                 Assert.Equal("99.0.0", info.Version)
                 Assert.Equal({"Custas em PDF", "Separadores"}, info.Changelog)
                 ' Every progress value is recorded. After OnUi they are checked to start at 0,
                 ' end at 100 and never leave that range.
                 Assert.True(Await UpdateChecker.DownloadAndInstallUpdateAsync(info, Sub(p) progress.Add(p)))
                 ' Not newer, or no address: no update.
                 Fixture("update.json", "{""Version"": ""0.9"", ""DownloadUrl"": ""Instalar.exe""}")
                 Assert.Null(Await UpdateChecker.CheckForUpdateAsync())
                 ' An empty config.txt removes update_url, and with no feed address there is no
                 ' update.
                 File.WriteAllText(AppConfig.ConfigFilePath, "")
                 Assert.Null(Await UpdateChecker.CheckForUpdateAsync())
             End Function)
        Assert.Equal(File.ReadAllBytes(package), File.ReadAllBytes(target))
        Assert.Equal(0, progress.First())
        Assert.Equal(100, progress.Last())
        Assert.True(progress.All(Function(p) p >= 0 AndAlso p <= 100))
    End Sub

    <Fact>
    Public Sub Custas_ReloadedKeepsOneHandler_PasswordOnlyForTheCustasHost()
        ' The custas address is on a host of its own; only requests to that host should get the
        ' password below.
        Setup("joao.silva@tribunais.org.pt", {}, "custas_url=https://custas.tribunais.org.pt/pedido")
        OnUi(Async Function()
                 Dim f = Await StartMain(1)
                 ClickItem(f, "CustasButton")
                 Dim received = GetType(WebView2).GetField("WebMessageReceivedEvent", BindingFlags.Instance Or BindingFlags.NonPublic)
                 ' Waits for the custas tab and for its message handler to be attached, before
                 ' counting that handler after the reload.
                 Assert.True(Await Until(Function() Tabs(f).TabCount = 2 AndAlso received.GetValue(View(f, 1)) IsNot Nothing))
                 Dim reloaded = False
                 AddHandler View(f, 1).NavigationCompleted, Sub() reloaded = True
                 ClickItem(f, "RefreshButton")
                 Assert.True(Await Until(Function() reloaded))
                 ' After the reload the invocation list still holds one delegate, so each posted
                 ' table would be handled once.
                 Assert.Single(CType(received.GetValue(View(f, 1)), [Delegate]).GetInvocationList())
                 Dim core = View(f, 1).CoreWebView2
                 Dim auth = CType(GetType(CoreWebView2).GetField("BasicAuthenticationRequestedEvent", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(core), [Delegate])
                 ' Two authentication requests are raised: one on the custas host and one on
                 ' another host.
                 Dim own As New CoreWebView2BasicAuthenticationRequestedEventArgs With {.Uri = "https://custas.tribunais.org.pt/api/tabela"}
                 Dim other As New CoreWebView2BasicAuthenticationRequestedEventArgs With {.Uri = "https://imagens.exemplo.com/logo.png"}
                 auth.DynamicInvoke(core, own)
                 auth.DynamicInvoke(core, other)
                 ' Only the custas host's request gets the password that Setup stored; the other
                 ' request's Password is left Nothing.
                 Assert.Equal("segredo", own.Response.Password)
                 Assert.Null(other.Response.Password)
                 f.Dispose()
             End Function)
    End Sub

    <Fact>
    Public Sub PasswordPrompt_HidesTheTypedPassword()
        Using prompt As New PasswordPromptForm("protegido.pdf")
            ' A PasswordChar other than the null character means the typed text is masked.
            Assert.NotEqual(ControlChars.NullChar, Find(Of TextBox)(prompt, "txtPassword").PasswordChar)
        End Using
    End Sub

End Class
