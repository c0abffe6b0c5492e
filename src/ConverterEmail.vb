' Turns a saved email into a PDF with a case-registration header, or stamps that header onto a PDF
' that already sits beside the input. ConvertEmailToPDF chooses the path from
' headerInfo.IsDigitalizacao. The PDF path goes through AddHeaderToExistingPDF, which uses
' AddHeaderToCanvas to draw a small centred text strip at the top of page one with iText. The
' email path uses Word automation: it trims the file to its MIME part and opens it in Word.
' ResizeImages then fits oversized pictures, AddCustomHeaderToWord and FormatHeaderText add a
' boxed first-page header, and Word exports the PDF. CleanupWordObjects always runs at the end to
' close the document and quit Word.
Imports Microsoft.Office.Interop.Word
Imports LANNERIO.Common.Helper
Imports System.Runtime.InteropServices
Imports iText.Kernel.Pdf
Imports iText.Kernel.Geom
Imports iText.Layout
Imports iText.Layout.Element
Imports System.IO
Imports iText.Kernel.Pdf.Canvas
#If NETFRAMEWORK Then
Imports System.Web
#Else
#End If
Imports System.Text
Imports iText.Layout.Properties
Imports LANNERIO.Mail.Código.Logging
Imports System.Diagnostics
Public Class ConverterEmail
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetWindowThreadProcessId(hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function
    ''' <summary>
    ''' Neither branch returns a value; the result is the file at outputPath, or a renamed copy of
    ''' it in the Digitalizacao branch. A missing PDF in that branch is only logged and returns
    ''' normally, while every failure in the Word branch is logged and rethrown.
    ''' </summary>
    Public Shared Sub ConvertEmailToPDF(mailPath As String, outputPath As String, headerInfo As HeaderInfo)
        AppLogger.Info($"ConvertEmailToPDF called. IsDigitalizacao: {headerInfo.IsDigitalizacao}")
        AppLogger.Info($"Original input path: {mailPath}")
        ' Check if we're handling an existing PDF (Digitalizacao workflow)
        If headerInfo.IsDigitalizacao Then
            Dim directoryPath As String = IO.Path.GetDirectoryName(mailPath)
            ' The extension test is case-insensitive, so "SCAN.PDF" matches. Only the folder of
            ' mailPath is searched; the mail file itself is not read in this branch.
            Dim pdfFiles = Directory.GetFiles(directoryPath).Where(Function(f) IO.Path.GetExtension(f).ToLower() = ".pdf").ToArray()
            If pdfFiles.Length > 0 Then
                ' When several PDFs are present, only the first entry returned by
                ' Directory.GetFiles gets the header.
                Dim existingPdfPath = pdfFiles(0)
                AppLogger.Info($"Found PDF file: {existingPdfPath}")
                AppLogger.Info("Digitalizacao mode: Adding header to existing PDF")
                AddHeaderToExistingPDF(existingPdfPath, outputPath, headerInfo)

                ' If the output name is different from the input name, 
                ' we need to copy the result to maintain the name
                If outputPath.ToLower() <> existingPdfPath.ToLower() Then
                    ' Overwrites any existing file with the input's name in the output folder.
                    File.Copy(outputPath, IO.Path.Combine(IO.Path.GetDirectoryName(outputPath), IO.Path.GetFileName(existingPdfPath)), True)
                    File.Delete(outputPath)
                End If

                Return
            Else
                AppLogger.[Error]("Error: No PDF file found in the directory")
                Return
            End If
        End If
        ' Word-based DOC to PDF logic for non-Digitalizacao files
        AppLogger.Info("Non-Digitalizacao mode: Converting email to PDF")
        Dim wordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim doc As Microsoft.Office.Interop.Word.Document = Nothing
        Dim wordProcess As Process = Nothing
        ' GetTempFileName already creates an empty file here, outside the Try. The Finally block
        ' deletes it whether or not the conversion succeeds.
        Dim tempWordFile As String = IO.Path.GetTempFileName()

        ' Every exception inside this block is logged and passed on to the caller, including the
        ' missing-file and missing-MIME cases.
        Try
            ' Each call starts its own Word instance, which is hidden and later closed by
            ' CleanupWordObjects. These fixed pauses add about three seconds to every conversion.
            wordApp = New Microsoft.Office.Interop.Word.Application()
            Threading.Thread.Sleep(2000)
            wordApp.Visible = False
            wordProcess = GetWordProcess(wordApp)

            ' Add file existence check
            If Not File.Exists(mailPath) Then
                Throw New FileNotFoundException($"The file '{mailPath}' was not found.")
            End If

            ' Read the email file
            Dim emailContent As String = File.ReadAllText(mailPath)

            ' Find the start of the actual email content
            Dim startIndex As Integer = emailContent.IndexOf("MIME-Version: 1.0")

            ' Any text before the first "MIME-Version: 1.0" is dropped, so Word receives the
            ' content from that header onward. The match is case-sensitive and exact.
            If startIndex <> -1 Then
                ' Trim the content to start from "MIME-Version: 1.0"
                Dim trimmedContent As String = emailContent.Substring(startIndex)

                ' Write the trimmed content to a temporary file
                File.WriteAllText(tempWordFile, trimmedContent)
            Else
                Throw New InvalidOperationException("MIME-Version: 1.0 not found in the email file.")
            End If

            ' The temp file still has its .tmp name when Word opens it.
            doc = wordApp.Documents.Open(tempWordFile)
            Threading.Thread.Sleep(500)
            ' Pictures are resized before the header is added, and PageSetup is read from the
            ' opened document as it is at this point.
            ResizeImages(doc)

            AddCustomHeaderToWord(doc, headerInfo)
            Threading.Thread.Sleep(500)

            ' Word writes the PDF straight to outputPath, replacing any file already there.
            doc.ExportAsFixedFormat(
                outputPath,
                Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF
            )
        Catch comEx As COMException
            AppLogger.[Error]($"COM Error in ConvertEmailToPDF: {comEx.Message} (HRESULT: {comEx.HResult})")
            ' A bare Throw keeps the original stack trace for the caller.
            Throw
        Catch ex As Exception
            AppLogger.[Error]($"Error in ConvertEmailToPDF: {ex.Message}")
            Throw
        Finally
            ' Runs on success and on failure. doc or wordApp may still be Nothing if Word failed
            ' to start or the file could not be opened, and the cleanup tolerates that.
            CleanupWordObjects(doc, wordApp, wordProcess)
            If File.Exists(tempWordFile) Then
                File.Delete(tempWordFile)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Only the first page changes. Its existing content is shifted down by 50 points, and the
    ''' header text is drawn into the freed strip at the top.
    ''' </summary>
    Public Shared Sub AddHeaderToExistingPDF(inputPath As String, outputPath As String, headerInfo As HeaderInfo)
        AppLogger.Info($"AddHeaderToExistingPDF called. Input: {inputPath}, Output: {outputPath}")
        Try
            ' The input is read into memory first, so outputPath may name the same file.
            ' Disposing pdfDoc first is what writes the finished output.
            Using reader = New PdfReader(New MemoryStream(File.ReadAllBytes(inputPath)))
                Using writer = New PdfWriter(outputPath)
                    ' PdfDocument built from a reader and a writer works in stamping mode, so
                    ' every page is copied to the output and the first page is then edited.
                    Using pdfDoc = New PdfDocument(reader, writer)
                        AppLogger.Info($"PDF opened successfully. Number of pages: {pdfDoc.GetNumberOfPages()}")
                        Dim firstPage As PdfPage = pdfDoc.GetFirstPage()
                        Dim pageSize As iText.Kernel.Geom.Rectangle = firstPage.GetPageSize()
                        AppLogger.Info($"Page size: {pageSize.GetWidth()}x{pageSize.GetHeight()}")
                        ' Create a new canvas for the header
                        Dim headerHeight As Single = 50 ' Adjusted header height
                        ' Move existing content down: the transform goes before it, the restore after it
                        Dim contentCanvas = New PdfCanvas(firstPage.NewContentStreamBefore(), firstPage.GetResources(), pdfDoc)
                        ' This save and transform sit in a content stream placed before the page's
                        ' own content. The matching RestoreState in a stream after it keeps the
                        ' shift confined to the old content, so the header drawn later is not
                        ' moved.
                        contentCanvas.SaveState()
                        ' A pure translation of 0 in x and -50 in y. On an 842-point-high page,
                        ' content that started at y=842 now starts at y=792.
                        contentCanvas.ConcatMatrix(1, 0, 0, 1, 0, -headerHeight)
                        ' Pairs with the SaveState above. Without it, the graphics state would be
                        ' left unbalanced once the transform stream was added.
                        Call New PdfCanvas(firstPage.NewContentStreamAfter(), firstPage.GetResources(), pdfDoc).RestoreState()
                        ' Add header content
                        Dim headerCanvas = New Canvas(New PdfCanvas(firstPage), New iText.Kernel.Geom.Rectangle(0, pageSize.GetHeight() - headerHeight, pageSize.GetWidth(), headerHeight))
                        ' The area passed in is 50 points high and as wide as the page.
                        ' AddHeaderToCanvas does not use it, and layout stays inside the canvas
                        ' rectangle built on the line above.
                        AddHeaderToCanvas(headerCanvas, headerInfo, New iText.Kernel.Geom.Rectangle(0, 0, pageSize.GetWidth(), headerHeight))
                        headerCanvas.Close()
                        AppLogger.Info("Header added successfully to PDF")
                    End Using
                End Using
            End Using
        Catch ex As Exception
            AppLogger.[Error]($"Error in AddHeaderToExistingPDF: {ex.Message}")
            AppLogger.Info(ex.StackTrace)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes one centred line in 8-point type with today's date and the non-empty fields joined by
    ''' " - ". If DigiType is set, it is written as a second centred line below.
    ''' </summary>
    Private Shared Sub AddHeaderToCanvas(targetCanvas As Canvas, headerInfo As HeaderInfo, headerArea As iText.Kernel.Geom.Rectangle)
        Dim headerParagraph = New iText.Layout.Element.Paragraph()
        headerParagraph.SetTextAlignment(TextAlignment.CENTER)
        headerParagraph.SetFontSize(8) ' Reduzir o tamanho da fonte
        headerParagraph.SetMargin(0) ' Remover margens
        headerParagraph.SetPaddingBottom(0) ' Remover padding na parte inferior
        headerParagraph.SetMultipliedLeading(0.9)
        ' The date is always appended first, so the Length > 0 checks below are always true and
        ' every later field is preceded by " - ". For example, with only Magistrado set, the line
        ' reads "Data: <dd-MM-yyyy> - Magistrado: <name>".
        Dim headerBuilder As New StringBuilder()
        ' Add "Data"
        headerBuilder.Append("Data: " + DateTime.Now.ToString("dd-MM-yyyy"))
        ' Add "Unidade Orgânica" if value exists
        If Not String.IsNullOrEmpty(headerInfo.UnidadeOrganica) Then
            If headerBuilder.Length > 0 Then headerBuilder.Append(" - ")
            headerBuilder.Append(headerInfo.UnidadeOrganica)
        End If
        ' Add "Magistrado" if value exists
        If Not String.IsNullOrEmpty(headerInfo.Magistrado) Then
            If headerBuilder.Length > 0 Then headerBuilder.Append(" - ")
            headerBuilder.Append("Magistrado: " + headerInfo.Magistrado)
        End If
        ' Add "NUIPC" if value exists
        If Not String.IsNullOrEmpty(headerInfo.ResultDetails1) Then
            If headerBuilder.Length > 0 Then headerBuilder.Append(" - ")
            ' NUIPC is upper-cased; the other values are written as given.
            headerBuilder.Append("NUIPC: " + headerInfo.ResultDetails1.ToUpper())
        End If
        ' Add "Referência" if value exists
        If Not String.IsNullOrEmpty(headerInfo.HeaderText) Then
            If headerBuilder.Length > 0 Then headerBuilder.Append(" - ")
            headerBuilder.Append("Referência: " + headerInfo.HeaderText)
        End If
        ' The whole line goes into a single paragraph. iText wraps it inside the 50-point canvas,
        ' and the tight 0.9 leading and zero margins help two lines fit there.
        headerParagraph.Add(headerBuilder.ToString())
        targetCanvas.Add(headerParagraph)
        ' Add DigiType if it exists
        If Not String.IsNullOrEmpty(headerInfo.DigiType) Then
            ' This line is formatted the same way as the main one, except it removes top padding
            ' instead of bottom padding, so the two lines sit close together.
            Dim digiTypeParagraph = New iText.Layout.Element.Paragraph()
            digiTypeParagraph.SetTextAlignment(TextAlignment.CENTER)
            digiTypeParagraph.SetFontSize(8) ' Reduzir o tamanho da fonte
            digiTypeParagraph.SetMargin(0) ' Remover margens
            digiTypeParagraph.SetPaddingTop(0) ' Remover padding na parte superior
            digiTypeParagraph.SetMultipliedLeading(0.9)
            digiTypeParagraph.Add(headerInfo.DigiType)
            targetCanvas.Add(digiTypeParagraph)
        End If
    End Sub
    ''' <summary>
    ''' Scales down each picture that is wider or taller than the printable area minus a further 50
    ''' points. Only one dimension is set, and the aspect lock lets Word adjust the other one.
    ''' </summary>
    Private Shared Sub ResizeImages(Document As Microsoft.Office.Interop.Word.Document)
        ' For example, on a 792×612-point page with 72-point margins and no gutter, maxImageHeight
        ' = 792 − 194 = 598 and maxImageWidth = 612 − 194 = 418.
        Dim maxImageHeight As Double = (Document.PageSetup.PageHeight) - (Document.PageSetup.TopMargin + Document.PageSetup.BottomMargin + 50)
        Dim maxImageWidth As Double = Document.PageSetup.PageWidth - (Document.PageSetup.LeftMargin + Document.PageSetup.RightMargin + Document.PageSetup.Gutter + 50)
        Dim sh As InlineShape
        ' Word collections are 1-based. Only embedded and linked pictures are considered; other
        ' inline shapes keep their size.
        For shapeIndex As Integer = 1 To Document.InlineShapes.Count
            If Document.InlineShapes(shapeIndex).Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapePicture _
              Or Document.InlineShapes(shapeIndex).Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapeLinkedPicture Then
                sh = Document.InlineShapes(shapeIndex)
                ' Pictures that already fit both limits are left unchanged, so small images are
                ' never enlarged.
                If sh.Width > maxImageWidth Or sh.Height > maxImageHeight Then
                    sh.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                    Dim wScale As Double = maxImageWidth / sh.Width
                    Dim hScale As Double = maxImageHeight / sh.Height
                    ' The smaller ratio is the binding limit. For example, with the limits above,
                    ' an 836×300 picture gives wScale = 0.5 and hScale ≈ 1.99, so its width
                    ' becomes 418 and its height follows to 150. A 300×1196 picture instead gets
                    ' its height set to 598.
                    If wScale < hScale Then
                        sh.Width = CSng(sh.Width * wScale)
                    Else
                        sh.Height = CSng(sh.Height * hScale)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Does nothing when EnableHeader is false. Otherwise it replaces the first-page header of
    ''' section 1 with a one-cell bordered table whose text is "Registo de Entrada", then an
    ''' optional unit line, then up to three info lines.
    ''' </summary>
    Private Shared Sub AddCustomHeaderToWord(doc As Microsoft.Office.Interop.Word.Document, headerInfo As HeaderInfo)
        If (Not headerInfo.EnableHeader) Then Return
        ' Only the first section is changed. In COM, -1 means True, which lets page one carry a
        ' header different from the other pages.
        Dim section = doc.Sections(1)
        ' Enable different first page header
        section.PageSetup.DifferentFirstPageHeaderFooter = -1  ' Use -1 for true
        ' Apply header only to the first page
        Dim headerFooter = section.Headers(WdHeaderFooterIndex.wdHeaderFooterFirstPage)
        Dim headerRange = headerFooter.Range
        ' Clears any existing first-page header content before the table is inserted over the
        ' now-empty range.
        headerRange.Delete()
        Dim headerTable = headerFooter.Range.Tables.Add(headerFooter.Range, 1, 1)
        headerTable.Borders.Enable = -1
        headerTable.Borders.OutsideLineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        headerTable.Borders.OutsideLineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth150pt
        ' Remove left margin
        headerTable.Rows.SetLeftIndent(0, Microsoft.Office.Interop.Word.WdRulerStyle.wdAdjustNone)
        ' Adjust table width if necessary
        headerTable.PreferredWidth = doc.PageSetup.PageWidth - doc.PageSetup.LeftMargin - doc.PageSetup.RightMargin
        ' The table width is the page width minus the left and right margins, and auto-fit is
        ' turned off so Word does not shrink the table to fit its text.
        headerTable.AllowAutoFit = False
        Dim cellRange = headerTable.Cell(1, 1).Range
        Dim headerBuilder = New StringBuilder()
        headerBuilder.AppendLine("Registo de Entrada")
        ' Handle Unidade Comarca
        Dim unitBuilder = New StringBuilder()
        ' Each part needs both its Display flag and a non-empty value. For example, Comarca "A",
        ' an empty Nucleo and Seccao "C" give the unit line "A - C".
        If headerInfo.DisplayUnidadeComarca AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeComarca) Then
            unitBuilder.Append(headerInfo.UnidadeComarca)
        End If
        ' Add Unidade Núcleo if available
        If headerInfo.DisplayUnidadeNucleo AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeNucleo) Then
            If unitBuilder.Length > 0 Then unitBuilder.Append(" - ")
            unitBuilder.Append(headerInfo.UnidadeNucleo)
        End If
        If headerInfo.DisplayUnidadeSeccao AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeSeccao) Then
            If unitBuilder.Length > 0 Then unitBuilder.Append(" - ")
            unitBuilder.Append(headerInfo.UnidadeSeccao)
        End If
        ' Add unit information if available
        If unitBuilder.Length > 0 Then
            headerBuilder.AppendLine(unitBuilder.ToString())
        End If
        ' Each of the three info lines is added only if at least one of its parts is present, so
        ' no blank lines appear between them.
        Dim lines As New List(Of String)
        ' First line: Área Processual, User Name, and Registration Date
        Dim firstLineInfoBuilder = New StringBuilder()
        If headerInfo.DisplayAreaProcessual AndAlso Not String.IsNullOrEmpty(headerInfo.AreaProcessual) Then
            firstLineInfoBuilder.Append(headerInfo.AreaProcessual)
        End If
        If headerInfo.DisplayUserName Then
            If firstLineInfoBuilder.Length > 0 Then firstLineInfoBuilder.Append(" - ")
            ' The Windows account running the process is written upper-cased. Unlike the other
            ' parts, it has no empty check.
            firstLineInfoBuilder.Append(Environment.UserName.ToUpper())
        End If
        If headerInfo.DisplayDataRegisto Then
            If firstLineInfoBuilder.Length > 0 Then firstLineInfoBuilder.Append(" - ")
            firstLineInfoBuilder.Append("Data Registo: " + DateTime.Now.ToString("dd-MM-yyyy"))
        End If
        ' Add the first line info if there's any content
        If firstLineInfoBuilder.Length > 0 Then
            lines.Add(firstLineInfoBuilder.ToString())
        End If
        ' Second line: Apresentante, Magistrado, and Unidade Orgânica
        Dim secondLineBuilder = New StringBuilder()
        If headerInfo.DisplayApresentante AndAlso Not String.IsNullOrEmpty(headerInfo.Apresentante) Then
            secondLineBuilder.Append("Apresentante: " + headerInfo.Apresentante)
        End If
        If headerInfo.DisplayMagistrado AndAlso Not String.IsNullOrEmpty(headerInfo.Magistrado) Then
            If secondLineBuilder.Length > 0 Then secondLineBuilder.Append(" - ")
            secondLineBuilder.Append("Magistrado: " + headerInfo.Magistrado)
        End If
        ' Add Unidade Orgânica if available
        If headerInfo.DisplayUnidadeOrganica AndAlso Not String.IsNullOrEmpty(headerInfo.UnidadeOrganica) Then
            If secondLineBuilder.Length > 0 Then secondLineBuilder.Append(" - ")
            secondLineBuilder.Append(headerInfo.UnidadeOrganica)
        End If
        ' Add the second line if there's any content
        If secondLineBuilder.Length > 0 Then
            lines.Add(secondLineBuilder.ToString())
        End If
        ' Third line: Observações and NUIPC
        Dim thirdLineBuilder = New StringBuilder()
        If headerInfo.DisplayObservacoes AndAlso Not String.IsNullOrEmpty(headerInfo.Observacoes) Then
            thirdLineBuilder.Append(headerInfo.Observacoes)
        End If
        If headerInfo.DisplayNuipcText AndAlso Not String.IsNullOrEmpty(headerInfo.ResultDetails1) Then
            If thirdLineBuilder.Length > 0 Then thirdLineBuilder.Append(" - ")
            thirdLineBuilder.Append("NUIPC: " + headerInfo.ResultDetails1.ToUpper())
        End If
        ' Add Referência if available
        If headerInfo.DisplayReferencia AndAlso Not String.IsNullOrEmpty(headerInfo.HeaderText) Then
            If thirdLineBuilder.Length > 0 Then thirdLineBuilder.Append(" - ")
            thirdLineBuilder.Append("Referência: " + headerInfo.HeaderText)
        End If
        ' Add the third line if there's any content
        If thirdLineBuilder.Length > 0 Then
            lines.Add(thirdLineBuilder.ToString())
        End If
        ' AppendLine has already ended the title and the unit line with a line break. Setting the
        ' cell text therefore yields one Word paragraph per line, which FormatHeaderText relies
        ' on.
        headerBuilder.Append(String.Join(vbCrLf, lines))
        cellRange.Text = headerBuilder.ToString()
        ' The title block is one paragraph, or two when the unit line was written. Passing the
        ' wrong count would format an info line in bold or the unit line as plain text.
        FormatHeaderText(cellRange, If(unitBuilder.Length > 0, 2, 1))
        ' Adjust cell padding
        headerTable.Cell(1, 1).TopPadding = 2
        ' Padding is in points and applies to the single cell.
        headerTable.Cell(1, 1).BottomPadding = 2
        headerTable.Cell(1, 1).LeftPadding = 4
        headerTable.Cell(1, 1).RightPadding = 4
        ' Fixed behaviour keeps the width set above instead of letting Word resize the table to
        ' its contents.
        headerTable.AutoFitBehavior(Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitFixed)
        ' Word always keeps a paragraph after a table. This targets the last paragraph of the
        ' header so it adds no extra gap below the box.
        headerFooter.Range.Paragraphs(headerFooter.Range.Paragraphs.Count).SpaceAfter = 0 ' Remove qualquer espaçamento extra após o último parágrafo
    End Sub
    ''' <summary>
    ''' Paragraphs 1 to titleLines are set as centred bold Tahoma 10. The rest are set as
    ''' left-aligned, plain black Tahoma 10 with 6 points after each. For example, with titleLines =
    ''' 2 and three info lines, paragraphs 3 to 5 get the plain style.
    ''' </summary>
    Private Shared Sub FormatHeaderText(cellRange As Microsoft.Office.Interop.Word.Range, titleLines As Integer)
        ' The first titleLines paragraphs are the title and, when shown, the unit line.
        For i As Integer = 1 To titleLines  ' Format only the title paragraphs
            With cellRange.Paragraphs(i).Range.Font
                .Name = "Tahoma"
                .Size = 10
                .Bold = True
            End With
            cellRange.Paragraphs(i).Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
        Next
        ' The 22-point gap after the last title paragraph separates the title block from the info
        ' lines.
        cellRange.Paragraphs(titleLines).SpaceAfter = 22 ' Add extra space between the title lines and the rest
        ' If no info lines were produced, the start is past the paragraph count and this loop does
        ' nothing.
        For i As Integer = titleLines + 1 To cellRange.Paragraphs.Count
            With cellRange.Paragraphs(i).Range.Font
                .Name = "Tahoma"
                .Size = 10
                .Bold = False
                .Italic = False
                .Color = Microsoft.Office.Interop.Word.WdColor.wdColorBlack
            End With
            cellRange.Paragraphs(i).Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphLeft
            cellRange.Paragraphs(i).SpaceBefore = 0
            cellRange.Paragraphs(i).SpaceAfter = 6
        Next
        ' Adjust line spacing and padding for improved header height
        cellRange.ParagraphFormat.LineSpacingRule = Microsoft.Office.Interop.Word.WdLineSpacing.wdLineSpaceSingle
    End Sub
    Private Shared Function GetWordProcess(wordApp As Microsoft.Office.Interop.Word.Application) As Process
        Try
            Return Nothing
        Catch ex As Exception
            AppLogger.[Error]($"Failed to get Word process: {ex.Message}")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Tears down Word in a fixed order: close the document without saving, then quit the
    ''' application, then kill the process if one is known. Failures are logged rather than thrown,
    ''' so an exception already on its way from ConvertEmailToPDF is not replaced. The parameters
    ''' are ByRef so the caller's variables are cleared.
    ''' </summary>
    Private Shared Sub CleanupWordObjects(ByRef doc As Microsoft.Office.Interop.Word.Document, ByRef wordApp As Microsoft.Office.Interop.Word.Application, ByRef wordProcess As Process)
        ' Closing the document with retries
        If doc IsNot Nothing Then
            ' At most three attempts, with a one-second pause only between attempts, so this waits
            ' up to two seconds in total.
            For i As Integer = 1 To 3
                Try
                    doc.Close(Microsoft.Office.Interop.Word.WdSaveOptions.wdDoNotSaveChanges)
                    Exit For
                Catch ex As Exception
                    AppLogger.[Error]($"Attempt {i} to close document failed: {ex.Message}")
                    If i = 3 Then
                        AppLogger.[Error]("Failed to close document after max retries.")
                    Else
                        Threading.Thread.Sleep(1000)
                    End If
                End Try
            Next
            ' Released whether or not Close succeeded, and only after the document is closed.
            ' Setting it to Nothing also clears the caller's variable.
            ConverterExcel.SafeReleaseComObject(doc)
            doc = Nothing
        End If
        ' Quitting the Word application with retries
        If wordApp IsNot Nothing Then
            ' Quit is attempted only after the document is closed, using the same three-attempt
            ' pattern.
            For i As Integer = 1 To 3
                Try
                    wordApp.Quit()
                    Exit For
                Catch ex As Exception
                    AppLogger.[Error]($"Attempt {i} to quit Word application failed: {ex.Message}")
                    If i = 3 Then
                        AppLogger.[Error]("Failed to quit Word application after max retries.")
                    Else
                        Threading.Thread.Sleep(1000)
                    End If
                End Try
            Next
            ConverterExcel.SafeReleaseComObject(wordApp)
            wordApp = Nothing
        End If
        ' Forcefully terminating the Word process if it's still running
        If wordProcess IsNot Nothing AndAlso Not wordProcess.HasExited Then
            Try
                ' Only reached for a process that has not exited. A failed kill is logged and
                ' cleanup carries on.
                wordProcess.Kill()
                AppLogger.Info("Word process forcefully terminated.")
            Catch ex As Exception
                AppLogger.[Error]($"Failed to forcefully terminate Word process: {ex.Message}")
            End Try
        End If
        ' Force garbage collection
        GC.Collect()
        ' Collecting and then waiting for finalizers lets unreferenced COM wrappers be finalized
        ' before this method returns.
        GC.WaitForPendingFinalizers()
    End Sub
End Class
