' Stand-in for Microsoft.Office.Interop.Outlook: Session.OpenSharedItem reads a .msg with
' MsgReader; a mail made with CreateItem is written by Send as an .eml (MimeKit) into the folder
' "outbox" beside the running program (AppDomain base directory), since nothing here can send it.
Imports MimeKit
Imports MsgReader.Outlook

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum
    Public Enum OlItemType
        olMailItem = 0
    End Enum

    ''' <summary>Holds Quit, as the interop's _Application does; Application inherits it.</summary>
    Public Class _Application
        ''' <summary>
        ''' Quit does nothing here, whereas Outlook's Quit closes the application.
        ''' </summary>
        Public Sub Quit()
        End Sub
    End Class

    Public Class Application
        Inherits _Application
        Public ReadOnly Property Session As New [NameSpace]()

        ''' <summary>
        ''' The item type is ignored, and every call returns a new MailItem; Outlook creates an item
        ''' of the requested type.
        ''' </summary>
        Public Function CreateItem(ItemType As OlItemType) As Object
            Return New MailItem()
        End Function
    End Class

    Public Class [NameSpace]
        ''' <summary>A .msg file as a MailItem; an attached message becomes a .msg attachment.</summary>
        Public Function OpenSharedItem(Path As String) As Object
            Using msg As New Storage.Message(Path, FileAccess.Read)
                Dim item As New MailItem With {
                    .Subject = If(msg.Subject, ""),
                    .Body = If(msg.BodyText, ""),
                    .HTMLBody = If(msg.BodyHtml, ""),
                    .SenderName = If(msg.Sender?.DisplayName, ""),
                    .SenderEmailAddress = If(msg.Sender?.Email, ""),
                    .SentOn = If(msg.SentOn?.LocalDateTime, Date.MinValue),
                    .[To] = String.Join("; ", msg.Recipients.Where(Function(r) r.Type = RecipientType.To).Select(Function(r) If(r.DisplayName, r.Email)))}
                item.BodyFormat = If(item.HTMLBody <> "", OlBodyFormat.olFormatHTML, OlBodyFormat.olFormatPlain)
                For Each a In msg.Attachments
                    If TypeOf a Is Storage.Attachment Then
                        Dim att = DirectCast(a, Storage.Attachment)
                        item.Attachments.List.Add(New Attachment With {.FileName = If(att.FileName, ""), .DisplayName = If(att.FileName, ""), .Data = att.Data})
                    ElseIf TypeOf a Is Storage.Message Then
                        Dim inner = DirectCast(a, Storage.Message)
                        Dim ms As New MemoryStream()
                        inner.Save(ms)
                        item.Attachments.List.Add(New Attachment With {.FileName = If(inner.FileName, "mensagem.msg"), .DisplayName = If(inner.Subject, ""), .Data = ms.ToArray()})
                    End If
                Next
                Return item
            End Using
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

        ''' <summary>Writes the message, with its attachments, as outbox\&lt;time&gt;_&lt;id&gt;.eml beside the program.</summary>
        Public Sub Send()
            Dim msg As New MimeMessage With {.Subject = Subject, .Date = DateTimeOffset.Now}
            Dim recipients As InternetAddressList = Nothing
            If InternetAddressList.TryParse([To].Replace(";", ","), recipients) Then msg.To.AddRange(recipients)
            Dim builder As New BodyBuilder With {.TextBody = Body}
            If HTMLBody <> "" Then builder.HtmlBody = HTMLBody
            For Each a In Attachments.List
                builder.Attachments.Add(a.FileName, a.Data)
            Next
            msg.Body = builder.ToMessageBody()
            Dim outbox = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
            Directory.CreateDirectory(outbox)
            msg.WriteTo(Path.Combine(outbox, $"{DateTime.Now:yyyyMMdd_HHmmss_fff}_{Guid.NewGuid():N}.eml"))
            SentOn = DateTime.Now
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

        ''' <summary>
        ''' Source is taken only as a file path. The Type, Position and DisplayName parameters of
        ''' Outlook's Attachments.Add are absent. Outlook also accepts an Outlook item as Source.
        ''' </summary>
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
