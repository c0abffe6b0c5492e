Imports System.IO

''' <summary>
''' The settings of config.txt that the beta export page shows and edits. The file is the one
''' frmPesquisaN reads and writes, with the same keys, so both forms share one configuration.
''' Missing keys keep frmPesquisaN's first-start defaults.
''' </summary>
Public Class ConfigModel
    Public Property Export As String = InstallationManager.TempPath
    Public Property Output As String = InstallationManager.HabilusMailPath
    Public Property Qpdf As String = InstallationManager.QpdfPath
    Public Property UnidadeComarca As String = "Circunscrição Exemplo"
    Public Property UnidadeNucleo As String = "Polo Exemplo"
    Public Property UnidadeSeccao As String = "Unidade Central(MP)"
    Public Property GroupEmail As String = ""
    Public Property EnableHeader As Boolean = True
    Public Property SkipMergePDF As Boolean
    Public Property DisplayUnidadeComarca As Boolean = True
    Public Property DisplayUnidadeNucleo As Boolean = True
    Public Property DisplayUnidadeSeccao As Boolean = True
    Public Property DisplayUserName As Boolean = True
    Public Property DisplayDataRegisto As Boolean = True
    Public Property DisplayNuipcText As Boolean = True
    Public Property DisplayReferencia As Boolean = True
    ' Header flags: whether each imported field goes into the header.
    Public Property Magistrado As Boolean = True
    Public Property UnidadeOrganica As Boolean = True
    Public Property AreaProcessual As Boolean
    Public Property Apresentante As Boolean
    Public Property Observacoes As Boolean
    Public Property UnidadeOrganicaCompleta As Boolean

    ' config.txt keys in the order frmPesquisaN writes them, with the property each one fills.
    ' strHeaderLog, strHeaderAdmin and strHeaderErrorReport have no property: Save keeps their values.
    Private Shared ReadOnly Keys As String(,) = {
        {"strHeaderUnidadeComarca", "UnidadeComarca"}, {"strHeaderUnidadeNucleo", "UnidadeNucleo"},
        {"strHeaderUnidadeseccao", "UnidadeSeccao"}, {"strHeaderExport", "Export"}, {"strHeaderLog", ""},
        {"strHeaderQpdf", "Qpdf"}, {"strHeaderAdmin", ""}, {"strHeaderErrorReport", ""},
        {"strHeaderOutput", "Output"}, {"strGroupEmail", "GroupEmail"},
        {"chkEnableHeader", "EnableHeader"}, {"chkSkipMergePDF", "SkipMergePDF"},
        {"chkDisplayUnidadeComarca", "DisplayUnidadeComarca"}, {"chkDisplayUnidadeNucleo", "DisplayUnidadeNucleo"},
        {"chkDisplayUnidadeseccao", "DisplayUnidadeSeccao"}, {"chkDisplayUserName", "DisplayUserName"},
        {"chkDisplayDataRegisto", "DisplayDataRegisto"}, {"chkDisplayNuipcText", "DisplayNuipcText"},
        {"chkDisplayReferencia", "DisplayReferencia"}, {"chktxtMagistrado", "Magistrado"},
        {"chktxtUnidadeOrganica", "UnidadeOrganica"}, {"chktxtAreaProcessual", "AreaProcessual"},
        {"chktxtApresentante", "Apresentante"}, {"chktxtObservacoes", "Observacoes"},
        {"chkUnidadeOrganicaCompleta", "UnidadeOrganicaCompleta"}}

    Public Shared Function Load() As ConfigModel
        Dim c As New ConfigModel()
        Dim values = AppConfig.Load()
        For i = 0 To Keys.GetLength(0) - 1
            Dim v As String = Nothing
            If Keys(i, 1) = "" OrElse Not values.TryGetValue(Keys(i, 0), v) Then Continue For
            Dim p = GetType(ConfigModel).GetProperty(Keys(i, 1))
            ' The rule frmPesquisaN loads checkboxes with: an empty value counts as checked.
            p.SetValue(c, If(p.PropertyType Is GetType(Boolean), CObj(v = "" OrElse Boolean.Parse(v)), v))
        Next
        Return c
    End Function

    ''' <summary>Writes every key, as frmPesquisaN does; the paths end in a backslash.</summary>
    Public Sub Save()
        Dim old = AppConfig.Load()
        Directory.CreateDirectory(InstallationManager.ConfigPath)
        Using writer As New StreamWriter(AppConfig.ConfigFilePath, False)
            For i = 0 To Keys.GetLength(0) - 1
                Dim v As String = Nothing
                If Keys(i, 1) = "" Then
                    old.TryGetValue(Keys(i, 0), v)
                Else
                    v = CStr(GetType(ConfigModel).GetProperty(Keys(i, 1)).GetValue(Me))
                    If {"Export", "Qpdf", "Output"}.Contains(Keys(i, 1)) Then v = FileNaming.EnsureTrailingBackslash(v)
                End If
                writer.WriteLine($"{Keys(i, 0)}={v}")
            Next
        End Using
    End Sub
End Class
