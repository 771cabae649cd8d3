''' <summary>The update history window, and opening files and folders through the stand-ins.</summary>
Public Class HistoryTests
    ''' <summary>
    ''' Five levels up from the application folder.
    ''' </summary>
    Public Shared ReadOnly Repo As String = Path.GetFullPath(Runner.AppPath & "../../../../../")
    Public Shared ReadOnly Opened As String = Path.Combine(Path.GetTempPath(), "fce-opened.txt")

    ''' <summary>Stand-ins on PATH and their record file, as the start command sets them up.</summary>
    Public Shared Sub UseStandIns()
        Environment.SetEnvironmentVariable("FCE_OPENED", Opened)
        ' PATH is prepended only once, so repeated calls do not grow it.
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(Repo & "stubs/bin") Then
            Environment.SetEnvironmentVariable("PATH", Repo & "stubs/bin:" & Environment.GetEnvironmentVariable("PATH"))
        End If
        ' Clears the record so the counts in OpenedLines start from zero.
        File.Delete(Opened)
    End Sub

    Public Shared Function OpenedLines(ByVal count As Integer) As String()
        ' Same polling as FolderCheckTests.Ran: up to 51 checks, 100 ms apart.
        For i As Integer = 0 To 50
            If File.Exists(Opened) AndAlso File.ReadAllLines(Opened).Length >= count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(Opened), File.ReadAllLines(Opened), New String() {})
    End Function

    Public Sub TestHistoryListsLogsKeepsWidthsAndOpensText()
        Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("Shift-JIS")
        Dim dir As String = FolderCheckTests.Dir
        Directory.CreateDirectory(dir)
        File.WriteAllText(dir & "a.txt", "a")
        Directory.CreateDirectory(Runner.AppPath & "Log")
        ' Written in Shift-JIS. Fields with no value stay as empty tab-separated fields.
        File.WriteAllLines(Runner.AppPath & "Log\FoldUpdLog02.log", {
            "2026/12/02 10:00:00" & vbTab & "UPD" & vbTab & dir & "a.txt" & vbTab & "2026/12/01 09:00:00" & vbTab & "2026/12/02 09:59:00" & vbTab & "7" & vbTab & "14" & vbTab & vbTab & vbTab & "False",
            "2026/12/02 10:00:00" & vbTab & "ADD" & vbTab & dir & "b.txt" & vbTab & vbTab & "2026/12/02 09:58:00" & vbTab & vbTab & "3" & vbTab & vbTab & vbTab & "False"}, sjis)
        File.WriteAllLines(Runner.AppPath & "Log\FoldUpdLog01.log", {
            "2026/12/01 10:00:00" & vbTab & "DEL" & vbTab & dir & "c.txt" & vbTab & "2026/11/30 08:00:00" & vbTab & vbTab & "5" & vbTab & vbTab & vbTab & vbTab & "False"}, sjis)
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        main.mnuHistory.PerformClick()
        Dim form As frmHistory = Global.FoldCheckEvt.My.MyProject.Forms.frmHistory
        Dim rows = form.dgvList.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", {"clmCheckDate", "clmMode", "clmOldDate", "clmOldSize", "clmNewDate", "clmNewSize"}.Select(Function(c) r.Cells(c).Value)))
        ' Rows from both day files appear in one list, with day 01's row first.
        Assert.Equal({"2026/12/01 10:00:00|DEL|2026/11/30 08:00:00|5||", "2026/12/02 10:00:00|ADD|||2026/12/02 09:58:00|3", "2026/12/02 10:00:00|UPD|2026/12/01 09:00:00|7|2026/12/02 09:59:00|14"}, rows)
        ' Row 1 is the ADD row.
        Assert.Equal(Color.LightPink, form.dgvList.Rows(1).Cells("clmMode").Style.BackColor)

        form.btnSelect.PerformClick()
        form.btnCopy.PerformClick()
        ' The select-all and copy put the rows' paths on the clipboard, including the DEL row's.
        Assert.Contains(dir & "c.txt", Clipboard.GetText())

        ' Text on a local row opens the file with the .txt association's editor.
        UseStandIns()
        Process.Start("mono", Runner.AppPath & "RegisterTxt.exe " & Repo & "stubs/bin/texteditor").WaitForExit()
        form.dgvList.ClearSelection()
        ' Row 2 is the UPD row for a.txt, which exists locally.
        form.dgvList.Rows(2).Cells(2).Selected = True
        Runner.Answer("Yes")
        form.btnText.PerformClick()
        Assert.Equal({"texteditor " & dir & "a.txt"}, OpenedLines(1))

        ' Column widths come back when the window is opened again.
        form.dgvList.Columns(2).Width = 333
        form.Close()
        main.mnuHistory.PerformClick()
        ' The form is fetched again from My.Forms after Close, so the width has to have been
        ' restored.
        Assert.Equal(333, Global.FoldCheckEvt.My.MyProject.Forms.frmHistory.dgvList.Columns(2).Width)
    End Sub

    Public Sub TestDspOrgFolderOpensFtpThroughExplorerAndTellsMissingFolder()
        UseStandIns()
        Runner.Entries(2)
        clsEnv.Fields.ChkFoldPTH = {"ftp://127.0.0.1:2121/dir/", "/nonexistent/dir/"}
        clsEnv.Fields.ChkFoldUID(0) = "user"
        clsEnv.Fields.ChkFoldPSW(0) = "==**//" & clsCriptDes3.CryptDesStrs("pw", True, "20050530")
        clsEnv.serialize()
        Dim main As frmMain = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
        Runner.Fire(main, "mnuOrg_ItemClicked", New ToolStripItemClickedEventArgs(main.mnuOrg.Items(0)))
        ' The user and the decrypted password are placed into the URL passed to explorer.
        Assert.Equal({"explorer ftp://user:pw@127.0.0.1:2121/dir/"}, OpenedLines(1))
        Runner.Fire(main, "mnuOrg_ItemClicked", New ToolStripItemClickedEventArgs(main.mnuOrg.Items(1)))
        ' Exactly one dialog is raised, for the missing local folder.
        Assert.EndsWith("(Folder does not exist)", Runner.Dialogs.Single())
    End Sub
End Class
