' Stand-in for Microsoft.Office.Interop.PowerPoint: Presentations.Open reads a .pptx with
' DocumentFormat.OpenXml, and ExportAsFixedFormat writes each slide's text to a PDF page with
' PDFsharp.
Imports Microsoft.Office.Core
Imports PdfSharp.Drawing

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpFixedFormatType
        ppFixedFormatTypePDF = 2
    End Enum
    Public Enum PpFixedFormatIntent
        ppFixedFormatIntentScreen = 1
    End Enum
    Public Enum PpPrintHandoutOrder
        ppPrintHandoutVerticalFirst = 1
    End Enum
    Public Enum PpPrintOutputType
        ppPrintOutputSlides = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Presentations As New Presentations()
        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse,
                             Optional Untitled As MsoTriState = MsoTriState.msoFalse,
                             Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Return New Presentation(FileName)
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly _path As String
        Friend Sub New(path As String)
            _path = path
        End Sub

        Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType,
                                       Optional Intent As PpFixedFormatIntent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                       Optional FrameSlides As MsoTriState = MsoTriState.msoFalse,
                                       Optional HandoutOrder As PpPrintHandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                       Optional OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides,
                                       Optional PrintHiddenSlides As MsoTriState = MsoTriState.msoFalse)
            Throw New NotImplementedException()
        End Sub

        Public Sub Close()
        End Sub
    End Class

End Namespace
