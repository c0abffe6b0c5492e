''' <summary>
''' What goes into the registry header of the exported PDF and the e-mail, taken from the export
''' window when the batch starts.
''' </summary>
Public Class HeaderInfo
    ''' <summary>
    ''' Each Display flag decides whether its field appears in the header, and the String properties
    ''' below hold the text used.
    ''' </summary>
    Public Property EnableHeader As Boolean
    Public Property DisplayUnidadeComarca As Boolean
    Public Property DisplayUnidadeNucleo As Boolean
    Public Property DisplayUnidadeSeccao As Boolean
    Public Property DisplayUserName As Boolean
    Public Property DisplayDataRegisto As Boolean
    Public Property DisplayNuipcText As Boolean
    Public Property DisplayReferencia As Boolean
    Public Property DisplayAreaProcessual As Boolean
    Public Property DisplayApresentante As Boolean
    Public Property DisplayMagistrado As Boolean
    Public Property DisplayUnidadeOrganica As Boolean
    Public Property DisplayObservacoes As Boolean
    Public Property SkipMergePDF As Boolean
    Public Property IsDigitalizacao As Boolean
    Public Property UnidadeComarca As String
    Public Property UnidadeNucleo As String
    Public Property UnidadeSeccao As String
    Public Property GroupEmail As String
    Public Property Magistrado As String
    Public Property UnidadeOrganica As String
    Public Property AreaProcessual As String
    Public Property Apresentante As String
    Public Property Observacoes As String
    Public Property ResultDetails As String
    Public Property ResultDetails1 As String
    Public Property HeaderText As String
    Public Property DigiType As String

    ''' <summary>
    ''' Builds one with every flag False and every string Nothing, for callers that fill it without
    ''' the form.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the form's current values once, so later edits on the form leave this object, and the
    ''' batch using it, unchanged.
    ''' </summary>
    Public Sub New(form As frmPesquisaN)
        EnableHeader = form.chkEnableHeader.Checked
        DisplayUnidadeComarca = form.chkDisplayUnidadeComarca.Checked
        DisplayUnidadeNucleo = form.chkDisplayUnidadeNucleo.Checked
        DisplayUnidadeSeccao = form.chkDisplayUnidadeseccao.Checked
        DisplayUserName = form.chkDisplayUserName.Checked
        DisplayDataRegisto = form.chkDisplayDataRegisto.Checked
        DisplayNuipcText = form.chkDisplayNuipcText.Checked
        DisplayReferencia = form.chkDisplayReferencia.Checked
        ' These five flags are read from the chktxt checkboxes that ConfigModel saves as
        ' Magistrado, UnidadeOrganica and the like.
        DisplayAreaProcessual = form.chktxtAreaProcessual.Checked
        DisplayApresentante = form.chktxtApresentante.Checked
        DisplayMagistrado = form.chktxtMagistrado.Checked
        DisplayUnidadeOrganica = form.chktxtUnidadeOrganica.Checked
        DisplayObservacoes = form.chktxtObservacoes.Checked
        SkipMergePDF = form.chkSkipMergePDF.Checked
        ' True only while the Digitalizacao radio button is selected.
        IsDigitalizacao = form.rdoDigitalizacao.Checked
        ' The texts are copied exactly as typed, empty text included, with no trimming.
        UnidadeComarca = form.txtStrHeaderUnidadeComarca.Text
        UnidadeNucleo = form.txtStrHeaderUnidadeNucleo.Text
        UnidadeSeccao = form.txtStrHeaderUnidadeseccao.Text
        GroupEmail = form.txtstrGroupEmail.Text
        Magistrado = form.txtMagistrado.Text
        UnidadeOrganica = form.txtUnidadeOrganica.Text
        AreaProcessual = form.txtAreaProcessual.Text
        Apresentante = form.txtApresentante.Text
        Observacoes = form.txtObservacoes.Text
        ' These last four values have no display checkbox and are always copied.
        ResultDetails = form.txtResultDetails.Text
        ResultDetails1 = form.txtResultDetails1.Text
        HeaderText = form.txtnstrHeaderText.Text
        DigiType = form.cboDigiType.Text
    End Sub
End Class
