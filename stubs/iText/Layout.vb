' Stand-in for iText 7 layout (Document, Canvas, Paragraph, Table, Cell, Image): lays out lines,
' table rows and images itself and draws them with PDFsharp's XGraphics.
Imports PdfSharp.Drawing
Imports iText.Kernel.Geom
Imports iText.Layout.Element
Imports iText.Layout.Properties

Namespace iText.Layout.Properties
    Public Enum TextAlignment
        LEFT
        CENTER
        RIGHT
        JUSTIFIED
    End Enum

    Public Enum VerticalAlignment
        TOP
        MIDDLE
        BOTTOM
    End Enum

    Public Class UnitValue
        Friend Value As Single
        Public Shared Function CreatePercentArray(columnsNumber As Integer) As UnitValue()
            Return Enumerable.Range(0, columnsNumber).Select(Function(i) New UnitValue With {.Value = 100.0F / columnsNumber}).ToArray()
        End Function
    End Class
End Namespace

Namespace iText.IO.Image
    Public Class ImageData
        Friend Bytes As Byte()
    End Class

    Public NotInheritable Class ImageDataFactory
        Public Shared Function Create(filename As String) As ImageData
            ' PDFsharp reads only some PNG kinds (not 8-bit grey, as scanners write): every image is
            ' redrawn as a 32-bit bitmap and handed on as PNG.
            Dim png As New MemoryStream()
            Using source As New System.Drawing.Bitmap(filename), bmp As New System.Drawing.Bitmap(source.Width, source.Height)
                Using g = System.Drawing.Graphics.FromImage(bmp)
                    g.DrawImage(source, 0, 0, source.Width, source.Height)
                End Using
                bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png)
            End Using
            Return New ImageData With {.Bytes = png.ToArray()}
        End Function
    End Class
End Namespace

