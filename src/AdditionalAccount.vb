''' <summary>
''' An extra web-mail account: its address and whether its tab opens at start-up.
''' </summary>
Public Structure AdditionalAccount
    Public Property Email As String
    Public Property OpenInNewTab As Boolean

    Public Sub New(email As String, openInNewTab As Boolean)
        Me.Email = email
        Me.OpenInNewTab = openInNewTab
    End Sub
End Structure
