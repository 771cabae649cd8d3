''' <summary>
''' The folder check, Setting Folder and the history window on FTP: pyftpdlib on 127.0.0.1 serves
''' Root, with user "user" and password "pw", and user "nolist" (same password), who may enter
''' folders but not list them.
''' </summary>
Public Class FtpTests
    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "fce-ftp") & "/"
    ''' <summary>
    ''' Shared, so one server process serves every test in the run.
    ''' </summary>
    Private Shared server As Process
    Public Shared Port As Integer

    Public Shared Sub StartServer()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Directory.CreateDirectory(Root & "dir/sub")
        File.WriteAllText(Root & "dir/a.txt", "one")
        File.WriteAllText(Root & "dir/sub/b.txt", "b")
        ' The served tree is reset on every call, even when the server is already running.
        If server IsNot Nothing Then Return
        ' Binding port 0 lets the system pick a free port, which is read back and released for the
        ' server to use.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The port and the root folder reach the script as argv[1] and argv[2].
        Dim script As String = "import sys;from pyftpdlib.authorizers import DummyAuthorizer as A;from pyftpdlib.handlers import FTPHandler as H;from pyftpdlib.servers import FTPServer as S;" &
            "a=A();a.add_user('user','pw',sys.argv[2],perm='elradfmwMT');a.add_user('nolist','pw',sys.argv[2],perm='e');H.authorizer=a;S(('127.0.0.1',int(sys.argv[1])),H).serve_forever()"
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-c """ & script & """ " & Port & " " & Root) With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Stops the server when the test process exits.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() server.Kill()
        ' Waits up to about five seconds for the server to accept a connection. If it never does,
        ' the method returns without error.
        For i As Integer = 0 To 50
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Private Shared Function Stamp(ByVal name As String, ByVal minutes As Integer) As String
        ' Times are set in UTC and returned in the log's format. The tests compare them directly
        ' with the logged dates.
        Dim t As New Date(2024, 1, 1, 10, minutes, 0, DateTimeKind.Utc)
        File.SetLastWriteTimeUtc(Root & name, t)
        Return t.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

    Public Sub TestFtpChangesAreLoggedAndFetched()
        StartServer()
        Dim oldA As String = Stamp("dir/a.txt", 1)
        Dim oldB As String = Stamp("dir/sub/b.txt", 2)
        Dim check As New FolderCheckTests
        check.Watch()
        Dim url As String = "ftp://user:pw@127.0.0.1:" & Port & "/dir/"
        clsEnv.Fields.ChkFoldPTH(0) = url
        ' ChkFoldPSV is set only here; the login test below leaves it unset.
        clsEnv.Fields.ChkFoldPSV(0) = True
        clsEnv.Fields.ChkFoldSYN(0) = True
        Dim sh As String = FolderCheckTests.Script("fce-ftp")
        clsEnv.Fields.ChkFoldCMD(0) = True
        clsEnv.Fields.ChkFoldCLN(0) = sh & " %N%"
        clsEnv.Fields.ChkFoldCOO(0) = False
        check.Tick()
        ' Sync fetches the server's a.txt into Bak on the baseline tick.
        Assert.Equal("one", File.ReadAllText(Runner.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(0) & "\Bak\a.txt"))

        File.WriteAllText(Root & "dir/a.txt", "three")
        Dim newA As String = Stamp("dir/a.txt", 3)
        File.WriteAllText(Root & "dir/c.txt", "c")
        Dim newC As String = Stamp("dir/c.txt", 4)
        File.Delete(Root & "dir/sub/b.txt")
        check.Tick()
        ' The log keeps the path without its user and password, and the password only encrypted.
        Dim logged As String = "ftp://127.0.0.1:" & Port & "/dir/"
        ' Sizes: "one" is 3 bytes, "three" 5, "c" 1 and "b" 1.
        Assert.Equal({"UPD|" & logged & "a.txt|" & oldA & "|" & newA & "|3|5", "ADD|" & logged & "c.txt||" & newC & "||1", "DEL|" & logged & "sub/b.txt|" & oldB & "||1|"}, FolderCheckTests.UpdLog())
        Dim fields() As String = File.ReadAllLines(Runner.AppPath & "Log\FoldUpdLog" & Now.ToString("dd") & ".log")(0).Split(ControlChars.Tab)
        Assert.Equal({"user", "pw"}, {fields(7), clsCriptDes3.CryptDesStrs(fields(8).Substring(6), False, "20050530")})
        Dim dat As String = Runner.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(0)
        ' Waits for three runs, one per change. After sorting, the first two lines are the copies
        ' fetched into TmpN.
        Assert.Equal({"[" & dat.Replace("\", "/") & "/TmpN/a.txt]", "[" & dat.Replace("\", "/") & "/TmpN/c.txt]"}, FolderCheckTests.Ran(sh, 3).Select(Function(l) l.Replace("\", "/")).OrderBy(Function(l) l).Take(2))
        Assert.Equal("c", File.ReadAllText(dat & "\TmpN\c.txt"))
        Assert.Equal("three", File.ReadAllText(dat & "\Bak\a.txt"))

        ' Text on the ftp:// row fetches the file into Tmp\ and opens that copy.
        HistoryTests.UseStandIns()
        Process.Start("mono", Runner.AppPath & "RegisterTxt.exe " & HistoryTests.Repo & "stubs/bin/texteditor").WaitForExit()
        check.main.mnuHistory.PerformClick()
        Dim history As frmHistory = Global.FoldCheckEvt.My.MyProject.Forms.frmHistory
        history.dgvList.ClearSelection()
        history.dgvList.Rows(0).Cells(2).Selected = True
        Runner.Answer("Yes")
        history.btnText.PerformClick()
        ' The fetched copy is placed under Tmp, following the server path below the host.
        Assert.Equal({"texteditor " & Runner.AppPath & "Tmp\dir\c.txt"}, HistoryTests.OpenedLines(1))
        Assert.Equal("c", File.ReadAllText(Runner.AppPath & "Tmp\dir\c.txt"))
    End Sub

    Public Sub TestFtpLoginFromEntryFieldsActiveModeAndWrongPassword()
        StartServer()
        Dim check As New FolderCheckTests
        check.Watch()
        clsEnv.Fields.ChkFoldPTH(0) = "ftp://127.0.0.1:" & Port & "/dir/"
        clsEnv.Fields.ChkFoldUID(0) = "user"
        clsEnv.Fields.ChkFoldPSW(0) = "==**//" & clsCriptDes3.CryptDesStrs("pw", True, "20050530")
        check.Tick()
        File.WriteAllText(Root & "dir/d.txt", "d")
        check.Tick()
        ' Only the mode and path prefix of the single logged line is compared.
        Assert.Equal("ADD|ftp://127.0.0.1:" & Port & "/dir/d.txt", FolderCheckTests.UpdLog().Single().Substring(0, ("ADD|ftp://127.0.0.1:" & Port & "/dir/d.txt").Length))

        clsEnv.Fields.ChkFoldPSW(0) = "==**//" & clsCriptDes3.CryptDesStrs("wrong", True, "20050530")
        check.Tick()
        Assert.Contains("FtpConnect Error(127.0.0.1)", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))
        ' A failed login leaves the main timer running.
        Assert.True(check.main.tmrMain.Enabled)
    End Sub

    Public Sub TestFailedListingIsNotReportedAsDeletion()
        StartServer()
        Dim check As New FolderCheckTests
        check.Watch()
        clsEnv.Fields.ChkFoldPTH(0) = "ftp://127.0.0.1:" & Port & "/dir/a.txt"
        clsEnv.Fields.ChkFoldUID(0) = "user"
        clsEnv.Fields.ChkFoldPSW(0) = "pw"
        check.Tick()
        clsEnv.Fields.ChkFoldUID(0) = "nolist"
        ' The "nolist" user may enter the folder but not list it.
        check.Tick()
        ' A failed listing must not be read as every file having been deleted.
        Assert.Empty(FolderCheckTests.UpdLog())
        Assert.Contains("FtpDir Error", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))
    End Sub

    Public Sub TestListingEncodesTheSearchedName()
        StartServer()
        Directory.CreateDirectory(Root & "jp")
        ' ISO-2022-JP output is 7-bit, so decoding it as ASCII keeps the bytes as they are. The
        ' file name on disk is the JIS-encoded name.
        File.WriteAllText(Root & "jp/" & Text.Encoding.ASCII.GetString(Text.Encoding.GetEncoding("ISO-2022-JP").GetBytes("テスト.txt")), "j")
        Dim ftp As New clsFtp
        ftp.FtpConnect("127.0.0.1:" & Port, "user", "pw", "", True, "JIS")
        ftp.FtpCd("/jp")
        ' The first tab field of the listing line holds the name decoded back from JIS.
        Assert.Equal("テスト.txt", ftp.FtpDir("テスト.txt").Single().Split(ControlChars.Tab)(0))
        ftp.FtpDisconnect()
        ' Removed so that other listings of the root do not see this folder.
        Directory.Delete(Root & "jp", True)
    End Sub

    Public Sub TestSettingFolderListsFtpPath()
        StartServer()
        Global.FoldCheckEvt.My.MyProject.Forms.frmMain.Show()
        Dim form As frmSettingFolder = Global.FoldCheckEvt.My.MyProject.Forms.frmSettingFolder
        form.Show()
        form.txtPTH.Text = "ftp://127.0.0.1:" & Port & "/dir"
        form.txtUID.Text = "user"
        form.txtPSW.Text = "pw"
        Runner.Answer("Yes", "OK")
        form.btnAdd.PerformClick()
        ' A trailing "/" is added to the entered path.
        Assert.Equal("ftp://127.0.0.1:" & Port & "/dir/", clsEnv.Fields.ChkFoldPTH(1))
        ' The password is saved encrypted behind the six-character prefix.
        Assert.Equal("pw", clsCriptDes3.CryptDesStrs(clsEnv.Fields.ChkFoldPSW(1).Substring(6), False, "20050530"))
    End Sub
End Class
