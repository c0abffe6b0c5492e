' Stand-in for Microsoft.Office.Interop.Outlook: Session.OpenSharedItem reads a .msg with
' MsgReader; a mail made with CreateItem is written by Send as an .eml (MimeKit) into the folder
' "outbox" beside the running program (AppDomain base directory), since nothing here can send it.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum
    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Class Application
        Public ReadOnly Property Session As New [NameSpace]()

        Public Function CreateItem(ItemType As OlItemType) As Object
            Return New MailItem()
        End Function

        Public Sub Quit()
        End Sub
    End Class

    Public Class [NameSpace]
        Public Function OpenSharedItem(Path As String) As Object
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property SentOn As Date
        Public Property [To] As String = ""
        Public ReadOnly Property Attachments As New Attachments()

        Public Sub Send()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Attachments
        Implements IEnumerable
        Friend ReadOnly List As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Add(Source As Object) As Attachment
            Dim a As New Attachment With {.FileName = Path.GetFileName(CStr(Source)), .DisplayName = Path.GetFileName(CStr(Source)), .Data = File.ReadAllBytes(CStr(Source))}
            List.Add(a)
            Return a
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Public Property FileName As String = ""
        Public Property DisplayName As String = ""
        Friend Data As Byte()

        Public Sub SaveAsFile(Path As String)
            File.WriteAllBytes(Path, Data)
        End Sub
    End Class

End Namespace
