''' <summary>
''' Setup step for the .txt association that frmHistory's Text button reads from the registry:
''' "RegisterTxt.exe editor" makes HKCR\.txt name the type "txtfile" and HKCR\txtfile\shell\open\command
''' run the editor (stubs/bin/texteditor) with the file, in Mono's registry.
''' </summary>
Module RegisterTxt
    Sub Main(ByVal args() As String)
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".txt")
            key.SetValue("", "txtfile")
        End Using
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("txtfile\shell\open\command")
            key.SetValue("", args(0) & " ""%1""")
        End Using
    End Sub
End Module
