''' <summary>
''' Wraps the WinINet FTP functions in one connection object. FtpConnect opens a session handle and
''' an FTP connection handle and keeps both in fields. Each public file and directory method first
''' checks the session handle and then works through the connection handle. Remote paths are encoded
''' into null-terminated byte arrays using the encoding chosen at connect time, and names that come
''' back from the server are decoded the same way. On failure a method saves the error, adds its own
''' name and arguments to the message, and raises it again. SetErrAndRaise builds that message from
''' WinINet's message table and the server's last response. FtpDisconnect closes both handles and
''' sets them to zero, so FtpConnect can be called again afterwards.
''' </summary>
Public Class clsFtp

    ' Descripcio : Classe per el maneig d'un canal de comunicació amb FTP.

#Region " API i constants "

    Private Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal sAgent As String, ByVal lAccessType As Integer, ByVal sProxyName As String, ByVal sProxyBypass As String, ByVal lFlags As Integer) As Integer
    Private Declare Function InternetConnect Lib "wininet.dll" Alias "InternetConnectA" (ByVal hInternetSession As Integer, ByVal sServerName As String, ByVal nServerPort As Integer, ByVal sUsername As String, ByVal sPassword As String, ByVal lService As Integer, ByVal lFlags As Integer, ByVal lContext As Integer) As Integer
    Private Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Integer) As Integer
    Private Declare Function InternetGetLastResponseInfo Lib "wininet.dll" Alias "InternetGetLastResponseInfoA" (ByRef lpdwError As Integer, ByVal lpszBuffer As String, ByRef lpdwBufferLength As Integer) As Integer

    ''' <summary>
    ''' The Ftp* calls take remote paths as Byte arrays instead of String, so the code picks the
    ''' bytes sent to the ANSI entry points itself; callers pass the result of ChgFlNmCodeToFtp,
    ''' which already ends with the zero terminator.
    ''' </summary>
    Private Declare Function FtpSetCurrentDirectory Lib "wininet.dll" Alias "FtpSetCurrentDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory() As Byte) As Integer
    Private Declare Function FtpGetCurrentDirectory Lib "wininet.dll" Alias "FtpGetCurrentDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszCurrentDirectory() As Byte, ByRef lpdwCurrentDirectory As Integer) As Integer

    Private Declare Function FtpCreateDirectory Lib "wininet.dll" Alias "FtpCreateDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory() As Byte) As Integer
    Private Declare Function FtpRemoveDirectory Lib "wininet.dll" Alias "FtpRemoveDirectoryA" (ByVal hFtpSession As Integer, ByVal lpszDirectory() As Byte) As Integer

    ''' <summary>
    ''' The call fills the WIN32_FIND_DATA passed ByRef; FtpLs and FtpDir size its two byte-array
    ''' fields before each search.
    ''' </summary>
    Private Declare Function FtpFindFirstFile Lib "wininet.dll" Alias "FtpFindFirstFileA" (ByVal hFtpSession As Integer, ByVal lpszSearchFile() As Byte, ByRef lpFindFileData As WIN32_FIND_DATA, ByVal dwFlags As Integer, ByVal dwContent As Integer) As Integer
    Private Declare Function InternetFindNextFile Lib "wininet.dll" Alias "InternetFindNextFileA" (ByVal hFind As Integer, ByRef lpvFindData As WIN32_FIND_DATA) As Integer

    ''' <summary>
    ''' The local path stays a String, marshalled as ANSI by the Declare, so only the remote name
    ''' goes through the chosen file-name encoding.
    ''' </summary>
    Private Declare Function FtpGetFile Lib "wininet.dll" Alias "FtpGetFileA" (ByVal hFtpSession As Integer, ByVal lpszRemoteFile() As Byte, ByVal lpszNewFile As String, ByVal fFailIfExists As Boolean, ByVal dwFlagsAndAttributes As Integer, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
    Private Declare Function FtpPutFile Lib "wininet.dll" Alias "FtpPutFileA" (ByVal hFtpSession As Integer, ByVal lpszLocalFile As String, ByVal lpszRemoteFile() As Byte, ByVal dwFlags As Integer, ByVal dwContext As Integer) As Integer
    Private Declare Function FtpRenameFile Lib "wininet.dll" Alias "FtpRenameFileA" (ByVal hFtpSession As Integer, ByVal lpszExisting() As Byte, ByVal lpszNew() As Byte) As Integer
    Private Declare Function FtpDeleteFile Lib "wininet.dll" Alias "FtpDeleteFileA" (ByVal hFtpSession As Integer, ByVal lpszFileName() As Byte) As Integer

    Private Declare Function FileTimeToSystemTime Lib "kernel32" (ByRef lpFiletime As FILETIME, ByRef lpSystemTime As SYSTEMTIME) As Integer

    Private Declare Function LoadLibraryEx Lib "kernel32.dll" Alias "LoadLibraryExA" (ByVal lpFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Function FreeLibrary Lib "kernel32.dll" (ByVal hModule As Integer) As Integer
    Private Declare Function FormatMessage Lib "kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

    ''' <summary>
    ''' FtpLs and FtpDir treat ERROR_NO_MORE_FILES as the end of a listing or an empty one, not as a
    ''' failure; ERROR_INTERNET_EXTENDED_ERROR makes SetErrAndRaise fetch the server's response
    ''' text.
    ''' </summary>
    Private Const ERROR_NO_MORE_FILES As Integer = 18
    Private Const ERROR_INTERNET_EXTENDED_ERROR As Integer = 12003

    Private Const FILE_ATTRIBUTE_READONLY As Integer = &H1
    Private Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Private Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Private Const FILE_ATTRIBUTE_TEMPORARY As Integer = &H100
    Private Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800
    Private Const FILE_ATTRIBUTE_OFFLINE As Integer = &H1000

    Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER = &H100
    Private Const FORMAT_MESSAGE_ARGUMENT_ARRAY = &H2000
    Private Const FORMAT_MESSAGE_FROM_HMODULE = &H800
    Private Const FORMAT_MESSAGE_FROM_STRING = &H400
    Private Const FORMAT_MESSAGE_FROM_SYSTEM = &H1000
    Private Const FORMAT_MESSAGE_IGNORE_INSERTS = &H200
    Private Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Integer = &HFF

    Private Const FTP_TRANSFER_TYPE_BINARY As Integer = &H2
    Private Const FTP_TRANSFER_TYPE_ASCII As Integer = &H1

    ''' <summary>
    ''' FtpLs, FtpDir and FtpGet combine these flags with +; the bits do not overlap, so + gives the
    ''' same value as Or.
    ''' </summary>
    Private Const INTERNET_FLAG_NO_CACHE_WRITE As Integer = &H4000000 'Don't add the returned entity to the cache. 

    Private Const INTERNET_FLAG_RELOAD = &H80000000

    Private Const INTERNET_FLAG_KEEP_CONNECTION As Integer = &H400000 '     Use keep-alive semantics

    Private Const INTERNET_FLAG_MULTIPART As Integer = &H200000 '   Unused
    ''' <summary>
    ''' FtpConnect adds this to the connect flags only when blnPassive is True.
    ''' </summary>
    Private Const INTERNET_FLAG_PASSIVE As Integer = &H8000000 'used for FTP connections, Equivalent to FTP_TRANSFER_TYPE_PASSIVE
    Private Const INTERNET_INVALID_PORT_NUMBER As Integer = 0
    Private Const INTERNET_OPEN_TYPE_DIRECT As Integer = 1
    Private Const INTERNET_OPEN_TYPE_PRECONFIG As Integer = 0

    Private Const INTERNET_OPEN_TYPE_PROXY = 3

    Private Const INTERNET_SERVICE_FTP As Integer = 1
    Private Const INTERNET_SERVICE_GOPHER As Integer = 2
    Private Const INTERNET_SERVICE_HTTP As Integer = 3

    Private Const LOAD_IGNORE_CODE_AUTHZ_LEVEL As Integer = &H10 'Excludes security check against executable modules.
    Private Const LOAD_LIBRARY_AS_DATAFILE As Integer = &H2 ' Loads the file as data and returns a handle that can be used only by FormatMessage.
    Private Const LOAD_LIBRARY_AS_DATAFILE_EXCLUSIVE As Integer = &H40 'Loads the file as data and returns a handle that can be used only FormatMessage.
    Private Const LOAD_LIBRARY_AS_IMAGE_RESOURCE As Integer = &H20 '  Loads the library file as an image resource, and returns an implicit handle.
    Private Const LOAD_WITH_ALTERED_SEARCH_PATH As Integer = &H8 '   Uses an alternate method to find the DLL to load

    ''' <summary>
    ''' Sizes the file-name buffer in WIN32_FIND_DATA and the directory buffer in FtpPwd.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260

    ''' <summary>
    ''' A 64-bit time value split into two 32-bit halves; GetStrDTime turns it into calendar fields
    ''' with FileTimeToSystemTime.
    ''' </summary>
    Private Structure FILETIME
        Public dwLowDateTime As Integer
        Public dwHighDateTime As Integer
    End Structure

    ''' <summary>
    ''' Every field is 16 bits to match the native layout; GetStrDTime reads only year, month, day,
    ''' hour, minute and second.
    ''' </summary>
    Private Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' Marshalled by value to the ANSI find functions, so field order and sizes must match the
    ''' native structure; the two byte arrays become inline buffers of 260 and 14 bytes.
    ''' </summary>
    Private Structure WIN32_FIND_DATA
        Public dwFileAttributes As Integer
        Public ftCreationTime As FILETIME
        Public ftLastAccessTime As FILETIME
        Public ftLastWriteTime As FILETIME
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer

        ''' <summary>
        ''' SizeConst sets the inline length; FtpLs and FtpDir ReDim the managed arrays to the same
        ''' lengths before calling FtpFindFirstFile.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> _
        Public cFileName() As Byte
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14)> _
        Public cAlternate() As Byte
    End Structure

