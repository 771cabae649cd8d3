''' <summary>
''' Shows and replaces the license key kept as the first line of License.dat in the program folder.
''' On load, that line is read into the text box. On OK, a non-empty key is confirmed with the user,
''' written over the file and then checked by clsLicense.LicCheck. The form closes only when that
''' check passes. Both handlers catch any exception and pass their class and method name to
''' SystemError, which logs it and shows it.
''' </summary>
Public Class frmLicense

    ''' <summary>
    ''' License.dat (実行フォルダ) の1行目を表示する
    ''' </summary>
    Private Sub frmLicense_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim className As String
        Dim methodName As String
        ' Frame 0 is this handler itself, so className and methodName name the handler that
        ' SystemError reports.
        Dim stackFrame As New System.Diagnostics.StackTrace(False)
        className = stackFrame.GetFrame(0).GetMethod().ReflectedType.FullName
        methodName = stackFrame.GetFrame(0).GetMethod().Name

        Try
            txtLicense.Text = ""
            If System.IO.File.Exists(clsMain.AppPath & "License.dat") Then
                Using sr As New System.IO.StreamReader(clsMain.AppPath & "License.dat", System.Text.Encoding.GetEncoding("Shift-JIS"))
                    ' Only the first line is shown. For an empty file ReadLine gives Nothing,
                    ' which leaves the box empty.
                    txtLicense.Text = sr.ReadLine()
                End Using
            End If
        Catch ex As Exception
            Call SystemError(className & "." & methodName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' OK押下時：License.dat の1行目に書き込み、ライセンスを確認する
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim className As String
        Dim methodName As String
        Dim stackFrame As New System.Diagnostics.StackTrace(False)
        className = stackFrame.GetFrame(0).GetMethod().ReflectedType.FullName
        methodName = stackFrame.GetFrame(0).GetMethod().Name

        Try
            If txtLicense.Text = "" Then
                MessageBox.Show("ERROR (License Key)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtLicense.Focus()
                Exit Sub
            End If
            ' Button2 makes No the default, so pressing Enter cancels without writing.
            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            Application.DoEvents()

            ' Append False truncates the file, so any lines after the first are dropped. Shift-JIS
            ' matches the encoding used by the Load handler.
            Using sw As New System.IO.StreamWriter(clsMain.AppPath & "License.dat", False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(txtLicense.Text)
            End Using

            ' The check runs after the write, so a rejected key stays in License.dat and the form
            ' stays open for another try.
            If clsLicense.LicCheck() = False Then
                MessageBox.Show("License Error...           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.Close()

        Catch ex As Exception
            Call SystemError(className & "." & methodName, ex)
        End Try

    End Sub

    ''' <summary>
    ''' システムエラー発生時の対応を行う
    ''' メッセージを表示する
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' The empty Catch keeps a failure while logging or showing the message from leaving this
        ' handler.
        Try
            Call modLog.WriteTraceLog(funcnm, ex)
            MessageBox.Show("<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex1 As Exception
        End Try
    End Sub

End Class
