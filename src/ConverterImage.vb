' Converts one image to PDF by placing it in a new blank Word document and exporting that
' document. As with the Excel converter, a caller-supplied Word instance is reused and left
' running, while one started here is quit, released and followed by a forced garbage collection.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Public Class ConverterImage

    Public Shared Sub ConvertImageToPDF(imagePath As String, outputPath As String, Optional sharedApp As Word.Application = Nothing)
        Dim createNewApp As Boolean = (sharedApp Is Nothing)
        Dim wordApp As Word.Application = sharedApp
        Dim wordDoc As Word.Document = Nothing
        Try
            If createNewApp Then
                wordApp = New Word.Application()
                wordApp.Visible = False
            End If

            Dim wordDocs As Word.Documents = wordApp.Documents
            wordDoc = wordDocs.Add()

            Dim shapes As Word.Shapes = wordDoc.Shapes
            ' AddPicture puts the image in the document as a floating shape, and the export then
            ' writes that document's pages.
            shapes.AddPicture(imagePath)

            wordDoc.ExportAsFixedFormat(outputPath, Word.WdExportFormat.wdExportFormatPDF)
        Catch ex As Exception
            ' Errors are logged and rethrown.
            AppLogger.Error($"Error converting image to PDF: {ex.Message}", Nothing)
            Throw
        Finally
            ' The temporary document is closed without saving, even when the export threw.
            If wordDoc IsNot Nothing Then
                wordDoc.Close(False)
                ConverterExcel.SafeReleaseComObject(wordDoc)
            End If
            If createNewApp AndAlso wordApp IsNot Nothing Then
                wordApp.Quit()
                ConverterExcel.SafeReleaseComObject(wordApp)
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try

    End Sub


End Class
