Imports System.IO
Imports System.Text

Module modLog

    Public IsFoldUpdLogNew As Boolean = False

    ''' <summary>ログ(TraceLog*.log)を保存する</summary>
    Public Sub WriteTraceLog(ByVal msg As String, Optional ByVal ex As Exception = Nothing)

        Try

            Dim nowdt As DateTime = Now

            Dim strDirLog As String = AppDomain.CurrentDomain.BaseDirectory & "Log"
            If Not Directory.Exists(strDirLog) Then
                Directory.CreateDirectory(strDirLog)
            End If

            Dim strLogFile As String = strDirLog & "\TraceLog" & nowdt.ToString("dd") & ".log"

            'ログ期間明けのファイル削除
            Dim strPreLogFile As String =
                    strDirLog & "\TraceLog" & nowdt.AddDays(1).ToString("dd") & ".log"
            If File.Exists(strPreLogFile) Then
                File.Delete(strPreLogFile)
            End If

            Dim strWriteData As String = nowdt.ToString("yyyy/MM/dd HH:mm:ss") & ControlChars.Tab & msg
            If Not ex Is Nothing Then
                strWriteData &=
                        ControlChars.NewLine & ex.Message & ControlChars.NewLine & ex.StackTrace
            End If

            Dim sw As StreamWriter = Nothing
            Try
                sw = New StreamWriter(strLogFile, True, Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(strWriteData)

            Catch e As Exception
                '書込エラーは無視

            Finally
                If Not sw Is Nothing Then sw.Close()

            End Try

        Catch ex2 As Exception
            '汎用的なエラーのため、何もしない

        End Try

    End Sub

    ''' <summary>更新ログ(FoldUpdLog*.log)を保存する</summary>
    Public Sub WriteFoldUpdLog(ByVal nowdt As DateTime, ByVal fcomp() As String, ByVal uid As String, ByVal psw As String, ByVal psv As String)

        Try

            Dim logdir As String = AppDomain.CurrentDomain.BaseDirectory & "Log"
            If Not Directory.Exists(logdir) Then
                Directory.CreateDirectory(logdir)
            End If

            Dim strLogFile As String = logdir & "\FoldUpdLog" & nowdt.ToString("dd") & ".log"

            'ログ期間明けのファイル削除
            Dim strPreLogFile As String =
                    logdir & "\FoldUpdLog" & nowdt.AddDays(1).ToString("dd") & ".log"
            If File.Exists(strPreLogFile) Then
                File.Delete(strPreLogFile)
            End If

            ' The user and password of an ftp://user:password@host/ path go to their own fields,
            ' and the password is logged encrypted as the settings keep it ("==**//" + cipher).
            Dim fpath As String = fcomp(1)
            Dim i As Integer = fpath.IndexOf("/", ("ftp://").Length)
            If fpath.IndexOf("ftp://") = 0 AndAlso i > 0 Then
                i = fpath.LastIndexOf("@", i)
                If i >= 0 Then
                    Dim login As String = fpath.Substring(("ftp://").Length, i - ("ftp://").Length)
                    fpath = "ftp://" & fpath.Substring(i + 1)
                    i = login.IndexOf(":")
                    If i >= 0 AndAlso uid = "" Then
                        uid = login.Substring(0, i)
                        psw = login.Substring(i + 1)
                    End If
                End If
            End If
            If psw <> "" AndAlso psw.IndexOf(clsEnv.PSW_HEADER) <> 0 Then
                psw = clsEnv.PSW_HEADER & clsCriptDes3.CryptDesStrs(psw, True, "20050530")
            End If

            Dim strWriteData As String = nowdt.ToString("yyyy/MM/dd HH:mm:ss") & ControlChars.Tab
            strWriteData &= fcomp(0) & ControlChars.Tab & fpath & ControlChars.Tab & fcomp(2) _
                            & ControlChars.Tab & fcomp(3) & ControlChars.Tab & fcomp(4) & ControlChars.Tab & fcomp(5) _
                            & ControlChars.Tab & uid & ControlChars.Tab & psw & ControlChars.Tab & psv

            Dim sw As StreamWriter = Nothing
            Try
                sw = New StreamWriter(strLogFile, True, Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(strWriteData)

            Catch e As Exception
                '書込エラーは無視

            Finally
                If Not sw Is Nothing Then sw.Close()

            End Try
            IsFoldUpdLogNew = True

        Catch ex As Exception
            '汎用的なエラーのため、何もしない

        End Try

    End Sub

    ''' <summary>更新ログ(FoldUpdLog*.log)から最終年月日の最新ログを読み込む</summary>
    Public Function ReadFoldUpdLog() As String()

        Dim strLines() As String = New String() {}

        Try

            Dim strDirLog As String = AppDomain.CurrentDomain.BaseDirectory & "Log"
            If Not Directory.Exists(strDirLog) Then
                Directory.CreateDirectory(strDirLog)
            End If

            Dim strLogFiles() As String = New String() {}
            Dim dnfo As DirectoryInfo = New DirectoryInfo(strDirLog)
            Dim files() As FileInfo = dnfo.GetFiles()

            For i As Integer = 0 To UBound(files)
                If Path.GetFileNameWithoutExtension(files(i).FullName).IndexOf("FoldUpdLog") = 0 Then
                    Dim flnfo As FileInfo = New FileInfo(files(i).FullName)
                    Dim flDateTime As String = flnfo.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss")
                    ReDim Preserve strLogFiles(strLogFiles.Length)
                    strLogFiles(UBound(strLogFiles)) = flDateTime & ControlChars.Tab & files(i).FullName
                End If
            Next
            Array.Sort(strLogFiles)

            Dim ii As Integer = 0
            If strLogFiles.Length > 30 Then
                ii = strLogFiles.Length - 30
            End If

            For i As Integer = UBound(strLogFiles) To ii Step -1 '後ろからチェック

                Dim strSpLogFiles() As String = Split(strLogFiles(i), ControlChars.Tab)

                Dim sr As StreamReader = Nothing
                Try
                    sr = New StreamReader(strSpLogFiles(1), Encoding.GetEncoding("Shift-JIS"))
                    'ログファイル読込
                    Do While (sr.Peek() >= 0)
                        ReDim Preserve strLines(strLines.Length)
                        strLines(UBound(strLines)) = sr.ReadLine
                    Loop
                Catch ex As Exception
                    '読込めないログファイルは飛ばし、残りを並び替えて返す
                Finally
                    If Not sr Is Nothing Then sr.Close()

                End Try

                If strLines.Length >= clsEnv.Fields.UpdLogList Then
                    'フォルダの更新履歴上限に達した場合
                    Exit For
                End If
            Next

            '並び替え
            Array.Sort(strLines)

            If strLines.Length > clsEnv.Fields.UpdLogList Then
                '超過分を返却しない
                Dim strRtnLines(clsEnv.Fields.UpdLogList - 1) As String
                For i As Integer = UBound(strLines) To UBound(strLines) - (clsEnv.Fields.UpdLogList - 1) Step -1
                    strRtnLines(clsEnv.Fields.UpdLogList - 1 - (UBound(strLines) - i)) = strLines(i)
                Next
                strLines = strRtnLines
            End If

            IsFoldUpdLogNew = False

        Catch ex As Exception
            '汎用的なエラーのため、何もしない

        End Try

        Return strLines

    End Function

End Module
