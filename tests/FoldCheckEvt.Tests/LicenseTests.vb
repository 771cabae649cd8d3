Public Class LicenseTests
    Private Shared Sub WriteLicense(ByVal line As String)
        ' Writes a single CRLF-ended line and replaces any earlier License.dat.
        File.WriteAllText(Runner.AppPath & "License.dat", line & vbCrLf)
    End Sub

    ''' <summary>The evaluation key starts the trial and is stored encrypted.</summary>
    Public Sub TestEvaluationKeyStartsTrial()
        WriteLicense(clsLicense.DefLicensekey)
        Assert.True(clsLicense.LicCheck())
        ' LicCheck has rewritten the file, so the plain evaluation key is no longer what it holds.
        Dim line As String = File.ReadAllLines(Runner.AppPath & "License.dat")(0)
        Assert.StartsWith("==**//", line)
        ' The six-character prefix is cut off before decrypting; False decrypts, where True
        ' encrypts.
        Assert.Equal(clsEnv.Fields.EvaDate, clsCriptDes3.CryptDesStrs(line.Substring(6), False, "20050530"))
        Assert.True(IsDate(clsEnv.Fields.EvaDate))
        ' The next check reads the encrypted start date back.
        Assert.True(clsLicense.LicCheck())
    End Sub

    Public Sub TestExpiredTrialAndBadLinesAreRefused()
        ' A start sixteen days back is refused even though the line is well formed.
        Dim old As String = Now.AddDays(-16).ToString("yyyy/MM/dd HH:mm:ss")
        clsEnv.Fields.EvaDate = old
        WriteLicense("==**//" & clsCriptDes3.CryptDesStrs(old, True, "20050530"))
        Assert.False(clsLicense.LicCheck())
        ' The prefix alone is not enough: text that does not decrypt is refused.
        WriteLicense("==**//notacipher")
        Assert.False(clsLicense.LicCheck())
        WriteLicense("12345")
        Assert.False(clsLicense.LicCheck())
    End Sub

    ''' <summary>License Key from the tray menu; a wrong key or an empty entry leaves the check off.</summary>
    Public Sub TestLicenseWindowFromMenu()
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        main.mnuLicense.PerformClick()
        Dim form As frmLicense = Global.FoldCheckEvt.My.MyProject.Forms.frmLicense
        Assert.True(form.Visible)
        ' An empty entry writes no License.dat.
        form.txtLicense.Text = ""
        form.btnOK.PerformClick()
        Assert.False(File.Exists(Runner.AppPath & "License.dat"))

        form.txtLicense.Text = "wrong-key"
        Runner.Answer("Yes", "OK")
        form.btnOK.PerformClick()
        Assert.Equal({"ERROR (License Key)", "Are you OK?", "License Error..."}, Runner.Dialogs)
        Assert.False(clsLicense.LicenseOk)
        ' With LicenseOk False, a tick logs no check.
        Runner.Fire(main, "tmrMain_Tick")
        Assert.DoesNotContain("-Check!!", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))

        ' The evaluation key is accepted and also writes EvaDate into Env.xml.
        form.txtLicense.Text = clsLicense.DefLicensekey
        Runner.Answer("Yes", "OK")
        form.btnOK.PerformClick()
        Assert.Equal("成功(Success!!)", Runner.Dialogs.Last())
        Assert.True(clsLicense.LicenseOk)
        Assert.StartsWith("==**//", File.ReadAllText(Runner.AppPath & "License.dat"))
        Assert.Contains("<EvaDate>" & clsEnv.Fields.EvaDate & "</EvaDate>", File.ReadAllText(Runner.AppPath & "Env\Env.xml"))
        Runner.Fire(main, "tmrMain_Tick")
        Assert.Contains("-Check!!", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))
    End Sub
End Class
