Public Class PasswordPromptForm
    Private _fileName As String

    Public Property Password As String
        Get
            Return txtPassword.Text
        End Get
        Set(value As String)
            txtPassword.Text = value
        End Set
    End Property

    Public Sub New(fileName As String)
        InitializeComponent()
        Me._fileName = fileName
        ' Only the name part is shown; the full path is kept in _fileName.
        lblFileName.Text = System.IO.Path.GetFileName(fileName)
    End Sub
End Class
