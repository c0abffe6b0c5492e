' Opens .msg files through one shared Outlook Application, saves each attachment into an output
' folder under a numbered, sanitized name, and writes an MHT file with a MIME header, a summary
' block and the message body. ProcessMsgFile drives the flow: it opens the item, fills an
' EmailContent with the subject, body and saved paths, then calls SaveEmailAsMht. Attachment
' numbers come from a shared counter that this class only increments, so they keep rising across
' calls and files. CleanupOutlookApp quits and releases the shared instance, and the next
' ProcessMsgFile call creates a fresh one.
Imports System.IO
Imports System.Text
Imports Microsoft.Office.Interop.Outlook
Imports System.Web


Public Class OutlookMsgProcessor

    Private Shared _outlookApp As Application
    Private Shared attachmentCounter As Integer = 2
    Private Shared attachmentCounterLock As New Object()
    ''' <summary>
    ''' Created on first use and then reused until CleanupOutlookApp sets the field back to Nothing.
    ''' </summary>
    Private Shared ReadOnly Property OutlookApp As Application
        Get
            If _outlookApp Is Nothing Then
                _outlookApp = New Application()
            End If
            Return _outlookApp
        End Get
    End Property
    Public Shared Function ProcessMsgFile(filePath As String, outputFolder As String) As EmailContent
        Dim outlookMsg As MailItem = Nothing
        Try
            AppLogger.Info($"Processing .msg file: {filePath}")
            ' CType throws if the opened item is not a MailItem, and the Catch then turns that
            ' into a Nothing result.
            outlookMsg = CType(OutlookApp.Session.OpenSharedItem(filePath), MailItem)

            Dim content As New EmailContent With {
                .Subject = outlookMsg.Subject,
                .Body = If(outlookMsg.BodyFormat = OlBodyFormat.olFormatHTML, outlookMsg.HTMLBody, outlookMsg.Body),
                .AttachmentPaths = New List(Of String)()
            }

            ' Save attachments
            For Each attachment As Attachment In outlookMsg.Attachments
                ' Each call takes the next counter value, so two attachments with the same file
                ' name still get distinct output paths.
                Dim safeFileName As String = GetSafeFileName(attachment)
                Dim outputPath As String = Path.Combine(outputFolder, safeFileName)
                attachment.SaveAsFile(outputPath)
                content.AttachmentPaths.Add(outputPath)
                AppLogger.Info($"Saved attachment: {outputPath}")
            Next

            ' Save as .mht
            Dim mhtFileName As String = $"9999-MSG_{Path.GetFileNameWithoutExtension(filePath)}.mht"
            ' The name keeps the input's base name, so "C:\in\report.msg" becomes
            ' "9999-MSG_report.mht" in outputFolder.
            Dim mhtFilePath As String = Path.Combine(outputFolder, mhtFileName)

            SaveEmailAsMht(outlookMsg, mhtFilePath)

            content.MhtPath = mhtFilePath
            AppLogger.Info($"Saved .msg as MHT: {mhtFilePath}")

            Return content
        Catch ex As System.Exception
            ' Any failure returns Nothing, even after some attachments were already written; those
            ' files stay on disk.
            AppLogger.Error($"Error processing .msg file: {ex.Message}", Nothing)
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
            Return Nothing
        Finally
            ' Only the mail item is released here; the shared Outlook instance stays open for
            ' later calls.
            If outlookMsg IsNot Nothing Then
                ConverterExcel.SafeReleaseComObject(outlookMsg)
            End If
        End Try
    End Function

    Public Class EmailContent
        Public Property Subject As String
        Public Property Body As String
        Public Property AttachmentPaths As List(Of String)
        Public Property MhtPath As String
    End Class

    ''' <summary>
    ''' Header fields are written raw, while the HTML summary values are HTML-encoded.
    ''' </summary>
    Private Shared Sub SaveEmailAsMht(outlookMsg As MailItem, outputPath As String)
        Dim sb As New StringBuilder()

        ' MHT Header
        sb.AppendLine($"From: {outlookMsg.SenderName} <{outlookMsg.SenderEmailAddress}>")
        sb.AppendLine($"Date: {outlookMsg.SentOn:ddd, dd MMM yyyy HH:mm:ss zzzz}")
        sb.AppendLine($"Subject: {outlookMsg.Subject}")
        ' A new GUID is used on every write, so saving the same message twice gives different ids.
        sb.AppendLine($"Message-Id: <{Guid.NewGuid():N}@{Environment.MachineName.ToLower()}>")
        sb.AppendLine($"To: {outlookMsg.To}")
        sb.AppendLine("MIME-Version: 1.0")
        ' The boundary declared here must match the part delimiter below and the closing
        ' delimiter, which adds a trailing "--".
        sb.AppendLine("Content-Type: multipart/related; boundary=""=-D92/RMv8fy9gWcz+mNAA9w==""")
        sb.AppendLine()

        ' MHT Body
        sb.AppendLine("--=-D92/RMv8fy9gWcz+mNAA9w==")
        sb.AppendLine("Content-Type: text/html; charset=utf-8")
        sb.AppendLine()
        sb.AppendLine("<!DOCTYPE html>")
        sb.AppendLine("<html><head><meta charset='utf-8'><title>Email Content</title>")
        sb.AppendLine("<style>")
        sb.AppendLine("body { font-family: Arial, sans-serif; }")
        sb.AppendLine("table { border-collapse: collapse; }")
        sb.AppendLine("td { padding: 5px; }")
        sb.AppendLine("</style>")
        sb.AppendLine("</head><body>")

        sb.AppendLine($"<p><strong>De:</strong> {HttpUtility.HtmlEncode(outlookMsg.SenderName)} &lt;{HttpUtility.HtmlEncode(outlookMsg.SenderEmailAddress)}&gt;</p>")
        sb.AppendLine($"<p><strong>Para:</strong> {HttpUtility.HtmlEncode(outlookMsg.To)}</p>")
        sb.AppendLine($"<p><strong>Assunto:</strong> {HttpUtility.HtmlEncode(outlookMsg.Subject)}</p>")
        sb.AppendLine($"<p><strong>Data:</strong> {outlookMsg.SentOn:yyyy-MM-dd HH:mm:ss}</p>")

        If outlookMsg.Attachments.Count > 0 Then
            sb.AppendLine("<p><strong>Anexos:</strong> ")
            ' These are the original attachment file names, not the numbered names used when
            ' saving.
            Dim attachmentList = outlookMsg.Attachments.Cast(Of Attachment)().Select(Function(a) HttpUtility.HtmlEncode(a.FileName))
            sb.AppendLine(String.Join("; ", attachmentList))
            sb.AppendLine("</p>")
        End If

        sb.AppendLine("<hr>")
        If outlookMsg.BodyFormat = OlBodyFormat.olFormatHTML Then
            sb.AppendLine(outlookMsg.HTMLBody)
        Else
            ' Plain text is encoded first, and only Environment.NewLine sequences are turned into
            ' <br>.
            sb.AppendLine(HttpUtility.HtmlEncode(outlookMsg.Body).Replace(Environment.NewLine, "<br>"))
        End If

        sb.AppendLine("</body></html>")
        sb.AppendLine()
        sb.AppendLine("--=-D92/RMv8fy9gWcz+mNAA9w==--")

        ' WriteAllText writes UTF-8 without a byte order mark by default, which matches the
        ' declared charset.
        File.WriteAllText(outputPath, sb.ToString())
    End Sub

    Private Shared Function GetSafeFileName(attachment As Attachment) As String
        Dim fileName As String = attachment.FileName

        If String.IsNullOrEmpty(fileName) Then
            If Not String.IsNullOrEmpty(attachment.DisplayName) Then
                ' For example, a DisplayName of "logo" has no extension and gives
                ' "inline_image_logo.bin".
                fileName = "inline_image_" & attachment.DisplayName & GetDefaultExtension(attachment.DisplayName)
            Else
                ' FileName is empty on this path, so the extension is always ".bin".
                fileName = "attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(attachment.FileName)
            End If
        End If

        ' For example, "a:b.pdf" becomes "a_b.pdf".
        For Each c As Char In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_"c)
        Next

        Dim counter As Integer
        ' The lock makes the read and the increment one step, so concurrent callers never get the
        ' same number.
        SyncLock attachmentCounterLock
            counter = attachmentCounter
            attachmentCounter += 1
        End SyncLock

        ' D2 pads to at least two digits, so the first value, 2, gives "02-name" and 100 gives
        ' "100-name".
        Return $"{counter.ToString("D2")}-{fileName}"
    End Function

    Private Shared Function GetDefaultExtension(fileName As String) As String
        ' The extension includes its dot; empty or null input yields no extension, so ".bin" is
        ' returned.
        Dim extension As String = Path.GetExtension(fileName)
        If String.IsNullOrEmpty(extension) Then
            Return ".bin"
        End If
        Return extension
    End Function

    ' Call this method when you're done processing all MSG files
    Public Shared Sub CleanupOutlookApp()
        If _outlookApp IsNot Nothing Then
            ' The cast to _Application selects the Quit method, because Quit is also an event
            ' name on Outlook.Application.
            DirectCast(_outlookApp, _Application).Quit()
            ConverterExcel.SafeReleaseComObject(_outlookApp)
            ' Clearing the field is what lets the OutlookApp property create a new instance later.
            _outlookApp = Nothing
        End If
    End Sub

End Class