#End Region

    ''' <summary>
    ''' Used as the error source for the "not connected" errors and for errors built from DLL codes.
    ''' </summary>
    Private Const SourceFile As String = "clsFtp"

    'variables per a la gestió d'errades
    Private ErrNumber As Long
    ''' <summary>
    ''' These fields hold an error that ErrorSave captured or SetErrAndRaise built, until ErrorRaise
    ''' raises it; every method shares them, so each error path overwrites the previous values.
    ''' </summary>
    Private ErrSource, ErrDescription, ErrHelpFile As String
    Private ErrHelpContext As Long

    ''' <summary>
    ''' Session handle from InternetOpen, and below it the FTP connection handle; zero means not
    ''' open, and the public methods test the session handle to decide whether a connection exists.
    ''' </summary>
    Private lngInternetOpen As Long 'handle de la conexio
    Private lngInternetConnect As Long

    ''' <summary>
    ''' Set by FtpConnect: "EUC", "JIS" and "UTF8" pick those encodings, and any other value,
    ''' including the default "SJIS" or an unset field, means Shift-JIS.
    ''' </summary>
    Private FlNmCode As String

    ''' <summary>
    ''' Copies the bytes before the first zero of a C-string buffer filled by WinINet, then decodes
    ''' them with the FlNmCode encoding; for example {&amp;H61, &amp;H62, 0, ...} copies two bytes
    ''' and returns "ab".
    ''' </summary>
    Private Function ChgFlNmCodeFromFtp(ByRef filePath() As Byte) As String
        ' Starting with an empty array means a buffer that begins with zero copies nothing and
        ' decodes to "", instead of decoding Nothing.
        Dim w_byFilePath() As Byte = {}
        Dim w_i As Long
        Dim w_strChg As String

        For w_i = 0 To UBound(filePath)
            If filePath(w_i) = 0 Then
                Exit For
            End If
            ' The copy grows by one element per byte: the first byte needs a plain ReDim and later
            ' bytes need ReDim Preserve.
            If w_i = 0 Then
                ReDim w_byFilePath(w_i)
            Else
                ReDim Preserve w_byFilePath(w_i)
            End If
            w_byFilePath(w_i) = filePath(w_i)
        Next

        ' Only the exact values "EUC", "JIS" and "UTF8" select another encoding; every other value
        ' falls through to Shift-JIS.
        If FlNmCode = "EUC" Then
            w_strChg = System.Text.Encoding.GetEncoding("EUC-JP").GetString(w_byFilePath)
        ElseIf FlNmCode = "JIS" Then
            w_strChg = System.Text.Encoding.GetEncoding("ISO-2022-JP").GetString(w_byFilePath)
        ElseIf FlNmCode = "UTF8" Then
            w_strChg = System.Text.Encoding.GetEncoding("UTF-8").GetString(w_byFilePath)
        Else
            w_strChg = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(w_byFilePath)
        End If

        ChgFlNmCodeFromFtp = w_strChg

        ' Cuts the decoded text at any NUL character the decoder produced, so callers get only the
        ' name.
        If w_strChg.IndexOf(New String(Chr(0), 1)) >= 0 Then
            ChgFlNmCodeFromFtp = w_strChg.Substring(0, w_strChg.IndexOf(New String(Chr(0), 1)))
        End If
    End Function

    ''' <summary>
    ''' Encodes a path with the same FlNmCode rules and adds one zero byte, because the wininet
    ''' calls read their path arguments as null-terminated strings; for example "a/b" under UTF8
    ''' becomes {&amp;H61, &amp;H2F, &amp;H62, 0}.
    ''' </summary>
    Private Function ChgFlNmCodeToFtp(ByVal filePath As String) As Byte()

        Dim w_byFilePath() As Byte

        If FlNmCode = "EUC" Then
            w_byFilePath = System.Text.Encoding.GetEncoding("EUC-JP").GetBytes(filePath)
        ElseIf FlNmCode = "JIS" Then
            w_byFilePath = System.Text.Encoding.GetEncoding("ISO-2022-JP").GetBytes(filePath)
        ElseIf FlNmCode = "UTF8" Then
            w_byFilePath = System.Text.Encoding.GetEncoding("UTF-8").GetBytes(filePath)
        Else
            w_byFilePath = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetBytes(filePath)
        End If

        ' For an empty path GetBytes returns an empty array with UBound -1, so this ReDim makes a
        ' one-byte array that holds only the terminator.
        ReDim Preserve w_byFilePath(UBound(w_byFilePath) + 1)
        w_byFilePath(UBound(w_byFilePath)) = 0

        ChgFlNmCodeToFtp = w_byFilePath

    End Function

    ''' <summary>
    ''' Opens the session and the FTP connection. With a proxy, the login becomes "user@server" and
    ''' the connection goes to the proxy host. A ":port" suffix on the host that is finally used
    ''' sets the port. strFlNmCd sets the file-name encoding used by every later call.
    ''' </summary>
    Public Sub FtpConnect(ByVal strServer As String, ByVal strUser As String, ByVal strPswd As String, Optional ByVal strProxy As String = "", Optional ByVal blnPassive As Boolean = False, Optional strFlNmCd As String = "SJIS")

        ' Every error raised here, including the ones SetErrAndRaise raises, lands in L0, which
        ' closes whatever was opened.
        On Error GoTo L0

        Dim lngInternetConnectFlags As Long
        Dim lngPort As Integer
        Dim intPos As Integer = 0

        ' Set before anything can fail, so the encoding choice holds for every later call on this
        ' connection.
        FlNmCode = strFlNmCd

        ' Through a proxy the user name carries the real target host, and strServer becomes the
        ' proxy, so any port parsing below reads the proxy string.
        If strProxy <> "" Then
            lngInternetOpen = InternetOpen("WININET", INTERNET_OPEN_TYPE_PROXY, strProxy, "", 0)
            strUser = strUser & "@" & strServer
            strServer = strProxy
        Else
            lngInternetOpen = InternetOpen("WININET", INTERNET_OPEN_TYPE_DIRECT, "", "", 0)
        End If

        If lngInternetOpen = 0 Then

            SetErrAndRaise(Err.LastDllError)

            Exit Sub

        End If

        '#--Obtenim el port
        intPos = strServer.IndexOf(":")

        ' Splits "host:port"; for "host:2121" Val gives 2121 and the host becomes "host", and a
        ' non-numeric suffix gives port 0.
        If intPos >= 0 Then

            lngPort = Val(strServer.Substring(intPos + 1))
            strServer = strServer.Substring(0, intPos)

        End If

        '#--Calculem el flags
        lngInternetConnectFlags = 0
        ' Flags start at zero; passive mode is the only option this method can add.
        If blnPassive Then lngInternetConnectFlags = lngInternetConnectFlags + INTERNET_FLAG_PASSIVE

        ' When no port was given lngPort stays 0, which WinINet treats as the default port for the
        ' FTP service.
        lngInternetConnect = InternetConnect(lngInternetOpen, strServer, lngPort, strUser, strPswd, INTERNET_SERVICE_FTP, lngInternetConnectFlags, 0)

        If lngInternetConnect = 0 Then

            SetErrAndRaise(Err.LastDllError)

            Exit Sub

        End If

        Exit Sub

