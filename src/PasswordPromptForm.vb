Public Class PasswordPromptForm
    Private _filePath As String

    Public Property Password As String
        Get
            Return txtPassword.Text
        End Get
        Set(value As String)
            txtPassword.Text = value
        End Set
    End Property

    Public Sub New(filePath As String)
        InitializeComponent()
        Me._filePath = filePath
        ' Only the name part is shown; the full path is kept in _filePath.
        lblFileName.Text = System.IO.Path.GetFileName(filePath)
    End Sub
End Class
