' Exports a presentation to PDF through PowerPoint automation, using either an application the
' caller passes in or one started here. Whatever happens, the Finally block closes and releases
' the presentation. Only a self-started application is quit, released and followed by a garbage
' collection.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Public Class ConverterPowerPoint
    Public Shared Sub ConvertPowerPointToPDF(pptPath As String, pdfPath As String, Optional sharedApp As PowerPoint.Application = Nothing)
        ' A caller's application stays running for reuse; only one started here is shut down.
        Dim ownApp As Boolean = (sharedApp Is Nothing)
        Dim app As PowerPoint.Application = sharedApp

        Dim presentation As PowerPoint.Presentation = Nothing

        Try
            If ownApp Then
                app = New PowerPoint.Application()
            End If

            presentation = app.Presentations.Open(pptPath, WithWindow:=MsoTriState.msoFalse)
            ' After the intent, False leaves slides unframed and the final msoFalse leaves hidden
            ' slides out of the PDF.
            presentation.ExportAsFixedFormat(pdfPath,
                                          PowerPoint.PpFixedFormatType.ppFixedFormatTypePDF,
                                          PowerPoint.PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                             False,
                                             PowerPoint.PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                             PowerPoint.PpPrintOutputType.ppPrintOutputSlides,
                                             MsoTriState.msoFalse)

        Catch ex As Exception
            ' Logged and rethrown, so callers can tell a failed conversion from a successful one.
            AppLogger.Error($"Error converting PowerPoint to PDF: {ex.Message}", Nothing)
            Throw
        Finally
            ' Stays Nothing when Open throws, so only an opened presentation is closed.
            If presentation IsNot Nothing Then
                presentation.Close()
                ConverterExcel.SafeReleaseComObject(presentation)
            End If
            If ownApp AndAlso app IsNot Nothing Then
                app.Quit()
                ConverterExcel.SafeReleaseComObject(app)
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try
    End Sub
 
End Class
