' Stand-in for Microsoft.Office.Interop.Word: Documents.Open reads the text of the file
' (.docx through DocumentFormat.OpenXml, HTML through HtmlAgilityPack, MIME (.mht/.eml) through
' MimeKit, RTF and plain text directly), pictures and a header table can be added, and
' ExportAsFixedFormat writes the header, the text and the pictures to a PDF with PDFsharp.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports PdfSharp.Drawing
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Microsoft.Office.Interop.Word

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum
    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
    End Enum
    Public Enum WdInlineShapeType
        wdInlineShapePicture = 3
        wdInlineShapeLinkedPicture = 4
    End Enum
    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
        wdHeaderFooterFirstPage = 2
    End Enum
    Public Enum WdLineStyle
        wdLineStyleSingle = 1
    End Enum
    Public Enum WdLineWidth
        wdLineWidth150pt = 12
    End Enum
    Public Enum WdRulerStyle
        wdAdjustNone = 0
    End Enum
    Public Enum WdAutoFitBehavior
        wdAutoFitFixed = 0
    End Enum
    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphCenter = 1
    End Enum
    Public Enum WdColor
        wdColorBlack = 0
    End Enum
    Public Enum WdLineSpacing
        wdLineSpaceSingle = 0
    End Enum

    ''' <summary>Holds Quit, as the interop's _Application does; Application inherits it.</summary>
    Public Class _Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents()

        ''' <summary>
        ''' Quit does nothing here and ignores all three arguments, whereas Word's Quit closes the
        ''' application.
        ''' </summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
        End Sub
    End Class

    Public Class Application
        Inherits _Application
    End Class

    Public Class Documents
        ''' <summary>
        ''' Only FileName is accepted here; Word's Documents.Open has many more optional parameters.
        ''' </summary>
        Public Function Open(FileName As Object) As Document
            Dim doc As New Document()
            DocReader.Read(CStr(FileName), doc.Body)
            Return doc
        End Function

        Public Function Add() As Document
            Return New Document()
        End Function
    End Class

    Public Class Document
        Friend ReadOnly Body As New Story()
        Public ReadOnly Property PageSetup As New PageSetup()
        Public ReadOnly Property Sections As New Sections(Me)
        Public ReadOnly Property Shapes As New Shapes(Body)

        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(Body.Items.OfType(Of InlineShape)().ToList())
            End Get
        End Property

        ''' <summary>
        ''' ExportFormat is ignored, so a PDF is always written. Word's ExportAsFixedFormat also
        ''' takes many more optional parameters.
        ''' </summary>
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            DocWriter.Write(Me, OutputFileName)
        End Sub

        ''' <summary>
        ''' Close does nothing here and ignores SaveChanges; Word's Close closes the document.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    ''' <summary>Sizes in points; A4 with 72-point margins, as a new Word document here.</summary>
    Public Class PageSetup
        Public Property PageWidth As Single = 595.3F
        Public Property PageHeight As Single = 841.9F
        Public Property TopMargin As Single = 72
        Public Property BottomMargin As Single = 72
        Public Property LeftMargin As Single = 72
        Public Property RightMargin As Single = 72
        Public Property Gutter As Single
        Public Property DifferentFirstPageHeaderFooter As Integer
    End Class

    ''' <summary>One section per document.</summary>
    Public Class Sections
        Private ReadOnly _section As Section
        Friend Sub New(doc As Document)
            _section = New Section(doc)
        End Sub
        ''' <summary>
        ''' Every index gives the one section here, whereas Word raises an error for an index above
        ''' Sections.Count.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Integer) As Section
            Get
                Return _section
            End Get
        End Property
    End Class

    Public Class Section
        Private ReadOnly _doc As Document
        Friend ReadOnly HeaderStories As New Dictionary(Of WdHeaderFooterIndex, HeaderFooter)
        Friend Sub New(doc As Document)
            _doc = doc
        End Sub
        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return _doc.PageSetup
            End Get
        End Property
        Public ReadOnly Property Headers(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                If Not HeaderStories.ContainsKey(Index) Then HeaderStories(Index) = New HeaderFooter()
                Return HeaderStories(Index)
            End Get
        End Property
    End Class

    Public Class HeaderFooter
        Friend ReadOnly Content As New Story()
        Public ReadOnly Property Range As Range
            Get
                Return New Range(Content)
            End Get
        End Property
    End Class

    ''' <summary>Text holder (document body, header, table cell): paragraphs, pictures and tables in order.</summary>
    Friend Class Story
        Friend ReadOnly Items As New List(Of Object)

        Friend Sub AddText(text As String)
            For Each line In text.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(ChrW(13))
                Items.Add(New Paragraph(Me, line))
            Next
        End Sub

        ''' <summary>Every paragraph, those inside tables included.</summary>
        Friend Function AllParagraphs() As List(Of Paragraph)
            Dim list As New List(Of Paragraph)
            For Each item In Items
                If TypeOf item Is Paragraph Then list.Add(DirectCast(item, Paragraph))
                If TypeOf item Is Table Then
                    For Each c In DirectCast(item, Table).Cells
                        list.AddRange(c.Content.AllParagraphs())
                    Next
                End If
            Next
            Return list
        End Function
    End Class

    Public Class Range
        Private ReadOnly _story As Story
        Private ReadOnly _para As Paragraph
        Friend Sub New(story As Story, Optional para As Paragraph = Nothing)
            _story = story
            _para = para
        End Sub

        Private Function Paras() As List(Of Paragraph)
            Return If(_para IsNot Nothing, New List(Of Paragraph) From {_para}, _story.AllParagraphs())
        End Function

        Public Property Text As String
            Get
                Return String.Join(vbCr, Paras().Select(Function(p) p.Text))
            End Get
            Set(value As String)
                If _para IsNot Nothing Then
                    _para.Text = value
                Else
                    _story.Items.Clear()
                    _story.AddText(value)
                End If
            End Set
        End Property

        Public Sub Delete()
            If _para IsNot Nothing Then _story.Items.Remove(_para) Else _story.Items.Clear()
        End Sub

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(_story)
            End Get
        End Property

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(Paras())
            End Get
        End Property

        ''' <summary>The paragraph's own font; on a longer range the font of its first paragraph.</summary>
        Public ReadOnly Property Font As Font
            Get
                Dim list = Paras()
                Return If(list.Count > 0, list(0).Font, New Font())
            End Get
        End Property

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                Return New ParagraphFormat(Paras())
            End Get
        End Property

        Friend ReadOnly Property Story As Story
            Get
                Return _story
            End Get
        End Property
    End Class

    ''' <summary>Settings made here go to every paragraph of the range.</summary>
    Public Class ParagraphFormat
        Private ReadOnly _paras As List(Of Paragraph)
        Friend Sub New(paras As List(Of Paragraph))
            _paras = paras
        End Sub
        Public Property SpaceAfter As Single
            Get
                Return If(_paras.Count > 0, _paras(0).SpaceAfter, 0)
            End Get
            Set(value As Single)
                _paras.ForEach(Sub(p) p.SpaceAfter = value)
            End Set
        End Property
        ''' <summary>Only single spacing is drawn.</summary>
        Public Property LineSpacingRule As WdLineSpacing
    End Class

    ''' <summary>A collection counted from 1, as Word's are.</summary>
    Public MustInherit Class OneBasedCollection(Of T)
        Private ReadOnly _list As List(Of T)
        Friend Sub New(list As List(Of T))
            _list = list
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As T
            Get
                Return _list(Index - 1)
            End Get
        End Property
    End Class

    Public Class Paragraphs
        Inherits OneBasedCollection(Of Paragraph)
        Friend Sub New(list As List(Of Paragraph))
            MyBase.New(list)
        End Sub
    End Class

    Public Class Paragraph
        Private ReadOnly _story As Story
        Friend Text As String
        Friend ReadOnly Font As New Font()
        Public Property Alignment As WdParagraphAlignment
        Public Property SpaceBefore As Single
        Public Property SpaceAfter As Single
        Friend Sub New(story As Story, text As String)
            _story = story
            Me.Text = text
        End Sub
        Public ReadOnly Property Range As Range
            Get
                Return New Range(_story, Me)
            End Get
        End Property
    End Class

    Public Class Font
        ''' <summary>
        ''' Name and Color are stored but never used in the PDF, which always draws DejaVu Sans in
        ''' black; Word draws the chosen font and colour.
        ''' </summary>
        Public Property Name As String = "Calibri"
        Public Property Size As Single = 11
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Color As WdColor
    End Class

    Public Class Tables
        Private ReadOnly _story As Story
        Friend Sub New(story As Story)
            _story = story
        End Sub
        ''' <summary>The table takes the place of the range's content.</summary>
        Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer) As Table
            Dim t As New Table(NumRows, NumColumns)
            Range.Story.Items.Clear()
            Range.Story.Items.Add(t)
            Return t
        End Function
    End Class

    Public Class Table
        Friend ReadOnly RowCount As Integer, ColumnCount As Integer
        Friend ReadOnly Cells As New List(Of Cell)
        Public ReadOnly Property Borders As New Borders()
        Public ReadOnly Property Rows As New Rows()
        Public Property PreferredWidth As Single
        Public Property AllowAutoFit As Boolean
        Friend Sub New(rows As Integer, columns As Integer)
            RowCount = rows
            ColumnCount = columns
            For i = 1 To rows * columns
                Cells.Add(New Cell())
            Next
        End Sub
        ''' <summary>
        ''' There is no bounds check. A column above ColumnCount reaches a cell of the next row,
        ''' where Word raises an error for a cell that does not exist.
        ''' </summary>
        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return Cells((Row - 1) * ColumnCount + Column - 1)
        End Function
        ''' <summary>Column widths are fixed here already.</summary>
        Public Sub AutoFitBehavior(Behavior As WdAutoFitBehavior)
        End Sub
    End Class

    Public Class Borders
        Public Property Enable As Integer
        ''' <summary>
        ''' The line style is stored but not drawn. When Enable is nonzero, every cell gets a
        ''' rectangle in a pen of OutsideLineWidth, not only the table's outside edge.
        ''' </summary>
        Public Property OutsideLineStyle As WdLineStyle
        Public Property OutsideLineWidth As WdLineWidth = WdLineWidth.wdLineWidth150pt
    End Class

    Public Class Rows
        Friend LeftIndent As Single
        ''' <summary>
        ''' RulerStyle is ignored here; only the indent is kept, and the whole table is shifted
        ''' right by it.
        ''' </summary>
        Public Sub SetLeftIndent(LeftIndent As Single, RulerStyle As WdRulerStyle)
            Me.LeftIndent = LeftIndent
        End Sub
    End Class

    Public Class Cell
        Friend ReadOnly Content As New Story()
        Public Property TopPadding As Single
        Public Property BottomPadding As Single
        Public Property LeftPadding As Single = 5.4F
        Public Property RightPadding As Single = 5.4F
        Public ReadOnly Property Range As Range
            Get
                Return New Range(Content)
            End Get
        End Property
    End Class

    Public Class Shapes
        Private ReadOnly _story As Story
        Friend Sub New(story As Story)
            _story = story
        End Sub
        ''' <summary>The picture goes at the end of the text, at its own size in points.</summary>
        Public Sub AddPicture(FileName As String)
            _story.Items.Add(InlineShape.FromBytes(File.ReadAllBytes(FileName)))
        End Sub
    End Class

    Public Class InlineShapes
        Inherits OneBasedCollection(Of InlineShape)
        Friend Sub New(list As List(Of InlineShape))
            MyBase.New(list)
        End Sub
    End Class

    Public Class InlineShape
        Friend Image As XImage
        Private _width As Single, _height As Single
        Public ReadOnly Property Type As WdInlineShapeType = WdInlineShapeType.wdInlineShapePicture
        Public Property LockAspectRatio As MsoTriState

        ''' <summary>In points; with the aspect ratio locked, setting one side scales the other.</summary>
        Public Property Width As Single
            Get
                Return _width
            End Get
            Set(value As Single)
                If LockAspectRatio = MsoTriState.msoTrue AndAlso _width > 0 Then _height *= value / _width
                _width = value
            End Set
        End Property
        Public Property Height As Single
            Get
                Return _height
            End Get
            Set(value As Single)
                If LockAspectRatio = MsoTriState.msoTrue AndAlso _height > 0 Then _width *= value / _height
                _height = value
            End Set
        End Property

        ''' <summary>Formats PDFsharp cannot read (GIF, TIFF, ...) are turned into PNG through System.Drawing first.</summary>
        Friend Shared Function FromBytes(data As Byte()) As InlineShape
            Dim img As XImage
            Try
                img = XImage.FromStream(New MemoryStream(data))
            Catch ex As Exception
                Dim png As New MemoryStream()
                Using bmp = System.Drawing.Image.FromStream(New MemoryStream(data))
                    bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png)
                End Using
                png.Position = 0
                img = XImage.FromStream(png)
            End Try
            Return New InlineShape With {.Image = img, ._width = CSng(img.PointWidth), ._height = CSng(img.PointHeight)}
        End Function
    End Class

    ''' <summary>Reads a file into the body: OOXML package, RTF, HTML, MIME message or plain text.</summary>
    Friend Module DocReader
        Sub Read(fileName As String, body As Story)
            Dim head = File.ReadAllBytes(fileName).Take(2).ToArray()
            If head.Length = 2 AndAlso head(0) = &H50 AndAlso head(1) = &H4B Then
                ReadDocx(fileName, body)
                Return
            End If
            If head.Length = 2 AndAlso head(0) = &HD0 AndAlso head(1) = &HCF Then
                ' Binary Word files are refused here, though Word opens them.
                Throw New NotSupportedException("Formato binário do Word não suportado: " & fileName)
            End If
            Dim text = File.ReadAllText(fileName)
            Dim ext = Path.GetExtension(fileName).ToLowerInvariant()
            If text.TrimStart().StartsWith("{\rtf") Then
                body.AddText(RtfText(text))
            ElseIf ext = ".html" OrElse ext = ".htm" Then
                Dim dir = Path.GetDirectoryName(Path.GetFullPath(fileName))
                AddHtml(text, body,
                    Function(src)
                        Dim f = Path.Combine(dir, Uri.UnescapeDataString(src))
                        Return If(File.Exists(f), File.ReadAllBytes(f), Nothing)
                    End Function)
            ElseIf ext = ".mht" OrElse ext = ".mhtml" OrElse ext = ".eml" OrElse text.StartsWith("MIME-Version:", StringComparison.OrdinalIgnoreCase) Then
                ReadMime(fileName, body)
            Else
                body.AddText(text)
            End If
        End Sub

        Private Sub ReadDocx(path As String, body As Story)
            Using wd = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(path, False)
                For Each el In wd.MainDocumentPart.Document.Body.Elements()
                    If TypeOf el Is W.Paragraph Then body.AddText(ParaText(el))
                    If TypeOf el Is W.Table Then
                        For Each row In el.Elements(Of W.TableRow)()
                            body.AddText(String.Join("  |  ", row.Elements(Of W.TableCell)().Select(Function(c) String.Join(" ", c.Elements(Of W.Paragraph)().Select(AddressOf ParaText)))))
                        Next
                    End If
                Next
            End Using
        End Sub

        Private Function ParaText(p As DocumentFormat.OpenXml.OpenXmlElement) As String
            Return String.Concat(p.Descendants().Select(Function(e) If(TypeOf e Is W.Text, DirectCast(e, W.Text).Text, If(TypeOf e Is W.TabChar, vbTab, If(TypeOf e Is W.Break, vbCr, "")))))
        End Function

        ''' <summary>The HTML part (its images found by cid: or location among the other parts), else the text part.</summary>
        Private Sub ReadMime(path As String, body As Story)
            Dim msg = MimeKit.MimeMessage.Load(path)
            If msg.HtmlBody Is Nothing Then
                body.AddText(If(msg.TextBody, ""))
                Return
            End If
            AddHtml(msg.HtmlBody, body,
                Function(src)
                    Dim part = msg.BodyParts.OfType(Of MimeKit.MimePart)().FirstOrDefault(
                        Function(p) (src.StartsWith("cid:") AndAlso p.ContentId = src.Substring(4)) OrElse (p.ContentLocation IsNot Nothing AndAlso p.ContentLocation.ToString() = src))
                    If part Is Nothing Then Return Nothing
                    Dim ms As New MemoryStream()
                    part.Content.DecodeTo(ms)
                    Return ms.ToArray()
                End Function)
        End Sub

        ''' <summary>Block elements and br end paragraphs; img becomes a picture where its source is found.</summary>
        Private Sub AddHtml(html As String, body As Story, findImage As Func(Of String, Byte()))
            Dim doc As New HtmlAgilityPack.HtmlDocument()
            doc.LoadHtml(html)
            Dim line As New StringBuilder()
            Dim flush = Sub()
                            Dim t = Regex.Replace(line.ToString(), "\s+", " ").Trim()
                            If t <> "" Then body.Items.Add(New Paragraph(body, t))
                            line.Clear()
                        End Sub
            Dim walk As Action(Of HtmlAgilityPack.HtmlNode) = Nothing
            walk = Sub(node)
                       For Each n In node.ChildNodes
                           If n.NodeType = HtmlAgilityPack.HtmlNodeType.Text Then line.Append(HtmlAgilityPack.HtmlEntity.DeEntitize(n.InnerText))
                           If n.NodeType <> HtmlAgilityPack.HtmlNodeType.Element OrElse {"script", "style", "head", "title"}.Contains(n.Name) Then Continue For
                           Dim block = Regex.IsMatch(n.Name, "^(p|div|br|tr|li|h[1-6]|table|ul|ol|blockquote|pre|hr|img)$")
                           If block Then flush()
                           If n.Name = "td" OrElse n.Name = "th" Then line.Append(" ")
                           Dim data = If(n.Name = "img", findImage(n.GetAttributeValue("src", "")), Nothing)
                           If data IsNot Nothing Then
                               Try
                                   body.Items.Add(InlineShape.FromBytes(data))
                               Catch ex As Exception
                                   ' A picture in a format nothing here reads is left out.
                               End Try
                           End If
                           walk(n)
                           If block Then flush()
                       Next
                   End Sub
            walk(doc.DocumentNode)
            flush()
        End Sub

        ''' <summary>Text of an RTF document: font, colour, style, picture and "\*" groups are skipped.</summary>
        Function RtfText(rtf As String) As String
            Dim sb As New StringBuilder()
            Dim outer As New Stack(Of Boolean)
            Dim skipping = False
            Dim i = 0
            While i < rtf.Length
                Dim c = rtf(i)
                i += 1
                If c = "{"c Then
                    outer.Push(skipping)
                ElseIf c = "}"c Then
                    If outer.Count > 0 Then skipping = outer.Pop()
                ElseIf c = "\"c AndAlso i < rtf.Length Then
                    Dim m = Regex.Match(rtf.Substring(i, Math.Min(40, rtf.Length - i)), "^([a-z]+)(-?\d+)? ?|^'([0-9a-fA-F]{2})|^.", RegexOptions.Singleline)
                    i += m.Length
                    Dim ctl = m.Groups(1).Value
                    If m.Value = "*" OrElse {"fonttbl", "colortbl", "stylesheet", "info", "pict", "object", "themedata", "colorschememapping", "latentstyles", "datastore", "listtable", "listoverridetable", "rsidtbl", "generator", "xmlnstbl"}.Contains(ctl) Then
                        skipping = True
                    ElseIf skipping Then
                    ElseIf ctl = "par" OrElse ctl = "line" Then
                        sb.Append(vbCr)
                    ElseIf ctl = "tab" Then
                        sb.Append(vbTab)
                    ElseIf ctl = "u" Then
                        sb.Append(ChrW(CInt(m.Groups(2).Value) And &HFFFF))
                        If i < rtf.Length AndAlso rtf(i) = "?"c Then i += 1
                    ElseIf m.Groups(3).Success Then
                        sb.Append(Encoding.GetEncoding(1252).GetString({Convert.ToByte(m.Groups(3).Value, 16)}))
                    ElseIf "\{}".Contains(m.Value) Then
                        sb.Append(m.Value)
                    End If
                ElseIf Not skipping AndAlso c <> vbCr AndAlso c <> vbLf Then
                    sb.Append(c)
                End If
            End While
            Return sb.ToString()
        End Function
    End Module

    ''' <summary>Lays out the document on PageSetup-sized pages: the header on top, then the body.</summary>
    Friend Class DocWriter
        Private ReadOnly _doc As Document
        Private ReadOnly _pdf As New PdfOut()
        Private _pages As Integer

        Private Sub New(doc As Document)
            _doc = doc
        End Sub

        Shared Sub Write(doc As Document, path As String)
            Dim w As New DocWriter(doc)
            w.NewPage()
            w.Draw(doc.Body, w.Left, w.TextWidth, True)
            w._pdf.Save(path)
        End Sub

        Private ReadOnly Property Left As Double
            Get
                Return _doc.PageSetup.LeftMargin + _doc.PageSetup.Gutter
            End Get
        End Property
        Private ReadOnly Property TextWidth As Double
            Get
                Return _doc.PageSetup.PageWidth - Left - _doc.PageSetup.RightMargin
            End Get
        End Property

        ''' <summary>First page: the first-page header when the section asks for one; other pages: the primary header.</summary>
        Private Sub NewPage()
            Dim ps = _doc.PageSetup
            _pdf.NewPage(ps.PageWidth, ps.PageHeight)
            _pages += 1
            Dim which = If(_pages = 1 AndAlso ps.DifferentFirstPageHeaderFooter <> 0, WdHeaderFooterIndex.wdHeaderFooterFirstPage, WdHeaderFooterIndex.wdHeaderFooterPrimary)
            Dim header As HeaderFooter = Nothing
            _pdf.Y = 36
            If _doc.Sections(1).HeaderStories.TryGetValue(which, header) Then Draw(header.Content, Left, TextWidth, False)
            _pdf.Y = Math.Max(ps.TopMargin, _pdf.Y + 12)
        End Sub

        ''' <summary>Draws the story from the current Y; the body (breaks = True) goes on to new pages.</summary>
        Private Sub Draw(story As Story, x As Double, width As Double, breaks As Boolean)
            Dim bottom = _doc.PageSetup.PageHeight - _doc.PageSetup.BottomMargin
            For Each item In story.Items
                If TypeOf item Is Paragraph Then
                    Dim p = DirectCast(item, Paragraph)
                    Dim f = PdfOut.Font(p.Font.Size, p.Font.Bold, p.Font.Italic)
                    _pdf.Y += p.SpaceBefore
                    For Each line In _pdf.Wrap(p.Text, f, width)
                        If breaks AndAlso _pdf.Y + f.GetHeight() > bottom Then NewPage()
                        _pdf.DrawLine(line, f, x, width, p.Alignment = WdParagraphAlignment.wdAlignParagraphCenter)
                    Next
                    _pdf.Y += p.SpaceAfter
                ElseIf TypeOf item Is InlineShape Then
                    Dim s = DirectCast(item, InlineShape)
                    Dim scale = Math.Min(1, Math.Min(width / s.Width, (bottom - _doc.PageSetup.TopMargin) / s.Height))
                    If breaks AndAlso _pdf.Y + s.Height * scale > bottom Then NewPage()
                    _pdf.Gfx.DrawImage(s.Image, x, _pdf.Y, s.Width * scale, s.Height * scale)
                    _pdf.Y += s.Height * scale
                ElseIf TypeOf item Is Table Then
                    ' A table is drawn with page breaks off, so its rows stay on the current page
                    ' even past the bottom margin. Word carries table rows over to the next page.
                    DrawTable(DirectCast(item, Table), x, width)
                End If
            Next
        End Sub

        ''' <summary>Equal columns over the preferred width; each row as tall as its fullest cell.</summary>
        Private Sub DrawTable(t As Table, x As Double, width As Double)
            Dim cw = If(t.PreferredWidth > 0, Math.Min(t.PreferredWidth, width), width) / t.ColumnCount
            Dim pen As New XPen(XColors.Black, CInt(t.Borders.OutsideLineWidth) / 8)
            x += t.Rows.LeftIndent
            For r = 1 To t.RowCount
                Dim top = _pdf.Y, rowBottom = top
                For c = 1 To t.ColumnCount
                    Dim cell = t.Cell(r, c)
                    _pdf.Y = top + cell.TopPadding
                    Draw(cell.Content, x + (c - 1) * cw + cell.LeftPadding, cw - cell.LeftPadding - cell.RightPadding, False)
                    rowBottom = Math.Max(rowBottom, _pdf.Y + cell.BottomPadding)
                Next
                For c = 0 To t.ColumnCount - 1
                    If t.Borders.Enable <> 0 Then _pdf.Gfx.DrawRectangle(pen, x + c * cw, top, cw, rowBottom - top)
                Next
                _pdf.Y = rowBottom
            Next
        End Sub
    End Class

End Namespace
