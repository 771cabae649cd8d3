Imports System.IO
Imports System.Threading

''' <summary>
''' Lists an FTP folder tree and then fetches individual files into local working folders under the
''' application path. One connection, held in ftpObj, is shared by every instance call.
''' GetFolderList fills in the login fields. GetTempFile, BackUp and MyConnect then reuse those
''' fields when they reconnect, so GetFolderList must run first on an instance.
''' </summary>
Public Class clsFtpFolderList
    Inherits clsFolderList

    Dim zipObj As New clsZip
    ''' <summary>
    ''' This one connection is shared by GetFolderList, GetTempFile and BackUp. Its remote working
    ''' directory changes with each FtpCd, so code that lists by a relative name changes directory
    ''' first.
    ''' </summary>
    Dim ftpObj As New clsFtp

    ''' <summary>
    ''' MyConnect reads these four fields, and GetFolderList sets them from its URL and arguments
    ''' before it connects.
    ''' </summary>
    Dim server As String = ""
    Dim userId As String = ""
    Dim password As String = ""
    Dim pasv As Boolean = False

    ''' <summary>
    ''' This is true only after FtpConnect succeeds. MyConnect and Close use it so that a live
    ''' session is dropped before a new one is opened.
    ''' </summary>
    Dim connectOk As Boolean = False
    '------------------------------------------------------------
    Public Overrides Function GetFolderList(ByVal ipath As String, _
                                            ByVal ext As String, _
                                            ByVal sfd As Boolean, _
                                            ByVal abf As Boolean, _
                                            Optional ByVal uid As String = "", _
                                            Optional ByVal psw As String = "", _
                                            Optional ByVal psv As Boolean = False _
                                            ) As String()
        ' This stays empty if the path cannot be entered or matches nothing. An empty list then
        ' comes back as an empty array, not Nothing.
        Dim flist() As String = {}

        Try
            Dim e() As String
            e = New String() {}
            ' The comma-separated extensions are lower-cased and given a leading dot. For example,
            ' "TXT,.log" becomes ".txt" and ".log". An empty ext leaves e empty, and the walk then
            ' takes every file.
            If ext <> "" Then
                e = Split(ext, ",")
                For i As Integer = 0 To e.Length - 1
                    e(i) = e(i).ToLower()
                    If e(i) <> "" AndAlso e(i).Substring(0, 1) <> "." Then
                        e(i) = "." & e(i)
                    End If
                Next
            End If

            Dim i2 As Integer
            i2 = ("ftp://").Length
            Dim rpath As String = ipath.Substring(i2)
            Dim host As String
            host = ""
            i2 = rpath.IndexOf("/")
            ' If there is no "/" after the host, host stays empty and the whole remainder is
            ' treated as the path.
            If i2 >= 0 Then
                host = rpath.Substring(0, i2)
                rpath = rpath.Substring(i2 + 1)
                'ftp://<userid>:<password>@hostname/path...
                i2 = host.LastIndexOf("@")
                ' LastIndexOf is used so that a password containing "@" stays in the login part.
                ' For example, "user:pw@host" gives host "host", uid "user" and psw "pw".
                ' Credentials in the URL are used only when no uid was passed.
                If i2 >= 0 Then
                    Dim login As String = host.Substring(0, i2)
                    host = host.Substring(i2 + 1)
                    i2 = login.IndexOf(":")
                    If i2 >= 0 AndAlso uid = "" Then
                        uid = login.Substring(0, i2)
                        psw = login.Substring(i2 + 1)
                    End If
                End If
            End If

            ' The path is split at its last "/" into a folder and a final name. For example,
            ' "/dir/a.txt" gives dpath "/dir/" and dmask "a.txt". A trailing slash, as in
            ' "/dir/sub/", gives an empty dmask, so the path is treated as a folder.
            Dim cp As String
            cp = "/" & rpath
            i2 = cp.LastIndexOf("/")
            Dim dpath As String = cp.Substring(0, i2 + 1)
            Dim dmask As String = cp.Substring(i2 + 1)

            ' n records what the path turned out to be. 0 means not found or not enterable, 1
            ' means a folder, and 2 means a single file.
            Dim n As Integer = 0
            server = host
            userId = uid
            password = psw
            pasv = psv
            MyConnect()

            Dim dir1 As String
            ' The starting remote directory is saved so it can be restored after the checks and
            ' the recursive walk change it.
            dir1 = ftpObj.FtpPwd()

            Try
                If dmask = "" Then
                    ftpObj.FtpCd(cp)
                    n = 1
                Else
                    ftpObj.FtpCd(dpath)
                    Dim dlist() As String
                    ' Each listing line is read as name, tab, time, tab, size. Folder names end in
                    ' "/", which is how files and folders are told apart here.
                    dlist = ftpObj.FtpDir("*")
                    For j As Integer = 0 To dlist.Length - 1
                        Dim st() As String
                        st = Split(dlist(j), vbTab)
                        ' The final name may be listed as "name/", which means it is a folder. In
                        ' that case it falls to n = 1 and is walked like a path given with a
                        ' trailing slash.
                        If st(0) = dmask Or st(0) = dmask & "/" Then
                            If st(0).Length > 0 AndAlso st(0).Substring(st(0).Length - 1, 1) <> "/" Then
                                n = 2
                                ReDim Preserve flist(UBound(flist) + 1)
                                flist(UBound(flist)) = cp & vbTab & st(1) & vbTab & st(2)
                            Else
                                n = 1
                            End If
                            Exit For
                        End If
                    Next
                End If

                If n = 1 Then
                    ReDim Preserve flist(UBound(flist) + 1)
                    ' A trailing "/" is added so the root entry and the prefix stripped later
                    ' match the child paths built by GetFolderList_Sub. For example, "/dir/sub"
                    ' becomes "/dir/sub/".
                    If cp.Length > 0 AndAlso cp.Substring(cp.Length - 1) <> "/" Then
                        cp = cp & "/"
                    End If
                    ' The root folder is listed as its own entry, with empty time and size fields.
                    flist(UBound(flist)) = cp & vbTab & vbTab
                End If
            Catch ex As Exception
                ' A path that cannot be entered lists as empty, as a missing local folder does. A
                ' listing that fails is an error, not an empty folder.
                If ex.Message.IndexOf("FtpDir Error") = 0 Then Throw
            End Try

            ftpObj.FtpCd(dir1)

            If n = 1 Then
                GetFolderList_Sub(cp, e, sfd, flist)
                ' Each whole tab-joined line is sorted, so the order follows the path, which comes
                ' first. This only happens for folder walks, because a single file gives just one
                ' entry.
                Array.Sort(flist)
            End If

            ftpObj.FtpCd(dir1)
            ' When flist is empty this declares sort1(-1), which is an empty array, so an empty
            ' result passes through.
            Dim sort1(flist.Length - 1) As String

            If abf = True Then
                For i As Integer = 0 To flist.Length - 1
                    Dim st() As String = Split(flist(i), vbTab)
                    sort1(i) = ipath.Substring(0, ipath.IndexOf("/", ("ftp://").Length)) & st(0) & vbTab & st(1) & vbTab & st(2)
                Next
            Else
                For i As Integer = 0 To flist.Length - 1
                    Dim st() As String = Split(flist(i), vbTab)
                    If n = 1 Then
                        ' For a folder, paths become relative to it. For example,
                        ' "/dir/sub/x/y.txt" becomes "x/y.txt", and the root entry "/dir/sub/"
                        ' becomes an empty name.
                        If st(0).IndexOf(cp) = 0 Then
                            st(0) = st(0).Substring(cp.Length)
                        End If
                    ElseIf n = 2 Then
                        ' For a single file, only the name after the last "/" is kept.
                        Dim j As Integer = st(0).LastIndexOf("/")
                        If j >= 0 Then
                            st(0) = st(0).Substring(j + 1)
                        End If
                    End If
                    sort1(i) = st(0) & vbTab & st(1) & vbTab & st(2)
                Next
            End If

            flist = sort1

        Catch ex As Exception
            Throw New Exception("FtpFolderList.GetFolderList Error(" & ipath & ")" & vbCrLf & ex.Message, ex)
        End Try

        Return flist
    End Function
    ''' <summary>
    ''' This walks one remote folder and appends to flist, which is passed ByRef. It runs two passes
    ''' over one listing. Matching files are added first, then each subfolder is added and, when sfd
    ''' is set, descended into depth first. Every FtpCd here uses an absolute path built from ipath,
    ''' so the working directory left by a deeper call does not affect the next listing.
    ''' </summary>
    Private Sub GetFolderList_Sub(ByVal ipath As String, _
                                  ByVal ext() As String, _
                                  ByVal sfd As Boolean, _
                                  ByRef flist() As String)
        Try
            Dim dlist() As String
            dlist = New String() {}

            ftpObj.FtpCd(ipath)
            dlist = ftpObj.FtpDir("*")
            For i As Integer = 0 To dlist.Length - 1
                Dim st() As String = Split(dlist(i), vbTab)
                If st(0).Length > 0 Then
                    ' The self and parent entries are skipped, so recursion cannot loop on them.
                    If st(0).Length = 2 AndAlso st(0).Substring(0, 2) = "./" Then
                        Continue For
                    End If
                    If st(0).Length = 3 AndAlso st(0).Substring(0, 3) = "../" Then
                        Continue For
                    End If
                    If st(0).Substring(st(0).Length - 1, 1) <> "/" Then
                        Dim lstr As String = st(0).ToLower
                        ' With no extension filter, every file is taken.
                        If ext.Length <= 0 Then
                            ReDim Preserve flist(UBound(flist) + 1)
                            flist(UBound(flist)) = ipath & st(0) & vbTab & st(1) & vbTab & st(2)
                        Else
                            For k As Integer = 0 To ext.Length - 1
                                ' An entry of just "." selects files whose names contain no dot at
                                ' all. A name containing a dot moves on to try the other
                                ' extensions.
                                If ext(k) = "." Then
                                    If lstr.LastIndexOf(ext(k)) >= 0 Then
                                        Continue For
                                    Else
                                        ReDim Preserve flist(UBound(flist) + 1)
                                        flist(UBound(flist)) = ipath & st(0) & vbTab & st(1) & vbTab & st(2)
                                        Exit For
                                    End If
                                Else
                                    ' The extension must sit at the very end of the lower-cased
                                    ' name. For example, "report.txt" with ".txt" gives 10 - 6 =
                                    ' 4, which matches. "a.txt.bak" is not taken for ".txt".
                                    If lstr.LastIndexOf(ext(k)) >= 0 AndAlso (lstr.Length - lstr.LastIndexOf(ext(k))) = ext(k).Length Then
                                        ReDim Preserve flist(UBound(flist) + 1)
                                        flist(UBound(flist)) = ipath & st(0) & vbTab & st(1) & vbTab & st(2)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' This pumps the UI message queue between the file pass and the folder pass, so the
            ' form stays responsive during long recursive listings.
            System.Windows.Forms.Application.DoEvents()
            For i As Integer = 0 To dlist.Length - 1
                Dim st() As String = Split(dlist(i), vbTab)
                If st(0).Length > 0 Then
                    If st(0).Length = 2 AndAlso st(0).Substring(0, 2) = "./" Then
                        Continue For
                    End If
                    If st(0).Length = 3 AndAlso st(0).Substring(0, 3) = "../" Then
                        Continue For
                    End If
                    If st(0).Substring(st(0).Length - 1, 1) = "/" Then
                        Dim str0 As String = ""
                        ' A separator is added only if ipath lacks one. Listed folder names
                        ' already end in "/", so child paths come out as "/dir/sub/".
                        If ipath.Length > 0 AndAlso ipath.Substring(ipath.Length - 1, 1) <> "/" Then
                            str0 = "/"
                        End If
                        ReDim Preserve flist(UBound(flist) + 1)
                        ' Folder entries carry empty time and size fields, the same as the root
                        ' entry in GetFolderList.
                        flist(UBound(flist)) = ipath & str0 & st(0) & vbTab & vbTab
                        If sfd Then
                            GetFolderList_Sub(ipath & str0 & st(0), ext, sfd, flist)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '------------------------------------------------------------
    Public Overrides Function GetTempFile(ByVal rtp As String, _
                                          ByRef strcp() As String, _
                                          ByVal dnm As String, _
                                          ByVal key As String, _
                                          ByVal oldF As Boolean, _
                                          ByVal newF As Boolean, _
                                          ByVal zipF As Boolean, _
                                          ByVal difF As Boolean, _
                                          ByVal bakF As Boolean, _
                                          ByRef oldC As String, _
                                          ByRef newC As String, _
                                          ByRef zipC As String, _
                                          ByRef difC As String _
                                          ) As Boolean
        Dim ret1 As Boolean = True

        Try
            ' strcp is a tab-split change record. (0) is the change code and (1) is the remote
            ' path. The code compares (2) with (3) as times and (4) with (5) as sizes. It
            ' overwrites (3) and (5) from the live listing, and the caller sees those changes
            ' through ByRef.
            Dim cp As String = strcp(1)
            Dim i As Integer = cp.IndexOf("//")
            If i < 0 Then
                cp = rtp & strcp(1)
                i = cp.IndexOf("//")
            End If
            If i >= 0 Then
                cp = cp.Substring(i + 2)
                i = cp.IndexOf("/")
                If i >= 0 Then
                    cp = cp.Substring(i + 0)
                End If
            End If

            Dim wpath As String = cp
            Dim wfile As String = ""
            ' The server path is split for the directory listing. For example, "/dir/a.txt" gives
            ' wpath "/dir" and wfile "a.txt".
            i = cp.LastIndexOf("/")
            If i >= 0 Then
                wpath = cp.Substring(0, i)
                wfile = cp.Substring(i + 1)
            End If

            Dim fcon As Boolean = False

            ' For updates, the time in (2) may be later than the listed time in (3), which are
            ' compared as strings. In that case the file is re-listed up to 10 times, 500 ms
            ' apart, about 5 seconds at most, to wait for the server entry to catch up.
            If strcp(0) = clsEnv.ADU_UPD Then
                For i2 As Integer = 1 To 10
                    If strcp(2) > strcp(3) Then
                        Thread.Sleep(500)
                        If fcon = False Then
                            Dim pwd As String = ""
                            ' An empty or failing FtpPwd is taken as a dropped session, which
                            ' triggers a reconnect. fcon limits this check to once per call.
                            Try
                                pwd = ftpObj.FtpPwd()
                            Catch ex As Exception
                            End Try
                            If pwd = "" Then
                                MyConnect()
                            End If
                            fcon = True
                        End If
                        ftpObj.FtpCd(wpath)
                        Dim sdd() As String
                        sdd = ftpObj.FtpDir(wfile)
                        If sdd.Length > 0 Then
                            Dim str() As String
                            str = Split(sdd(0), vbTab)
                            ' Only a listing at least as new as (3) is accepted. If it then equals
                            ' the earlier time and size in (2) and (4), the file has not changed
                            ' after all and the method returns False without fetching.
                            If str(0) = wfile AndAlso str(1) >= strcp(3) Then
                                strcp(3) = str(1)
                                strcp(5) = str(2)
                                If strcp(2) = strcp(3) And strcp(4) = strcp(5) Then
                                    Return False
                                End If
                            End If
                        End If
                    Else
                        Exit For
                    End If
                Next
            End If

            '' check file
            Dim fcode As String = strcp(0)
            Dim ftfil As String = strcp(1)

            Dim fbfil As String = clsMain.AppPath & "Dat\" & dnm & "\Bak\" _
                                  & ftfil.Substring(rtp.Length).Replace("/", "\")
            ' This rejects a relative part that resolves outside Bak, such as one containing "..".
            If Not IsInsideFolder(clsMain.AppPath & "Dat\" & dnm & "\Bak", fbfil) Then
                Throw New Exception("Invalid file name(" & ftfil & ")")
            End If
            oldC = clsMain.AppPath & "Dat\" & dnm & "\TmpO\" _
                  & ftfil.Substring(rtp.Length).Replace("/", "\")
            newC = clsMain.AppPath & "Dat\" & dnm & "\TmpN\" _
                  & ftfil.Substring(rtp.Length).Replace("/", "\")
            zipC = clsMain.AppPath & "Dat\" & dnm & "\TmpT\" _
                  & ftfil.Substring(rtp.Length).Replace("/", "\") & ".zip"
            difC = clsMain.AppPath & "Dat\" & dnm & "\TmpT\" _
                  & ftfil.Substring(rtp.Length).Replace("/", "\") & ".dff"

            ' Temp files left from an earlier call are removed first. The File.Exists checks below
            ' use these files to decide whether to compress, diff or back up.
            If File.Exists(zipC) Then
                File.Delete(zipC)
            End If
            If File.Exists(newC) Then
                File.Delete(newC)
            End If
            If File.Exists(oldC) Then
                File.Delete(oldC)
            End If
            If File.Exists(difC) Then
                File.Delete(difC)
            End If

            ' The old copy comes from the local backup. Added files have no earlier version, so no
            ' old copy is made for them.
            If (oldF Or difF) AndAlso fcode <> clsEnv.ADU_ADD AndAlso File.Exists(fbfil) Then
                Dim dir2 As String = Path.GetDirectoryName(oldC)
                If Directory.Exists(dir2) = False Then
                    Directory.CreateDirectory(dir2)
                End If
                File.Copy(fbfil, oldC, True)
            End If

            ' Deleted files have nothing to download, so diffing compares the old copy against a
            ' missing new one.
            If (newF Or zipF Or difF) AndAlso fcode <> clsEnv.ADU_DEL Then
                If fcon = False Then
                    Dim pwd As String = ""
                    Try
                        pwd = ftpObj.FtpPwd()
                    Catch ex As Exception
                    End Try
                    If pwd = "" Then
                        MyConnect()
                    End If
                    fcon = True
                End If

                Dim dir1 As String = Path.GetDirectoryName(newC)
                If Directory.Exists(dir1) = False Then
                    Directory.CreateDirectory(dir1)
                End If
                ftpObj.FtpGet(newC, cp, True)

                If File.Exists(newC) Then
                    Dim fi As FileInfo
                    fi = New FileInfo(newC)
                    ' A downloaded size that differs from (5) means the file changed since it was
                    ' listed. The code re-lists it so (3) and (5) describe what was actually
                    ' fetched.
                    If strcp(5) <> fi.Length Then
                        ftpObj.FtpCd(wpath)
                        Dim sdd() As String
                        sdd = ftpObj.FtpDir(wfile)
                        If sdd.Length > 0 Then
                            Dim str() As String
                            str = Split(sdd(0), vbTab)
                            If str(0) = wfile AndAlso str(1) >= strcp(3) Then
                                strcp(3) = str(1)
                                strcp(5) = str(2)
                            End If
                        End If
                    End If
                    If IsDate(strcp(3)) Then
                        ' The local time is set to the listed time. BackUp later compares this
                        ' time, formatted as text, with the record to decide whether a copy is
                        ' stale.
                        File.SetLastWriteTime(newC, CDate(strcp(3)))
                    End If
                Else
                    Throw New Exception("FtpGet Error...")
                End If
            End If

            If zipF AndAlso File.Exists(newC) Then

                Dim dir3 As String = Path.GetDirectoryName(zipC)
                If Directory.Exists(dir3) = False Then
                    Directory.CreateDirectory(dir3)
                End If

                ' Compress is given the zip path first and the downloaded file second.
                zipObj.Compress(zipC, newC)

            End If

            ' This runs if either side exists. For an added file only the new copy exists, and for
            ' a deleted file only the old one.
            If difF AndAlso (File.Exists(newC) Or File.Exists(oldC)) Then

                Dim dir4 As String = Path.GetDirectoryName(difC)
                If Directory.Exists(dir4) = False Then
                    Directory.CreateDirectory(dir4)
                End If

                Dim str1 As String = WriteDiffFile(difC, oldC, newC)
                ' A keyword filter that finds no hit in the diff text makes the method return
                ' False, but the temp files are still left in place.
                If key <> "" AndAlso CheckKeyword(str1, key) = False Then
                    ret1 = False
                End If

            End If

            If bakF AndAlso File.Exists(newC) Then
                Dim dir2 As String = Path.GetDirectoryName(fbfil)
                If Directory.Exists(dir2) = False Then
                    Directory.CreateDirectory(dir2)
                End If
                ' The fresh download becomes the new backup, which is the old side of the next
                ' diff.
                File.Copy(newC, fbfil, True)
            End If

        Catch ex As Exception
            Throw New Exception("FtpFolderList.GetTempFile Error(" & strcp(1) & ")" & vbCrLf & ex.Message, ex)
        End Try

        Return ret1
    End Function
    '------------------------------------------------------------
    Public Overrides Sub BackUp(ByVal rtp As String, ByVal dnm As String, ByRef fcomp() As String)

        Try
            Dim pwd As String = ""
            Try
                pwd = ftpObj.FtpPwd()
            Catch ex As Exception
            End Try
            If pwd = "" Then
                MyConnect()
            End If

            Dim pat1 As String
            pat1 = clsMain.AppPath & "Dat\" & dnm & "\Bak"
            If Directory.Exists(pat1) = False Then
                Directory.CreateDirectory(pat1)
            End If

            For i As Integer = 0 To fcomp.Length - 1
                Dim str2() As String

                str2 = Split(fcomp(i), vbTab)

                ' The relative part keeps its forward slashes. Windows path APIs accept both
                ' separators, so no Replace is needed here.
                Dim fod1 As String = pat1 & "\" & str2(1).Substring(rtp.Length)

                ' Entries that resolve outside Bak are skipped silently, while GetTempFile raises
                ' an error for them.
                If Not IsInsideFolder(pat1, fod1) Then
                    Continue For
                End If

                If str2(0) = clsEnv.ADU_DEL Then
                    Try
                        ' The root itself, where str2(1) equals rtp, is never deleted. Errors
                        ' during deletion are ignored so that one locked file does not stop the
                        ' rest.
                        If clsEnv.Fields.SyncDelete AndAlso (str2(1) <> rtp) Then
                            If fod1.Substring(fod1.Length - 1) = "\" Or fod1.Substring(fod1.Length - 1) = "/" Then
                                If Directory.Exists(fod1) Then
                                    clsUtil.DeleteDirectory(fod1)
                                End If
                            Else
                                If File.Exists(fod1) = True Then
                                    File.Delete(fod1)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    Continue For
                End If

                If str2(0) = clsEnv.ADU_ADD Or str2(0) = clsEnv.ADU_UPD Then

                    ' A trailing separator marks a folder entry. Only the local folder is created,
                    ' and nothing is downloaded.
                    If fod1.Substring(fod1.Length - 1) = "\" Or fod1.Substring(fod1.Length - 1) = "/" Then
                        If Not Directory.Exists(fod1) Then
                            Directory.CreateDirectory(fod1)
                        End If
                        Continue For
                    End If

                    Dim c1 As Boolean = False

                    If File.Exists(fod1) = False Then
                        c1 = True
                    Else
                        Dim fi1 As FileInfo

                        fi1 = New FileInfo(fod1)

                        ' The record's time text must use this exact format to match. Any
                        ' difference in text, even for the same moment, causes a new download.
                        If str2(3) <> fi1.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss") Then
                            c1 = True
                        End If

                        ' The size comparison is between the string field and the Long length, so
                        ' VB converts one side to match the other.
                        If str2(5) <> fi1.Length Then
                            c1 = True
                        End If

                    End If

                    If c1 = False Then
                        Continue For
                    End If

                    Dim dir2 As String = Path.GetDirectoryName(fod1)
                    If Directory.Exists(dir2) = False Then
                        Directory.CreateDirectory(dir2)
                    End If

                    Dim cp As String = str2(1)
                    ' This derives the same server path and directory/name split as GetTempFile.
                    Dim j As Integer = cp.IndexOf("//")
                    If j < 0 Then
                        cp = rtp & str2(1)
                        j = cp.IndexOf("//")
                    End If
                    If j >= 0 Then
                        cp = cp.Substring(j + 2)
                        j = cp.IndexOf("/")
                        If j >= 0 Then
                            cp = cp.Substring(j + 0)
                        End If
                    End If

                    Dim wpath As String = cp
                    Dim fnam As String = ""
                    j = cp.LastIndexOf("/")
                    If j >= 0 Then
                        wpath = cp.Substring(0, j)
                        fnam = cp.Substring(j + 1)
                    End If

                    ftpObj.FtpGet(fod1, cp, True)

                    If File.Exists(fod1) = True Then

                        Dim fi As FileInfo
                        fi = New FileInfo(fod1)

                        If str2(5) <> fi.Length Then
                            ftpObj.FtpCd(wpath)
                            Dim sdd() As String
                            sdd = ftpObj.FtpDir(fnam)
                            If sdd.Length > 0 Then
                                Dim stt() As String
                                stt = Split(sdd(0), vbTab)
                                If stt(0) = fnam Then
                                    str2(3) = stt(1)
                                    str2(5) = stt(2)
                                    ' The record is rebuilt with the re-listed time and size.
                                    ' Because fcomp is ByRef, the caller sees the values that
                                    ' match the file just stored.
                                    fcomp(i) = str2(0) & vbTab & str2(1) & vbTab _
                                             & str2(2) & vbTab & str2(3) & vbTab _
                                             & str2(4) & vbTab & str2(5)
                                End If
                            End If
                        End If

                        If IsDate(str2(3)) Then
                            File.SetLastWriteTime(fod1, CDate(str2(3)))
                        End If

                    Else
                        Throw New Exception("FtpGet Error...")
                    End If

                    ' This keeps the UI responsive between downloads.
                    System.Windows.Forms.Application.DoEvents()

                End If

            Next

        Catch ex As Exception
            Throw New Exception("FtpFolderList.BackUp Error(" & rtp & ")" & vbCrLf & ex.Message, ex)
        End Try

    End Sub
    '------------------------------------------------------------
    Public Overrides Sub Close()
        ' The flag is cleared before disconnecting, so a later MyConnect will not try to
        ' disconnect this session again.
        connectOk = False
        ftpObj.FtpDisconnect()
    End Sub
    '------------------------------------------------------------
    Private Shared Function IsInsideFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Try
            ' A separator is appended to the base so that a sibling such as "Bak2" does not pass
            ' the prefix test. The second clause accepts the base folder itself. Any path error,
            ' such as invalid characters, counts as outside.
            Dim b As String = Path.GetFullPath(baseDir).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
            Dim t As String = Path.GetFullPath(target)
            Return t.StartsWith(b, StringComparison.OrdinalIgnoreCase) _
                OrElse (t.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar).Equals(b, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------
    Private Sub MyConnect()

        ' Any existing session is dropped first, so a reconnect always starts from a fresh login
        ' using the fields set by GetFolderList.
        If connectOk Then
            ftpObj.FtpDisconnect()
        End If
        connectOk = False

        Try
            Try
                ftpObj.FtpConnect(server, userId, password, _
                                  clsEnv.Fields.ProxyServer, _
                                  pasv, _
                                  clsEnv.Fields.FtpFlNmCode _
                                  )
            Catch ex1 As Exception
                ' If a proxy is configured and connecting through it fails, the code retries once
                ' with a direct connection. Without a proxy, the first error is raised unchanged.
                If clsEnv.Fields.ProxyServer = "" Then
                    Throw ex1
                End If
                ftpObj.FtpConnect(server, userId, password, _
                                  "", _
                                  pasv, _
                                  clsEnv.Fields.FtpFlNmCode _
                                  )
            End Try
            connectOk = True

        Catch ex As Exception
            If connectOk = False Then
                ' A tray balloon reports the failing host for 10 seconds. The error is then raised
                ' again to the caller.
                frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, _
                                        "FtpConnect Error(" & server & ")", _
                                        ToolTipIcon.Error)
            End If
            Throw ex
        End Try
    End Sub
    '------------------------------------------------------------
    Public Shared Function GetFile(ByVal ipath As String,
                                   ByVal uid As String,
                                   ByVal psw As String,
                                   ByVal psv As Boolean
                                   ) As String
        ' This uses its own connection and leaves the instance's shared connection and login
        ' fields untouched.
        Dim ftpObj As New clsFtp

        Try
            Dim i As Integer
            i = ("ftp://").Length
            Dim rpath As String = ipath.Substring(i)
            Dim host As String
            host = ""
            i = rpath.IndexOf("/")
            If i >= 0 Then
                host = rpath.Substring(0, i)
                rpath = rpath.Substring(i + 1)
                'ftp://<userid>:<password>@hostname/path...
                i = host.LastIndexOf("@")
                If i >= 0 Then
                    Dim login As String = host.Substring(0, i)
                    host = host.Substring(i + 1)
                    i = login.IndexOf(":")
                    ' URL credentials are parsed the same way as in GetFolderList and are used
                    ' only when no uid is passed.
                    If i >= 0 AndAlso uid = "" Then
                        uid = login.Substring(0, i)
                        psw = login.Substring(i + 1)
                    End If
                End If
            End If

            Try
                ftpObj.FtpConnect(host, uid, psw,
                                  clsEnv.Fields.ProxyServer,
                                  psv,
                                  clsEnv.Fields.FtpFlNmCode
                                  )
            Catch ex1 As Exception
                If clsEnv.Fields.ProxyServer = "" Then
                    Throw ex1
                End If
                ftpObj.FtpConnect(host, uid, psw,
                                  "",
                                  psv,
                                  clsEnv.Fields.FtpFlNmCode
                                  )
            End Try

            Dim ftmp As String = clsMain.AppPath & "Tmp\" & rpath.Replace("/", "\")
            Dim dtmp As String = Path.GetDirectoryName(ftmp)
            If Directory.Exists(dtmp) = False Then
                Directory.CreateDirectory(dtmp)
            End If

            ftpObj.FtpGet(ftmp, rpath, True)

            Return ftmp

        Catch ex As Exception
            ' Any failure is logged and returned as Nothing, so callers must check for Nothing
            ' instead of catching an exception.
            modLog.WriteTraceLog("FtpFolderList.GetFile Error", ex)
            Return Nothing
        Finally
            ' This disconnects on success as well as on failure, so each call opens and closes its
            ' own session.
            ftpObj.FtpDisconnect()
        End Try
    End Function
    '------------------------------------------------------------


End Class
