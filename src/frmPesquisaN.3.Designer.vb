Imports Microsoft.Web.WebView2.WinForms

Partial Public Class frmPesquisaN
    Inherits System.Windows.Forms.Form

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
