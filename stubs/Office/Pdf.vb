' Part of the Office stand-ins: the PDFsharp page writer that Word, Excel and PowerPoint share; fonts
' come from the iText stand-in's resolver (PDFsharp takes one resolver for the whole program).
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace Microsoft.Office.Interop

    ''' <summary>A PDF being written page by page; Y is the current line's top on the current page.</summary>
    Friend Class PdfOut
        Private ReadOnly _doc As New PdfDocument()
        Friend Gfx As XGraphics
        Friend PageHeight As Double
        Friend Y As Double

        Sub New()
            Global.iText.IO.Font.MachineFontResolver.Install()
        End Sub

        Sub NewPage(width As Double, height As Double)
            Gfx?.Dispose()
            Dim page = _doc.AddPage()
            page.Width = XUnit.FromPoint(width)
            page.Height = XUnit.FromPoint(height)
            Gfx = XGraphics.FromPdfPage(page)
            PageHeight = height
        End Sub

        Shared Function Font(size As Double, Optional bold As Boolean = False, Optional italic As Boolean = False) As XFont
            Return New XFont("DejaVu Sans", Math.Max(size, 1), If(bold, XFontStyleEx.Bold, 0) Or If(italic, XFontStyleEx.Italic, 0))
        End Function

        ''' <summary>The text broken at spaces into lines no wider than width (a longer word stays whole).</summary>
        Function Wrap(text As String, f As XFont, width As Double) As List(Of String)
            Dim lines As New List(Of String)
            Dim line = ""
            For Each w In text.Replace(vbTab, "    ").Split(" "c)
                Dim tryLine = If(line = "", w, line & " " & w)
                If line <> "" AndAlso Gfx.MeasureString(tryLine, f).Width > width Then
                    lines.Add(line)
                    line = w
                Else
                    line = tryLine
                End If
            Next
            lines.Add(line)
            Return lines
        End Function

        ''' <summary>Draws the wrapped text from Y down (no page breaks) and moves Y below it.</summary>
        Sub DrawText(text As String, f As XFont, x As Double, width As Double, Optional centred As Boolean = False)
            For Each line In Wrap(text, f, width)
                DrawLine(line, f, x, width, centred)
            Next
        End Sub

        Sub DrawLine(line As String, f As XFont, x As Double, width As Double, centred As Boolean)
            Gfx.DrawString(line, f, XBrushes.Black, New XRect(x, Y, width, f.GetHeight()), If(centred, XStringFormats.TopCenter, XStringFormats.TopLeft))
            Y += f.GetHeight()
        End Sub

        Sub Save(path As String)
            If _doc.PageCount = 0 Then NewPage(595, 842)
            Gfx.Dispose()
            _doc.Save(path)
        End Sub
    End Class

End Namespace
