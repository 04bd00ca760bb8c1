' Builds email messages and either sends them by SMTP through a remote server record or opens them
' as a prefilled new message in a running Outlook client. Callers fill the recipient lists,
' subject, body and attachments through the Add and Attach methods and the properties, then call
' Send or OpenOutlookMessage, which both read that shared state. Send loads the remote server row
' once into a field and calls TrySend per attempt; TrySend builds, sends and disposes the
' MailMessage. When a test address is configured, both paths send only to it (alert emails aside)
' and append a note listing the intended addresses. Failures come back as a JobHelperResult,
' success as Nothing.
Imports MIRELIA.Common.DAL
Imports System.Net.Mail
Imports System.IO
Imports System.Text
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Interfaces

Namespace Global.MIRELIA.Common.Helpers

#Region " Class "

    Public Class EmailHelper

#Region " Member Variables "

        ''' <summary>
        ''' Remote server record ID that Send uses to load the SMTP settings; the constructor falls
        ''' back to the main email server, so it is never Nothing after construction.
        ''' </summary>
        Private ReadOnly _emailRemoteServerID As Integer?
        ''' <summary>
        ''' Primary To recipients; they also drive HasRecipient and IsAlertEmail and, in Outlook
        ''' mode, the address part before the "?".
        ''' </summary>
        Private ReadOnly _recipientList As New List(Of MailAddress)
        Private ReadOnly _ccList As New List(Of MailAddress)
        Private ReadOnly _bccList As New List(Of MailAddress)
        Private ReadOnly _replyToList As New List(Of MailAddress)

        ''' <summary>
        ''' Report attachments: TrySend attaches their MemoryStream, while OpenOutlookMessage writes
        ''' their ByteData to the temp folder.
        ''' </summary>
        Private ReadOnly _reportAttachments As New List(Of EmailReportAttachment)

        ''' <summary>
        ''' Remote server row; Send fills it on first use when the constructor was given none, and
        ''' TrySend reads Rows(0) from it, so Send must run before TrySend.
        ''' </summary>
        Private _emailRemoteServerCacheItem As DAL.Framework.CacheItem

        Private _errorPrefix As String

#End Region

