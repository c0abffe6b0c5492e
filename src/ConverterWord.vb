' Exports a Word document to PDF, reusing a caller's Word application or starting a hidden one.
' The document is closed and released whether or not the export succeeds, and a self-started
' application is also quit and collected.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Public Class ConverterWord
    Public Shared Sub ConvertWordToPDF(wordPath As String, pdfPath As String, Optional sharedApp As Word.Application = Nothing)
        Dim ownApp As Boolean = (sharedApp Is Nothing)
        Dim app As Word.Application = sharedApp
        Dim document As Word.Document = Nothing

        Try
            If ownApp Then
                app = New Word.Application()
                app.Visible = False
            End If
            document = app.Documents.Open(wordPath)
            document.ExportAsFixedFormat(pdfPath, Word.WdExportFormat.wdExportFormatPDF)
        Catch ex As Exception
            AppLogger.Error($"Error converting Word to PDF: {ex.Message}", Nothing)
            Throw
        Finally
            If document IsNot Nothing Then
                ' False discards any changes instead of saving them back to the source file.
                document.Close(False)
                ConverterExcel.SafeReleaseComObject(document)
            End If
            If ownApp AndAlso app IsNot Nothing Then
                app.Quit()
                ConverterExcel.SafeReleaseComObject(app)
                ' Collecting and then waiting for finalizers lets leftover COM wrappers be
                ' finalized after Quit.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try
    End Sub

End Class
