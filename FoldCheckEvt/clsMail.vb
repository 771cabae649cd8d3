''' <summary>
''' Sends a mail through a NonMailClass instance using the mail settings held in clsEnv.Fields.
''' MySendMail first checks that every setting needed for the chosen authentication is filled in; if
''' any is missing it logs them all, with the password masked, and shows an error balloon on
''' frmMain.nicMain without sending. A stored password with the clsEnv.PSW_HEADER prefix is
''' decrypted before use. For POP-before-SMTP each attempt logs in to the POP server first, then
''' sends over SMTP, retrying up to three times until SmtpSend returns an empty string.
''' </summary>
Public Class clsMail
    ''' <summary>
    ''' One NonMailClass instance per clsMail object is reused for every POP and SMTP call it makes.
    ''' </summary>
    Private NonMail As New NonMailClass

    '=============================================================================
    ''' <summary>
    ''' メール送信
    ''' </summary>
    '=============================================================================
    Public Sub MySendMail(ByVal mailBody As String, Optional ByVal sendfile As String = "", Optional ByVal mailToOp As String = "")
        Dim stack As New System.Diagnostics.StackTrace(False)
        Dim classNm As String = stack.GetFrame(0).GetMethod().ReflectedType.FullName
        Dim funcNm As String = stack.GetFrame(0).GetMethod().Name

        Try
            ' An empty recipient argument falls back to the configured MailTo, so the emptiness
            ' check below applies to whichever one is used.
            If mailToOp = "" Then
                mailToOp = clsEnv.Fields.MailTo
            End If
            ' The POP server and port are required only for POP-before-SMTP; MailSmtpSSL and
            ' MailTitle are not checked here.
            If clsEnv.Fields.MailAuth = "" Or _
               (clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP And clsEnv.Fields.MailPopSvr = "") Or _
               (clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP And clsEnv.Fields.MailPopPrt = "") Or _
               clsEnv.Fields.MailSmtpSvr = "" Or _
               clsEnv.Fields.MailSmtpPrt = "" Or _
               clsEnv.Fields.MailUser = "" Or _
               clsEnv.Fields.MailPass = "" Or _
               mailToOp = "" Or _
               clsEnv.Fields.MailFrom = "" Then

                'ERROR
                WriteTraceLog(classNm & "." & funcNm & "-Error Mail Settings")
                WriteTraceLog(classNm & "." & funcNm & "-NG MailAuth=" & clsEnv.Fields.MailAuth)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailPopSvr=" & clsEnv.Fields.MailPopSvr)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailPopPrt=" & clsEnv.Fields.MailPopPrt)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpSvr=" & clsEnv.Fields.MailSmtpSvr)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpPrt=" & clsEnv.Fields.MailSmtpPrt)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpSSL=" & clsEnv.Fields.MailSmtpSSL)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailUser=" & clsEnv.Fields.MailUser)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailPass=********")
                WriteTraceLog(classNm & "." & funcNm & "-NG MailTo=" & mailToOp)
                WriteTraceLog(classNm & "." & funcNm & "-NG MailFrom=" & clsEnv.Fields.MailFrom)

                frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Mail Settings Error", ToolTipIcon.Error)
                Exit Sub
            End If
            Dim SmtpPass As String = clsEnv.Fields.MailPass
            ' A password without the prefix is used exactly as stored.
            If SmtpPass.IndexOf(clsEnv.PSW_HEADER) = 0 And SmtpPass.Length >= clsEnv.PSW_HEADER.Length Then
                SmtpPass = SmtpPass.Substring(clsEnv.PSW_HEADER.Length)
                SmtpPass = clsCriptDes3.CryptDesStrs(SmtpPass, False, "20050530")
            End If
            ' cnt counts attempts; rtn is overwritten by the first SmtpSend call, because the Do
            ' loop always runs at least once.
            Dim cnt As Integer = 0
            Dim rtn As String = "ERR"
            Do
                Dim val As Object
                Dim mailto As String
                Dim user As String
                Dim pass As String
                Dim auth As String
                If clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP Then
                    ' A successful STAT returns an array whose first element is logged; any other
                    ' value is logged as a failure, but the SMTP send below still goes ahead.
                    val = NonMail.PopRecv(clsEnv.Fields.MailPopSvr, _
                                          clsEnv.Fields.MailPopPrt, _
                                          clsEnv.Fields.MailUser, _
                                          SmtpPass, _
                                          "STAT", _
                                          False, _
                                          False, _
                                          "AUTO")
                    If IsArray(val) Then
                        WriteTraceLog(classNm & "." & funcNm & "-OK PopServer:" & val(0) & "----")
                    Else
                        WriteTraceLog(classNm & "." & funcNm & "-NG PopServer:" & val & "----")
                        WriteTraceLog(classNm & "." & funcNm & "-NG MailAuth=" & clsEnv.Fields.MailAuth)
                        WriteTraceLog(classNm & "." & funcNm & "-NG MailPopSvr=" & clsEnv.Fields.MailPopSvr)
                        WriteTraceLog(classNm & "." & funcNm & "-NG MailPopPrt=" & clsEnv.Fields.MailPopPrt)
                        WriteTraceLog(classNm & "." & funcNm & "-NG MailUser=" & clsEnv.Fields.MailUser)
                        WriteTraceLog(classNm & "." & funcNm & "-NG MailPass=********")
                    End If
                    System.Threading.Thread.Sleep(100)
                End If
                ' Semicolon-separated recipients become comma-separated, for example "a@x;b@y"
                ' becomes "a@x,b@y".
                mailto = Replace(mailToOp, ";", ",")
                ' Tab-separated file names are turned into one per line; repeating this on later
                ' attempts changes nothing further.
                sendfile = sendfile.Replace(vbTab, vbCrLf)
                auth = ""
                ' Only the three SMTP AUTH settings map to a mechanism name; POP-before-SMTP and
                ' any other value leave auth empty.
                Select Case clsEnv.Fields.MailAuth
                    Case clsEnv.SMTPauthLOGIN
                        auth = "LOGIN"
                    Case clsEnv.SMTPauthCRAM5
                        auth = "CRAM-MD5"
                    Case clsEnv.SMTPauthPLAIN
                        auth = "PLAIN"
                    Case clsEnv.POPbeforeSMTP
                End Select
                user = clsEnv.Fields.MailUser
                pass = SmtpPass
                ' With no mechanism, credentials are blanked so SmtpSend gets no user or password.
                If auth = "" Then
                    user = ""
                    pass = ""
                End If
                rtn = NonMail.SmtpSend(clsEnv.Fields.MailSmtpSvr, _
                                       clsEnv.Fields.MailSmtpPrt, _
                                       user, _
                                       pass, _
                                       clsEnv.Fields.MailFrom, _
                                       mailto, _
                                       clsEnv.Fields.MailTitle, _
                                       mailBody, _
                                       sendfile, _
                                       auth, _
                                       clsEnv.Fields.MailSmtpSSL, _
                                       "AUTO")

                ' An empty return from SmtpSend is the only value treated as success.
                If rtn = "" Then
                    If clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP Then
                        WriteTraceLog(classNm & "." & funcNm & "-OK SmtpServer:" & rtn)
                    Else
                        WriteTraceLog(classNm & "." & funcNm & "-OK SmtpServer:" & rtn & "----")
                    End If
                    WriteTraceLog(classNm & "." & funcNm & "-OK MailTo=" & mailToOp)
                    Dim mailBodyT As String = mailBody
                    mailBodyT = mailBodyT.Replace(vbCrLf, "<CRLF>")
                    ' Only the logged copy is shortened: a 250-character body becomes its first
                    ' 197 characters plus "...", exactly 200.
                    If mailBodyT.Length > 200 Then
                        mailBodyT = mailBodyT.Substring(0, 197) & "..."
                    End If
                    WriteTraceLog(classNm & "." & funcNm & "-OK MailBody=" & mailBodyT)
                    WriteTraceLog(classNm & "." & funcNm & "-OK SendFile=" & sendfile)
                Else
                    If clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP Then
                        WriteTraceLog(classNm & "." & funcNm & "-NG SmtpServer:" & rtn)
                    Else
                        WriteTraceLog(classNm & "." & funcNm & "-NG SmtpServer:" & rtn & "----")
                    End If
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailAuth=" & clsEnv.Fields.MailAuth)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpSvr=" & clsEnv.Fields.MailSmtpSvr)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpPrt=" & clsEnv.Fields.MailSmtpPrt)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailSmtpSSL=" & clsEnv.Fields.MailSmtpSSL)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailUser=" & clsEnv.Fields.MailUser)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailPass=********")
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailTo=" & mailToOp)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailFrom=" & clsEnv.Fields.MailFrom)
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailTitle=" & clsEnv.Fields.MailTitle)
                    Dim mailBodyT As String = mailBody
                    mailBodyT = mailBodyT.Replace(vbCrLf, "<CRLF>")
                    If mailBodyT.Length > 200 Then
                        mailBodyT = mailBodyT.Substring(0, 197) & "..."
                    End If
                    WriteTraceLog(classNm & "." & funcNm & "-NG MailBody=" & mailBodyT)
                    WriteTraceLog(classNm & "." & funcNm & "-NG SendFile=" & sendfile)
                    ' Waits one second before the next attempt; a successful send skips this
                    ' pause.
                    System.Threading.Thread.Sleep(1000)
                End If
                cnt += 1
            Loop While cnt < 3 AndAlso rtn <> ""
            ' The balloon appears only when the last attempt also failed.
            If Not rtn = "" Then
                frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "SendMail Error", ToolTipIcon.Error)
            End If
            System.Threading.Thread.Sleep(250)

        Catch ex As Exception
            ' Errors are only logged; the caller gets no indication that the mail was not sent.
            WriteTraceLog(classNm & "." & funcNm, ex)
        End Try
    End Sub

End Class
