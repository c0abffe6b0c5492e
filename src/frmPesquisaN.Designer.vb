Imports Microsoft.Web.WebView2.WinForms

Partial Class frmPesquisaN
#Disable Warning IDE0053 ' Usar o corpo da expressão para o método
    Inherits System.Windows.Forms.Form
    Implements IExportUi

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPesquisaN))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rdoDontPrint = New System.Windows.Forms.RadioButton()
        Me.rdoPrint = New System.Windows.Forms.RadioButton()
        Me.rdoDigitalizacao = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtnstrHeaderText = New System.Windows.Forms.TextBox()
        Me.txtResultDetails = New System.Windows.Forms.TextBox()
        Me.btnPasteFromClipboard = New System.Windows.Forms.Button()
        Me.btnPasteFromClipboard1 = New System.Windows.Forms.Button()
        Me.lstResults = New System.Windows.Forms.ListBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.btnExecute = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel19 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel18 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnExecuteD = New System.Windows.Forms.Button()
        Me.btnExecutefull = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel16 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnsync = New System.Windows.Forms.Button()
        Me.TableLayoutPanel15 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtF7 = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtResultDetails1 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtObservacoes = New System.Windows.Forms.TextBox()
        Me.chktxtObservacoes = New System.Windows.Forms.CheckBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.chktxtApresentante = New System.Windows.Forms.CheckBox()
        Me.txtApresentante = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.chktxtAreaProcessual = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtAreaProcessual = New System.Windows.Forms.TextBox()
        Me.chktxtUnidadeOrganica = New System.Windows.Forms.CheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.chktxtMagistrado = New System.Windows.Forms.CheckBox()
        Me.txtUnidadeOrganica = New System.Windows.Forms.TextBox()
        Me.txtMagistrado = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel17 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.cboDigiType = New System.Windows.Forms.ComboBox()
        Me.cboTipoPapel = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnLocalFolder = New System.Windows.Forms.Button()
        Me.rdoEmail = New System.Windows.Forms.RadioButton()
        Me.rdoEmail1 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.FolderTreeView = New System.Windows.Forms.TreeView()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtResultDetailsRef = New System.Windows.Forms.TextBox()
        Me.lstResultsRef = New System.Windows.Forms.ListBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCopyResultDetails1 = New System.Windows.Forms.Button()
        Me.btnCopyResultDetailsf4 = New System.Windows.Forms.Button()
        Me.btnCopyResultDetails = New System.Windows.Forms.Button()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Tab2 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtstrGroupEmail = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.chkDisplayReferencia = New System.Windows.Forms.CheckBox()
        Me.chkDisplayNuipcText = New System.Windows.Forms.CheckBox()
        Me.chkDisplayDataRegisto = New System.Windows.Forms.CheckBox()
        Me.chkDisplayUserName = New System.Windows.Forms.CheckBox()
        Me.chkDisplayUnidadeseccao = New System.Windows.Forms.CheckBox()
        Me.chkDisplayUnidadeNucleo = New System.Windows.Forms.CheckBox()
        Me.chkDisplayUnidadeComarca = New System.Windows.Forms.CheckBox()
        Me.chkSkipMergePDF = New System.Windows.Forms.CheckBox()
        Me.chkUnidadeOrganicaCompleta = New System.Windows.Forms.CheckBox()
        Me.chkEnableHeader = New System.Windows.Forms.CheckBox()
        Me.txtStrHeaderUnidadeComarca = New System.Windows.Forms.TextBox()
        Me.lblStrHeaderUnidadeComarca = New System.Windows.Forms.Label()
        Me.lblStrHeaderUnidadeNucleo = New System.Windows.Forms.Label()
        Me.lblStrHeaderUnidadeseccao = New System.Windows.Forms.Label()
        Me.txtStrHeaderUnidadeseccao = New System.Windows.Forms.TextBox()
        Me.txtStrHeaderUnidadeNucleo = New System.Windows.Forms.TextBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.txtStrHeaderOutput = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtStrHeaderExport = New System.Windows.Forms.TextBox()
        Me.txtStrHeaderQpdf = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtStrHeaderLog = New System.Windows.Forms.TextBox()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.btnGuardarPadrao = New System.Windows.Forms.Button()
        Me.txtResultadoTeste = New System.Windows.Forms.TextBox()
        Me.lblResultadoTeste = New System.Windows.Forms.Label()
        Me.txtTestarTexto = New System.Windows.Forms.TextBox()
        Me.lblTestarTexto = New System.Windows.Forms.Label()
        Me.txtPadraoGerado = New System.Windows.Forms.TextBox()
        Me.lblPadraoGerado = New System.Windows.Forms.Label()
        Me.btnTestarPadrao = New System.Windows.Forms.Button()
        Me.btnGerarPadrao = New System.Windows.Forms.Button()
        Me.cboTipoReferencia = New System.Windows.Forms.ComboBox()
        Me.lblOpcoesRef = New System.Windows.Forms.Label()
        Me.txtExemploReferencia = New System.Windows.Forms.TextBox()
        Me.lblExemploRef = New System.Windows.Forms.Label()
        Me.lblExplicacaoRef = New System.Windows.Forms.Label()
        Me.lblTituloRef = New System.Windows.Forms.Label()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnDigiDelete = New System.Windows.Forms.Button()
        Me.dgvTipoPapel = New System.Windows.Forms.DataGridView()
        Me.Selected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TipoPapel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lstDigiConfig = New System.Windows.Forms.ListBox()
        Me.btnDigiAdd = New System.Windows.Forms.Button()
        Me.txtDigiInput = New System.Windows.Forms.TextBox()
        Me.creditos = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.WebView2_1 = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TableLayoutPanel18.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel16.SuspendLayout()
        Me.TableLayoutPanel12.SuspendLayout()
        Me.TableLayoutPanel15.SuspendLayout()
        Me.TableLayoutPanel13.SuspendLayout()
        Me.TableLayoutPanel14.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel17.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        CType(Me.dgvTipoPapel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage6.SuspendLayout()
        CType(Me.WebView2_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.Label1.Location = New System.Drawing.Point(14, 10)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(157, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Escolha uma das opções"
        '
        'rdoDontPrint
        '
        Me.rdoDontPrint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rdoDontPrint.AutoSize = True
        Me.rdoDontPrint.BackColor = System.Drawing.Color.Transparent
        Me.rdoDontPrint.Checked = True
        Me.rdoDontPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoDontPrint.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rdoDontPrint.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.rdoDontPrint.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rdoDontPrint.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDontPrint.ForeColor = System.Drawing.Color.MediumBlue
        Me.rdoDontPrint.Location = New System.Drawing.Point(4, 3)
        Me.rdoDontPrint.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rdoDontPrint.Name = "rdoDontPrint"
        Me.rdoDontPrint.Size = New System.Drawing.Size(188, 19)
        Me.rdoDontPrint.TabIndex = 1
        Me.rdoDontPrint.TabStop = True
        Me.rdoDontPrint.Text = "Registar"
        Me.rdoDontPrint.UseVisualStyleBackColor = False
        '
        'rdoPrint
        '
        Me.rdoPrint.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rdoPrint.AutoSize = True
        Me.rdoPrint.BackColor = System.Drawing.Color.Transparent
        Me.rdoPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoPrint.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rdoPrint.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.rdoPrint.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rdoPrint.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoPrint.ForeColor = System.Drawing.Color.MediumBlue
        Me.rdoPrint.Location = New System.Drawing.Point(4, 53)
        Me.rdoPrint.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rdoPrint.Name = "rdoPrint"
        Me.rdoPrint.Size = New System.Drawing.Size(188, 19)
        Me.rdoPrint.TabIndex = 2
        Me.rdoPrint.Text = "Registar / Imprimir"
        Me.rdoPrint.UseVisualStyleBackColor = False
        '
        'rdoDigitalizacao
        '
        Me.rdoDigitalizacao.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rdoDigitalizacao.AutoSize = True
        Me.rdoDigitalizacao.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoDigitalizacao.ForeColor = System.Drawing.Color.MediumBlue
        Me.rdoDigitalizacao.Location = New System.Drawing.Point(3, 103)
        Me.rdoDigitalizacao.Name = "rdoDigitalizacao"
        Me.rdoDigitalizacao.Size = New System.Drawing.Size(190, 27)
        Me.rdoDigitalizacao.TabIndex = 39
        Me.rdoDigitalizacao.Text = "Registar/Digitalização"
        Me.rdoDigitalizacao.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label2.Location = New System.Drawing.Point(107, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Exportar NUIPC "
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtnstrHeaderText
        '
        Me.txtnstrHeaderText.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtnstrHeaderText.BackColor = System.Drawing.Color.AliceBlue
        Me.txtnstrHeaderText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtnstrHeaderText.Location = New System.Drawing.Point(163, 18)
        Me.txtnstrHeaderText.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtnstrHeaderText.Name = "txtnstrHeaderText"
        Me.txtnstrHeaderText.Size = New System.Drawing.Size(158, 25)
        Me.txtnstrHeaderText.TabIndex = 5
        '
        'txtResultDetails
        '
        Me.txtResultDetails.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtResultDetails.BackColor = System.Drawing.Color.AliceBlue
        Me.txtResultDetails.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResultDetails.Location = New System.Drawing.Point(11, 3)
        Me.txtResultDetails.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtResultDetails.Name = "txtResultDetails"
        Me.txtResultDetails.Size = New System.Drawing.Size(299, 25)
        Me.txtResultDetails.TabIndex = 6
        '
        'btnPasteFromClipboard
        '
        Me.btnPasteFromClipboard.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnPasteFromClipboard.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnPasteFromClipboard.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPasteFromClipboard.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnPasteFromClipboard.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPasteFromClipboard.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPasteFromClipboard.ForeColor = System.Drawing.Color.Indigo
        Me.btnPasteFromClipboard.Location = New System.Drawing.Point(4, 3)
        Me.btnPasteFromClipboard.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPasteFromClipboard.Name = "btnPasteFromClipboard"
        Me.btnPasteFromClipboard.Size = New System.Drawing.Size(98, 29)
        Me.btnPasteFromClipboard.TabIndex = 7
        Me.btnPasteFromClipboard.Text = "Colar"
        Me.btnPasteFromClipboard.UseVisualStyleBackColor = False
        '
        'btnPasteFromClipboard1
        '
        Me.btnPasteFromClipboard1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnPasteFromClipboard1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnPasteFromClipboard1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPasteFromClipboard1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnPasteFromClipboard1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPasteFromClipboard1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPasteFromClipboard1.ForeColor = System.Drawing.Color.Indigo
        Me.btnPasteFromClipboard1.Location = New System.Drawing.Point(8, 37)
        Me.btnPasteFromClipboard1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnPasteFromClipboard1.Name = "btnPasteFromClipboard1"
        Me.btnPasteFromClipboard1.Size = New System.Drawing.Size(99, 29)
        Me.btnPasteFromClipboard1.TabIndex = 9
        Me.btnPasteFromClipboard1.Text = "Colar"
        Me.btnPasteFromClipboard1.UseVisualStyleBackColor = False
        '
        'lstResults
        '
        Me.lstResults.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lstResults.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lstResults.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstResults.FormattingEnabled = True
        Me.lstResults.ItemHeight = 17
        Me.lstResults.Location = New System.Drawing.Point(11, 36)
        Me.lstResults.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.Size = New System.Drawing.Size(299, 72)
        Me.lstResults.TabIndex = 10
        '
        'Button4
        '
        Me.Button4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button4.BackColor = System.Drawing.Color.Black
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.OrangeRed
        Me.Button4.Location = New System.Drawing.Point(168, 45)
        Me.Button4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(148, 34)
        Me.Button4.TabIndex = 11
        Me.Button4.Text = "Sair"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'btnExecute
        '
        Me.btnExecute.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnExecute.BackColor = System.Drawing.Color.Black
        Me.btnExecute.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExecute.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnExecute.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExecute.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExecute.ForeColor = System.Drawing.Color.MediumTurquoise
        Me.btnExecute.Location = New System.Drawing.Point(4, 3)
        Me.btnExecute.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(148, 33)
        Me.btnExecute.TabIndex = 12
        Me.btnExecute.Text = "Avulsos / Turno"
        Me.btnExecute.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(6, 10)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(752, 729)
        Me.TabControl1.TabIndex = 13
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.SeaShell
        Me.TabPage1.Controls.Add(Me.TableLayoutPanel19)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.ForeColor = System.Drawing.Color.Indigo
        Me.TabPage1.Location = New System.Drawing.Point(4, 26)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage1.Size = New System.Drawing.Size(744, 699)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Exportar Email"
        '
        'TableLayoutPanel19
        '
        Me.TableLayoutPanel19.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel19.ColumnCount = 1
        Me.TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel19.Location = New System.Drawing.Point(352, 9)
        Me.TableLayoutPanel19.Name = "TableLayoutPanel19"
        Me.TableLayoutPanel19.RowCount = 1
        Me.TableLayoutPanel19.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel19.Size = New System.Drawing.Size(38, 684)
        Me.TableLayoutPanel19.TabIndex = 43
        '
        'GroupBox4
        '
        Me.GroupBox4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox4.BackColor = System.Drawing.Color.PapayaWhip
        Me.GroupBox4.Controls.Add(Me.TableLayoutPanel18)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.GroupBox4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.Purple
        Me.GroupBox4.Location = New System.Drawing.Point(394, 576)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(340, 117)
        Me.GroupBox4.TabIndex = 42
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "4-Exportar Email/Anexos para PDF"
        '
        'TableLayoutPanel18
        '
        Me.TableLayoutPanel18.ColumnCount = 2
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel18.Controls.Add(Me.Button4, 1, 1)
        Me.TableLayoutPanel18.Controls.Add(Me.btnExecuteD, 0, 1)
        Me.TableLayoutPanel18.Controls.Add(Me.btnExecute, 0, 0)
        Me.TableLayoutPanel18.Controls.Add(Me.btnExecutefull, 1, 0)
        Me.TableLayoutPanel18.Location = New System.Drawing.Point(8, 27)
        Me.TableLayoutPanel18.Name = "TableLayoutPanel18"
        Me.TableLayoutPanel18.RowCount = 2
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel18.Size = New System.Drawing.Size(329, 84)
        Me.TableLayoutPanel18.TabIndex = 14
        '
        'btnExecuteD
        '
        Me.btnExecuteD.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnExecuteD.BackColor = System.Drawing.Color.Black
        Me.btnExecuteD.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExecuteD.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnExecuteD.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExecuteD.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExecuteD.ForeColor = System.Drawing.Color.LightSkyBlue
        Me.btnExecuteD.Location = New System.Drawing.Point(4, 45)
        Me.btnExecuteD.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnExecuteD.Name = "btnExecuteD"
        Me.btnExecuteD.Size = New System.Drawing.Size(148, 34)
        Me.btnExecuteD.TabIndex = 40
        Me.btnExecuteD.Text = "Anexar Distribuição"
        Me.btnExecuteD.UseVisualStyleBackColor = False
        '
        'btnExecutefull
        '
        Me.btnExecutefull.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnExecutefull.BackColor = System.Drawing.Color.Black
        Me.btnExecutefull.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExecutefull.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnExecutefull.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnExecutefull.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExecutefull.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.btnExecutefull.Location = New System.Drawing.Point(168, 3)
        Me.btnExecutefull.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnExecutefull.Name = "btnExecutefull"
        Me.btnExecutefull.Size = New System.Drawing.Size(148, 34)
        Me.btnExecutefull.TabIndex = 39
        Me.btnExecutefull.Text = "Exportar e Anexar"
        Me.btnExecutefull.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox3.BackColor = System.Drawing.Color.PapayaWhip
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel16)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.GroupBox3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.Crimson
        Me.GroupBox3.Location = New System.Drawing.Point(394, 245)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(340, 331)
        Me.GroupBox3.TabIndex = 41
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "3-Importar Dados Secção Central"
        '
        'TableLayoutPanel16
        '
        Me.TableLayoutPanel16.ColumnCount = 1
        Me.TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel16.Controls.Add(Me.TableLayoutPanel12, 0, 0)
        Me.TableLayoutPanel16.Controls.Add(Me.TableLayoutPanel15, 0, 3)
        Me.TableLayoutPanel16.Controls.Add(Me.TableLayoutPanel13, 0, 1)
        Me.TableLayoutPanel16.Controls.Add(Me.TableLayoutPanel14, 0, 2)
        Me.TableLayoutPanel16.Location = New System.Drawing.Point(9, 20)
        Me.TableLayoutPanel16.Name = "TableLayoutPanel16"
        Me.TableLayoutPanel16.RowCount = 4
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel16.Size = New System.Drawing.Size(331, 305)
        Me.TableLayoutPanel16.TabIndex = 0
        '
        'TableLayoutPanel12
        '
        Me.TableLayoutPanel12.ColumnCount = 2
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.51534!))
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.48466!))
        Me.TableLayoutPanel12.Controls.Add(Me.btnPasteFromClipboard, 0, 0)
        Me.TableLayoutPanel12.Controls.Add(Me.btnsync, 1, 0)
        Me.TableLayoutPanel12.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel12.Name = "TableLayoutPanel12"
        Me.TableLayoutPanel12.RowCount = 1
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel12.Size = New System.Drawing.Size(326, 35)
        Me.TableLayoutPanel12.TabIndex = 14
        '
        'btnsync
        '
        Me.btnsync.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnsync.BackColor = System.Drawing.Color.Black
        Me.btnsync.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnsync.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnsync.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnsync.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnsync.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.btnsync.Location = New System.Drawing.Point(119, 3)
        Me.btnsync.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnsync.Name = "btnsync"
        Me.btnsync.Size = New System.Drawing.Size(194, 29)
        Me.btnsync.TabIndex = 22
        Me.btnsync.Text = "Sincronizar"
        Me.btnsync.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel15
        '
        Me.TableLayoutPanel15.ColumnCount = 1
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel15.Controls.Add(Me.txtF7, 0, 0)
        Me.TableLayoutPanel15.Location = New System.Drawing.Point(3, 251)
        Me.TableLayoutPanel15.Name = "TableLayoutPanel15"
        Me.TableLayoutPanel15.RowCount = 1
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel15.Size = New System.Drawing.Size(325, 54)
        Me.TableLayoutPanel15.TabIndex = 17
        '
        'txtF7
        '
        Me.txtF7.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtF7.BackColor = System.Drawing.Color.PapayaWhip
        Me.txtF7.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtF7.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtF7.ForeColor = System.Drawing.Color.Crimson
        Me.txtF7.Location = New System.Drawing.Point(10, 12)
        Me.txtF7.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtF7.Multiline = True
        Me.txtF7.Name = "txtF7"
        Me.txtF7.ReadOnly = True
        Me.txtF7.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtF7.Size = New System.Drawing.Size(305, 29)
        Me.txtF7.TabIndex = 41
        Me.txtF7.TabStop = False
        '
        'TableLayoutPanel13
        '
        Me.TableLayoutPanel13.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableLayoutPanel13.ColumnCount = 2
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel13.Controls.Add(Me.Label26, 0, 0)
        Me.TableLayoutPanel13.Controls.Add(Me.txtResultDetails1, 0, 1)
        Me.TableLayoutPanel13.Controls.Add(Me.Label24, 1, 0)
        Me.TableLayoutPanel13.Controls.Add(Me.txtnstrHeaderText, 1, 1)
        Me.TableLayoutPanel13.Location = New System.Drawing.Point(3, 44)
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.TableLayoutPanel13.RowCount = 2
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.Size = New System.Drawing.Size(325, 48)
        Me.TableLayoutPanel13.TabIndex = 15
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.DarkMagenta
        Me.Label26.Location = New System.Drawing.Point(59, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(41, 13)
        Me.Label26.TabIndex = 40
        Me.Label26.Text = "NUIPC"
        '
        'txtResultDetails1
        '
        Me.txtResultDetails1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtResultDetails1.BackColor = System.Drawing.Color.AliceBlue
        Me.txtResultDetails1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResultDetails1.Location = New System.Drawing.Point(7, 18)
        Me.txtResultDetails1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtResultDetails1.Name = "txtResultDetails1"
        Me.txtResultDetails1.Size = New System.Drawing.Size(145, 25)
        Me.txtResultDetails1.TabIndex = 39
        '
        'Label24
        '
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.Color.DarkMagenta
        Me.Label24.Location = New System.Drawing.Point(210, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(63, 13)
        Me.Label24.TabIndex = 37
        Me.Label24.Text = "Nº Registo"
        '
        'TableLayoutPanel14
        '
        Me.TableLayoutPanel14.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TableLayoutPanel14.ColumnCount = 3
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 76.19048!))
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 23.80952!))
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 159.0!))
        Me.TableLayoutPanel14.Controls.Add(Me.Label20, 0, 0)
        Me.TableLayoutPanel14.Controls.Add(Me.txtObservacoes, 2, 4)
        Me.TableLayoutPanel14.Controls.Add(Me.chktxtObservacoes, 1, 4)
        Me.TableLayoutPanel14.Controls.Add(Me.Label25, 0, 4)
        Me.TableLayoutPanel14.Controls.Add(Me.chktxtApresentante, 1, 3)
        Me.TableLayoutPanel14.Controls.Add(Me.txtApresentante, 2, 3)
        Me.TableLayoutPanel14.Controls.Add(Me.Label21, 0, 1)
        Me.TableLayoutPanel14.Controls.Add(Me.chktxtAreaProcessual, 1, 2)
        Me.TableLayoutPanel14.Controls.Add(Me.Label23, 0, 3)
        Me.TableLayoutPanel14.Controls.Add(Me.txtAreaProcessual, 2, 2)
        Me.TableLayoutPanel14.Controls.Add(Me.chktxtUnidadeOrganica, 1, 1)
        Me.TableLayoutPanel14.Controls.Add(Me.Label22, 0, 2)
        Me.TableLayoutPanel14.Controls.Add(Me.chktxtMagistrado, 1, 0)
        Me.TableLayoutPanel14.Controls.Add(Me.txtUnidadeOrganica, 2, 1)
        Me.TableLayoutPanel14.Controls.Add(Me.txtMagistrado, 2, 0)
        Me.TableLayoutPanel14.Location = New System.Drawing.Point(3, 98)
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.TableLayoutPanel14.RowCount = 5
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.Size = New System.Drawing.Size(326, 147)
        Me.TableLayoutPanel14.TabIndex = 16
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label20.BackColor = System.Drawing.Color.PapayaWhip
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.DarkCyan
        Me.Label20.Location = New System.Drawing.Point(14, 5)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(98, 19)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "Magistrado"
        '
        'txtObservacoes
        '
        Me.txtObservacoes.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtObservacoes.BackColor = System.Drawing.Color.AliceBlue
        Me.txtObservacoes.Enabled = False
        Me.txtObservacoes.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacoes.Location = New System.Drawing.Point(172, 120)
        Me.txtObservacoes.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtObservacoes.Name = "txtObservacoes"
        Me.txtObservacoes.ReadOnly = True
        Me.txtObservacoes.Size = New System.Drawing.Size(147, 22)
        Me.txtObservacoes.TabIndex = 27
        Me.txtObservacoes.TabStop = False
        '
        'chktxtObservacoes
        '
        Me.chktxtObservacoes.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chktxtObservacoes.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chktxtObservacoes.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chktxtObservacoes.Location = New System.Drawing.Point(131, 120)
        Me.chktxtObservacoes.Name = "chktxtObservacoes"
        Me.chktxtObservacoes.Size = New System.Drawing.Size(30, 23)
        Me.chktxtObservacoes.TabIndex = 32
        Me.chktxtObservacoes.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label25.BackColor = System.Drawing.Color.PapayaWhip
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.Color.DarkCyan
        Me.Label25.Location = New System.Drawing.Point(14, 121)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(98, 20)
        Me.Label25.TabIndex = 38
        Me.Label25.Text = "Observações"
        '
        'chktxtApresentante
        '
        Me.chktxtApresentante.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chktxtApresentante.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chktxtApresentante.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chktxtApresentante.Location = New System.Drawing.Point(131, 90)
        Me.chktxtApresentante.Name = "chktxtApresentante"
        Me.chktxtApresentante.Size = New System.Drawing.Size(30, 23)
        Me.chktxtApresentante.TabIndex = 31
        Me.chktxtApresentante.UseVisualStyleBackColor = True
        '
        'txtApresentante
        '
        Me.txtApresentante.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtApresentante.BackColor = System.Drawing.Color.AliceBlue
        Me.txtApresentante.Enabled = False
        Me.txtApresentante.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtApresentante.Location = New System.Drawing.Point(172, 90)
        Me.txtApresentante.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtApresentante.Name = "txtApresentante"
        Me.txtApresentante.ReadOnly = True
        Me.txtApresentante.Size = New System.Drawing.Size(147, 22)
        Me.txtApresentante.TabIndex = 26
        Me.txtApresentante.TabStop = False
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label21.BackColor = System.Drawing.Color.PapayaWhip
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.Color.DarkCyan
        Me.Label21.Location = New System.Drawing.Point(14, 33)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(98, 20)
        Me.Label21.TabIndex = 34
        Me.Label21.Text = "Secção"
        '
        'chktxtAreaProcessual
        '
        Me.chktxtAreaProcessual.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chktxtAreaProcessual.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chktxtAreaProcessual.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chktxtAreaProcessual.Location = New System.Drawing.Point(131, 61)
        Me.chktxtAreaProcessual.Name = "chktxtAreaProcessual"
        Me.chktxtAreaProcessual.Size = New System.Drawing.Size(30, 23)
        Me.chktxtAreaProcessual.TabIndex = 30
        Me.chktxtAreaProcessual.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label23.BackColor = System.Drawing.Color.PapayaWhip
        Me.Label23.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.DarkCyan
        Me.Label23.Location = New System.Drawing.Point(14, 91)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(98, 20)
        Me.Label23.TabIndex = 36
        Me.Label23.Text = "Apresentante"
        '
        'txtAreaProcessual
        '
        Me.txtAreaProcessual.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtAreaProcessual.BackColor = System.Drawing.Color.AliceBlue
        Me.txtAreaProcessual.Enabled = False
        Me.txtAreaProcessual.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAreaProcessual.Location = New System.Drawing.Point(172, 61)
        Me.txtAreaProcessual.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtAreaProcessual.Name = "txtAreaProcessual"
        Me.txtAreaProcessual.ReadOnly = True
        Me.txtAreaProcessual.Size = New System.Drawing.Size(147, 22)
        Me.txtAreaProcessual.TabIndex = 25
        Me.txtAreaProcessual.TabStop = False
        '
        'chktxtUnidadeOrganica
        '
        Me.chktxtUnidadeOrganica.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chktxtUnidadeOrganica.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chktxtUnidadeOrganica.Checked = True
        Me.chktxtUnidadeOrganica.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chktxtUnidadeOrganica.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chktxtUnidadeOrganica.Location = New System.Drawing.Point(131, 32)
        Me.chktxtUnidadeOrganica.Name = "chktxtUnidadeOrganica"
        Me.chktxtUnidadeOrganica.Size = New System.Drawing.Size(30, 23)
        Me.chktxtUnidadeOrganica.TabIndex = 29
        Me.chktxtUnidadeOrganica.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label22.BackColor = System.Drawing.Color.PapayaWhip
        Me.Label22.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.Color.DarkCyan
        Me.Label22.Location = New System.Drawing.Point(14, 62)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(98, 20)
        Me.Label22.TabIndex = 35
        Me.Label22.Text = "Area Processual"
        '
        'chktxtMagistrado
        '
        Me.chktxtMagistrado.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chktxtMagistrado.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chktxtMagistrado.Checked = True
        Me.chktxtMagistrado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chktxtMagistrado.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chktxtMagistrado.Location = New System.Drawing.Point(131, 3)
        Me.chktxtMagistrado.Name = "chktxtMagistrado"
        Me.chktxtMagistrado.Size = New System.Drawing.Size(30, 23)
        Me.chktxtMagistrado.TabIndex = 28
        Me.chktxtMagistrado.UseVisualStyleBackColor = True
        '
        'txtUnidadeOrganica
        '
        Me.txtUnidadeOrganica.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtUnidadeOrganica.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUnidadeOrganica.Enabled = False
        Me.txtUnidadeOrganica.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUnidadeOrganica.Location = New System.Drawing.Point(172, 32)
        Me.txtUnidadeOrganica.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtUnidadeOrganica.Name = "txtUnidadeOrganica"
        Me.txtUnidadeOrganica.ReadOnly = True
        Me.txtUnidadeOrganica.Size = New System.Drawing.Size(147, 22)
        Me.txtUnidadeOrganica.TabIndex = 24
        Me.txtUnidadeOrganica.TabStop = False
        '
        'txtMagistrado
        '
        Me.txtMagistrado.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtMagistrado.BackColor = System.Drawing.Color.AliceBlue
        Me.txtMagistrado.Enabled = False
        Me.txtMagistrado.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMagistrado.Location = New System.Drawing.Point(172, 3)
        Me.txtMagistrado.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtMagistrado.Name = "txtMagistrado"
        Me.txtMagistrado.ReadOnly = True
        Me.txtMagistrado.Size = New System.Drawing.Size(147, 22)
        Me.txtMagistrado.TabIndex = 23
        Me.txtMagistrado.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox2.BackColor = System.Drawing.Color.PapayaWhip
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel17)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.MediumVioletRed
        Me.GroupBox2.Location = New System.Drawing.Point(394, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(340, 230)
        Me.GroupBox2.TabIndex = 40
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "2-Selecionar o Tipo de Registo"
        '
        'TableLayoutPanel17
        '
        Me.TableLayoutPanel17.ColumnCount = 1
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel17.Controls.Add(Me.TableLayoutPanel2, 0, 1)
        Me.TableLayoutPanel17.Controls.Add(Me.TableLayoutPanel1, 0, 0)
        Me.TableLayoutPanel17.Location = New System.Drawing.Point(5, 19)
        Me.TableLayoutPanel17.Name = "TableLayoutPanel17"
        Me.TableLayoutPanel17.RowCount = 2
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel17.Size = New System.Drawing.Size(330, 211)
        Me.TableLayoutPanel17.TabIndex = 14
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.cboDigiType, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cboTipoPapel, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 142)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(325, 63)
        Me.TableLayoutPanel2.TabIndex = 15
        '
        'cboDigiType
        '
        Me.cboDigiType.BackColor = System.Drawing.Color.PeachPuff
        Me.cboDigiType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboDigiType.ForeColor = System.Drawing.Color.Indigo
        Me.cboDigiType.FormattingEnabled = True
        Me.cboDigiType.Location = New System.Drawing.Point(3, 34)
        Me.cboDigiType.Name = "cboDigiType"
        Me.cboDigiType.Size = New System.Drawing.Size(309, 25)
        Me.cboDigiType.TabIndex = 40
        '
        'cboTipoPapel
        '
        Me.cboTipoPapel.BackColor = System.Drawing.Color.PeachPuff
        Me.cboTipoPapel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cboTipoPapel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cboTipoPapel.Location = New System.Drawing.Point(3, 3)
        Me.cboTipoPapel.MaxDropDownItems = 12
        Me.cboTipoPapel.Name = "cboTipoPapel"
        Me.cboTipoPapel.Size = New System.Drawing.Size(309, 25)
        Me.cboTipoPapel.TabIndex = 52
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnLocalFolder, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.rdoDigitalizacao, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.rdoEmail, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.rdoPrint, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.rdoEmail1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.rdoDontPrint, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(325, 133)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'btnLocalFolder
        '
        Me.btnLocalFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnLocalFolder.AutoSize = True
        Me.btnLocalFolder.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnLocalFolder.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.btnLocalFolder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnLocalFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnLocalFolder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnLocalFolder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnLocalFolder.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLocalFolder.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.btnLocalFolder.Location = New System.Drawing.Point(200, 103)
        Me.btnLocalFolder.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnLocalFolder.Name = "btnLocalFolder"
        Me.btnLocalFolder.Size = New System.Drawing.Size(121, 27)
        Me.btnLocalFolder.TabIndex = 40
        Me.btnLocalFolder.Text = "Abrir Pasta Local"
        Me.btnLocalFolder.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnLocalFolder.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnLocalFolder.UseVisualStyleBackColor = False
        '
        'rdoEmail
        '
        Me.rdoEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rdoEmail.AutoSize = True
        Me.rdoEmail.BackColor = System.Drawing.Color.Transparent
        Me.rdoEmail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoEmail.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rdoEmail.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.rdoEmail.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rdoEmail.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoEmail.ForeColor = System.Drawing.Color.MediumBlue
        Me.rdoEmail.Location = New System.Drawing.Point(4, 78)
        Me.rdoEmail.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rdoEmail.Name = "rdoEmail"
        Me.rdoEmail.Size = New System.Drawing.Size(188, 19)
        Me.rdoEmail.TabIndex = 33
        Me.rdoEmail.Text = "Registar / Imprimir / Partilhar"
        Me.rdoEmail.UseVisualStyleBackColor = False
        '
        'rdoEmail1
        '
        Me.rdoEmail1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rdoEmail1.AutoSize = True
        Me.rdoEmail1.BackColor = System.Drawing.Color.Transparent
        Me.rdoEmail1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoEmail1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.rdoEmail1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.rdoEmail1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rdoEmail1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoEmail1.ForeColor = System.Drawing.Color.MediumBlue
        Me.rdoEmail1.Location = New System.Drawing.Point(4, 28)
        Me.rdoEmail1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.rdoEmail1.Name = "rdoEmail1"
        Me.rdoEmail1.Size = New System.Drawing.Size(188, 19)
        Me.rdoEmail1.TabIndex = 38
        Me.rdoEmail1.Text = "Registar / Partilhar"
        Me.rdoEmail1.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.BackColor = System.Drawing.Color.PapayaWhip
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel11)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Indigo
        Me.GroupBox1.Location = New System.Drawing.Point(8, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(340, 684)
        Me.GroupBox1.TabIndex = 34
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "1-Exportar para Secção Central"
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.ColumnCount = 1
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel10, 0, 7)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel9, 0, 6)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel8, 0, 5)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel4, 0, 1)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel5, 0, 2)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel7, 0, 4)
        Me.TableLayoutPanel11.Controls.Add(Me.TableLayoutPanel6, 0, 3)
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(6, 24)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 8
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(328, 656)
        Me.TableLayoutPanel11.TabIndex = 14
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.ColumnCount = 2
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel10.Controls.Add(Me.Label6, 0, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.Label17, 1, 0)
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(3, 598)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(322, 43)
        Me.TableLayoutPanel10.TabIndex = 35
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Indigo
        Me.Label6.Location = New System.Drawing.Point(3, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(164, 26)
        Me.Label6.TabIndex = 51
        Me.Label6.Text = "©AlreVo 2024-2025" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "©Autor Exemplo - XX00000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(225, 15)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(41, 13)
        Me.Label17.TabIndex = 37
        Me.Label17.Text = "Versão"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(322, 17)
        Me.TableLayoutPanel3.TabIndex = 14
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel9.Controls.Add(Me.Label13, 0, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.Button3, 0, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.FolderTreeView, 0, 1)
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(3, 423)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 3
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(322, 169)
        Me.TableLayoutPanel9.TabIndex = 34
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label13.BackColor = System.Drawing.Color.MidnightBlue
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.AliceBlue
        Me.Label13.Location = New System.Drawing.Point(12, 0)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(297, 23)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Pasta HabilusMail"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button3
        '
        Me.Button3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button3.BackColor = System.Drawing.Color.Black
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.Button3.Location = New System.Drawing.Point(9, 135)
        Me.Button3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(303, 28)
        Me.Button3.TabIndex = 31
        Me.Button3.Text = "Limpar Pasta HabilusMail"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'FolderTreeView
        '
        Me.FolderTreeView.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FolderTreeView.BackColor = System.Drawing.Color.PapayaWhip
        Me.FolderTreeView.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FolderTreeView.Location = New System.Drawing.Point(9, 26)
        Me.FolderTreeView.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.FolderTreeView.Name = "FolderTreeView"
        Me.FolderTreeView.Size = New System.Drawing.Size(303, 100)
        Me.FolderTreeView.TabIndex = 32
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 1
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel8.Controls.Add(Me.txtResultDetailsRef, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.lstResultsRef, 0, 1)
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 296)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 2
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(322, 121)
        Me.TableLayoutPanel8.TabIndex = 33
        '
        'txtResultDetailsRef
        '
        Me.txtResultDetailsRef.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtResultDetailsRef.BackColor = System.Drawing.Color.AliceBlue
        Me.txtResultDetailsRef.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResultDetailsRef.Location = New System.Drawing.Point(11, 3)
        Me.txtResultDetailsRef.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtResultDetailsRef.Name = "txtResultDetailsRef"
        Me.txtResultDetailsRef.Size = New System.Drawing.Size(299, 25)
        Me.txtResultDetailsRef.TabIndex = 26
        '
        'lstResultsRef
        '
        Me.lstResultsRef.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lstResultsRef.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lstResultsRef.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstResultsRef.FormattingEnabled = True
        Me.lstResultsRef.ItemHeight = 17
        Me.lstResultsRef.Location = New System.Drawing.Point(11, 40)
        Me.lstResultsRef.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lstResultsRef.Name = "lstResultsRef"
        Me.lstResultsRef.Size = New System.Drawing.Size(299, 72)
        Me.lstResultsRef.TabIndex = 28
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.97561!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 64.02439!))
        Me.TableLayoutPanel4.Controls.Add(Me.btnCopyResultDetails1, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnCopyResultDetailsf4, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.btnCopyResultDetails, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnPasteFromClipboard1, 0, 1)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 26)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(322, 69)
        Me.TableLayoutPanel4.TabIndex = 15
        '
        'btnCopyResultDetails1
        '
        Me.btnCopyResultDetails1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCopyResultDetails1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCopyResultDetails1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCopyResultDetails1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnCopyResultDetails1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCopyResultDetails1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyResultDetails1.ForeColor = System.Drawing.Color.Indigo
        Me.btnCopyResultDetails1.Location = New System.Drawing.Point(8, 3)
        Me.btnCopyResultDetails1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCopyResultDetails1.Name = "btnCopyResultDetails1"
        Me.btnCopyResultDetails1.Size = New System.Drawing.Size(98, 28)
        Me.btnCopyResultDetails1.TabIndex = 24
        Me.btnCopyResultDetails1.Text = "Copiar"
        Me.btnCopyResultDetails1.UseVisualStyleBackColor = False
        '
        'btnCopyResultDetailsf4
        '
        Me.btnCopyResultDetailsf4.BackColor = System.Drawing.Color.Black
        Me.btnCopyResultDetailsf4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCopyResultDetailsf4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnCopyResultDetailsf4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCopyResultDetailsf4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyResultDetailsf4.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.btnCopyResultDetailsf4.Location = New System.Drawing.Point(119, 37)
        Me.btnCopyResultDetailsf4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCopyResultDetailsf4.Name = "btnCopyResultDetailsf4"
        Me.btnCopyResultDetailsf4.Size = New System.Drawing.Size(188, 29)
        Me.btnCopyResultDetailsf4.TabIndex = 32
        Me.btnCopyResultDetailsf4.Text = "Sincronizar F4"
        Me.btnCopyResultDetailsf4.UseVisualStyleBackColor = False
        '
        'btnCopyResultDetails
        '
        Me.btnCopyResultDetails.BackColor = System.Drawing.Color.Black
        Me.btnCopyResultDetails.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCopyResultDetails.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.btnCopyResultDetails.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCopyResultDetails.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyResultDetails.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.btnCopyResultDetails.Location = New System.Drawing.Point(119, 3)
        Me.btnCopyResultDetails.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCopyResultDetails.Name = "btnCopyResultDetails"
        Me.btnCopyResultDetails.Size = New System.Drawing.Size(188, 28)
        Me.btnCopyResultDetails.TabIndex = 23
        Me.btnCopyResultDetails.Text = "Sincronizar F12"
        Me.btnCopyResultDetails.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.txtResultDetails, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.lstResults, 0, 1)
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 101)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(322, 113)
        Me.TableLayoutPanel5.TabIndex = 16
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.Button1, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Button2, 1, 0)
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 250)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(322, 40)
        Me.TableLayoutPanel7.TabIndex = 32
        '
        'Button1
        '
        Me.Button1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Indigo
        Me.Button1.Location = New System.Drawing.Point(4, 3)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(99, 31)
        Me.Button1.TabIndex = 30
        Me.Button1.Text = "Copiar"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.Black
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Yellow
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.Button2.Location = New System.Drawing.Point(111, 3)
        Me.Button2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(188, 31)
        Me.Button2.TabIndex = 29
        Me.Button2.Text = "Sincronizar"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.Label16, 0, 0)
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 220)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(322, 24)
        Me.TableLayoutPanel6.TabIndex = 31
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label16.Location = New System.Drawing.Point(78, 3)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(165, 17)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "Exportar Referência Saida"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.SeaShell
        Me.TabPage2.Controls.Add(Me.Tab2)
        Me.TabPage2.Controls.Add(Me.creditos)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage2.Location = New System.Drawing.Point(4, 26)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage2.Size = New System.Drawing.Size(744, 699)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Configuração"
        '
        'Tab2
        '
        Me.Tab2.Controls.Add(Me.TabPage3)
        Me.Tab2.Controls.Add(Me.TabPage4)
        Me.Tab2.Controls.Add(Me.TabPage8)
        Me.Tab2.Controls.Add(Me.TabPage7)
        Me.Tab2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tab2.Location = New System.Drawing.Point(14, 31)
        Me.Tab2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Tab2.Name = "Tab2"
        Me.Tab2.SelectedIndex = 0
        Me.Tab2.Size = New System.Drawing.Size(689, 596)
        Me.Tab2.TabIndex = 28
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.PapayaWhip
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.txtstrGroupEmail)
        Me.TabPage3.Controls.Add(Me.btnSave)
        Me.TabPage3.Controls.Add(Me.chkDisplayReferencia)
        Me.TabPage3.Controls.Add(Me.chkDisplayNuipcText)
        Me.TabPage3.Controls.Add(Me.chkDisplayDataRegisto)
        Me.TabPage3.Controls.Add(Me.chkDisplayUserName)
        Me.TabPage3.Controls.Add(Me.chkDisplayUnidadeseccao)
        Me.TabPage3.Controls.Add(Me.chkDisplayUnidadeNucleo)
        Me.TabPage3.Controls.Add(Me.chkDisplayUnidadeComarca)
        Me.TabPage3.Controls.Add(Me.chkSkipMergePDF)
        Me.TabPage3.Controls.Add(Me.chkUnidadeOrganicaCompleta)
        Me.TabPage3.Controls.Add(Me.chkEnableHeader)
        Me.TabPage3.Controls.Add(Me.txtStrHeaderUnidadeComarca)
        Me.TabPage3.Controls.Add(Me.lblStrHeaderUnidadeComarca)
        Me.TabPage3.Controls.Add(Me.lblStrHeaderUnidadeNucleo)
        Me.TabPage3.Controls.Add(Me.lblStrHeaderUnidadeseccao)
        Me.TabPage3.Controls.Add(Me.txtStrHeaderUnidadeseccao)
        Me.TabPage3.Controls.Add(Me.txtStrHeaderUnidadeNucleo)
        Me.TabPage3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage3.Location = New System.Drawing.Point(4, 26)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage3.Size = New System.Drawing.Size(681, 566)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Comarca"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(33, 387)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(112, 26)
        Me.Label19.TabIndex = 42
        Me.Label19.Text = "Email Grupo"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtstrGroupEmail
        '
        Me.txtstrGroupEmail.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtstrGroupEmail.Location = New System.Drawing.Point(155, 384)
        Me.txtstrGroupEmail.Name = "txtstrGroupEmail"
        Me.txtstrGroupEmail.Size = New System.Drawing.Size(465, 25)
        Me.txtstrGroupEmail.TabIndex = 41
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.DodgerBlue
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSave.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.AliceBlue
        Me.btnSave.Location = New System.Drawing.Point(458, 427)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(163, 42)
        Me.btnSave.TabIndex = 18
        Me.btnSave.Text = "Gravar"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'chkDisplayReferencia
        '
        Me.chkDisplayReferencia.Checked = True
        Me.chkDisplayReferencia.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayReferencia.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayReferencia.Location = New System.Drawing.Point(176, 353)
        Me.chkDisplayReferencia.Name = "chkDisplayReferencia"
        Me.chkDisplayReferencia.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayReferencia.TabIndex = 40
        Me.chkDisplayReferencia.Text = "Inserir Numero de Registo"
        Me.chkDisplayReferencia.UseVisualStyleBackColor = True
        '
        'chkDisplayNuipcText
        '
        Me.chkDisplayNuipcText.Checked = True
        Me.chkDisplayNuipcText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayNuipcText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayNuipcText.Location = New System.Drawing.Point(176, 330)
        Me.chkDisplayNuipcText.Name = "chkDisplayNuipcText"
        Me.chkDisplayNuipcText.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayNuipcText.TabIndex = 39
        Me.chkDisplayNuipcText.Text = "Inserir NUIPC"
        Me.chkDisplayNuipcText.UseVisualStyleBackColor = True
        '
        'chkDisplayDataRegisto
        '
        Me.chkDisplayDataRegisto.Checked = True
        Me.chkDisplayDataRegisto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayDataRegisto.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayDataRegisto.Location = New System.Drawing.Point(176, 307)
        Me.chkDisplayDataRegisto.Name = "chkDisplayDataRegisto"
        Me.chkDisplayDataRegisto.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayDataRegisto.TabIndex = 38
        Me.chkDisplayDataRegisto.Text = "Inserir Data de Registo"
        Me.chkDisplayDataRegisto.UseVisualStyleBackColor = True
        '
        'chkDisplayUserName
        '
        Me.chkDisplayUserName.Checked = True
        Me.chkDisplayUserName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayUserName.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayUserName.Location = New System.Drawing.Point(176, 284)
        Me.chkDisplayUserName.Name = "chkDisplayUserName"
        Me.chkDisplayUserName.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayUserName.TabIndex = 37
        Me.chkDisplayUserName.Text = "Inserir Utilizador"
        Me.chkDisplayUserName.UseVisualStyleBackColor = True
        '
        'chkDisplayUnidadeseccao
        '
        Me.chkDisplayUnidadeseccao.Checked = True
        Me.chkDisplayUnidadeseccao.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayUnidadeseccao.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayUnidadeseccao.Location = New System.Drawing.Point(176, 261)
        Me.chkDisplayUnidadeseccao.Name = "chkDisplayUnidadeseccao"
        Me.chkDisplayUnidadeseccao.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayUnidadeseccao.TabIndex = 36
        Me.chkDisplayUnidadeseccao.Text = "Inserir Unidade"
        Me.chkDisplayUnidadeseccao.UseVisualStyleBackColor = True
        '
        'chkDisplayUnidadeNucleo
        '
        Me.chkDisplayUnidadeNucleo.Checked = True
        Me.chkDisplayUnidadeNucleo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayUnidadeNucleo.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayUnidadeNucleo.Location = New System.Drawing.Point(176, 238)
        Me.chkDisplayUnidadeNucleo.Name = "chkDisplayUnidadeNucleo"
        Me.chkDisplayUnidadeNucleo.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayUnidadeNucleo.TabIndex = 35
        Me.chkDisplayUnidadeNucleo.Text = "Inserir Nucleo"
        Me.chkDisplayUnidadeNucleo.UseVisualStyleBackColor = True
        '
        'chkDisplayUnidadeComarca
        '
        Me.chkDisplayUnidadeComarca.Checked = True
        Me.chkDisplayUnidadeComarca.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayUnidadeComarca.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayUnidadeComarca.Location = New System.Drawing.Point(176, 215)
        Me.chkDisplayUnidadeComarca.Name = "chkDisplayUnidadeComarca"
        Me.chkDisplayUnidadeComarca.Size = New System.Drawing.Size(302, 23)
        Me.chkDisplayUnidadeComarca.TabIndex = 34
        Me.chkDisplayUnidadeComarca.Text = "Inserir Comarca"
        Me.chkDisplayUnidadeComarca.UseVisualStyleBackColor = True
        '
        'chkSkipMergePDF
        '
        Me.chkSkipMergePDF.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSkipMergePDF.Location = New System.Drawing.Point(155, 170)
        Me.chkSkipMergePDF.Name = "chkSkipMergePDF"
        Me.chkSkipMergePDF.Size = New System.Drawing.Size(309, 18)
        Me.chkSkipMergePDF.TabIndex = 33
        Me.chkSkipMergePDF.Text = "Não unir os ficheiros PDF num unico PDF"
        Me.chkSkipMergePDF.UseVisualStyleBackColor = True
        '
        'chkUnidadeOrganicaCompleta
        '
        Me.chkUnidadeOrganicaCompleta.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUnidadeOrganicaCompleta.Location = New System.Drawing.Point(155, 144)
        Me.chkUnidadeOrganicaCompleta.Name = "chkUnidadeOrganicaCompleta"
        Me.chkUnidadeOrganicaCompleta.Size = New System.Drawing.Size(309, 21)
        Me.chkUnidadeOrganicaCompleta.TabIndex = 42
        Me.chkUnidadeOrganicaCompleta.Text = "Importar nome completo da Secção"
        Me.chkUnidadeOrganicaCompleta.UseVisualStyleBackColor = True
        '
        'chkEnableHeader
        '
        Me.chkEnableHeader.Checked = True
        Me.chkEnableHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEnableHeader.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnableHeader.Location = New System.Drawing.Point(155, 193)
        Me.chkEnableHeader.Name = "chkEnableHeader"
        Me.chkEnableHeader.Size = New System.Drawing.Size(309, 18)
        Me.chkEnableHeader.TabIndex = 32
        Me.chkEnableHeader.Text = "Activar inserção de cabeçalho"
        Me.chkEnableHeader.UseVisualStyleBackColor = True
        '
        'txtStrHeaderUnidadeComarca
        '
        Me.txtStrHeaderUnidadeComarca.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderUnidadeComarca.Location = New System.Drawing.Point(155, 37)
        Me.txtStrHeaderUnidadeComarca.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderUnidadeComarca.Name = "txtStrHeaderUnidadeComarca"
        Me.txtStrHeaderUnidadeComarca.Size = New System.Drawing.Size(466, 25)
        Me.txtStrHeaderUnidadeComarca.TabIndex = 15
        '
        'lblStrHeaderUnidadeComarca
        '
        Me.lblStrHeaderUnidadeComarca.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStrHeaderUnidadeComarca.Location = New System.Drawing.Point(33, 38)
        Me.lblStrHeaderUnidadeComarca.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStrHeaderUnidadeComarca.Name = "lblStrHeaderUnidadeComarca"
        Me.lblStrHeaderUnidadeComarca.Size = New System.Drawing.Size(112, 19)
        Me.lblStrHeaderUnidadeComarca.TabIndex = 12
        Me.lblStrHeaderUnidadeComarca.Text = "Comarca"
        Me.lblStrHeaderUnidadeComarca.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblStrHeaderUnidadeNucleo
        '
        Me.lblStrHeaderUnidadeNucleo.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStrHeaderUnidadeNucleo.Location = New System.Drawing.Point(33, 75)
        Me.lblStrHeaderUnidadeNucleo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStrHeaderUnidadeNucleo.Name = "lblStrHeaderUnidadeNucleo"
        Me.lblStrHeaderUnidadeNucleo.Size = New System.Drawing.Size(112, 19)
        Me.lblStrHeaderUnidadeNucleo.TabIndex = 13
        Me.lblStrHeaderUnidadeNucleo.Text = "Nucleo"
        Me.lblStrHeaderUnidadeNucleo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblStrHeaderUnidadeseccao
        '
        Me.lblStrHeaderUnidadeseccao.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStrHeaderUnidadeseccao.Location = New System.Drawing.Point(33, 115)
        Me.lblStrHeaderUnidadeseccao.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStrHeaderUnidadeseccao.Name = "lblStrHeaderUnidadeseccao"
        Me.lblStrHeaderUnidadeseccao.Size = New System.Drawing.Size(112, 19)
        Me.lblStrHeaderUnidadeseccao.TabIndex = 14
        Me.lblStrHeaderUnidadeseccao.Text = "Unidade"
        Me.lblStrHeaderUnidadeseccao.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtStrHeaderUnidadeseccao
        '
        Me.txtStrHeaderUnidadeseccao.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderUnidadeseccao.Location = New System.Drawing.Point(155, 113)
        Me.txtStrHeaderUnidadeseccao.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderUnidadeseccao.Name = "txtStrHeaderUnidadeseccao"
        Me.txtStrHeaderUnidadeseccao.Size = New System.Drawing.Size(466, 25)
        Me.txtStrHeaderUnidadeseccao.TabIndex = 16
        '
        'txtStrHeaderUnidadeNucleo
        '
        Me.txtStrHeaderUnidadeNucleo.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderUnidadeNucleo.Location = New System.Drawing.Point(155, 74)
        Me.txtStrHeaderUnidadeNucleo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderUnidadeNucleo.Name = "txtStrHeaderUnidadeNucleo"
        Me.txtStrHeaderUnidadeNucleo.Size = New System.Drawing.Size(466, 25)
        Me.txtStrHeaderUnidadeNucleo.TabIndex = 17
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.PapayaWhip
        Me.TabPage4.Controls.Add(Me.txtStrHeaderOutput)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.txtStrHeaderExport)
        Me.TabPage4.Controls.Add(Me.txtStrHeaderQpdf)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.txtStrHeaderLog)
        Me.TabPage4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage4.Location = New System.Drawing.Point(4, 26)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TabPage4.Size = New System.Drawing.Size(681, 566)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Pastas"
        '
        'txtStrHeaderOutput
        '
        Me.txtStrHeaderOutput.Enabled = False
        Me.txtStrHeaderOutput.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderOutput.Location = New System.Drawing.Point(218, 63)
        Me.txtStrHeaderOutput.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderOutput.Name = "txtStrHeaderOutput"
        Me.txtStrHeaderOutput.Size = New System.Drawing.Size(409, 25)
        Me.txtStrHeaderOutput.TabIndex = 29
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(30, 64)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(119, 17)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "Pasta HabilusMail"
        '
        'txtStrHeaderExport
        '
        Me.txtStrHeaderExport.Enabled = False
        Me.txtStrHeaderExport.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderExport.Location = New System.Drawing.Point(218, 29)
        Me.txtStrHeaderExport.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderExport.Name = "txtStrHeaderExport"
        Me.txtStrHeaderExport.Size = New System.Drawing.Size(409, 25)
        Me.txtStrHeaderExport.TabIndex = 23
        '
        'txtStrHeaderQpdf
        '
        Me.txtStrHeaderQpdf.Enabled = False
        Me.txtStrHeaderQpdf.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderQpdf.Location = New System.Drawing.Point(218, 134)
        Me.txtStrHeaderQpdf.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderQpdf.Name = "txtStrHeaderQpdf"
        Me.txtStrHeaderQpdf.Size = New System.Drawing.Size(409, 25)
        Me.txtStrHeaderQpdf.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(30, 30)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 17)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Pasta Temporaria"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(30, 135)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 17)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Pasta QPDF"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(30, 100)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 17)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "Pasta Config"
        '
        'txtStrHeaderLog
        '
        Me.txtStrHeaderLog.Enabled = False
        Me.txtStrHeaderLog.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrHeaderLog.Location = New System.Drawing.Point(218, 99)
        Me.txtStrHeaderLog.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.txtStrHeaderLog.Name = "txtStrHeaderLog"
        Me.txtStrHeaderLog.Size = New System.Drawing.Size(409, 25)
        Me.txtStrHeaderLog.TabIndex = 25
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.PapayaWhip
        Me.TabPage8.Controls.Add(Me.btnGuardarPadrao)
        Me.TabPage8.Controls.Add(Me.txtResultadoTeste)
        Me.TabPage8.Controls.Add(Me.lblResultadoTeste)
        Me.TabPage8.Controls.Add(Me.txtTestarTexto)
        Me.TabPage8.Controls.Add(Me.lblTestarTexto)
        Me.TabPage8.Controls.Add(Me.txtPadraoGerado)
        Me.TabPage8.Controls.Add(Me.lblPadraoGerado)
        Me.TabPage8.Controls.Add(Me.btnTestarPadrao)
        Me.TabPage8.Controls.Add(Me.btnGerarPadrao)
        Me.TabPage8.Controls.Add(Me.cboTipoReferencia)
        Me.TabPage8.Controls.Add(Me.lblOpcoesRef)
        Me.TabPage8.Controls.Add(Me.txtExemploReferencia)
        Me.TabPage8.Controls.Add(Me.lblExemploRef)
        Me.TabPage8.Controls.Add(Me.lblExplicacaoRef)
        Me.TabPage8.Controls.Add(Me.lblTituloRef)
        Me.TabPage8.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage8.Location = New System.Drawing.Point(4, 26)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(681, 566)
        Me.TabPage8.TabIndex = 3
        Me.TabPage8.Text = "Deteção de Referências"
        '
        'btnGuardarPadrao
        '
        Me.btnGuardarPadrao.BackColor = System.Drawing.Color.DodgerBlue
        Me.btnGuardarPadrao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGuardarPadrao.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGuardarPadrao.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardarPadrao.ForeColor = System.Drawing.Color.White
        Me.btnGuardarPadrao.Location = New System.Drawing.Point(511, 487)
        Me.btnGuardarPadrao.Name = "btnGuardarPadrao"
        Me.btnGuardarPadrao.Size = New System.Drawing.Size(155, 50)
        Me.btnGuardarPadrao.TabIndex = 14
        Me.btnGuardarPadrao.Text = "Guardar Padrão"
        Me.btnGuardarPadrao.UseVisualStyleBackColor = False
        '
        'txtResultadoTeste
        '
        Me.txtResultadoTeste.BackColor = System.Drawing.Color.LightCyan
        Me.txtResultadoTeste.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResultadoTeste.Location = New System.Drawing.Point(15, 487)
        Me.txtResultadoTeste.Multiline = True
        Me.txtResultadoTeste.Name = "txtResultadoTeste"
        Me.txtResultadoTeste.ReadOnly = True
        Me.txtResultadoTeste.Size = New System.Drawing.Size(490, 50)
        Me.txtResultadoTeste.TabIndex = 13
        '
        'lblResultadoTeste
        '
        Me.lblResultadoTeste.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResultadoTeste.Location = New System.Drawing.Point(15, 464)
        Me.lblResultadoTeste.Name = "lblResultadoTeste"
        Me.lblResultadoTeste.Size = New System.Drawing.Size(651, 20)
        Me.lblResultadoTeste.TabIndex = 12
        Me.lblResultadoTeste.Text = "Resultado do teste:"
        '
        'txtTestarTexto
        '
        Me.txtTestarTexto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTestarTexto.Location = New System.Drawing.Point(15, 379)
        Me.txtTestarTexto.Multiline = True
        Me.txtTestarTexto.Name = "txtTestarTexto"
        Me.txtTestarTexto.Size = New System.Drawing.Size(651, 75)
        Me.txtTestarTexto.TabIndex = 11
        '
        'lblTestarTexto
        '
        Me.lblTestarTexto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTestarTexto.Location = New System.Drawing.Point(15, 356)
        Me.lblTestarTexto.Name = "lblTestarTexto"
        Me.lblTestarTexto.Size = New System.Drawing.Size(651, 20)
        Me.lblTestarTexto.TabIndex = 10
        Me.lblTestarTexto.Text = "Texto para testar o padrão (ex: conteúdo de email):"
        '
        'txtPadraoGerado
        '
        Me.txtPadraoGerado.BackColor = System.Drawing.Color.LightYellow
        Me.txtPadraoGerado.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPadraoGerado.Location = New System.Drawing.Point(15, 296)
        Me.txtPadraoGerado.Multiline = True
        Me.txtPadraoGerado.Name = "txtPadraoGerado"
        Me.txtPadraoGerado.ReadOnly = True
        Me.txtPadraoGerado.Size = New System.Drawing.Size(651, 50)
        Me.txtPadraoGerado.TabIndex = 9
        '
        'lblPadraoGerado
        '
        Me.lblPadraoGerado.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPadraoGerado.Location = New System.Drawing.Point(15, 273)
        Me.lblPadraoGerado.Name = "lblPadraoGerado"
        Me.lblPadraoGerado.Size = New System.Drawing.Size(651, 20)
        Me.lblPadraoGerado.TabIndex = 8
        Me.lblPadraoGerado.Text = "Padrão de deteção gerado:"
        '
        'btnTestarPadrao
        '
        Me.btnTestarPadrao.BackColor = System.Drawing.Color.ForestGreen
        Me.btnTestarPadrao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnTestarPadrao.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestarPadrao.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestarPadrao.ForeColor = System.Drawing.Color.White
        Me.btnTestarPadrao.Location = New System.Drawing.Point(346, 233)
        Me.btnTestarPadrao.Name = "btnTestarPadrao"
        Me.btnTestarPadrao.Size = New System.Drawing.Size(320, 30)
        Me.btnTestarPadrao.TabIndex = 7
        Me.btnTestarPadrao.Text = "Testar Padrão"
        Me.btnTestarPadrao.UseVisualStyleBackColor = False
        '
        'btnGerarPadrao
        '
        Me.btnGerarPadrao.BackColor = System.Drawing.Color.RoyalBlue
        Me.btnGerarPadrao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGerarPadrao.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGerarPadrao.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGerarPadrao.ForeColor = System.Drawing.Color.White
        Me.btnGerarPadrao.Location = New System.Drawing.Point(15, 233)
        Me.btnGerarPadrao.Name = "btnGerarPadrao"
        Me.btnGerarPadrao.Size = New System.Drawing.Size(320, 30)
        Me.btnGerarPadrao.TabIndex = 6
        Me.btnGerarPadrao.Text = "Gerar Padrão"
        Me.btnGerarPadrao.UseVisualStyleBackColor = False
        '
        'cboTipoReferencia
        '
        Me.cboTipoReferencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipoReferencia.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTipoReferencia.FormattingEnabled = True
        Me.cboTipoReferencia.Items.AddRange(New Object() {"Exatamente como o exemplo (123/2024 apenas)", "Referência com qualquer número (XX/XXXX)", "Formato livre com texto (Ex: Referência: 123/2024)", "Todos os formatos acima"})
        Me.cboTipoReferencia.Location = New System.Drawing.Point(15, 198)
        Me.cboTipoReferencia.Name = "cboTipoReferencia"
        Me.cboTipoReferencia.Size = New System.Drawing.Size(651, 23)
        Me.cboTipoReferencia.TabIndex = 5
        '
        'lblOpcoesRef
        '
        Me.lblOpcoesRef.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpcoesRef.Location = New System.Drawing.Point(15, 175)
        Me.lblOpcoesRef.Name = "lblOpcoesRef"
        Me.lblOpcoesRef.Size = New System.Drawing.Size(651, 20)
        Me.lblOpcoesRef.TabIndex = 4
        Me.lblOpcoesRef.Text = "Tipo de referência:"
        '
        'txtExemploReferencia
        '
        Me.txtExemploReferencia.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExemploReferencia.Location = New System.Drawing.Point(15, 140)
        Me.txtExemploReferencia.Name = "txtExemploReferencia"
        Me.txtExemploReferencia.Size = New System.Drawing.Size(651, 23)
        Me.txtExemploReferencia.TabIndex = 3
        '
        'lblExemploRef
        '
        Me.lblExemploRef.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExemploRef.Location = New System.Drawing.Point(15, 117)
        Me.lblExemploRef.Name = "lblExemploRef"
        Me.lblExemploRef.Size = New System.Drawing.Size(651, 20)
        Me.lblExemploRef.TabIndex = 2
        Me.lblExemploRef.Text = "Introduza um exemplo de referência de saida (ex: 123456789):"
        '
        'lblExplicacaoRef
        '
        Me.lblExplicacaoRef.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplicacaoRef.Location = New System.Drawing.Point(15, 55)
        Me.lblExplicacaoRef.Name = "lblExplicacaoRef"
        Me.lblExplicacaoRef.Size = New System.Drawing.Size(651, 52)
        Me.lblExplicacaoRef.TabIndex = 1
        Me.lblExplicacaoRef.Text = resources.GetString("lblExplicacaoRef.Text")
        '
        'lblTituloRef
        '
        Me.lblTituloRef.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTituloRef.ForeColor = System.Drawing.Color.MidnightBlue
        Me.lblTituloRef.Location = New System.Drawing.Point(15, 15)
        Me.lblTituloRef.Name = "lblTituloRef"
        Me.lblTituloRef.Size = New System.Drawing.Size(651, 40)
        Me.lblTituloRef.TabIndex = 0
        Me.lblTituloRef.Text = "Configuração de Deteção de Referências"
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.PapayaWhip
        Me.TabPage7.Controls.Add(Me.Label9)
        Me.TabPage7.Controls.Add(Me.Label3)
        Me.TabPage7.Controls.Add(Me.btnDigiDelete)
        Me.TabPage7.Controls.Add(Me.dgvTipoPapel)
        Me.TabPage7.Controls.Add(Me.lstDigiConfig)
        Me.TabPage7.Controls.Add(Me.btnDigiAdd)
        Me.TabPage7.Controls.Add(Me.txtDigiInput)
        Me.TabPage7.Location = New System.Drawing.Point(4, 26)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(681, 566)
        Me.TabPage7.TabIndex = 4
        Me.TabPage7.Text = "Digitalização"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.SteelBlue
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label9.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label9.Location = New System.Drawing.Point(3, 1)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(675, 22)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Activar/Desactivar Tipo Papel "
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.SteelBlue
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label3.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label3.Location = New System.Drawing.Point(3, 344)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(675, 22)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Inserir Texto Digitalização"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnDigiDelete
        '
        Me.btnDigiDelete.BackColor = System.Drawing.Color.Black
        Me.btnDigiDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDigiDelete.ForeColor = System.Drawing.Color.Tomato
        Me.btnDigiDelete.Location = New System.Drawing.Point(586, 398)
        Me.btnDigiDelete.Name = "btnDigiDelete"
        Me.btnDigiDelete.Size = New System.Drawing.Size(92, 26)
        Me.btnDigiDelete.TabIndex = 3
        Me.btnDigiDelete.Text = "Remover"
        Me.btnDigiDelete.UseVisualStyleBackColor = False
        '
        'dgvTipoPapel
        '
        Me.dgvTipoPapel.AllowUserToAddRows = False
        Me.dgvTipoPapel.AllowUserToDeleteRows = False
        Me.dgvTipoPapel.AllowUserToResizeColumns = False
        Me.dgvTipoPapel.AllowUserToResizeRows = False
        Me.dgvTipoPapel.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
        Me.dgvTipoPapel.BackgroundColor = System.Drawing.Color.White
        Me.dgvTipoPapel.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTipoPapel.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Selected, Me.TipoPapel})
        Me.dgvTipoPapel.Location = New System.Drawing.Point(3, 24)
        Me.dgvTipoPapel.MultiSelect = False
        Me.dgvTipoPapel.Name = "dgvTipoPapel"
        Me.dgvTipoPapel.ReadOnly = True
        Me.dgvTipoPapel.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvTipoPapel.Size = New System.Drawing.Size(675, 299)
        Me.dgvTipoPapel.TabIndex = 4
        '
        'Selected
        '
        Me.Selected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.Selected.HeaderText = ""
        Me.Selected.MinimumWidth = 10
        Me.Selected.Name = "Selected"
        Me.Selected.ReadOnly = True
        Me.Selected.Width = 10
        '
        'TipoPapel
        '
        Me.TipoPapel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.TipoPapel.HeaderText = "Tipo Papel"
        Me.TipoPapel.Name = "TipoPapel"
        Me.TipoPapel.ReadOnly = True
        Me.TipoPapel.Width = 605
        '
        'lstDigiConfig
        '
        Me.lstDigiConfig.FormattingEnabled = True
        Me.lstDigiConfig.ItemHeight = 17
        Me.lstDigiConfig.Location = New System.Drawing.Point(3, 399)
        Me.lstDigiConfig.Name = "lstDigiConfig"
        Me.lstDigiConfig.Size = New System.Drawing.Size(577, 208)
        Me.lstDigiConfig.TabIndex = 0
        '
        'btnDigiAdd
        '
        Me.btnDigiAdd.BackColor = System.Drawing.Color.Black
        Me.btnDigiAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDigiAdd.ForeColor = System.Drawing.Color.LightSeaGreen
        Me.btnDigiAdd.Location = New System.Drawing.Point(586, 367)
        Me.btnDigiAdd.Name = "btnDigiAdd"
        Me.btnDigiAdd.Size = New System.Drawing.Size(92, 26)
        Me.btnDigiAdd.TabIndex = 2
        Me.btnDigiAdd.Text = "Adicionar"
        Me.btnDigiAdd.UseVisualStyleBackColor = False
        '
        'txtDigiInput
        '
        Me.txtDigiInput.Location = New System.Drawing.Point(3, 368)
        Me.txtDigiInput.Name = "txtDigiInput"
        Me.txtDigiInput.Size = New System.Drawing.Size(577, 25)
        Me.txtDigiInput.TabIndex = 1
        '
        'creditos
        '
        Me.creditos.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.creditos.Location = New System.Drawing.Point(18, 630)
        Me.creditos.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.creditos.Name = "creditos"
        Me.creditos.Size = New System.Drawing.Size(681, 65)
        Me.creditos.TabIndex = 19
        Me.creditos.Text = "© AlreVo 2023-2026" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "https://alrevo.example"
        Me.creditos.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(14, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(707, 0)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Configurar Comarca"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.WebView2_1)
        Me.TabPage6.Location = New System.Drawing.Point(4, 26)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(744, 699)
        Me.TabPage6.TabIndex = 2
        Me.TabPage6.Text = "Ver PDF Local"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'WebView2_1
        '
        Me.WebView2_1.AllowExternalDrop = True
        Me.WebView2_1.CreationProperties = Nothing
        Me.WebView2_1.DefaultBackgroundColor = System.Drawing.Color.White
        Me.WebView2_1.Location = New System.Drawing.Point(21, 0)
        Me.WebView2_1.Name = "WebView2_1"
        Me.WebView2_1.Size = New System.Drawing.Size(690, 685)
        Me.WebView2_1.TabIndex = 0
        Me.WebView2_1.ZoomFactor = 1.0R
        '
        'frmPesquisaN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.SeaShell
        Me.ClientSize = New System.Drawing.Size(761, 739)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmPesquisaN"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exportar Email para PDF"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.TableLayoutPanel18.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel16.ResumeLayout(False)
        Me.TableLayoutPanel12.ResumeLayout(False)
        Me.TableLayoutPanel15.ResumeLayout(False)
        Me.TableLayoutPanel15.PerformLayout()
        Me.TableLayoutPanel13.ResumeLayout(False)
        Me.TableLayoutPanel13.PerformLayout()
        Me.TableLayoutPanel14.ResumeLayout(False)
        Me.TableLayoutPanel14.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel17.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Tab2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        CType(Me.dgvTipoPapel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage6.ResumeLayout(False)
        CType(Me.WebView2_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents rdoDontPrint As RadioButton
    Friend WithEvents rdoPrint As RadioButton
    Friend WithEvents Label2 As Label
    Friend WithEvents txtnstrHeaderText As TextBox
    Friend WithEvents txtResultDetails As TextBox
    Friend WithEvents btnPasteFromClipboard As Button
    Friend WithEvents btnPasteFromClipboard1 As Button
    Friend WithEvents lstResults As ListBox
    Friend WithEvents Button4 As Button
    Friend WithEvents btnExecute As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents creditos As Label
    Friend WithEvents btnSave As Button
    Friend WithEvents txtStrHeaderUnidadeNucleo As TextBox
    Friend WithEvents txtStrHeaderUnidadeseccao As TextBox
    Friend WithEvents txtStrHeaderUnidadeComarca As TextBox
    Friend WithEvents lblStrHeaderUnidadeseccao As Label
    Friend WithEvents lblStrHeaderUnidadeNucleo As Label
    Friend WithEvents lblStrHeaderUnidadeComarca As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtStrHeaderLog As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtStrHeaderExport As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtStrHeaderQpdf As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Tab2 As TabControl
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents txtStrHeaderOutput As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents btnCopyResultDetails As Button
    Friend WithEvents btnsync As Button
    Friend WithEvents btnCopyResultDetails1 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents lstResultsRef As ListBox
    Friend WithEvents Label16 As Label
    Friend WithEvents txtResultDetailsRef As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents btnCopyResultDetailsf4 As Button
    Friend WithEvents chkEnableHeader As CheckBox
    Friend WithEvents chkSkipMergePDF As CheckBox
    Friend WithEvents chkUnidadeOrganicaCompleta As CheckBox
    Friend WithEvents chkDisplayReferencia As CheckBox
    Friend WithEvents chkDisplayNuipcText As CheckBox
    Friend WithEvents chkDisplayDataRegisto As CheckBox
    Friend WithEvents chkDisplayUserName As CheckBox
    Friend WithEvents chkDisplayUnidadeseccao As CheckBox
    Friend WithEvents chkDisplayUnidadeNucleo As CheckBox
    Friend WithEvents chkDisplayUnidadeComarca As CheckBox
    Friend WithEvents TabPage8 As TabPage
    Friend WithEvents rdoEmail As RadioButton
    Friend WithEvents Label13 As Label
    Friend WithEvents FolderTreeView As TreeView
    Friend WithEvents Button3 As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnExecutefull As Button
    Friend WithEvents rdoEmail1 As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Label19 As Label
    Friend WithEvents txtstrGroupEmail As TextBox
    Friend WithEvents txtApresentante As TextBox
    Friend WithEvents txtAreaProcessual As TextBox
    Friend WithEvents txtUnidadeOrganica As TextBox
    Friend WithEvents txtMagistrado As TextBox
    Friend WithEvents txtObservacoes As TextBox
    Friend WithEvents chktxtMagistrado As CheckBox
    Friend WithEvents chktxtObservacoes As CheckBox
    Friend WithEvents chktxtApresentante As CheckBox
    Friend WithEvents chktxtAreaProcessual As CheckBox
    Friend WithEvents chktxtUnidadeOrganica As CheckBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents txtResultDetails1 As TextBox
    Friend WithEvents rdoDigitalizacao As RadioButton
    Friend WithEvents btnLocalFolder As Button
    Friend WithEvents TabPage6 As TabPage
    Friend WithEvents WebView2_1 As WebView2
    Friend WithEvents TabPage7 As TabPage
    Private WithEvents lstDigiConfig As ListBox
    Private WithEvents txtDigiInput As TextBox
    Private WithEvents btnDigiAdd As Button
    Private WithEvents btnDigiDelete As Button
    Public WithEvents cboDigiType As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents dgvTipoPapel As DataGridView
    Friend WithEvents cboTipoPapel As ComboBox
    Friend WithEvents Selected As DataGridViewCheckBoxColumn
    Friend WithEvents TipoPapel As DataGridViewTextBoxColumn
    Friend WithEvents Label9 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtF7 As TextBox
    Friend WithEvents btnExecuteD As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel8 As TableLayoutPanel
End Class
#Enable Warning IDE0053 ' Usar o corpo da expressão para o método
