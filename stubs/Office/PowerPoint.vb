' Stand-in for Microsoft.Office.Interop.PowerPoint: Presentations.Open reads a .pptx with
' DocumentFormat.OpenXml, and ExportAsFixedFormat writes each slide's text to a PDF page with
' PDFsharp.
Imports Microsoft.Office.Core
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpFixedFormatType
        ppFixedFormatTypePDF = 2
    End Enum
    Public Enum PpFixedFormatIntent
        ppFixedFormatIntentScreen = 1
    End Enum
    Public Enum PpPrintHandoutOrder
        ppPrintHandoutVerticalFirst = 1
    End Enum
    Public Enum PpPrintOutputType
        ppPrintOutputSlides = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Presentations As New Presentations()
        ''' <summary>
        ''' Quit does nothing here, whereas PowerPoint's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Presentations
        ''' <summary>
        ''' The three flags are ignored, and the file is not read until ExportAsFixedFormat. A
        ''' missing or unreadable file therefore fails at export, not here as it does in PowerPoint.
        ''' </summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse,
                             Optional Untitled As MsoTriState = MsoTriState.msoFalse,
                             Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Return New Presentation(FileName)
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly _path As String
        Friend Sub New(path As String)
            _path = path
        End Sub

        ''' <summary>
        ''' Intent, FrameSlides, HandoutOrder, OutputType and the format type are ignored here; only
        ''' PrintHiddenSlides changes the output.
        ''' </summary>
        Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType,
                                       Optional Intent As PpFixedFormatIntent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
                                       Optional FrameSlides As MsoTriState = MsoTriState.msoFalse,
                                       Optional HandoutOrder As PpPrintHandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
                                       Optional OutputType As PpPrintOutputType = PpPrintOutputType.ppPrintOutputSlides,
                                       Optional PrintHiddenSlides As MsoTriState = MsoTriState.msoFalse)
            Dim pdf As New PdfOut()
            Using pptx = PresentationDocument.Open(_path, False)
                Dim pres = pptx.PresentationPart.Presentation
                Dim sw = pres.SlideSize.Cx.Value / 12700.0, sh = pres.SlideSize.Cy.Value / 12700.0
                For Each id In pres.SlideIdList.Elements(Of P.SlideId)()
                    Dim slide = DirectCast(pptx.PresentationPart.GetPartById(id.RelationshipId), SlidePart).Slide
                    If PrintHiddenSlides = MsoTriState.msoFalse AndAlso slide.Show IsNot Nothing AndAlso Not slide.Show.Value Then Continue For
                    pdf.NewPage(sw, sh)
                    DrawSlide(pdf, slide, sw)
                Next
            End Using
            pdf.Save(Path)
        End Sub

        ''' <summary>Each shape's paragraphs at the shape's place; shapes placed by the layout go one under
        ''' another from the top. Titles are 32 points bold, other text 18, unless the run gives a size.</summary>
        Private Shared Sub DrawSlide(pdf As PdfOut, slide As P.Slide, slideWidth As Double)
            Dim flowY = 36.0
            For Each shape In slide.CommonSlideData.ShapeTree.Descendants().Where(Function(e) TypeOf e Is P.Shape OrElse TypeOf e Is P.GraphicFrame)
                Dim paras = shape.Descendants(Of A.Paragraph)().ToList()
                If paras.Count = 0 Then Continue For
                Dim off = shape.Descendants(Of A.Offset)().FirstOrDefault()
                Dim ext = shape.Descendants(Of A.Extents)().FirstOrDefault()
                Dim x = 36.0, w = slideWidth - 72
                pdf.Y = flowY
                If off IsNot Nothing AndAlso ext IsNot Nothing Then
                    x = off.X.Value / 12700.0
                    pdf.Y = off.Y.Value / 12700.0
                    w = ext.Cx.Value / 12700.0
                End If
                Dim ph = shape.Descendants(Of P.PlaceholderShape)().FirstOrDefault()
                Dim title = ph IsNot Nothing AndAlso ph.Type IsNot Nothing AndAlso (ph.Type.Value = P.PlaceholderValues.Title OrElse ph.Type.Value = P.PlaceholderValues.CenteredTitle)
                For Each para In paras
                    Dim size = para.Descendants(Of A.RunProperties)().Select(Function(rp) rp.FontSize).FirstOrDefault(Function(fs) fs IsNot Nothing)
                    Dim text = String.Concat(para.Descendants(Of A.Text)().Select(Function(t) t.Text))
                    pdf.DrawText(text, PdfOut.Font(If(size IsNot Nothing, size.Value / 100.0, If(title, 32, 18)), title), x, w)
                Next
                If off Is Nothing Then flowY = pdf.Y + 12
            Next
        End Sub

        ''' <summary>
        ''' Close does nothing here; PowerPoint's Close closes the presentation.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

End Namespace
