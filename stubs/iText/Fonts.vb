' Stand-in for iText 7 fonts and colours: PDFsharp draws with TrueType fonts found on the machine
' (DejaVu under /usr/share/fonts, Arial/Times/Courier in the Windows font folder); standard PDF
' names such as Helvetica map onto them.
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace iText.IO.Font
    Public Class MachineFontResolver
        Implements IFontResolver

        Private Shared ReadOnly Files As New Dictionary(Of String, String()) From {
            {"sans", {"DejaVuSans.ttf", "arial.ttf"}}, {"sans-bold", {"DejaVuSans-Bold.ttf", "arialbd.ttf"}},
            {"serif", {"DejaVuSerif.ttf", "times.ttf"}}, {"serif-bold", {"DejaVuSerif-Bold.ttf", "timesbd.ttf"}},
            {"mono", {"DejaVuSansMono.ttf", "cour.ttf"}}, {"mono-bold", {"DejaVuSansMono-Bold.ttf", "courbd.ttf"}}}

        Public Shared Sub Install()
            SyncLock Files
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New MachineFontResolver()
            End SyncLock
        End Sub

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim f = familyName.ToLowerInvariant()
            Dim kind = If(f.Contains("cour") OrElse f.Contains("mono"), "mono", If(f.Contains("times") OrElse f.Contains("serif"), "serif", "sans"))
            Return New FontResolverInfo(kind & If(bold, "-bold", ""), False, italic)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            For Each folder In {"/usr/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts)}
                If folder = "" OrElse Not Directory.Exists(folder) Then Continue For
                For Each name In Files(faceName)
                    Dim found = Directory.GetFiles(folder, name, SearchOption.AllDirectories)
                    If found.Length > 0 Then Return File.ReadAllBytes(found(0))
                Next
            Next
            Throw New FileNotFoundException("No font file for " & faceName)
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Font
    Public Class PdfFont
        Friend ReadOnly Family As String
        Friend ReadOnly Bold As Boolean
        Friend Sub New(name As String)
            Global.iText.IO.Font.MachineFontResolver.Install()
            Family = name.Split("-"c)(0)
            Bold = name.ToLowerInvariant().Contains("bold")
        End Sub

        Friend Function ToXFont(size As Single) As XFont
            Return New XFont(Family, size, If(Bold, XFontStyleEx.Bold, XFontStyleEx.Regular), New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode))
        End Function

        Public Function GetWidth(text As String, fontSize As Single) As Single
            Return CSng(Measure(text, ToXFont(fontSize)))
        End Function

        Private Shared _measurer As XGraphics
        Friend Shared Function Measure(text As String, font As XFont) As Double
            If _measurer Is Nothing Then _measurer = XGraphics.CreateMeasureContext(New XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards)
            Return _measurer.MeasureString(text, font).Width
        End Function
    End Class

    Public NotInheritable Class PdfFontFactory
        ''' <summary>
        ''' Only the text before the first hyphen is kept as the family, and bold is taken from the
        ''' name. Italic is dropped and no font file is loaded, unlike iText, which loads the
        ''' standard font or the given file.
        ''' </summary>
        Public Shared Function CreateFont(fontProgram As String) As PdfFont
            Return New PdfFont(fontProgram)
        End Function
    End Class
End Namespace

Namespace iText.Kernel.Colors
    Public Class Color
        Friend ReadOnly Value As XColor
        Friend Sub New(r As Integer, g As Integer, b As Integer)
            Value = XColor.FromArgb(r, g, b)
        End Sub
    End Class

    Public NotInheritable Class ColorConstants
        Public Shared ReadOnly BLACK As New Color(0, 0, 0)
        Public Shared ReadOnly RED As New Color(255, 0, 0)
        Public Shared ReadOnly LIGHT_GRAY As New Color(192, 192, 192)
    End Class
End Namespace
