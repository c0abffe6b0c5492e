Imports CsvHelper
Imports CsvHelper.Configuration
Imports iText.Kernel.Font
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Properties
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class ConverterCsv
    ' Fonction principale de conversion CSV vers PDF
    Public Shared Sub ConvertCsvToPdf(ByVal csvPath As String, ByVal pdfPath As String)
        Try
            ' Lecture du fichier CSV avec détection automatique du délimiteur et de l'encodage
            Dim records As List(Of Dictionary(Of String, String)) = ReadCsvFile(csvPath)

            ' Création du document PDF
            Using writer As New PdfWriter(pdfPath)
                Using pdfDocument As New PdfDocument(writer)
                    Dim document As New Document(pdfDocument, PageSize.A4.Rotate())
                    document.SetMargins(20, 20, 20, 20)

                    ' Création de la table avec les en-têtes
                    Dim table As New Table(UnitValue.CreatePercentArray(records(0).Count))
                    table.UseAllAvailableWidth()
                    table.SetFixedLayout()

                    ' Définition des polices
                    Dim headerFont As PdfFont = PdfFontFactory.CreateFont("Helvetica-Bold")
                    Dim cellFont As PdfFont = PdfFontFactory.CreateFont("Helvetica")

                    ' Calcul de la taille optimale de police
                    Dim fontSize As Single = CalculateOptimalFontSize(records, document.GetPageEffectiveArea(PageSize.A4.Rotate()).GetWidth(), headerFont, cellFont)

                    ' Ajout des en-têtes
                    For Each header In records(0).Keys
                        Dim headerCell As New Cell()
                        headerCell.Add(New Paragraph(header).SetFont(headerFont).SetFontSize(fontSize))
                        headerCell.SetBackgroundColor(iText.Kernel.Colors.ColorConstants.LIGHT_GRAY)
                        table.AddHeaderCell(headerCell)
                    Next

                    ' Ajout des données
                    For Each row As Dictionary(Of String, String) In records
                        For Each value In row.Values
                            Dim cell As New Cell()
                            cell.Add(New Paragraph(value).SetFont(cellFont).SetFontSize(fontSize))
                            table.AddCell(cell)
                        Next
                    Next

                    ' Ajout de la table au document
                    document.Add(table)
                End Using
            End Using
        Catch ex As Exception
            AppLogger.Error($"Error converting CSV to PDF: {ex.Message}", Nothing)
            Throw
        End Try
    End Sub

    ' Lecture du fichier CSV avec détection automatique des paramètres
    Private Shared Function ReadCsvFile(ByVal filePath As String) As List(Of Dictionary(Of String, String))
        ' Détection de l'encodage
        Dim encoding As Encoding = DetermineFileEncoding(filePath)

        ' Détection du délimiteur
        Dim delimiter As Char = DetermineDelimiter(filePath, encoding)

        Using reader As New StreamReader(filePath, encoding)
            Dim config = New CsvConfiguration(CultureInfo.InvariantCulture) With {
                .HasHeaderRecord = True,
                .MissingFieldFound = Nothing,
                .Delimiter = delimiter.ToString()
            }

            Using csvReader As New CsvReader(reader, config, False)
                Dim records As New List(Of Dictionary(Of String, String))
                ' The first row must be read before ReadHeader can fill HeaderRecord.
                csvReader.Read()
                csvReader.ReadHeader()
                Dim headers = csvReader.HeaderRecord

                While csvReader.Read()
                    Dim row As New Dictionary(Of String, String)
                    For Each header In headers
                        ' Duplicate header names collapse into one key, so the row has fewer
                        ' columns than the file.
                        ' A field missing from a short row is left empty.
                        row(header) = If(csvReader.GetField(header), String.Empty)
                    Next
                    records.Add(row)
                End While
                ' A header line alone still gives the table its columns, over one empty row.
                If records.Count = 0 Then records.Add(headers.Distinct().ToDictionary(Function(h) h, Function(h) String.Empty))
                Return records
            End Using
        End Using
    End Function

    ' Détection de l'encodage du fichier
    Private Shared Function DetermineFileEncoding(ByVal filePath As String) As Encoding
        Using reader As New StreamReader(filePath, Encoding.Default, True)
            ' CurrentEncoding reflects a byte order mark only after a read. Without a mark the
            ' system default encoding is kept.
            reader.Read()
            Return reader.CurrentEncoding
        End Using
    End Function

    ' Détection du délimiteur utilisé
    Private Shared Function DetermineDelimiter(ByVal filePath As String, ByVal encoding As Encoding) As Char
        Dim possibleDelimiters As Char() = {","c, ";"c, ControlChars.Tab}

        Using reader As New StreamReader(filePath, encoding)
            Dim firstLine As String = reader.ReadLine()
            If String.IsNullOrEmpty(firstLine) Then Return ","c

            ' Comma is checked first, so a semicolon file whose first line also contains a comma
            ' is read as comma-separated. Split ignores quotes.
            For Each delimiter In possibleDelimiters
                If firstLine.Split(delimiter).Length > 1 Then
                    Return delimiter
                End If
            Next
        End Using

        Return ","c
    End Function

    ' Calcul de la taille optimale de la police
    Private Shared Function CalculateOptimalFontSize(ByVal records As List(Of Dictionary(Of String, String)), ByVal pageWidth As Single, ByVal headerFont As PdfFont, ByVal cellFont As PdfFont) As Single
        ' Calcul de la largeur totale nécessaire
        Dim totalColumns As Integer = records(0).Count
        ' Each column loses 8 points, taken as 4 of padding on each side. For 10 columns on
        ' landscape A4 with 20-point margins that is 842 - 40 - 80 = 722 points for text.
        Dim availableWidth As Single = pageWidth - (totalColumns * 4.0F * 2.0F)

        ' Calcul de la largeur maximale nécessaire pour chaque colonne
        Dim maxColumnWidths(totalColumns - 1) As Single
        For Each row In records
            Dim colIndex As Integer = 0
            For Each cell In row
                ' Widths are measured at 12 points because glyph widths scale linearly with size,
                ' so the same ratio applies to the font size.
                Dim headerWidth As Single = headerFont.GetWidth(cell.Key, 12)
                Dim cellWidth As Single = cellFont.GetWidth(cell.Value, 12)
                maxColumnWidths(colIndex) = Math.Max(maxColumnWidths(colIndex), Math.Max(headerWidth, cellWidth))
                colIndex += 1
            Next
        Next

        ' Calcul du ratio de réduction nécessaire
        Dim totalWidth As Single = maxColumnWidths.Sum()
        ' The factor is capped at 1 so text never grows past 12 points. When every header and
        ' value is empty, the total width is 0 and the positive division gives infinity, so the
        ' cap returns 1. For example, 1444 points of text in 722 available gives 0.5, which
        ' becomes 6 points.
        Dim scaleFactor As Single = Math.Min(1.0F, availableWidth / totalWidth)

        ' Calcul de la taille de police optimale
        Dim optimalSize As Single = 12 * scaleFactor
        ' The floor of 4 points wins over the ratio, so very wide tables can still overflow their
        ' cells.
        Return Math.Max(4.0F, Math.Min(12.0F, optimalSize))
    End Function
End Class