' Saves the error first, adds the server name as it stands at that point, closes any handles
' already opened, then raises the error again for the caller.
L0:
        ErrorSave()
        ErrDescription = "FtpConnect Error(" & strServer & ")." & ErrDescription
        FtpDisconnect()
        ErrorRaise()

    End Sub

    ''' <summary>
    ''' Closes the connection handle before the session handle and sets both to zero, so later calls
    ''' report "not connected"; with both already zero nothing is closed, and On Error Resume Next
    ''' keeps cleanup from raising.
    ''' </summary>
    Public Sub FtpDisconnect()

        On Error Resume Next

        If lngInternetConnect <> 0 Then InternetCloseHandle(lngInternetConnect)

        If lngInternetOpen <> 0 Then InternetCloseHandle(lngInternetOpen)

        lngInternetConnect = 0
        lngInternetOpen = 0

    End Sub
    ''' <summary>
    ''' Changes the current remote directory on the open connection.
    ''' </summary>
    Public Sub FtpCd(ByVal strDir As String)

        On Error GoTo L0

        Dim lngRes As Long

        ' The guard error also goes to L0, so the caller gets number 9999 with "FtpCd Error(dir)."
        ' added in front of the message.
        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngRes = FtpSetCurrentDirectory(lngInternetConnect, ChgFlNmCodeToFtp(strDir))

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If

        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpCd Error(" & strDir & ")." & ErrDescription
        ErrorRaise()
    End Sub

    ''' <summary>
    ''' Reads the current remote directory into a MAX_PATH byte buffer and decodes it up to its zero
    ''' terminator; it returns "" only on the path that raises.
    ''' </summary>
    Public Function FtpPwd() As String

        On Error GoTo L0

        Dim strPath() As Byte
        Dim lngSize As Long
        Dim lngRes As Long
        Dim strBuff As String

        FtpPwd = ""

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Function
        End If

        ReDim strPath(MAX_PATH - 1)
        ' The size goes in as the buffer capacity and is passed ByRef, so the call can update it.
        lngSize = MAX_PATH

        strBuff = New String(Chr(0), MAX_PATH)

        lngRes = FtpGetCurrentDirectory(lngInternetConnect, strPath, lngSize)

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Function
        End If

        FtpPwd = ChgFlNmCodeFromFtp(strPath)

        Exit Function

