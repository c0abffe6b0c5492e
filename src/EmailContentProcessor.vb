' Unpacks a parsed MIME email into an output folder. The body is rebuilt as an MHT file with its
' inline images, other parts are saved under numbered names, PDF text is extracted for searching,
' and attached emails are written as .eml files and unpacked in turn. ProcessEmailContent drives
' the run: it picks the body (through ProcessSMIMEContent when the body is a pkcs7-mime part),
' sends each part through ProcessPart, then writes the MHT and calls SearchPatternsInFiles. Regex
' patterns from two configuration files are matched against subject, body and readable files, and
' matches are added to two result lists on a frmPesquisaN form, on that form's UI thread. The
' Shared attachmentCounter, reset for each top-level email, supplies the two-digit file prefixes.
' Afterwards temporary files are deleted, the source .eml is removed, and each .eml left in the
' folder is unpacked in a 999-MSG_ subfolder whose files are moved back up.
Imports System.IO
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack
Imports iText.Kernel.Pdf
Imports iText.Kernel.Pdf.Canvas.Parser
Imports iText.Kernel.Pdf.Canvas.Parser.Listener
Imports MimeKit
Imports System.Text
Imports System.Web
Imports System.Windows.Forms

''' <summary>
''' Between calls it holds only the form reference. The collections for one email are created in
''' ProcessEmailContent or ProcessEmbeddedMessageContent and passed down as arguments, while the
''' file numbering lives in Shared fields used by every instance.
''' </summary>
Public Class EmailContentProcessor
    ''' <summary>
    ''' SearchPatternsInFiles hands this form to SearchPattern, which adds matches to its lstResults
    ''' and lstResultsRef lists and sets their detail text boxes.
    ''' </summary>
    Private myFormInstance As frmPesquisaN
    Private embeddedAttachmentCounter As Integer = 1
    ''' <summary>
    ''' Next number for saved file names, formatted with D2: 2 gives '02-', 9 gives '09-', and 100
    ''' simply widens to '100-'. It starts at 2 because the email itself is saved as 001-email.mht.
    ''' ProcessEmailContent resets it for every top-level email, and because it is Shared, every
    ''' instance reads and advances the same value.
    ''' </summary>
    Private Shared attachmentCounter As Integer = 2
    ''' <summary>
    ''' The reset in ProcessEmailContent and the read-and-advance in GetSafeFileName both happen
    ''' under this lock, so each GetSafeFileName call gets a number of its own.
    ''' </summary>
    Private Shared attachmentCounterLock As Object = New Object()

    Public Sub New(formInstance As frmPesquisaN)
        myFormInstance = formInstance
    End Sub

    ''' <summary>
    ''' Entry point for one parsed email. It fills outputFolder with the numbered attachments and
    ''' 001-email.mht, adds search results to the form, then deletes the file at emlFilePath and
    ''' unpacks any attached emails. Errors are logged rather than thrown. The Finally steps run
    ''' whether or not the main steps succeeded, so the .eml is removed even after a failure.
    ''' </summary>
    Public Sub ProcessEmailContent(message As MimeMessage, outputFolder As String, emlFilePath As String)
        ' Numbering restarts for each top-level email, so its first saved attachment is named
        ' '02-...', right after 001-email.mht.
        SyncLock attachmentCounterLock
            attachmentCounter = 2
        End SyncLock

        ' These collections are filled by ProcessPart and the helpers it calls. inlineImages is
        ' the one read back here: SaveEmailAsMht adds its parts to the MHT as related images.
        Dim extractedTextFiles As New List(Of String)()
        Dim savedFiles As New Dictionary(Of String, String)()
        Dim inlineImages As New List(Of MimePart)()
        Try
            ' Create the output directory
            Directory.CreateDirectory(outputFolder)

            ' Get the main message details
            Dim subject As String = message.Subject
            Dim bodyContent As String = String.Empty
            Dim isSmime As Boolean = False

            ' Handle S/MIME content
            Dim smimeAttachments As New List(Of MimeEntity)()

            ' Log the email details
            AppLogger.Info($"Processing email: Subject: {subject}")
            AppLogger.Info($"From: {message.From}")
            AppLogger.Info($"To: {String.Join(", ", message.To)}")
            AppLogger.Info($"Date: {message.Date}")

            ' Only a body that is a single application/pkcs7-mime or x-pkcs7-mime part takes the
            ' S/MIME path. A multipart body, such as multipart/signed, goes through the normal
            ' path below with isSmime still False.
            If TypeOf message.Body Is MimePart Then
                Dim bodyPart = DirectCast(message.Body, MimePart)

                If bodyPart.ContentType.IsMimeType("application", "pkcs7-mime") OrElse
                   bodyPart.ContentType.IsMimeType("application", "x-pkcs7-mime") Then

                    isSmime = True
                    ' Item1 is the inner HTML body, Item2 the inner plain text (or an error text
                    ' when decoding failed), Item3 the parts to save and Item4 the inline images.
                    Dim smimeResult = ProcessSMIMEContent(bodyPart, outputFolder, savedFiles, extractedTextFiles)

                    ' HTML is preferred over plain text. Plain text is HTML-encoded inside <pre>,
                    ' so characters such as < and & show as text and line breaks are kept.
                    ' Example: a failed decode returns Item1 Nothing and Item2 'Unable to decrypt
                    ' S/MIME content: ...', which is shown in the MHT as a <pre> block.
                    If smimeResult.Item1 IsNot Nothing Then
                        bodyContent = SimplifyHtml(smimeResult.Item1)
                    ElseIf smimeResult.Item2 IsNot Nothing Then
                        bodyContent = "<pre>" & HttpUtility.HtmlEncode(smimeResult.Item2) & "</pre>"
                    Else
                        bodyContent = ""
                    End If

                    smimeAttachments = smimeResult.Item3
                    inlineImages = smimeResult.Item4
                End If
            End If

            ' Same preference as the S/MIME branch, read from the outer message. With neither body
            ' present, bodyContent is empty and SaveEmailAsMht writes its placeholder paragraph.
            If Not isSmime Then

                If message.HtmlBody IsNot Nothing Then
                    bodyContent = SimplifyHtml(message.HtmlBody)
                ElseIf message.TextBody IsNot Nothing Then
                    bodyContent = "<pre>" & HttpUtility.HtmlEncode(message.TextBody) & "</pre>"
                Else
                    bodyContent = ""
                End If
            End If
            ' Holds identifiers from GetPartIdentifier. One set is used for the whole email, so a
            ' part reached from BodyParts, from Attachments and again through Multipart recursion
            ' is handled once.
            Dim processedParts As New HashSet(Of String)()

            ' Process all MIME parts in the message
            AppLogger.Info($"Number of Attachments: {message.Attachments.Count()}")
            AppLogger.Info($"Number of BodyParts: {message.BodyParts.Count()}")
            ' For S/MIME, only the parts of the inner signed message are walked; the outer message
            ' consists of the pkcs7 part, which is not saved as a file.
            If isSmime Then

                For Each part In smimeAttachments
                    ProcessPart(part, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next
            Else
                ' BodyParts and Attachments can yield the same part objects. When the second loop
                ' meets one of them, it is already in processedParts and ProcessPart returns
                ' early.
                For Each part In message.BodyParts
                    ProcessPart(part, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next
                For Each part In message.Attachments
                    ProcessPart(part, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
                Next
            End If


            ' Save the main email content
            Dim emailMhtPath As String = GetUniqueFilePath(Path.Combine(outputFolder, "001-email.mht"))
            ' The MHT is written only after every part has been walked, because ProcessPart is
            ' what fills inlineImages. If 001-email.mht already exists, GetUniqueFilePath gives
            ' 001-email_1.mht.
            SaveEmailAsMht(message, outputFolder, emailMhtPath, "001-email.mht", bodyContent, inlineImages)


            ' Runs after the MHT is written and before the Finally cleanup, so the files it reads
            ' include 001-email.mht and the ojmailtemp_ text extracts of PDFs.
            SearchPatternsInFiles(outputFolder, subject, bodyContent)

        Catch ex As Exception
            AppLogger.[Error](($"Error processing email content: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        Finally
            ' Order in the Finally: temporary files are deleted first, then the source .eml, and
            ' only then are attached .eml files unpacked. Each attached email runs its own search
            ' and cleanup inside its own subfolder.
            CleanupTemporaryFiles(outputFolder)

            ' Delete the original .eml file
            Try
                ' File.Delete does nothing when the file is absent. Other failures, such as a
                ' locked file, are logged and the remaining steps still run.
                File.Delete(emlFilePath)
                AppLogger.Info($"Deleted original EML file: {emlFilePath}")
            Catch ex As Exception
                AppLogger.[Error](($"Error deleting original EML file: {ex.Message}"))
            End Try
            ' Check for nested .eml files after processing
            ProcessEmbeddedEmlFiles(outputFolder)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the pkcs7 part into raw bytes, parses them as CMS signed data, checks the signature,
    ''' loads the signed content as a MIME message and splits its parts into parts to save and
    ''' inline images. Any failure before the split returns Nothing for HTML, an error text in the
    ''' plain-text slot and two empty lists. The caller then still writes an MHT, which shows that
    ''' error.
    ''' </summary>
    Private Function ProcessSMIMEContent(smimePart As MimePart, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String)) As (String, String, List(Of MimeEntity), List(Of MimePart))
        Try
            AppLogger.Info("Processing S/MIME content")

            Dim smimeData As Byte() = Nothing
            Using ms As New MemoryStream()
                ' DecodeTo removes the Content-Transfer-Encoding, such as base64, giving the
                ' binary CMS bytes that SignedCms.Decode reads. Data that is not CMS SignedData
                ' makes Decode throw, which leads to the outer Catch.
                smimePart.Content.DecodeTo(ms)
                smimeData = ms.ToArray()
            End Using

            Dim signedCms As New System.Security.Cryptography.Pkcs.SignedCms()
            signedCms.Decode(smimeData)

            Try
                ' True checks the signature only, not the signer's certificate chain. A failure is
                ' logged and the signed content is still used.
                signedCms.CheckSignature(True)
                AppLogger.Info("S/MIME signature verified successfully")
            Catch ex As Exception
                AppLogger.[Error](($"S/MIME signature verification failed: {ex.Message}"))
                ' Continue processing even if signature verification fails
            End Try

            ' ContentInfo.Content is the signed payload. It is parsed as a MIME entity whose
            ' HtmlBody and TextBody become the two body slots of the result.
            Dim signedContent As Byte() = signedCms.ContentInfo.Content
            Using ms As New MemoryStream(signedContent)
                Dim innerMessage As MimeMessage = MimeMessage.Load(ms)

                Dim bodyContent As String = innerMessage.HtmlBody
                Dim textContent As String = innerMessage.TextBody

                Dim regularAttachments As New List(Of MimeEntity)()
                Dim inlineImages As New List(Of MimePart)()

                AppLogger.Info($"Processing {innerMessage.BodyParts.Count()} body parts and {innerMessage.Attachments.Count()} attachments")

                ' Because BodyParts and Attachments can overlap, regularAttachments may hold a
                ' part twice; ProcessPart skips the repeat through processedParts. Body text parts
                ' land in regularAttachments too, and ProcessMimePart drops them through
                ' IsLikelyEmailBody.
                For Each part In innerMessage.BodyParts.Concat(innerMessage.Attachments)
                    AppLogger.Info($"Processing part: {part.ContentType?.MimeType}")

                    If TypeOf part Is MimePart Then
                        Dim currentPart = DirectCast(part, MimePart)
                        Try
                            If IsInlineImage(currentPart) Then
                                inlineImages.Add(currentPart)
                                AppLogger.Info($"Found inline image: {currentPart.FileName}")
                            Else
                                regularAttachments.Add(currentPart)
                                AppLogger.Info($"Found attachment: {currentPart.FileName}")
                            End If
                        Catch ex As Exception
                            AppLogger.[Error](($"Error processing MimePart: {ex.Message}"))
                        End Try
                    Else
                        ' Entities that are not MimeParts, such as embedded messages or
                        ' multiparts, always go to the parts to save, and ProcessPart routes them
                        ' by type.
                        regularAttachments.Add(part)
                        AppLogger.Info($"Found non-MimePart attachment: {part.ContentType?.MediaType}")
                    End If
                Next

                ' Return all components
                Return (bodyContent, textContent, regularAttachments, inlineImages)
            End Using
        Catch ex As Exception
            AppLogger.[Error](($"Error decrypting and verifying S/MIME: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
            ' The error text goes in the plain-text slot, which ProcessEmailContent HTML-encodes
            ' into a <pre> block of the MHT.
            Return (Nothing, $"Unable to decrypt S/MIME content: {ex.Message}", New List(Of MimeEntity)(), New List(Of MimePart)())
        End Try
    End Function


    ''' <summary>
    ''' Decides whether a part is shown in the MHT as a related image instead of being saved as a
    ''' file. The result needs an image media type and either an inline disposition or a non-empty
    ''' Content-ID, and an explicit attachment disposition overrides both. Examples: image/png with
    ''' a Content-ID and no disposition gives True; the same part with 'Content-Disposition:
    ''' attachment' gives False; application/pdf is always False.
    ''' </summary>
    Private Function IsInlineImage(part As MimePart) As Boolean
        If part Is Nothing Then
            Return False
        End If

        Dim isImageType As Boolean = False
        If part.ContentType IsNot Nothing AndAlso part.ContentType.MediaType IsNot Nothing Then
            isImageType = part.ContentType.MediaType.Equals("image", StringComparison.OrdinalIgnoreCase) OrElse
                         part.ContentType.MediaType.StartsWith("image/", StringComparison.OrdinalIgnoreCase)
        End If

        Dim hasInlineDisposition As Boolean = False
        If part.ContentDisposition IsNot Nothing Then
            hasInlineDisposition = String.Equals(part.ContentDisposition.Disposition, "inline", StringComparison.OrdinalIgnoreCase)
        End If

        ' Consider anything with a ContentId as potentially inline
        hasInlineDisposition = hasInlineDisposition OrElse Not String.IsNullOrEmpty(part.ContentId)

        ' For images specifically, we want to be more lenient about what counts as inline
        ' If it has an image content type and either:
        ' - Has an explicit inline disposition, or
        ' - Has a ContentId (suggesting it's referenced elsewhere in the HTML)
        ' - Or has a filename that suggests it might be an embedded image
        Dim isInline As Boolean = isImageType AndAlso (
                             hasInlineDisposition OrElse
                             (part.FileName IsNot Nothing AndAlso part.FileName.StartsWith("image", StringComparison.OrdinalIgnoreCase))
                         )

        ' Only exclude it if it's explicitly marked as attachment
        If part.ContentDisposition IsNot Nothing AndAlso
           part.ContentDisposition.Disposition?.Equals("attachment", StringComparison.OrdinalIgnoreCase) Then
            AppLogger.Info("  Debug: Explicitly marked as attachment")
            Return False
        End If

        ' A filename beginning with 'image', on its own, does not make this True: only the inline
        ' disposition or a Content-ID count. So image/gif named 'image001.gif' with neither is
        ' saved as a file.
        Dim finalResult As Boolean = isImageType AndAlso
                             (hasInlineDisposition OrElse
                              Not String.IsNullOrEmpty(part.ContentId))

        AppLogger.Info($"  Final result: {finalResult}")
        Return finalResult
    End Function

    ''' <summary>
    ''' Does the same decode, signature check and part split as ProcessSMIMEContent, but returns one
    ''' body string, HTML when present and otherwise plain text. On failure the error text takes the
    ''' body slot, with two empty lists.
    ''' </summary>
    Private Function VerifySMIME(smimeData As Byte(), outputFolder As String,
                                savedFiles As Dictionary(Of String, String),
                                extractedTextFiles As List(Of String)) As (String, List(Of MimeEntity), List(Of MimePart))
        Try
            Dim signedCms As New System.Security.Cryptography.Pkcs.SignedCms()
            signedCms.Decode(smimeData)

            Try
                signedCms.CheckSignature(True)
                AppLogger.Info("S/MIME signature verified successfully")
            Catch ex As Exception
                AppLogger.[Error](($"S/MIME signature verification failed: {ex.Message}"))
                ' Continue processing even if signature verification fails
            End Try

            Dim signedContent As Byte() = signedCms.ContentInfo.Content
            Using ms As New MemoryStream(signedContent)
                Dim innerMessage As MimeMessage = MimeMessage.Load(ms)

                ' Use either HTML body or plain text body
                Dim bodyContent As String = If(innerMessage.HtmlBody, innerMessage.TextBody)
                Dim attachments As New List(Of MimeEntity)()
                Dim inlineImages As New List(Of MimePart)()

                ' Log details for debugging
                AppLogger.Info($"Processing {innerMessage.BodyParts.Count()} body parts and {innerMessage.Attachments.Count()} attachments")

                ' Iterate through the combined collections of all body parts and attachments
                For Each part In innerMessage.BodyParts.Concat(innerMessage.Attachments)
                    AppLogger.Info($"Processing part: {part.ContentType?.MimeType}")

                    If TypeOf part Is MimePart Then
                        Dim currentPart = DirectCast(part, MimePart)
                        Try
                            If IsInlineImage(currentPart) Then
                                inlineImages.Add(currentPart)
                                AppLogger.Info($"Found inline image: {currentPart.FileName}")
                            Else
                                attachments.Add(currentPart)
                                AppLogger.Info($"Found attachment: {currentPart.FileName}")
                            End If
                        Catch ex As Exception
                            AppLogger.[Error](($"Error processing MimePart: {ex.Message}"))
                        End Try
                    Else
                        ' Handle non-MimePart attachments
                        attachments.Add(part)
                        AppLogger.Info($"Found non-MimePart attachment: {part.ContentType?.MediaType}")
                    End If
                Next

                Return (bodyContent, attachments, inlineImages)
            End Using
        Catch ex As Exception
            AppLogger.[Error](($"Error decrypting and verifying S/MIME: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
            Return ($"Unable to decrypt S/MIME content: {ex.Message}", New List(Of MimeEntity)(), New List(Of MimePart)())
        End Try
    End Function

    ''' <summary>
    ''' Dispatch point for every part. It skips parts already seen, sends inline images to the
    ''' shared list, saves ordinary parts through ProcessMimePart, writes embedded messages to .eml
    ''' files and recurses into Multipart children. The identifier is recorded before dispatch, so
    ''' if recursion meets the same object again it stops at once.
    ''' </summary>
    Private Sub ProcessPart(part As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String),
                    extractedTextFiles As List(Of String), processedParts As HashSet(Of String),
                    inlineImages As List(Of MimePart))
        ' Generate a unique identifier for this part
        Dim partIdentifier As String = GetPartIdentifier(part)

        ' Skip if already processed
        If processedParts.Contains(partIdentifier) Then
            AppLogger.Info($"Skipping already processed part: {partIdentifier}")
            Return
        End If

        ' Mark this part as processed
        processedParts.Add(partIdentifier)

        AppLogger.Info($"Processing part: {part.ContentType?.MimeType}")

        ' The order of the type tests matters. MessagePart is tested before the message/rfc822
        ' content type, so a MessagePart of that type goes to ProcessMessagePart, and the
        ' Multipart branch is reached only by entities that match none of the earlier tests.
        If TypeOf part Is MimePart Then
            Dim currentPart = DirectCast(part, MimePart)

            ' Always use this function results when determining if it's an inline image
            Dim isInline As Boolean = IsInlineImage(currentPart)
            AppLogger.Info($"IsInlineImage result for {currentPart.ContentType?.MimeType}: {isInline}")

            ' Inline images return before ProcessMimePart, so they are never written to disk and
            ' never take a number from the shared counter.
            If isInline Then
                AppLogger.Info($"Adding inline image to list: {currentPart.FileName}")
                inlineImages.Add(currentPart)
                Return ' Skip further processing for inline images
            End If

            ' Process as a regular MimePart
            ProcessMimePart(currentPart, outputFolder, savedFiles, extractedTextFiles, IsEmbeddedEmail(outputFolder), inlineImages)
        ElseIf TypeOf part Is MessagePart Then
            AppLogger.Info("Found MessagePart")
            ProcessMessagePart(DirectCast(part, MessagePart), outputFolder, savedFiles, extractedTextFiles)
        ElseIf part.ContentType?.IsMimeType("message", "rfc822") Then
            AppLogger.Info("Found RFC822 message")
            ProcessRFC822Message(part, outputFolder, savedFiles, extractedTextFiles)
        ElseIf TypeOf part Is Multipart Then
            ' Recursively process nested Multipart content
            AppLogger.Info("Found Multipart, processing sub-parts")
            ' Children share processedParts and inlineImages with the parent call, so a child that
            ' BodyParts also yields is handled only once.
            For Each subPart In DirectCast(part, Multipart)
                ProcessPart(subPart, outputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next
        Else
            AppLogger.Info($"Unhandled part type: {part.GetType().Name}")
        End If
    End Sub

    ''' <summary>
    ''' Saves one part that is not an inline image to outputFolder, then follows up by extension:
    ''' PDFs get their text extracted to a temporary file, .txt, .html and .htm files are listed as
    ''' text, and .msg files are opened through OutlookMsgProcessor. isEmbedded comes from
    ''' IsEmbeddedEmail on the folder path and switches names to the 9999-MSG_ prefix. Any exception
    ''' is logged and ends the work for this part only.
    ''' </summary>
    Private Sub ProcessMimePart(part As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String),
                       extractedTextFiles As List(Of String), isEmbedded As Boolean, inlineImages As List(Of MimePart))
        Try
            Dim contentTypeName As String = If(part?.ContentType?.MimeType, "unknown")
            AppLogger.Info("Processing MIME part: " & contentTypeName)

            If TypeOf part Is MessagePart Then
                ProcessMessagePart(DirectCast(part, MessagePart), outputFolder, savedFiles, extractedTextFiles)
            ElseIf TypeOf part Is MimePart Then
                ' Body text is already rendered into the MHT from HtmlBody or TextBody, so a
                ' text/plain or text/html part with no filename and no disposition is not saved
                ' again as a file.
                Dim currentPart = DirectCast(part, MimePart)

                ' Check if this is likely an email body part
                If IsLikelyEmailBody(currentPart) Then
                    AppLogger.Info("Detected part as likely email body, skipping file creation")
                    Return
                End If

                ' Use a single check for inline images
                If IsInlineImage(currentPart) Then
                    AppLogger.Info($"Detected inline image: {currentPart.FileName}")
                    inlineImages.Add(currentPart)
                    Return
                End If

                ' GetSafeFileName adds the prefix and takes the next counter value. Example:
                ' 'report.pdf' becomes '02-report.pdf' for the first saved part of a top-level
                ' email, or '9999-MSG_report.pdf' inside an embedded-message folder.
                Dim fileName As String = GetSafeFileName(currentPart, isEmbedded)
                If String.IsNullOrEmpty(fileName) Then
                    fileName = "unnamed_attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(If(currentPart.ContentType IsNot Nothing, currentPart.ContentType.MimeType, Nothing))
                End If
                ' If the name is already taken, for example two parts both named
                ' '9999-MSG_report.pdf', the second one becomes '9999-MSG_report_1.pdf'.
                Dim outputPath As String = GetUniqueFilePath(Path.Combine(outputFolder, fileName))

                AppLogger.Info("Saving MIME part: " & outputPath)

                ' FileMode.Create would overwrite a file, but the path was just made unique.
                ' DecodeTo writes the content with its transfer encoding removed.
                Using outputStream As New FileStream(outputPath, FileMode.Create)
                    currentPart.Content.DecodeTo(outputStream)
                End Using

                ' Record every saved attachment in savedFiles
                savedFiles.Add(Path.GetFileNameWithoutExtension(fileName).ToLower(), outputPath)
                AppLogger.Info("Saved attachment: " & outputPath)

                ' Process the file based on its type
                Dim fileExtension As String = Path.GetExtension(outputPath).ToLower()

                ' savedFiles keys are the lower-cased base names including the prefix, such as
                ' '02-report'. Dictionary.Add throws when the key is already present, and the
                ' Catch below then skips this extension step for the part. The extension is read
                ' from the saved path, so an unnamed application/pdf part saved as
                ' '...attachment_<guid>.pdf' is still extracted.
                Select Case fileExtension
                    Case ".pdf"
                        ProcessPdfFile(outputPath, outputFolder, extractedTextFiles)
                    Case ".txt", ".html", ".htm"
                        ProcessTextFile(outputPath, extractedTextFiles)
                    Case ".msg"
                        AppLogger.Info("Processing .msg file: " & outputPath)
                        ' The MHT path and each attachment extracted from the .msg are recorded.
                        ' PDFs among those attachments get text extraction, text files are listed
                        ' directly, and a .msg inside the .msg is opened one more level, keeping
                        ' only its MHT path.
                        Dim msgResult = OutlookMsgProcessor.ProcessMsgFile(outputPath, outputFolder)

                        If msgResult IsNot Nothing Then
                            extractedTextFiles.Add(msgResult.MhtPath)

                            ' Record the .mht and the attachments of the .msg file in savedFiles
                            savedFiles.Add(Path.GetFileNameWithoutExtension(msgResult.MhtPath).ToLower(), msgResult.MhtPath)
                            ' Process any attachments extracted from the .msg file
                            For Each attachmentPath As String In msgResult.AttachmentPaths
                                savedFiles.Add(Path.GetFileNameWithoutExtension(attachmentPath).ToLower(), attachmentPath)

                                Dim attachmentExtension As String = Path.GetExtension(attachmentPath).ToLower()
                                ' Process specific file types
                                Select Case attachmentExtension
                                    Case ".pdf"
                                        ProcessPdfFile(attachmentPath, outputFolder, extractedTextFiles)
                                    Case ".txt", ".html", ".htm"
                                        extractedTextFiles.Add(attachmentPath)
                                    Case ".msg"
                                        ' Handle nested .msg files if necessary
                                        Dim result As OutlookMsgProcessor.EmailContent = OutlookMsgProcessor.ProcessMsgFile(attachmentPath, outputFolder)
                                        If result IsNot Nothing Then ' Check if result is not null
                                            extractedTextFiles.Add(result.MhtPath)
                                        End If
                                End Select
                            Next
                        End If

                    Case Else
                        AppLogger.Info("No specific processing for file type: " & Path.GetExtension(outputPath))
                End Select


            Else
                AppLogger.Info($"Unsupported part type: {part.[GetType]().Name}")
            End If
        Catch ex As Exception
            AppLogger.[Error](("Error processing MIME part: " & ex.Message))
            AppLogger.Info("Stack Trace: " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Needs no instance; it only forwards to OutlookMsgProcessor.CleanupOutlookApp.
    ''' </summary>
    Public Shared Sub Cleanup()
        OutlookMsgProcessor.CleanupOutlookApp()
    End Sub

    ''' <summary>
    ''' Writes an attached message as '&lt;NN&gt;-embedded_message_&lt;guid&gt;.eml' in
    ''' outputFolder, using the current counter value. For example, after the files 02 and 03 have
    ''' been saved, it writes '04-embedded_message_&lt;guid&gt;.eml'. The message is only saved
    ''' here; ProcessEmbeddedEmlFiles later finds the file, unpacks it and deletes it.
    ''' </summary>
    Private Sub ProcessMessagePart(embeddedPart As MessagePart, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String))
        Try
            ' Save the embedded email as .eml with index
            Dim embeddedEmlName As String = $"embedded_message_{Guid.NewGuid().ToString()}.eml"
            Dim attachmentName As String = $"{attachmentCounter:D2}-{embeddedEmlName}"

            attachmentCounter += 1

            Dim embeddedEmlPath As String = GetUniqueFilePath(Path.Combine(outputFolder, attachmentName))

            Using emlStream As New FileStream(embeddedEmlPath, FileMode.Create)
                ' WriteTo serializes the inner MimeMessage as a standalone .eml, which
                ' MimeMessage.Load reads back in ProcessEmbeddedEmlFiles.
                embeddedPart.Message.WriteTo(emlStream)
            End Using

            ' Record the embedded .eml file in savedFiles
            savedFiles.Add(Path.GetFileNameWithoutExtension(embeddedEmlName).ToLower(), embeddedEmlPath)

            AppLogger.Info($"Saved embedded message as .eml: {embeddedEmlPath}")

        Catch ex As Exception


            AppLogger.[Error](($"Error processing MessagePart: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Produces the same output as ProcessMessagePart, for entities reached through their
    ''' message/rfc822 content type. The CType to MessagePart throws InvalidCastException for any
    ''' other entity type; the Catch logs it and no file is written.
    ''' </summary>
    Private Sub ProcessRFC822Message(attachment As MimeEntity, outputFolder As String, savedFiles As Dictionary(Of String, String), extractedTextFiles As List(Of String))
        Try


            ' Save the embedded email as .eml with index

            Dim rfc822Part As MessagePart = CType(attachment, MessagePart)
            Dim embeddedEmlName As String = $"embedded_message_{Guid.NewGuid().ToString()}.eml"
            Dim attachmentName As String = $"{attachmentCounter:D2}-{embeddedEmlName}"

            attachmentCounter += 1

            Dim embeddedEmlPath As String = GetUniqueFilePath(Path.Combine(outputFolder, attachmentName))

            Using emlStream As New FileStream(embeddedEmlPath, FileMode.Create)
                rfc822Part.Message.WriteTo(emlStream)
            End Using

            ' Record the embedded .eml file in savedFiles
            savedFiles.Add(Path.GetFileNameWithoutExtension(embeddedEmlName).ToLower(), embeddedEmlPath)

            AppLogger.Info($"Saved embedded RFC822 message as .eml: {embeddedEmlPath}")
        Catch ex As Exception
            AppLogger.[Error](($"Error processing RFC822 message: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new MIME message whose body is multipart/related. It holds one HTML part, made of a
    ''' header block (sender, recipients, Cc when present, subject, local date, names of attached
    ''' files) followed by bodyContent, plus each inline image as a related part. The images keep
    ''' their Content-ID, so cid: references left in the HTML by SimplifyHtml resolve to them. The
    ''' whole message is written to outputPath.
    ''' </summary>
    Public Shared Sub SaveEmailAsMht(message As MimeMessage, outputFolder As String, outputPath As String, fileName As String, bodyContent As String, inlineImages As List(Of MimePart))
        Try
            ' Create a multipart/related part to hold the HTML body and images
            Dim relatedBody As New MultipartRelated()

            ' Construct the email body HTML
            Dim body As New StringBuilder()
            body.AppendLine("<!DOCTYPE html>")
            body.AppendLine("<html><head><meta charset='utf-8'><title>Email Content</title>")
            body.AppendLine("<style>")
            body.AppendLine("body { font-family: Arial, sans-serif; }")
            body.AppendLine("table { border-collapse: collapse; }")
            body.AppendLine("td { padding: 5px; }")
            body.AppendLine("</style>")
            body.AppendLine("</head><body>")

            ' Header values are HTML-encoded, so an address such as 'Name <a@b>' shows as text
            ' instead of being read as a tag.
            body.AppendLine($"<p><strong>De:</strong> {HttpUtility.HtmlEncode(message.From.ToString())}</p>")
            body.AppendLine($"<p><strong>Para:</strong> {HttpUtility.HtmlEncode(String.Join("; ", message.To.Select(Function(x) x.ToString())))}</p>")
            If message.Cc.Count > 0 Then
                body.AppendLine($"<p><strong>Cc:</strong> {HttpUtility.HtmlEncode(String.Join("; ", message.Cc.Select(Function(x) x.ToString())))}</p>")
            End If
            body.AppendLine($"<p><strong>Assunto:</strong> {HttpUtility.HtmlEncode(message.Subject)}</p>")
            ' The date is converted to the local time zone of the machine running this code, then
            ' written as year-month-day and 24-hour time.
            body.AppendLine($"<p><strong>Data:</strong> {message.Date.ToLocalTime():yyyy-MM-dd HH:mm:ss}</p>")

            ' Only MimeParts whose disposition is 'attachment' are named here. Embedded messages
            ' and parts without a Content-Disposition header are left out of this line.
            Dim attachments = message.Attachments.Where(Function(a) Not TypeOf a Is MessagePart AndAlso TypeOf a Is MimePart AndAlso DirectCast(a, MimePart).ContentDisposition?.Disposition = "attachment")
            If attachments.Any() Then
                body.AppendLine("<p><strong>Anexos:</strong> ")
                ' HtmlEncode of a missing filename gives Nothing, which String.Join treats as
                ' empty, so such a part leaves an empty entry between the separators.
                Dim attachmentNames = attachments.Select(Function(a) HttpUtility.HtmlEncode(a.ContentDisposition?.FileName))
                body.AppendLine(String.Join("; ", attachmentNames))
                body.AppendLine("</p>")
            End If

            body.AppendLine("<hr>")

            ' Add the original HTML body content
            If Not String.IsNullOrEmpty(bodyContent) Then
                ' An empty body gets a fixed placeholder paragraph, so the area below the header
                ' rule is not blank.
                body.AppendLine(bodyContent)
            Else
                body.AppendLine("<p>Este Email Não Contem Texto</p>")
            End If
            body.AppendLine("</body></html>")

            ' Create the HTML part with our constructed body
            Dim htmlPart As New TextPart("html") With {
.Text = body.ToString()
}

            ' Add the HTML part to our multipart
            relatedBody.Add(htmlPart)

            ' Add inline images to the multipart/related structure
            For Each inlineImage As MimePart In inlineImages
                ' A generated Content-ID makes the image a valid related part, although no cid:
                ' link in the HTML points to it. The Content-ID is set on the MimePart object
                ' passed in, so the part in the source message changes as well.
                If String.IsNullOrEmpty(inlineImage.ContentId) Then
                    inlineImage.ContentId = Guid.NewGuid().ToString()
                End If
                relatedBody.Add(inlineImage)
            Next

            ' Create a new message with our multipart/related body
            Dim newMessage As New MimeMessage()
            ' Only the first sender (none when the From list is empty), To and Subject are
            ' copied, while Cc and Date appear only in the HTML header.
            newMessage.From.AddRange(message.From.Take(1))
            newMessage.To.AddRange(message.To)
            newMessage.Subject = message.Subject
            newMessage.Body = relatedBody

            ' Write the message to the file
            Using mhtStream As New FileStream(outputPath, FileMode.Create)
                ' WriteTo writes the full MIME headers and body; this MIME text is the whole
                ' content of the .mht file.
                newMessage.WriteTo(mhtStream)
            End Using

            AppLogger.Info($"{fileName} written to file: {outputPath}")

        Catch ex As Exception
            AppLogger.[Error](($"Error in SaveEmailAsMht: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' Strips the document wrapper and Outlook-specific markup so the body can sit inside the HTML
    ''' built by SaveEmailAsMht, and reduces images with a double-quoted cid: source to a bare tag.
    ''' Example: '&lt;img width="20" src="cid:logo@x" alt=""&gt;' becomes '&lt;img
    ''' src="cid:logo@x"&gt;'; images with http or single-quoted sources are left as they are. The
    ''' head pattern matches only a bare '&lt;head&gt;' tag. Callers pass only text that is not
    ''' Nothing, since Regex.Replace throws on Nothing.
    ''' </summary>
    Private Shared Function SimplifyHtml(html As String) As String
        ' Remove DOCTYPE and HTML tags
        html = Regex.Replace(html, "<!DOCTYPE[^>]*>", "", RegexOptions.IgnoreCase)
        html = Regex.Replace(html, "<html[^>]*>|</html>", "", RegexOptions.IgnoreCase)

        ' Remove head section
        html = Regex.Replace(html, "<head>.*?</head>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Remove body tags but keep content
        html = Regex.Replace(html, "<body[^>]*>|</body>", "", RegexOptions.IgnoreCase)

        ' Remove Outlook-specific comments
        html = Regex.Replace(html, "<!--\[if.*?<!\[endif\]-->", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Remove VML elements
        html = Regex.Replace(html, "<v:.*?</v:.*?>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Simplify image tags to only keep src attributes that are embedded
        html = Regex.Replace(html, "<img[^>]*src=""cid:([^""]+)""[^>]*>", "<img src=""cid:$1"">", RegexOptions.IgnoreCase)

        Return html
    End Function

    ''' <summary>
    ''' Identity is MIME type plus filename plus ContentId and the part object itself, so only
    ''' the same part met again (in BodyParts and in Attachments) counts as one.
    ''' </summary>
    Private Function GetPartIdentifier(part As MimeEntity) As String
        ' The ContentType is read without a null check. Example of a result:
        ' 'image/png_logo.png_abc@x_' followed by the identity hash of the part object.
        Dim identifier As New StringBuilder()

        ' Start with the content type
        identifier.Append(part.ContentType.MimeType)

        ' Add filename if available
        If TypeOf part Is MimePart Then
            Dim currentPart = DirectCast(part, MimePart)
            If Not String.IsNullOrEmpty(currentPart.FileName) Then
                identifier.Append("_").Append(currentPart.FileName)
            End If

            ' Add ContentId if available
            If Not String.IsNullOrEmpty(currentPart.ContentId) Then
                identifier.Append("_").Append(currentPart.ContentId)
            End If
        End If
        identifier.Append("_").Append(System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(part))

        Return identifier.ToString()
    End Function

    ''' <summary>
    ''' Returns True only for a text/plain or text/html part with no filename and no
    ''' Content-Disposition header. Example: the HTML alternative of a message gives True, so it is
    ''' skipped; a text/plain part with 'Content-Disposition: inline' gives False and is saved as a
    ''' numbered file.
    ''' </summary>
    Private Function IsLikelyEmailBody(bodyCandidate As MimePart) As Boolean
        ' Check if the content type is text-based
        If bodyCandidate.ContentType.MimeType.Equals("text/plain", StringComparison.OrdinalIgnoreCase) OrElse
       bodyCandidate.ContentType.MimeType.Equals("text/html", StringComparison.OrdinalIgnoreCase) Then

            ' Check if it has no filename (typical for email body parts)
            If String.IsNullOrEmpty(bodyCandidate.FileName) Then
                ' Additional check: body parts usually don't have a Content-Disposition
                Return bodyCandidate.ContentDisposition Is Nothing
            End If
        End If
        Return False
    End Function


    Private Shared Function GetSafeFileName(attachment As MimePart, isEmbedded As Boolean) As String
        Dim fileName As String = attachment.FileName
        If String.IsNullOrEmpty(fileName) Then
            If Not String.IsNullOrEmpty(attachment.ContentId) Then
                fileName = "inline_image_" & attachment.ContentId & GetDefaultExtension(If(attachment.ContentType IsNot Nothing, attachment.ContentType.MimeType, Nothing))
            Else
                fileName = "attachment_" & Guid.NewGuid().ToString() & GetDefaultExtension(If(attachment.ContentType IsNot Nothing, attachment.ContentType.MimeType, Nothing))
            End If
        End If

        For Each c In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(c, "_"c)
        Next

        Dim prefix As String
        If isEmbedded Then
            prefix = "9999-MSG_"
        Else
            SyncLock attachmentCounterLock
                prefix = attachmentCounter.ToString("D2") & "-"
                attachmentCounter += 1
            End SyncLock
        End If

        Return prefix & fileName
    End Function

    ''' <summary>
    ''' Recognizes the subfolders made by ProcessEmbeddedMessageContent, whose names start with
    ''' '999-MSG_'. The test is a case-sensitive substring search over the whole path, not only the
    ''' last folder name.
    ''' </summary>
    Private Shared Function IsEmbeddedEmail(outputFolder As String) As Boolean
        Return outputFolder.Contains("999-MSG")
    End Function
    ''' <summary>
    ''' Maps a MIME type to an extension by its subtype alone, so audio/mpeg and video/mpeg both
    ''' give '.mp3'. The OpenXML and OpenDocument text, spreadsheet and presentation subtypes map to
    ''' '.doc', '.xls' and '.ppt'. Nothing, a type without '/', or octet-stream give '.bin'. An
    ''' unlisted subtype becomes the extension itself: 'image/heic' gives '.heic'. The result
    ''' decides which follow-up ProcessMimePart runs, since only .pdf, .txt, .html, .htm and .msg
    ''' get one.
    ''' </summary>
    Private Shared Function GetDefaultExtension(mimeType As String) As String
        If String.IsNullOrEmpty(mimeType) Then
            Return ".bin"
        End If

        Dim parts = mimeType.Split("/"c)
        If parts.Length < 2 Then
            Return ".bin"
        End If

        Dim subType As String = parts(1).ToLower()

        Select Case subType
            ' Microsoft Office Documents
            Case "vnd.ms-outlook" : Return ".msg"
            Case "msword" : Return ".doc"
            Case "vnd.openxmlformats-officedocument.wordprocessingml.document" : Return ".doc"
            Case "vnd.ms-word.document.macroenabled.12" : Return ".doc"
            Case "vnd.ms-word.template.macroenabled.12" : Return ".doc"
            Case "vnd.oasis.opendocument.text" : Return ".doc"
            Case "rtf" : Return ".rtf"

            ' Text Files
            Case "plain", "text" : Return ".txt"
            Case "xml" : Return ".xml"
            Case "html" : Return ".html"

            ' Spreadsheets
            Case "vnd.ms-excel" : Return ".xls"
            Case "vnd.openxmlformats-officedocument.spreadsheetml.sheet" : Return ".xls"
            Case "vnd.ms-excel.sheet.macroenabled.12" : Return ".xls"
            Case "vnd.ms-excel.template.macroenabled.12" : Return ".xls"
            Case "vnd.oasis.opendocument.spreadsheet" : Return ".xls"
            Case "csv" : Return ".csv"

            ' Presentations
            Case "vnd.ms-powerpoint" : Return ".ppt"
            Case "vnd.openxmlformats-officedocument.presentationml.presentation" : Return ".ppt"

            ' PDF
            Case "pdf" : Return ".pdf"

            ' Images
            Case "jpeg", "jpg" : Return ".jpg"
            Case "png" : Return ".png"
            Case "gif" : Return ".gif"
            Case "bmp" : Return ".bmp"
            Case "svg+xml" : Return ".svg"
            Case "webp" : Return ".webp"
            Case "tiff" : Return ".tif"
            Case "x-icon" : Return ".ico"

            ' Archives
            Case "zip", "x-zip-compressed" : Return ".zip"
            Case "x-rar-compressed" : Return ".rar"
            Case "x-7z-compressed" : Return ".7z"

            ' Audio/Video
            Case "mp4" : Return ".mp4"
            Case "x-matroska" : Return ".mkv"
            Case "x-flv" : Return ".flv"
            Case "x-msvideo" : Return ".avi"
            Case "x-ms-wmv" : Return ".wmv"
            Case "mpeg" : Return ".mp3"
            Case "wav" : Return ".wav"
            Case "flac" : Return ".flac"
            Case "aac" : Return ".aac"
            Case "ogg" : Return ".ogg"

            ' Other common types
            Case "octet-stream" : Return ".bin"

            Case Else
                AppLogger.Info("Extension not explicitly supported: ." & subType & " (MIME type: " & mimeType & ")")
                Return "." & subType
        End Select
    End Function



    ''' <summary>
    ''' Writes the PDF's text to 'ojmailtemp_&lt;name&gt;_extracted.txt', whose prefix and suffix
    ''' both match CleanupTemporaryFiles, so the file is deleted once the search has run. An
    ''' unreadable PDF gives an empty or partial text file, since ExtractTextFromPDF logs the error
    ''' and returns what it has.
    ''' </summary>
    Private Sub ProcessPdfFile(filePath As String, outputFolder As String, extractedTextFiles As List(Of String))
        Try
            AppLogger.Info($"Processing PDF file: {filePath}")

            ' Extract text from PDF
            Dim extractedText As String = ExtractTextFromPDF(filePath)

            ' Save extracted text
            Dim textFileName As String = $"ojmailtemp_{Path.GetFileNameWithoutExtension(filePath)}_extracted.txt"
            Dim textFilePath As String = GetUniqueFilePath(Path.Combine(outputFolder, textFileName))
            File.WriteAllText(textFilePath, extractedText)
            extractedTextFiles.Add(textFilePath)

            AppLogger.Info($"Extracted text from PDF and saved to: {textFilePath}")
        Catch ex As Exception
            AppLogger.[Error](($"Error processing PDF file: {ex.Message}"))
        End Try
    End Sub

    ''' <summary>
    ''' Only records the path; the file is already saved, and SearchPatternsInFiles reads it later
    ''' from the folder.
    ''' </summary>
    Private Sub ProcessTextFile(filePath As String, extractedTextFiles As List(Of String))
        Try
            AppLogger.Info($"Processing text file: {filePath}")

            ' Add the text file to our list of extracted text files
            extractedTextFiles.Add(filePath)

            AppLogger.Info($"Added text file to extracted files list: {filePath}")

        Catch ex As Exception
            AppLogger.[Error](($"Error processing text file: {ex.Message}"))

        End Try
    End Sub


    ''' <summary>
    ''' iText numbers pages from 1, and each page gets a fresh SimpleTextExtractionStrategy, since a
    ''' strategy keeps the text it has already collected. Page texts are joined with no separator
    ''' between them. On an error, the text gathered so far is returned, which may be empty.
    ''' </summary>
    Private Function ExtractTextFromPDF(pdfPath As String) As String
        Dim extractedText As New StringBuilder()

        Try
            Using pdfDoc As New PdfDocument(New iText.Kernel.Pdf.PdfReader(pdfPath))
                Dim numberOfPages As Integer = pdfDoc.GetNumberOfPages()
                Dim pageNum As Integer

                For pageNum = 1 To numberOfPages
                    Dim currentPage As iText.Kernel.Pdf.PdfPage = pdfDoc.GetPage(pageNum)
                    Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                    extractedText.Append(PdfTextExtractor.GetTextFromPage(currentPage, strategy))
                Next
            End Using
        Catch ex As Exception
            AppLogger.[Error](($"Error extracting text from PDF: {ex.Message}"))
        End Try

        Return extractedText.ToString()
    End Function


    ''' <summary>
    ''' Runs every pattern from regex_nuipc.txt and then regex_ref.txt first over the subject and
    ''' body, then over each readable file directly in outputFolder (subfolders are not read). PDFs
    ''' go through ExtractTextFromPDF, and .txt, .html, .htm and .mht files are read as raw text.
    ''' The file name is passed as the subject, so names are searched as well.
    ''' </summary>
    Private Sub SearchPatternsInFiles(outputFolder As String, itemSubject As String, itemBody As String)


        ' Each line of the two files is one pattern. ReadAllLines throws when a file is missing,
        ' and the caller's Catch then ends this email's search.
        Dim patterns_nuipc As String() = File.ReadAllLines(Path.Combine(InstallationManager.ConfigPath, "regex_nuipc.txt"))
        ' patterns_ref is the list passed as SearchPattern's patterns_ref, so regex_ref.txt
        ' matches go to lstResultsRef and regex_nuipc.txt matches go to lstResults.
        Dim patterns_ref As String() = File.ReadAllLines(Path.Combine(InstallationManager.ConfigPath, "regex_ref.txt"))

        ' Combine both arrays
        Dim searchPatterns As String()
        ' nuipc patterns come first; a pattern listed in both files is run twice, and
        ' SearchPattern sends both runs to lstResultsRef.
        searchPatterns = patterns_nuipc.Concat(patterns_ref).ToArray()
        For Each strPattern In searchPatterns

            SearchPattern(strPattern, itemSubject, itemBody, Me.myFormInstance, patterns_ref, False)

        Next

        ' Search in all attachment files in the output folder
        For Each filePath As String In Directory.GetFiles(outputFolder)
            ' The text files here include 001-email.mht and the ojmailtemp_ extracts, so a match
            ' in the body or in a PDF can be found more than once; UpdateUI lists each match text
            ' only once.
            Dim fileExtension As String = Path.GetExtension(filePath).ToLower()
            If fileExtension = ".pdf" Then
                ' Extract text from PDF attachments
                Dim attachmentText As String = ExtractTextFromPDF(filePath)
                ' Search in the text extracted from the PDF
                For Each strPattern In searchPatterns
                    SearchPattern(strPattern, Path.GetFileName(filePath), attachmentText, Me.myFormInstance, patterns_ref, True)
                Next
            ElseIf fileExtension = ".txt" OrElse fileExtension = ".html" OrElse fileExtension = ".htm" OrElse fileExtension = ".mht" Then
                ' For text-based attachments, read and search within them directly
                Dim attachmentText As String = File.ReadAllText(filePath)
                For Each strPattern In searchPatterns
                    SearchPattern(strPattern, Path.GetFileName(filePath), attachmentText, Me.myFormInstance, patterns_ref, True)

                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends a pattern's matches to lstResultsRef when the pattern appears in patterns_ref, and to
    ''' lstResults otherwise. The two texts searched are the subject or file name and the body or
    ''' file text, and PatternMatcher.FindNormalizedMatches returns the set of match strings.
    ''' Returns True when that set is non-empty, even if every match was already listed.
    ''' </summary>
    Public Function SearchPattern(strPattern As String, strSubject As String, strBody As String, myForm As frmPesquisaN, patterns_ref As String(), isAttachment As Boolean) As Boolean
        Dim listControl As ListBox
        If patterns_ref.Contains(strPattern) Then
            listControl = myForm.lstResultsRef
        Else
            listControl = myForm.lstResults
        End If

        Dim regexMatches As HashSet(Of String) = PatternMatcher.FindNormalizedMatches(strPattern, {strSubject, strBody})
        Dim matchesFound As Boolean = regexMatches.Count > 0

        ' Controls may be changed only on the thread that created them. Invoke runs UpdateUI there
        ' and waits until it has finished before this method returns.
        If myForm.InvokeRequired Then
            myForm.Invoke(Sub() UpdateUI(myForm, listControl, regexMatches))
        Else
            UpdateUI(myForm, listControl, regexMatches)
        End If

        Return matchesFound
    End Function

    ''' <summary>
    ''' Adds each match that is not already in the list, so repeated finds across the subject, body
    ''' and files show once. Items.Contains compares by Equals, so 'ABC' and 'abc' become two
    ''' entries.
    ''' </summary>
    Private Sub UpdateUI(myForm As frmPesquisaN, listControl As ListBox, matches As HashSet(Of String))


        For Each matchText As String In matches
            If Not listControl.Items.Contains(matchText) Then
                listControl.Items.Add(matchText)
            End If
        Next

        ' The detail box shows the first list entry in upper case, not the newest. With 'x1'
        ' listed before 'y2', the box keeps showing 'X1'. Each box is set only when its own list
        ' was the one passed in.
        If listControl Is myForm.lstResultsRef AndAlso myForm.lstResultsRef.Items.Count > 0 Then
            myForm.txtResultDetailsRef.Text = myForm.lstResultsRef.Items(0).ToString().ToUpper()
        End If

        If listControl Is myForm.lstResults AndAlso myForm.lstResults.Items.Count > 0 Then
            myForm.txtResultDetails.Text = myForm.lstResults.Items(0).ToString().ToUpper()
        End If
    End Sub

    ''' <summary>
    ''' Returns filePath when no file exists there, and otherwise appends _1, _2, and so on before
    ''' the extension until a free name is found. The path is first cut to 255 characters. Each
    ''' candidate is built from the untruncated base name, so suffixes do not pile up: with
    ''' 'out\02-a.pdf' taken the result is '02-a_1.pdf', and with that taken too it is '02-a_2.pdf',
    ''' not '02-a_1_2.pdf'.
    ''' </summary>
    Private Function GetUniqueFilePath(filePath As String) As String
        Dim dirName As String = Path.GetDirectoryName(filePath)
        Dim filenameWithoutExt As String = Path.GetFileNameWithoutExtension(filePath)
        Dim extension As String = Path.GetExtension(filePath)
        Dim index As Integer = 1

        ' First, truncate the original file name if necessary
        filePath = TruncateFilePath(filePath, 255)

        While File.Exists(filePath)
            ' The base name is shortened before the suffix is added, so the suffix stays and the
            ' new file path is also within the 255 character limit
            Dim newFilename As String = Path.GetFileNameWithoutExtension(TruncateFilePath(Path.Combine(dirName, filenameWithoutExt & extension), 255 - $"_{index}".Length))
            ' With index 1 the budget is 255 - 2 = 253 characters before the '_1' is added; with
            ' index 10 it is 252.
            filePath = Path.Combine(dirName, $"{newFilename}_{index}{extension}")
            index += 1
        End While

        Return filePath
    End Function

    ''' <summary>
    ''' Shortens only the base file name so that the whole path fits in maxLength; the directory and
    ''' the extension are kept. It throws ArgumentException when the directory and extension leave
    ''' no room. GetUniqueFilePath does not catch this, so it reaches the caller's Catch.
    ''' </summary>
    Private Function TruncateFilePath(filePath As String, maxLength As Integer) As String
        If filePath.Length <= maxLength Then
            Return filePath
        End If

        Dim dir As String = Path.GetDirectoryName(filePath)
        Dim fileName As String = Path.GetFileName(filePath)
        Dim extension As String = Path.GetExtension(fileName)
        Dim fileNameWithoutExt As String = Path.GetFileNameWithoutExtension(fileName)

        ' Calculate the maximum length for the filename without its extension
        Dim maxFileNameLength As Integer = maxLength - dir.Length - extension.Length - 1 ' -1 for the directory separator

        ' Example: maxLength 255, a 200-character directory and '.pdf' leave 255 - 200 - 4 - 1 =
        ' 50 characters for the base name. A 240-character directory with '.docx' leaves 9.
        If maxFileNameLength < 1 Then
            Throw New ArgumentException("Path is too long to truncate")
        End If

        ' Truncate the filename if necessary
        Dim truncatedFileName As String = fileNameWithoutExt.Substring(0, Math.Min(fileNameWithoutExt.Length, maxFileNameLength))

        Return Path.Combine(dir, truncatedFileName & extension)
    End Function

    ''' <summary>
    ''' Deletes, in outputFolder and all its subfolders, the files whose names mark them as
    ''' temporary: names starting with ojmailtemp_ or temp_inline_, names ending in _extracted.txt,
    ''' and .jpg, .jpeg and .png files whose names start with 'image'. Saved attachments carry a
    ''' numbered or 9999-MSG_ prefix, so '02-image001.png' does not match and stays. Each failed
    ''' delete is logged and the loop goes on.
    ''' </summary>
    Private Sub CleanupTemporaryFiles(outputFolder As String)
        Try
            ' Delete all files with specific prefixes and suffixes
            For Each filePath As String In Directory.GetFiles(outputFolder, "*", SearchOption.AllDirectories)
                Dim fileName As String = Path.GetFileName(filePath)
                ' AndAlso binds tighter than OrElse, so the extension test applies only to the
                ' 'image' prefix. StartsWith and EndsWith are case-sensitive here, so 'Image1.JPG'
                ' is kept.
                If fileName.StartsWith("ojmailtemp_") OrElse
                   fileName.EndsWith("_extracted.txt") OrElse
                   fileName.StartsWith("temp_inline_") OrElse
                   fileName.StartsWith("image") AndAlso (fileName.EndsWith(".jpg") OrElse fileName.EndsWith(".png") OrElse fileName.EndsWith(".jpeg")) Then
                    Try
                        File.Delete(filePath)
                        AppLogger.Info($"Deleted temporary file: {filePath}")
                    Catch ex As Exception
                        AppLogger.[Error]($"Error deleting temporary file {filePath}: {ex.Message}")
                    End Try
                End If
            Next
        Catch ex As Exception
            AppLogger.[Error]($"Error in CleanupTemporaryFiles: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Unpacks every .eml under outputFolder, including those in subfolders. Each one is loaded,
    ''' handled by ProcessEmbeddedMessageContent and then deleted. ProcessEmbeddedMessageContent
    ''' catches its own errors, so a file whose content failed is still deleted; only a load failure
    ''' or a failed delete leaves the file in place, and either is logged.
    ''' </summary>
    Private Sub ProcessEmbeddedEmlFiles(outputFolder As String)
        Dim embeddedEmlFiles As String() = Directory.GetFiles(outputFolder, "*", SearchOption.AllDirectories).Where(Function(f) Path.GetExtension(f).ToLower() = ".eml").ToArray()
        For Each emlFile As String In embeddedEmlFiles
            Try
                AppLogger.Info($"Processing embedded EML file: {emlFile}")
                Dim embeddedMessage As MimeMessage = MimeMessage.Load(emlFile)

                ProcessEmbeddedMessageContent(embeddedMessage, outputFolder, emlFile)

                ' Delete the embedded .eml file
                File.Delete(emlFile)
                AppLogger.Info($"Deleted embedded EML file: {emlFile}")
            Catch ex As Exception
                AppLogger.[Error](($"Error processing embedded EML file {emlFile}: {ex.Message}"))
            End Try
        Next
        ' An attached email's own attached emails are moved up here while it is processed: take them too.
        If Directory.GetFiles(outputFolder, "*", SearchOption.AllDirectories).Where(Function(f) Path.GetExtension(f).ToLower() = ".eml").Except(embeddedEmlFiles).Any() Then ProcessEmbeddedEmlFiles(outputFolder)
    End Sub

    ''' <summary>
    ''' Unpacks one attached email like the top-level one, but inside a temporary '999-MSG_'
    ''' subfolder. Its parts get the 9999-MSG_ prefix, its MHT is named 999-MSG_email.mht, and its
    ''' patterns are searched over that folder only. The Finally then deletes temporary files, moves
    ''' everything into outputFolder and removes the subfolder, so the main folder ends up flat.
    ''' There is no S/MIME branch, and the body stays empty when there is neither HtmlBody nor
    ''' TextBody.
    ''' </summary>
    Private Sub ProcessEmbeddedMessageContent(message As MimeMessage, outputFolder As String, emlFilePath As String)
        Dim extractedTextFiles As New List(Of String)()
        Dim savedFiles As New Dictionary(Of String, String)()
        Dim embeddedOutputFolder As String = String.Empty

        Try
            ' Create a new folder for the embedded message content with a different naming convention
            embeddedOutputFolder = Path.Combine(outputFolder, $"999-MSG_{Path.GetFileNameWithoutExtension(emlFilePath)}")
            ' Example: '04-embedded_message_<guid>.eml' gives the folder
            ' '999-MSG_04-embedded_message_<guid>', which IsEmbeddedEmail recognizes, so the parts
            ' saved inside are named with the 9999-MSG_ prefix.
            Directory.CreateDirectory(embeddedOutputFolder)

            ' Get the embedded message details
            Dim subject As String = message.Subject
            Dim bodyContent As String = String.Empty

            ' Log embedded message details
            AppLogger.Info($"Processing embedded email: Subject: {subject}")
            AppLogger.Info($"From: {message.From}")
            AppLogger.Info($"To: {String.Join(", ", message.To)}")
            AppLogger.Info($"Date: {message.Date}")

            ' Get the HTML body content
            If message.HtmlBody IsNot Nothing Then
                ' Unlike the top-level email, the HTML body is used as is: there is no
                ' SimplifyHtml. Plain text is encoded and wrapped in <pre> as there.
                bodyContent = message.HtmlBody
            ElseIf message.TextBody IsNot Nothing Then
                bodyContent = "<pre>" & HttpUtility.HtmlEncode(message.TextBody) & "</pre>"
            End If

            ' Handle both regular and embedded email processing
            Dim processedParts As New HashSet(Of String)()
            Dim inlineImages As New List(Of MimePart)()

            ' Process all MIME parts in the embedded message
            For Each part As MimeEntity In message.BodyParts
                ' Messages attached to this email are written by ProcessMessagePart with the next
                ' value of the shared counter, which is not reset here. After the move they are
                ' .eml files in outputFolder, and the next pass of ProcessEmbeddedEmlFiles handles
                ' them.
                ProcessPart(part, embeddedOutputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next

            For Each part As MimeEntity In message.Attachments
                ProcessPart(part, embeddedOutputFolder, savedFiles, extractedTextFiles, processedParts, inlineImages)
            Next

            ' Save the embedded email content with appropriate processing
            Dim emailMhtPath As String = GetUniqueFilePath(Path.Combine(embeddedOutputFolder, "999-MSG_email.mht"))
            ' The name is fixed, so after the move a second embedded email's copy becomes
            ' 999-MSG_email_1.mht in the main folder.
            SaveEmailAsMht(message, embeddedOutputFolder, emailMhtPath, "999-MSG_email.mht", bodyContent, inlineImages)

            ' Search for patterns in files of the embedded message content
            SearchPatternsInFiles(embeddedOutputFolder, subject, bodyContent)

        Catch ex As Exception
            AppLogger.[Error](($"Error processing embedded email content: {ex.Message}"))
            AppLogger.Info($"Stack Trace: {ex.StackTrace}")
        Finally
            ' The search has already run by now, so the moved files are not searched again in the
            ' main folder, whose own search ran earlier. The folder path is empty only if it could
            ' not be built, in which case there is nothing to clean or move.
            If Not String.IsNullOrEmpty(embeddedOutputFolder) Then

                ' Clean up any remaining temporary files before moving
                CleanupTemporaryFiles(embeddedOutputFolder)

                ' Move files from embedded folder to main output folder
                MoveFilesToMainFolder(embeddedOutputFolder, outputFolder)

                ' Remove the embedded email folder
                Try
                    Directory.Delete(embeddedOutputFolder, True)
                    AppLogger.Info($"Deleted temporary folder: {embeddedOutputFolder}")
                Catch ex As Exception
                    AppLogger.[Error](($"Error deleting temporary folder {embeddedOutputFolder}: {ex.Message}"))
                End Try


            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves each file into destinationFolder, renamed by GetUniqueFilePath when the name is taken,
    ''' and sends subfolders to a folder of the same name under the destination. An exception ends
    ''' the work for this folder, and the recursive Directory.Delete in
    ''' ProcessEmbeddedMessageContent then removes whatever is left.
    ''' </summary>
    Private Sub MoveFilesToMainFolder(sourceFolder As String, destinationFolder As String)
        Try
            ' Move individual files
            For Each filePath As String In Directory.GetFiles(sourceFolder)
                Dim destFile = Path.Combine(destinationFolder, Path.GetFileName(filePath))
                File.Move(filePath, GetUniqueFilePath(destFile))
                AppLogger.Info($"Moved file: {filePath} to {destFile}")
            Next

            ' Recursively move files from subdirectories
            For Each subFolder As String In Directory.GetDirectories(sourceFolder)
                Dim destDir = Path.Combine(destinationFolder, Path.GetFileName(subFolder))
                MoveFilesToMainFolder(subFolder, destDir)
            Next
        Catch ex As Exception
            AppLogger.[Error]($"Error moving files from {sourceFolder} to {destinationFolder}: {ex.Message}")
        End Try
    End Sub
End Class
