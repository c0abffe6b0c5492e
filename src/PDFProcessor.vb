Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports System.Text
Imports System.IO
Imports System.Threading

Public Class PDFProcessor

    ''' <summary>
    ''' Page texts are joined in page order with no separator.
    ''' </summary>
    Public Shared Function ExtractTextFromPDF(ByVal pdfPath As String) As String
        Dim text As New StringBuilder()

        ' Maximum number of retries
        Dim maxRetries As Integer = 3
        Dim retrySuccess As Boolean = False
        Dim currentRetry As Integer = 0

        ' Loop to handle retries in case of file locking issues
        While Not retrySuccess AndAlso currentRetry < maxRetries
            ' Only IOException is retried; any other exception leaves on the first attempt.
            Try
                ' A retry starts again from the first page.
                text.Clear()
                ' Open the PDF document with IOException handling
                Using pdfDoc As New PdfDocument(New PdfReader(pdfPath))
                    ' Get the total number of pages in the document
                    Dim numPage As Integer = pdfDoc.GetNumberOfPages()
                    ' Loop through each page
                    For page As Integer = 1 To numPage
                        ' Get the page and create a strategy to extract text
                        Dim pdfPage As PdfPage = pdfDoc.GetPage(page)
                        ' A new strategy per page is needed because SimpleTextExtractionStrategy
                        ' accumulates text, so reusing one would repeat earlier pages.
                        Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                        ' Append the extracted text from the page
                        text.Append(PdfTextExtractor.GetTextFromPage(pdfPage, strategy))
                    Next
                End Using

                ' If we reach here, the PDF was successfully read
                retrySuccess = True
            Catch ioEx As IOException
                ' Handle file being locked or busy
                currentRetry += 1
                ' With maxRetries at 3 this allows three attempts and two one-second waits; the
                ' third failure rethrows the original IOException.
                If currentRetry < maxRetries Then
                    ' Wait for 1 second before retrying
                    System.Threading.Thread.Sleep(1000)
                Else
                    ' If after all retries it's still locked, throw the exception
                    Throw
                End If
            End Try
        End While

        ' Return the extracted text
        Return text.ToString()
    End Function

End Class
