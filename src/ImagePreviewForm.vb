Imports System.IO

''' <summary>
''' Shows a failed Registo PD image so its code can be typed by hand. OK hands the code to the
''' Registo PD grid and takes the item off the failed list; Remover only takes it off the list.
''' </summary>
Public Class ImagePreviewForm
    Inherits Form

    Public Property ImagePath As String
    Public Property FailedItemIdentifier As String
    Public Property ItemRemoved As Boolean

    Private ReadOnly picImage As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private ReadOnly txtCode As New TextBox With {.Dock = DockStyle.Fill, .CharacterCasing = CharacterCasing.Upper}
    Private ReadOnly btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Right}
    Private ReadOnly btnRemove As New Button With {.Text = "Remover", .Dock = DockStyle.Right}

    Public Sub New()
        Text = "Código de barras manual"
        Size = New Size(700, 800)
        StartPosition = FormStartPosition.CenterParent
        Dim bottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        bottom.Controls.AddRange({txtCode, btnRemove, btnOK})
        Controls.AddRange({picImage, bottom})
        AcceptButton = btnOK
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnRemove.Click, AddressOf btnRemove_Click
    End Sub

    Private Sub ImagePreviewForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Read into memory so the file stays free for the PDF conversion.
            picImage.Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(ImagePath)))
        Catch ex As Exception
            AppLogger.Error($"Pré-visualização de {ImagePath}: {ex.Message}", Nothing)
        End Try
        txtCode.Select()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(txtCode.Text) Then Return
        frmDigitalizacao.Instance.AddToBarcodesList(txtCode.Text.Trim(), FailedItemIdentifier)
        btnRemove_Click(sender, e)
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs)
        frmDigitalizacao.Instance.RemoveFromFailedList(FailedItemIdentifier)
        ItemRemoved = True
        Close()
    End Sub
End Class
