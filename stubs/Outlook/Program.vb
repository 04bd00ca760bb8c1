' Stand-in for Outlook (see README): the mail program EmailHelper.OpenOutlookMessage hands a new
' message to. Started without arguments it stays running, as the user's mail program would, so that
' EmailHelper finds a process named OUTLOOK and starts that process's own executable file again with
' the message:  /c ipm.note /m <to>?cc=<cc>&subject=<subject>&body=<body> /a "<attachment>".
' Each message is written to the outbox folder ($MIRELIA_OUTBOX, default ~/MIRELIA/Outbox) as one
' text file with its To, CC, subject and body, beside a copy of its attachment.
Imports System.Threading

Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            ' The running mail program: nothing to do but stay there until it is stopped.
            Thread.Sleep(Timeout.Infinite)
            Return 0
        End If
        Try
            Dim message = Compose(args)
            Console.WriteLine("Message written to " & WriteToOutbox(message))
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("outlook stand-in: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>The fields of one new message taken from the command line.</summary>
    Friend Class Message
        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property Attachment As String
    End Class

    ''' <summary>
    ''' Reads /c (the item class, ipm.note), /m (the mailto fields) and /a (the attachment path).
    ''' </summary>
    Friend Function Compose(args As String()) As Message
        Dim message As New Message
        Dim i = 0
        Do While i < args.Length
            Select Case args(i).ToLowerInvariant()
                Case "/c"
                    i += 1
                    If i >= args.Length OrElse Not args(i).Equals("ipm.note", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("only /c ipm.note (a new message) is understood")
                Case "/m"
                    i += 1
                    If i < args.Length Then ReadMailTo(args(i), message)
                Case "/a"
                    i += 1
                    If i < args.Length Then message.Attachment = args(i)
                Case Else
                    Throw New ArgumentException("unknown argument " & args(i))
            End Select
            i += 1
        Loop
        If message.Attachment IsNot Nothing AndAlso Not File.Exists(message.Attachment) Then Throw New FileNotFoundException("the attachment is not there", message.Attachment)
        Return message
    End Function

    ''' <summary>
    ''' "a@x;b@x?cc=c@x;&amp;subject=...&amp;body=..." with %XX escapes: the addresses before the "?",
    ''' then the named fields.
    ''' </summary>
    Private Sub ReadMailTo(text As String, message As Message)
        Dim query = text
        Dim mark = text.IndexOf("?"c)
        If mark >= 0 Then
            message.To = Addresses(Uri.UnescapeDataString(text.Substring(0, mark)))
            query = text.Substring(mark + 1)
        ElseIf Not text.StartsWith("cc=", StringComparison.OrdinalIgnoreCase) Then
            message.To = Addresses(Uri.UnescapeDataString(text))
            query = ""
        End If
        For Each field In query.Split("&"c)
            Dim eq = field.IndexOf("="c)
            If eq < 0 Then Continue For
            Dim value = Uri.UnescapeDataString(field.Substring(eq + 1)).Replace(vbCr, vbCrLf)
            Select Case field.Substring(0, eq).ToLowerInvariant()
                Case "cc" : message.CC = If(message.CC = "", "", message.CC & "; ") & Addresses(value)
                Case "subject" : message.Subject = value
                Case "body" : message.Body = value
            End Select
        Next
    End Sub

    Private Function Addresses(text As String) As String
        Return String.Join("; ", text.Split(";"c).Select(Function(a) a.Trim()).Where(Function(a) a <> ""))
    End Function

    Friend Function OutboxFolder() As String
        Dim folder = Environment.GetEnvironmentVariable("MIRELIA_OUTBOX")
        If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "MIRELIA", "Outbox")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Writes the message as &lt;time&gt;.txt and its attachment as &lt;time&gt; &lt;file name&gt;.
    ''' </summary>
    Private Function WriteToOutbox(message As Message) As String
        Dim folder = OutboxFolder()
        Dim stamp = Date.Now.ToString("yyyyMMdd-HHmmss-fff")
        Dim text As New Text.StringBuilder
        text.AppendLine("To: " & message.To)
        text.AppendLine("CC: " & message.CC)
        text.AppendLine("Subject: " & message.Subject)
        If message.Attachment IsNot Nothing Then
            Dim copy = stamp & " " & Path.GetFileName(message.Attachment)
            File.Copy(message.Attachment, Path.Combine(folder, copy))
            text.AppendLine("Attachment: " & copy)
        End If
        text.AppendLine()
        text.AppendLine(message.Body)
        Dim textFile = Path.Combine(folder, stamp & ".txt")
        File.WriteAllText(textFile, text.ToString())
        Return textFile
    End Function

End Module
