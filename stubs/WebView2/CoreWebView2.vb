' Stand-in for WebView2's core (Microsoft.Web.WebView2.Core): no page engine and no script here. Navigate
' sets the address and raises NavigationCompleted; a local file that is not a web page is downloaded
' (copied) as a browser downloads what it does not show; virtual hosts resolve to their folders.

Namespace Microsoft.Web.WebView2.Core

    Public Enum CoreWebView2HostResourceAccessKind
        Deny
        Allow
        DenyCors
    End Enum

    Public Enum CoreWebView2DownloadState
        InProgress
        Interrupted
        Completed
    End Enum

    Public Class CoreWebView2
        Private ReadOnly _owner As WinForms.WebView2
        Private ReadOnly _hosts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Settings As New CoreWebView2Settings
        Public ReadOnly Property Source As String = "about:blank"

        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
        Public Event DownloadStarting As EventHandler(Of CoreWebView2DownloadStartingEventArgs)
        ''' <summary>
        ''' Never raised in this stub, like BasicAuthenticationRequested and WebMessageReceived
        ''' below, unlike WebView2, which raises them from the page.
        ''' </summary>
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
        Public Event BasicAuthenticationRequested As EventHandler(Of CoreWebView2BasicAuthenticationRequestedEventArgs)
        Public Event WebMessageReceived As EventHandler(Of CoreWebView2WebMessageReceivedEventArgs)

        Friend Sub New(owner As WinForms.WebView2)
            _owner = owner
        End Sub

        Public Sub Navigate(uri As String)
            OnUiThread(Sub() Go(uri))
        End Sub

        ''' <summary>
        ''' The HTML is ignored and the stub goes to about:blank, whereas WebView2 renders the given
        ''' content.
        ''' </summary>
        Public Sub NavigateToString(htmlContent As String)
            OnUiThread(Sub() Go("about:blank"))
        End Sub

        ''' <summary>
        ''' Always gives the string null without running the script, unlike WebView2, which returns
        ''' the script's result as JSON.
        ''' </summary>
        Public Function ExecuteScriptAsync(javaScript As String) As Task(Of String)
            Return Task.FromResult("null")
        End Function

        ''' <summary>
        ''' Does nothing here, unlike WebView2, which delivers the message to the page.
        ''' </summary>
        Public Sub PostWebMessageAsJson(webMessageAsJson As String)
        End Sub

        Public Sub SetVirtualHostNameToFolderMapping(hostName As String, folderPath As String, accessKind As CoreWebView2HostResourceAccessKind)
            _hosts(hostName) = folderPath
        End Sub

        Private Sub OnUiThread(action As Action)
            ' Without a window handle the navigation and its events run inside the call, while
            ' WebView2 raises NavigationCompleted later.
            If _owner.IsHandleCreated Then _owner.BeginInvoke(action) Else action()
        End Sub

        Private Sub Go(uri As String)
            Dim file = LocalFile(uri)
            ' A navigation that turns into a download keeps the address and completes unsuccessfully.
            Dim isDownload = file IsNot Nothing AndAlso IO.File.Exists(file) AndAlso
               Not {".htm", ".html"}.Contains(Path.GetExtension(file).ToLowerInvariant())
            If isDownload Then Download(file) Else _Source = uri
            Dim e As New CoreWebView2NavigationCompletedEventArgs With {.IsSuccess = Not isDownload}
            RaiseEvent NavigationCompleted(Me, e)
            _owner.OnNavigationCompleted(e)
        End Sub

        ' file: addresses and mapped virtual hosts (https://host/x -> folder\x) name a local file.
        Private Function LocalFile(address As String) As String
            Dim u As Uri = Nothing
            If Not System.Uri.TryCreate(address, UriKind.Absolute, u) Then Return Nothing
            If u.IsFile Then Return u.LocalPath
            Dim folder As String = Nothing
            If Not _hosts.TryGetValue(u.Host, folder) Then Return Nothing
            Return Path.Combine(folder, System.Uri.UnescapeDataString(u.AbsolutePath.TrimStart("/"c)))
        End Function

        Private Sub Download(file As String)
            Dim downloads = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads")
            Dim operation As New CoreWebView2DownloadOperation With {.ResultFilePath = Path.Combine(downloads, Path.GetFileName(file))}
            Dim e As New CoreWebView2DownloadStartingEventArgs With {.DownloadOperation = operation, .ResultFilePath = operation.ResultFilePath}
            RaiseEvent DownloadStarting(Me, e)
            ' Handled is never read here, unlike WebView2, where setting it hides the default
            ' download UI.
            If e.Cancel Then Return
            operation.ResultFilePath = e.ResultFilePath
            Directory.CreateDirectory(Path.GetDirectoryName(e.ResultFilePath))
            IO.File.Copy(file, e.ResultFilePath, True)
            operation.Complete()
        End Sub
    End Class

    Public Class CoreWebView2Settings
        Public Property IsPasswordAutosaveEnabled As Boolean
        Public Property AreDefaultScriptDialogsEnabled As Boolean = True
        Public Property AreDefaultContextMenusEnabled As Boolean = True
        Public Property IsStatusBarEnabled As Boolean = True
    End Class

    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public Property IsSuccess As Boolean
    End Class

    Public Class CoreWebView2WebMessageReceivedEventArgs
        Inherits EventArgs
        Private ReadOnly _message As String

        Public Sub New(message As String)
            _message = message
        End Sub

        Public Function TryGetWebMessageAsString() As String
            Return _message
        End Function
    End Class

    Public Class CoreWebView2DownloadOperation
        Public Property ResultFilePath As String
        Public Property State As CoreWebView2DownloadState = CoreWebView2DownloadState.InProgress
        Public Event StateChanged As EventHandler(Of Object)

        Friend Sub Complete()
            State = CoreWebView2DownloadState.Completed
            RaiseEvent StateChanged(Me, Nothing)
        End Sub
    End Class

    Public Class CoreWebView2DownloadStartingEventArgs
        Inherits EventArgs
        Public Property DownloadOperation As CoreWebView2DownloadOperation
        Public Property ResultFilePath As String
        Public Property Cancel As Boolean
        Public Property Handled As Boolean
    End Class

    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs
        Public Property Uri As String
        Public Property Handled As Boolean
        Public Property NewWindow As CoreWebView2
    End Class

    Public Class CoreWebView2BasicAuthenticationResponse
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class CoreWebView2BasicAuthenticationRequestedEventArgs
        Inherits EventArgs
        Public Property Uri As String
        Public ReadOnly Property Response As New CoreWebView2BasicAuthenticationResponse
    End Class

End Namespace