Namespace iText.Layout.Element
    Public Class Text
        Friend ReadOnly Value As String
        Public Sub New(text As String)
            Value = text
        End Sub
    End Class

    Public Class Paragraph
        Private ReadOnly _text As New System.Text.StringBuilder()
        Private _font As Global.iText.Kernel.Font.PdfFont
        Private _size As Single = 12, _leading As Single = 1.35, _opacity As Single = 1
        Private _color As Global.iText.Kernel.Colors.Color = Global.iText.Kernel.Colors.ColorConstants.BLACK
        Private _align As TextAlignment = TextAlignment.LEFT
        Private _marginTop As Single = 4, _marginBottom As Single = 4, _padTop As Single, _padBottom As Single

        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Add(text)
        End Sub
        Public Sub New(text As Text)
            Add(text)
        End Sub

        Public Function Add(text As String) As Paragraph
            _text.Append(text)
            Return Me
        End Function
        Public Function Add(text As Text) As Paragraph
            Return Add(text.Value)
        End Function
        Public Function SetFont(font As Global.iText.Kernel.Font.PdfFont) As Paragraph
            _font = font
            Return Me
        End Function
        Public Function SetFontSize(fontSize As Single) As Paragraph
            _size = fontSize
            Return Me
        End Function
        Public Function SetFontColor(fontColor As Global.iText.Kernel.Colors.Color) As Paragraph
            _color = fontColor
            Return Me
        End Function
        Public Function SetOpacity(opacity As Single) As Paragraph
            _opacity = opacity
            Return Me
        End Function
        Public Function SetTextAlignment(alignment As TextAlignment) As Paragraph
            _align = alignment
            Return Me
        End Function
        Public Function SetMultipliedLeading(leading As Single) As Paragraph
            _leading = leading
            Return Me
        End Function
        Public Function SetMargin(margin As Single) As Paragraph
            _marginTop = margin : _marginBottom = margin
            Return Me
        End Function
        Public Function SetPaddingTop(padding As Single) As Paragraph
            _padTop = padding
            Return Me
        End Function
        Public Function SetPaddingBottom(padding As Single) As Paragraph
            _padBottom = padding
            Return Me
        End Function

        Private ReadOnly Property XFont As XFont
            Get
                Return If(_font, Global.iText.Kernel.Font.PdfFontFactory.CreateFont("Helvetica")).ToXFont(_size)
            End Get
        End Property

        ' Breaks the text into lines at spaces and line breaks so that each fits the width.
        Friend Function Lines(width As Double) As List(Of String)
            Dim f = XFont, result As New List(Of String)
            For Each raw In _text.ToString().Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
                Dim line = ""
                For Each word In raw.Split(" "c)
                    Dim trial = If(line = "", word, line & " " & word)
                    If line <> "" AndAlso Global.iText.Kernel.Font.PdfFont.Measure(trial, f) > width Then
                        result.Add(line)
                        line = word
                    Else
                        line = trial
                    End If
                Next
                result.Add(line)
            Next
            Return result
        End Function

        Friend Function Height(width As Double) As Double
            Return _marginTop + _padTop + Lines(width).Count * _size * _leading + _padBottom + _marginBottom
        End Function

        ' Draws the paragraph in a box whose top-left corner is (x, top) in XGraphics coordinates.
        Friend Function Draw(g As XGraphics, x As Double, top As Double, width As Double) As Double
            DrawLines(g, Lines(width), x, top + _marginTop + _padTop, width)
            Return Height(width)
        End Function

        Friend Sub DrawLines(g As XGraphics, lines As List(Of String), x As Double, top As Double, width As Double)
            Dim f = XFont, lineHeight = _size * _leading
            Dim brush As New XSolidBrush(XColor.FromArgb(CInt(_opacity * 255), _color.Value))
            For Each line In lines
                Dim w = Global.iText.Kernel.Font.PdfFont.Measure(line, f)
                ' JUSTIFIED is drawn as LEFT because only CENTER and RIGHT move the line, whereas
                ' iText spreads justified lines across the full width.
                Dim lx = If(_align = TextAlignment.CENTER, x + (width - w) / 2, If(_align = TextAlignment.RIGHT, x + width - w, x))
                g.DrawString(line, f, brush, lx, top + (lineHeight - _size) / 2 + 0.8 * _size)
                top += lineHeight
            Next
        End Sub

        ' Used by ShowTextAligned: the lines, their widest width and total height, without wrapping.
        Friend Function Block(ByRef width As Double, ByRef height As Double) As List(Of String)
            Dim result = Lines(Double.MaxValue), f = XFont
            width = result.Max(Function(l) Global.iText.Kernel.Font.PdfFont.Measure(l, f))
            height = result.Count * _size * _leading
            Return result
        End Function
    End Class

    Public Class Cell
        Private Const Padding As Double = 2
        Friend ReadOnly Content As New List(Of Paragraph)
        Private _background As Global.iText.Kernel.Colors.Color

        Public Function Add(element As Paragraph) As Cell
            Content.Add(element)
            Return Me
        End Function
        Public Function SetBackgroundColor(backgroundColor As Global.iText.Kernel.Colors.Color) As Cell
            _background = backgroundColor
            Return Me
        End Function

        Friend Function Height(width As Double) As Double
            Return 2 * Padding + Content.Sum(Function(p) p.Height(width - 2 * Padding))
        End Function

        Friend Sub Draw(g As XGraphics, x As Double, top As Double, width As Double, height As Double)
            If _background IsNot Nothing Then g.DrawRectangle(New XSolidBrush(_background.Value), x, top, width, height)
            g.DrawRectangle(New XPen(XColors.Black, 0.5), x, top, width, height)
            top += Padding
            For Each p In Content
                top += p.Draw(g, x + Padding, top, width - 2 * Padding)
            Next
        End Sub
    End Class

    Public Class Table
        Friend ReadOnly Widths As UnitValue()
        Friend ReadOnly HeaderCells As New List(Of Cell), Cells As New List(Of Cell)

        Public Sub New(columnWidths As UnitValue())
            Widths = columnWidths
        End Sub
        Public Sub New(numColumns As Integer)
            Me.New(UnitValue.CreatePercentArray(numColumns))
        End Sub

        ' The table always takes the full width between the margins, columns by percentage.
        Public Function UseAllAvailableWidth() As Table
            Return Me
        End Function
        Public Function SetFixedLayout() As Table
            Return Me
        End Function
        Public Function AddHeaderCell(headerCell As Cell) As Table
            HeaderCells.Add(headerCell)
            Return Me
        End Function
        Public Function AddCell(cell As Cell) As Table
            Cells.Add(cell)
            Return Me
        End Function

        Friend Shared Function Rows(cells As List(Of Cell), columns As Integer) As List(Of List(Of Cell))
            Return Enumerable.Range(0, (cells.Count + columns - 1) \ columns).Select(Function(r) cells.Skip(r * columns).Take(columns).ToList()).ToList()
        End Function
    End Class

    Public Class Image
        Friend ReadOnly Data As Global.iText.IO.Image.ImageData
        Friend Width, Height As Single
        Public Sub New(img As Global.iText.IO.Image.ImageData)
            Data = img
        End Sub
        Public Function SetWidth(width As Single) As Image
            Me.Width = width
            Return Me
        End Function
        Public Function SetHeight(height As Single) As Image
            Me.Height = height
            Return Me
        End Function
    End Class
