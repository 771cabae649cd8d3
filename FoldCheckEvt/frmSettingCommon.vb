''' <summary>
''' Edits the program's common settings held in clsEnv.Fields. On load, the form copies each stored
''' value into its controls. On OK, it validates the numeric boxes, asks for confirmation, writes
''' the values back and saves them with clsEnv.serialize. The loop timer is shown in seconds but
''' stored in milliseconds, and a changed interval restarts frmMain's timer if it is running.
''' Exceptions in either handler go to SystemError, which logs them and shows a message box.
''' </summary>
Public Class frmSettingCommon

    'Settings Form Main Load
    Private Sub frmSettingCommon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cName As String
        Dim mName As String

        ' Frame 0 is this handler itself, so cName and mName together name the location reported
        ' to SystemError if anything below throws.
        With New System.Diagnostics.StackTrace(False)
            cName = .GetFrame(0).GetMethod.ReflectedType.FullName
            mName = .GetFrame(0).GetMethod.Name
        End With

        Try

            ' The stored value is in milliseconds and the box shows seconds, e.g. 60000 is
            ' displayed as 60; btnOK_Click multiplies by 1000 to reverse this.
            txtMainLoopTimer.Text = clsEnv.Fields.MainLoopTimer / 1000  'MSec to sec
            txtMailSendWait.Text = clsEnv.Fields.MailSendWait
            txtCmdExecWait.Text = clsEnv.Fields.CmdExecWait
            chkSyncDelete.Checked = clsEnv.Fields.SyncDelete
            chkMailBinJudge.Checked = clsEnv.Fields.MailBinJudge
            chkDiffBinJudge.Checked = clsEnv.Fields.DiffBinJudge
            chkDiffFitLAuto.Checked = clsEnv.Fields.DiffFitLAuto
            txtDiffFitLines.Text = clsEnv.Fields.DiffFitLines
            txtDiffSepaChar.Text = clsEnv.Fields.DiffSepaChar
            txtProxyServer.Text = clsEnv.Fields.ProxyServer
            txtUpdLogList.Text = clsEnv.Fields.UpdLogList
            txtMailApndMax.Text = clsEnv.Fields.MailApndMax
            ' Any value other than EUC, JIS or UTF8, including an empty one, selects SJIS,
            ' matching the OK handler's fallback.
            Select Case clsEnv.Fields.FtpFlNmCode
                Case "EUC"
                    rdoFtpFlNmCode_EUC.Checked = True
                Case "JIS"
                    rdoFtpFlNmCode_JIS.Checked = True
                Case "UTF8"
                    rdoFtpFlNmCode_UTF8.Checked = True
                Case Else
                    rdoFtpFlNmCode_SJIS.Checked = True
            End Select


        Catch ex As System.Exception

            SystemError(cName & "." & mName, ex)

        End Try

    End Sub

    '<<<<<<<< Main Window "OK" button action >>>>>>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim cName As String
        Dim mName As String

        ' Same frame-0 lookup as in the load handler, giving this method's name for error reports.
        With New System.Diagnostics.StackTrace(False)
            cName = .GetFrame(0).GetMethod.ReflectedType.FullName
            mName = .GetFrame(0).GetMethod.Name
        End With

        ' Each check rejects empty or non-numeric text; "Or" evaluates every part, but Val returns
        ' 0 for bad text, so no exception arises. The loop timer, log count and fit lines must be
        ' above zero, while the two waits and the append maximum may be zero. The first failing
        ' box gets a message and focus, and the handler exits before anything is stored.
        Try

            'Check Input Value
            If txtMainLoopTimer.Text = "" Or IsNumeric(txtMainLoopTimer.Text) = False Or Val(txtMainLoopTimer.Text) <= 0 Then
                MessageBox.Show("ERROR (Loop Timer For Update Check)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMainLoopTimer.Focus()
                Exit Sub
            End If
            If txtMailSendWait.Text = "" Or IsNumeric(txtMailSendWait.Text) = False Or Val(txtMailSendWait.Text) < 0 Then
                MessageBox.Show("ERROR (Invalid Time for Next Email)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailSendWait.Focus()
                Exit Sub
            End If
            If txtCmdExecWait.Text = "" Or IsNumeric(txtCmdExecWait.Text) = False Or Val(txtCmdExecWait.Text) < 0 Then
                MessageBox.Show("ERROR (Invalid Time for Next Command)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtCmdExecWait.Focus()
                Exit Sub
            End If
            If txtMailApndMax.Text = "" Or IsNumeric(txtMailApndMax.Text) = False Or Val(txtMailApndMax.Text) < 0 Then
                MessageBox.Show("ERROR (Mail Append Total Size Max)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtMailApndMax.Focus()
                Exit Sub
            End If
            If txtUpdLogList.Text = "" Or IsNumeric(txtUpdLogList.Text) = False Or Val(txtUpdLogList.Text) <= 0 Then
                MessageBox.Show("ERROR (Update Log Display Count)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtUpdLogList.Focus()
                Exit Sub
            End If
            If txtDiffFitLines.Text = "" Or IsNumeric(txtDiffFitLines.Text) = False Or Val(txtDiffFitLines.Text) <= 0 Then
                MessageBox.Show("ERROR (Fit Judge Lines For Text Diff)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDiffFitLines.Focus()
                Exit Sub
            End If

            ' The default button is No, so pressing Enter cancels without saving; DoEvents lets
            ' the dialog close and the form repaint before the save work starts.
            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
            System.Windows.Forms.Application.DoEvents()

            ' Each box is rewritten with its Val result, so text such as " 2.50" becomes "2.5",
            ' and this normalized text is what gets stored below.
            txtMainLoopTimer.Text = Val(txtMainLoopTimer.Text)
            txtMailSendWait.Text = Val(txtMailSendWait.Text)
            txtCmdExecWait.Text = Val(txtCmdExecWait.Text)
            txtMailApndMax.Text = Val(txtMailApndMax.Text)
            txtUpdLogList.Text = Val(txtUpdLogList.Text)
            txtDiffFitLines.Text = Val(txtDiffFitLines.Text)
            Dim blnRestartTimer As Boolean = False
            ' The comparison must happen before MainLoopTimer is overwritten; e.g. stored 60000
            ' with 90 entered gives 90000, which differs and marks the timer for restart.
            If clsEnv.Fields.MainLoopTimer <> Val(txtMainLoopTimer.Text) * 1000 Then
                blnRestartTimer = True
            End If
            clsEnv.Fields.MainLoopTimer = Val(txtMainLoopTimer.Text) * 1000
            clsEnv.Fields.MailSendWait = txtMailSendWait.Text
            clsEnv.Fields.CmdExecWait = txtCmdExecWait.Text
            clsEnv.Fields.MailApndMax = txtMailApndMax.Text
            clsEnv.Fields.UpdLogList = txtUpdLogList.Text
            clsEnv.Fields.SyncDelete = chkSyncDelete.Checked
            clsEnv.Fields.MailBinJudge = chkMailBinJudge.Checked
            clsEnv.Fields.DiffBinJudge = chkDiffBinJudge.Checked
            clsEnv.Fields.DiffFitLAuto = chkDiffFitLAuto.Checked
            clsEnv.Fields.DiffFitLines = txtDiffFitLines.Text
            clsEnv.Fields.DiffSepaChar = txtDiffSepaChar.Text
            clsEnv.Fields.ProxyServer = txtProxyServer.Text
            ' With no EUC, JIS or UTF8 button checked, SJIS is written, mirroring the load
            ' fallback.
            If rdoFtpFlNmCode_EUC.Checked = True Then
                clsEnv.Fields.FtpFlNmCode = "EUC"
            ElseIf rdoFtpFlNmCode_JIS.Checked = True Then
                clsEnv.Fields.FtpFlNmCode = "JIS"
            ElseIf rdoFtpFlNmCode_UTF8.Checked = True Then
                clsEnv.Fields.FtpFlNmCode = "UTF8"
            Else
                clsEnv.Fields.FtpFlNmCode = "SJIS"
            End If

            'Save the Common Settings to XML File 
            clsEnv.serialize()

            ' Only a running timer is touched; a stopped timer keeps its old Interval here.
            If blnRestartTimer = True Then
                'Time interval changed
                If frmMain.tmrMain.Enabled = True Then
                    frmMain.tmrMain.Interval = clsEnv.Fields.MainLoopTimer
                    ' Toggling Enabled off and on restarts the countdown from zero with the new
                    ' interval instead of finishing the current period.
                    frmMain.tmrMain.Enabled = False
                    frmMain.tmrMain.Enabled = True
                End If
            End If

            MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The form closes only after a successful save; on an exception it stays open with the
            ' entered values.
            Me.Close()

        Catch ex As System.Exception

            SystemError(cName & "." & mName, ex)

        End Try

    End Sub

    'System Error Output
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception)
        ' This overload always displays the error as well as logging it.
        SystemError(funcnm, ex, True)
    End Sub
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception, ByVal dsp As Boolean)
        ' Any exception raised while logging or showing the message is caught and ignored, so it
        ' does not propagate back into the calling handler.
        Try
            WriteTraceLog(funcnm, ex)
            If dsp = True Then
                MessageBox.Show("<System Error>" & ControlChars.CrLf & funcnm & "  " & ControlChars.CrLf & ControlChars.CrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As System.Exception

        End Try

    End Sub

End Class
