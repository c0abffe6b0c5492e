' Stand-in for Microsoft.Office.Interop.Excel: workbooks are ClosedXML workbooks (.xlsx/.xlsm
' opened, .csv/.prn/.txt read as delimited text, new ones saved as .xlsx), and ExportAsFixedFormat
' draws each sheet's cells as a table in a PDF with PDFsharp.
Imports ClosedXML.Excel
Imports Microsoft.Office.Core
Imports PdfSharp.Drawing

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum
    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum
    Public Enum XlDirection
        xlUp = -4162
        xlToLeft = -4159
    End Enum

    Public Class Application
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property AutomationSecurity As MsoAutomationSecurity
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction()

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public Function InchesToPoints(Inches As Double) As Double
            Return Inches * 72
        End Function

        ''' <summary>
        ''' Does nothing in this stub, while Excel's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>.csv/.prn/.txt as delimited text (";", "," or tab), anything else through ClosedXML.</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            ' UpdateLinks and ReadOnly are ignored here, while Excel opens the file read-only when
            ' ReadOnly is True.
            If Not {".csv", ".prn", ".txt"}.Contains(Path.GetExtension(Filename).ToLowerInvariant()) Then Return New Workbook(_app, New XLWorkbook(Filename))
            Dim wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Folha1")
            Dim lines = File.ReadAllLines(Filename)
            Dim sep = If(lines.Any(Function(l) l.Contains(";")), ";"c, If(lines.Any(Function(l) l.Contains(",")), ","c, vbTab(0)))
            For r = 0 To lines.Length - 1
                Dim fields = lines(r).Split(sep)
                For c = 0 To fields.Length - 1
                    Dim v = fields(c).Trim().Trim(""""c)
                    Dim d As Double
                    If Double.TryParse(v, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then ws.Cell(r + 1, c + 1).Value = d Else ws.Cell(r + 1, c + 1).Value = v
                Next
            Next
            Return New Workbook(_app, wb)
        End Function

        Public Function Add() As Workbook
            Dim wb As New XLWorkbook()
            wb.AddWorksheet("Folha1")
            Return New Workbook(_app, wb)
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly XL As XLWorkbook
        Public ReadOnly Property Worksheets As Sheets

        Friend Sub New(app As Application, wb As XLWorkbook)
            XL = wb
            Worksheets = New Sheets(wb.Worksheets.Select(Function(ws) New Worksheet(app, ws)).ToList())
        End Sub

        ''' <summary>
        ''' Only the sheets' cells are drawn, so the headers, footers and header or footer margins
        ''' set in PageSetup never reach the PDF, unlike Excel's export.
        ''' </summary>
        Public Sub ExportAsFixedFormat(Type As XlFixedFormatType, Optional Filename As Object = Nothing)
            Dim pdf As New PdfOut()
            For Each ws As Worksheet In Worksheets
                ws.DrawTo(pdf)
            Next
            pdf.Save(CStr(Filename))
        End Sub

        Public Sub SaveAs(Filename As Object)
            XL.SaveAs(CStr(Filename))
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
            ' SaveChanges is ignored and nothing is saved, while Excel saves the workbook first
            ' when SaveChanges is True.
            XL.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _list As List(Of Worksheet)
        Friend Sub New(list As List(Of Worksheet))
            _list = list
        End Sub
        Default Public ReadOnly Property Item(Index As Integer) As Worksheet
            Get
                ' Only a 1-based number is taken here, while Excel also accepts a sheet name as
                ' the index.
                Return _list(Index - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly XL As IXLWorksheet
        Public ReadOnly Property Application As Application
        Public ReadOnly Property PageSetup As New PageSetup()

        Friend Sub New(app As Application, ws As IXLWorksheet)
            Application = app
            XL = ws
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return XL.Name
            End Get
        End Property

        ''' <summary>The cells holding content; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Return New Range(Me, If(XL.RangeUsed(), XL.Range("A1")))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, XL.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber))
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, Cells.XL, Excel.Range.Kind.Rows)
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, Cells.XL, Excel.Range.Kind.Columns)
            End Get
        End Property

        ''' <summary>The print area (else the used cells) as a grid on pages of the page setup's orientation and
        ''' margins; with Zoom False the columns are shrunk to the page width, else drawn at Zoom percent.</summary>
        Friend Sub DrawTo(pdf As PdfOut)
            Dim ps = PageSetup
            Dim area = If(ps.PrintArea <> "", XL.Range(ps.PrintArea), XL.RangeUsed())
            If area Is Nothing Then Return
            Dim landscape = ps.Orientation = XlPageOrientation.xlLandscape
            Dim pw = If(landscape, 842, 595), ph = If(landscape, 595, 842)
            Dim cols = area.Columns().Where(Function(c) Not c.WorksheetColumn().IsHidden).Select(Function(c) c.ColumnNumber()).ToList()
            Dim widths = cols.Select(Function(c) ColumnPoints(c)).ToList()
            ' A Zoom of False only shrinks the columns to one page width and never fits the
            ' height, so FitToPagesWide and FitToPagesTall have no effect here, while Excel fits
            ' the sheet to those page counts.
            Dim scale = If(TypeOf ps.Zoom Is Boolean, Math.Min(1, (pw - ps.LeftMargin - ps.RightMargin) / widths.Sum()), CDbl(ps.Zoom) / 100)
            Dim plain = PdfOut.Font(9 * scale), bold = PdfOut.Font(9 * scale, True)
            Dim pen As New XPen(XColors.Gray, 0.5)
            pdf.NewPage(pw, ph)
            pdf.Y = ps.TopMargin
            For Each row In area.Rows().Where(Function(r) Not r.WorksheetRow().IsHidden)
                Dim h = XL.Row(row.RowNumber()).Height * scale
                If pdf.Y + h > ph - ps.BottomMargin Then
                    pdf.NewPage(pw, ph)
                    pdf.Y = ps.TopMargin
                End If
                Dim x = ps.LeftMargin
                For i = 0 To cols.Count - 1
                    Dim cell = XL.Cell(row.RowNumber(), cols(i))
                    Dim box As New XRect(x, pdf.Y, widths(i) * scale, h)
                    pdf.Gfx.DrawRectangle(pen, box)
                    pdf.Gfx.Save()
                    pdf.Gfx.IntersectClip(box)
                    pdf.Gfx.DrawString(cell.GetFormattedString(), If(cell.Style.Font.Bold, bold, plain), XBrushes.Black, New XRect(x + 2 * scale, pdf.Y, box.Width - 4 * scale, h), XStringFormats.CenterLeft)
                    pdf.Gfx.Restore()
                    x += box.Width
                Next
                pdf.Y += h
            Next
        End Sub

        ''' <summary>Column width (in characters) as points, as Excel turns it into pixels.</summary>
        Friend Function ColumnPoints(column As Integer) As Double
            Return (XL.Column(column).Width * 7 + 5) * 0.75
        End Function

        ''' <summary>An address ("A1", "$A$1:$C$5") or two corner cells.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            If Cell2 Is Nothing Then Return New Range(Me, XL.Range(CStr(Cell1)))
            Dim a = DirectCast(Cell1, Range).XL.FirstCell(), b = DirectCast(Cell2, Range).XL.LastCell()
            Return New Range(Me, XL.Range(a, b))
        End Function
    End Class

    Public Class Range
        Friend Enum Kind
            Cells
            Rows
            Columns
        End Enum
        Friend ReadOnly XL As IXLRange
        Private ReadOnly _kind As Kind
        Public ReadOnly Property Worksheet As Worksheet

        Friend Sub New(ws As Worksheet, r As IXLRange, Optional kind As Kind = Kind.Cells)
            Worksheet = ws
            XL = r
            _kind = kind
        End Sub

        ''' <summary>Row or column Index of a Rows/Columns range; otherwise the cell at (RowIndex, ColumnIndex).</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Dim i = CInt(RowIndex)
                Select Case _kind
                    Case Kind.Rows : Return New Range(Worksheet, XL.Row(i).AsRange())
                    Case Kind.Columns : Return New Range(Worksheet, XL.Column(i).AsRange())
                    Case Else
                        Dim c = XL.Cell(i, CInt(If(ColumnIndex, 1)))
                        Return New Range(Worksheet, c.AsRange())
                End Select
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Worksheet, XL, Kind.Rows)
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Worksheet, XL, Kind.Columns)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case _kind
                    Case Kind.Rows : Return XL.RowCount()
                    Case Kind.Columns : Return XL.ColumnCount()
                    Case Else : Return XL.RowCount() * XL.ColumnCount()
                End Select
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return XL.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return XL.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        ''' <summary>Throws once the range's cells have been deleted, as Excel does.</summary>
        Public ReadOnly Property Address As String
            Get
                If Not XL.RangeAddress.IsValid Then Throw New InvalidOperationException("As células do intervalo foram eliminadas.")
                Return XL.RangeAddress.ToStringFixed()
            End Get
        End Property

        ''' <summary>Sets every cell of the range (DBNull and Nothing leave it blank).</summary>
        Public WriteOnly Property Value As Object
            Set(value As Object)
                ' Value can only be set in this stub, while Excel's Range.Value can also be read.
                XL.Value = XLCellValue.FromObject(value, Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        ''' <summary>Width in points of the columns.</summary>
        Public ReadOnly Property Width As Double
            Get
                Return XL.Columns().Sum(Function(c) Worksheet.ColumnPoints(c.ColumnNumber()))
            End Get
        End Property
        ''' <summary>Height in points of the rows.</summary>
        Public ReadOnly Property Height As Double
            Get
                Return XL.Rows().Sum(Function(r) r.WorksheetRow().Height)
            End Get
        End Property

        Public ReadOnly Property Font As New Font(Me)
        Public ReadOnly Property Interior As New Interior(Me)

        ''' <summary>The nearest cell with content above (xlUp) or to the left (xlToLeft), else the first row or column.</summary>
        Public Function [End](Direction As XlDirection) As Range
            Dim ws = Worksheet.XL
            If Direction = XlDirection.xlUp Then
                ' Starting from a filled cell inside a block, Excel stops at the top of that
                ' block, while this stub stops at the nearest filled cell above.
                Dim above = ws.Column(Column).CellsUsed().Where(Function(c) c.Address.RowNumber < Row).LastOrDefault()
                Return New Range(Worksheet, ws.Cell(If(above?.Address.RowNumber, 1), Column).AsRange())
            End If
            Dim before = ws.Row(Row).CellsUsed().Where(Function(c) c.Address.ColumnNumber < Column).LastOrDefault()
            Return New Range(Worksheet, ws.Cell(Row, If(before?.Address.ColumnNumber, 1)).AsRange())
        End Function

        ''' <summary>Cells below move up, or for a range taller than wide, cells to the right move left.</summary>
        Public Sub Delete()
            XL.Delete(If(XL.RowCount() > XL.ColumnCount(), XLShiftDeletedCells.ShiftCellsLeft, XLShiftDeletedCells.ShiftCellsUp))
        End Sub

        ''' <summary>Fits the width of each column of the range to its content.</summary>
        Public Sub AutoFit()
            For Each c In XL.Columns()
                c.WorksheetColumn().AdjustToContents()
            Next
        End Sub
    End Class

    Public Class Font
        Private ReadOnly _r As Range
        Friend Sub New(r As Range)
            _r = r
        End Sub
        Public Property Bold As Boolean
            Get
                Return _r.XL.Style.Font.Bold
            End Get
            Set(value As Boolean)
                _r.XL.Style.Font.Bold = value
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly _r As Range
        Friend Sub New(r As Range)
            _r = r
        End Sub
        ''' <summary>An RGB() value: red in the low byte.</summary>
        Public WriteOnly Property Color As Integer
            Set(value As Integer)
                _r.XL.Style.Fill.BackgroundColor = XLColor.FromArgb(value And &HFF, (value >> 8) And &HFF, (value >> 16) And &HFF)
            End Set
        End Property
    End Class

    Public Class WorksheetFunction
        ''' <summary>Number of non-empty cells in the range.</summary>
        Public Function CountA(Arg1 As Object) As Double
            Return DirectCast(Arg1, Range).XL.CellsUsed().Count()
        End Function
    End Class

    Public Class PageSetup
        Public Property PrintArea As String = ""
        Public Property Zoom As Object = 100
        Public Property FitToPagesWide As Object = 1
        Public Property FitToPagesTall As Object = 1
        Public Property Orientation As XlPageOrientation = XlPageOrientation.xlPortrait
        Public Property LeftMargin As Double = 51
        Public Property RightMargin As Double = 51
        Public Property TopMargin As Double = 54
        Public Property BottomMargin As Double = 54
        Public Property HeaderMargin As Double = 21.6
        Public Property FooterMargin As Double = 21.6
        Public Property LeftHeader As String = ""
        Public Property CenterHeader As String = ""
        Public Property RightHeader As String = ""
        Public Property LeftFooter As String = ""
        Public Property CenterFooter As String = ""
        Public Property RightFooter As String = ""
    End Class

End Namespace
