''' <summary>
''' Entry point of the program: Main logs a start line, runs frmMain until its message loop ends,
''' then logs an end line. Any exception escaping the form reaches SystemError, which logs it and,
''' in the two-argument overload, shows it in a message box titled with ProgTitle.
''' </summary>
Public Class clsMain
    '==============================
    ' 定数定義
    '==============================
    Public Shared ProgTitle As String = "FoldCheckEvt"
    Public Shared AppPath As String = System.AppDomain.CurrentDomain.BaseDirectory

    '=============================================================================
    ''' <summary>
    ''' アプリケーションのメインルーチン
    ''' </summary>
    ''' <remarks>
    ''' システムのメイン処理。
    ''' 影響範囲：プログラム全体
    ''' </remarks>
    '=============================================================================
    Public Shared Sub Main()
        Dim stack As New System.Diagnostics.StackTrace(False)
        Dim classNm As String = stack.GetFrame(0).GetMethod().ReflectedType.FullName
        Dim funcNm As String = stack.GetFrame(0).GetMethod.Name
        Try
            WriteTraceLog(classNm & "." & funcNm & "-----START-----")
            Application.Run(frmMain)
            WriteTraceLog(classNm & "." & funcNm & "-----E N D-----")
        Catch ex As Exception
            SystemError(classNm & "." & funcNm, ex)
        End Try
    End Sub
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' The two-argument form always displays the error after logging it.
        SystemError(funcnm, ex, True)
    End Sub
    ''' <summary>
    ''' Any failure while logging or showing the message is swallowed so error reporting cannot
    ''' itself throw.
    ''' </summary>
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try
            WriteTraceLog(funcnm, ex)
            If dsp Then
                MessageBox.Show("<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex2 As Exception
        End Try
    End Sub

End Class
