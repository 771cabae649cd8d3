Option Explicit On

Public Class frmMain

#Region "データ定義"
    Public blnLicenseOK As Boolean                              ' 0:NG  1:OK
    ''' <summary>
    ''' Becomes True at the end of the first tmrMain tick, whatever the license result. Because of
    ''' this, the license check that can show message boxes and the license dialog runs only once
    ''' per session. Later ticks only call clsLicense.LicCheck quietly, and only while LicenseOk is
    ''' False.
    ''' </summary>
    Public blnLicense00 As Boolean = False
    ''' <summary>
    ''' Set only by the Stop menu and cleared by Start. While True, the end of a tick does not
    ''' re-arm tmrMain, closing the folder-settings dialog does not restart it, and a click on the
    ''' tray icon shows IconStop.
    ''' </summary>
    Public blnCheckStop As Boolean = False

    ''' <summary>
    ''' The three tray icons are built once in Load from imgList images 0, 1 and 2. tmrUpd
    ''' alternates between IconStart and IconUpdate to make the icon blink, and IconStop marks a
    ''' paused check. GetIcon returns Nothing on failure, so any of these may be Nothing.
    ''' </summary>
    Dim IconStart As System.Drawing.Icon = Nothing
    Dim IconUpdate As System.Drawing.Icon = Nothing
    Dim IconStop As System.Drawing.Icon = Nothing

    ''' <summary>
    ''' Assigned in Load as AppPath &amp; "Dat". WriteFolderList and ReadFolderList build their file
    ''' paths from it, so they only give correct paths after Load has set it. Load sets it before
    ''' its own ReadFolderList calls.
    ''' </summary>
    Dim DatPath As String = ""
    ''' <summary>
    ''' Assigned in Load as AppPath &amp; "Tmp". It is emptied and recreated at start-up. The mail
    ''' code writes DiffTemp.txt into it and overwrites that file for each changed file.
    ''' </summary>
    Dim TmpPath As String = ""
    ''' <summary>
    ''' Set by FormClosed. tmrMain_Tick checks it before and after listing each folder so it can
    ''' return early. The Finally of the tick also checks it so that a closing form does not get its
    ''' timer re-armed.
    ''' </summary>
    Dim EndFlag As Boolean = False
    ''' <summary>
    ''' Held by tmrMain_Tick for its whole check and by mnuSettingFolder_Click around the dialog.
    ''' Both handlers run on the UI thread, where a Monitor lock can be re-entered by the same
    ''' thread. For that reason the Enabled flag of mnuSettingFolder, cleared during a tick, is what
    ''' turns the dialog away, for example during the DoEvents calls inside the tick.
    ''' </summary>
    Dim LockObj As New Object

    ''' <summary>
    ''' Points at ftpFolderList or winFolderList, whichever handled the current folder in the tick
    ''' loop. The same reference is later used for GetTempFile, BackUp and Close on that folder, and
    ''' it keeps its last value between ticks.
    ''' </summary>
    Dim objFolderList As clsFolderList = Nothing
    ''' <summary>
    ''' A single lister instance for FTP folders and one for Windows folders, together with one mail
    ''' sender. All three are created with the form and reused by every tick.
    ''' </summary>
    Dim ftpFolderList As New clsFtpFolderList
    Dim winFolderList As New clsWinFolderList
    Dim mailObj As New clsMail
#End Region

#Region "フォームイベント（Form Events）"
    ' *******************************************************************************
    '    機能：起動
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        ' The declaring type name and the method name are read from the current stack frame. They
        ' prefix the trace-log lines and the caption passed to SystemError; the same pattern
        ' repeats in every handler.
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' トレースログ出力
            Call modLog.WriteTraceLog(funcName & "-----START-----", Nothing)

            ' Makes the application folder the process's current directory, so that any relative
            ' path used later resolves there rather than in the directory the program was launched
            ' from.
            System.IO.Directory.SetCurrentDirectory(clsMain.AppPath)

            ' バージョン取得
            Dim fvi As System.Diagnostics.FileVersionInfo
            ' The window title is built from the ProductVersion of the running assembly file.
            fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo( _
                System.Reflection.Assembly.GetExecutingAssembly.Location)
            Me.Text = clsMain.ProgTitle & " (Ver." & fvi.ProductVersion & ")"
            lblMessage.Text = clsMain.ProgTitle & " Execute..."

            ' The indexes follow the order of images in imgList: 0 is the running icon, 1 the
            ' blinking "updated" icon and 2 the stopped icon.
            IconStart = GetIcon(0)
            IconUpdate = GetIcon(1)
            IconStop = GetIcon(2)
            nicMain.Text = clsMain.ProgTitle & " Start!!"
            nicMain.Icon = IconStart

            ' Must run before the loops below, because they read the parallel
            ' clsEnv.Fields.ChkFold* arrays. The loops use the length of ChkFoldPTH for all of
            ' those arrays.
            Call clsEnv.initialize()

            ' The Tmp folder is wiped on every start. A failure, such as a file still in use, is
            ' swallowed so that start-up continues; the folder is recreated further down if it is
            ' gone.
            Try
                ' Tmp. フォルダー削除
                TmpPath = clsMain.AppPath & "Tmp"
                If (IO.Directory.Exists(TmpPath) = True) Then
                    Call clsUtil.DeleteDirectory(TmpPath)
                End If
            Catch ex As Exception
            End Try
            ' For each entry that already has a data folder name, the four work folders TmpO,
            ' TmpN, TmpT and TmpL under Dat\<name> are removed. Each deletion has its own Try, so
            ' a locked folder does not prevent the other three from being cleared.
            For idx As Int32 = 0 To clsEnv.Fields.ChkFoldPTH.Length - 1
                If clsEnv.Fields.ChkFoldDAT(idx) <> "" Then
                    Dim datName As String = clsEnv.Fields.ChkFoldDAT(idx)
                    Dim tmpOPath As String = clsMain.AppPath & "Dat\" & datName & "\TmpO"
                    Dim tmpNPath As String = clsMain.AppPath & "Dat\" & datName & "\TmpN"
                    Dim tmpTPath As String = clsMain.AppPath & "Dat\" & datName & "\TmpT"
                    Dim tmpLPath As String = clsMain.AppPath & "Dat\" & datName & "\TmpL"
                    Try
                        ' TmpO\ フォルダー削除
                        If (IO.Directory.Exists(tmpOPath) = True) Then
                            Call clsUtil.DeleteDirectory(tmpOPath)
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' TmpN\ フォルダー削除
                        If (IO.Directory.Exists(tmpNPath) = True) Then
                            Call clsUtil.DeleteDirectory(tmpNPath)
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' TmpT\ フォルダー削除
                        If (IO.Directory.Exists(tmpTPath) = True) Then
                            Call clsUtil.DeleteDirectory(tmpTPath)
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' TmpL\ フォルダー削除
                        If (IO.Directory.Exists(tmpLPath) = True) Then
                            Call clsUtil.DeleteDirectory(tmpLPath)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' Dat is created when missing, because WriteFolderList and the backups write below it.
            DatPath = clsMain.AppPath & "Dat"
            If (IO.Directory.Exists(DatPath) = False) Then
                ' Dat\ フォルダー作成
                Call IO.Directory.CreateDirectory(DatPath)
            End If

            If (IO.Directory.Exists(TmpPath) = False) Then
                IO.Directory.CreateDirectory(TmpPath)
            End If

            ' The saved listing is loaded into ColFolderList, keyed by the data folder name, only
            ' for entries that are checked and already named. A missing or unreadable listing file
            ' is ignored, which leaves no cache entry. The first tick then treats that folder as
            ' never seen before.
            For idx As Int32 = 0 To clsEnv.Fields.ChkFoldPTH.Length - 1
                If clsEnv.Fields.ChkFoldCHK(idx) = True AndAlso clsEnv.Fields.ChkFoldDAT(idx) <> "" Then
                    Try
                        Dim foldList As String() = ReadFolderList(clsEnv.Fields.ChkFoldDAT(idx))
                        clsEnv.ColFolderList.Add(foldList, clsEnv.Fields.ChkFoldDAT(idx))
                    Catch ex As Exception
                    End Try
                End If
                ' Both menus get one item per configured entry, numbered from 1. For example,
                ' index 0 with path C:\Data becomes "1.C:\Data". The click handlers parse the
                ' number before the first dot back into the index.
                mnuOrg.Items.Add("" & idx + 1 & "." & clsEnv.Fields.ChkFoldPTH(idx))
                mnuSync.Items.Add("" & idx + 1 & "." & clsEnv.Fields.ChkFoldPTH(idx))
            Next

            ' The first check runs 30 seconds after start-up. Every later interval is set in the
            ' Finally of tmrMain_Tick.
            blnCheckStop = False
            tmrMain.Interval = 30000
            tmrMain.Enabled = True

        Catch ex As Exception
            ' A start-up error is logged and also shown in a message box, because the overload
            ' without the display flag passes True.
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws image idx of imgList into a Bitmap and wraps its HICON in an Icon. The Icon is cloned
    ''' so that the returned object is independent of the Bitmap and Icon disposed by the Using
    ''' blocks. Any exception, such as an index beyond the image count, yields Nothing.
    ''' </summary>
    Private Function GetIcon(ByVal idx As Integer) As System.Drawing.Icon
        Try
            Dim img As System.Drawing.Image = Me.imgList.Images(idx)
            Using bmp As New System.Drawing.Bitmap(img)
                Using ic As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon())
                    Dim cloneIcon As System.Drawing.Icon = DirectCast(ic.Clone(), System.Drawing.Icon)
                    Return cloneIcon
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' The timer is stopped and EndFlag is set before logging. A tick that is still running
            ' then leaves its folder loop at the next check and does not re-arm tmrMain. Clearing
            ' the icon removes the tray entry at once.
            tmrMain.Enabled = False
            EndFlag = True
            nicMain.Icon = Nothing
            ' トレースログ出力
            Call modLog.WriteTraceLog(funcName & "-----E N D-----", Nothing)
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

