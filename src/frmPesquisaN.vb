' A settings and search window that exists as a single shared instance, created on demand and
' recreated after it has been disposed. Construction builds the controls, attaches a FileProcessor
' to the form and fills the settings controls either from config.txt or from built-in defaults,
' which are then written to disk so later starts read them back. ShowForm creates, shows, restores
' and activates the shared window and marks it active. Closing clears that flag and runs the
' AutoHotkey and e-mail cleanups. Saving writes the settings and then closes the window.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

Partial Public Class frmPesquisaN
    Inherits Form
    Implements IExportUi

    Friend WithEvents TableLayoutPanel9 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel10 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel11 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel12 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel13 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel14 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel15 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel16 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel17 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel18 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel19 As TableLayoutPanel
    Friend WithEvents lblTituloRef As Label
    Friend WithEvents lblExplicacaoRef As Label
    Friend WithEvents lblExemploRef As Label
    Friend WithEvents txtExemploReferencia As TextBox
    Friend WithEvents lblOpcoesRef As Label
    Friend WithEvents cboTipoReferencia As ComboBox
    Friend WithEvents btnGerarPadrao As Button
    Friend WithEvents btnTestarPadrao As Button
    Friend WithEvents lblPadraoGerado As Label
    Friend WithEvents txtPadraoGerado As TextBox
    Friend WithEvents lblTestarTexto As Label
    Friend WithEvents txtTestarTexto As TextBox
    Friend WithEvents lblResultadoTeste As Label
    Friend WithEvents txtResultadoTeste As TextBox
    Friend WithEvents btnGuardarPadrao As Button

    Public strHeaderUnidadeComarca As String
    Public strHeaderUnidadeNucleo As String
    Public strHeaderUnidadeseccao As String
    Public strGroupEmail As String
    Public strHeaderExport As String
    Public strHeaderLog As String
    Public strHeaderQpdf As String
    Public strHeaderOutput As String
    ''' <summary>
    ''' Opened only by LoadConfiguration and closed in its Finally block, so no reader stays open
    ''' after loading.
    ''' </summary>
    Public configFile As StreamReader
    Public configFilePath As String
    Public nstrnuipc As String
    Public nstrHeaderText As String

    Private WithEvents BackgroundWorker1 As New BackgroundWorker
    Private fileProcessor As FileProcessor
    Private _selectedOption As String = ""
    Private _tabName As String = ""
    Private _executeFullAfterClose As Boolean = False

    ''' <summary>
    ''' Holds the one shared window. Both Instance and ShowForm replace it with a new form once it
    ''' is Nothing or disposed.
    ''' </summary>
    Private Shared _instance As frmPesquisaN
    ''' <summary>
    ''' Set to True at the end of ShowForm and to False while the form closes.
    ''' </summary>
    Private Shared _IsActive As Boolean

    Private valueToPass As String = ""
    Private isInitialized As Boolean = False
    ''' <summary>
    ''' This file sits in the config folder next to the executing assembly, beside config.txt
    ''' (InstallationManager.ConfigPath).
    ''' </summary>
    Private lastUsedConfigPath As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "config", "lastused_tipopapel.txt")
    Private ReadOnly DEFAULT_ITEMS() As String = {"Existe Suporte Fisico", "n.º 13 do art. 144 do CPC"}

    Public Shared Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
        Set(ByVal value As Boolean)
            _IsActive = value
        End Set
    End Property

    Public Shared ReadOnly Property Instance As frmPesquisaN
        Get
            ' After the window has been disposed, the next access builds a new form. That runs the
            ' constructor again, which reloads config.txt.
            If _instance Is Nothing OrElse _instance.IsDisposed Then
                _instance = New frmPesquisaN
            End If
            Return _instance
        End Get
    End Property

    Public Shared Sub ShowForm()
        If _instance Is Nothing OrElse _instance.IsDisposed Then
            _instance = New frmPesquisaN
        End If
        ' An already visible window is not shown again. It is only restored and brought forward by
        ' the steps below.
        If Not _instance.Visible Then
            _instance.Show()
            ' Load closes the window when the AutoHotkey files are missing; nothing is left to bring forward.
            If _instance.IsDisposed Then Return
        End If
        ' Restoring a minimized window first ensures that the activation below actually puts it on
        ' screen.
        If _instance.WindowState = FormWindowState.Minimized Then
            _instance.WindowState = FormWindowState.Normal
        End If
        _instance.BringToFront()
        _instance.Activate()

        ' SetForegroundWindow brings this window to the front and activates it once more.
        SetForegroundWindow(_instance.Handle)

        ' The flag is set only after the window has been shown and activated. The early return
        ' above leaves it unchanged.
        IsActive = True

    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        Try
            ' The base call runs first so that FormClosing handlers see the form before the
            ' helpers are cleaned up.
            MyBase.OnFormClosing(e)
            IsActive = False

            ' Each cleanup has its own Try, so an error in the AutoHotkey cleanup does not skip
            ' the e-mail cleanup. Errors are logged and not rethrown, so closing goes on.
            Try
                AhkScripts.Cleanup()
            Catch ex As Exception
                LogError($"AhkScripts cleanup error: {ex.Message}")
            End Try

            Try
                EmailContentProcessor.Cleanup()
            Catch ex As Exception
                LogError($"EmailContentProcessor cleanup error: {ex.Message}")
            End Try

        Catch ex As Exception
            ' IsActive is cleared here too, in case the failure happened before the assignment in
            ' the Try block.
            LogError($"Unexpected error during form closing: {ex.Message}")
            IsActive = False
        End Try
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first because the calls after it read and set the designer
    ''' controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        fileProcessor = New FileProcessor(Me)
        InitializeTipoPapelComponents()
        InitializeVerticalProgressBar()

        ' Only the settings file name is fixed here. Its folder comes from
        ' InstallationManager.ConfigPath.
        configFilePath = Path.Combine(InstallationManager.ConfigPath, "config.txt")

        If File.Exists(configFilePath) Then
            LoadConfiguration()
        Else
            ' On a first run the defaults fill the controls and are written out at once, so the
            ' next start takes the LoadConfiguration branch.
            SetDefaultConfigurationValues()
            WriteConfigToDisk()
        End If
    End Sub

    Private Sub LoadConfiguration()
        configFile = New StreamReader(configFilePath)
        Try
        While Not configFile.EndOfStream
            ' Each line is read as key=value. For "strHeaderLog=C:\Logs", line(0) is
            ' "strHeaderLog" and line(1) is "C:\Logs". Any text after a second "=" is dropped
            ' because only line(1) is used.
            Dim line = configFile.ReadLine().Split("="c)

            ' Keys match exactly and are case-sensitive. Unknown keys fall through the Select Case
            ' and are ignored, so extra lines in the file are harmless.
            Select Case line(0)
                Case "strHeaderUnidadeComarca"
                    txtStrHeaderUnidadeComarca.Text = line(1)
                Case "strHeaderUnidadeNucleo"
                    txtStrHeaderUnidadeNucleo.Text = line(1)
                Case "strHeaderUnidadeseccao"
                    txtStrHeaderUnidadeseccao.Text = line(1)
                Case "strHeaderExport"
                    txtStrHeaderExport.Text = line(1)
                Case "strHeaderLog"
                    txtStrHeaderLog.Text = line(1)
                Case "strHeaderQpdf"
                    txtStrHeaderQpdf.Text = line(1)
                Case "strHeaderOutput"
                    txtStrHeaderOutput.Text = line(1)

                Case "chkEnableHeader"
                    ' An empty value counts as checked. Otherwise Boolean.Parse accepts "True" or
                    ' "False" in any letter case, and any other text throws, which ends loading at
                    ' that line.
                    chkEnableHeader.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkSkipMergePDF"
                    chkSkipMergePDF.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayUnidadeComarca"
                    chkDisplayUnidadeComarca.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayUnidadeNucleo"
                    chkDisplayUnidadeNucleo.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayUnidadeseccao"
                    chkDisplayUnidadeseccao.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayUserName"
                    chkDisplayUserName.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayDataRegisto"
                    chkDisplayDataRegisto.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayNuipcText"
                    chkDisplayNuipcText.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkDisplayReferencia"
                    chkDisplayReferencia.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))

                ' The group e-mail address is read as plain text, like the header strings above
                ' it.
                Case "strGroupEmail"
                    txtstrGroupEmail.Text = line(1)
                Case "chktxtMagistrado"
                    chktxtMagistrado.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chktxtUnidadeOrganica"
                    chktxtUnidadeOrganica.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chktxtAreaProcessual"
                    chktxtAreaProcessual.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chktxtApresentante"
                    chktxtApresentante.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chktxtObservacoes"
                    chktxtObservacoes.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
                Case "chkUnidadeOrganicaCompleta"
                    chkUnidadeOrganicaCompleta.Checked = String.IsNullOrEmpty(line(1)) OrElse Boolean.Parse(line(1))
            End Select
        End While
        Finally
        ' Closing the reader releases the file, also when a value cannot be read, so the same
        ' path can be written later when the configuration is saved.
        configFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' These values appear only when config.txt is missing. The display checkboxes are on and
    ''' PDF-merge skipping is off; the four folder paths come from InstallationManager.
    ''' </summary>
    Private Sub SetDefaultConfigurationValues()
        txtStrHeaderUnidadeComarca.Text = "Circunscrição Exemplo"
        txtStrHeaderUnidadeNucleo.Text = "Polo Exemplo"
        txtStrHeaderUnidadeseccao.Text = "Unidade Central(MP)"
        txtStrHeaderExport.Text = InstallationManager.TempPath
        txtStrHeaderLog.Text = InstallationManager.ConfigPath
        txtStrHeaderQpdf.Text = InstallationManager.QpdfPath
        txtStrHeaderOutput.Text = InstallationManager.HabilusMailPath
        chkEnableHeader.Checked = True
        chkDisplayUnidadeComarca.Checked = True
        chkDisplayUnidadeNucleo.Checked = True
        chkDisplayUnidadeseccao.Checked = True
        chkDisplayUserName.Checked = True
        chkDisplayDataRegisto.Checked = True
        chkDisplayNuipcText.Checked = True
        chkDisplayReferencia.Checked = True
        chkSkipMergePDF.Checked = False
        ' The group e-mail starts empty, so on a fresh setup no group address is set until the
        ' user enters one.
        txtstrGroupEmail.Text = ""
        chktxtMagistrado.Checked = True
        chktxtUnidadeOrganica.Checked = True
        chktxtAreaProcessual.Checked = False
        chktxtApresentante.Checked = False
        chktxtObservacoes.Checked = False
        chkUnidadeOrganicaCompleta.Checked = False
    End Sub

    ''' <summary>
    ''' Delegates to FileNaming.EnsureTrailingBackslash and adds no logic of its own.
    ''' </summary>
    Private Function AjouterAntislashAuChemin(chemin As String) As String
        Return FileNaming.EnsureTrailingBackslash(chemin)
    End Function

    Private Sub SaveConfiguration()
        ' The confirmation shows the full path of the written file, and it appears only when
        ' WriteConfigToDisk reports success.
        If WriteConfigToDisk() Then
            MsgBox($"Ficheiro de configuração guardado com sucesso.{vbCrLf}{vbCrLf}({configFilePath})")
        End If
        ' The form closes whether or not the write succeeded. OnFormClosing then clears IsActive
        ' and runs the cleanups.
        Close()
    End Sub
End Class
