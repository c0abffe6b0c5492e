''' <summary>
''' The window that drives a FileProcessor: it gives the header, the folders and the merge setting,
''' shows the progress and asks for PDF passwords. frmPesquisaN also exposes its detection through it.
''' </summary>
Public Interface IExportUi
    Function CreateHeaderInfo() As HeaderInfo
    ReadOnly Property ExportPath As String
    ReadOnly Property OutputPath As String
    ReadOnly Property QpdfPath As String
    ReadOnly Property SkipMerge As Boolean
    Sub ShowProgress()
    Sub HideProgress()
    Sub UpdateProgress(value As Integer, maxValue As Integer)
    Function PromptPassword(pdfFilePath As String) As String
    ReadOnly Property DetectedNuipc As String
    ReadOnly Property DetectedRef As String
    ReadOnly Property DetectedNuipcList As String()
    ReadOnly Property DetectedRefList As String()
    Sub ResetDetection()
    Function DetectFromPdf(destFilePath As String) As (String, String)
End Interface
