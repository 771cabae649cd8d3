''' <summary>Mail through tmrMain_Tick, sent by NonMailClass to the loopback servers.</summary>
Public Class MailTests
    Public Shared Function Mailing(ByVal auth As String, Optional ByVal adu As String = "ADD,UPD,DEL") As FolderCheckTests
        Smtp = New MailServer(False)
        clsEnv.Fields.MailAuth = auth
        clsEnv.Fields.MailSmtpSvr = "127.0.0.1"
        clsEnv.Fields.MailSmtpPrt = CStr(Smtp.Port)
        clsEnv.Fields.MailUser = MailServer.User
        clsEnv.Fields.MailPass = "==**//" & clsCriptDes3.CryptDesStrs(MailServer.Password, True, "20050530")
        clsEnv.Fields.MailFrom = "fce@example.com"
        clsEnv.Fields.MailTo = "to@example.com"
        clsEnv.Fields.MailBody = "Watched files changed."
        Dim check As New FolderCheckTests
        check.Watch(adu)
        clsEnv.Fields.ChkFoldMAL(0) = True
        Return check
    End Function

    ''' <summary>The SMTP server of the last Mailing.</summary>
    Public Shared Smtp As MailServer

    Public Sub TestChangeIsMailedWithBodyAndAttachments()
        Dim check As FolderCheckTests = Mailing("SMTP AUTH LOGIN")
        clsEnv.Fields.ChkFoldMTP(0) = "PTH,TXT,DIF,NWO,NWZ"
        clsEnv.Fields.ChkFoldSYN(0) = True
        ' Messages.Single below fails unless exactly one mail went out over both ticks.
        check.Tick()
        FolderCheckTests.Put("a.txt", "line1" & vbCrLf & "line2" & vbCrLf)
        check.Tick()
        Assert.Equal({"AUTH LOGIN ok"}, Smtp.Events)
        ' The server keeps the raw DATA text, so MimeKit parses it back to check the subject, body
        ' and attachments.
        Dim msg As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(New MemoryStream(Text.Encoding.UTF8.GetBytes(Smtp.Messages.Single())))
        Assert.Equal(clsEnv.Fields.MailTitle, msg.Subject)
        Dim body As String = msg.TextBody.Replace(vbCrLf, vbLf)
        Assert.StartsWith("Watched files changed." & vbLf & "(UPD)" & FolderCheckTests.Dir & "a.txt,", body)
        Assert.Contains("--FILE--" & vbLf & "line1" & vbLf & "line2", body)
        Assert.Contains("--DIFF--" & vbLf & "NEW FILE(2) ADD line2", body)
        Assert.Equal({"a.txt", "a.txt.zip"}, msg.Attachments.Select(Function(a) CType(a, MimeKit.MimePart).FileName))
        Dim zip As New MemoryStream()
        ' The zip attachment is decoded and opened in memory to check that it holds a.txt alone.
        CType(msg.Attachments.Last(), MimeKit.MimePart).Content.DecodeTo(zip)
        Using archive As New IO.Compression.ZipArchive(New MemoryStream(zip.ToArray()))
            Assert.Equal({"a.txt"}, archive.Entries.Select(Function(e) e.FullName))
        End Using
    End Sub

    Public Sub TestAuthModesAndPopBeforeSmtp()
        ' auth.Substring(10) drops the 10 characters of "SMTP AUTH ", leaving "CRAM-MD5" or
        ' "PLAIN" as the server records them.
        For Each auth As String In {"SMTP AUTH CRAM-MD5", "SMTP AUTH PLAIN"}
            Runner.Reset()
            ' With NON in the kinds, two ticks without any file change still give exactly one
            ' mail, carrying NoneADUMsg and the folder path.
            Dim check As FolderCheckTests = Mailing(auth, "ADD,UPD,DEL,NON")
            check.Tick()
            check.Tick()
            Assert.Equal({"AUTH " & auth.Substring(10) & " ok"}, Smtp.Events)
            Assert.Contains(clsEnv.Fields.NoneADUMsg & FolderCheckTests.Dir, Smtp.Messages.Single())
        Next

        Runner.Reset()
        Dim pop As New MailServer(True)
        clsEnv.Fields.MailPopSvr = "127.0.0.1"
        clsEnv.Fields.MailPopPrt = CStr(pop.Port)
        Dim popCheck As FolderCheckTests = Mailing("POP before SMTP", "ADD,UPD,DEL,NON")
        popCheck.Tick()
        popCheck.Tick()
        ' With POP before SMTP the program logs in to POP3 and sends STAT, and the SMTP server
        ' sees no AUTH at all.
        Assert.Equal({"PASS ok", "STAT"}, pop.Events.Take(2))
        Assert.Empty(Smtp.Events)
        Assert.Single(Smtp.Messages)
        ' A failed send is tried three times, each after a POP login with the same password.
        Dim logins As Integer = pop.Events.Count
        ' Pointing SMTP at port 1 makes the send fail, so each retry shows up as one more POP
        ' login followed by STAT.
        clsEnv.Fields.MailSmtpPrt = "1"
        popCheck.Tick()
        Assert.Equal({"PASS ok", "STAT", "PASS ok", "STAT", "PASS ok", "STAT"}, pop.Events.Skip(logins))
    End Sub

    Public Sub TestMissingMailSettingIsLogged()
        Dim check As FolderCheckTests = Mailing("SMTP AUTH LOGIN", "ADD,UPD,DEL,NON")
        ' An empty sender stops the send before it connects: the trace log names the settings
        ' error and the server receives nothing.
        clsEnv.Fields.MailFrom = ""
        check.Tick()
        check.Tick()
        Assert.Contains("clsMail.MySendMail-Error Mail Settings", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))
        Assert.Empty(Smtp.Messages)
    End Sub
End Class
