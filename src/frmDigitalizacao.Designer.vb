<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDigitalizacao
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDigitalizacao))
        Me.buttonSaveAsPDF = New System.Windows.Forms.Button()
        Me.buttonProcessBarcodes = New System.Windows.Forms.Button()
        Me.lstOKBarcodes = New System.Windows.Forms.ListBox()
        Me.lblOKBarcodesCount = New System.Windows.Forms.Label()
        Me.lstFailed = New System.Windows.Forms.ListBox()
        Me.lblFailedCount = New System.Windows.Forms.Label()
        Me.lblAttachmentsCount = New System.Windows.Forms.Label()
        Me.lblBarcodesCount = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.buttonProcessBarcodes2 = New System.Windows.Forms.Button()
        Me.buttonProcessBarcodes3 = New System.Windows.Forms.Button()
        Me.buttonProcessBarcodes4 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnLoadImagesFromFolder = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'buttonSaveAsPDF
        '
        Me.buttonSaveAsPDF.BackColor = System.Drawing.Color.Black
        Me.buttonSaveAsPDF.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonSaveAsPDF.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonSaveAsPDF.ForeColor = System.Drawing.Color.Coral
        Me.buttonSaveAsPDF.Location = New System.Drawing.Point(1023, 12)
        Me.buttonSaveAsPDF.Name = "buttonSaveAsPDF"
        Me.buttonSaveAsPDF.Size = New System.Drawing.Size(190, 36)
        Me.buttonSaveAsPDF.TabIndex = 6
        Me.buttonSaveAsPDF.Text = "Converter para PDF"
        Me.buttonSaveAsPDF.UseVisualStyleBackColor = False
        '
        'buttonProcessBarcodes
        '
        Me.buttonProcessBarcodes.BackColor = System.Drawing.Color.Khaki
        Me.buttonProcessBarcodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonProcessBarcodes.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonProcessBarcodes.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.buttonProcessBarcodes.Location = New System.Drawing.Point(1023, 62)
        Me.buttonProcessBarcodes.Name = "buttonProcessBarcodes"
        Me.buttonProcessBarcodes.Size = New System.Drawing.Size(190, 36)
        Me.buttonProcessBarcodes.TabIndex = 7
        Me.buttonProcessBarcodes.Text = "Registar e Anexar PD"
        Me.buttonProcessBarcodes.UseVisualStyleBackColor = False
        '
        'lstOKBarcodes
        '
        Me.lstOKBarcodes.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOKBarcodes.FormattingEnabled = True
        Me.lstOKBarcodes.ItemHeight = 17
        Me.lstOKBarcodes.Location = New System.Drawing.Point(785, 42)
        Me.lstOKBarcodes.Name = "lstOKBarcodes"
        Me.lstOKBarcodes.Size = New System.Drawing.Size(219, 463)
        Me.lstOKBarcodes.TabIndex = 8
        '
        'lblOKBarcodesCount
        '
        Me.lblOKBarcodesCount.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblOKBarcodesCount.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblOKBarcodesCount.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOKBarcodesCount.ForeColor = System.Drawing.Color.Cyan
        Me.lblOKBarcodesCount.Location = New System.Drawing.Point(784, 12)
        Me.lblOKBarcodesCount.Name = "lblOKBarcodesCount"
        Me.lblOKBarcodesCount.Size = New System.Drawing.Size(219, 26)
        Me.lblOKBarcodesCount.TabIndex = 11
        Me.lblOKBarcodesCount.Text = "Registos Processados"
        Me.lblOKBarcodesCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lstFailed
        '
        Me.lstFailed.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstFailed.FormattingEnabled = True
        Me.lstFailed.ItemHeight = 17
        Me.lstFailed.Location = New System.Drawing.Point(16, 75)
        Me.lstFailed.Name = "lstFailed"
        Me.lstFailed.Size = New System.Drawing.Size(151, 429)
        Me.lstFailed.TabIndex = 12
        '
        'lblFailedCount
        '
        Me.lblFailedCount.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblFailedCount.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblFailedCount.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFailedCount.ForeColor = System.Drawing.Color.Salmon
        Me.lblFailedCount.Location = New System.Drawing.Point(16, 12)
        Me.lblFailedCount.Name = "lblFailedCount"
        Me.lblFailedCount.Size = New System.Drawing.Size(151, 26)
        Me.lblFailedCount.TabIndex = 14
        Me.lblFailedCount.Text = "Label5"
        Me.lblFailedCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAttachmentsCount
        '
        Me.lblAttachmentsCount.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblAttachmentsCount.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblAttachmentsCount.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttachmentsCount.ForeColor = System.Drawing.Color.PowderBlue
        Me.lblAttachmentsCount.Location = New System.Drawing.Point(169, 12)
        Me.lblAttachmentsCount.Name = "lblAttachmentsCount"
        Me.lblAttachmentsCount.Size = New System.Drawing.Size(297, 26)
        Me.lblAttachmentsCount.TabIndex = 15
        Me.lblAttachmentsCount.Text = "Label6"
        Me.lblAttachmentsCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBarcodesCount
        '
        Me.lblBarcodesCount.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblBarcodesCount.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblBarcodesCount.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarcodesCount.ForeColor = System.Drawing.Color.SpringGreen
        Me.lblBarcodesCount.Location = New System.Drawing.Point(498, 12)
        Me.lblBarcodesCount.Name = "lblBarcodesCount"
        Me.lblBarcodesCount.Size = New System.Drawing.Size(281, 26)
        Me.lblBarcodesCount.TabIndex = 15
        Me.lblBarcodesCount.Text = "Label6"
        Me.lblBarcodesCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(416, -205)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Label6"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(173, 42)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(606, 462)
        Me.DataGridView1.TabIndex = 16
        '
        'buttonProcessBarcodes2
        '
        Me.buttonProcessBarcodes2.BackColor = System.Drawing.Color.LightSkyBlue
        Me.buttonProcessBarcodes2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonProcessBarcodes2.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonProcessBarcodes2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.buttonProcessBarcodes2.Location = New System.Drawing.Point(1023, 112)
        Me.buttonProcessBarcodes2.Name = "buttonProcessBarcodes2"
        Me.buttonProcessBarcodes2.Size = New System.Drawing.Size(190, 36)
        Me.buttonProcessBarcodes2.TabIndex = 40
        Me.buttonProcessBarcodes2.Text = "Registar e Anexar PR"
        Me.buttonProcessBarcodes2.UseVisualStyleBackColor = False
        '
        'buttonProcessBarcodes3
        '
        Me.buttonProcessBarcodes3.BackColor = System.Drawing.Color.LightCoral
        Me.buttonProcessBarcodes3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonProcessBarcodes3.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonProcessBarcodes3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.buttonProcessBarcodes3.Location = New System.Drawing.Point(1023, 162)
        Me.buttonProcessBarcodes3.Name = "buttonProcessBarcodes3"
        Me.buttonProcessBarcodes3.Size = New System.Drawing.Size(190, 36)
        Me.buttonProcessBarcodes3.TabIndex = 41
        Me.buttonProcessBarcodes3.Text = "Registar e Anexar AR"
        Me.buttonProcessBarcodes3.UseVisualStyleBackColor = False
        '
        'buttonProcessBarcodes4
        '
        Me.buttonProcessBarcodes4.BackColor = System.Drawing.Color.LightGreen
        Me.buttonProcessBarcodes4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonProcessBarcodes4.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonProcessBarcodes4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.buttonProcessBarcodes4.Location = New System.Drawing.Point(1023, 212)
        Me.buttonProcessBarcodes4.Name = "buttonProcessBarcodes4"
        Me.buttonProcessBarcodes4.Size = New System.Drawing.Size(190, 36)
        Me.buttonProcessBarcodes4.TabIndex = 42
        Me.buttonProcessBarcodes4.Text = "Registar e Anexar AC"
        Me.buttonProcessBarcodes4.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label1.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DarkTurquoise
        Me.Label1.Location = New System.Drawing.Point(6, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(965, 60)
        Me.Label1.TabIndex = 44
        Me.Label1.Text = "Codigo de Barras Já Utilizado Noutro Registo " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Selecione Quais Pretende Proces" & _
    "sar"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Location = New System.Drawing.Point(6, 95)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.Size = New System.Drawing.Size(965, 440)
        Me.DataGridView2.TabIndex = 45
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label2.Font = New System.Drawing.Font("Segoe UI Semibold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Yellow
        Me.Label2.Location = New System.Drawing.Point(16, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(151, 26)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Clique para Editar"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1251, 567)
        Me.TabControl1.TabIndex = 47
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnLoadImagesFromFolder)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.buttonProcessBarcodes4)
        Me.TabPage1.Controls.Add(Me.lblOKBarcodesCount)
        Me.TabPage1.Controls.Add(Me.buttonProcessBarcodes3)
        Me.TabPage1.Controls.Add(Me.lblFailedCount)
        Me.TabPage1.Controls.Add(Me.buttonProcessBarcodes2)
        Me.TabPage1.Controls.Add(Me.lblAttachmentsCount)
        Me.TabPage1.Controls.Add(Me.lblBarcodesCount)
        Me.TabPage1.Controls.Add(Me.lstOKBarcodes)
        Me.TabPage1.Controls.Add(Me.lstFailed)
        Me.TabPage1.Controls.Add(Me.buttonProcessBarcodes)
        Me.TabPage1.Controls.Add(Me.DataGridView1)
        Me.TabPage1.Controls.Add(Me.buttonSaveAsPDF)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1243, 541)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Registo com Codigo Barras"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnLoadImagesFromFolder
        '
        Me.btnLoadImagesFromFolder.BackColor = System.Drawing.Color.Black
        Me.btnLoadImagesFromFolder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnLoadImagesFromFolder.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoadImagesFromFolder.ForeColor = System.Drawing.Color.Aquamarine
        Me.btnLoadImagesFromFolder.Location = New System.Drawing.Point(1023, 262)
        Me.btnLoadImagesFromFolder.Name = "btnLoadImagesFromFolder"
        Me.btnLoadImagesFromFolder.Size = New System.Drawing.Size(190, 36)
        Me.btnLoadImagesFromFolder.TabIndex = 52
        Me.btnLoadImagesFromFolder.Text = "Importar de Pasta Local"
        Me.btnLoadImagesFromFolder.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Indigo
        Me.Label5.Location = New System.Drawing.Point(1020, 483)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(212, 39)
        Me.Label5.TabIndex = 51
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Indigo
        Me.Label3.Location = New System.Drawing.Point(1020, 440)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(212, 41)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "©OJTools 2024" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "©Autor Exemplo - ID00000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.Button1)
        Me.TabPage2.Controls.Add(Me.Button2)
        Me.TabPage2.Controls.Add(Me.Button3)
        Me.TabPage2.Controls.Add(Me.Button4)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.DataGridView2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1243, 541)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Registo Normal"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Indigo
        Me.Label6.Location = New System.Drawing.Point(1020, 483)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(212, 39)
        Me.Label6.TabIndex = 53
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Indigo
        Me.Label4.Location = New System.Drawing.Point(1020, 440)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(212, 45)
        Me.Label4.TabIndex = 49
        Me.Label4.Text = "©OJTools 2024" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "©Autor Exemplo - ID00000"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.LightGreen
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Button1.Location = New System.Drawing.Point(1024, 278)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(190, 48)
        Me.Button1.TabIndex = 52
        Me.Button1.Text = "Registar e Anexar AC"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.LightCoral
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Button2.Location = New System.Drawing.Point(1024, 212)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(190, 48)
        Me.Button2.TabIndex = 51
        Me.Button2.Text = "Registar e Anexar AR"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Button3.Location = New System.Drawing.Point(1024, 146)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(190, 48)
        Me.Button3.TabIndex = 50
        Me.Button3.Text = "Registar e Anexar PR"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.Khaki
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Button4.Location = New System.Drawing.Point(1024, 80)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(190, 48)
        Me.Button4.TabIndex = 47
        Me.Button4.Text = "Registar e Anexar PD"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(1243, 541)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Instruções"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label7.Location = New System.Drawing.Point(6, 3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(1230, 535)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = resources.GetString("Label7.Text")
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'frmDigitalizacao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 584)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label9)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmDigitalizacao"
        Me.Text = "Registo PD"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents buttonSaveAsPDF As Button
    Friend WithEvents buttonProcessBarcodes As Button
    Friend WithEvents lstOKBarcodes As ListBox
    Friend WithEvents lblOKBarcodesCount As Label
    Friend WithEvents lstFailed As ListBox
    Friend WithEvents lblFailedCount As Label
    Friend WithEvents lblAttachmentsCount As Label
    Friend WithEvents lblBarcodesCount As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents buttonProcessBarcodes2 As Button
    Friend WithEvents buttonProcessBarcodes3 As Button
    Friend WithEvents buttonProcessBarcodes4 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents DataGridView2 As DataGridView
    Friend WithEvents Label2 As Label
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Label4 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Label3 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents btnLoadImagesFromFolder As Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Label7 As Label
End Class
