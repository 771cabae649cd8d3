' Creates a ZIP archive from one file or folder by driving the Windows shell's compressed-folder
' support from the command line, where argument one is the archive path and argument two the
' source. Main first checks that the CompressedFolder COM class can be created. If it cannot, Main
' registers ZIPFLDR.DLL for this run and unregisters it at the end. It then writes an empty
' archive, asks Shell.Application to copy the source into it, and polls the file size until the
' asynchronous copy settles. Failures go through SystemError to WriteTraceLog, and a partial
' archive is deleted.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class clsMain
    ''' <summary>
    ''' Used as the caption of error message boxes.
    ''' </summary>
    Public Shared ProgTitle As String = "NonZip"

    <STAThread()> _
    Public Shared Sub Main()
        ' Frame 0 is Main itself, so sFunc and sFuncNm give the type's full name and "Main" for
        ' the error log.
        Dim sTrace = New StackTrace(False)
        Dim sFunc As String = sTrace.GetFrame(0).GetMethod().ReflectedType.FullName
        Dim sFuncNm As String = sTrace.GetFrame(0).GetMethod().Name


        '現在のレジストリ設定を記録しておく
        Dim bOrgExists As Boolean = False

        Try
            ' Creating and at once releasing the object only tests whether the class is
            ' registered; if creation throws, bOrgExists stays False.
            Dim zipFldr As Object = CreateObject("CompressedFolder")
            If Not zipFldr Is Nothing AndAlso Marshal.IsComObject(zipFldr) Then
                Marshal.ReleaseComObject(zipFldr)
            End If
            zipFldr = Nothing

            bOrgExists = True

        Catch ex As Exception

        End Try

        Try
            Try
                If bOrgExists = False Then
                    ' The final argument makes Shell wait for regsvr32 to finish before the second
                    ' test. If that test still fails, the exception is replaced with a plain
                    ' support message.
                    Shell("regsvr32 /s ZIPFLDR.DLL", AppWinStyle.Hide, True)

                    Dim zipFldr As Object = CreateObject("CompressedFolder")
                    If Not zipFldr Is Nothing AndAlso Marshal.IsComObject(zipFldr) Then
                        Marshal.ReleaseComObject(zipFldr)
                    End If
                    zipFldr = Nothing

                End If
            Catch ex As Exception
                Throw New System.Exception("This PC does not support ZIP compression...")
            End Try

            Dim cmds() As String = System.Environment.GetCommandLineArgs()
            ' Index 0 holds the program path, so two user arguments are needed. With fewer,
            ' nothing is zipped and only the registration step and its undo run.
            If cmds.Length >= 3 Then


                Dim zipFile As String = System.IO.Path.GetFullPath(cmds(1))
                ' Trailing separators are trimmed so that "C:\data\" becomes "C:\data", letting
                ' GetDirectoryName give "C:\" and GetFileName give "data".
                Dim srcPath As String = System.IO.Path.GetFullPath(cmds(2)).TrimEnd("\"c, "/"c)

                Dim sw As StreamWriter = Nothing
                Try

                    'ZIPヘッダを書き込む
                    Dim ZipHdr As String = "PK" & Chr(5) & Chr(6) & New String(vbNullChar, 18)
                    sw = New StreamWriter(zipFile, False, System.Text.Encoding.GetEncoding("SHIFT-JIS"))
                    ' This is the Write(format, arg) overload, and the text has no braces, so the
                    ' 22 characters are written unchanged. Shift-JIS stores each as one byte,
                    ' forming the ZIP end-of-central-directory record of an empty archive.
                    sw.Write(ZipHdr, True)
                    sw.Close()
                    sw = Nothing


                    'Zip書庫にコピーする
                    Dim objShell As Object = Nothing
                    Dim objFolder As Object = Nothing
                    Dim objZip As Object = Nothing
                    Dim cpItem As Object = Nothing
                    Try

                        objShell = CreateObject("Shell.Application")
                        objFolder = objShell.NameSpace(System.IO.Path.GetDirectoryName(srcPath))
                        ' The shell opens the existing empty archive as a folder namespace, which
                        ' is why the header must be written and closed first.
                        objZip = objShell.NameSpace(System.IO.Path.GetFullPath(zipFile))
                        cpItem = objFolder.ParseName(System.IO.Path.GetFileName(srcPath))
                        objZip.CopyHere(cpItem)


                        '非同期的な処理が行われるため進捗を表す値が変化しなくなるまで待ち合わせる
                        Dim i As Integer = 0
                        Dim curLen As Long = 0
                        Dim tmpLen As Long = 0
                        ' The loop exits only after two samples in a row, 100 ms apart, show the
                        ' same size above 22. For example, sizes 22, 22, 4096, 9000, 9000 exit on
                        ' the fifth tick, while a size stuck at 22 runs until the timeout.
                        While (True)
                            System.Threading.Thread.Sleep(100)
                            i += 1

                            Try
                                ' Reading the length can fail while the shell holds the file. Such
                                ' ticks are skipped but still count toward the limit.
                                Dim cpZipFile As FileInfo = New FileInfo(zipFile)
                                tmpLen = cpZipFile.Length

                                'ZIPヘッダの分以上になり、値が変化しなくなったら終了
                                If tmpLen > ZipHdr.Length AndAlso curLen = tmpLen Then
                                    Exit While
                                End If
                                curLen = tmpLen
                            Catch ex As Exception

                            End Try

                            ' 600 ticks of 100 ms is about 60 seconds. Past that the loop gives up
                            ' with an error, so the unfinished ZIP is removed.
                            If i >= (60 * 10) Then
                                Throw New System.Exception("ZIP copy did not finish in 60 seconds...")
                            End If
                        End While


                    Catch ex As Exception
                        Throw ex
                    Finally
                        ' Each COM reference is released here whether or not the copy succeeded,
                        ' in reverse order of acquisition.
                        If Not cpItem Is Nothing AndAlso Marshal.IsComObject(cpItem) Then
                            Marshal.ReleaseComObject(cpItem)
                        End If
                        If Not objZip Is Nothing AndAlso Marshal.IsComObject(objZip) Then
                            Marshal.ReleaseComObject(objZip)
                        End If
                        If Not objFolder Is Nothing AndAlso Marshal.IsComObject(objFolder) Then
                            Marshal.ReleaseComObject(objFolder)
                        End If
                        If Not objShell Is Nothing AndAlso Marshal.IsComObject(objShell) Then
                            Marshal.ReleaseComObject(objShell)
                        End If

                        cpItem = Nothing
                        objZip = Nothing
                        objFolder = Nothing
                        objShell = Nothing

                    End Try


                Catch ex As Exception

                    'ZIPコピーに失敗した場合はZIPファイルを消す
                    Try
                        ' Deletion errors are ignored so that the original exception is what
                        ' reaches the outer handler.
                        File.Delete(zipFile)
                    Catch exIn As Exception
                    End Try

                    Throw ex
                Finally
                    If Not sw Is Nothing Then
                        sw.Close()
                    End If
                End Try

            End If

        Catch ex As Exception
            ' The False flag logs the failure without a message box, so command-line runs are not
            ' blocked.
            SystemError(sFunc & "." & sFuncNm, ex, False)
        End Try

        Try
            If bOrgExists = False Then
                ' Unregistration runs only when this run did the registration, and Shell does not
                ' wait for it to finish.
                Shell("regsvr32 /u /s ZIPFLDR.DLL", AppWinStyle.Hide)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns False for NT 4.0, NT 5.0 and any version 4.x of the Win32Windows family, and True
    ''' otherwise. For example, 5.1 lands in an empty case and keeps True, as does 6.x.
    ''' </summary>
    Private Shared Function IsOSVersionOK() As Boolean
        IsOSVersionOK = True

        Dim osInfo As OperatingSystem = System.Environment.OSVersion

        Select Case osInfo.Platform
            Case PlatformID.Win32NT
                If osInfo.Version.Major = 4 Then
                    IsOSVersionOK = False
                ElseIf osInfo.Version.Major = 5 Then
                    Select Case osInfo.Version.Minor
                        Case 0 'Windows 2000
                            IsOSVersionOK = False
                        Case 1 'Windows XP
                        Case 2 'Windows Server 2003
                        Case Else
                    End Select
                End If

            Case PlatformID.Win32Windows
                If osInfo.Version.Major = 4 Then
                    Select Case osInfo.Version.Minor
                        Case 0 'Windows 95
                            IsOSVersionOK = False
                        Case 10 'Windows 98
                            IsOSVersionOK = False
                        Case 90 'Windows Me
                            IsOSVersionOK = False
                        Case Else
                            IsOSVersionOK = False
                    End Select

                End If
        End Select

    End Function

    ''' <summary>
    ''' Shorthand that always requests the message box.
    ''' </summary>
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        SystemError(funcnm, ex, True)
    End Sub

    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            Dim msg As String = "System Error:" + funcnm
            WriteTraceLog(msg, ex)
            ' The log entry is written regardless; the box appears only when requested and a user
            ' session can see it. Any failure here is swallowed.
            If dsp And Environment.UserInteractive Then

                MessageBox.Show("<System Error>" & vbCrLf + funcnm + "  " & vbCrLf & vbCrLf + ex.Message, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch exIn As Exception
        End Try

    End Sub
    Private Shared Sub WriteTraceLog(ByVal msg As String, Optional ByVal ex As Exception = Nothing)
        Try
            Dim dtNow As DateTime = Now
            Dim logDir As String = System.AppDomain.CurrentDomain.BaseDirectory() & "Log"
            Dim logFile As String
            Directory.CreateDirectory(logDir)
            ' Files are named by day of month, so the directory rotates through at most 31 files,
            ' for example TraceLog07.log on the 7th.
            logFile = logDir & "\TraceLog" & dtNow.ToString("dd") & ".log"

            'ひと回り古いログがあったら消す
            Dim oldLogFile As String = logDir & "\TraceLog" & dtNow.AddDays(1).ToString("dd") & ".log"
            ' Deleting the next day's number clears the file left from about a month earlier
            ' before the rotation reuses it; on the 7th, TraceLog08.log is removed.
            File.Delete(oldLogFile)

            Dim msgTxt As String
            msgTxt = dtNow.ToString("yyyy/MM/dd HH:mm:ss") + vbTab + msg
            If Not ex Is Nothing Then
                msgTxt += vbCrLf + ex.Message + vbCrLf + ex.StackTrace
            End If

            Dim sw As StreamWriter = Nothing
            Try
                ' The file is opened in append mode, so entries from the same day accumulate in
                ' one file. All exceptions in this method are caught, so logging cannot break the
                ' caller.
                sw = New StreamWriter(logFile, True, System.Text.Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(msgTxt)
            Catch exIn As Exception
            Finally
                If Not sw Is Nothing Then
                    sw.Close()
                End If
            End Try
        Catch exOut As Exception
        End Try

    End Sub
End Class
