Public Class MailSettingTests
    ''' <summary>Setting Mail checks the fields, stores the password encrypted and shows it back.</summary>
    Public Sub TestMailSettingsSaveEncryptedPassword()
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        main.mnuSettingMail.PerformClick()
        Dim form As frmSettingMail = Global.FoldCheckEvt.My.MyProject.Forms.frmSettingMail
        form.cmbMailAuth.Text = "SMTP AUTH LOGIN"
        form.txtMailSmtpSvr.Text = "127.0.0.1"
        form.txtMailUser.Text = "user"
        form.txtMailPass.Text = ""
        form.btnOK.PerformClick()
        ' Exactly one dialog, so the save stops at the missing password.
        Assert.Equal({"ERROR (Mail Password)"}, Runner.Dialogs)

        form.txtMailPass.Text = "p@ss word"
        form.txtMailFrom.Text = "from@example.com"
        form.txtMailTo.Text = "to@example.com"
        ' The next two message boxes get Yes, then OK.
        Runner.Answer("Yes", "OK")
        form.btnOK.PerformClick()
        Dim xml As String = File.ReadAllText(Runner.AppPath & "Env\Env.xml")
        Assert.Contains("<MailPass>==**//", xml)
        Assert.DoesNotContain("p@ss word", xml)
        Assert.Equal("SMTP AUTH LOGIN", clsEnv.Fields.MailAuth)

        main.mnuSettingMail.PerformClick()
        Assert.Equal("p@ss word", Global.FoldCheckEvt.My.MyProject.Forms.frmSettingMail.txtMailPass.Text)
    End Sub
End Class
