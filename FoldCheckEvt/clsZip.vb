''' <summary>
''' Compresses a source path into a zip file by launching NonZip.exe hidden, with both paths quoted.
''' </summary>
Public Class clsZip
    'Topフォルダごと圧縮
    Public Sub Compress(ByVal zipFile As String, ByVal srcPath As String)
        Try
            clsUtil.MyShell("NonZip.exe " + """" + zipFile + """" + " " + """" + srcPath + """", ProcessWindowStyle.Hidden, True)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
