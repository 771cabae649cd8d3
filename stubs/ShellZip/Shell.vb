''' <summary>
''' Stand-in for the Windows Shell objects that NonZip creates by ProgId: Shell.Application with
''' NameSpace, a folder with ParseName and CopyHere, and the CompressedFolder probe. CopyHere into
''' a .zip adds the file, or the folder with its contents under its own name, with
''' System.IO.Compression.
''' </summary>
<System.Runtime.InteropServices.ProgId("Shell.Application")>
Public Class ShellApplication
    Public Function [NameSpace](ByVal path As String) As ShellFolder
        Return New ShellFolder(path)
    End Function
End Class

<System.Runtime.InteropServices.ProgId("CompressedFolder")>
Public Class CompressedFolder
End Class

Public Class ShellFolder
    Private ReadOnly folderPath As String

    Public Sub New(ByVal path As String)
        folderPath = path
    End Sub

    ''' <summary>The item of that name in this folder; Nothing when there is none.</summary>
    Public Function ParseName(ByVal name As String) As ShellItem
        Dim itemPath As String = System.IO.Path.Combine(folderPath, name)
        If System.IO.File.Exists(itemPath) OrElse System.IO.Directory.Exists(itemPath) Then
            Return New ShellItem(itemPath)
        End If
        Return Nothing
    End Function

    Public Sub CopyHere(ByVal item As ShellItem)
        Using zip As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.Open(folderPath, System.IO.Compression.ZipArchiveMode.Update)
            If System.IO.File.Exists(item.Path) Then
                System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(zip, item.Path, System.IO.Path.GetFileName(item.Path))
                Return
            End If
            Dim parent As String = System.IO.Path.GetDirectoryName(item.Path)
            zip.CreateEntry(item.Path.Substring(parent.Length + 1) & "/")
            For Each file As String In System.IO.Directory.GetFiles(item.Path, "*", System.IO.SearchOption.AllDirectories)
                Dim entryName As String = file.Substring(parent.Length + 1).Replace(System.IO.Path.DirectorySeparatorChar, "/"c)
                System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(zip, file, entryName)
            Next
        End Using
    End Sub
End Class

Public Class ShellItem
    Public ReadOnly Path As String

    Public Sub New(ByVal itemPath As String)
        Path = itemPath
    End Sub
End Class
