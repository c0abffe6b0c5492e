Imports System.IO
Imports HtmlAgilityPack
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Properties

''' <summary>
''' Shows the court-fee table that the Custas page posts (its HTML) and exports it to PDF into
''' the Custas folder (first line of config\backup_directory.txt, else Documents).
''' </summary>
Public Class CustasForm
    Inherits Form

    ''' <summary>
    ''' Each entry holds one table row's cell texts in page order. Rows can differ in length, and
    ''' ExportToPdf reads this list rather than the grid.
    ''' </summary>
    Private ReadOnly rows As New List(Of String())
    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .ColumnHeadersVisible = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

    Public Sub New(htmlContent As String)
        Dim doc As New HtmlDocument()
        doc.LoadHtml(htmlContent)
        ' SelectNodes returns Nothing when the HTML has no tr, so an empty sequence is used
        ' instead; the form then shows a single empty column and no rows.
        For Each tr In If(doc.DocumentNode.SelectNodes("//tr"), Enumerable.Empty(Of HtmlNode)())
            ' Only direct td and th children count, so a table nested inside a cell ends up as
            ' part of that cell's InnerText.
            Dim cells = tr.ChildNodes.Where(Function(c) c.Name = "td" OrElse c.Name = "th")
            ' Entities are decoded, then each whitespace run becomes one space and the ends are
            ' trimmed, so "  Valor&nbsp;" plus a newline and " 10" becomes "Valor 10".
            rows.Add(cells.Select(Function(c) System.Text.RegularExpressions.Regex.Replace(HtmlEntity.DeEntitize(c.InnerText), "\s+", " ").Trim()).ToArray())
        Next
        ' The column count is the length of the longest row and is at least 1. Rows of 2, 5 and 3
        ' cells give 5; no rows still give 1, so neither the grid nor the PDF table has zero
        ' columns.
        Dim columns As Integer = Math.Max(1, rows.Select(Function(r) r.Length).DefaultIfEmpty(0).Max())

        Text = "Custas - Detalhe do Pedido"
        Size = New Size(800, 600)
        ' The column count is set before any row is added. Because it is the longest row's length,
        ' a shorter row just leaves its trailing cells empty.
        grid.ColumnCount = columns
        For Each r In rows
            grid.Rows.Add(r)
        Next
        Dim exportButton As New Button With {.Text = "Exportar para PDF", .Dock = DockStyle.Bottom, .Height = 32}
        AddHandler exportButton.Click, AddressOf ExportButton_Click
        Controls.Add(grid)
        Controls.Add(exportButton)
    End Sub

    Private Sub ExportButton_Click(sender As Object, e As EventArgs)
        Try
            Dim backupFile As String = Path.Combine(InstallationManager.ConfigPath, "backup_directory.txt")
            ' The first line of the file is trimmed. A missing file, an empty file or a blank
            ' first line all fall back to Documents on the next line.
            Dim folder As String = If(File.Exists(backupFile), File.ReadAllLines(backupFile).FirstOrDefault()?.Trim(), "")
            If String.IsNullOrEmpty(folder) Then folder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Directory.CreateDirectory(folder)
            ' The file name carries a timestamp down to the second.
            Dim pdfPath As String = Path.Combine(folder, $"Custas_{DateTime.Now:yyyyMMdd_HHmmss}.pdf")
            ExportToPdf(pdfPath)
            MessageBox.Show($"PDF guardado em:{Environment.NewLine}{pdfPath}", "Custas", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' Every failure here, from reading the settings file to writing the PDF, is logged and
            ' shown rather than rethrown.
            AppLogger.Error("Custas: erro ao exportar PDF", ex)
            MessageBox.Show($"Erro ao exportar PDF: {ex.Message}", "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>The table as shown, one PDF cell per table cell; short rows are filled up.</summary>
    Public Sub ExportToPdf(pdfPath As String)
        Using writer As New PdfWriter(pdfPath)
            Using pdfDocument As New PdfDocument(writer)
                Dim document As New Document(pdfDocument, PageSize.A4)
                ' Every column gets an equal percentage of the full page width.
                Dim table As New Table(UnitValue.CreatePercentArray(grid.ColumnCount))
                table.UseAllAvailableWidth()
                For Each r In rows
                    ' Each row gets exactly one cell per grid column, because the table starts a
                    ' new row after that many cells. With 5 columns, a 3-cell row gets its 3 texts
                    ' and 2 empty cells, which keeps the rows aligned.
                    For i = 0 To grid.ColumnCount - 1
                        Dim cell As New Cell()
                        cell.Add(New Paragraph(If(i < r.Length, r(i), "")))
                        table.AddCell(cell)
                    Next
                Next
                document.Add(table)
            End Using
        End Using
    End Sub

End Class
