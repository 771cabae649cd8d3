''' <summary>
''' Stand-in for the outside NonMail mail component (NonMailClass) that clsMail calls. Only the two
''' members clsMail uses are here; MailKit does the POP3 and SMTP work.
''' </summary>
Public Class NonMailClass

    ''' <summary>
    ''' Logs in to a POP3 server and runs command (only "STAT" is used): returns an array whose
    ''' first item is the "+OK count size" reply, or the error text.
    ''' </summary>
    Public Function PopRecv(ByVal server As String, ByVal port As String, ByVal user As String, ByVal password As String,
                            ByVal command As String, ByVal delete As Boolean, ByVal ssl As Boolean, ByVal code As String) As Object
        Try
            Using client As New MailKit.Net.Pop3.Pop3Client()
                client.Connect(server, CInt(port), If(ssl, MailKit.Security.SecureSocketOptions.Auto, MailKit.Security.SecureSocketOptions.None))
                client.Authenticate(user, password)
                Dim size As Long = 0
                For Each s As Integer In client.GetMessageSizes()
                    size += s
                Next
                Dim reply() As String = {"+OK " & client.Count & " " & size}
                client.Disconnect(True)
                Return reply
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Sends one mail. mailTo is a comma list, files are paths separated by CR LF, auth is
    ''' "LOGIN", "CRAM-MD5", "PLAIN" or "" (no login). Returns "" on success, otherwise the error.
    ''' </summary>
    Public Function SmtpSend(ByVal server As String, ByVal port As String, ByVal user As String, ByVal password As String,
                             ByVal mailFrom As String, ByVal mailTo As String, ByVal subject As String, ByVal body As String,
                             ByVal files As String, ByVal auth As String, ByVal ssl As Boolean, ByVal code As String) As String
        Try
            Dim msg As New MimeKit.MimeMessage()
            msg.From.Add(MimeKit.MailboxAddress.Parse(mailFrom))
            For Each addr As String In mailTo.Split(","c)
                If addr.Trim() <> "" Then msg.To.Add(MimeKit.MailboxAddress.Parse(addr.Trim()))
            Next
            msg.Subject = subject
            Dim builder As New MimeKit.BodyBuilder()
            builder.TextBody = body
            For Each file As String In files.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                ' The paths are Windows-style ("Dat\...\a.txt"): the name is what follows the last separator.
                builder.Attachments.Add(file.Substring(file.LastIndexOfAny({"\"c, "/"c}) + 1), System.IO.File.ReadAllBytes(file))
            Next
            msg.Body = builder.ToMessageBody()

            Using client As New MailKit.Net.Smtp.SmtpClient()
                client.Connect(server, CInt(port), If(ssl, MailKit.Security.SecureSocketOptions.Auto, MailKit.Security.SecureSocketOptions.None))
                Dim credential As New System.Net.NetworkCredential(user, password)
                Select Case auth
                    Case "LOGIN"
                        client.Authenticate(New MailKit.Security.SaslMechanismLogin(credential))
                    Case "CRAM-MD5"
                        client.Authenticate(New MailKit.Security.SaslMechanismCramMd5(credential))
                    Case "PLAIN"
                        client.Authenticate(New MailKit.Security.SaslMechanismPlain(credential))
                End Select
                client.Send(msg)
                client.Disconnect(True)
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
