''' <summary>
''' A progress bar that fills from the bottom up, with the percentage written across it.
''' </summary>
Public Class VerticalProgressBar
    Inherits Control

    Private _maximum As Integer = 100
    Private _value As Integer

    Public Property BarColor As Color = Color.Green
    Public Property BorderColor As Color = Color.Gray
    Public Property TextColor As Color = Color.Black
    Public Property ShowText As Boolean

    Public Sub New()
        ' UserPaint with AllPaintingInWmPaint leaves all drawing to OnPaint, double buffering
        ' avoids flicker, and ResizeRedraw repaints on every resize.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

    Public Property Maximum As Integer
        Get
            Return _maximum
        End Get
        Set(value As Integer)
            ' No range check here; a zero or negative maximum makes OnPaint draw an empty bar.
            _maximum = value
            Invalidate()
        End Set
    End Property

    Public Property Value As Integer
        Get
            Return _value
        End Get
        Set(value As Integer)
            _value = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' VB "/" gives a Double, e.g. value 250 of maximum 200 is capped at 1.0.
        Dim fraction As Double = If(_maximum > 0, Math.Min(1.0, _value / _maximum), 0.0)
        ' E.g. Height 120 at fraction 0.25 gives 30 pixels.
        Dim barHeight As Integer = CInt(Height * fraction)
        Using brush As New SolidBrush(BarColor)
            e.Graphics.FillRectangle(brush, 0, Height - barHeight, Width, barHeight)
        End Using
        Using pen As New Pen(BorderColor)
            ' One is subtracted because DrawRectangle's outline spans one pixel past the given
            ' size.
            e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1)
        End Using
        If ShowText Then
            TextRenderer.DrawText(e.Graphics, $"{CInt(fraction * 100)}%", Font, ClientRectangle, TextColor,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If
    End Sub
End Class