#End Region

#Region "コントロールイベント（Control Events）"
    ' *******************************************************************************
    '    機能：終了
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnd.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' Closing the form raises FormClosed, which performs the shutdown steps.
            Me.Close()
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    Private Sub mnuOrg_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuOrg.ItemClicked
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            Dim menu0 As System.Windows.Forms.ToolStripMenuItem
            menu0 = CType(e.ClickedItem, System.Windows.Forms.ToolStripMenuItem)
            ' A dot is appended before splitting so that the text always contains one, and element
            ' 0 is the leading number. For example, "2.C:\Data\a.txt" gives "2", so fidx is 1.
            ' Text that does not start with a number makes Int throw, and SystemError handles
            ' that.
            Dim fldno() As String = Split(menu0.Text & ".", ".")
            Dim fidx As Integer = Int(fldno(0)) - 1
            If fidx >= 0 And fidx < clsEnv.Fields.ChkFoldDAT.Length Then
                Dim fname As String = clsEnv.Fields.ChkFoldPTH(fidx)
                Dim fname2 As String = fname.Replace("\", "/")
                If fname2.Substring(fname.Length - 1) <> "/" Then
                    Dim p As Integer = fname2.LastIndexOf("/")
                    If p >= 0 Then
                        fname = fname.Substring(0, p + 1)
                    End If
                End If
                ' ftp://で始まる場合
                If fname.IndexOf("ftp://") = 0 Then
                    Dim UID As String = clsEnv.Fields.ChkFoldUID(fidx)
                    Dim PSW As String = clsEnv.Fields.ChkFoldPSW(fidx)

                    If PSW.IndexOf(clsEnv.PSW_HEADER) = 0 AndAlso PSW.Length >= clsEnv.PSW_HEADER.Length Then
                        PSW = PSW.Substring(clsEnv.PSW_HEADER.Length)
                        'パスワード復号
                        PSW = clsCriptDes3.CryptDesStrs(PSW, False, "20050530")
                    End If

                    If (UID <> "") Or (PSW <> "") Then
                        fname = fname.Substring(0, 6) & UID & ":" & PSW & "@" & fname.Substring(6)
                    End If
                    ' Web経由でftpサイトに接続する場合
                    Try
                        ' The URL is passed to explorer. If starting explorer throws, the URL is
                        ' given to Process.Start directly, which hands it to the shell's default
                        ' handler. Both paths return, so the local-folder check below is reached
                        ' only for non-FTP entries.
                        Dim ps As New System.Diagnostics.ProcessStartInfo

                        '実行するファイルのパスを指定する
                        ps.FileName = "explorer"
                        ps.Arguments = fname
                        'アプリケーションを起動する
                        System.Diagnostics.Process.Start(ps)
                        Return
                    Catch ex As Exception
                        System.Diagnostics.Process.Start(fname)
                        Return
                    End Try
                End If
                ' A local folder is opened only when it exists; otherwise a bilingual warning is
                ' shown.
                If System.IO.Directory.Exists(fname) = True Then
                    System.Diagnostics.Process.Start(fname)
                Else
                    System.Windows.Forms.MessageBox.Show( _
                        "フォルダが存在しません       " & vbCrLf & "(Folder does not exist)" _
                        , clsMain.ProgTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    Private Sub mnuSync_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuSync.ItemClicked
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            Dim menu0 As System.Windows.Forms.ToolStripMenuItem
            menu0 = CType(e.ClickedItem, System.Windows.Forms.ToolStripMenuItem)
            Dim fldno() As String = Split(menu0.Text & ".", ".")
            Dim fidx As Integer = Int(fldno(0)) - 1
            If fidx >= 0 And fidx < clsEnv.Fields.ChkFoldDAT.Length Then

                ' The backup copy of entry fidx lives in Dat\<data name>\Bak under the application
                ' folder.
                Dim foldName As String = clsMain.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(fidx) & "\Bak"
                Dim foldVstor As String = ""
                ' When that path lies on the system drive and LocalAppData is set, the per-user
                ' VirtualStore mirror is tried first, because Windows file virtualization may have
                ' redirected the writes there. For example, with an application folder of
                ' C:\Program Files\App\, the first three characters C:\ match, and the mirror is
                ' LocalAppData\VirtualStore\Program Files\App\Dat\X\Bak. The real folder is the
                ' fallback.
                If foldName.Substring(0, 3) = System.Environment.GetEnvironmentVariable("SystemDrive") & "\" _
                   And System.Environment.GetEnvironmentVariable("LocalAppData") <> "" Then
                    foldVstor = CStr(System.Environment.GetEnvironmentVariable("LocalAppData")) & "\VirtualStore\" & foldName.Substring(3)
                End If

                If foldVstor <> "" AndAlso System.IO.Directory.Exists(foldVstor) = True Then
                    System.Diagnostics.Process.Start(foldVstor)
                ElseIf System.IO.Directory.Exists(foldName) = True Then
                    System.Diagnostics.Process.Start(foldName)
                Else
                    System.Windows.Forms.MessageBox.Show( _
                        "同期フォルダが保存されていません       " & vbCrLf & "(Sync folder is not saved)" _
                        , clsMain.ProgTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

#Region "メインメニュー"
    ' *******************************************************************************
    '    機能：ライセンス設定
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLicense.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' The default My.Forms instance is reused, so repeated clicks bring the one open
            ' window to the front rather than opening a second copy. The history, common-settings
            ' and mail-settings items follow the same pattern.
            If (My.Forms.frmLicense.Visible = False) Then
                My.Forms.frmLicense.Show()
            Else
                My.Forms.frmLicense.BringToFront()
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：更新履歴
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHistory.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            If (My.Forms.frmHistory.Visible = False) Then
                My.Forms.frmHistory.Show()
            Else
                My.Forms.frmHistory.BringToFront()
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：共通設定
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuSettingCommon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSettingCommon.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            If (My.Forms.frmSettingCommon.Visible = False) Then
                My.Forms.frmSettingCommon.Show()
            Else
                My.Forms.frmSettingCommon.BringToFront()
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：メールサーバ設定
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuSettingMail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSettingMail.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            If (My.Forms.frmSettingMail.Visible = False) Then
                My.Forms.frmSettingMail.Show()
            Else
                My.Forms.frmSettingMail.BringToFront()
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：監視対象設定
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuSettingFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSettingFolder.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' The menu item is disabled for the whole of a tmrMain tick. This check therefore
            ' refuses to open the settings dialog while a check is running, even when this click
            ' reaches the handler through DoEvents on the same thread.
            SyncLock (LockObj)
                If mnuSettingFolder.Enabled = False Then
                    Return
                End If

                If (My.Forms.frmSettingFolder.Visible = False) Then
                    Try
                        ' Unless the user has already stopped checking, the timer is paused and
                        ' the tray shows the stop state for as long as the modal dialog is open.
                        ' This keeps the listings from being checked against settings that are
                        ' being edited.
                        If blnCheckStop = False Then
                            tmrMain.Enabled = False
                            nicMain.Icon = IconStop
                            nicMain.Text = clsMain.ProgTitle & " Stop!!"
                            nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "停止(Stop!!)", ToolTipIcon.Warning)
                        End If
                        My.Forms.frmSettingFolder.ShowDialog()
                    Catch ex As Exception
                        Call SystemError(funcName & "." & proc, ex)
                    End Try
                    ' This runs in its own Try, so checking still resumes after an error in the
                    ' dialog. The restart waits 30 seconds, and the balloon text computes 30000 /
                    ' 1000 = 30 to match the interval.
                    Try
                        If blnCheckStop = False Then
                            tmrMain.Interval = 30000
                            tmrMain.Enabled = True
                            nicMain.Icon = IconStart
                            nicMain.Text = clsMain.ProgTitle & " Start!!"
                            nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "" & (30000 / 1000) & "秒後に開始(Start " & (30000 / 1000) & " seconds later!!)", ToolTipIcon.Info)
                        End If
                    Catch ex As Exception
                        Call SystemError(funcName & "." & proc, ex)
                    End Try
                End If
            End SyncLock
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：スタート
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' The handler acts only while the timer is counting or the user has stopped it. During
            ' a tick, or while the settings dialog holds the timer off, it does nothing. Disabling
            ' and re-enabling restarts the countdown, so the next check comes 10 seconds after the
            ' click whatever time was left. The tick's Finally then restores MainLoopTimer.
            If tmrMain.Enabled = True Or blnCheckStop = True Then
                blnCheckStop = False
                tmrMain.Interval = 10000
                tmrMain.Enabled = False
                tmrMain.Enabled = True
                nicMain.Icon = IconStart
                nicMain.Text = clsMain.ProgTitle & " Start!!"
                nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "" & 10 & "秒後に開始(Start " & 10 & " seconds later!!)", ToolTipIcon.Info)
            End If
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：ストップ
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub mnuStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' If a tick is in progress, its Finally sees this flag and does not re-arm tmrMain, so
            ' the stop also takes effect mid-check.
            blnCheckStop = True
            tmrMain.Enabled = False
            nicMain.Icon = IconStop
            nicMain.Text = clsMain.ProgTitle & " Stop!!"
            nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "停止(Stop!!)", ToolTipIcon.Warning)
        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex)
        End Try
    End Sub

    ' *******************************************************************************
    '    機能：マウスクリック
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub nicMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles nicMain.MouseDown
        ' A click on the tray icon stops the blinking. The icon then shows whether checking is
        ' paused, either by Stop or by the open folder-settings dialog.
        tmrUpd.Enabled = False
        If (blnCheckStop = True Or My.Forms.frmSettingFolder.Visible = True) Then
            nicMain.Icon = IconStop
        Else
            nicMain.Icon = IconStart
        End If
    End Sub

