''' <summary>
''' Decides whether the program may run by reading the first line of License.dat in the application
''' folder, decrypting it with clsCriptDes3 when it carries the marker prefix, and comparing the
''' result with the product key built from the shared key fields. A product key clears any
''' evaluation date kept in clsEnv.Fields. The evaluation key instead records a start date both in
''' License.dat (encrypted) and in clsEnv.Fields, saved through clsEnv.serialize. On later runs the
''' decrypted date must equal that stored date and fall within the evaluation period. LicCheck
''' leaves its result in LicenseOk and may raise EvaWarning for other code to read.
''' </summary>
Public Class clsLicense
    '評価版
    Public Const DefLicensekey As String = "20091104112233"
    '評価期間
    Public Const EvaDays As Integer = 15
    ''' <summary>
    ''' Number of days since the evaluation start after which LicCheck sets EvaWarning; it must stay
    ''' below EvaDays for the warning to appear before expiry.
    ''' </summary>
    Public Const EvaDays2 As Integer = 10 '通知開始日数(毎回表示する)
    '----------------------------
    '評価時
    '----------------------------
    Public Shared KeyNo As Integer = 1210
    Public Shared Licensekey1 = "FoldCheckEvt"
    Public Shared LicenseDummy1 = "FoldCheckEvt" & "#" & DefLicensekey
    Public Shared LicenseDummy2 = "1122331222" & "#" & "RalroLin"
    ''' <summary>
    ''' KeyNo is built into this value once, when the shared fields are initialised, so a later
    ''' change to KeyNo does not change Licensekey2.
    ''' </summary>
    Public Shared Licensekey2 = "@RalroLin#" & KeyNo & "@@"
    Public Shared LicenseDummy3 = "RalroLin#200908011222"
    '以上のように2つ保持しておき製品時には
    'Licensekey2を削除する
    '----------------------------

    '==============================
    ' グローバル変数
    '==============================
    Public Shared Licensekey As String = ""
    ''' <summary>
    ''' LicCheck only ever sets this to True and never back to False.
    ''' </summary>
    Public Shared EvaWarning As Boolean = False

    '環境変数の取得関数
    Private Declare Function GetEnvironmentVariable Lib "kernel32.dll" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer() As Byte, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Mirrors the last result of LicCheck on every return path.
    ''' </summary>
    Public Shared LicenseOk As Boolean = False
    '=============================================================================
    ''' <summary>
    ''' ライセンスのチェック
    ''' </summary>
    '=============================================================================
    Public Shared Function LicCheck() As Boolean
        ' The frame-0 method gives the class and method names used as the prefix of the trace log
        ' entry in the Catch below.
        Dim stack As New System.Diagnostics.StackTrace(False)
        Dim classNm As String = stack.GetFrame(0).GetMethod().ReflectedType.FullName
        Dim funcNm As String = stack.GetFrame(0).GetMethod().Name
        LicCheck = True
        Try
            Dim BaseDir As String = System.AppDomain.CurrentDomain.BaseDirectory
            Dim sr As System.IO.StreamReader = Nothing
            Dim licensekeytmp As String
            Try
                'ファイルを開く
                sr = New System.IO.StreamReader(BaseDir & "License.dat", System.Text.Encoding.GetEncoding("Shift-JIS"))
                ' If the file is missing or unreadable the error is swallowed and Licensekey keeps
                ' its previous value, "" on first use; that value matches neither key, so LicCheck
                ' ends up returning False at the EvaDate check.
                Licensekey = sr.ReadLine
            Catch ex As Exception
                'nothing
            Finally
                If Not (sr Is Nothing) Then
                    sr.Close()
                End If
            End Try
            ' The copy is decrypted and compared, so Licensekey keeps the raw file line unless it
            ' is rewritten below.
            licensekeytmp = Licensekey
            'ライセンスの解読
            If licensekeytmp.IndexOf("==**//") = 0 And licensekeytmp.Length >= "==**//".Length Then
                licensekeytmp = licensekeytmp.Substring("==**//".Length)
                licensekeytmp = clsCriptDes3.CryptDesStrs(licensekeytmp, False, "20050530")
            End If
            ' The product key is the two key fields concatenated; any other decrypted text is
            ' treated as an evaluation licence.
            If licensekeytmp = (Licensekey1 & Licensekey2) Then
                'オフィシャルライセンス
                LicCheck = True
                '製品版である場合は
                'レジストリの評価開始日が空でなければ空にする
                If clsEnv.Fields.EvaDate <> "" Then
                    clsEnv.Fields.EvaFlag = False
                    clsEnv.Fields.EvaDate = ""
                    clsEnv.serialize()
                End If
            Else
                '評価ライセンス
                If licensekeytmp = DefLicensekey Then
                    '初回起動時
                    licensekeytmp = DateAndTime.Now.ToString("yyyy/MM/dd HH:mm:ss")
                    ' When a start date is already recorded it is kept, so putting the plain
                    ' evaluation key back into License.dat does not start a new period.
                    If Not clsEnv.Fields.EvaDate = "" Then
                        licensekeytmp = clsEnv.Fields.EvaDate
                    End If
                    ' Writing the date encrypted and prefixed makes the next run take the
                    ' decryption branch and arrive at the date comparison below.
                    Licensekey = "==**//" & clsCriptDes3.CryptDesStrs(licensekeytmp, True, "20050530")

                    'ファイルに書き込む(上書き)
                    Dim sw As System.IO.StreamWriter = Nothing
                    ' A failed write is ignored; the start date is still stored in clsEnv.Fields
                    ' below.
                    Try
                        'ファイルを開く
                        sw = New System.IO.StreamWriter(BaseDir & "License.dat", _
                                                       False, _
                                                       System.Text.Encoding.GetEncoding("Shift-JIS"))
                        sw.WriteLine(Licensekey)
                    Catch ex As Exception
                        'nothing
                    Finally
                        If Not (sw Is Nothing) Then
                            sw.Close()
                        End If
                    End Try

                    clsEnv.Fields.EvaFlag = True
                    clsEnv.Fields.EvaDate = licensekeytmp
                    clsEnv.serialize()
                End If

                '評価日付のチェック
                If licensekeytmp = clsEnv.Fields.EvaDate Then
                    If Not (IsDate(licensekeytmp)) Then
                        LicCheck = False
                        LicenseOk = LicCheck
                        Return LicCheck
                    End If
                    ' Example with EvaDays 15 and EvaDays2 10: a start 12 days ago passes both
                    ' bounds (now minus 15 days is before the start), and now minus 10 days is
                    ' after the start, so EvaWarning is set; 16 days ago fails and returns False.
                    If DateAndTime.Now >= CDate(licensekeytmp) And _
                       DateAndTime.Now.AddDays(-1 * EvaDays) <= CDate(licensekeytmp) Then
                        If DateAndTime.Now.AddDays(-1 * EvaDays2) > CDate(licensekeytmp) Then
                            EvaWarning = True
                        End If
                        LicCheck = True
                    Else
                        LicCheck = False
                        LicenseOk = LicCheck
                        Return LicCheck
                    End If
                Else
                    LicCheck = False
                    LicenseOk = LicCheck
                    Return LicCheck
                End If
            End If
        Catch Excep As Exception
            ' Any unexpected exception is logged and the result is forced to True.
            WriteTraceLog(classNm & "." & funcNm, Excep)
            LicCheck = True
        End Try
        LicenseOk = LicCheck
    End Function
    ''' <summary>
    ''' Reads USERPROFILE through the ANSI kernel32 call, falling back to the application folder
    ''' when it is empty or not a directory. If the file below exists its first line is decrypted
    ''' and returned; otherwise lic is written encrypted to a new file and returned unchanged.
    ''' </summary>
    Private Shared Function LicDate(ByVal lic As String) As String
        Dim rtn As String ' 復帰値
        Dim buff_byte(1023) As Byte
        Dim i As Integer
        Dim ptr As String
        Dim envnm As String = "USERPROFILE"
        GetEnvironmentVariable(envnm, buff_byte, 1024)
        ptr = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(buff_byte)
        ' The zero-filled buffer leaves NULs after the variable's value, so the string is cut at
        ' the first one.
        i = ptr.IndexOf(Chr(0))
        If i >= 0 Then
            ptr = ptr.Substring(0, i)
        End If
        If ptr = "" Or Not System.IO.Directory.Exists(ptr) Then
            'ACEのディレクトリ
            ptr = System.AppDomain.CurrentDomain.BaseDirectory
        End If
        rtn = ptr & "\.non\fce1000"
        If System.IO.File.Exists(rtn) Then
            Dim sr As System.IO.StreamReader = Nothing
            Try
                'ファイルを開く
                sr = New System.IO.StreamReader(rtn, System.Text.Encoding.GetEncoding("Shift-JIS"))
                lic = sr.ReadLine()
                lic = clsCriptDes3.CryptDesStrs(lic, False, "20050530")
            Catch ex As Exception
                'nothing
            Finally
                If Not (sr Is Nothing) Then
                    sr.Close()
                End If
            End Try
        Else
            Dim sw As System.IO.StreamWriter = Nothing
            Try
                ' Creates the subfolder first, since StreamWriter does not create missing
                ' directories.
                If Not System.IO.Directory.Exists(System.IO.Directory.GetParent(rtn).ToString) Then
                    System.IO.Directory.CreateDirectory(System.IO.Directory.GetParent(rtn).ToString)
                End If
                sw = New System.IO.StreamWriter(rtn, _
                                               False, _
                                               System.Text.Encoding.GetEncoding("Shift-JIS"))
                sw.WriteLine(clsCriptDes3.CryptDesStrs(lic, True, "20050530"))
            Catch ex As Exception
                'nothing
            Finally
                If Not (sw Is Nothing) Then
                    sw.Close()
                End If
            End Try
        End If
        Return lic
    End Function
End Class