#Region " Properties "

        Public Property Subject As String
        Public Property Body As String
        ''' <summary>
        ''' An attachment whose Content is Nothing is read from FileName at send time, and the bytes
        ''' are then stored back in Content.
        ''' </summary>
        Public Property Attachments As New List(Of EmailAttachment)
        Public Property IsHighPriority As Boolean
        ''' <summary>
        ''' Checked only by OpenOutlookMessage, where it allows opening a message with an empty To
        ''' list.
        ''' </summary>
        Public Property IsAllowBlankRecipient As Boolean
        ''' <summary>
        ''' When True, TrySend leaves out the remote server's email signature.
        ''' </summary>
        Public Property IsHideFooter As Boolean

        Public ReadOnly Property HasRecipient As Boolean
            Get
                Return (_recipientList.Count > 0)
            End Get
        End Property

        Public ReadOnly Property HasCCRecipient As Boolean
            Get
                Return (_ccList.Count > 0)
            End Get
        End Property

        Public ReadOnly Property HasBCCRecipient As Boolean
            Get
                Return (_bccList.Count > 0)
            End Get
        End Property

        ''' <summary>
        ''' True only for exactly one To recipient equal to APSV.AlertEmailAddress; such mail goes
        ''' to its real recipients even when a test address is set.
        ''' </summary>
        Private ReadOnly Property IsAlertEmail As Boolean
            Get
                Return ((_recipientList.Count = 1) AndAlso (_recipientList(0).Address = APSV.AlertEmailAddress))
            End Get
        End Property

        Public Property ErrorPrefix As String
            Get
                ' With no prefix set, the default embeds the current Subject, e.g. "An error
                ' occurred while sending the email 'Invoice'"; TrySend puts it before the
                ' exception text.
                Return If(_errorPrefix, $"An error occurred while sending the email '{Subject}'")
            End Get
            Set(value As String)
                _errorPrefix = value
            End Set
        End Property

#End Region

#Region " Constructor "

        ''' <summary>
        ''' A cache item passed here is used by Send as given, skipping the database lookup along
        ''' with its Success and single-row checks.
        ''' </summary>
        Public Sub New(Optional remoteServerID As Integer? = Nothing, Optional remoteServerCacheItem As DAL.Framework.CacheItem = Nothing)
            ' The main email server is used when no ID is given.
            _emailRemoteServerID = If(remoteServerID, DAL.Constants.Enums.RemoteServer.MainEmail)
            _emailRemoteServerCacheItem = remoteServerCacheItem
        End Sub

#End Region

#Region " Public Method(s) "

        Public Function Send(Optional isBodyHtml As Boolean = True, Optional timeout As Integer? = Nothing, Optional attempts As Integer = 2) As Structures.JobHelperResult
            ' The lookup happens only once; after it the row stays in the field, so later Send
            ' calls on the same helper reuse it.
            If _emailRemoteServerCacheItem Is Nothing Then
                _emailRemoteServerCacheItem = APSV.DataLayer.RemoteServer.Get(_emailRemoteServerID, Nothing)
                If Not _emailRemoteServerCacheItem.Success Then
                    Return New Structures.JobHelperResult(_emailRemoteServerCacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
                End If

                If Not _emailRemoteServerCacheItem.IsSingleRow Then
                    Return New Structures.JobHelperResult($"The Email Remote Server record could not be found.", Nothing, False, Nothing)
                End If
            End If

            ' Any one of the To, CC or BCC lists is enough; reply-to addresses alone do not count.
            If Not HasRecipient AndAlso Not HasCCRecipient AndAlso Not HasBCCRecipient Then
                Return New Structures.JobHelperResult($"The email could not be sent because there are no email recipients", Nothing, False, Nothing)
            End If

            Dim result As Structures.JobHelperResult = Nothing
            ' A result whose IsCriticalError is False ends the loop and Send returns Nothing; only
            ' a critical result is retried after a one-second pause. With attempts = 2 and two
            ' critical results, the second is returned; with attempts of zero or less the loop
            ' never runs and Nothing is returned.
            For i = 1 To attempts
                result = TrySend(isBodyHtml, timeout)
                If result.IsCriticalError = False Then Return Nothing

                Threading.Thread.Sleep(1000)
            Next

            Return result
        End Function

        Public Sub AddRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' The address doubles as display name when none is given; a Nothing address is
            ' ignored, and an address MailAddress cannot parse throws out of this method.
            If displayName Is Nothing Then displayName = emailAddress
            If emailAddress IsNot Nothing Then
                _recipientList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        Public Sub AddCCRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' Same rules as AddRecipient, for the CC list.
            If displayName Is Nothing Then displayName = emailAddress
            If emailAddress IsNot Nothing Then
                _ccList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        Public Sub AddBCCRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' Same rules as AddRecipient, for the BCC list.
            If displayName Is Nothing Then displayName = emailAddress
            If emailAddress IsNot Nothing Then
                _bccList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        Public Sub AddReplyToRecipient(emailAddress As String, Optional displayName As String = Nothing)
            ' Same rules as AddRecipient, for the reply-to list, which TrySend copies to the
            ' message's ReplyToList.
            If displayName Is Nothing Then displayName = emailAddress
            If emailAddress IsNot Nothing Then
                _replyToList.Add(New MailAddress(emailAddress, displayName))
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing once the report is wrapped for attachment; a CacheItemException raised
        ''' while building the attachment is reported with its user message, any other exception
        ''' with its message.
        ''' </summary>
        Public Function AttachPDFReport(report As IReport) As Structures.JobHelperResult
            Try
                _reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF))
            Catch ex As Structures.CacheItemException
                Return New Structures.JobHelperResult($"An error occurred while generating report data: {ex.UserErrorMessage}", Nothing, False, Nothing)
            Catch ex As Exception
                Return New Structures.JobHelperResult($"An error occurred while attaching the report: {ex.Message}", Nothing, False, Nothing)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Same pattern as AttachPDFReport, with the XLSX file type.
        ''' </summary>
        Public Function AttachExcelReport(report As IReport) As Structures.JobHelperResult
            Try
                _reportAttachments.Add(New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.XLSX))
            Catch ex As Structures.CacheItemException
                Return New Structures.JobHelperResult($"An error occurred while getting report data: {ex.UserErrorMessage}", Nothing, False, Nothing)
            Catch ex As Exception
                Return New Structures.JobHelperResult($"An error occurred while generating the report: {ex.Message}", Nothing, False, Nothing)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Only the path is stored; the file is read when the message is sent or opened, so it must
        ''' still exist then.
        ''' </summary>
        Public Sub AddAttachment(filePath As String)
            Dim attachment As New EmailAttachment() With {.FileName = filePath, .Content = Nothing}
            Attachments.Add(attachment)
        End Sub

        ''' <summary>
        ''' Content is given, so FileName here only names the attachment; TrySend uses its file-name
        ''' part.
        ''' </summary>
        Public Sub AddAttachment(fileName As String, content As Byte())
            Dim attachment As New EmailAttachment() With {.FileName = fileName, .Content = content}
            Attachments.Add(attachment)
        End Sub

        Public Function AddRecipientData(cacheItem As DAL.Framework.CacheItem,
                                         emailAddressColumn As String,
                                         Optional displayNameColumn As String = Nothing,
                                         Optional isCCColumn As String = Nothing,
                                         Optional isBCCColumn As String = Nothing,
                                         Optional isReplyToColumn As String = Nothing) As Structures.JobHelperResult
            If Not cacheItem.Success Then
                Return New Structures.JobHelperResult(cacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
            End If

            ' The display name falls back to the address column, so each row's address is also its
            ' name unless a separate column is given.
            If displayNameColumn Is Nothing Then displayNameColumn = emailAddressColumn
            Try
                For Each dr As DataRow In cacheItem.Data.Rows
                    Dim emailAddress As String = dr.Field(Of String)(emailAddressColumn)
                    ' Rows with a null address are skipped without error.
                    If emailAddress Is Nothing Then Continue For

                    Dim displayName As String = dr.Field(Of String)(displayNameColumn)
                    Dim mailAddress As New MailAddress(emailAddress, displayName)

                    ' Each row goes to one list only, checked in the order CC, BCC, reply-to, then
                    ' To. A row with both its CC and BCC flags True lands in CC only; a row with
                    ' no flag columns given, or all flags False, lands in To.
                    If (isCCColumn IsNot Nothing) AndAlso dr.Field(Of Boolean)(isCCColumn) Then
                        _ccList.Add(mailAddress)
                        Continue For
                    End If

                    If (isBCCColumn IsNot Nothing) AndAlso dr.Field(Of Boolean)(isBCCColumn) Then
                        _bccList.Add(mailAddress)
                        Continue For
                    End If

                    If (isReplyToColumn IsNot Nothing) AndAlso dr.Field(Of Boolean)(isReplyToColumn) Then
                        _replyToList.Add(mailAddress)
                        Continue For
                    End If

                    _recipientList.Add(mailAddress)
                Next
            Catch ex As Exception
                ' A bad address or a null flag value (Field(Of Boolean) cannot cast DBNull) stops
                ' the loop here, and rows already processed stay in the lists.
                Return New Structures.JobHelperResult($"An error occurred while generating the recipient list:{vbNewLine}{vbNewLine}" & ex.Message, Nothing, False, Nothing)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Opens a new Outlook message prefilled through the /m command-line switch instead of
        ''' sending it; the test address here comes from the Config row, not from the remote server
        ''' row that TrySend uses.
        ''' </summary>
        Public Function OpenOutlookMessage() As Structures.JobHelperResult
            Dim configCacheItem As DAL.Silos.Config.CacheItem = APSV.DataLayer.Config.Get(Nothing)
            If Not configCacheItem.Success Then Return New Structures.JobHelperResult(configCacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
            If Not configCacheItem.IsSingleRow Then Return New Structures.JobHelperResult($"The Config record could not be found.", Nothing, False, Nothing)

            Dim attachmentList As New List(Of String)

            Dim testEmailAddress As MailAddress = Nothing
            If Not String.IsNullOrEmpty(configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS)) Then
                testEmailAddress = New MailAddress(configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.TESTEMAILADDRESS))
            End If

            For Each fi As EmailAttachment In Attachments
                ' Only path-based attachments are copied to the temp folder and passed to Outlook;
                ' attachments given as bytes are not added to the list. The bytes read are kept in
                ' Content.
                If fi.Content Is Nothing Then
                    Dim br As New BinaryReader(File.OpenRead(fi.FileName))
                    Dim buffer As Byte() = br.ReadBytes(CInt(br.BaseStream.Length))
                    fi.Content = buffer
                    br.Close()
                    br.Dispose()

                    ' Path.Combine returns fi.FileName unchanged when it is already a rooted path,
                    ' so only a relative name lands in the temp folder.
                    Dim copyAttachment As String = Path.Combine(Path.GetTempPath(), fi.FileName)
                    File.WriteAllBytes(copyAttachment, buffer)

                    attachmentList.Add(copyAttachment)
                End If
            Next

            For Each reportAttachment As EmailReportAttachment In _reportAttachments
                Dim copyAttachment As String = Path.Combine(Path.GetTempPath(), reportAttachment.FileName)
                ' copyAttachment is already rooted in the temp folder, so the outer Path.Combine
                ' returns it unchanged.
                File.WriteAllBytes(Path.Combine(Path.GetTempPath(), copyAttachment), reportAttachment.ByteData)

                attachmentList.Add(copyAttachment)
            Next

            ' Outlook's /a switch takes one file, so two or more attachments of either kind fail
            ' here, after their temp copies have been written.
            If attachmentList.Count > 1 Then
                Return (New Structures.JobHelperResult("Only one Attachment is supported", Nothing, False, Nothing))
            End If

            Try
                ' Without a live database or a live build, a test address must exist; otherwise
                ' opening is refused.
                If Not configCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Config.Fields.ISLIVEDATABASE) AndAlso testEmailAddress Is Nothing Then
                    Return New Structures.JobHelperResult("A Test Email Address must be configured for a non-Live database", Nothing, False, Nothing)
                End If

                If Not APSV.IsLiveBuild AndAlso testEmailAddress Is Nothing Then
                    Return New Structures.JobHelperResult("A Test Email Address must be configured for a non-Live build", Nothing, False, Nothing)
                End If

                Dim sessionId As Integer = Process.GetCurrentProcess.SessionId
                ' Only an Outlook process in the caller's session counts; its executable path is
                ' reused below to launch the message.
                Dim outlookProcess As Process = GetOutlookProcess(sessionId)

                If outlookProcess Is Nothing Then
                    ' When none runs, Outlook is started and the lookup repeated at once, without
                    ' waiting; if the new process is not yet listed, the failure below is
                    ' returned.
                    Process.Start("outlook.exe")
                    outlookProcess = GetOutlookProcess(sessionId)
                End If

                If outlookProcess Is Nothing Then Return New Structures.JobHelperResult("Unable to connect to Outlook for the current User", Nothing, False, Nothing)

                Dim subject As String = ""
                If Not String.IsNullOrEmpty(Me.Subject) Then
                    ' Ampersands become %26 so they don't split the subject into extra parameters;
                    ' the Subject property itself keeps the escaped text afterwards.
                    Me.Subject = Me.Subject.Replace("&", "%26")
                    subject = "&subject=" & Me.Subject
                End If

                Dim body = ""
                If Not String.IsNullOrEmpty(Me.Body) Then
                    ' Same escaping for the body, which also stays in the Body property.
                    Me.Body = Me.Body.Replace("&", "%26")
                    body = "&body=" & Me.Body
                End If

                Dim testToAddress As String = ""
                If _recipientList.Count > 0 Then
                    For Each adr As MailAddress In _recipientList
                        If (testToAddress <> "") Then testToAddress = testToAddress & ";"
                        testToAddress = testToAddress & adr.Address.ToString
                    Next
                    If (testToAddress <> "") Then testToAddress = testToAddress & "?"
                ElseIf IsAllowBlankRecipient = False Then
                    Return (New Structures.JobHelperResult("You must enter at least one recipient", Nothing, False, Nothing))
                End If

                Dim testToCC As String = "cc="
                If _ccList.Count > 0 Then
                    For Each adr As MailAddress In _ccList
                        testToCC = testToCC & adr.Address.ToString & ";"
                    Next
                Else
                    testToCC = testToCC & ";"
                End If

                Dim testToBCC As String = ""
                For Each adr As MailAddress In _bccList
                    If testToBCC = "" Then
                        testToBCC = "&bcc="
                    Else
                        testToBCC = testToBCC & ";"
                    End If
                    testToBCC = testToBCC & adr.Address.ToString
                Next

                ' With a test address, a note listing the intended addresses is appended to the
                ' body; it is built from the parts above, so their markers are stripped below.
                If testEmailAddress IsNot Nothing Then

                    Dim testLine As String = ""
                    testLine = testLine & String.Format($"{vbNewLine}A TEST EMAIL ADDRESS HAS BEEN CONFIGURED.")
                    testLine = testLine & String.Format($"{vbNewLine}{vbNewLine}This email is addressed to: {testToAddress}")

                    If testToCC <> "" Then testLine = testLine & String.Format($"{vbNewLine}This email is addressed in cc to: {testToCC}")
                    If testToBCC <> "" Then testLine = testLine & String.Format($"{vbNewLine}This email is addressed in bcc to: {testToBCC}")

                    testLine = testLine & String.Format($"{vbNewLine}This email has only been sent to: {testEmailAddress.Address}")

                    ' In the note, a space after each ";" lets the addresses wrap, and the "?",
                    ' "&bcc=" and "cc=" markers are removed so the lists read plainly.
                    testLine = testLine.Replace(";", ";%20")
                    testLine = testLine.Replace("?", "")
                    testLine = testLine.Replace("&bcc=", "")
                    testLine = testLine.Replace("cc=", "")

                    body = body & testLine

                End If

                If testEmailAddress IsNot Nothing AndAlso Not IsAlertEmail Then
                    testToAddress = String.Format($"{testEmailAddress.Address}?")
                    testToCC = "cc=;"
                    testToBCC = ""
                End If

                Dim str As String = testToAddress & testToCC & testToBCC & subject & body
                str = str.Replace(" ", "%20")
                str = str.Replace(vbNewLine, "%0D")
                str = str.Replace(",", "%2C")
                str = str.Replace("""", "%22")

                str = " /c ipm.note /m " & str
                If attachmentList.Count > 0 Then
                    str = str & " /a "
                    str = str & Chr(34) & attachmentList(0) & Chr(34)
                End If

                Dim oproc As Process = New Process
                ' Outlook is started from the executable path of the running Outlook process; the
                ' path is given as it is (Process.Start finds a path with spaces by itself, while
                ' quotes around it make Mono's Process.Start miss the file).
                oproc.StartInfo.FileName = outlookProcess.Modules(0).FileName
                oproc.StartInfo.Arguments = str
                oproc.Start()
                ' Disposing the Process object releases only its handle; the Outlook window stays
                ' open.
                oproc.Dispose()

            Catch ex As Exception
                ' Any exception while checking, building or launching, such as reading the Outlook
                ' process module, comes back as a failure result.
                Return (New Structures.JobHelperResult("Unable to connect to Outlook for the current User: " & ex.Message, Nothing, False, Nothing))
            End Try

            Return Nothing
        End Function

#End Region

#Region " Private Method(s) "

        ''' <summary>
        ''' Builds and sends one MailMessage from the remote server row; Send calls it once per
        ''' attempt. Returns Nothing on success and a failure result otherwise; once the client
        ''' exists, the Finally block disposes the message, its attachments and the client.
        ''' </summary>
        Private Function TrySend(Optional ByRef isBodyHtml As Boolean = True, Optional timeout As Integer? = Nothing) As Structures.JobHelperResult
            ' Reads Rows(0) of the remote server row that Send loaded or the constructor supplied.
            Dim emailHost As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.SERVERNAME)
            Dim isSecure As Boolean = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.RemoteServer.Fields.ISSECURE)
            Dim port As Integer? = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of Integer?)(DAL.Silos.RemoteServer.Fields.PORT)
            Dim loginPassword As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.LOGINPASSWORD)
            Dim emailSignature As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.EMAILSIGNATURE)
            Dim remoteServerName As String = _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.DISPLAYNAME)

            Dim configCacheItem As DAL.Silos.Config.CacheItem = APSV.DataLayer.Config.Get(Nothing)
            If Not configCacheItem.Success Then Return New Structures.JobHelperResult(configCacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
            If Not configCacheItem.IsSingleRow Then Return New Structures.JobHelperResult($"The Config record could not be found.", Nothing, False, Nothing)

            ' From
            Dim fromMailAddress As New MailAddress(_emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.USERNAME),
                                                   _emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.DISPLAYNAME))

            ' Unlike OpenOutlookMessage, the test address comes from the remote server row, so
            ' each server can redirect to its own address.
            Dim testEmailAddress As MailAddress = Nothing
            If Not String.IsNullOrEmpty(_emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.TESTEMAILADDRESS)) Then
                testEmailAddress = New MailAddress(_emailRemoteServerCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.RemoteServer.Fields.TESTEMAILADDRESS))
            End If

            Dim isNetMailMessageCreated As Boolean = False

            Dim smtpClient As New SmtpClient(emailHost)
            Dim mailMessage As New MailMessage
            Try
                Dim testLine As String = ""
                ' Same live checks as OpenOutlookMessage; returning here still runs the Finally
                ' block, which disposes the new client and message and calls HideEmailHourGlass.
                If Not configCacheItem.Data.Rows(0).Field(Of Boolean)(DAL.Silos.Config.Fields.ISLIVEDATABASE) AndAlso testEmailAddress Is Nothing Then
                    Return New Structures.JobHelperResult($"A Test Email Address must be configured for a non-Live database", Nothing, False, Nothing)
                ElseIf Not APSV.IsLiveBuild AndAlso testEmailAddress Is Nothing Then
                    Return New Structures.JobHelperResult($"A Test Email Address must be configured for a non-Live build", Nothing, False, Nothing)
                End If

                ' Message
                mailMessage.Subject = Subject
                mailMessage.IsBodyHtml = isBodyHtml

                ' From
                mailMessage.From = New MailAddress(fromMailAddress.Address, fromMailAddress.DisplayName)
                mailMessage.BodyEncoding = Encoding.UTF8
                mailMessage.SubjectEncoding = Encoding.UTF8

                ' ReplyTo
                For Each adr As MailAddress In _replyToList
                    mailMessage.ReplyToList.Add(adr)
                Next

                ' Test and Live
                If testEmailAddress IsNot Nothing Then
                    ' The intended addresses are joined with ";" only for the test note; this
                    ' branch does not add them to the message.
                    Dim testToAddress As String = ""
                    For Each adr As MailAddress In _recipientList
                        If (testToAddress <> "") Then testToAddress = testToAddress & ";"
                        testToAddress = testToAddress & adr.Address
                    Next

                    Dim testToCC As String = ""
                    For Each adr As MailAddress In _ccList
                        If testToCC <> "" Then testToCC = testToCC & ";"
                        testToCC = testToCC & adr.Address
                    Next

                    Dim testToBCC As String = ""
                    For Each adr As MailAddress In _bccList
                        If testToBCC <> "" Then testToBCC = testToBCC & ";"
                        testToBCC = testToBCC & adr.Address
                    Next

                    ' In HTML mode the note is spaced and styled; in plain text the same sentences
                    ' are concatenated without separators, except the <br/> tags before the CC and
                    ' BCC lines, which are added in both modes.
                    If isBodyHtml Then testLine = testLine & "<br><br><br>"
                    If isBodyHtml Then testLine = testLine & "<p font-size: 8pt; font-family: Arial><font color=red>"
                    testLine = testLine & String.Format($"A TEST EMAIL ADDRESS HAS BEEN CONFIGURED.")
                    If isBodyHtml Then testLine = testLine & "</font></p>"
                    If isBodyHtml Then testLine = testLine & "<p>"
                    testLine = testLine & String.Format($"Remote Server: {remoteServerName}")
                    If isBodyHtml Then testLine = testLine & "</p>"
                    If isBodyHtml Then testLine = testLine & "<p>"
                    testLine = testLine & String.Format($"This email is addressed to: {testToAddress}")
                    If testToCC <> "" Then testLine = testLine & String.Format($"<br/>This email is addressed in cc to: {testToCC}")
                    If testToBCC <> "" Then testLine = testLine & String.Format($"<br/>This email is addressed in bcc to: {testToBCC}")
                    If isBodyHtml Then testLine = testLine & "<p>"
                    testLine = testLine & String.Format($"This email has only been sent to: {testEmailAddress.Address}")
                    If isBodyHtml Then testLine = testLine & "</p>"

                End If

                ' Given the live checks above, one branch always runs: a non-alert email with a
                ' test address goes only to that address, while an alert email, or a live build
                ' without a test address, goes to the real To, CC and BCC lists.
                If (testEmailAddress IsNot Nothing) AndAlso (Not IsAlertEmail) Then
                    mailMessage.To.Add(testEmailAddress)
                ElseIf (APSV.IsLiveBuild) OrElse (IsAlertEmail) Then
                    For Each adr As MailAddress In _recipientList
                        mailMessage.To.Add(adr)
                    Next
                    For Each adr As MailAddress In _ccList
                        mailMessage.CC.Add(adr)
                    Next
                    For Each adr As MailAddress In _bccList
                        mailMessage.Bcc.Add(adr)
                    Next
                End If

                mailMessage.Body = ""
                ' In HTML mode, line breaks become <br/> in the Body property itself, so the
                ' helper keeps the converted text after sending.
                If isBodyHtml Then
                    mailMessage.Body = mailMessage.Body & "<font face='Arial' size='2'>"
                    If Body IsNot Nothing Then
                        Body = Body.Replace(vbNewLine, "<br/>")
                    End If
                End If
                mailMessage.Body = mailMessage.Body & Me.Body
                ' Body order: font opening tag, caller's body, signature unless IsHideFooter, test
                ' note, closing tag.
                If (emailSignature IsNot Nothing) And Not IsHideFooter Then mailMessage.Body = mailMessage.Body & emailSignature
                mailMessage.Body = mailMessage.Body & testLine
                If isBodyHtml Then mailMessage.Body = mailMessage.Body & "</font>"

                ' High Priority
                If IsHighPriority Then mailMessage.Priority = Net.Mail.MailPriority.High

                ' Attachments
                For Each fi As EmailAttachment In Attachments
                    Dim content() As Byte = fi.Content
                    ' A file attachment is read on the first send and its bytes kept in Content,
                    ' so a retry uses those bytes without reading the file again.
                    If fi.Content Is Nothing Then
                        Dim br As New BinaryReader(File.OpenRead(fi.FileName))
                        content = br.ReadBytes(CInt(br.BaseStream.Length))
                        fi.Content = content
                        br.Close()
                        br.Dispose()
                        br = Nothing
                    End If
                    mailMessage.Attachments.Add(New System.Net.Mail.Attachment(New MemoryStream(fi.Content), Path.GetFileName(fi.FileName)))
                Next

                ' Report Attachments
                For Each reportAttachment As EmailReportAttachment In _reportAttachments
                    ' Report streams are attached as they are; the Finally block disposes every
                    ' attachment after the send.
                    mailMessage.Attachments.Add(New System.Net.Mail.Attachment(reportAttachment.MemoryStream, reportAttachment.FileName))
                Next

                ' Client
                smtpClient.EnableSsl = isSecure
                ' A one-millisecond idle time closes the pooled connection almost at once instead
                ' of keeping it open between sends. Mono's SmtpClient has no ServicePoint (it throws
                ' NotImplementedException) and closes its connection after each message anyway.
                If Type.GetType("Mono.Runtime") Is Nothing Then smtpClient.ServicePoint.MaxIdleTime = 1
                ' Port defaults to 25 when the row has none; the login is the From address with
                ' the row's password.
                smtpClient.Port = If(port, 25)

                Dim nc As Net.NetworkCredential = New Net.NetworkCredential(fromMailAddress.Address, loginPassword)
                smtpClient.Credentials = nc

                ' Time Out (System.Nullable)
                If timeout.HasValue = True Then
                    ' Without a value, the SmtpClient default timeout stays in place.
                    smtpClient.Timeout = timeout.Value
                End If

                ' Hour Glass
                APSV.ShowEmailHourGlass?.Invoke()

                ' Send Message
                smtpClient.Send(mailMessage)
                Return Nothing

            Catch ex As Exception
                Return New Structures.JobHelperResult($"{ErrorPrefix}:{vbNewLine}{vbNewLine}{ex.Message}{If(ex.InnerException IsNot Nothing, $"{vbNewLine}Inner Exception: {ex.InnerException.Message}", "")}", Nothing, False, Nothing)

            Finally
                ' Hour Glass
                APSV.HideEmailHourGlass?.Invoke()

                ' Runs on every exit, the early returns included. Removing index 0 Count times
                ' empties the collection, disposing each attachment and with it its content
                ' stream.
                If mailMessage IsNot Nothing Then
                    If Not (mailMessage.Attachments Is Nothing) Then
                        If mailMessage.Attachments.Count > 0 Then
                            For i As Integer = 0 To mailMessage.Attachments.Count - 1
                                mailMessage.Attachments(0).Dispose()
                                mailMessage.Attachments.RemoveAt(0)
                            Next
                        End If
                        mailMessage.Attachments.Dispose()
                    End If

                    mailMessage.Dispose()
                End If

                smtpClient.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the first process named OUTLOOK in any letter case within the given session, or
        ''' Nothing when there is none.
        ''' </summary>
        Private Function GetOutlookProcess(ByVal sessionId As Integer) As Process
            ' Get the outlook processes
            Dim p As Process = Process.GetProcesses.FirstOrDefault(Function(pp) pp.ProcessName.ToUpper = "OUTLOOK" AndAlso pp.SessionId = sessionId)
            Return p
        End Function

#End Region

    End Class

#End Region

End Namespace
