''' <summary>
''' Saves and restores a form's position, size, window state and an optional string array as XML,
''' one file per entry assembly and form name, in an Env folder beside the application. Both
''' directions go through the Fields object: ReadFromSize replaces it with the deserialized file,
''' and SaveFromSize overwrites it and serializes it. SaveFromSize keeps the previous bounds when
''' the window is not Normal. Calling ReadFromSize first on the same instance therefore lets a
''' maximized or minimized form keep its last restored bounds instead of the defaults. All I/O and
''' XML errors are swallowed without notice.
''' </summary>
Public Class clsFormInfo
    Private Const FLD_SETTINGS As String = "Env"
    Private Const FIL_SETTINGS As String = "FormInfo"

    ''' <summary>
    ''' This is the serialized shape, so XmlSerializer needs it public, with public fields and a
    ''' parameterless constructor; its initial values are what callers get when no file can be read.
    ''' </summary>
    Public Class clsFromSizeF
        Public Left As Integer = 0
        Public Top As Integer = 0
        Public Width As Integer = 1024
        Public Height As Integer = 738
        Public WindowState As System.Windows.Forms.FormWindowState = System.Windows.Forms.FormWindowState.Normal
        Public WindowInfo() As String = Nothing
    End Class
    ''' <summary>
    ''' Holds the last values read or saved, so state carries over between calls on the same
    ''' instance.
    ''' </summary>
    Private Fields As New clsFromSizeF

    Public Sub New()
    End Sub

    Public Sub SaveFromSize(ByVal FormName As String, _
                            ByVal Left As Integer, _
                            ByVal Top As Integer, _
                            ByVal Width As Integer, _
                            ByVal Height As Integer, _
                            ByVal WindowState As System.Windows.Forms.FormWindowState)

        ' Passing Nothing clears any WindowInfo held from an earlier read.
        Call SaveFromSize(FormName, Left, Top, Width, Height, WindowState, Nothing)

    End Sub

    Public Sub SaveFromSize(ByVal FormName As String, _
                            ByVal Left As Integer, _
                            ByVal Top As Integer, _
                            ByVal Width As Integer, _
                            ByVal Height As Integer, _
                            ByVal WindowState As System.Windows.Forms.FormWindowState, _
                            ByVal WindowInfo() As String)

        Dim CurrentPath As String = System.AppDomain.CurrentDomain.BaseDirectory
        ' For an entry assembly named App and a form named Main, this gives
        ' Env\FormInfo_App_Main.xml under the application folder.
        Dim Path As String = CurrentPath & FLD_SETTINGS & "\" & FIL_SETTINGS & "_" & _
                             System.Reflection.Assembly.GetEntryAssembly.GetName().Name & "_" & _
                             FormName & ".xml"
        Try

            ' Creating the folder first lets the first save succeed on a new install.
            If (Not System.IO.Directory.Exists(CurrentPath & FLD_SETTINGS)) Then
                System.IO.Directory.CreateDirectory(CurrentPath & FLD_SETTINGS)
            End If

            ' False means overwrite; the writer is opened outside the inner Try, so a failure to
            ' open jumps to the outer Catch and nothing is written.
            Dim sw As New System.IO.StreamWriter(Path, False, System.Text.Encoding.Default)
            Try

                'ファイルを上書きする
                Fields.WindowInfo = WindowInfo
                Fields.WindowState = WindowState
                ' Bounds are only meaningful for a restored window; for Maximized or Minimized the
                ' incoming values are ignored and Fields keeps the earlier ones.
                If WindowState = System.Windows.Forms.FormWindowState.Normal Then
                    Fields.Left = Left
                    Fields.Top = Top
                    Fields.Width = Width
                    Fields.Height = Height
                End If

                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(clsFromSizeF))
                serializer.Serialize(sw, Fields)

            Catch ex As Exception
            Finally
                'ファイルを閉じる
                sw.Close()
            End Try

        Catch ex As Exception
        End Try
    End Sub

    Public Sub ReadFromSize(ByVal FormName As String, _
                            ByRef Left As Integer, _
                            ByRef Top As Integer, _
                            ByRef Width As Integer, _
                            ByRef Height As Integer, _
                            ByRef WindowState As System.Windows.Forms.FormWindowState)

        ' This array is replaced by the read and never returned to the caller.
        Dim Ary(0) As String : Ary(0) = ""
        Dim WindowInfo() As String = Ary

        Call ReadFromSize(FormName, Left, Top, Width, Height, WindowState, WindowInfo)

    End Sub

    Public Sub ReadFromSize(ByVal FormName As String, _
                            ByRef Left As Integer, _
                            ByRef Top As Integer, _
                            ByRef Width As Integer, _
                            ByRef Height As Integer, _
                            ByRef WindowState As System.Windows.Forms.FormWindowState, _
                            ByRef WindowInfo() As String)

        Dim CurrentPath As String = System.AppDomain.CurrentDomain.BaseDirectory
        ' Must match the path built in SaveFromSize exactly, or the read finds no file.
        Dim Path As String = CurrentPath & FLD_SETTINGS & "\" & FIL_SETTINGS & "_" & _
                             System.Reflection.Assembly.GetEntryAssembly.GetName().Name & "_" & _
                             FormName & ".xml"

        Try

            'ファイルを開く
            Dim sr As New System.IO.StreamReader(Path, System.Text.Encoding.Default)
            ' If the file is missing, the StreamReader constructor throws into the outer Catch and
            ' Fields stays as it was: defaults on a new instance, otherwise values from an earlier
            ' read or save.
            Try
                'XmlSerializerオブジェクトを作成
                'オブジェクトの型を指定する
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(clsFromSizeF))
                'ファイルから読み込んで逆シリアル化する
                Fields = CType(serializer.Deserialize(sr), clsFromSizeF)
            Catch ex As Exception
            Finally
                'ファイルを閉じる
                sr.Close()
            End Try

        Catch ex As Exception
        End Try

        '読み込んだデータを表示
        Left = Fields.Left
        ' The outputs are copied even after a failed read, so callers always receive values.
        Top = Fields.Top
        Width = Fields.Width
        Height = Fields.Height
        WindowState = Fields.WindowState
        WindowInfo = Fields.WindowInfo
        ' Nothing is mapped to a one-element empty-string array so callers can read element 0
        ' without a null check.
        If WindowInfo Is Nothing Then
            Dim Ary(0) As String : Ary(0) = ""
            WindowInfo = Ary
        End If
    End Sub
End Class
