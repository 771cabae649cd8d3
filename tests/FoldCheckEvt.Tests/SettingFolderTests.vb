''' <summary>Setting Folder adds, updates and deletes watched entries.</summary>
Public Class SettingFolderTests
    Public Sub TestAddUpdateDeleteEntries()
        Dim dir As String = FolderCheckTests.Dir
        If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        Dim form As frmSettingFolder = Global.FoldCheckEvt.My.MyProject.Forms.frmSettingFolder
        form.Show()

        ' A path that does not exist is not added when the user says No.
        form.txtPTH.Text = "/nonexistent/place"
        Runner.Answer("Yes", "No")
        form.btnAdd.PerformClick()
        Assert.Single(clsEnv.Fields.ChkFoldPTH)

        ' The folder mark is added by the listing check; the password is stored encrypted.
        form.txtPTH.Text = dir.TrimEnd("/"c)
        form.txtPSW.Text = "secret"
        form.txtEXT.Text = ".txt  .log"
        Runner.Answer("Yes", "OK")
        form.btnAdd.PerformClick()
        Assert.Equal("成功(Success!!)", Runner.Dialogs.Last())
        Assert.Equal({"C:\Sample\", dir}, clsEnv.Fields.ChkFoldPTH)
        Assert.Equal("txt,log", clsEnv.Fields.ChkFoldEXT(1))
        Assert.StartsWith("==**//", clsEnv.Fields.ChkFoldPSW(1))
        Assert.Equal("secret", form.txtPSW.Text)
        Assert.Contains("<string>" & dir & "</string>", File.ReadAllText(Runner.AppPath & "Env\Env.xml"))
        Assert.Equal("2." & dir, main.mnuOrg.Items(1).Text)

        ' A keyword keeps Sync on.
        form.txtKWD.Text = "word"
        form.chkSYN.Checked = True
        form.chkSYN.Checked = False
        Assert.True(form.chkSYN.Checked)
        form.txtKWD.Text = ""
        form.chkSYN.Checked = False

        ' Changing the extensions clears the entry's cached data.
        clsEnv.Fields.ChkFoldDAT(1) = "D02"
        Directory.CreateDirectory(Runner.AppPath & "Dat\D02")
        form.Close()
        form = Global.FoldCheckEvt.My.MyProject.Forms.frmSettingFolder
        Runner.Answer("Yes")
        form.Show()
        form.txtEXT.Text = "log"
        Runner.Answer("Yes", "OK")
        form.btnUpd.PerformClick()
        Assert.Equal("log", clsEnv.Fields.ChkFoldEXT(1))
        Assert.Equal("D02", clsEnv.Fields.ChkFoldDAT(1))
        Assert.False(Directory.Exists(Runner.AppPath & "Dat\D02"))

        Runner.Answer("Yes", "OK")
        form.btnDel.PerformClick()
        Assert.Equal({"C:\Sample\"}, clsEnv.Fields.ChkFoldPTH)
        Assert.Single(main.mnuSync.Items)
    End Sub
End Class
