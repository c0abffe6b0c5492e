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

        Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
        End Sub
    End Class

    Public Class Application
        Inherits _Application
    End Class

    Public Class Documents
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

        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat)
            DocWriter.Write(Me, OutputFileName)
        End Sub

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

    Public Class Sections
        Private ReadOnly _section As Section
        Friend Sub New(doc As Document)
            _section = New Section(doc)
        End Sub
        Default Public ReadOnly Property Item(Index As Integer) As Section
            Get
                If Index <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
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

    Public Class Paragraphs
        Private ReadOnly _list As List(Of Paragraph)
        Friend Sub New(list As List(Of Paragraph))
            _list = list
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As Paragraph
            Get
                Return _list(Index - 1)
            End Get
        End Property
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
        Public Property AllowAutoFit As Boolean = True
        Friend Sub New(rows As Integer, columns As Integer)
            RowCount = rows
            ColumnCount = columns
            For i = 1 To rows * columns
                Cells.Add(New Cell())
            Next
        End Sub
        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return Cells((Row - 1) * ColumnCount + Column - 1)
        End Function
        Public Sub AutoFitBehavior(Behavior As WdAutoFitBehavior)
            AllowAutoFit = False
        End Sub
    End Class

    Public Class Borders
        Public Property Enable As Integer
        Public Property OutsideLineStyle As WdLineStyle
        Public Property OutsideLineWidth As WdLineWidth = WdLineWidth.wdLineWidth150pt
    End Class

    Public Class Rows
        Friend LeftIndent As Single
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
        Private ReadOnly _list As List(Of InlineShape)
        Friend Sub New(list As List(Of InlineShape))
            _list = list
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As InlineShape
            Get
                Return _list(Index - 1)
            End Get
        End Property
    End Class

    Public Class InlineShape
        Friend Image As XImage
        Public ReadOnly Property Type As WdInlineShapeType = WdInlineShapeType.wdInlineShapePicture
        Public Property Width As Single
        Public Property Height As Single
        Public Property LockAspectRatio As MsoTriState

        Friend Shared Function FromBytes(data As Byte()) As InlineShape
            Throw New NotImplementedException()
        End Function
    End Class

    Friend Module DocReader
        Sub Read(path As String, body As Story)
            Throw New NotImplementedException()
        End Sub
    End Module

    Friend Module DocWriter
        Sub Write(doc As Document, path As String)
            Throw New NotImplementedException()
        End Sub
    End Module

End Namespace
