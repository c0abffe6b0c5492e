' Stand-in for the WebView2 WinForms control (Microsoft.Web.WebView2.WinForms): there is no page engine
' here; the control keeps and draws the address it is at and raises the navigation events.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public Property AllowExternalDrop As Boolean
        Public Property CreationProperties As Object
        Public Property DefaultBackgroundColor As Color = Color.White
        Public Property ZoomFactor As Double = 1
        Public ReadOnly Property CoreWebView2 As CoreWebView2

        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
        ''' <summary>
        ''' Never raised in this stub.
        ''' </summary>
        Public Event WebMessageReceived As EventHandler(Of CoreWebView2WebMessageReceivedEventArgs)

        ''' <summary>
        ''' Ignores both arguments and completes at once, unlike WebView2, which starts the browser
        ''' asynchronously.
        ''' </summary>
        Public Function EnsureCoreWebView2Async(Optional environment As Object = Nothing, Optional controllerOptions As Object = Nothing) As Task
            If _CoreWebView2 Is Nothing Then _CoreWebView2 = New CoreWebView2(Me)
            Return Task.CompletedTask
        End Function

        Public Property Source As Uri
            Get
                If _CoreWebView2 Is Nothing Then Return Nothing
                Return New Uri(_CoreWebView2.Source)
            End Get
            Set(value As Uri)
                EnsureCoreWebView2Async()
                _CoreWebView2.Navigate(value.AbsoluteUri)
            End Set
        End Property

        Friend Sub OnNavigationCompleted(e As CoreWebView2NavigationCompletedEventArgs)
            Invalidate()
            RaiseEvent NavigationCompleted(Me, e)
        End Sub

        ''' <summary>
        ''' Draws only the address text, where WebView2 shows the page itself.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(DefaultBackgroundColor)
            If _CoreWebView2 IsNot Nothing Then e.Graphics.DrawString(_CoreWebView2.Source, Font, Brushes.Black, 4, 4)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
