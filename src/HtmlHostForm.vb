' Shows an HTML page, read from an embedded resource, in a WebView2 control that fills a
' fixed-size form, and passes JSON messages between the page and a derived class. On load the core
' is created, settings are applied, the message handler is attached, the OnCoreInitialized hook
' runs, and only then is the page navigated to. PostJson and MapVirtualHost need CoreWebView2, so
' they only work after that setup.
Imports System.IO
Imports System.Reflection
Imports System.Text.Json
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

''' <summary>
''' Base Form that hosts a WebView2 control displaying an HTML page
''' and wires a JSON message bridge between HTML and .NET.
'''
''' HTML -> .NET: window.chrome.webview.postMessage(JSON.stringify({ action: "...", ... }))
''' .NET -> HTML: form.PostJson(payload) -> "message" event on window.chrome.webview
''' </summary>
Public MustInherit Class HtmlHostForm
    Inherits Form

    Private ReadOnly _webView As WebView2
    Private ReadOnly _htmlResourceSuffix As String

    Protected Sub New(htmlResourceSuffix As String, title As String, width As Integer, height As Integer)
        Me.Text = title
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ClientSize = New Size(width, height)
        ' MinimumSize is read after ClientSize is set, so it includes the border and the window
        ' cannot shrink below its starting size.
        Me.MinimumSize = Me.Size
        Me.StartPosition = FormStartPosition.CenterParent
        _htmlResourceSuffix = htmlResourceSuffix

        _webView = New WebView2() With {.Dock = DockStyle.Fill}
        Me.Controls.Add(_webView)

        AddHandler Load, AddressOf OnFormLoad
    End Sub

    ''' <summary>
    ''' The JsonElement is only valid during this call, because its document is disposed as soon as
    ''' the call returns, so overrides must copy any values they keep.
    ''' </summary>
    Protected MustOverride Sub HandleMessage(action As String, message As JsonElement)

    Private Sub OnWebMessage(s As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        ' A message that is not a JSON object with a string "action" fails here, as does any
        ' exception thrown by HandleMessage; each is logged and sent back to the page as an error
        ' object.
        Try
            Dim raw = e.TryGetWebMessageAsString()
            Using doc = JsonDocument.Parse(raw)
                Dim root = doc.RootElement
                Dim action = root.GetProperty("action").GetString()
                HandleMessage(action, root)
            End Using
        Catch ex As Exception
            AppLogger.Error("HTML bridge message failed", ex)
            PostJson(New With {.type = "error", .message = ex.Message})
        End Try
    End Sub

    Protected Sub PostJson(payload As Object)
        Dim json = JsonSerializer.Serialize(payload)
        _webView.CoreWebView2.PostWebMessageAsJson(json)
    End Sub

    Protected Overridable Sub OnCoreInitialized()
    End Sub

    Protected Sub MapVirtualHost(hostName As String, folderPath As String)
        _webView.CoreWebView2.SetVirtualHostNameToFolderMapping(
            hostName,
            folderPath,
            CoreWebView2HostResourceAccessKind.Allow)
    End Sub

    Private Shared Function LoadHtml(suffix As String) As String
        Dim executingAssembly = Assembly.GetExecutingAssembly()
        ' The first resource name that ends with the suffix, ignoring case, is used.
        Dim resourceName = executingAssembly.GetManifestResourceNames().FirstOrDefault(
            Function(n) n.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
        If resourceName Is Nothing Then
            ' A missing resource shows a short notice page instead of throwing.
            Return $"<html><body style='font-family:sans-serif'>Recurso {suffix} não encontrado.</body></html>"
        End If
        Using stream = executingAssembly.GetManifestResourceStream(resourceName),
              reader = New StreamReader(stream)
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Async Sub OnFormLoad(s As Object, e As EventArgs)
        Try
            Await _webView.EnsureCoreWebView2Async()
            With _webView.CoreWebView2.Settings
                .AreDefaultContextMenusEnabled = False
                .IsStatusBarEnabled = False
            End With
            ' The handler and the hook are set up before navigation, so virtual host mappings
            ' exist and early page messages are caught.
            AddHandler _webView.CoreWebView2.WebMessageReceived, AddressOf OnWebMessage
            OnCoreInitialized()
            _webView.CoreWebView2.NavigateToString(LoadHtml(_htmlResourceSuffix))
        Catch ex As Exception
            AppLogger.Error($"Failed to initialize HTML panel '{_htmlResourceSuffix}'", ex)
            MessageBox.Show($"Erro ao iniciar a UI HTML: {ex.Message}", "Erro",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
