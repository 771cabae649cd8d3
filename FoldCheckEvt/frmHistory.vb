Imports System.Runtime.InteropServices
Imports System.IO

Public Class frmHistory

#Region " Win32API宣言 "
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As Integer) As Integer
#End Region

#Region " メンバー変数 "
    ''' <summary>
    ''' Time of the last mouse press or wheel turn on dgvList. tmrMain_Tick compares it with Now.
    ''' Because it starts at Now, the first automatic reload can only come at least 60 seconds after
    ''' the form is created.
    ''' </summary>
    Dim LastDtMouseDown As DateTime = Now
#End Region

#Region " 画面イベント処理 "

    '******************************************************************
    'frmHistory.FmLoad
    '処理概要  :frmHistory Loadイベント処理
    'パラメータ: Sender,e
    '戻り値    :none
    '備考      :
    '******************************************************************
    Private Sub frmHistory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'お約束エラートラップ
        Dim className As String, funcName As String
        ' Frame 0 of a stack trace taken here is this method itself, so className and funcName
        ' form the "Class.Method" label that the Catch block passes to SystemError. Every handler
        ' below repeats this pattern.
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'フォームサイズデータ取得
            With New clsFormInfo
                Dim frmTop As Integer
                Dim frmLeft As Integer
                Dim frmHeight As Integer
                Dim frmWidth As Integer
                Dim WinState As FormWindowState
                ' Restores the position, size and window state that SaveFromSize stored under this
                ' form's Name when the form last closed. ReadFromSize fills the five local
                ' variables, which are then copied onto the form.
                .ReadFromSize(Me.Name, frmLeft, frmTop, frmWidth, frmHeight, WinState)
                Me.Left = frmLeft
                Me.Top = frmTop
                Me.Width = frmWidth
                Me.Height = frmHeight
                Me.WindowState = WinState
            End With

            'カラム幅設定
            dgvList.ReadColWidths()

            ' The column widths are restored before the first fill. Calling the reload handler
            ' directly with Nothing arguments fills the grid when the form opens. It does this the
            ' same way as the Reload button.
            btnReLoad_Click(Nothing, Nothing)

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try
    End Sub

    '******************************************************************
    'frmHistory.frmHistory_FormClosed
    '処理概要  :frmHistory Closedイベント処理
    'パラメータ: Sender,e
    '戻り値    :none
    '備考      :
    '******************************************************************
    Private Sub frmHistory_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'カラム幅設定  
            dgvList.SaveColWidths()

            'フォームサイズデータ設定
            With New clsFormInfo
                ' Mirrors the load step: the column widths are saved first, then the current
                ' bounds and WindowState are stored under Me.Name. frmHistory_Load reads them back
                ' the next time the form opens.
                .SaveFromSize(Me.Name, Me.Left, Me.Top, Me.Width, Me.Height, Me.WindowState)
            End With

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try

    End Sub

    '******************************************************************
    'frmHistory.btnSelect_Click
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'btnSelectクリック
    '******************************************************************
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'ヒストリーがあれば
            If dgvList.Rows.Count > 0 _
            Then
                ' Selects every cell, so btnCopy_Click and btnExec_Click then act on every history
                ' row.
                dgvList.SelectAll()
            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try

    End Sub

    '******************************************************************
    'frmHistory.btnCopy_Click
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'btnCopyクリック
    '******************************************************************
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'ヒストリーがあれば
            If dgvList.Rows.Count > 0 _
            Then
                ' GetClipboardContent builds the clipboard data from the selected cells only. Run
                ' btnSelect_Click first to copy the whole history.
                Clipboard.SetDataObject(dgvList.GetClipboardContent)
            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try

    End Sub

    '******************************************************************
    'frmHistory.btnExec_Click
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'btnExecクリック
    '******************************************************************
    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try
            'ヒストリーがあれば
            If dgvList.Rows.Count > 0 _
            Then
                ' Button2 ("No") is the default, so pressing Enter cancels. Leaving through Exit
                ' Sub still runs the Finally block, which resets the cursor.
                If MessageBox.Show("選択したファイルを開きます(実行します)が、宜しいですか?             " + vbCrLf + _
                                   "Open(Execute) selected file. Are you OK?              ", _
                                    clsMain.ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' Processes pending window messages, such as repainting the area the dialog
                ' covered, before the loop below holds the UI thread.
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor
                ' Row index of the last cell handled. A cell in the same row as the one just
                ' before it is skipped, so a row whose cells come one after another is opened only
                ' once.
                Dim rowidx As Integer = -1
                Dim msg_b1 As String = ""
                Dim msg_b2 As String = ""
                Dim cnt_b2 As Integer = 0
                Dim cells As DataGridViewSelectedCellCollection = dgvList.SelectedCells
                ' Walks the selected cells from the last index down to 0. For each cell at index
                ' ii, the inner loop looks at the cells after it (jj > ii). Those cells were
                ' already visited by this backward walk.
                For ii As Integer = cells.Count - 1 To 0 Step -1
                    If rowidx <> cells.Item(ii).RowIndex Then
                        rowidx = cells.Item(ii).RowIndex

                        Dim filename As String = CType(dgvList.Rows(cells.Item(ii).RowIndex).Cells.Item(2).Value, String)

                        'その行がすでに存在したら追加しない(同じタイミングでの更新履歴が複数ある場合は1個にする)
                        Dim rowidx2 As Integer = -1
                        ' If any later selected cell belongs to a row with the same path, this
                        ' path is cleared and skipped. Example: if three selected rows all name
                        ' C:\a.txt, only the row met first in the backward walk opens it. Several
                        ' history entries for one file therefore start the file only once.
                        For jj As Integer = ii + 1 To cells.Count - 1
                            If rowidx2 <> cells.Item(jj).RowIndex Then
                                rowidx2 = cells.Item(jj).RowIndex
                                If filename = dgvList.Rows(cells.Item(jj).RowIndex).Cells.Item(2).Value Then
                                    filename = ""
                                    Exit For
                                End If
                            End If
                        Next

                        ' An empty path, whether blank in the grid or cleared by the duplicate
                        ' check above, is neither opened nor reported as missing.
                        If filename <> "" Then

                            If filename.IndexOf("ftp://") = 0 Then
                                Dim user As String = CType(dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(7).Value, String)
                                Dim pwd As String = CType(dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(8).Value, String)
                                ' Columns 7 and 8 hold the FTP user and password. A password that
                                ' starts with clsEnv.PSW_HEADER has the header removed. The rest
                                ' is passed through clsCriptDes3.CryptDesStrs with False and a
                                ' fixed literal before use. Any other value is used exactly as
                                ' stored.
                                If pwd.IndexOf(clsEnv.PSW_HEADER) = 0 AndAlso pwd.Length >= clsEnv.PSW_HEADER.Length Then
                                    pwd = pwd.Substring(clsEnv.PSW_HEADER.Length)
                                    pwd = clsCriptDes3.CryptDesStrs(pwd, False, "20050530")
                                End If

                                ' Column 9 turns on passive mode only when its text is "true" in
                                ' any letter case. An empty cell, a missing cell or any other text
                                ' leaves it False.
                                Dim isPassiveFtp As Boolean = False
                                If Not dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value Is Nothing _
                                AndAlso dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value <> "" _
                                Then
                                    If dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value.ToString.ToLower = "true" Then
                                        isPassiveFtp = True
                                    Else
                                        isPassiveFtp = False
                                    End If
                                End If

                                ' clsFtpFolderList.GetFile returns a local file path. The file is
                                ' started only if that path exists afterwards. Otherwise the FTP
                                ' path is added to the list of missing files.
                                Dim tmp_filename As String = clsFtpFolderList.GetFile(filename, user, pwd, isPassiveFtp)
                                If IO.File.Exists(tmp_filename) Then
                                    System.Diagnostics.Process.Start(tmp_filename)
                                Else
                                    ' Counts missing files for the message. The first nine names
                                    ' each get their own line. The tenth adds "...", and later
                                    ' ones are counted but not listed. Example: with 12 missing
                                    ' files, the message shows 9 names followed by "...".
                                    cnt_b2 += 1
                                    If cnt_b2 = 10 Then
                                        msg_b2 += "..."
                                    ElseIf cnt_b2 < 10 Then
                                        msg_b2 += filename + "    " + vbCrLf
                                    End If
                                End If
                            Else
                                ' Local paths are started through the shell with Process.Start, so
                                ' the program associated with the file type opens them.
                                If IO.File.Exists(filename) Then
                                    System.Diagnostics.Process.Start(filename)
                                Else
                                    cnt_b2 += 1
                                    If cnt_b2 = 10 Then
                                        msg_b2 += "..."
                                    ElseIf cnt_b2 < 10 Then
                                        msg_b2 += filename + "    " + vbCrLf
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                If msg_b1 <> "" Then
                    msg_b1 = "FTPファイルはオープン出来ません             " + vbCrLf + "Cannot open. FTP file." + vbCrLf + vbCrLf + msg_b1
                    MessageBox.Show(msg_b1, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' A single warning after the loop lists the missing files, instead of one dialog
                ' for each file.
                If msg_b2 <> "" Then
                    msg_b2 = "存在しないファイルはオープン出来ません             " + vbCrLf + "Cannot open. File do not exist." + vbCrLf + vbCrLf + msg_b2
                    MessageBox.Show(msg_b2, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        Finally
            ' Restores the normal cursor on every exit path, including the "No" answer and the
            ' error path.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '******************************************************************
    'frmHistory.btnText_Click
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'btnTextクリック
    '******************************************************************
    Private Sub btnText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnText.Click

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try
            'ヒストリーがあれば
            If dgvList.Rows.Count > 0 _
            Then
                ' Works like btnExec_Click: the same confirmation, duplicate check, FTP fetch and
                ' missing-file list. The difference is that each file is passed to the program
                ' registered for ".txt" instead of being started directly.
                If MessageBox.Show("選択したファイルをテキストエディタで開きますが、宜しいですか?             " + vbCrLf + _
                                   "Open selected file by text editor. Are you OK?              ", _
                                    clsMain.ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor
                Dim rowidx As Integer = -1
                Dim msg_b1 As String = ""
                Dim msg_b2 As String = ""
                Dim cnt_b2 As Integer = 0
                Dim cells As DataGridViewSelectedCellCollection = dgvList.SelectedCells
                For ii As Integer = cells.Count - 1 To 0 Step -1
                    If rowidx <> cells.Item(ii).RowIndex Then
                        rowidx = cells.Item(ii).RowIndex

                        Dim filename As String = CType(dgvList.Rows(cells.Item(ii).RowIndex).Cells.Item(2).Value, String)

                        'その行がすでに存在したら追加しない(同じタイミングでの更新履歴が複数ある場合は1個にする)
                        Dim rowidx2 As Integer = -1
                        For jj As Integer = ii + 1 To cells.Count - 1
                            If rowidx2 <> cells.Item(jj).RowIndex Then
                                rowidx2 = cells.Item(jj).RowIndex
                                If filename = dgvList.Rows(cells.Item(jj).RowIndex).Cells.Item(2).Value Then
                                    filename = ""
                                    Exit For
                                End If
                            End If
                        Next

                        If filename <> "" Then

                            If filename.IndexOf("ftp://") = 0 Then
                                Dim user As String = CType(dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(7).Value, String)
                                Dim pwd As String = CType(dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(8).Value, String)
                                If pwd.IndexOf(clsEnv.PSW_HEADER) = 0 AndAlso pwd.Length >= clsEnv.PSW_HEADER.Length Then
                                    pwd = pwd.Substring(clsEnv.PSW_HEADER.Length)
                                    pwd = clsCriptDes3.CryptDesStrs(pwd, False, "20050530")
                                End If

                                Dim isPassiveFtp As Boolean = False
                                If Not dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value Is Nothing _
                                AndAlso dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value <> "" _
                                Then
                                    If dgvList.Rows.Item(cells.Item(ii).RowIndex).Cells.Item(9).Value.ToString.ToLower = "true" Then
                                        isPassiveFtp = True
                                    Else
                                        isPassiveFtp = False
                                    End If
                                End If

                                Dim tmp_filename As String = clsFtpFolderList.GetFile(filename, user, pwd, isPassiveFtp)
                                If IO.File.Exists(tmp_filename) Then
                                    ' GetExtApPath returns Nothing when nothing is registered. In
                                    ' Visual Basic, Nothing compares equal to "", so in that case
                                    ' nothing starts and no message is shown.
                                    Dim ext_ap2 As String = GetExtApPath(".txt")
                                    If ext_ap2 <> "" Then
                                        'ダブルクォーテソ付で置換してみて、なかったらダブルクォーテション無しで置換
                                        ext_ap2 = ext_ap2.Replace("""%1""", """" + tmp_filename + """")
                                        ' The quoted placeholder is replaced first, so the path
                                        ' ends up in quotes exactly once. Example: notepad.exe
                                        ' "%1" and notepad.exe %1 both become notepad.exe "C:\a
                                        ' b.txt". A template with no %1 runs unchanged, without
                                        ' the file name.
                                        ext_ap2 = ext_ap2.Replace("%1", """" + tmp_filename + """")
                                        ' Runs the finished command line through clsUtil.MyShell
                                        ' with a normal window.
                                        clsUtil.MyShell(ext_ap2, ProcessWindowStyle.Normal, False)
                                    End If
                                Else
                                    cnt_b2 += 1
                                    If cnt_b2 = 10 Then
                                        msg_b2 += "..."
                                    ElseIf cnt_b2 < 10 Then
                                        msg_b2 += filename + "    " + vbCrLf
                                    End If
                                End If
                            Else
                                If IO.File.Exists(filename) Then
                                    ' Same editor lookup and placeholder replacement as for the
                                    ' FTP case, but using the local path itself.
                                    Dim ext_ap2 As String = GetExtApPath(".txt")
                                    If ext_ap2 <> "" Then
                                        ext_ap2 = ext_ap2.Replace("""%1""", """" + filename + """")
                                        ext_ap2 = ext_ap2.Replace("%1", """" + filename + """")
                                        clsUtil.MyShell(ext_ap2, ProcessWindowStyle.Normal, False)
                                    End If
                                Else
                                    cnt_b2 += 1
                                    If cnt_b2 = 10 Then
                                        msg_b2 += "..."
                                    ElseIf cnt_b2 < 10 Then
                                        msg_b2 += filename + "    " + vbCrLf
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                If msg_b1 <> "" Then
                    msg_b1 = "FTPファイルはオープン出来ません             " + vbCrLf + "Cannot open. FTP file." + vbCrLf + vbCrLf + msg_b1
                    MessageBox.Show(msg_b1, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                If msg_b2 <> "" Then
                    msg_b2 = "存在しないファイルはオープン出来ません             " + vbCrLf + "Cannot open. File do not exist." + vbCrLf + vbCrLf + msg_b2
                    MessageBox.Show(msg_b2, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If


            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '******************************************************************
    'frmHistory.GetExtApPath
    '処理概要  :拡張子に関連付けされたアプリケーションを取得する
    'パラメータ: ext - [in ]拡張子
    '戻り値    :関連付けされているアプリケーション
    '備考      :
    '******************************************************************
    Private Function GetExtApPath(ByVal ext As String) As String

        ' Adds a leading dot if it is missing, so "txt" and ".txt" give the same key. ext must be
        ' at least one character long, because Substring(0, 1) runs outside the Try block.
        If ext.Substring(0, 1) <> "." Then
            ext = "." + ext
        End If

        ' The result stays Nothing unless a command line is found on one of the two paths below.
        GetExtApPath = Nothing
        Try
            Dim ap_path As String = ""
            '上記の関連付けを確認する
            Dim regkey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                    String.Format("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\{0}", _
                                    ext))
            ' First choice: the "Application" value that the user's own Explorer setting stores
            ' for this extension, under HKEY_CURRENT_USER.
            If Not regkey Is Nothing Then
                'アプリケーションのパスを取得
                ap_path = CType(regkey.GetValue("Application"), String)
                regkey.Close()
            End If

            ' Second choice: the OpenWithList for the extension. A missing key throws, which jumps
            ' to the class-based lookup in the Catch block.
            If ap_path = "" Then

                '次に、OpenWithListの番号1のアプリケーションを調べる
                regkey = _
                    Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                        String.Format( _
                            "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\{0}\OpenWithList", _
                            ext))
                If Not regkey Is Nothing Then
                    '実行可能ファイルの置かれているフォルダを取得
                    Dim mrulist As String = CType(regkey.GetValue("MRUList"), String)
                    ' The first character of MRUList names the value that holds the most recently
                    ' used program. A missing MRUList closes the key, then throws and falls through
                    ' to the class lookup below.
                    If mrulist = "" Then regkey.Close()
                    ' Example: if MRUList is "ba", the value named "b" holds the most recently
                    ' used program name.
                    ap_path = CType(regkey.GetValue(mrulist.Substring(0, 1)), String)
                    regkey.Close()
                Else
                    Throw New Exception
                End If
            End If

            ' A program name found by either user-level lookup is turned into its open command
            ' under HKEY_CLASSES_ROOT\Applications. If that key is missing, the code throws and
            ' falls back to the class lookup.
            If ap_path <> "" Then
                regkey = _
                    Microsoft.Win32.Registry.ClassesRoot.OpenSubKey( _
                        String.Format("Applications\{0}\shell\open\command", _
                        ap_path))
                If Not regkey Is Nothing Then
                    ' The default value of the shell\open\command key is the full command line
                    ' with its %1 placeholder, which btnText_Click fills in.
                    GetExtApPath = CType(regkey.GetValue(""), String)
                    regkey.Close()
                Else
                    Throw New Exception
                End If
            End If
        Catch ex As Exception
            ' Fallback: the default value of HKEY_CLASSES_ROOT\<ext> gives the file type name, and
            ' that type's shell\open\command gives the command line. Errors here are ignored, and
            ' the function returns whatever was set so far, possibly Nothing.
            Try
                Dim regkey As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext)
                If Not regkey Is Nothing Then
                    'レジストリキーの既定値から、ファイルタイプ名を取得する
                    Dim fileType As String = CType(regkey.GetValue(""), String)
                    regkey.Close()
                    'ファイルタイプ名から、実行可能ファイルのパスを取得する
                    regkey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey( _
                        String.Format("{0}\shell\open\command", fileType))
                    If Not regkey Is Nothing Then
                        GetExtApPath = CType(regkey.GetValue(""), String)
                        regkey.Close()
                    End If

                End If
            Catch ex2 As Exception
            End Try
        End Try

    End Function

    '******************************************************************
    'frmHistory.dgvList_CellDoubleClick
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'dgvListダブルクリック
    '******************************************************************
    Private Sub dgvList_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellDoubleClick

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'ヘッダー行は対象外
            If e.RowIndex < 0 Then
                ' A double-click on the column header row has RowIndex -1 and is ignored.
                Exit Sub
            End If

            ' The path is read from the row that was double-clicked. btnExec_Click, called below,
            ' opens every selected row after its own confirmation, and the double-click normally
            ' selects this row.
            Dim filename As String = CType(dgvList.Rows.Item(e.RowIndex).Cells.Item(2).Value, String)
            ' The existence of an FTP path cannot be checked locally, so FTP paths always go to
            ' btnExec_Click, which fetches the file and reports it if the fetch fails.
            If filename.IndexOf("ftp://") = 0 Then
                btnExec_Click(Nothing, Nothing)
                Exit Sub
            End If

            'ファイル存在チェック
            If IO.File.Exists(filename) _
            Then
                ' For a local path, the existence check comes first, so a missing file gets its
                ' own message here without the confirmation dialog.
                btnExec_Click(Nothing, Nothing)
            Else
                'ヒストリーの参照
                Dim msg As String = "存在しないファイルはオープン出来ません             " + vbCrLf + "Cannot open. File do not exist." + vbCrLf + vbCrLf + filename + "    "
                MessageBox.Show(msg, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try

    End Sub

    '******************************************************************
    'frmHistory.btnReLoad_Click
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'btnReLoadクリック
    '******************************************************************
    Private Sub btnReLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReLoad.Click

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try

            'ヒストリー読込
            Dim his() As String = ReadFoldUpdLog()

            'ヒストリークリア
            dgvList.Rows.Clear()

            'ヒストリーがあれば
            If his.Length > 0 _
            Then

                '行数設定
                dgvList.Rows.Add(his.Length)

                'データグリッドへの値設定
                For ii As Integer = 0 To his.Length - 1
                    ' Nine tabs are added before splitting, so cols always has at least ten
                    ' elements and indexes 0 to 9 never go out of range. Example:
                    ' "t1<TAB>ADD<TAB>C:\a.txt" becomes 12 fields, and cols(3) through cols(9) are
                    ' empty.
                    Dim cols() As String = Split(his(ii) + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab + vbTab, vbTab)
                    dgvList.Rows(ii).Cells("clmCheckDate").Value = cols(0)
                    dgvList.Rows(ii).Cells("clmMode").Value = cols(1)
                    dgvList.Rows(ii).Cells("clmFile").Value = cols(2)
                    dgvList.Rows(ii).Cells("clmOldDate").Value = cols(3)
                    ' The log field order is check time, mode, file, old date, new date, old size,
                    ' new size, user, password, passive. Fields 4 and 5 are therefore crossed over
                    ' when they are written to the old-size and new-date columns.
                    dgvList.Rows(ii).Cells("clmOldSize").Value = cols(5)
                    dgvList.Rows(ii).Cells("clmNewDate").Value = cols(4)
                    dgvList.Rows(ii).Cells("clmNewSize").Value = cols(6)
                    dgvList.Rows(ii).Cells("clmUid").Value = cols(7)
                    dgvList.Rows(ii).Cells("clmPsw").Value = cols(8)
                    dgvList.Rows(ii).Cells("clmPsv").Value = cols(9)
                    ' The Mode cell is pink for clsEnv.ADU_ADD entries and grey for clsEnv.ADU_DEL
                    ' entries. Any other mode keeps the default colour.
                    If cols(1) = clsEnv.ADU_ADD Then
                        dgvList.Rows(ii).Cells("clmMode").Style.BackColor = Color.LightPink
                    ElseIf cols(1) = clsEnv.ADU_DEL Then
                        dgvList.Rows(ii).Cells("clmMode").Style.BackColor = Color.LightGray
                    End If


                Next

                '交互に背景色を変える
                Dim backcolor() As Color = {Color.LightSkyBlue, Color.Yellow}
                ' cnt chooses the colour for the next run of equal values, and flg is True when
                ' the previous row started no run. The first run gets index 1, which is Yellow.
                ' Later runs switch between the two colours.
                Dim cnt As Integer = 0
                Dim flg As Boolean = True
                For ii As Integer = 1 To dgvList.RowCount - 1
                    ' Example with check times A, A, B, C, C, C: rows 0 and 1 are Yellow, rows 2
                    ' and 3 are White, and rows 3 to 5 then become LightSkyBlue as a new run. Row
                    ' 5 copies row 4. Row 0 is coloured only when it begins a run.
                    If dgvList.Rows(ii - 1).Cells("clmCheckDate").Value = dgvList.Rows(ii).Cells("clmCheckDate").Value Then
                        If flg Then
                            cnt = (cnt + 1) Mod 2
                            dgvList.Rows(ii - 1).Cells("clmCheckDate").Style.BackColor = backcolor(cnt)
                            dgvList.Rows(ii).Cells("clmCheckDate").Style.BackColor = backcolor(cnt)
                        Else
                            dgvList.Rows(ii).Cells("clmCheckDate").Style.BackColor = dgvList.Rows(ii - 1).Cells("clmCheckDate").Style.BackColor
                        End If
                        flg = False
                    Else
                        dgvList.Rows(ii).Cells("clmCheckDate").Style.BackColor = System.Drawing.Color.White
                        flg = True
                    End If
                Next

                ' The same run colouring is applied again to the file column, starting with its
                ' own cnt and flg, so equal file paths next to each other share a colour.
                cnt = 0
                flg = True
                ' After both passes, the last row's first cell is made current. This scrolls the
                ' newest entry into view and, through dgvList_CurrentCellChanged, updates the
                ' position label.
                For ii As Integer = 1 To dgvList.RowCount - 1
                    If dgvList.Rows(ii - 1).Cells("clmFile").Value = dgvList.Rows(ii).Cells("clmFile").Value Then
                        If flg Then
                            cnt = (cnt + 1) Mod 2
                            dgvList.Rows(ii - 1).Cells("clmFile").Style.BackColor = backcolor(cnt)
                            dgvList.Rows(ii).Cells("clmFile").Style.BackColor = backcolor(cnt)
                        Else
                            dgvList.Rows(ii).Cells("clmFile").Style.BackColor = dgvList.Rows(ii - 1).Cells("clmFile").Style.BackColor
                        End If
                        flg = False
                    Else
                        dgvList.Rows(ii).Cells("clmFile").Style.BackColor = System.Drawing.Color.White
                        flg = True
                    End If
                Next

                'reload時は最下行を表示状態
                dgvList.CurrentCell = dgvList.Rows(dgvList.Rows.Count - 1).Cells(0)
            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try

    End Sub

    '******************************************************************
    'frmHistory.dgvList_CurrentCellChanged
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'dgvListカーソルが移動した後に発生するイベント
    '******************************************************************
    Private Sub dgvList_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvList.CurrentCellChanged

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try
            Dim r As DataGridViewRow = dgvList.CurrentRow
            If Not r Is Nothing Then
                ' Shows the 1-based position of the current row and the row count. Example: the
                ' first of 5 rows shows "1 / 5". When there is no current row, for example after
                ' Rows.Clear, the previous text stays.
                lblMessage.Text = CType(r.Index + 1, String) + " / " + CType(dgvList.Rows.Count, String)
            End If

        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try
    End Sub

    '******************************************************************
    'frmHistory.dgvList_MouseDown
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'dgvListマウスダウン
    '******************************************************************
    Private Sub dgvList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvList.MouseDown

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try
            ' A press on the grid counts as activity and delays the timer's automatic reload by 60
            ' seconds. A reload clears all rows and the selection.
            LastDtMouseDown = Now
        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try
    End Sub

    '******************************************************************
    'frmHistory.dgvList_MouseWheel
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    '機能     :
    'dgvListマウスホイール
    '******************************************************************
    Private Sub dgvList_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvList.MouseWheel

        'お約束エラートラップ
        Dim className As String, funcName As String
        Dim st As New System.Diagnostics.StackTrace(False)
        className = st.GetFrame(0).GetMethod().ReflectedType.FullName
        funcName = st.GetFrame(0).GetMethod().Name
        Try
            ' Scrolling with the wheel counts as activity too, so the list does not reload and
            ' jump to the last row while the user scrolls it.
            LastDtMouseDown = Now
        Catch ex As Exception

            'システムエラー
            SystemError(className + "." + funcName, ex)

            Exit Sub
        End Try
    End Sub
#End Region

#Region " Timerイベント処理 "
    '******************************************************************
    'frmHistory.tmrMain_Tick()
    'パラメータ: 
    'sender :イベントソースとされたオブジェクト
    'e      :イベントオブジェクトに関連付けられている
    '        (System.EventsArgs のインスタンス)
    '戻り値   :なし
    'tmrMain_Tickイベント
    '******************************************************************
    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick

        Try
            ' Reloads only when modLog.IsFoldUpdLogNew reports new log data and the grid has had
            ' no mouse press or wheel turn for more than 60 seconds.
            If modLog.IsFoldUpdLogNew AndAlso LastDtMouseDown.AddSeconds(60) < Now Then
                btnReLoad_Click(Nothing, Nothing)
            End If
        Catch ex As Exception

            ' Errors during a timer tick are dropped without logging or a dialog, so a repeated
            ' failure cannot open a message box on every tick.
            Exit Sub
        Finally

        End Try
    End Sub

#End Region

#Region " システムエラーメソッド "
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' Overload used by every handler. It always logs the error and shows it in a dialog.
        SystemError(funcnm, ex, True)
    End Sub

    '******************************************************************
    'frmHistory.SystemError
    '処理概要  :システムエラーログ出力
    'パラメータ:
    'funcnm - [in ]関数名
    'ex     - [in ]Exception
    'dsp    - [in ]画面表示フラグ
    '戻り値    :none
    '備考      :
    '******************************************************************
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            ' Writes the method label and the exception to the trace log before the optional
            ' dialog. Any failure while logging or showing the dialog is swallowed, so this method
            ' never throws back into the Catch block that called it.
            WriteTraceLog(funcnm, ex)
            If dsp Then
                MessageBox.Show("<System Error>" + _
                                vbCrLf + funcnm + "  " + _
                                vbCrLf + vbCrLf + ex.Message, _
                                clsMain.ProgTitle, _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As Exception
        Finally
        End Try
    End Sub
#End Region

End Class
