''' <summary>
''' Holds two shared helpers: a recursive directory delete that clears read-only attributes before
''' deleting, and MyShell, which splits a command line into an existing program path and its
''' arguments, requotes each argument and starts the process. Neither keeps state between calls.
''' </summary>
Public Class clsUtil

    '-------------------------------------------------------------------------------
    ' フォルダを削除する
    '-------------------------------------------------------------------------------
    Overloads Public Shared Sub DeleteDirectory(ByVal stDirPath As String)
        Dim hDirectoryInfo As System.IO.DirectoryInfo
        ' A path that does not exist is ignored without error.
        If System.IO.Directory.Exists(stDirPath) Then
            hDirectoryInfo = New System.IO.DirectoryInfo(stDirPath)
            DeleteDirectory(hDirectoryInfo)
        End If
    End Sub
    Overloads Public Shared Sub DeleteDirectory(ByVal hDirectoryInfo As System.IO.DirectoryInfo)
        Dim hFileInfo As System.IO.FileInfo
        Dim hChildDirectoryInfo As System.IO.DirectoryInfo
        ' Read-only files are reset to Normal so the recursive Delete at the end is not stopped by
        ' them.
        For Each hFileInfo In hDirectoryInfo.GetFiles()
            If (hFileInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                hFileInfo.Attributes = System.IO.FileAttributes.Normal
            End If
        Next
        ' Recursing first clears the attributes at every level before the top-level Delete runs.
        For Each hChildDirectoryInfo In hDirectoryInfo.GetDirectories()
            DeleteDirectory(hChildDirectoryInfo)
        Next
        If (hDirectoryInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            ' Setting the attributes to Directory alone drops the read-only flag from the folder
            ' itself.
            hDirectoryInfo.Attributes = System.IO.FileAttributes.Directory
        End If
        hDirectoryInfo.Delete(True)
    End Sub

    '=============================================================================
    ''' <summary>
    ''' Exeをシェル実行する
    ''' </summary>
    ''' <param name="exePara">シェルコマンド</param>
    ''' <param name="style">実行ウィンドウスタイル</param>
    ''' <param name="wait">待ち ： OK  false,true</param>
    '=============================================================================
    Public Shared Sub MyShell(ByVal exePara As String, _
                              ByVal style As ProcessWindowStyle, _
                              Optional ByVal wait As Boolean = False)
        Dim hT As System.Diagnostics.Process
        Dim st As System.Diagnostics.ProcessStartInfo
        Dim p2 As Integer
        Dim name As String = exePara
        Dim args As String = ""
        Dim i As Integer
        ' Each space is tried in turn as the split point; the first prefix, with quotes stripped,
        ' that names an existing file becomes the program. For "C:\Program Files\app.exe -x",
        ' "C:\Program" fails and "C:\Program Files\app.exe" wins, leaving "-x". If no prefix
        ' exists, the whole string is the file name with no arguments.
        p2 = exePara.IndexOf(" ")
        Do While p2 >= 0
            name = exePara.Substring(0, p2).Trim.Trim(""""c).Trim("'"c).Trim(""""c)
            args = exePara.Substring(p2 + 1).TrimStart
            If System.IO.File.Exists(name) Then
                Exit Do
            End If
            name = exePara
            args = ""
            p2 = exePara.IndexOf(" ", p2 + 1)
        Loop
        ' Bare words are each wrapped in double quotes, quoted text is copied as is, and runs of
        ' spaces outside quotes collapse to one; for example "-x foo" becomes "\"-x\" \"foo\"". A
        ' quote left open at the end is closed.
        Dim args2 As String = ""
        If args <> "" Then
            Dim isDQ As Boolean = False
            Dim isSP As Boolean = False
            Dim s As String
            For i = 0 To args.Length - 1
                s = args.Substring(i, 1)
                If s = """" Then
                    args2 &= s
                    isDQ = Not isDQ
                Else
                    If isDQ Then
                        args2 &= s
                        If i = args.Length - 1 Then
                            args2 &= """"
                        End If
                    Else
                        If s <> " " Then
                            If i = 0 Or (i - 1 > 0 AndAlso (args.Substring(i - 1, 1) = " " Or _
                                             args.Substring(i - 1, 1) = """")) Then
                                args2 &= """"
                            End If
                            args2 &= s
                            If (i + 1 < args.Length - 1 AndAlso (args.Substring(i + 1, 1) = " " Or _
                                                 args.Substring(i + 1, 1) = """")) Or _
                               (i = args.Length - 1) Then
                                args2 &= """"
                            End If
                        Else
                            If args2.Length > 0 AndAlso args2.Substring(args2.Length - 1, 1) <> " " Then
                                args2 &= s
                            End If
                        End If
                    End If
                End If
            Next
        End If
        args2 = args2.Trim
        st = New ProcessStartInfo()
        st.FileName = name
        st.Arguments = args2
        st.WindowStyle = style
        hT = System.Diagnostics.Process.Start(st)
        If wait Then
            hT.WaitForExit()
        End If
        ' Disposing releases only the Process object, not the started program, which keeps running
        ' when wait is False.
        If Not hT Is Nothing Then hT.Dispose()
        hT = Nothing
        st = Nothing
    End Sub
End Class
