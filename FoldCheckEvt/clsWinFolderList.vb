''' <summary>
''' Produces tab-separated listings of a file or folder tree and, for each changed entry, stages
''' working copies under the application's Dat folder. GetFolderList checks that the drive exists,
''' gathers paths through the recursive GetFolderList_Sub, sorts them and turns each into a line of
''' name, timestamp and size. GetTempFile takes one entry record (kind at index 0, full path at 1,
''' timestamp at 3, size at 5) and builds old, new, zip and diff copies. Its old copy comes from the
''' Bak mirror, which BackUp and GetTempFile itself keep up to date. One zipObj instance serves
''' every GetTempFile call.
''' </summary>
Public Class clsWinFolderList
    Inherits clsFolderList
    ''' <summary>
    ''' Shared by every GetTempFile call and used only to compress the new copy of a file.
    ''' </summary>
    Dim zipObj As New clsZip

    '---------------------------------------------------------------------------
    ' フォルダ内ファイル一覧作成
    ' ipath:Directory名
    ' ext:抽出対象となる拡張子(","区切り)
    ' sfd:サブフォルダ処理(True or False)
    ' abf:パスに対象Directoryを含む(True or False)
    ' return:作成文字列
    '---------------------------------------------------------------------------
    Public Overrides Function GetFolderList(ByVal ipath As String, ByVal ext As String, _
        ByVal sfd As Boolean, ByVal abf As Boolean, _
        Optional ByVal uid As String = "", Optional ByVal psw As String = "", _
        Optional ByVal psv As Boolean = False) As String()

        ' True only when ipath names a single file; the relative name is then cut at the last
        ' backslash instead of by removing ipath's length.
        Dim UseFullPath As Boolean
        ' Starts with no elements (UBound -1), so each ReDim Preserve to UBound+1 appends at index
        ' 0 first.
        Dim flist As String() = New String() {}
        Dim e As String()
        Dim l, i As Integer
        Dim fnm As String
        Dim fi As IO.FileInfo
        Dim lwt, fls As String
        Try
            '拡張子設定
            ReDim e(-1)

            ' Each extension is lowercased and given a leading dot, so "TXT,.log" becomes ".txt"
            ' and ".log". An entry of "." alone matches only names that contain no dot, and an empty
            ' entry, as in "txt,", matches nothing.
            If ext <> "" Then
                e = Split(ext, ",")
                For l = 0 To e.Length - 1
                    e(l) = e(l).ToLower
                    ' The empty-string check must come first, because Substring(0, 1) on an empty
                    ' entry would throw.
                    If e(l) <> "" AndAlso e(l).Substring(0, 1) <> "." Then
                        e(l) = "." + e(l)
                    End If
                Next
            End If

            UseFullPath = False
            ' Only the drive root is checked here. A missing path on an existing drive matches
            ' neither branch below and returns an empty array without any error.
            If IO.Directory.Exists(IO.Path.GetPathRoot(ipath)) Then
                ' A single file gives a one-entry list and skips the folder search.
                If IO.File.Exists(ipath) Then
                    ReDim Preserve flist(UBound(flist) + 1)
                    flist(UBound(flist)) = ipath
                    UseFullPath = True
                ElseIf IO.Directory.Exists(ipath) Then
                    ReDim Preserve flist(UBound(flist) + 1)
                    flist(UBound(flist)) = ipath
                    ' The trailing separator marks this entry as a folder for the conversion loop
                    ' below.
                    If flist(UBound(flist)).Substring(flist(UBound(flist)).Length - 1) <> IO.Path.DirectorySeparatorChar Then
                        flist(UBound(flist)) = flist(UBound(flist)) + IO.Path.DirectorySeparatorChar
                    End If
                    '検索実行
                    Call GetFolderList_Sub(ipath, e, sfd, flist)
                    ' Sorting the full paths regroups the entries, which GetFolderList_Sub appends
                    ' as files first and then subfolders, one folder at a time.
                    Array.Sort(flist)
                End If
            Else
                ' The tray balloon stays for 10000 ms (10 seconds). The throw that follows is
                ' wrapped by the outer Catch with ipath.
                frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, _
                    "Drive Not Found(" + IO.Path.GetPathRoot(ipath) + ")", ToolTipIcon.Error)
                Throw New Exception("Drive Not Found(" + IO.Path.GetPathRoot(ipath) + ")")
            End If

            ' With abf False and ipath "C:\data", the entry "C:\data\sub\a.txt" becomes
            ' "\sub\a.txt" and the root entry "C:\data\" becomes "\". With ipath "C:\data\", the
            ' first entry becomes "sub\a.txt".
            For l = 0 To UBound(flist) 'フルパス変換
                fnm = flist(l)

                If abf = False Then
                    If UseFullPath Then
                        ' For a single file only the bare name is kept, e.g. "C:\d\a.txt" gives
                        ' "a.txt".
                        i = flist(l).LastIndexOf("\")
                        If i >= 0 Then
                            fnm = flist(l).Substring(i + 1)
                        End If
                    Else
                        fnm = flist(l).Substring(ipath.Length)
                    End If
                End If
                Try
                    If flist(l).Substring(flist(l).Length - 1) <> IO.Path.DirectorySeparatorChar Then
                        fi = New IO.FileInfo(flist(l))
                        ' A last-write time on or before 1900-01-01 is treated as unreadable. The
                        ' throw passes through the Catch below and aborts the whole listing.
                        If fi.LastWriteTime <= New Date(1900, 1, 1) Then Throw New Exception("MyRetry...")
                        lwt = fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss")
                        fls = CStr(fi.Length)
                        flist(l) = fnm + vbTab + lwt + vbTab + fls
                    Else
                        flist(l) = fnm + vbTab + vbTab
                    End If
                Catch ex As Exception
                    flist(l) = fnm + vbTab + vbTab
                    Throw ex
                End Try
                ' Yields to the UI once every 100 entries, after l = 99, 199 and so on.
                If (l + 1) Mod 100 = 0 Then Application.DoEvents()
            Next
        Catch ex As Exception
            ' The message adds ipath, and the original exception is kept as the inner exception.
            Throw New Exception("WinFolderList.GetFolderList Error(" + ipath + ")" + vbCrLf + ex.Message, ex)
        End Try
        Return flist
    End Function

    '-----------------------------------------------------------
    ' サブルーチン：フォルダ内ファイル一覧作成
    ' 引数：    ipath:Directory名
    '           ext:抽出対象となる拡張子Array
    '           sfd:サブフォルダ処理(True or False)
    ' 戻り値：  flist:作成文字列Array
    '-----------------------------------------------------------
    Private Sub GetFolderList_Sub(ByVal ipath As String, _
        ByVal ext As String(), ByVal sfd As Boolean, ByRef flist As String())
        Dim objDir As IO.DirectoryInfo
        Dim dList() As IO.FileInfo
        Dim dgList() As IO.DirectoryInfo
        Dim fch As String
        Dim a, k, i As Integer
        Dim wl() As String
        Dim l As Integer
        Try
            objDir = New IO.DirectoryInfo(ipath)

            'ファイルの一覧を作る
            dList = objDir.GetFiles()  'ファイルを表示
            ' With no extensions every file is taken. Exit For stops a file from being added twice
            ' when several extensions match it.
            For a = 0 To UBound(dList)
                fch = dList(a).Name.ToLower
                If ext.Length <= 0 Then
                    ReDim Preserve flist(UBound(flist) + 1)
                    flist(UBound(flist)) = dList(a).FullName
                Else
                    For k = 0 To ext.Length - 1
                        If ext(k) = "." Then
                            ' A "." entry skips any name that contains a dot and moves on to the
                            ' next extension, so only dotless names are added.
                            If fch.LastIndexOf(ext(k)) >= 0 Then Continue For
                            ReDim Preserve flist(UBound(flist) + 1)
                            flist(UBound(flist)) = dList(a).FullName
                            Exit For
                        ElseIf fch.LastIndexOf(ext(k)) >= 0 AndAlso _
                                fch.Length - fch.LastIndexOf(ext(k)) = ext(k).Length Then
                            ReDim Preserve flist(UBound(flist) + 1)
                            flist(UBound(flist)) = dList(a).FullName
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Yields to the UI once for each folder, after its files.
            Application.DoEvents()

            'ディレクトリも検索する
            dgList = objDir.GetDirectories()
            ' Subfolders are always listed, whatever the extension filter, with a trailing
            ' separator so the caller treats them as folders.
            For i = 0 To UBound(dgList)
                ReDim Preserve flist(UBound(flist) + 1)
                flist(UBound(flist)) = dgList(i).FullName + IO.Path.DirectorySeparatorChar
                If sfd Then
                    ' Each recursion fills its own empty array, which is then appended after this
                    ' subfolder's entry.
                    ReDim wl(-1)
                    Call GetFolderList_Sub(dgList(i).FullName, ext, sfd, wl)
                    For l = 0 To UBound(wl)
                        ReDim Preserve flist(UBound(flist) + 1)
                        flist(UBound(flist)) = wl(l)
                    Next
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------
    'ワークファイル（一時ファイル）の作成
    ' rtp:上位Directory名
    ' strcp:表示文字列情報(行区分、ファイル情報)
    ' dnm:処理単位名を格納する変数
    ' key:キーワード
    '   old: 旧Fileの一時ファイルパス（出力先）
    '   new: 新Fileの一時ファイルパス（出力先）
    '   zip: 圧縮Fileの一時ファイルパス（出力先）
    '   dif: 差分Fileの一時ファイルパス（出力先）
    ' 戻り値：    New不要(False) 、New必要(True)
    '---------------------------------------------------------------------------------------------
    Public Overrides Function GetTempFile(ByVal rtp As String, ByRef strcp As String(), ByVal dnm As String, ByVal key As String, _
                ByVal oldF As Boolean, ByVal newF As Boolean, ByVal zipF As Boolean, ByVal difF As Boolean, ByVal bakF As Boolean, _
                ByRef oldC As String, ByRef newC As String, ByRef zipC As String, ByRef difC As String) As Boolean

        Dim vups, opath, epath, fdir, fls, wp As String
        Dim dr As Boolean = True
        Dim fi As IO.FileInfo
        Try
            vups = strcp(0)     '更新区分
            opath = strcp(1)    '変更元ファイル名

            epath = opath       '変更元ファイル名で初期化
            ' opath must start with rtp. With rtp "C:\src\", opath "C:\src\a\b.txt" and dnm "U1",
            ' wp is AppPath + "Dat\U1\Bak\a\b.txt", the same path that BackUp writes.
            wp = clsMain.AppPath + "Dat\" + dnm + "\Bak\" + opath.Substring(rtp.Length)

            oldC = clsMain.AppPath + "Dat\" + dnm + "\TmpO\" + opath.Substring(rtp.Length)
            newC = clsMain.AppPath + "Dat\" + dnm + "\TmpN\" + opath.Substring(rtp.Length)
            ' The zip and diff copies share the TmpT folder and are told apart by the appended
            ' ".zip" or ".dff".
            zipC = clsMain.AppPath + "Dat\" + dnm + "\TmpT\" + opath.Substring(rtp.Length) + ".zip"
            difC = clsMain.AppPath + "Dat\" + dnm + "\TmpT\" + opath.Substring(rtp.Length) + ".dff"

            '追加ファイルの一時ファイルは、一度削除する
            If IO.File.Exists(zipC) Then IO.File.Delete(zipC)
            ' Copies left from an earlier run are removed, because the zip, diff and backup steps
            ' below decide from File.Exists on oldC and newC alone.
            If IO.File.Exists(newC) Then IO.File.Delete(newC)
            If IO.File.Exists(oldC) Then IO.File.Delete(oldC)
            If IO.File.Exists(difC) Then IO.File.Delete(difC)

            'OLDファイルの作成
            If (oldF Or difF) AndAlso vups <> clsEnv.ADU_ADD AndAlso IO.File.Exists(wp) Then
                ' The old copy comes from the Bak mirror and is skipped for additions or when no
                ' backup exists yet.
                fdir = IO.Path.GetDirectoryName(oldC)
                If Not IO.Directory.Exists(fdir) Then IO.Directory.CreateDirectory(fdir)
                IO.File.Copy(wp, oldC, True)
            End If

            'NEWファイルの作成
            If (newF Or zipF Or difF) AndAlso vups <> clsEnv.ADU_DEL AndAlso IO.File.Exists(epath) Then
                ' The new copy is taken from the live file unless the entry is a deletion.
                fdir = IO.Path.GetDirectoryName(newC)
                If Not IO.Directory.Exists(fdir) Then IO.Directory.CreateDirectory(fdir)
                IO.File.Copy(epath, newC, True)

                If IO.File.Exists(newC) Then
                    fi = New IO.FileInfo(newC)
                    If fi.LastWriteTime > New Date(1900, 1, 1) Then
                        ' The record's timestamp and size are refreshed from the copy actually
                        ' captured. A timestamp on or before 1900 leaves strcp(3) as it was.
                        strcp(3) = fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss") '更新日時
                    End If
                    strcp(5) = CStr(fi.Length) '容量
                Else
                    Throw New Exception("File.Copy(" + opath + ")")
                End If
            End If

            'ZIPファイルの作成
            If zipF AndAlso IO.File.Exists(newC) Then
                fdir = IO.Path.GetDirectoryName(zipC)
                If Not IO.Directory.Exists(fdir) Then IO.Directory.CreateDirectory(fdir)
                zipObj.Compress(zipC, newC)
            End If

            '差分ファイルの作成
            If difF AndAlso (IO.File.Exists(newC) Or IO.File.Exists(oldC)) Then
                ' A diff is written if either copy exists, so additions (no old copy) and
                ' deletions (no new copy) still get one.
                fdir = IO.Path.GetDirectoryName(difC)
                If Not IO.Directory.Exists(fdir) Then IO.Directory.CreateDirectory(fdir)
                fls = modTextDiff.WriteDiffFile(difC, oldC, newC)
                ' The function returns False only when a keyword is given and CheckKeyword rejects
                ' the text returned by WriteDiffFile.
                If key <> "" AndAlso CheckKeyword(fls, key) = False Then dr = False
            End If

            'BACKUPファイルの作成
            If bakF AndAlso IO.File.Exists(newC) Then
                ' Refreshing the backup from the new copy makes it the old copy for the next
                ' GetTempFile call on this file.
                fdir = IO.Path.GetDirectoryName(wp)
                If Not IO.Directory.Exists(fdir) Then IO.Directory.CreateDirectory(fdir)
                IO.File.Copy(newC, wp, True)
            End If
        Catch ex As Exception
            Throw New Exception("WinFolderList.GetTempFile Error(" + strcp(1) + ")" + vbCrLf + ex.Message, ex)
        End Try
        Return dr
    End Function

    '----------------------------------------------------------------------------------------------
    'バックアップフォルダのファイルをコピー
    '   処理単位でDATフォルダ下にBAKフォルダ作成しバックアップ
    ' rtp: 上位Directory
    ' dnm:処理単位名を格納する変数
    ' fcomp:更新候補ファイル一覧
    '----------------------------------------------------------------------------------------------
    Public Overrides Sub BackUp(ByVal rtp As String, ByVal dnm As String, ByRef fcomp As String())
        Dim obp, ipath, fdir As String
        Dim a As Integer
        Dim fl() As String
        Dim upd As Boolean
        Dim fi As IO.FileInfo
        Try
            obp = clsMain.AppPath + "Dat\" + dnm + "\Bak"
            If Not IO.Directory.Exists(obp) Then IO.Directory.CreateDirectory(obp)

            For a = 0 To fcomp.Length - 1
                ' Each entry uses the tab layout that GetTempFile's strcp uses: kind, full path,
                ' then timestamp at index 3 and size at index 5.
                fl = Split(fcomp(a), vbTab)
                ipath = obp + "\" + fl(1).Substring(rtp.Length)
                If fl(0) = clsEnv.ADU_DEL Then
                    'ある時だけファイルを削除する
                    Try
                        ' Deletes only when SyncDelete is set and the entry is not rtp itself.
                        ' Errors are swallowed so that one failed delete does not stop the loop.
                        If clsEnv.Fields.SyncDelete AndAlso fl(1) <> rtp Then
                            If ipath.Substring(ipath.Length - 1) = "\" Or ipath.Substring(ipath.Length - 1) = "/" Then
                                If IO.Directory.Exists(ipath) Then clsUtil.DeleteDirectory(ipath)
                            Else
                                If IO.File.Exists(ipath) Then IO.File.Delete(ipath)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                ElseIf fl(0) = clsEnv.ADU_ADD Or fl(0) = clsEnv.ADU_UPD Then
                    ' A trailing "\" or "/" marks a folder, which is only created and never
                    ' copied.
                    If ipath.Substring(ipath.Length - 1) = "\" Or ipath.Substring(ipath.Length - 1) = "/" Then
                        If IO.Directory.Exists(ipath) = False Then IO.Directory.CreateDirectory(ipath)
                    Else
                        upd = False 'コピーが必要か検証
                        If IO.File.Exists(ipath) = False Then
                            upd = True
                        Else
                            fi = New IO.FileInfo(ipath)
                            ' The entry's timestamp text is compared in the same format that
                            ' GetFolderList produces, so any difference in time or size forces a
                            ' copy.
                            If fl(3) <> fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss") Then upd = True
                            If fl(5) <> fi.Length Then upd = True
                        End If
                        ' Files whose backup already matches are skipped.
                        If upd = False Then Continue For

                        '一応Directoryを作る
                        'これはLeaf(単変更)の場合にPATHが作られないため
                        fdir = IO.Path.GetDirectoryName(ipath)
                        If IO.Directory.Exists(fdir) = False Then IO.Directory.CreateDirectory(fdir)
                        ' A source file that has disappeared is skipped without error.
                        If IO.File.Exists(fl(1)) Then IO.File.Copy(fl(1), ipath, True)
                        Application.DoEvents()
                    End If
                End If
            Next
        Catch ex As Exception
            ' The message adds rtp, and the original exception is kept as the inner exception.
            Throw New Exception("WinFolderList.BackUp Error(" + rtp + ")" + vbCrLf + ex.Message, ex)
        End Try
    End Sub

    '-----------------------------------------------------------
    ' オブジェクトがメモリから削除される前に呼ばれる
    ' 処理は存在しない
    '-----------------------------------------------------------
    Public Overrides Sub Close()
    End Sub

End Class