#End Region

#End Region

#Region "タイマーイベント（Timer Events）"
    ' *******************************************************************************
    '    機能：アイコン更新
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub tmrUpd_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpd.Tick
        ' The Static counter keeps its value between ticks. Even counts show IconStart and odd
        ' counts show IconUpdate, so each tick flips the icon while tmrUpd is enabled.
        Static count As Integer = 0
        If (count Mod 2) = 0 Then
            nicMain.Icon = IconStart
        Else
            nicMain.Icon = IconUpdate
        End If
        count += 1
    End Sub

    ' *******************************************************************************
    '    機能：タイマー定期処理
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick
        ' Set when any folder throws during this round. The Finally then limits the next interval
        ' to at most 60 seconds: with MainLoopTimer at 300000 and an error the next interval is
        ' 60000, while with 30000 it stays 30000.
        Dim retryFlag As Boolean = False
        Dim funcName As String                              ' 関数名
        Dim proc As String                                  ' プロシージャ名

        '（初期処理）
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        funcName = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        proc = stackTrace.GetFrame(0).GetMethod.Name

        Try
            ' The timer is switched off first, so that a long check or the DoEvents calls inside
            ' it cannot start a second tick. The settings item is disabled so its dialog cannot
            ' open mid-check. The outer Finally undoes both.
            tmrMain.Enabled = False
            mnuSettingFolder.ToolTipText = "Please wait..."
            mnuSettingFolder.Enabled = False

            SyncLock (LockObj)

                ' On the first tick only, a failed license check is logged and, in an interactive
                ' session, reported with a message box followed by the modal license dialog. A
                ' passing check that reports EvaWarning shows a warning instead.
                If blnLicense00 = False Then
                    If clsLicense.LicCheck() = False Then
                        Call modLog.WriteTraceLog(funcName & "." & proc & "-----License Error-----", Nothing)
                        If Environment.UserInteractive = True Then
                            System.Windows.Forms.MessageBox.Show( _
                                 "License Error..." & vbCrLf & vbCrLf & "Please Read ReadMe.txt.        " _
                                , clsMain.ProgTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                            My.Forms.frmLicense.ShowDialog()
                        End If
                    ElseIf clsLicense.EvaWarning = True Then
                        Call modLog.WriteTraceLog(funcName & "." & proc & "-----License Warning-----", Nothing)
                        If Environment.UserInteractive = True Then
                            System.Windows.Forms.MessageBox.Show( _
                                 "まもなく評価期間が終了します。　　　　　　　" & vbCrLf & "(An evaluation period is finished soon)" _
                                , clsMain.ProgTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                        End If
                    End If
                End If
                blnLicense00 = True

                ' Later ticks repeat LicCheck quietly while it has not passed. If it still fails,
                ' no folder is checked, but the Finally re-arms the timer anyway, so checking
                ' starts by itself once the license becomes valid.
                If clsLicense.LicenseOk = False Then
                    Call clsLicense.LicCheck()
                End If
                If clsLicense.LicenseOk = True Then
                    Call modLog.WriteTraceLog(funcName & "." & proc & "-Check!!", Nothing)

                    ' Each configured entry is handled in its own Try. A failing folder is logged,
                    ' sets retryFlag and is closed in Finally, and the loop moves on to the next
                    ' entry.
                    For idx As Int32 = 0 To clsEnv.Fields.ChkFoldPTH.Length - 1
                        Try
                            ' A Return here still runs both Finally blocks. Because EndFlag is
                            ' True, the outer one does not re-arm the timer.
                            If EndFlag = True Then
                                Return
                            End If
                            If clsEnv.Fields.ChkFoldCHK(idx) = False Then
                                Continue For
                            End If
                            ' fName is reduced to the containing folder in the same way as in
                            ' mnuOrg_ItemClicked, and is what GetTempFile and BackUp receive.
                            ' GetFolderList is given the untrimmed configured string.
                            Dim fName As String = clsEnv.Fields.ChkFoldPTH(idx)
                            Dim fName2 As String = fName.Replace("\", "/")
                            If fName2.Substring(fName.Length - 1) <> "/" Then
                                Dim p As Integer = fName2.LastIndexOf("/")
                                If p >= 0 Then
                                    fName = fName.Substring(0, p + 1)
                                End If
                            End If
                            Dim UID As String = clsEnv.Fields.ChkFoldUID(idx)
                            Dim PSW As String = clsEnv.Fields.ChkFoldPSW(idx)
                            ' A password stored with the PSW_HEADER prefix is decrypted for use
                            ' here. The untouched stored value is what later goes to
                            ' WriteFoldUpdLog.
                            If PSW.IndexOf(clsEnv.PSW_HEADER) = 0 AndAlso PSW.Length >= clsEnv.PSW_HEADER.Length Then
                                PSW = PSW.Substring(clsEnv.PSW_HEADER.Length)
                                'パスワード復号
                                PSW = clsCriptDes3.CryptDesStrs(PSW, False, "20050530")
                            End If
                            Dim winFolders As String() = {}
                            ' まずはデータ取得
                            If clsEnv.Fields.ChkFoldPTH(idx).IndexOf("ftp://") = 0 Then
                                ' FTPサイトのフォルダリスト
                                objFolderList = ftpFolderList
                            Else
                                ' WINフォルダリスト
                                objFolderList = winFolderList
                            End If
                            winFolders = objFolderList.GetFolderList( _
                                    clsEnv.Fields.ChkFoldPTH(idx), clsEnv.Fields.ChkFoldEXT(idx), clsEnv.Fields.ChkFoldSFD(idx), True, UID, PSW, clsEnv.Fields.ChkFoldPSV(idx))

                            ' 比較元データ取得
                            Dim orgFolders As String() = Nothing
                            ' The Collection indexer throws for an unknown key, and that exception
                            ' is swallowed. A folder with no cached listing therefore keeps
                            ' orgFolders as Nothing and goes down the first-run branch.
                            If clsEnv.Fields.ChkFoldDAT(idx) <> "" Then
                                Try
                                    orgFolders = CType(clsEnv.ColFolderList(clsEnv.Fields.ChkFoldDAT(idx)), String())
                                Catch ex As Exception
                                End Try
                            End If
                            If EndFlag = True Then
                                Return
                            End If
                            ' バックアップする、差分メール送信する、またはコマンドに%O%, %D%が指定されている
                            Dim Bool_Cmn As Boolean = clsEnv.Fields.ChkFoldSYN(idx) Or _
                                                      (clsEnv.Fields.ChkFoldMAL(idx) AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_DIF) >= 0) Or _
                                                      (clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx).IndexOf(clsEnv.CLN_ODO) >= 0) Or _
                                                      (clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx).IndexOf(clsEnv.CLN_DIF) >= 0)
                            ' 一時ファイル生成時
                            Dim fc As New clsFolderCompare
                            ' This starts empty so that the Length test after the branches works
                            ' both when nothing changed and on the first run.
                            Dim diffFolders As String() = {}
                            If Not orgFolders Is Nothing Then
                                ' 比較
                                diffFolders = fc.FolderCompare(orgFolders, winFolders, clsEnv.Fields.ChkFoldDSF(idx), True, 0)
                                ' Each diff line holds tab-separated fields. Field 0 is a code
                                ' checked against ChkFoldADU and ADU_DEL, field 1 is the entry
                                ' path (a trailing \ or / marks a directory), and fields 2 to 5
                                ' carry paired values. Mail uses fields 2 and 4 for ADU_DEL and
                                ' fields 3 and 5 otherwise. Any difference pauses the check for
                                ' 100 ms before the changed files are touched.
                                If diffFolders.Length > 0 Then
                                    ' 更新処理発生
                                    System.Threading.Thread.Sleep(100)                                                  ' 100ms Sleep

                                    Dim Dat As String = clsEnv.Fields.ChkFoldDAT(idx)
                                    Dim KWD As String = clsEnv.Fields.ChkFoldKWD(idx)

                                    ' Each flag records whether a mail option or a command
                                    ' placeholder asks for that kind of output. Bool_NwN covers
                                    ' the mail text and attachment options and the CLN_NWO
                                    ' placeholder, while Bool_Dif also turns on when a keyword is
                                    ' set. All of them go to GetTempFile together with Bool_Cmn.
                                    Dim Bool_CmO As Boolean = clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx).IndexOf(clsEnv.CLN_ODO) >= 0
                                    Dim Bool_NwN As Boolean = (clsEnv.Fields.ChkFoldMAL(idx) AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_TXT) >= 0) Or _
                                                              (clsEnv.Fields.ChkFoldMAL(idx) AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_NWO) >= 0) Or _
                                                              (clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx).IndexOf(clsEnv.CLN_NWO) >= 0)
                                    Dim Bool_NwZ As Boolean = clsEnv.Fields.ChkFoldMAL(idx) AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_NWZ) >= 0
                                    Dim Bool_Dif As Boolean = (clsEnv.Fields.ChkFoldMAL(idx) AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_DIF) >= 0) Or
                                                              (clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx).IndexOf(clsEnv.CLN_DIF) >= 0) Or
                                                              clsEnv.Fields.ChkFoldKWD(idx) <> ""

                                    ' These five arrays are kept the same length. Index i of each
                                    ' refers to the same changed file, and later loops read them
                                    ' by that shared index.
                                    Dim modifiFolders() As String = {}
                                    Dim tmpOPaths() As String = {}                                                      ' 元Path
                                    Dim tmpNPaths() As String = {}                                                      ' 新Path
                                    Dim tmpTPaths() As String = {}                                                      ' 旧Path
                                    Dim tmpDPaths() As String = {}                                                      ' 差分Path

                                    ' Directory lines are skipped, as are lines whose code is not
                                    ' listed in ChkFoldADU. fldsCpy snapshots the fields before
                                    ' GetTempFile, which receives the fields array itself, so that
                                    ' changes it makes to fields 3 and 5 can be detected.
                                    For idx1 As Integer = 0 To diffFolders.Length - 1
                                        Dim fields() As String = Split(diffFolders(idx1), vbTab)
                                        Dim fldsCpy() As String = CType(fields.Clone(), String())
                                        ' ディレクトリデータならば、更新対象外
                                        If (fields(1).Substring(fields(1).Length - 1) <> "\" And _
                                            fields(1).Substring(fields(1).Length - 1) <> "/") And _
                                            clsEnv.Fields.ChkFoldADU(idx).IndexOf(fields(0)) >= 0 Then
                                            ' All five arrays grow by one slot. GetTempFile
                                            ' receives the new last elements as ByRef arguments
                                            ' and fills in the four temporary paths for this file.
                                            ReDim Preserve tmpOPaths(UBound(tmpOPaths) + 1)
                                            ReDim Preserve tmpNPaths(UBound(tmpNPaths) + 1)
                                            ReDim Preserve tmpTPaths(UBound(tmpTPaths) + 1)
                                            ReDim Preserve tmpDPaths(UBound(tmpDPaths) + 1)
                                            ReDim Preserve modifiFolders(UBound(modifiFolders) + 1)
                                            Dim Bool_Err As Boolean = objFolderList.GetTempFile(fName, fields, Dat, KWD, Bool_CmO, Bool_NwN, Bool_NwZ, Bool_Dif, Bool_Cmn, _
                                                tmpOPaths(UBound(tmpOPaths)), tmpNPaths(UBound(tmpOPaths)), tmpTPaths(UBound(tmpOPaths)), tmpDPaths(UBound(tmpOPaths)))

                                            ' When GetTempFile changed field 3 or 5, the diff line
                                            ' is rebuilt from the new values. The first winFolders
                                            ' line with the same path is also rewritten as path,
                                            ' field 3 and field 5, so that the listing saved later
                                            ' holds the values that were actually captured.
                                            If (fields(3) <> fldsCpy(3) Or fields(5) <> fldsCpy(5)) Then
                                                ' 変更データのサイズ及び更新時刻変更部を置き換え
                                                diffFolders(idx1) = fields(0) & vbTab & _
                                                                fields(1) & vbTab & _
                                                                fields(2) & vbTab & _
                                                                fields(3) & vbTab & _
                                                                fields(4) & vbTab & _
                                                                fields(5)
                                                For idx5 As Integer = 0 To winFolders.Length - 1
                                                    Dim fields2() As String = Split(winFolders(idx5), vbTab)
                                                    If fields2(0) = fields(1) Then
                                                        winFolders(idx5) = fields(1) & vbTab & fields(3) & vbTab & fields(5)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            ' 更新更新対象であればModifiFile[]に登録
                                            ' 追加データであった場合の処理
                                            If Bool_Err = True Then
                                                ' A True result from GetTempFile keeps the entry.
                                                ' Any other result removes the slot just added from
                                                ' all five arrays, so the arrays stay aligned and
                                                ' the file is left out of this round's
                                                ' notifications.
                                                modifiFolders(UBound(modifiFolders)) = diffFolders(idx1)
                                            Else
                                                ' バックアップエラーの場合はNewFile[]から削除
                                                '（次回変更時にバックアップ対象となります）
                                                ReDim Preserve tmpOPaths(UBound(tmpOPaths) - 1)
                                                ReDim Preserve tmpNPaths(UBound(tmpNPaths) - 1)
                                                ReDim Preserve tmpTPaths(UBound(tmpTPaths) - 1)
                                                ReDim Preserve tmpDPaths(UBound(tmpDPaths) - 1)
                                                ReDim Preserve modifiFolders(UBound(modifiFolders) - 1)
                                            End If
                                        End If
                                    Next

                                    ' The loop exits at its first pass, so it acts as a test for
                                    ' "at least one file was kept". Blinking starts only then, and
                                    ' only when it is not already running.
                                    If clsEnv.Fields.ChkFoldICO(idx) = True Then
                                        ' アイコン更新処理
                                        If tmrUpd.Enabled = False Then
                                            For idx1 As Integer = 0 To modifiFolders.Length - 1
                                                tmrUpd.Enabled = True
                                                Exit For
                                            Next
                                        End If
                                    End If

                                    ' The balloon lists one "code path" line per kept file. Text
                                    ' longer than 250 characters is cut to 250 and "....." is
                                    ' appended, so a 300-character list becomes 255 characters and
                                    ' stays within what a balloon tip can show.
                                    If clsEnv.Fields.ChkFoldBAL(idx) = True Then
                                        ' バルーンチップ表示
                                        Dim Buff As String = ""
                                        For idx1 As Integer = 0 To modifiFolders.Length - 1
                                            Dim fields() As String = Split(modifiFolders(idx1), vbTab)
                                            If clsEnv.Fields.ChkFoldBAL(idx) = True Then
                                                Buff &= (fields(0) & " " & fields(1) & vbCrLf)
                                            End If
                                        Next
                                        If Buff <> "" Then
                                            If Buff.Length > 250 Then
                                                Buff = Buff.Substring(0, 250) & "....."
                                            End If
                                            nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, Buff, ToolTipIcon.Info)
                                        End If
                                    End If

                                    ' 前回コマンド処理時刻チェック
                                    Dim Bool_Exc1 As Boolean = False
                                    Dim Bool_Exc2 As Boolean = True
                                    Dim dtCmd As Date = Nothing
                                    ' Commands are held back while fewer than CmdExecWait seconds
                                    ' have passed since the time stored in ChkFoldCTM. For
                                    ' example, with a run 20 seconds ago and CmdExecWait at 60,
                                    ' dtCmd + 60 is still in the future, so Bool_Exc2 becomes
                                    ' False for this round. An empty or unparsable stored value
                                    ' leaves dtCmd at Nothing, which allows the command.
                                    If IsDate(clsEnv.Fields.ChkFoldCTM(idx)) = True Then
                                        dtCmd = CDate(clsEnv.Fields.ChkFoldCTM(idx))
                                    End If
                                    If dtCmd <> Nothing Then
                                        ' 設定秒以上経過なし
                                        If dtCmd.AddSeconds(clsEnv.Fields.CmdExecWait) > Now Then
                                            Bool_Exc2 = False
                                        End If
                                    End If

                                    ' 前回メール送信時刻チェック
                                    Dim Bool_Eml1 As Boolean = False
                                    Dim Bool_Eml2 As Boolean = True
                                    Dim dtEml As Date = Nothing
                                    ' The mail throttle works the same way using ChkFoldMTM and
                                    ' MailSendWait. It also requires the stored time to be no
                                    ' later than now, so a stored time in the future does not
                                    ' block mail.
                                    If IsDate(clsEnv.Fields.ChkFoldMTM(idx)) = True Then
                                        dtEml = CDate(clsEnv.Fields.ChkFoldMTM(idx))
                                    End If
                                    If dtEml <> Nothing Then
                                        ' 以内
                                        If dtEml <= Now AndAlso dtEml.AddSeconds(clsEnv.Fields.MailSendWait) > Now Then
                                            Bool_Eml2 = False
                                        End If
                                    End If

                                    ' 本文作成及びファイル存在チェック
                                    Dim mailFileCnt As Integer = 0
                                    Dim mailApndSize As Integer = 0
                                    Dim Body As String = ""
                                    Dim Fpth As String = ""
                                    ' These four arrays are sized to the number of kept files;
                                    ' with none, they are empty. For the single-command mode, row
                                    ' 0 collects the entry paths, row 1 the pthN paths, row 2 the
                                    ' pthO paths and row 3 the pthD paths. These rows become
                                    ' OrgPaths.txt, NewPaths.txt, OldPaths.txt and DifPaths.txt
                                    ' respectively.
                                    Dim FpthN As String() = New String(modifiFolders.Length - 1) {}
                                    Dim FpthO As String() = New String(modifiFolders.Length - 1) {}
                                    Dim FpthT As String() = New String(modifiFolders.Length - 1) {}
                                    Dim FpthD As String() = New String(modifiFolders.Length - 1) {}
                                    Dim ArrFpth As String()() = {FpthN, FpthO, FpthT, FpthD}
                                    ' 通常処理
                                    For idx1 As Integer = 0 To modifiFolders.Length - 1
                                        Dim fields() As String = Split(modifiFolders(idx1), vbTab)
                                        ' ファイルパスを一旦設定
                                        Dim pthO As String = tmpOPaths(idx1)
                                        Dim pthN As String = tmpNPaths(idx1)
                                        Dim pthT As String = tmpTPaths(idx1)
                                        Dim pthD As String = tmpDPaths(idx1)

                                        ' コマンド実行
                                        If clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx) <> "" Then
                                            Dim exec As String = ""
                                            If clsEnv.Fields.ChkFoldCOO(idx) = False Then
                                                exec = clsEnv.Fields.ChkFoldCLN(idx)
                                                If exec.IndexOf(clsEnv.CLN_PTH) >= 0 Then
                                                    exec = exec.Replace(clsEnv.CLN_PTH, """" & fields(1).Replace("""", "") & """")
                                                End If
                                                If exec.IndexOf(clsEnv.CLN_NWO) >= 0 Then
                                                    exec = exec.Replace(clsEnv.CLN_NWO, """" & pthN & """")
                                                End If
                                                If exec.IndexOf(clsEnv.CLN_ODO) >= 0 Then
                                                    exec = exec.Replace(clsEnv.CLN_ODO, """" & pthO & """")
                                                End If
                                                If exec.IndexOf(clsEnv.CLN_DIF) >= 0 Then
                                                    exec = exec.Replace(clsEnv.CLN_DIF, """" & pthD & """")
                                                End If
                                            Else
                                                ' With ChkFoldCOO on, paths are only collected until
                                                ' the last kept file. Then each placeholder found in
                                                ' the command gets a list file. WriteUpdList takes
                                                ' tmpFNm(i) ByRef and replaces it with the full path
                                                ' under Dat\<data name>\TmpL, so the Replace that
                                                ' follows inserts that full path. For example,
                                                ' "OrgPaths.txt" becomes AppPath &
                                                ' "Dat\X\TmpL\OrgPaths.txt".
                                                ArrFpth(0)(idx1) = fields(1)
                                                ArrFpth(1)(idx1) = pthN
                                                ArrFpth(2)(idx1) = pthO
                                                ArrFpth(3)(idx1) = pthD
                                                If idx1 = modifiFolders.Length - 1 Then
                                                    exec = clsEnv.Fields.ChkFoldCLN(idx)
                                                    Dim tmpFNm As String() = {"OrgPaths.txt", "NewPaths.txt", "OldPaths.txt", "DifPaths.txt"}
                                                    If exec.IndexOf(clsEnv.CLN_PTH) >= 0 Then
                                                        Call WriteUpdList(clsEnv.Fields.ChkFoldDAT(idx), tmpFNm(0), ArrFpth(0))
                                                        exec = exec.Replace(clsEnv.CLN_PTH, """" & tmpFNm(0) & """")
                                                    End If
                                                    If exec.IndexOf(clsEnv.CLN_NWO) >= 0 Then
                                                        Call WriteUpdList(clsEnv.Fields.ChkFoldDAT(idx), tmpFNm(1), ArrFpth(1))
                                                        exec = exec.Replace(clsEnv.CLN_NWO, """" & tmpFNm(1) & """")
                                                    End If
                                                    If exec.IndexOf(clsEnv.CLN_ODO) >= 0 Then
                                                        Call WriteUpdList(clsEnv.Fields.ChkFoldDAT(idx), tmpFNm(2), ArrFpth(2))
                                                        exec = exec.Replace(clsEnv.CLN_ODO, """" & tmpFNm(2) & """")
                                                    End If
                                                    If exec.IndexOf(clsEnv.CLN_DIF) >= 0 Then
                                                        Call WriteUpdList(clsEnv.Fields.ChkFoldDAT(idx), tmpFNm(3), ArrFpth(3))
                                                        exec = exec.Replace(clsEnv.CLN_DIF, """" & tmpFNm(3) & """")
                                                    End If
                                                End If
                                            End If
                                            ' In the single-command mode, exec stays empty until
                                            ' the last file, so only one command runs. A command
                                            ' that throws is logged without a dialog and leaves
                                            ' Bool_Exc1 False, so the command time is not updated.
                                            ' DoEvents lets the form process messages while the
                                            ' check continues.
                                            If exec <> "" Then
                                                Try
                                                    If Bool_Exc2 = True Then
                                                        Dim winStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden
                                                        If clsEnv.Fields.ChkFoldCMI(idx) = True Then
                                                            winStyle = ProcessWindowStyle.Normal
                                                        End If
                                                        Call clsUtil.MyShell(exec, winStyle, False)
                                                        System.Windows.Forms.Application.DoEvents()
                                                        Bool_Exc1 = True
                                                    End If
                                                Catch ex As Exception
                                                    Call modLog.WriteTraceLog(funcName & "." & proc & "-Execute Error:" & exec, ex)
                                                End Try

                                            End If
                                        End If

                                        ' メール添付ファイルパス追加(%N%, %O%, %D%についても)
                                        If clsEnv.Fields.ChkFoldMAL(idx) = True Then
                                            Dim Hdr3 As String = ""
                                            Dim Hdr4 As String = ""

                                            ' The general MailBody is placed only at the start of
                                            ' each mail. After a batch is sent and Body is
                                            ' cleared, the next file starts a new body with it
                                            ' again.
                                            If Body = "" AndAlso clsEnv.Fields.MailBody <> "" Then
                                                Body = clsEnv.Fields.MailBody & vbCrLf
                                            End If
                                            ' The path line reads "(code)path,a,b". For ADU_DEL
                                            ' the two values come from fields 2 and 4, and for
                                            ' every other code from fields 3 and 5.
                                            If clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_PTH) >= 0 Then
                                                If fields(0) = clsEnv.ADU_DEL Then
                                                    Hdr3 &= "(" & fields(0) & ")" & fields(1) & "," & fields(2) & "," & fields(4) & vbCrLf
                                                Else
                                                    Hdr3 &= "(" & fields(0) & ")" & fields(1) & "," & fields(3) & "," & fields(5) & vbCrLf
                                                End If
                                            End If
                                            ' notFirst is True when a mail body or a path line
                                            ' comes before this file's content. The --FILE-- and
                                            ' --DIFF-- markers and the closing "--------"
                                            ' separator are added only in that case; otherwise the
                                            ' content stands alone.
                                            Dim notFirst As Boolean = False
                                            If clsEnv.Fields.MailBody <> "" Or Hdr3 <> "" Then
                                                notFirst = True
                                            End If
                                            If IO.File.Exists(pthN) = True AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_TXT) >= 0 Then
                                                If notFirst = True Then
                                                    Hdr3 &= "--FILE--" & vbCrLf
                                                End If
                                                ' The new copy is read with the per-folder
                                                ' ChkFoldMLS value and the global MailBinJudge
                                                ' setting. When ReadTextFile returns BinJudgeStr,
                                                ' the text is replaced by "<BINARY...>".
                                                Dim inBody As String = modJUDG.ReadTextFile(pthN, clsEnv.Fields.ChkFoldMLS(idx), clsEnv.Fields.MailBinJudge)
                                                If inBody = modJUDG.BinJudgeStr Then
                                                    inBody = "<BINARY...>" & vbCrLf
                                                End If
                                                Hdr3 &= inBody
                                                If notFirst = True Then
                                                    Hdr4 = "--------" & vbCrLf & vbCrLf
                                                End If
                                            End If

                                            If IO.File.Exists(pthN) = True Or IO.File.Exists(pthO) = True Then
                                                Dim pthTmp As String = TmpPath & "\DiffTemp.txt"
                                                If clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_DIF) >= 0 Then
                                                    Dim diff(,) As String = modTextDiff.ReadDiffFile(pthD)
                                                    Dim sw As System.IO.StreamWriter = Nothing
                                                    Try
                                                        sw = New System.IO.StreamWriter(pthTmp, False)
                                                        For idx4 As Int32 = 1 To diff.GetUpperBound(1)  'ヘッダ行読み飛ばし
                                                            If diff(0, idx4) <> "===" Then
                                                                If diff(1, idx4) <> "" Then
                                                                    sw.WriteLine("OLD FILE(" & diff(1, idx4) & ") " & diff(0, idx4) & " " & diff(2, idx4))
                                                                End If
                                                                If diff(3, idx4) <> "" Then
                                                                    sw.WriteLine("NEW FILE(" & diff(3, idx4) & ") " & diff(0, idx4) & " " & diff(4, idx4))
                                                                End If
                                                            End If
                                                        Next
                                                    Catch ex As Exception
                                                        Throw ex
                                                    Finally
                                                        If sw Is Nothing = False Then
                                                            sw.Close()
                                                        End If
                                                    End Try
                                                    Dim Btmp As String = modJUDG.ReadTextFile(pthTmp, clsEnv.Fields.ChkFoldMLS(idx), clsEnv.Fields.MailBinJudge)

                                                    If notFirst = True Then
                                                        Hdr3 &= "--DIFF--" & vbCrLf
                                                    End If
                                                    Hdr3 &= Btmp
                                                    If notFirst = True Then
                                                        Hdr4 = "--------" & vbCrLf & vbCrLf
                                                    End If
                                                End If
                                            End If

                                            ' The new copy (MTP_NWO) and the pthT file (MTP_NWZ)
                                            ' are attached only while the running total stays
                                            ' within MailApndMax. For example, with a limit of
                                            ' 1000000 and 700000 already attached, a 400000-byte
                                            ' file is left out, but a later 200000-byte file still
                                            ' fits. Attachment paths are joined with tabs.
                                            If IO.File.Exists(pthN) = True AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_NWO) >= 0 Then
                                                ' ファイルサイズチェック
                                                Dim fi As New IO.FileInfo(pthN)
                                                If mailApndSize + fi.Length <= clsEnv.Fields.MailApndMax Then
                                                    mailApndSize = CInt(mailApndSize + fi.Length)
                                                    If Fpth <> "" Then
                                                        Fpth &= vbTab
                                                    End If
                                                    Fpth &= pthN
                                                End If
                                            End If

                                            If IO.File.Exists(pthT) = True AndAlso clsEnv.Fields.ChkFoldMTP(idx).IndexOf(clsEnv.MTP_NWZ) >= 0 Then
                                                ' ファイルサイズチェック
                                                Dim fi As New IO.FileInfo(pthT)
                                                If mailApndSize + fi.Length <= clsEnv.Fields.MailApndMax Then
                                                    mailApndSize = CInt(mailApndSize + fi.Length)
                                                    If Fpth <> "" Then
                                                        Fpth &= vbTab
                                                    End If
                                                    Fpth &= pthT
                                                End If
                                            End If

                                            Body = Body & Hdr3 & Hdr4
                                            ' This counts the files added to the current mail. The
                                            ' count and the total attachment size are reset
                                            ' whenever a batch closes.
                                            mailFileCnt += 1
                                        End If

                                        ' メール送信
                                        If clsEnv.Fields.ChkFoldMAL(idx) = True Then
                                            ' A batch closes once ChkFoldMFS files have been
                                            ' gathered. With a value of 3 and seven files, batches
                                            ' close after the third and sixth files, and the
                                            ' remaining file goes out after the loop. The buffers
                                            ' are cleared even when the throttle blocks sending,
                                            ' so blocked text is dropped. With ChkFoldMOO on, only
                                            ' the first batch of a round is sent.
                                            If mailFileCnt >= clsEnv.Fields.ChkFoldMFS(idx) Then
                                                ' 自動は、やる
                                                ' 手動は、その日に既に送信していれば、やらない
                                                If Bool_Eml2 = True AndAlso (Bool_Eml1 = False Or clsEnv.Fields.ChkFoldMOO(idx) = False) Then
                                                    mailObj.MySendMail(Body, Fpth, clsEnv.Fields.ChkFoldMAD(idx))
                                                    Bool_Eml1 = True
                                                End If

                                                Body = ""
                                                Fpth = ""
                                                mailFileCnt = 0
                                                mailApndSize = 0
                                            End If
                                        End If
                                    Next

                                    ' This sends what is left when the number of files was not a
                                    ' multiple of ChkFoldMFS, under the same throttle and
                                    ' ChkFoldMOO rule as the batches.
                                    If mailFileCnt > 0 Then
                                        ' 残余の処理
                                        If Bool_Eml2 = True AndAlso (Bool_Eml1 = False Or clsEnv.Fields.ChkFoldMOO(idx) = False) Then
                                            mailObj.MySendMail(Body, Fpth, clsEnv.Fields.ChkFoldMAD(idx))
                                            Bool_Eml1 = True
                                        End If

                                        Body = ""
                                        Fpth = ""
                                        mailFileCnt = 0
                                        mailApndSize = 0
                                    End If

                                    ' コマンドフラグセット
                                    Dim nowDateTime As Date = Now
                                    ' The stamps use a format that IsDate and CDate read back on
                                    ' the next round. Settings are written by serialize only when
                                    ' a command ran or a mail was sent.
                                    If Bool_Exc1 = True Then
                                        clsEnv.Fields.ChkFoldCTM(idx) = nowDateTime.ToString("yyyy/MM/dd HH:mm:ss")
                                    End If
                                    ' メールフラグセット
                                    If Bool_Eml1 = True Then
                                        clsEnv.Fields.ChkFoldMTM(idx) = nowDateTime.ToString("yyyy/MM/dd HH:mm:ss")
                                    End If

                                    If Bool_Exc1 = True Or Bool_Eml1 = True Then
                                        clsEnv.serialize()
                                    End If

                                    ' 更新ログをセット
                                    For idx1 As Integer = 0 To modifiFolders.Length - 1
                                        ' The update log gets one line per kept file, filtered the
                                        ' same way as before. It receives the stored ChkFoldPSW
                                        ' value rather than the decrypted password.
                                        Dim fields() As String = Split(modifiFolders(idx1), vbTab)
                                        If (fields(1).Substring(fields(1).Length - 1) <> "\" And _
                                            fields(1).Substring(fields(1).Length - 1) <> "/") And _
                                            clsEnv.Fields.ChkFoldADU(idx).IndexOf(fields(0)) >= 0 Then
                                            Call modLog.WriteFoldUpdLog(nowDateTime, fields, clsEnv.Fields.ChkFoldUID(idx), clsEnv.Fields.ChkFoldPSW(idx), CStr(clsEnv.Fields.ChkFoldPSV(idx)))
                                        End If
                                    Next
                                ElseIf clsEnv.Fields.ChkFoldADU(idx).IndexOf(clsEnv.ADU_NON) >= 0 Then
                                    ' With no differences and ADU_NON in ChkFoldADU, a notice is
                                    ' sent instead: NoneADUMsg followed by the path, cut to 250
                                    ' characters plus "....." when longer. It uses the same icon,
                                    ' balloon, throttle and time-stamp steps as the change branch.
                                    ' The mail has no attachments and does not check ChkFoldMOO.
                                    Dim Hdr2 As String = clsEnv.Fields.NoneADUMsg & clsEnv.Fields.ChkFoldPTH(idx)
                                    If Hdr2.Length > 250 Then
                                        Hdr2 = Hdr2.Substring(0, 250) & "....."
                                    End If

                                    If clsEnv.Fields.ChkFoldICO(idx) = True Then
                                        ' アイコン更新処理
                                        If tmrUpd.Enabled = False Then
                                            tmrUpd.Enabled = True
                                        End If
                                    End If

                                    If clsEnv.Fields.ChkFoldBAL(idx) = True Then
                                        ' バルーンチップ表示
                                        nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, Hdr2, ToolTipIcon.Info)
                                    End If

                                    ' 前回コマンド処理時刻チェック
                                    Dim Bool_Exc1 As Boolean = False
                                    Dim Bool_Exc2 As Boolean = True
                                    Dim dtCmd As Date = Nothing
                                    If IsDate(clsEnv.Fields.ChkFoldCTM(idx)) = True Then
                                        dtCmd = CDate(clsEnv.Fields.ChkFoldCTM(idx))
                                    End If
                                    If dtCmd <> Nothing Then
                                        ' 設定秒以上経過なし
                                        If dtCmd.AddSeconds(clsEnv.Fields.CmdExecWait) > Now Then
                                            Bool_Exc2 = False
                                        End If
                                    End If

                                    ' 前回メール送信時刻チェック
                                    Dim Bool_Eml1 As Boolean = False
                                    Dim Bool_Eml2 As Boolean = True
                                    Dim dtEml As Date = Nothing
                                    If IsDate(clsEnv.Fields.ChkFoldMTM(idx)) = True Then
                                        dtEml = CDate(clsEnv.Fields.ChkFoldMTM(idx))
                                    End If
                                    If dtEml <> Nothing Then
                                        ' 以内
                                        If dtEml <= Now AndAlso dtEml.AddSeconds(clsEnv.Fields.MailSendWait) > Now Then
                                            Bool_Eml2 = False
                                        End If
                                    End If

                                    ' コマンド実行
                                    If clsEnv.Fields.ChkFoldCMD(idx) AndAlso clsEnv.Fields.ChkFoldCLN(idx) <> "" Then
                                        Dim exec As String = clsEnv.Fields.ChkFoldCLN(idx)
                                        If Bool_Exc2 = True Then
                                            Try
                                                ' Every placeholder becomes an empty quoted string,
                                                ' so each argument position in the command line is
                                                ' kept even though there is no file for it.
                                                exec = exec.Replace(clsEnv.CLN_PTH, """""")
                                                exec = exec.Replace(clsEnv.CLN_NWO, """""")
                                                exec = exec.Replace(clsEnv.CLN_ODO, """""")
                                                exec = exec.Replace(clsEnv.CLN_DIF, """""")
                                                Dim winStyle As ProcessWindowStyle = ProcessWindowStyle.Hidden
                                                If clsEnv.Fields.ChkFoldCMI(idx) = True Then
                                                    winStyle = ProcessWindowStyle.Normal
                                                End If
                                                Call clsUtil.MyShell(exec, winStyle, False)
                                                System.Windows.Forms.Application.DoEvents()
                                                Bool_Exc1 = True
                                            Catch ex As Exception
                                                Call modLog.WriteTraceLog(funcName & "." & proc & "-Execute Error:" & exec, ex)
                                            End Try
                                        End If
                                    End If

                                    If clsEnv.Fields.ChkFoldMAL(idx) = True Then
                                        ' メール送信
                                        If Bool_Eml2 = True Then
                                            mailObj.MySendMail(clsEnv.Fields.MailBody & vbCrLf & Hdr2, "", clsEnv.Fields.ChkFoldMAD(idx))
                                            Bool_Eml1 = True
                                        End If
                                    End If

                                    ' コマンドフラグセット
                                    Dim nowDateTime As Date = Now
                                    If Bool_Exc1 = True Then
                                        clsEnv.Fields.ChkFoldCTM(idx) = nowDateTime.ToString("yyyy/MM/dd HH:mm:ss")
                                    End If
                                    ' メールフラグセット
                                    If Bool_Eml1 = True Then
                                        clsEnv.Fields.ChkFoldMTM(idx) = nowDateTime.ToString("yyyy/MM/dd HH:mm:ss")
                                    End If

                                    If Bool_Exc1 = True Or Bool_Eml1 = True Then
                                        clsEnv.serialize()
                                    End If
                                End If
                            Else
                                ' A folder without a saved listing is compared against an empty
                                ' one. The result drives the backup and the saving below, but this
                                ' branch sends no mail, runs no command and shows no notice.
                                diffFolders = fc.FolderCompare(New String() {}, winFolders, clsEnv.Fields.ChkFoldDSF(idx), True, 0)
                            End If
                            ' The listing is written only on the first run or when something
                            ' differed; an unchanged listing is not rewritten. An entry without a
                            ' data folder name gets one made of the current time as yyyyMMddHHmmss
                            ' plus the two-digit entry number, so entry index 2 ends in "03". The
                            ' name is saved at once so the next start finds it.
                            If (orgFolders Is Nothing = True) Or diffFolders.Length > 0 Then
                                If clsEnv.Fields.ChkFoldDAT(idx) = "" Then
                                    clsEnv.Fields.ChkFoldDAT(idx) = Now.ToString("yyyyMMddHHmmss") & (idx + 1).ToString("00")
                                    clsEnv.serialize()
                                End If

                                ' 既存フォルダーを削除
                                If Bool_Cmn = False Then
                                    ' Bool_Cmn is True when backup is on, when mail asks for
                                    ' MTP_DIF, or when the command contains CLN_ODO or CLN_DIF.
                                    ' Without any of these, the Bak folder for this entry is
                                    ' deleted; a failure to delete is ignored.
                                    Try
                                        Dim bakPath As String = clsMain.AppPath & "Dat\" & clsEnv.Fields.ChkFoldDAT(idx) & "\Bak"
                                        Call clsUtil.DeleteDirectory(bakPath)
                                    Catch ex As Exception
                                    End Try
                                End If
                                If Bool_Cmn = True Then
                                    ' 同期するフォルダーに保存
                                    objFolderList.BackUp(fName, clsEnv.Fields.ChkFoldDAT(idx), diffFolders)
                                    ' After BackUp, each diff line whose fields 3 and 5 are both
                                    ' non-empty rewrites the matching winFolders line to path,
                                    ' field 3 and field 5. The scan resumes after the last line
                                    ' examined, so it finds matches only when diff lines come in
                                    ' the same order as winFolders.
                                    Dim start As Integer = 0
                                    For idx1 As Integer = 0 To diffFolders.Length - 1
                                        Dim fields() As String = Split(diffFolders(idx1), vbTab)
                                        If fields(3) = "" Or fields(5) = "" Then
                                            Continue For
                                        End If
                                        For idx2 As Integer = start To winFolders.Length - 1
                                            start = idx2 + 1
                                            Dim fields2() As String = Split(winFolders(idx2), vbTab)
                                            ' 変更データのサイズ及び更新時刻変更部を置き換え
                                            If fields2(0) = fields(1) Then
                                                winFolders(idx2) = fields(1) & vbTab & fields(3) & vbTab & fields(5)
                                                Exit For
                                            End If
                                        Next
                                    Next
                                End If
                                ' Dat\??? にファイル書き込み
                                WriteFolderList(clsEnv.Fields.ChkFoldDAT(idx), winFolders)
                            End If
                        Catch ex As Exception
                            ' ユーザーがリトライを押下（Cancelの隠し機能）
                            If ex.Message = "MyRetry..." = False Then
                                ' An exception whose message is exactly "MyRetry..." is not
                                ' logged. Any other one is logged without a dialog, since the
                                ' timer runs unattended. In both cases retryFlag shortens the next
                                ' interval.
                                Call SystemError(funcName & "." & proc, ex, False)
                            End If
                            ' 再度、定期処理を開始
                            retryFlag = True
                        Finally
                            ' Only checked entries are closed, because unchecked entries skip the
                            ' loop body before a lister is chosen for them.
                            If clsEnv.Fields.ChkFoldCHK(idx) = True AndAlso Not objFolderList Is Nothing Then
                                objFolderList.Close()
                            End If
                        End Try
                    Next
                End If

                ' A full garbage collection runs once per tick, after all folders are done, while
                ' the lock is still held.
                GC.Collect()
            End SyncLock

        Catch ex As Exception
            Call SystemError(funcName & "." & proc, ex, False)
        Finally
            ' The settings menu is given back whatever happened in the tick. The timer is re-armed
            ' only when the form is not closing and the user has not pressed Stop.
            mnuSettingFolder.Enabled = True
            mnuSettingFolder.ToolTipText = ""
            If EndFlag = False And blnCheckStop = False Then
                ' The next interval is MainLoopTimer. After an error it is the smaller of
                ' MainLoopTimer and 60000.
                If retryFlag = False Or clsEnv.Fields.MainLoopTimer < 60000 Then
                    tmrMain.Interval = clsEnv.Fields.MainLoopTimer
                Else
                    tmrMain.Interval = 60000
                End If
                tmrMain.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per listing entry to Dat\&lt;dname&gt;\FListName, replacing the file, and
    ''' creates the folder when needed. It then replaces the cached copy in ColFolderList, so the
    ''' next tick compares against the listing just saved. The Remove fails when there is no entry
    ''' yet, and that failure is ignored.
    ''' </summary>
    Private Sub WriteFolderList(ByVal dname As String, ByVal flist() As String)
        Dim cw As System.IO.StreamWriter = Nothing
        Try
            If System.IO.Directory.Exists(DatPath & "\" & dname) = False Then
                ' フォルダーがなければ作成する
                System.IO.Directory.CreateDirectory(DatPath & "\" & dname)
            End If

            cw = New System.IO.StreamWriter(DatPath & "\" & dname & "\" & clsEnv.FListName, False)
            For idx As Integer = 0 To flist.Length - 1
                cw.WriteLine(flist(idx))
            Next
        Catch ex As Exception
            Throw ex
        Finally
            If cw Is Nothing = False Then
                cw.Close()
            End If
        End Try
        Try
            Try
                clsEnv.ColFolderList.Remove(dname)
            Catch ex As Exception
            End Try
            clsEnv.ColFolderList.Add(flist, dname)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads every line of Dat\&lt;dname&gt;\FListName into an array grown one line at a time. An
    ''' empty file gives an empty array rather than Nothing, and that still counts as a saved
    ''' listing. A missing file raises an exception to the caller, which Load ignores.
    ''' </summary>
    Private Function ReadFolderList(ByVal dname As String) As String()
        Dim flist() As String = Nothing
        Dim cr As System.IO.StreamReader = Nothing
        Try
            cr = New System.IO.StreamReader(DatPath & "\" & dname & "\" & clsEnv.FListName)
            flist = {}
            While cr.Peek() >= 0
                ReDim Preserve flist(UBound(flist) + 1)
                flist(UBound(flist)) = cr.ReadLine()
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If cr Is Nothing = False Then
                cr.Close()
            End If
        End Try
        Return flist
    End Function

    ''' <summary>
    ''' Prefixes fpath with Dat\&lt;dname&gt;\TmpL\ and hands the full path back through the ByRef
    ''' parameter, which the caller puts into the command line. It writes one Shift-JIS line per
    ''' element and creates the folder if needed. An empty array gives an empty file, because UBound
    ''' is -1.
    ''' </summary>
    Private Sub WriteUpdList(ByVal dname As String, ByRef fpath As String, ByVal flist() As String)
        Dim cw As System.IO.StreamWriter = Nothing
        Try
            fpath = clsMain.AppPath & "Dat\" & dname & "\TmpL\" & fpath
            Dim dpath As String = System.IO.Path.GetDirectoryName(fpath)
            If System.IO.Directory.Exists(dpath) = False Then
                ' フォルダーがなければ作成する
                System.IO.Directory.CreateDirectory(dpath)
            End If

            cw = New System.IO.StreamWriter(fpath, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            For idx As Integer = 0 To UBound(flist)
                cw.WriteLine(flist(idx))
            Next
        Catch ex As Exception
            Throw ex
        Finally
            If cw Is Nothing = False Then
                cw.Close()
            End If
        End Try
    End Sub

#End Region

#Region "次のレベルのプライベート関数（Functions)"

    ' *******************************************************************************
    '    機能：システムエラー関数
    '       ：
    '       ：
    '       ：
    '  返り値：なし
    '       ：
    '  機能説明：
    '    備考：
    ' *******************************************************************************
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' This overload always shows the error dialog as well as logging.
        Call SystemError(funcnm, ex, True)
    End Sub

    ''' <summary>
    ''' The error is always written to the trace log, and a message box follows only when dsp is
    ''' True. Anything thrown while logging or showing the box is swallowed, so the error handler
    ''' does not raise an exception into its caller.
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            Call modLog.WriteTraceLog(funcnm, ex)
            If dsp = True Then
                System.Windows.Forms.MessageBox.Show( _
                    "<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message _
                    , clsMain.ProgTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        Catch ex2 As Exception
        End Try
    End Sub

#End Region

End Class