L0:
        ErrorSave()
        ErrDescription = "FtpPwd Error." & ErrDescription
        ErrorRaise()

    End Function

    ''' <summary>
    ''' Creates a remote directory at the encoded path; a server refusal raises through
    ''' SetErrAndRaise with the directory name in the message.
    ''' </summary>
    Public Sub FtpMkdir(ByVal strDir As String)

        On Error GoTo L0

        Dim lngRes As Long

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngRes = FtpCreateDirectory(lngInternetConnect, ChgFlNmCodeToFtp(strDir))

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If

        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpMkdir Error(" & strDir & ")." & ErrDescription
        ErrorRaise()

    End Sub

    ''' <summary>
    ''' Removes a remote directory at the encoded path, reporting failure the same way as FtpMkdir.
    ''' </summary>
    Public Sub FtpRmdir(ByVal strDir As String)

        On Error GoTo L0

        Dim lngRes As Long

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngRes = FtpRemoveDirectory(lngInternetConnect, ChgFlNmCodeToFtp(strDir))

        ' False converts to 0 here, so this is the same zero-result test the other methods use.
        If lngRes = False Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If

        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpRmdir Error(" & strDir & ")." & ErrDescription
        ErrorRaise()

    End Sub

    ''' <summary>
    ''' Lists the entries that match a pattern. Backslashes in names become "/", and directories get
    ''' a trailing "/". The result is an empty array when nothing matches, or when the first
    ''' returned name contains a colon.
    ''' </summary>
    Public Function FtpLs(Optional ByVal strPath As String = "*.*") As String()

        On Error GoTo L0

        Dim lngFindHandle As Long
        Dim lngRes As Long
        Dim wfd As WIN32_FIND_DATA
        Dim strAux As String
        Dim aux() As String = {}

        ' Assigned before the guard so that the early exits return an empty array, not Nothing.
        FtpLs = aux

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Function
        End If

        lngFindHandle = 0

        ' The fixed-length buffers must be allocated before the structure is marshalled into the
        ' call.
        wfd = New WIN32_FIND_DATA
        ReDim wfd.cFileName(MAX_PATH - 1)
        ReDim wfd.cAlternate(13)

        ' RELOAD plus NO_CACHE_WRITE makes the listing come from the server and keeps it out of
        ' the cache.
        lngFindHandle = FtpFindFirstFile(lngInternetConnect, ChgFlNmCodeToFtp(strPath), wfd, INTERNET_FLAG_RELOAD + INTERNET_FLAG_NO_CACHE_WRITE, 0)

        ' A zero handle with ERROR_NO_MORE_FILES means the pattern matched nothing, so the empty
        ' array is returned; any other code raises.
        If lngFindHandle = 0 Then
            If Err.LastDllError <> ERROR_NO_MORE_FILES Then
                SetErrAndRaise(Err.LastDllError)
            End If
            Exit Function
        End If

        strAux = ChgFlNmCodeFromFtp(wfd.cFileName)

        ' The search handle is closed before this early exit, because L0 is not reached here.
        If strAux.IndexOf(":") >= 0 Then
            InternetCloseHandle(lngFindHandle)
            Exit Function
        End If

        ReDim aux(0)
        aux(UBound(aux)) = Replace(strAux, "\", "/")
        ' The attribute is a bit mask, so only the directory bit is tested and other attributes
        ' are ignored.
        If (wfd.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
            aux(UBound(aux)) &= "/"
        End If
        FtpLs = aux

        ' Each InternetFindNextFile overwrites wfd and the array grows by one entry;
        ' ERROR_NO_MORE_FILES ends the loop normally, and any other error raises to L0.
        Do
            lngRes = InternetFindNextFile(lngFindHandle, wfd)
            If lngRes = 0 Then
                If Err.LastDllError <> ERROR_NO_MORE_FILES Then
                    SetErrAndRaise(Err.LastDllError)
                End If
                Exit Do
            End If

            strAux = ChgFlNmCodeFromFtp(wfd.cFileName)

            ReDim Preserve aux(UBound(aux) + 1)
            aux(UBound(aux)) = Replace(strAux, "\", "/")
            If (wfd.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
                aux(UBound(aux)) &= "/"
            End If
            FtpLs = aux
        Loop

        InternetCloseHandle(lngFindHandle)

        Exit Function

L0:
        ErrorSave()
        ErrDescription = "FtpLs Error(" & strPath & ")." & ErrDescription
        ' Closes the search handle if one was opened before the error, then raises the error
        ' again.
        If lngFindHandle <> 0 Then InternetCloseHandle(lngFindHandle)
        ErrorRaise()

    End Function

    ''' <summary>
    ''' Walks the entries the same way as FtpLs, but each one becomes "name&lt;TAB&gt;yyyy/MM/dd
    ''' HH:mm:ss&lt;TAB&gt;size", with the last-write time formatted by GetStrDTime.
    ''' </summary>
    Public Function FtpDir(Optional ByVal strPath As String = "*.*") As String()

        On Error GoTo L0

        Dim lngFindHandle As Long
        Dim lngRes As Long
        Dim wfd As WIN32_FIND_DATA
        Dim strAux As String
        Dim aux() As String = {}

        FtpDir = aux

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Function
        End If

        lngFindHandle = 0

        wfd = New WIN32_FIND_DATA
        ReDim wfd.cFileName(MAX_PATH - 1)
        ReDim wfd.cAlternate(13)

        lngFindHandle = FtpFindFirstFile(lngInternetConnect, ChgFlNmCodeToFtp(strPath), wfd, INTERNET_FLAG_RELOAD + INTERNET_FLAG_NO_CACHE_WRITE, 0)

        If lngFindHandle = 0 Then
            If Err.LastDllError <> ERROR_NO_MORE_FILES Then
                SetErrAndRaise(Err.LastDllError)
            End If
            Exit Function
        End If

        strAux = ChgFlNmCodeFromFtp(wfd.cFileName)

        If strAux.IndexOf(":") >= 0 Then
            InternetCloseHandle(lngFindHandle)
            Exit Function
        End If

        ReDim aux(0)
        aux(UBound(aux)) = Replace(strAux, "\", "/")
        If (wfd.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
            aux(UBound(aux)) &= "/"
        End If
        aux(UBound(aux)) &= vbTab & GetStrDTime(wfd.ftLastWriteTime)
        ' Rebuilds the 64-bit size from its two halves, reading the low half as unsigned; for
        ' example high 1 and low -1 (all bits set) give 4294967296 + 4294967295 = 8589934591.
        aux(UBound(aux)) &= vbTab & (CLng(wfd.nFileSizeHigh) * &H100000000L + (wfd.nFileSizeLow And &HFFFFFFFFL))

        FtpDir = aux

        Do
            lngRes = InternetFindNextFile(lngFindHandle, wfd)
            If lngRes = 0 Then
                If Err.LastDllError <> ERROR_NO_MORE_FILES Then
                    SetErrAndRaise(Err.LastDllError)
                End If
                Exit Do
            End If

            strAux = ChgFlNmCodeFromFtp(wfd.cFileName)

            ReDim Preserve aux(UBound(aux) + 1)
            aux(UBound(aux)) = Replace(strAux, "\", "/")
            If (wfd.dwFileAttributes And FILE_ATTRIBUTE_DIRECTORY) = FILE_ATTRIBUTE_DIRECTORY Then
                aux(UBound(aux)) &= "/"
            End If
            aux(UBound(aux)) &= vbTab & GetStrDTime(wfd.ftLastWriteTime)
            ' Same size formula as the first entry, applied to each later one.
            aux(UBound(aux)) &= vbTab & (CLng(wfd.nFileSizeHigh) * &H100000000L + (wfd.nFileSizeLow And &HFFFFFFFFL))

            FtpDir = aux
        Loop

        InternetCloseHandle(lngFindHandle)

        Exit Function

L0:
        ErrorSave()
        ErrDescription = "FtpDir Error(" & strPath & ")." & ErrDescription
        If lngFindHandle <> 0 Then InternetCloseHandle(lngFindHandle)
        ErrorRaise()

    End Function

    ''' <summary>
    ''' Downloads a remote file to a local path. Passing False for fFailIfExists overwrites an
    ''' existing local file. The transfer is binary unless blnBinari is False, and RELOAD fetches
    ''' from the server instead of the cache.
    ''' </summary>
    Public Sub FtpGet(ByVal strLocalPath As String, ByVal strRemotePath As String, Optional ByVal blnBinari As Boolean = True)

        On Error GoTo L0

        Dim lngRes As Long
        Dim lngFlags As Long

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngFlags = INTERNET_FLAG_RELOAD + FTP_TRANSFER_TYPE_BINARY
        If Not blnBinari Then lngFlags = INTERNET_FLAG_RELOAD + FTP_TRANSFER_TYPE_ASCII


        lngRes = FtpGetFile(lngInternetConnect, ChgFlNmCodeToFtp(strRemotePath), strLocalPath, False, FILE_ATTRIBUTE_NORMAL, lngFlags, 0)

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If


        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpGet Error(" + strLocalPath + "," + strRemotePath + ")." + ErrDescription
        ErrorRaise()
    End Sub

    ''' <summary>
    ''' Uploads a local file to the encoded remote path, choosing only the transfer type: binary by
    ''' default, ASCII when blnBinari is False.
    ''' </summary>
    Public Sub FtpPut(ByVal strLocalPath As String, ByVal strRemotePath As String, Optional ByVal blnBinari As Boolean = True)

        On Error GoTo L0

        Dim lngRes As Long
        Dim lngFlags As Long

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngFlags = FTP_TRANSFER_TYPE_BINARY
        If Not blnBinari Then lngFlags = FTP_TRANSFER_TYPE_ASCII


        lngRes = FtpPutFile(lngInternetConnect, strLocalPath, ChgFlNmCodeToFtp(strRemotePath), lngFlags, 0)

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If

        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpPut Error(" + strLocalPath + "," + strRemotePath + ")." + ErrDescription
        ErrorRaise()
    End Sub

    ''' <summary>
    ''' Encodes the old and new names separately, each with its own terminator, before asking the
    ''' server to rename.
    ''' </summary>
    Public Sub FtpRename(ByVal strOld As String, ByVal strNew As String)

        On Error GoTo L0

        Dim lngRes As Long
        Dim strOld2() As Byte
        Dim strNew2() As Byte

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        strOld2 = ChgFlNmCodeToFtp(strOld)
        strNew2 = ChgFlNmCodeToFtp(strNew)

        lngRes = FtpRenameFile(lngInternetConnect, strOld2, strNew2)

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If

        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpRename Error(" + strOld + "," + strNew + ")." + ErrDescription
        ErrorRaise()
    End Sub

    ''' <summary>
    ''' Deletes one remote file at the encoded path; the file name appears in any error message.
    ''' </summary>
    Public Sub FtpDelete(ByVal strFile As String)

        On Error GoTo L0

        Dim lngRes As Long

        If lngInternetOpen = 0 Then
            Err.Raise(9999, SourceFile, "It is not connected to the ftp server.")
            Exit Sub
        End If

        lngRes = FtpDeleteFile(lngInternetConnect, ChgFlNmCodeToFtp(strFile))

        If lngRes = 0 Then
            SetErrAndRaise(Err.LastDllError)
            Exit Sub
        End If


        Exit Sub

L0:
        ErrorSave()
        ErrDescription = "FtpDelete Error(" & strFile & ")." & ErrDescription
        ErrorRaise()
    End Sub

    ''' <summary>
    ''' Formats a FILETIME as "yyyy/MM/dd HH:mm:ss" with zero padding; the conversion result is not
    ''' checked, so if the conversion leaves the fields at zero the text is "0000/00/00 00:00:00".
    ''' </summary>
    Private Function GetStrDTime(ByVal typFileTime As FILETIME) As String

        On Error Resume Next

        Dim typSysTime As SYSTEMTIME
        Dim lngRes As Long

        lngRes = FileTimeToSystemTime(typFileTime, typSysTime)

        GetStrDTime = Format(typSysTime.wYear, "0000") & "/" & Format(typSysTime.wMonth, "00") & "/" & Format(typSysTime.wDay, "00") & " " & Format(typSysTime.wHour, "00") & ":" & Format(typSysTime.wMinute, "00") & ":" & Format(typSysTime.wSecond, "00")

    End Function

    ''' <summary>
    ''' Fills the shared error fields from a WinINet code, then raises. The base text comes from
    ''' WININET.DLL's message table. The server response is added for extended errors, and the
    ''' constant name for ERROR_NO_MORE_FILES.
    ''' </summary>
    Private Sub SetErrAndRaise(ByVal lngDllError As Long)

        On Error Resume Next

        Dim lngCharRet As Long
        Dim lngLenBuff As Long


        ErrNumber = lngDllError
        ErrSource = SourceFile
        ErrDescription = GetMessageFromDll(lngDllError, "WININET.DLL")

        If lngDllError = ERROR_INTERNET_EXTENDED_ERROR Then
            ' First call passes an empty buffer (Mono cannot pass Nothing to these Declare
            ' strings) to get the required length of the server's last response text. The second
            ' call reads that text into a buffer one character longer than the length.
            InternetGetLastResponseInfo(lngCharRet, "", lngLenBuff)

            Dim dllError As String

            dllError = New String(Chr(0), lngLenBuff + 1)
            InternetGetLastResponseInfo(lngCharRet, dllError, lngLenBuff)

            ErrDescription &= vbCrLf & dllError
        ElseIf lngDllError = ERROR_NO_MORE_FILES Then
            ErrDescription &= vbCrLf & "ERROR_NO_MORE_FILES"
        End If

        ' Code 0 becomes 9999, so the raised error always has a nonzero number, the same number
        ' the "not connected" guards use.
        If ErrNumber = 0 Then ErrNumber = 9999


        ' Turns off Resume Next before raising, so the error reaches the caller's handler (L0 in
        ' the public methods) instead of being ignored inside this procedure.
        On Error GoTo 0
        ErrorRaise()

    End Sub

    ''' <summary>
    ''' Loads the DLL as a data file so that FormatMessage can read its message table. When the load
    ''' works, the module is searched before the system tables. MAX_WIDTH_MASK removes the message's
    ''' own line breaks. The result is "" when no text is found.
    ''' </summary>
    Private Function GetMessageFromDll(ByVal lngDllError As Long, ByVal strDllName As String) As String

        On Error Resume Next

        Dim lngFormatMessageFlags As Integer
        Dim lngRetChar As Integer
        Dim MessageBuffer As String
        Dim lngModule As Integer

        GetMessageFromDll = ""

        MessageBuffer = New String(Chr(0), 1024)

        lngFormatMessageFlags = FORMAT_MESSAGE_IGNORE_INSERTS Or _
                             FORMAT_MESSAGE_FROM_SYSTEM Or _
                             FORMAT_MESSAGE_MAX_WIDTH_MASK

        lngModule = LoadLibraryEx(strDllName, 0, LOAD_LIBRARY_AS_DATAFILE)

        If lngModule Then lngFormatMessageFlags = lngFormatMessageFlags Or FORMAT_MESSAGE_FROM_HMODULE

        lngRetChar = FormatMessage(lngFormatMessageFlags, lngModule, lngDllError, 0, MessageBuffer, Len(MessageBuffer), 0)

        ' The module is freed right after the call, since the text has already been copied into
        ' MessageBuffer.
        If lngModule Then FreeLibrary(lngModule)

        If lngRetChar > 0 Then
            ' Keeps the characters before the first zero, dropping the unused part of the buffer.
            MessageBuffer = Left$(MessageBuffer, InStr(MessageBuffer, Chr(0)) - 1)
        Else
            MessageBuffer = ""
        End If

        GetMessageFromDll = MessageBuffer

    End Function

    ''' <summary>
    ''' Copies the current Err values into the fields; each L0 handler calls this first, before
    ''' other calls can reset Err.
    ''' </summary>
    Private Sub ErrorSave()

        ErrNumber = Err.Number
        ErrSource = Err.Source
        ErrDescription = Err.Description
        ErrHelpFile = Err.HelpFile
        ErrHelpContext = Err.HelpContext

    End Sub

    ''' <summary>
    ''' Raises again with all five saved values, so the caller sees the number, source and help data
    ''' kept by ErrorSave or SetErrAndRaise.
    ''' </summary>
    Private Sub ErrorRaise()

        Err.Raise(ErrNumber, ErrSource, ErrDescription, ErrHelpFile, ErrHelpContext)

    End Sub

End Class
