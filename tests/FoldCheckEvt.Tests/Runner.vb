''' <summary>
''' Runs every public Sub named Test* of the public classes here, one by one on this STA thread,
''' and ends with the line "N passed, N failed".
''' </summary>
Public Class Runner
    Public Shared ReadOnly AppPath As String = clsMain.AppPath
    ''' <summary>Texts of the message boxes that Answer closed, in order.</summary>
    Public Shared Dialogs As New List(Of String)
    Private Shared answers As New Queue(Of String)
    Private Shared WithEvents dialogTimer As New Timer With {.Interval = 50}

    <STAThread()>
    Public Shared Function Main(ByVal args() As String) As Integer
        If args.Length = 1 AndAlso args(0) = "--mail-servers" Then
            ' For a try by hand: the tests' SMTP and POP3 servers on 127.0.0.1:2525 and :2110.
            Dim servers() As MailServer = {New MailServer(False, 2525), New MailServer(True, 2110)}
            Console.WriteLine("SMTP 127.0.0.1:2525, POP3 127.0.0.1:2110, user " & MailServer.User & ", password " & MailServer.Password)
            Dim lists() As List(Of String) = {servers(1).Events, servers(0).Events, servers(0).Messages}
            Dim shown(2) As Integer
            Do
                Threading.Thread.Sleep(500)
                For i As Integer = 0 To 2
                    For Each line As String In lists(i).Skip(shown(i)).ToList()
                        Console.WriteLine(line)
                        shown(i) += 1
                    Next
                Next
            Loop
        End If
        Dim passed As Integer = 0, failed As Integer = 0
        dialogTimer.Start()
        For Each t As Type In GetType(Runner).Assembly.GetTypes().Where(Function(x) x.IsPublic AndAlso x IsNot GetType(Runner)).OrderBy(Function(x) x.Name)
            For Each m In t.GetMethods().Where(Function(x) x.Name.StartsWith("Test") AndAlso x.GetParameters().Length = 0).OrderBy(Function(x) x.MetadataToken)
                If args.Length > 0 AndAlso Not (t.Name & "." & m.Name).Contains(args(0)) Then Continue For
                Try
                    Reset()
                    m.Invoke(Activator.CreateInstance(t), Nothing)
                    passed += 1
                    Console.WriteLine("PASS " & t.Name & "." & m.Name)
                Catch ex As Exception
                    failed += 1
                    Console.WriteLine("FAIL " & t.Name & "." & m.Name & ": " & If(ex.InnerException, ex).ToString())
                End Try
            Next
        Next
        Reset()
        ' Finalizers of the disposed tray icons run now, while the display is still open.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed = 0, 0, 1)
    End Function

    ''' <summary>A fresh program folder: no settings, licence, data or logs, and no open forms.</summary>
    Public Shared Sub Reset()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is frmMain Then CType(f, frmMain).nicMain.Visible = False
            f.Dispose()
        Next
        Global.FoldCheckEvt.My.MyProject.Forms.frmMain = Nothing
        For Each d As String In {"Env", "Dat", "Tmp", "Log"}
            If Directory.Exists(AppPath & d) Then Directory.Delete(AppPath & d, True)
        Next
        File.Delete(AppPath & "License.dat")
        clsEnv.Fields = New clsEnv.clsEnvF
        clsEnv.ColFolderList = New Collection
        clsLicense.LicenseOk = False
        Dialogs.Clear()
        answers.Clear()
    End Sub

    ''' <summary>Gives every ChkFold* array of the settings n entries, each with the default values.</summary>
    Public Shared Sub Entries(ByVal n As Integer)
        For Each f In GetType(clsEnv.clsEnvF).GetFields().Where(Function(x) x.Name.StartsWith("ChkFold"))
            Dim one As Array = CType(f.GetValue(New clsEnv.clsEnvF), Array)
            Dim arr As Array = Array.CreateInstance(one.GetType().GetElementType(), n)
            For i As Integer = 0 To n - 1
                arr.SetValue(one.GetValue(0), i)
            Next
            f.SetValue(clsEnv.Fields, arr)
        Next
    End Sub

    ''' <summary>The next message boxes are answered with these buttons ("OK", "Yes", "No").</summary>
    Public Shared Sub Answer(ByVal ParamArray buttons() As String)
        For Each b As String In buttons
            answers.Enqueue(b)
        Next
    End Sub

    Private Shared Sub dialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dialogTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            Dialogs.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)).Trim())
            Dim want As String = If(answers.Count > 0, answers.Dequeue(), "OK")
            Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = want)
            Console.WriteLine("  dialog: " & Dialogs.Last() & " -> " & If(button Is Nothing, "closed", want))
            If button Is Nothing Then f.Close() Else button.PerformClick()
        Next
    End Sub

    ''' <summary>Calls a private handler of the program, as its control or timer would.</summary>
    Public Shared Sub Fire(ByVal target As Object, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {target, If(e, EventArgs.Empty)})
    End Sub
End Class
