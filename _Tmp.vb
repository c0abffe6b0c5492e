Public Class UpdateInfo
 Public Version As String
 Public Changelog As List(Of String)
End Class
Public Class CustasForm
 Inherits Form
 Public Sub New(s As String)
 End Sub
End Class
