''' <summary>The local folder check, as tmrMain_Tick runs it under the trial licence.</summary>
Public Class FolderCheckTests
    ''' <summary>
    ''' Ends in "/" because the tests build every path by plain concatenation, such as Dir &amp;
    ''' "a.txt".
    ''' </summary>
    Public Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "fce-watch") & "/"
    ''' <summary>
    ''' Shared, so it keeps advancing across tests in one run. Each Put moves it forward by a
    ''' minute, so every write gets a distinct write time that does not depend on the clock or on
    ''' two writes landing in the same second.
    ''' </summary>
    Private Shared stamp As Date = New Date(2024, 1, 1, 10, 0, 0)
    Public main As frmMain

    ''' <summary>One watched entry on Dir under the trial licence, before its first tick.</summary>
    Public Sub Watch(Optional ByVal adu As String = "ADD,UPD,DEL")
        ' Starts from a fresh tree, so files left over from an earlier test are not reported as
        ' changes.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir & "sub")
        Put("a.txt", "line1" & vbCrLf)
        Put("sub/b.txt", "b" & vbCrLf)
        Runner.Entries(1)
        clsEnv.Fields.ChkFoldCHK(0) = True
        clsEnv.Fields.ChkFoldPTH(0) = Dir
        clsEnv.Fields.ChkFoldADU(0) = adu
        ' Writes the default key into License.dat so the check runs under the trial licence.
        File.WriteAllText(Runner.AppPath & "License.dat", clsLicense.DefLicensekey)
        main = Global.FoldCheckEvt.My.MyProject.Forms.frmMain
        main.Show()
    End Sub

    ''' <summary>Writes a file with a write time one minute later than the last one.</summary>
    Public Shared Sub Put(ByVal name As String, ByVal text As String)
        File.WriteAllText(Dir & name, text)
        ' Example: starting from 10:00, the first Put stamps 10:01 and the second 10:02.
        stamp = stamp.AddMinutes(1)
        File.SetLastWriteTime(Dir & name, stamp)
    End Sub

    Public Sub Tick()
        ' Runs the tick handler by name, so each call performs one check instead of waiting for
        ' the timer.
        Runner.Fire(main, "tmrMain_Tick")
    End Sub

    Public Shared Function UpdLog() As String()
        Dim logFile As String = Runner.AppPath & "Log\FoldUpdLog" & Now.ToString("dd") & ".log"
        ' Drops the first tab field and keeps the next six, joined by "|": mode, path, old date,
        ' new date, old size and new size. A day with no log file gives an empty array.
        Return If(File.Exists(logFile), File.ReadAllLines(logFile).Select(Function(l) String.Join("|", l.Split(ControlChars.Tab).Skip(1).Take(6))).ToArray(), New String() {})
    End Function

    Public Sub TestAddUpdateDeleteAreLogged()
        Watch()
        clsEnv.Fields.ChkFoldBAL(0) = True
        ' The first tick only takes the baseline listing. It writes Flist.txt and logs nothing.
        Tick()
        Assert.True(File.Exists(Runner.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(0) & "\Flist.txt"))
        ' Old write times are read before the changes, in the format the log uses.
        Dim oldB As String = File.GetLastWriteTime(Dir & "sub/b.txt").ToString("yyyy/MM/dd HH:mm:ss")
        Dim oldA As String = File.GetLastWriteTime(Dir & "a.txt").ToString("yyyy/MM/dd HH:mm:ss")
        Put("a.txt", "line1" & vbCrLf & "line2" & vbCrLf)
        Put("c.txt", "new")
        File.Delete(Dir & "sub/b.txt")
        Tick()
        Dim newA As String = File.GetLastWriteTime(Dir & "a.txt").ToString("yyyy/MM/dd HH:mm:ss")
        ' The sizes are byte counts. "line1" plus CR LF is 7 bytes, and with a second such line it
        ' is 14. "new" is 3 bytes, and "b" plus CR LF is 3. An ADD leaves the old date and size
        ' empty; a DEL leaves the new ones empty.
        Assert.Equal({"UPD|" & Dir & "a.txt|" & oldA & "|" & newA & "|7|14", "ADD|" & Dir & "c.txt||" & File.GetLastWriteTime(Dir & "c.txt").ToString("yyyy/MM/dd HH:mm:ss") & "||3",
                      "DEL|" & Dir & "sub/b.txt|" & oldB & "||3|"}, UpdLog())
        Assert.True(main.tmrUpd.Enabled)
        ' Nothing changed: nothing more is logged.
        Tick()
        Assert.Equal(3, UpdLog().Length)
    End Sub

    Public Sub TestExtensionFilterAndSubfolders()
        Watch()
        ' The empty entry after the comma matches nothing.
        clsEnv.Fields.ChkFoldEXT(0) = "log,"
        clsEnv.Fields.ChkFoldSFD(0) = False
        ' Baseline tick, taken before the files the filter is tested on exist.
        Tick()
        Put("x.log", "1")
        Put("y.txt", "2")
        Put("sub/z.log", "3")
        Tick()
        ' "ADD|" takes positions 0 to 3, so the first "|" found from index 4 ends the path. Only
        ' mode and path are compared. y.txt fails the extension filter, and sub/z.log is skipped
        ' because ChkFoldSFD is False.
        Assert.Equal({"ADD|" & Dir & "x.log"}, UpdLog().Select(Function(l) l.Substring(0, l.IndexOf("|", 4))))
    End Sub

    Public Sub TestSyncMirrorsChangesAndDeletions()
        Watch()
        clsEnv.Fields.ChkFoldSYN(0) = True
        Tick()
        Dim bak As String = Runner.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(0) & "\Bak\"
        Assert.Equal("line1" & vbCrLf, File.ReadAllText(bak & "a.txt"))
        Put("a.txt", "changed")
        Tick()
        Assert.Equal("changed", File.ReadAllText(bak & "a.txt"))
        File.Delete(Dir & "a.txt")
        Tick()
        Assert.False(File.Exists(bak & "a.txt"))
        ' A deletion removes only that file's copy from Bak; the rest of the mirror stays.
        Assert.True(File.Exists(bak & "sub/b.txt"))
    End Sub

    Public Shared Function Script(ByVal name As String) As String
        Dim sh As String = Path.Combine(Path.GetTempPath(), name & ".sh")
        ' Each run of the script appends one line to <script>.out, with every argument in
        ' brackets. One line therefore means one run, and an empty argument shows as "[]".
        File.WriteAllText(sh, "#!/bin/sh" & vbLf & "for a in ""$@""; do printf '[%s]' ""$a"" >> " & sh & ".out; done; echo >> " & sh & ".out" & vbLf)
        File.Delete(sh & ".out")
        ' The script must be executable for the check to start it directly.
        Process.Start("chmod", "+x " & sh).WaitForExit()
        Return sh
    End Function

    Public Shared Function Ran(ByVal sh As String, Optional ByVal lines As Integer = 1) As String()
        ' Polls up to 51 times, 100 ms apart, until the output has the wanted number of lines. It
        ' then returns whatever exists, or an empty array if there is no output.
        For i As Integer = 0 To 50
            If File.Exists(sh & ".out") AndAlso File.ReadAllLines(sh & ".out").Length >= lines Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(File.Exists(sh & ".out"), File.ReadAllLines(sh & ".out"), New String() {})
    End Function

    Public Sub TestCommandPerFileAndOnce()
        Dim sh As String = Script("fce-cmd")
        Watch()
        clsEnv.Fields.ChkFoldCMD(0) = True
        clsEnv.Fields.ChkFoldCOO(0) = False
        clsEnv.Fields.ChkFoldCLN(0) = sh & " %F% %N% %O% %D% plain"
        Tick()
        Put("a.txt", "two")
        Tick()
        Dim tmp As String = Runner.AppPath & "Dat/" & clsEnv.Fields.ChkFoldDAT(0)
        ' Backslashes are turned into "/" so the Windows-style paths compare equal. The expected
        ' line shows the placeholder mapping: %F% is the watched file, %N% and %O% are the new and
        ' old copies under TmpN and TmpO, and %D% is the diff file under TmpT.
        Assert.Equal({"[" & Dir & "a.txt][" & tmp & "/TmpN/a.txt][" & tmp & "/TmpO/a.txt][" & tmp & "/TmpT/a.txt.dff][plain]"}, Ran(sh).Select(Function(l) l.Replace("\", "/")))
        Assert.Equal("line1" & vbCrLf, File.ReadAllText(tmp & "/TmpO/a.txt"))

        ' Only Once: one run with the four list files; CmdExecWait holds the next run back.
        File.Delete(sh & ".out")
        clsEnv.Fields.ChkFoldCOO(0) = True
        Put("a.txt", "three")
        Put("c.txt", "c")
        Tick()
        Dim args() As String = Ran(sh)(0).Trim("["c, "]"c).Split({"]["}, StringSplitOptions.None)
        ' Four list-file paths plus the literal "plain".
        Assert.Equal(5, args.Length)
        ' The first list file holds every changed path, one per line.
        Assert.Equal({Dir & "a.txt", Dir & "c.txt"}, File.ReadAllLines(args(0)))
        Assert.EndsWith("TmpN/c.txt", File.ReadAllLines(args(1))(1).Replace("\", "/"))
        clsEnv.Fields.CmdExecWait = 3600
        Put("c.txt", "cc")
        Tick()
        ' Ran returns as soon as one line exists, so this sleep is the only window in which a
        ' held-back second run could have shown up.
        Threading.Thread.Sleep(500)
        Assert.Single(Ran(sh))
    End Sub

    Public Sub TestKeywordFiltersByDiff()
        Watch()
        ' Setting Folder turns Sync on with a keyword, so the diff has the old copy.
        clsEnv.Fields.ChkFoldSYN(0) = True
        clsEnv.Fields.ChkFoldKWD(0) = "(alpha OR beta) gamma"
        Tick()
        Put("a.txt", "line1" & vbCrLf & "alpha only" & vbCrLf)
        Tick()
        ' The change contains alpha but not gamma, so the keyword expression fails and nothing is
        ' logged.
        Assert.Empty(UpdLog())
        Put("a.txt", "line1" & vbCrLf & "beta and gamma" & vbCrLf)
        Tick()
        Assert.Single(UpdLog())
    End Sub

    Public Sub TestNoChangeReportsNoneMessage()
        Dim sh As String = Script("fce-non")
        Watch("ADD,UPD,DEL,NON")
        clsEnv.Fields.ChkFoldCMD(0) = True
        clsEnv.Fields.ChkFoldCLN(0) = sh & " %F% %N%"
        clsEnv.Fields.ChkFoldBAL(0) = True
        Tick()
        ' With NON in the entry, the baseline tick still runs no command.
        Assert.False(File.Exists(sh & ".out"))
        Tick()
        ' On a tick with no changes, the command runs once with %F% and %N% empty.
        Assert.Equal({"[][]"}, Ran(sh))
        Assert.True(main.tmrUpd.Enabled)
    End Sub
End Class
