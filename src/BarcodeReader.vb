' Looks for a shipment-style code in a PDF or image file and returns it, or an empty string when
' nothing is found or an error occurs. The extension picks the route. Images are decoded as
' CODE_128 at four rotations, and the first result that passes IsValidBarcode wins. PDFs first try
' every page this way, then search each page's text with a separate pattern. Exceptions are logged
' through AppLogger and turn into an empty-string result.
Imports System.IO
Imports System.Text.RegularExpressions
Imports ZXing
Imports ZXing.Common
Imports iText.Kernel.Pdf
Imports System.Drawing.Imaging
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener

Public Class BarcodeReader
    ''' <summary>
    ''' Matches only the whole string: two letters, nine digits, two letters, so "AB123456789CD"
    ''' passes but the same text with a trailing space fails.
    ''' </summary>
    Private Shared ReadOnly BARCODE_PATTERN As String = "^[A-Za-z]{2}\d{9}[A-Za-z]{2}$"

    Public Shared Function ReadBarcodeFromFile(filePath As String) As String
        If String.IsNullOrEmpty(filePath) Then Return String.Empty

        ' Lowercasing lets ".PDF" and ".Png" route the same way; any other extension, or none,
        ' gives an empty string.
        Select Case Path.GetExtension(filePath).ToLower()
            Case ".pdf"
                Return ReadBarcodeFromPDF(filePath)
            Case ".jpg", ".jpeg", ".png"
                Return ReadBarcodeFromImage(filePath)
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Shared Function ReadBarcodeFromPDF(pdfPath As String) As String
        Try
            Using document As New PdfDocument(New PdfReader(pdfPath))
                ' iText numbers pages from 1, so both loops run 1 to numberOfPages; a zero-page
                ' document skips both passes and returns empty.
                Dim numberOfPages As Integer = document.GetNumberOfPages()

                ' First pass: Try to read barcode using ZXing
                For pageIdx As Integer = 1 To numberOfPages
                    Dim page = document.GetPage(pageIdx)
                    Using pageImage = ExtractPageAsImage(page)
                        ' The first decode accepted by IsValidBarcode on any page at any angle
                        ' ends the search before any page text is read.
                        Dim orientations As Integer() = {0, 90, 180, 270}

                        For Each angle In orientations
                            Using rotatedImage = RotateImage(CType(pageImage, Bitmap), angle)
                                Dim extractedBarcode = ReadBarcodeFromBitmap(rotatedImage)
                                If IsValidBarcode(extractedBarcode) Then
                                    Return extractedBarcode
                                End If
                            End Using
                        Next
                    End Using
                Next

                ' Second pass: Try to find the tracking code in the page text
                For pageIdx As Integer = 1 To numberOfPages
                    Dim page = document.GetPage(pageIdx)
                    Dim strategy As New LocationTextExtractionStrategy()
                    Dim processor As New PdfCanvasProcessor(strategy)
                    processor.ProcessPageContent(page)

                    Dim pageText As String = strategy.GetResultantText()
                    ' This pattern differs from BARCODE_PATTERN: RE, nine digits, PT, found
                    ' anywhere in the text and ignoring case, so "re123456789pt" is returned in
                    ' its lowercase form.
                    Dim barcodeMatch = Regex.Match(pageText, "RE\d{9}PT", RegexOptions.IgnoreCase)

                    If barcodeMatch.Success Then
                        Return barcodeMatch.Value
                    End If
                Next
            End Using
        Catch ex As Exception
            ' Any exception here ends both passes, and control falls through to the empty-string
            ' return.
            AppLogger.Error($"Error reading PDF: {ex.Message}", Nothing)
        End Try

        Return String.Empty
    End Function

    Private Shared Function ExtractPageAsImage(page As PdfPage) As Image
        Try
            Dim pageSize As iText.Kernel.Geom.Rectangle = page.GetPageSize()
            ' CInt rounds the PDF page size, so a 595.28 by 841.89 page gives a 595 by 842 pixel
            ' bitmap.
            Dim pageBitmap As New Bitmap(CInt(pageSize.GetWidth()), CInt(pageSize.GetHeight()))

            Using canvas As Graphics = Graphics.FromImage(pageBitmap)
                canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                Dim processor As New PdfCanvasProcessor(New LocationTextExtractionStrategy())
                processor.ProcessPageContent(page)
            End Using

            Return pageBitmap
        Catch ex As Exception
            AppLogger.Error($"Error extracting page as image: {ex.Message}", Nothing)
            ' A Nothing result reaches RotateImage in ReadBarcodeFromPDF, where reading its size
            ' throws and that method's handler logs it.
            Return Nothing
        End Try
    End Function

    Private Shared Function ReadBarcodeFromImage(imagePath As String) As String
        Try
            Using sourceBitmap As Bitmap = CType(Image.FromFile(imagePath), Bitmap)
                Dim orientations As Integer() = {0, 90, 180, 270}

                For Each angle In orientations
                    ' At angle 0 the source bitmap itself is used, so the Finally disposes only
                    ' rotated copies and leaves the source to the outer Using.
                    Dim rotatedBmp = If(angle = 0, sourceBitmap, RotateImage(sourceBitmap, angle))
                    Try
                        Dim extractedBarcode = ReadBarcodeFromBitmap(rotatedBmp)
                        If IsValidBarcode(extractedBarcode) Then
                            Return extractedBarcode
                        End If
                    Finally
                        If rotatedBmp IsNot sourceBitmap Then rotatedBmp.Dispose()
                    End Try
                Next
            End Using
        Catch ex As Exception
            AppLogger.Error($"Error reading image: {ex.Message}", Nothing)
        End Try

        Return String.Empty
    End Function

    Private Shared Function ReadBarcodeFromBitmap(bmp As Bitmap) As String
        Try
            ' Only CODE_128 is searched, with TryHarder on, so other symbologies are not reported
            ' even when present.
            Dim reader As New ZXing.BarcodeReader() With {
                .Options = New DecodingOptions() With {
                    .TryHarder = True,
                    .PossibleFormats = New List(Of BarcodeFormat)() From {
                        BarcodeFormat.CODE_128
                    }
                }
            }
            Dim result As ZXing.Result = reader.Decode(bmp)
            ' When nothing decodes, Decode returns Nothing and so does this function;
            ' IsValidBarcode treats that as invalid.
            Return result?.Text
        Catch ex As Exception
            AppLogger.Error($"Error decoding barcode: {ex.Message}", Nothing)
        End Try
        Return String.Empty
    End Function

    Private Shared Function RotateImage(bmp As Bitmap, angle As Single) As Bitmap
        Dim turned As Boolean = angle Mod 180 <> 0 ' 90 and 270 swap width and height
        Dim rotated As New Bitmap(If(turned, bmp.Height, bmp.Width), If(turned, bmp.Width, bmp.Height))
        Using g As Graphics = Graphics.FromImage(rotated)
            ' For a 200 by 100 source at 90 degrees the canvas is 100 by 200: the origin moves to
            ' its centre (50,100), rotates, then shifts back by (100,50), so the source centre
            ' lands on the canvas centre.
            g.TranslateTransform(rotated.Width / 2, rotated.Height / 2)
            g.RotateTransform(angle)
            g.TranslateTransform(-bmp.Width / 2, -bmp.Height / 2)
            g.DrawImage(bmp, 0, 0, bmp.Width, bmp.Height) ' pixel for pixel: Mono's new bitmaps have no resolution to copy
        End Using
        Return rotated
    End Function

    Private Shared Function IsValidBarcode(barcode As String) As Boolean
        ' Null and whitespace are rejected before the regex runs.
        Return Not String.IsNullOrWhiteSpace(barcode) AndAlso Regex.IsMatch(barcode, BARCODE_PATTERN)
    End Function
End Class
