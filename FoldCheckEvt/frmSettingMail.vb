''' <summary>
''' Lets the user edit the mail notification settings held in clsEnv.Fields and save them. On load,
''' the shared settings are copied into the controls and a stored password carrying PSW_HEADER is
''' decrypted for display. On OK, required fields are checked, the user confirms, and the values are
''' copied back, the password re-encrypted and clsEnv.serialize called before the form closes. The
''' authentication combo decides whether the POP server and port boxes are enabled. Each handler
''' catches its own exceptions and passes them to SystemError, which logs and optionally shows them.
''' </summary>
Public Class frmSettingMail

    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    Private Sub frmSettingMail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim className As String
        Dim methodName As String
        ' Frame 0 of a fresh stack trace is the running method, so className and methodName give
        ' the "Class.Method" label passed to SystemError.
        Dim stackFrame As New System.Diagnostics.StackTrace(False)
        className = stackFrame.GetFrame(0).GetMethod().ReflectedType.FullName
        methodName = stackFrame.GetFrame(0).GetMethod().Name

        Try

            ' Clearing first means a stored value that matches none of the four authentication
            ' constants exactly leaves the combo blank.
            cmbMailAuth.Text = ""
            If clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP Then
                cmbMailAuth.Text = clsEnv.POPbeforeSMTP
            ElseIf clsEnv.Fields.MailAuth = clsEnv.SMTPauthLOGIN Then
                cmbMailAuth.Text = clsEnv.SMTPauthLOGIN
            ElseIf clsEnv.Fields.MailAuth = clsEnv.SMTPauthCRAM5 Then
                cmbMailAuth.Text = clsEnv.SMTPauthCRAM5
            ElseIf clsEnv.Fields.MailAuth = clsEnv.SMTPauthPLAIN Then
                cmbMailAuth.Text = clsEnv.SMTPauthPLAIN
            End If
            txtMailPopSvr.Text = clsEnv.Fields.MailPopSvr
            txtMailPopPrt.Text = clsEnv.Fields.MailPopPrt
            txtMailSmtpSvr.Text = clsEnv.Fields.MailSmtpSvr
            txtMailSmtpPrt.Text = clsEnv.Fields.MailSmtpPrt
            chkMailSmtpSSL.Checked = clsEnv.Fields.MailSmtpSSL
            txtMailUser.Text = clsEnv.Fields.MailUser

            txtMailTo.Text = clsEnv.Fields.MailTo
            txtMailFrom.Text = clsEnv.Fields.MailFrom
            txtMailTitle.Text = clsEnv.Fields.MailTitle
            txtMailBody.Text = clsEnv.Fields.MailBody

            Dim Pass As String = clsEnv.Fields.MailPass
            ' Only a value that begins with PSW_HEADER is treated as encrypted: the header is cut
            ' off and the rest decrypted with the fixed key string. Any other value is shown as
            ' stored.
            If Pass.IndexOf(clsEnv.PSW_HEADER) = 0 And Pass.Length >= clsEnv.PSW_HEADER.Length Then
                Pass = Pass.Substring(clsEnv.PSW_HEADER.Length)
                Pass = clsCriptDes3.CryptDesStrs(Pass, False, "20050530")
            End If
            txtMailPass.Text = Pass

        Catch ex As Exception
            Call SystemError(className & "." & methodName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' OK押下時
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim className As String
        Dim methodName As String
        Dim stackFrame As New System.Diagnostics.StackTrace(False)
        className = stackFrame.GetFrame(0).GetMethod().ReflectedType.FullName
        methodName = stackFrame.GetFrame(0).GetMethod().Name

        Try


            '必須項目チェック
            If cmbMailAuth.Text = clsEnv.POPbeforeSMTP Then
                If txtMailPopSvr.Text = "" Then
                    MessageBox.Show("ERROR (Mail Pop Server)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtMailPopSvr.Focus()
                    Exit Sub
                End If
                If txtMailPopPrt.Text = "" Then
                    MessageBox.Show("ERROR (Mail Pop Port No.)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtMailPopPrt.Focus()
                    Exit Sub
                End If
            End If
            If txtMailSmtpSvr.Text = "" Then
                MessageBox.Show("ERROR (Mail Smtp Server)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailSmtpSvr.Focus()
                Exit Sub
            End If
            If txtMailSmtpPrt.Text = "" Then
                MessageBox.Show("ERROR (Mail Smtp Port No.)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailSmtpPrt.Focus()
                Exit Sub
            End If
            If txtMailUser.Text = "" Then
                MessageBox.Show("ERROR (Mail User ID)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailUser.Focus()
                Exit Sub
            End If
            If txtMailPass.Text = "" Then
                MessageBox.Show("ERROR (Mail Password)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailPass.Focus()
                Exit Sub
            End If
            If txtMailFrom.Text = "" Then
                MessageBox.Show("ERROR (Mail Address(FROM))           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailFrom.Focus()
                Exit Sub
            End If
            If txtMailTo.Text = "" Then
                MessageBox.Show("ERROR (Mail Address(TO))           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailTo.Focus()
                Exit Sub
            End If
            ' No is the default button, so pressing Enter at this prompt cancels the save.
            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            ' Processes pending window messages, letting the form repaint after the confirmation
            ' box closes and before the save work runs.
            Application.DoEvents()

            ' Keeps only the text before the first "(", so "ABC(x)" with i = 3 stores "ABC". When
            ' "(" is missing (i = -1) or first (i = 0), the whole text is stored.
            Dim i As Integer = cmbMailAuth.Text.IndexOf("(")
            If i > 0 Then
                clsEnv.Fields.MailAuth = cmbMailAuth.Text.Substring(0, i)
            Else
                clsEnv.Fields.MailAuth = cmbMailAuth.Text
            End If

            ' Calling the change handler directly re-syncs which POP boxes are enabled with the
            ' current combo text. Passing Nothing is harmless because the handler ignores its
            ' arguments.
            Call cmbMailAuth_SelectedIndexChanged(Nothing, Nothing)
            clsEnv.Fields.MailPopSvr = txtMailPopSvr.Text
            clsEnv.Fields.MailPopPrt = txtMailPopPrt.Text
            clsEnv.Fields.MailSmtpSvr = txtMailSmtpSvr.Text
            clsEnv.Fields.MailSmtpPrt = txtMailSmtpPrt.Text
            clsEnv.Fields.MailSmtpSSL = chkMailSmtpSSL.Checked
            clsEnv.Fields.MailUser = txtMailUser.Text

            clsEnv.Fields.MailPass = txtMailPass.Text
            clsEnv.Fields.MailTo = txtMailTo.Text
            clsEnv.Fields.MailFrom = txtMailFrom.Text
            clsEnv.Fields.MailTitle = txtMailTitle.Text
            clsEnv.Fields.MailBody = txtMailBody.Text

            '暗号化
            If clsEnv.Fields.MailPass <> "" Then
                Dim st As String = clsCriptDes3.CryptDesStrs(clsEnv.Fields.MailPass, True, "20050530")
                If st <> "" Then
                    If clsCriptDes3.CryptDesStrs(st, False, "20050530") = clsEnv.Fields.MailPass Then
                        clsEnv.Fields.MailPass = clsEnv.PSW_HEADER & st
                    End If
                End If
            End If

            ' Writes the updated clsEnv.Fields out. It runs only after every field and the
            ' password have been assigned, so all of them are saved together.
            Call clsEnv.serialize()

            MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.Close()

        Catch ex As Exception
            Call SystemError(className & "." & methodName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Enables the POP server and port boxes only when POP-before-SMTP is selected. Errors here are
    ''' logged without a message box.
    ''' </summary>
    Private Sub cmbMailAuth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMailAuth.SelectedIndexChanged
        Dim className As String
        Dim methodName As String
        Dim stackFrame As New System.Diagnostics.StackTrace(False)
        className = stackFrame.GetFrame(0).GetMethod().ReflectedType.FullName
        methodName = stackFrame.GetFrame(0).GetMethod().Name

        Try

            If cmbMailAuth.Text = clsEnv.POPbeforeSMTP Then
                txtMailPopSvr.Enabled = True
                txtMailPopPrt.Enabled = True
            Else
                txtMailPopSvr.Enabled = False
                txtMailPopPrt.Enabled = False
            End If

        Catch ex As Exception
            Call SystemError(className & "." & methodName, ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' システムエラー発生時の対応を行う
    ''' メッセージを表示する
    ''' </summary>
    ''' <param name="funcnm">関数名</param>
    ''' <param name="ex">例外オブジェクト</param>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' The two-argument overload always shows the error message after logging it.
        SystemError(funcnm, ex, True)
    End Sub
    ''' <summary>
    ''' Writes the trace log first, then shows the function name and exception message only when dsp
    ''' is True. Any exception raised while reporting is swallowed, so error handling never throws
    ''' back into the calling handler.
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            Call modLog.WriteTraceLog(funcnm, ex)
            If dsp = True Then
                MessageBox.Show("<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex1 As Exception
        End Try
    End Sub

End Class
