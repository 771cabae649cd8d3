<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingCommon
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingCommon))
        Me.txtMainLoopTimer = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.chkMailBinJudge = New System.Windows.Forms.CheckBox
        Me.chkDiffBinJudge = New System.Windows.Forms.CheckBox
        Me.chkDiffFitLAuto = New System.Windows.Forms.CheckBox
        Me.txtDiffFitLines = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDiffSepaChar = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtProxyServer = New System.Windows.Forms.TextBox
        Me.txtMailSendWait = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtCmdExecWait = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtUpdLogList = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMailApndMax = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.chkSyncDelete = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.rdoFtpFlNmCode_SJIS = New System.Windows.Forms.RadioButton
        Me.rdoFtpFlNmCode_EUC = New System.Windows.Forms.RadioButton
        Me.rdoFtpFlNmCode_JIS = New System.Windows.Forms.RadioButton
        Me.rdoFtpFlNmCode_UTF8 = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'txtMainLoopTimer
        '
        Me.txtMainLoopTimer.Location = New System.Drawing.Point(428, 9)
        Me.txtMainLoopTimer.Name = "txtMainLoopTimer"
        Me.txtMainLoopTimer.Size = New System.Drawing.Size(82, 19)
        Me.txtMainLoopTimer.TabIndex = 0
        Me.txtMainLoopTimer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(383, 12)
        Me.Label10.TabIndex = 43
        Me.Label10.Text = "Loop Timer For Update Check  (ファイルの更新を監視する時間間隔)"
        '
        'chkMailBinJudge
        '
        Me.chkMailBinJudge.AutoSize = True
        Me.chkMailBinJudge.Location = New System.Drawing.Point(14, 161)
        Me.chkMailBinJudge.Name = "chkMailBinJudge"
        Me.chkMailBinJudge.Size = New System.Drawing.Size(360, 16)
        Me.chkMailBinJudge.TabIndex = 4
        Me.chkMailBinJudge.Text = "Binary Judge For Mail Body(メール本文のバイナリ判定有無)"
        Me.chkMailBinJudge.UseVisualStyleBackColor = True
        '
        'chkDiffBinJudge
        '
        Me.chkDiffBinJudge.AutoSize = True
        Me.chkDiffBinJudge.Location = New System.Drawing.Point(14, 186)
        Me.chkDiffBinJudge.Name = "chkDiffBinJudge"
        Me.chkDiffBinJudge.Size = New System.Drawing.Size(360, 16)
        Me.chkDiffBinJudge.TabIndex = 5
        Me.chkDiffBinJudge.Text = "Binary Judge For Text Diff(差分解析時のバイナリ判定有無)"
        Me.chkDiffBinJudge.UseVisualStyleBackColor = True
        '
        'chkDiffFitLAuto
        '
        Me.chkDiffFitLAuto.AutoSize = True
        Me.chkDiffFitLAuto.Location = New System.Drawing.Point(514, 208)
        Me.chkDiffFitLAuto.Name = "chkDiffFitLAuto"
        Me.chkDiffFitLAuto.Size = New System.Drawing.Size(48, 16)
        Me.chkDiffFitLAuto.TabIndex = 7
        Me.chkDiffFitLAuto.Text = "Auto"
        Me.chkDiffFitLAuto.UseVisualStyleBackColor = True
        '
        'txtDiffFitLines
        '
        Me.txtDiffFitLines.Location = New System.Drawing.Point(426, 206)
        Me.txtDiffFitLines.Name = "txtDiffFitLines"
        Me.txtDiffFitLines.Size = New System.Drawing.Size(82, 19)
        Me.txtDiffFitLines.TabIndex = 6
        Me.txtDiffFitLines.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 211)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 12)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "Fit Judge Lines For Text Diff(差分解析時に一致と判定する行数)"
        '
        'txtDiffSepaChar
        '
        Me.txtDiffSepaChar.Location = New System.Drawing.Point(426, 231)
        Me.txtDiffSepaChar.Name = "txtDiffSepaChar"
        Me.txtDiffSepaChar.Size = New System.Drawing.Size(83, 19)
        Me.txtDiffSepaChar.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 236)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(377, 12)
        Me.Label2.TabIndex = 51
        Me.Label2.Text = "Separator For Text Diff File(差分ファイルで使用するセパレータ)"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(14, 329)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(550, 25)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 286)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(389, 12)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "Ftp Proxy and Port(ＦＴＰプロキシとポート番号) Ex.localhost:8080"
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(14, 301)
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(550, 19)
        Me.txtProxyServer.TabIndex = 9
        '
        'txtMailSendWait
        '
        Me.txtMailSendWait.Location = New System.Drawing.Point(428, 34)
        Me.txtMailSendWait.Name = "txtMailSendWait"
        Me.txtMailSendWait.Size = New System.Drawing.Size(82, 19)
        Me.txtMailSendWait.TabIndex = 1
        Me.txtMailSendWait.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(395, 12)
        Me.Label5.TabIndex = 54
        Me.Label5.Text = "Invalid Time for Next Mail   (メール送信後の次メール送信無効時間)"
        '
        'txtCmdExecWait
        '
        Me.txtCmdExecWait.Location = New System.Drawing.Point(428, 59)
        Me.txtCmdExecWait.Name = "txtCmdExecWait"
        Me.txtCmdExecWait.Size = New System.Drawing.Size(82, 19)
        Me.txtCmdExecWait.TabIndex = 2
        Me.txtCmdExecWait.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 62)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(407, 12)
        Me.Label6.TabIndex = 56
        Me.Label6.Text = "Invalid Time for Next Command(Command実行後の次Command実行無効時間)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(512, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 12)
        Me.Label7.TabIndex = 57
        Me.Label7.Text = "(sec)"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(512, 38)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 12)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "(sec)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(512, 63)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 12)
        Me.Label9.TabIndex = 59
        Me.Label9.Text = "(sec)"
        '
        'txtUpdLogList
        '
        Me.txtUpdLogList.Location = New System.Drawing.Point(428, 109)
        Me.txtUpdLogList.Name = "txtUpdLogList"
        Me.txtUpdLogList.Size = New System.Drawing.Size(82, 19)
        Me.txtUpdLogList.TabIndex = 3
        Me.txtUpdLogList.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(335, 12)
        Me.Label4.TabIndex = 61
        Me.Label4.Text = "Update Log Display Count     (ファイル更新履歴表示件数)"
        '
        'txtMailApndMax
        '
        Me.txtMailApndMax.Location = New System.Drawing.Point(428, 84)
        Me.txtMailApndMax.Name = "txtMailApndMax"
        Me.txtMailApndMax.Size = New System.Drawing.Size(82, 19)
        Me.txtMailApndMax.TabIndex = 62
        Me.txtMailApndMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 87)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(377, 12)
        Me.Label11.TabIndex = 63
        Me.Label11.Text = "Mail Append Total Size Max   (メール添付ファイル合計サイズMAX)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(512, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 12)
        Me.Label12.TabIndex = 64
        Me.Label12.Text = "(byte)"
        '
        'chkSyncDelete
        '
        Me.chkSyncDelete.AutoSize = True
        Me.chkSyncDelete.Location = New System.Drawing.Point(14, 136)
        Me.chkSyncDelete.Name = "chkSyncDelete"
        Me.chkSyncDelete.Size = New System.Drawing.Size(468, 16)
        Me.chkSyncDelete.TabIndex = 65
        Me.chkSyncDelete.Text = "Del from Sync(If Org Del) (オリジナルが削除されたら同期フォルダからも削除)"
        Me.chkSyncDelete.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 261)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(323, 12)
        Me.Label13.TabIndex = 66
        Me.Label13.Text = "Ftp File Name Char Code(ＦＴＰファイル名の文字コード)"
        '
        'rdoFtpFlNmCode_SJIS
        '
        Me.rdoFtpFlNmCode_SJIS.AutoSize = True
        Me.rdoFtpFlNmCode_SJIS.Checked = True
        Me.rdoFtpFlNmCode_SJIS.Location = New System.Drawing.Point(370, 259)
        Me.rdoFtpFlNmCode_SJIS.Name = "rdoFtpFlNmCode_SJIS"
        Me.rdoFtpFlNmCode_SJIS.Size = New System.Drawing.Size(47, 16)
        Me.rdoFtpFlNmCode_SJIS.TabIndex = 67
        Me.rdoFtpFlNmCode_SJIS.TabStop = True
        Me.rdoFtpFlNmCode_SJIS.Text = "SJIS"
        Me.rdoFtpFlNmCode_SJIS.UseVisualStyleBackColor = True
        '
        'rdoFtpFlNmCode_EUC
        '
        Me.rdoFtpFlNmCode_EUC.AutoSize = True
        Me.rdoFtpFlNmCode_EUC.Location = New System.Drawing.Point(418, 259)
        Me.rdoFtpFlNmCode_EUC.Name = "rdoFtpFlNmCode_EUC"
        Me.rdoFtpFlNmCode_EUC.Size = New System.Drawing.Size(41, 16)
        Me.rdoFtpFlNmCode_EUC.TabIndex = 68
        Me.rdoFtpFlNmCode_EUC.Text = "EUC"
        Me.rdoFtpFlNmCode_EUC.UseVisualStyleBackColor = True
        '
        'rdoFtpFlNmCode_JIS
        '
        Me.rdoFtpFlNmCode_JIS.AutoSize = True
        Me.rdoFtpFlNmCode_JIS.Location = New System.Drawing.Point(466, 259)
        Me.rdoFtpFlNmCode_JIS.Name = "rdoFtpFlNmCode_JIS"
        Me.rdoFtpFlNmCode_JIS.Size = New System.Drawing.Size(41, 16)
        Me.rdoFtpFlNmCode_JIS.TabIndex = 69
        Me.rdoFtpFlNmCode_JIS.Text = "JIS"
        Me.rdoFtpFlNmCode_JIS.UseVisualStyleBackColor = True
        '
        'rdoFtpFlNmCode_UTF8
        '
        Me.rdoFtpFlNmCode_UTF8.AutoSize = True
        Me.rdoFtpFlNmCode_UTF8.Location = New System.Drawing.Point(514, 259)
        Me.rdoFtpFlNmCode_UTF8.Name = "rdoFtpFlNmCode_UTF8"
        Me.rdoFtpFlNmCode_UTF8.Size = New System.Drawing.Size(47, 16)
        Me.rdoFtpFlNmCode_UTF8.TabIndex = 70
        Me.rdoFtpFlNmCode_UTF8.Text = "UTF8"
        Me.rdoFtpFlNmCode_UTF8.UseVisualStyleBackColor = True
        '
        'frmSettingCommon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 366)
        Me.Controls.Add(Me.rdoFtpFlNmCode_UTF8)
        Me.Controls.Add(Me.rdoFtpFlNmCode_JIS)
        Me.Controls.Add(Me.rdoFtpFlNmCode_EUC)
        Me.Controls.Add(Me.rdoFtpFlNmCode_SJIS)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.chkSyncDelete)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtMailApndMax)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtUpdLogList)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtCmdExecWait)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtMailSendWait)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtProxyServer)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtDiffSepaChar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDiffFitLines)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkDiffFitLAuto)
        Me.Controls.Add(Me.chkDiffBinJudge)
        Me.Controls.Add(Me.chkMailBinJudge)
        Me.Controls.Add(Me.txtMainLoopTimer)
        Me.Controls.Add(Me.Label10)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSettingCommon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setting Common(共通設定)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMainLoopTimer As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkMailBinJudge As System.Windows.Forms.CheckBox
    Friend WithEvents chkDiffBinJudge As System.Windows.Forms.CheckBox
    Friend WithEvents chkDiffFitLAuto As System.Windows.Forms.CheckBox
    Friend WithEvents txtDiffFitLines As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDiffSepaChar As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtMailSendWait As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCmdExecWait As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtUpdLogList As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMailApndMax As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkSyncDelete As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents rdoFtpFlNmCode_SJIS As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFtpFlNmCode_EUC As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFtpFlNmCode_JIS As System.Windows.Forms.RadioButton
    Friend WithEvents rdoFtpFlNmCode_UTF8 As System.Windows.Forms.RadioButton
End Class
