' Stand-in for iText 7 (kernel: documents, pages, outlines, text extraction): hands the PDF work
' to PDFsharp and the text reading to PdfPig.
Imports PS = PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace iText.Kernel.Exceptions
    Public Class PdfException
        Inherits Exception
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class BadPasswordException
        Inherits PdfException
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class
End Namespace

Namespace iText.IO.Exceptions
    Public Class IOException
        Inherits Exception
        Public Sub New(message As String, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class
End Namespace

Namespace iText.Kernel.Geom
    Public Class Rectangle
        Private ReadOnly _x, _y, _w, _h As Single
        Public Sub New(x As Single, y As Single, width As Single, height As Single)
            _x = x : _y = y : _w = width : _h = height
        End Sub
        Public Function GetX() As Single
            Return _x
        End Function
        Public Function GetY() As Single
            Return _y
        End Function
        Public Function GetWidth() As Single
            Return _w
        End Function
        Public Function GetHeight() As Single
            Return _h
        End Function
    End Class

    Public Class PageSize
        Inherits Rectangle
        Public Shared ReadOnly A4 As New PageSize(595, 842)
        Public Sub New(width As Single, height As Single)
            MyBase.New(0, 0, width, height)
        End Sub
        Public Function Rotate() As PageSize
            Return New PageSize(GetHeight(), GetWidth())
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf
    Public Class PdfReader
        Implements IDisposable
        Friend ReadOnly Path As String
        Private ReadOnly _scratch As Boolean
        ''' <summary>
        ''' Only the path is kept, and the file is not opened until a PdfDocument is built on it, so
        ''' a missing file fails there; iText's constructor opens the file and throws at once.
        ''' </summary>
        Public Sub New(filename As String)
            Path = filename
        End Sub
        ' The stream is kept in a scratch file, removed at Close.
        Public Sub New(source As Stream)
            Path = System.IO.Path.GetTempFileName()
            _scratch = True
            Using f = File.Create(Path)
                source.CopyTo(f)
            End Using
        End Sub
        Public Sub Close() Implements IDisposable.Dispose
            If _scratch Then File.Delete(Path)
        End Sub
    End Class

    ''' <summary>One content stream of a page; operators are added at its end.</summary>
    Public Class PdfStream
        Private ReadOnly _content As PS.Advanced.PdfContent
        Friend Sub New(content As PS.Advanced.PdfContent)
            _content = content
        End Sub
        Friend Sub Write(operators As String)
            Dim bytes = Text.Encoding.ASCII.GetBytes(operators & vbLf)
            If _content.Stream Is Nothing Then _content.CreateStream(bytes) Else _content.Stream.Value = _content.Stream.Value.Concat(bytes).ToArray()
        End Sub
    End Class

    Public Class PdfResources
    End Class

    Public Class PdfWriter
        Implements IDisposable
        Friend ReadOnly Path As String
        Friend ReadOnly Target As Stream
        Public Sub New(filename As String)
            Path = filename
        End Sub
        Public Sub New(os As Stream)
            Target = os
        End Sub
        ''' <summary>
        ''' Empty in this stub: the output is saved only by PdfDocument.Close, whereas closing an
        ''' iText writer closes its output stream.
        ''' </summary>
        Public Sub Close() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PdfDocument
        Implements IDisposable
        Friend Doc As PS.PdfDocument
        Private ReadOnly _reader As PdfReader
        Private ReadOnly _writer As PdfWriter
        Private _textDoc As UglyToad.PdfPig.PdfDocument
        Friend OwnerRestricted As Boolean
        Friend DefaultPageSize As Global.iText.Kernel.Geom.PageSize = Global.iText.Kernel.Geom.PageSize.A4

        Public Sub New(reader As PdfReader)
            _reader = reader
            Doc = Open(reader.Path, PdfDocumentOpenMode.Import)
            Try
                OwnerRestricted = TextDoc.IsEncrypted
            Catch ex As Exception
                ' PdfPig could not read it; PDFsharp did, which is enough to copy pages.
            End Try
        End Sub

        Public Sub New(writer As PdfWriter)
            _writer = writer
            Doc = New PS.PdfDocument()
        End Sub

        Public Sub New(reader As PdfReader, writer As PdfWriter)
            _reader = reader
            _writer = writer
            Doc = Open(reader.Path, PdfDocumentOpenMode.Modify)
        End Sub

        ' Opens without a password, as iText does: a needed password throws BadPasswordException. An
        ' encrypted file that opens without one may be read but not copied or changed.
        Private Function Open(path As String, mode As PdfDocumentOpenMode) As PS.PdfDocument
            Dim asked As Boolean = False
            Try
                Dim d = PdfSharp.Pdf.IO.PdfReader.Open(path, mode, Sub(args)
                                                                     asked = True
                                                                     args.Abort = True
                                                                 End Sub, Nothing)
                If asked OrElse d Is Nothing Then Throw New Global.iText.Kernel.Exceptions.BadPasswordException("Bad user password. Password is not provided or wrong password provided.")
                Return d
            Catch ex As Global.iText.Kernel.Exceptions.BadPasswordException
                Throw
            Catch ex As System.IO.IOException
                Throw
            Catch ex As Exception
                If asked Then Throw New Global.iText.Kernel.Exceptions.BadPasswordException("Bad user password. Password is not provided or wrong password provided.", ex)
                Throw New Global.iText.IO.Exceptions.IOException("Error reading PDF: " & ex.Message, ex)
            End Try
        End Function

        Friend ReadOnly Property TextDoc As UglyToad.PdfPig.PdfDocument
            Get
                If _textDoc Is Nothing Then _textDoc = UglyToad.PdfPig.PdfDocument.Open(_reader.Path)
                Return _textDoc
            End Get
        End Property

        Public Function GetNumberOfPages() As Integer
            Return Doc.PageCount
        End Function

        Public Function GetPage(pageNum As Integer) As PdfPage
            Return New PdfPage(Me, Doc.Pages(pageNum - 1))
        End Function

        Public Function GetFirstPage() As PdfPage
            Return GetPage(1)
        End Function

        Public Function AddNewPage() As PdfPage
            Return AddNewPage(DefaultPageSize)
        End Function

        Public Function AddNewPage(pageSize As Global.iText.Kernel.Geom.PageSize) As PdfPage
            Dim p = Doc.AddPage()
            p.Width = PdfSharp.Drawing.XUnitPt.FromPoint(pageSize.GetWidth())
            p.Height = PdfSharp.Drawing.XUnitPt.FromPoint(pageSize.GetHeight())
            Return New PdfPage(Me, p)
        End Function

        ' A page from CopyTo is already at the end of this document (PDFsharp imports by appending).
        Public Function AddPage(page As PdfPage) As PdfPage
            ' A page owned by another document is imported here, whereas iText throws when a page
            ' of another document is added without being copied first.
            If page.Owner IsNot Me Then page.Page = Doc.Pages.Add(page.Page)
            Return page
        End Function

        ''' <summary>
        ''' updateOutlines is ignored, and the wrapper always reads PDFsharp's live outline
        ''' collection; iText rereads the outline tree from the catalog only when it is true.
        ''' </summary>
        Public Function GetOutlines(updateOutlines As Boolean) As PdfOutline
            Return New PdfOutline(Doc.Outlines)
        End Function

        Private _closed As Boolean
        Public Sub Close() Implements IDisposable.Dispose
            If _closed Then Return
            _closed = True
            If _textDoc IsNot Nothing Then _textDoc.Dispose()
            If _writer IsNot Nothing Then
                ' Like iText, a document closed without pages gets one blank page.
                If Doc.PageCount = 0 Then AddNewPage()
                If _writer.Target IsNot Nothing Then Doc.Save(_writer.Target, True) Else Doc.Save(_writer.Path)
            End If
            Doc.Dispose()
        End Sub
    End Class

    Public Class PdfPage
        Friend ReadOnly Owner As PdfDocument
        Friend Page As PS.PdfPage
        Friend Sub New(owner As PdfDocument, page As PS.PdfPage)
            Me.Owner = owner
            Me.Page = page
        End Sub

        Friend ReadOnly Property Number As Integer
            Get
                Return Array.IndexOf(Owner.Doc.Pages.Cast(Of PS.PdfPage).ToArray(), Page) + 1
            End Get
        End Property

        Public Function GetPageSize() As Global.iText.Kernel.Geom.Rectangle
            Dim b = Page.MediaBox
            Return New Global.iText.Kernel.Geom.Rectangle(CSng(b.X1), CSng(b.Y1), CSng(b.Width), CSng(b.Height))
        End Function

        Public Function NewContentStreamBefore() As PdfStream
            Return New PdfStream(Page.Contents.PrependContent())
        End Function
        Public Function NewContentStreamAfter() As PdfStream
            Return New PdfStream(Page.Contents.AppendContent())
        End Function
        Public Function GetResources() As PdfResources
            ' Returns an empty object that holds none of the page's resources, unlike iText, which
            ' returns the page's resource dictionary.
            Return New PdfResources()
        End Function

        Public Function CopyTo(toDocument As PdfDocument) As PdfPage
            If Owner.OwnerRestricted Then Throw New Global.iText.Kernel.Exceptions.BadPasswordException("PdfReader is not opened with owner password")
            Return New PdfPage(toDocument, toDocument.Doc.Pages.Add(Page))
        End Function
    End Class

    Public Class PdfOutline
        Private ReadOnly _children As PS.PdfOutlineCollection
        Private ReadOnly _item As PS.PdfOutline
        Friend Sub New(children As PS.PdfOutlineCollection, Optional item As PS.PdfOutline = Nothing)
            _children = children
            _item = item
        End Sub

        Public Function AddOutline(title As String) As PdfOutline
            Dim o As New PS.PdfOutline() With {.Title = title}
            _children.Add(o)
            Return New PdfOutline(o.Outlines, o)
        End Function

        Public Sub AddDestination(destination As Global.iText.Kernel.Pdf.Navigation.PdfExplicitDestination)
            _item.DestinationPage = destination.Page.Page
            _item.PageDestinationType = PS.PdfPageDestinationType.Fit
        End Sub
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Navigation
    Public Class PdfExplicitDestination
        Friend Page As Global.iText.Kernel.Pdf.PdfPage
        Public Shared Function CreateFit(page As Global.iText.Kernel.Pdf.PdfPage) As PdfExplicitDestination
            Return New PdfExplicitDestination With {.Page = page}
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas
    Public Class PdfCanvas
        Friend ReadOnly Page As Global.iText.Kernel.Pdf.PdfPage
        Private _stream As Global.iText.Kernel.Pdf.PdfStream
        Public Sub New(page As Global.iText.Kernel.Pdf.PdfPage)
            Me.Page = page
        End Sub
        Public Sub New(contentStream As Global.iText.Kernel.Pdf.PdfStream, resources As Global.iText.Kernel.Pdf.PdfResources, document As Global.iText.Kernel.Pdf.PdfDocument)
            ' resources and document are ignored and Page stays Nothing, whereas iText registers
            ' fonts and images in the given resources.
            _stream = contentStream
        End Sub

        ' As in iText, a canvas made on a page writes after the content already there.
        Private Function Write(operators As String) As PdfCanvas
            If _stream Is Nothing Then _stream = Page.NewContentStreamAfter()
            _stream.Write(operators)
            Return Me
        End Function

        Public Function SaveState() As PdfCanvas
            Return Write("q")
        End Function

        Public Function RestoreState() As PdfCanvas
            Return Write("Q")
        End Function

        Public Function ConcatMatrix(a As Double, b As Double, c As Double, d As Double, e As Double, f As Double) As PdfCanvas
            Return Write(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2} {3} {4} {5} cm", a, b, c, d, e, f))
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser.Listener
    Public Interface ITextExtractionStrategy
        Function GetResultantText() As String
    End Interface

    Friend Interface IPageText
        Sub Take(page As UglyToad.PdfPig.Content.Page)
    End Interface

    ' Text in the order the content stream draws it.
    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy, IPageText
        Private ReadOnly _text As New Text.StringBuilder()
        Friend Sub Take(page As UglyToad.PdfPig.Content.Page) Implements IPageText.Take
            _text.Append(UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor.ContentOrderTextExtractor.GetText(page))
        End Sub
        Public Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
            Return _text.ToString()
        End Function
    End Class

    ' Text by position: lines top to bottom, words left to right.
    Public Class LocationTextExtractionStrategy
        Implements ITextExtractionStrategy, IPageText
        Private ReadOnly _text As New Text.StringBuilder()
        Friend Sub Take(page As UglyToad.PdfPig.Content.Page) Implements IPageText.Take
            ' Words whose bottoms round to the same 2-point step form one line, and words are
            ' joined by single spaces. For example, bottoms 700.4 and 701.3 give keys 350 and 351
            ' and so two lines. iText instead orders chunks by baseline and inserts spaces from
            ' the gaps between them, so spacing and line breaks can differ.
            Dim lines = page.GetWords().GroupBy(Function(w) Math.Round(w.BoundingBox.Bottom / 2)).OrderByDescending(Function(g) g.Key)
            For Each line In lines
                If _text.Length > 0 Then _text.Append(vbLf)
                _text.Append(String.Join(" ", line.OrderBy(Function(w) w.BoundingBox.Left).Select(Function(w) w.Text)))
            Next
        End Sub
        Public Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
            Return _text.ToString()
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Pdf.Canvas.Parser
    Public Class PdfCanvasProcessor
        Private ReadOnly _listener As Listener.IPageText
        Public Sub New(eventListener As Listener.ITextExtractionStrategy)
            ' Any strategy other than the two in this stub fails here with InvalidCastException,
            ' while iText accepts any event listener.
            _listener = DirectCast(eventListener, Listener.IPageText)
        End Sub

        Public Sub ProcessPageContent(page As Global.iText.Kernel.Pdf.PdfPage)
            _listener.Take(page.Owner.TextDoc.GetPage(page.Number))
        End Sub
    End Class

    Public NotInheritable Class PdfTextExtractor
        Public Shared Function GetTextFromPage(page As Global.iText.Kernel.Pdf.PdfPage, strategy As Listener.ITextExtractionStrategy) As String
            Call New PdfCanvasProcessor(strategy).ProcessPageContent(page)
            Return strategy.GetResultantText()
        End Function
    End Class
End Namespace
