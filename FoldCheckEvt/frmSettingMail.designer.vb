<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingMail
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows Form デザイナで必要です。
    'Windows Form デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingMail))
        Me.txtMailTo = New System.Windows.Forms.TextBox
        Me.cmbMailAuth = New System.Windows.Forms.ComboBox
        Me.txtMailFrom = New System.Windows.Forms.TextBox
        Me.txtMailPass = New System.Windows.Forms.TextBox
        Me.txtMailUser = New System.Windows.Forms.TextBox
        Me.txtMailSmtpSvr = New System.Windows.Forms.TextBox
        Me.txtMailPopSvr = New System.Windows.Forms.TextBox
        Me.txtMailSmtpPrt = New System.Windows.Forms.TextBox
        Me.txtMailPopPrt = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtMailTitle = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMailBody = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.chkMailSmtpSSL = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtMailTo
        '
        Me.txtMailTo.Location = New System.Drawing.Point(127, 187)
        Me.txtMailTo.Name = "txtMailTo"
        Me.txtMailTo.Size = New System.Drawing.Size(409, 19)
        Me.txtMailTo.TabIndex = 9
        '
        'cmbMailAuth
        '
        Me.cmbMailAuth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMailAuth.FormattingEnabled = True
        Me.cmbMailAuth.Items.AddRange(New Object() {"POP before SMTP", "SMTP AUTH LOGIN", "SMTP AUTH CRAM-MD5", "SMTP AUTH PLAIN"})
        Me.cmbMailAuth.Location = New System.Drawing.Point(127, 11)
        Me.cmbMailAuth.Name = "cmbMailAuth"
        Me.cmbMailAuth.Size = New System.Drawing.Size(409, 20)
        Me.cmbMailAuth.TabIndex = 0
        '
        'txtMailFrom
        '
        Me.txtMailFrom.Location = New System.Drawing.Point(127, 162)
        Me.txtMailFrom.Name = "txtMailFrom"
        Me.txtMailFrom.Size = New System.Drawing.Size(409, 19)
        Me.txtMailFrom.TabIndex = 8
        '
        'txtMailPass
        '
        Me.txtMailPass.Location = New System.Drawing.Point(127, 137)
        Me.txtMailPass.Name = "txtMailPass"
        Me.txtMailPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtMailPass.Size = New System.Drawing.Size(409, 19)
        Me.txtMailPass.TabIndex = 7
        '
        'txtMailUser
        '
        Me.txtMailUser.Location = New System.Drawing.Point(127, 112)
        Me.txtMailUser.Name = "txtMailUser"
        Me.txtMailUser.Size = New System.Drawing.Size(409, 19)
        Me.txtMailUser.TabIndex = 6
        '
        'txtMailSmtpSvr
        '
        Me.txtMailSmtpSvr.Location = New System.Drawing.Point(127, 62)
        Me.txtMailSmtpSvr.Name = "txtMailSmtpSvr"
        Me.txtMailSmtpSvr.Size = New System.Drawing.Size(296, 19)
        Me.txtMailSmtpSvr.TabIndex = 3
        '
        'txtMailPopSvr
        '
        Me.txtMailPopSvr.Location = New System.Drawing.Point(127, 37)
        Me.txtMailPopSvr.Name = "txtMailPopSvr"
        Me.txtMailPopSvr.Size = New System.Drawing.Size(296, 19)
        Me.txtMailPopSvr.TabIndex = 1
        '
        'txtMailSmtpPrt
        '
        Me.txtMailSmtpPrt.Location = New System.Drawing.Point(496, 62)
        Me.txtMailSmtpPrt.Name = "txtMailSmtpPrt"
        Me.txtMailSmtpPrt.Size = New System.Drawing.Size(40, 19)
        Me.txtMailSmtpPrt.TabIndex = 4
        '
        'txtMailPopPrt
        '
        Me.txtMailPopPrt.Location = New System.Drawing.Point(496, 37)
        Me.txtMailPopPrt.Name = "txtMailPopPrt"
        Me.txtMailPopPrt.Size = New System.Drawing.Size(40, 19)
        Me.txtMailPopPrt.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 65)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(101, 12)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Mail Smtp Server"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 12)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Mail Auth"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 12)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Mail Pop Server"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(442, 40)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Port No."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(442, 65)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 12)
        Me.Label6.TabIndex = 32
        Me.Label6.Text = "Port No."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 115)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 12)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Mail User ID"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 140)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 12)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "Mail Password"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 165)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(113, 12)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Mail Address(FROM)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(13, 190)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(101, 12)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Mail Address(TO)"
        '
        'txtMailTitle
        '
        Me.txtMailTitle.Location = New System.Drawing.Point(127, 212)
        Me.txtMailTitle.Name = "txtMailTitle"
        Me.txtMailTitle.Size = New System.Drawing.Size(409, 19)
        Me.txtMailTitle.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 215)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Mail Title"
        '
        'txtMailBody
        '
        Me.txtMailBody.Location = New System.Drawing.Point(127, 237)
        Me.txtMailBody.Multiline = True
        Me.txtMailBody.Name = "txtMailBody"
        Me.txtMailBody.Size = New System.Drawing.Size(409, 95)
        Me.txtMailBody.TabIndex = 11
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 240)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(59, 12)
        Me.Label11.TabIndex = 40
        Me.Label11.Text = "Mail Body"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(127, 338)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(409, 25)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkMailSmtpSSL
        '
        Me.chkMailSmtpSSL.AutoSize = True
        Me.chkMailSmtpSSL.Location = New System.Drawing.Point(127, 87)
        Me.chkMailSmtpSSL.Name = "chkMailSmtpSSL"
        Me.chkMailSmtpSSL.Size = New System.Drawing.Size(252, 16)
        Me.chkMailSmtpSSL.TabIndex = 5
        Me.chkMailSmtpSSL.Text = "SMTP SSL(セキュリティで保護された接続)"
        Me.chkMailSmtpSSL.UseVisualStyleBackColor = True
        '
        'frmSettingMail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 375)
        Me.Controls.Add(Me.chkMailSmtpSSL)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtMailBody)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtMailTitle)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtMailTo)
        Me.Controls.Add(Me.cmbMailAuth)
        Me.Controls.Add(Me.txtMailFrom)
        Me.Controls.Add(Me.txtMailPass)
        Me.Controls.Add(Me.txtMailUser)
        Me.Controls.Add(Me.txtMailSmtpSvr)
        Me.Controls.Add(Me.txtMailPopSvr)
        Me.Controls.Add(Me.txtMailSmtpPrt)
        Me.Controls.Add(Me.txtMailPopPrt)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label10)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSettingMail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setting Mail(メール設定)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMailTo As System.Windows.Forms.TextBox
    Friend WithEvents cmbMailAuth As System.Windows.Forms.ComboBox
    Friend WithEvents txtMailFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPass As System.Windows.Forms.TextBox
    Friend WithEvents txtMailUser As System.Windows.Forms.TextBox
    Friend WithEvents txtMailSmtpSvr As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPopSvr As System.Windows.Forms.TextBox
    Friend WithEvents txtMailSmtpPrt As System.Windows.Forms.TextBox
    Friend WithEvents txtMailPopPrt As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtMailTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMailBody As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkMailSmtpSSL As System.Windows.Forms.CheckBox
End Class
