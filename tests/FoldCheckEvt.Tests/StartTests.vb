''' <summary>
''' Starts the program as a user would by showing frmMain, then drives its tray menu and a settings
''' window. Each test begins from Runner.Reset's empty program folder. Showing frmMain therefore
''' either loads a saved Env.xml or writes one with defaults. The first test saves two entries with
''' serialize before the show, then checks the menus, icon and timer. The last test changes the loop
''' timer through frmSettingCommon.
''' </summary>
Public Class StartTests
    ''' <summary>The start as clsMain.Main runs frmMain, then Check Stop / Start.</summary>
    Public Sub TestStartLoadsAndCheckStopStart()
        ' Gives every ChkFold array two default slots, so the two paths below fit.
        Runner.Entries(2)
        clsEnv.Fields.ChkFoldPTH = {"/tmp/a/", "ftp://host/b/"}
        clsEnv.serialize()
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        Assert.StartsWith("FoldCheckEvt (Ver.", main.Text)
        Assert.True(Directory.Exists(Runner.AppPath & "Dat") AndAlso Directory.Exists(Runner.AppPath & "Tmp"))
        Assert.Equal({"1./tmp/a/", "2.ftp://host/b/"}, main.mnuOrg.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        Assert.Equal({"1./tmp/a/", "2.ftp://host/b/"}, main.mnuSync.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        Assert.NotNull(main.nicMain.Icon)
        Assert.True(main.tmrMain.Enabled)
        ' After loading, the timer runs at 30 seconds; after Start from the menu it runs at 10
        ' seconds.
        Assert.Equal(30000, main.tmrMain.Interval)

        main.mnuStop.PerformClick()
        Assert.False(main.tmrMain.Enabled)
        main.mnuStart.PerformClick()
        Assert.True(main.tmrMain.Enabled)
        Assert.Equal(10000, main.tmrMain.Interval)
    End Sub

    ''' <summary>A first start writes Env\Env.xml with the defaults.</summary>
    Public Sub TestFirstStartWritesDefaults()
        Global.FoldCheckEvt.My.MyProject.Forms.frmMain.Show()
        Dim xml As String = File.ReadAllText(Runner.AppPath & "Env\Env.xml")
        Assert.Contains("<MainLoopTimer>600000</MainLoopTimer>", xml)
        Assert.Contains("<string>C:\Sample\</string>", xml)
    End Sub

    ''' <summary>Setting Common refuses an empty or zero timer, saves a new one and restarts tmrMain.</summary>
    Public Sub TestSettingCommonValidatesAndRestartsTimer()
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        main.mnuSettingCommon.PerformClick()
        Dim form As frmSettingCommon = Global.FoldCheckEvt.My.MyProject.Forms.frmSettingCommon
        ' The form shows seconds, so the stored 600000 ms reads as 600.
        Assert.Equal("600", form.txtMainLoopTimer.Text)
        ' Empty, zero and non-numeric text each raise the same error, and the setting stays at
        ' 600000.
        For Each bad As String In {"", "0", "x"}
            form.txtMainLoopTimer.Text = bad
            form.btnOK.PerformClick()
        Next
        Assert.Equal(Enumerable.Repeat("ERROR (Loop Timer For Update Check)", 3), Runner.Dialogs)
        Assert.Equal(600000, clsEnv.Fields.MainLoopTimer)

        ' 5 seconds is saved as 5000 ms and applied to tmrMain at once, and the form hides after
        ' the success box.
        form.txtMainLoopTimer.Text = "5"
        Runner.Answer("Yes", "OK")
        form.btnOK.PerformClick()
        Assert.Equal("成功(Success!!)", Runner.Dialogs.Last())
        Assert.Contains("<MainLoopTimer>5000</MainLoopTimer>", File.ReadAllText(Runner.AppPath & "Env\Env.xml"))
        Assert.Equal(5000, main.tmrMain.Interval)
        Assert.False(form.Visible)
    End Sub
End Class