End Namespace

Namespace iText.Layout
    ' Adds elements one under the other from the top margin, onto the document's pages in order,
    ' adding pages as needed; each Add is drawn at once.
    Public Class Document
        Implements IDisposable
        Private ReadOnly _pdf As Global.iText.Kernel.Pdf.PdfDocument
        Private ReadOnly _size As PageSize
        Private _top As Single = 36, _right As Single = 36, _bottom As Single = 36, _left As Single = 36
        Private _page As Integer, _y As Double, _g As XGraphics

        Public Sub New(pdfDoc As Global.iText.Kernel.Pdf.PdfDocument)
            Me.New(pdfDoc, pdfDoc.DefaultPageSize)
        End Sub
        Public Sub New(pdfDoc As Global.iText.Kernel.Pdf.PdfDocument, pageSize As PageSize)
            _pdf = pdfDoc
            _size = pageSize
            _pdf.DefaultPageSize = pageSize
        End Sub

        Public Sub SetMargins(topMargin As Single, rightMargin As Single, bottomMargin As Single, leftMargin As Single)
            _top = topMargin : _right = rightMargin : _bottom = bottomMargin : _left = leftMargin
        End Sub

        Public Function GetPageEffectiveArea(pageSize As PageSize) As Rectangle
            Return New Rectangle(_left, _bottom, pageSize.GetWidth() - _left - _right, pageSize.GetHeight() - _top - _bottom)
        End Function

        Private ReadOnly Property Width As Double
            Get
                Return _size.GetWidth() - _left - _right
            End Get
        End Property

        ' Graphics for the current page, moving to the next page first when height does not fit.
        Private Function Room(height As Double) As XGraphics
            If _page = 0 OrElse (_y + height > _pdf.Doc.Pages(_page - 1).Height.Point - _bottom AndAlso _y > _top) Then
                Flush()
                _page += 1
                If _pdf.GetNumberOfPages() < _page Then _pdf.AddNewPage(_size)
                _y = _top
            End If
            If _g Is Nothing Then _g = XGraphics.FromPdfPage(_pdf.Doc.Pages(_page - 1), XGraphicsPdfPageOptions.Append)
            Return _g
        End Function

        Private Sub Flush()
            If _g IsNot Nothing Then _g.Dispose()
            _g = Nothing
        End Sub

        Public Function Add(element As Paragraph) As Document
            ' A paragraph is never split across pages. One that does not fit the remaining space
            ' moves whole to the next page. One taller than a page runs past the bottom margin,
            ' because Room moves on only while _y is below the top margin. iText splits such a
            ' paragraph instead.
            Dim h = element.Height(Width)
            element.Draw(Room(h), _left, _y, Width)
            _y += h
            Flush()
            Return Me
        End Function

        Public Function Add(element As Image) As Document
            Using img = XImage.FromStream(New MemoryStream(element.Data.Bytes))
                Dim w As Double = If(element.Width > 0, element.Width, img.PointWidth)
                Dim h As Double = If(element.Height > 0, element.Height, img.PointHeight)
                Room(h).DrawImage(img, _left, _y, w, h)
                _y += h
                Flush()
            End Using
            Return Me
        End Function

        ' Rows never split; the header row is repeated at the top of each page the table reaches.
        Public Function Add(element As Table) As Document
            Dim total = element.Widths.Sum(Function(u) u.Value)
            Dim cols = element.Widths.Select(Function(u) Width * u.Value / total).ToArray()
            Dim header = Table.Rows(element.HeaderCells, cols.Length)
            Dim body = Table.Rows(element.Cells, cols.Length)
            If body.Count = 0 Then body.Add(New List(Of Cell))
            Dim headerHeight = header.Sum(Function(r) RowHeight(r, cols))
            Dim pageWithHeader = 0
            For Each row In body
                Dim h = RowHeight(row, cols)
                Dim g = Room(h + If(pageWithHeader = _page, 0, headerHeight))
                If pageWithHeader <> _page Then
                    For Each hr In header
                        DrawRow(g, hr, cols)
                    Next
                    pageWithHeader = _page
                End If
                DrawRow(g, row, cols)
            Next
            Flush()
            Return Me
        End Function

        Private Shared Function RowHeight(row As List(Of Cell), cols As Double()) As Double
            Return If(row.Count = 0, 0, row.Select(Function(c, i) c.Height(cols(i))).Max())
        End Function

        Private Sub DrawRow(g As XGraphics, row As List(Of Cell), cols As Double())
            Dim h = RowHeight(row, cols), x As Double = _left
            For i = 0 To row.Count - 1
                row(i).Draw(g, x, _y, cols(i), h)
                x += cols(i)
            Next
            _y += h
        End Sub

        Public Sub Close() Implements IDisposable.Dispose
            Flush()
            _pdf.Close()
        End Sub
    End Class

    ' Draws on one page inside a given area (iText coordinates, origin at the bottom left).
    Public Class Canvas
        Private ReadOnly _page As Global.iText.Kernel.Pdf.PdfPage
        Private ReadOnly _area As Rectangle
        Private _used As Double, _g As XGraphics

        Public Sub New(pdfCanvas As Global.iText.Kernel.Pdf.Canvas.PdfCanvas, rootArea As Rectangle)
            _page = pdfCanvas.Page
            _area = rootArea
        End Sub

        Private ReadOnly Property G As XGraphics
            Get
                If _g Is Nothing Then _g = XGraphics.FromPdfPage(_page.Page, XGraphicsPdfPageOptions.Append)
                Return _g
            End Get
        End Property

        Private ReadOnly Property PageHeight As Double
            Get
                Return _page.Page.Height.Point
            End Get
        End Property

        Public Function Add(element As Paragraph) As Canvas
            Dim top = PageHeight - (_area.GetY() + _area.GetHeight()) + _used
            _used += element.Draw(G, _area.GetX(), top, _area.GetWidth())
            Return Me
        End Function

        ' (x, y) is the anchor point; the alignments say which side of the text block sits on it.
        Public Function ShowTextAligned(p As Paragraph, x As Single, y As Single, pageNumber As Integer, textAlign As TextAlignment, vertAlign As VerticalAlignment, radAngle As Single) As Canvas
            ' pageNumber and radAngle are ignored, so the text goes on this canvas's own page and
            ' is never rotated; iText rotates the block by radAngle about (x, y).
            Dim w, h As Double
            ' SetTextAlignment overwrites the paragraph's own alignment with textAlign, and that
            ' change stays on the paragraph after this call.
            Dim lines = p.SetTextAlignment(textAlign).Block(w, h)
            Dim left = If(textAlign = TextAlignment.RIGHT, x - w, If(textAlign = TextAlignment.CENTER, x - w / 2, x))
            Dim top = PageHeight - y - If(vertAlign = VerticalAlignment.BOTTOM, h, If(vertAlign = VerticalAlignment.MIDDLE, h / 2, 0))
            p.DrawLines(G, lines, left, top, w)
            Return Me
        End Function

        Public Sub Close()
            If _g IsNot Nothing Then _g.Dispose()
            _g = Nothing
        End Sub
    End Class
End Namespace
