''' <summary>NonZip.exe, run as clsZip runs it from the program folder.</summary>
Public Class NonZipTests
    Private Shared Function Entries(ByVal zip As String) As String()
        Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(zip)
            ' Sorted by name, so the assertions do not depend on archive order; folders appear as
            ' names ending in a slash.
            Return archive.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray()
        End Using
    End Function

    Public Sub TestZipsFolderFileAndLogsMissingSource()
        Dim src As String = Path.Combine(Path.GetTempPath(), "fce-zip") & "/"
        If Directory.Exists(src) Then Directory.Delete(src, True)
        Directory.CreateDirectory(src & "folder/sub")
        File.WriteAllText(src & "folder/a.txt", "a")
        File.WriteAllText(src & "folder/sub/b.txt", "b")
        Directory.SetCurrentDirectory(Runner.AppPath)
        Dim zip As New clsZip

        ' Zipping a folder keeps the folder name as the top entry, while zipping a file stores
        ' only its name.
        zip.Compress(src & "folder.zip", src & "folder")
        Assert.Equal({"folder/", "folder/a.txt", "folder/sub/b.txt"}, Entries(src & "folder.zip"))
        zip.Compress(src & "a.zip", src & "folder/a.txt")
        Assert.Equal({"a.txt"}, Entries(src & "a.zip"))

        ' Given only a destination and no source, NonZip writes no zip and creates no log folder.
        Process.Start("mono", Runner.AppPath & "NonZip.exe " & src & "one.zip").WaitForExit()
        Assert.False(File.Exists(src & "one.zip"))
        Assert.False(Directory.Exists(Runner.AppPath & "Log"))

        ' A missing source leaves no zip and is logged as a system error in the day's trace log
        ' under the program folder.
        zip.Compress(src & "none.zip", src & "missing")
        Assert.False(File.Exists(src & "none.zip"))
        Assert.Contains("System Error:NonZip.clsMain.Main", File.ReadAllText(Runner.AppPath & "Log\TraceLog" & Now.ToString("dd") & ".log"))
    End Sub
End Class
