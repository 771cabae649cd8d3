' Keeps the program's settings in one shared clsEnvF instance, Fields, and moves it to and from
' Env\Env.xml beside the executable with XmlSerializer. initialize loads the settings by calling
' deserialize. deserialize replaces Fields with the loaded object, or writes a default file when
' the file or its folder is missing. initialize then fixes MailBody line breaks and replaces
' non-positive timer and diff-line values. deserialize calls serialize to create or upgrade the
' file, so both build the same path and use the system ANSI code page from Encoding.Default. The
' string constants are stored in settings fields or used as placeholders and tags, so their text
' is part of the saved format.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.Xml.Serialization

Public Class clsEnv
    ''' <summary>
    ''' The folder name is appended to the application's base directory, and FIL_SETTINGS is
    ''' appended inside it, so the settings always sit in an Env subfolder next to the executable
    ''' rather than in the working directory.
    ''' </summary>
    Private Const FLD_SETTINGS As String = "Env"                    '環境設定フォルダ
    Private Const FIL_SETTINGS As String = "Env.xml"                '環境設定ファイル
    ''' <summary>
    ''' This is the lowest VersionDate accepted. deserialize raises any smaller stored value to it
    ''' and rewrites the file, and a new clsEnvF starts with it.
    ''' </summary>
    Const VersionDateOrg As Long = 20130227000004                   '最低バージョン日付
    '-----------------------------------------------------------------------------
    '   メール認証方式の定義
    '     クライアント設定の「メール認証方式」に設定する値
    '     該当方式があれば認証を行う
    '-----------------------------------------------------------------------------
    ''' <summary>
    ''' These strings are the stored values of MailAuth, so changing their text breaks settings
    ''' files already saved.
    ''' </summary>
    Public Const POPbeforeSMTP As String = "POP before SMTP"
    Public Const SMTPauthLOGIN As String = "SMTP AUTH LOGIN"
    Public Const SMTPauthCRAM5 As String = "SMTP AUTH CRAM-MD5"
    Public Const SMTPauthPLAIN As String = "SMTP AUTH PLAIN"
    '-----------------------------------------------------------------------------
    '   通知設定部の定数
    '-----------------------------------------------------------------------------
    ''' <summary>
    ''' These are the stored values of ChkFoldMTP and are persisted as text like the auth strings.
    ''' </summary>
    Public Const MTP_PTH As String = "PTH"                          '監視しているフォルダのファイル一覧を添付する場合
    Public Const MTP_TXT As String = "TXT"                          '文字列として記載されているとおりに文字列を挿入する場合
    Public Const MTP_DIF As String = "DIF"                          '今回日時と前回日時のフォルダ内ファイル一覧の差分を挿入する場合
    Public Const MTP_NWO As String = "NWO"                          '今回日時のフォルダ内ファイル一覧を挿入する場合
    Public Const MTP_NWZ As String = "NWZ"                          '今回日時のゼロファイル以外のフォルダ内ファイル一覧を挿入する場合
    '-----------------------------------------------------------------------------
    '   試行の定数
    '-----------------------------------------------------------------------------
    ''' <summary>
    ''' These are placeholders inside a ChkFoldCLN command line, as in the default "Test.bat %F%".
    ''' </summary>
    Public Const CLN_PTH As String = "%F%"                          '今回日時用フォルダ内ファイル一覧ファイル(TEMPフォルダ)のパスに置換
    Public Const CLN_NWO As String = "%N%"                          '今回日時用フォルダ内ファイル一覧ファイル(TEMPフォルダ)のバックアップファイルのパスに置換
    Public Const CLN_ODO As String = "%O%"                          '前回日時用フォルダ内ファイル一覧ファイル(TEMPフォルダ)のバックアップファイルのパスに置換
    Public Const CLN_DIF As String = "%D%"                          '上記NWOとODOの差分ファイル(TEMPフォルダ)のパスに置換
    '-----------------------------------------------------------------------------
    '   異動種別の定数
    '-----------------------------------------------------------------------------
    ''' <summary>
    ''' ChkFoldADU keeps these joined by commas, as in "ADD,UPD,DEL". FolderCompare writes the same
    ''' ADD, UPD and DEL tags, but tags unchanged rows "___" rather than NON.
    ''' </summary>
    Public Const ADU_ADD As String = "ADD"                          '追加のみ
    Public Const ADU_UPD As String = "UPD"                          '更新のみ
    Public Const ADU_DEL As String = "DEL"                          '削除のみ
    Public Const ADU_NON As String = "NON"                          '異動なし(--NON-UPD--)
    '-----------------------------------------------------------------------------
    '   パスワードの先頭フィールド
    '-----------------------------------------------------------------------------
    Public Const PSW_HEADER As String = "==**//"
    '-----------------------------------------------------------------------------
    '   フォルダ一覧ファイル名
    '-----------------------------------------------------------------------------
    Public Const FListName As String = "Flist.txt"
    '-----------------------------------------------------------------------------
    '   設定フィールド
    '-----------------------------------------------------------------------------
    Public Shared Fields As New clsEnvF
    ''' <summary>
    ''' This is a shared Collection that nothing in this class fills or reads, so whatever fills it
    ''' controls its contents and lifetime.
    ''' </summary>
    Public Shared ColFolderList As New Collection                   '初期表示用フォルダ一覧
    '-----------------------------------------------------------------------------
    '   初期化処理
    '-----------------------------------------------------------------------------
    Public Shared Sub initialize()
        '----------------------------
        '   ファイルの読込み
        '----------------------------
        deserialize()
        '----------------------------
        '   MailBodyの改行を補正する
        '----------------------------
        Fields.MailBody = Fields.MailBody.Replace(ControlChars.CrLf, ControlChars.Lf)
        ' CRLF has already become LF; lone CR now becomes LF, and the next line turns every LF
        ' into CRLF, so each break ends as exactly one CRLF. For "a" CRLF "b" CR "c" LF "d", the
        ' text becomes "a\nb\nc\nd" and then "a\r\nb\r\nc\r\nd". Running the LF-to-CRLF step first
        ' would turn an existing CRLF into CR CR LF.
        Fields.MailBody = Fields.MailBody.Replace(ControlChars.Cr, ControlChars.Lf)
        Fields.MailBody = Fields.MailBody.Replace(ControlChars.Lf, ControlChars.CrLf)
        '----------------------------
        '   0以下の項目を補正する
        '----------------------------
        If Val(Fields.MainLoopTimer) <= 0 Then Fields.MainLoopTimer = 60000
        ' Values of zero or less read from the file are replaced: MainLoopTimer with 60000 ms on
        ' the line above and DiffFitLines with 5. Positive values pass unchanged. The field
        ' default for MainLoopTimer is 600000, so the 60000 only appears when a saved value is not
        ' positive.
        If Val(Fields.DiffFitLines) <= 0 Then Fields.DiffFitLines = 5
    End Sub
    '-----------------------------------------------------------------------------
    '   環境設定情報をファイルに出力する
    '-----------------------------------------------------------------------------
    Public Shared Sub serialize()
        ' The path uses the executable's base directory, so it does not change with the current
        ' working directory.
        Dim CurrentPath As String = AppDomain.CurrentDomain.BaseDirectory
        Dim msg As String
        Dim FilePath As String = CurrentPath & FLD_SETTINGS & "\" & FIL_SETTINGS
        '----------------------------
        '   ファイルの書き込み
        '----------------------------
        Try
            ' Only serialize creates the Env folder. A missing folder on load ends in
            ' deserialize's DirectoryNotFoundException handler, which calls back here to create
            ' it.
            If Not (System.IO.Directory.Exists(CurrentPath & FLD_SETTINGS)) Then
                System.IO.Directory.CreateDirectory(CurrentPath & FLD_SETTINGS)
            End If
            '===========================
            Dim sw As StreamWriter = New StreamWriter(FilePath, False, Encoding.Default)
            ' Append is False, so each save replaces the whole file. The writer uses
            ' Encoding.Default, the same encoding deserialize reads with.
            Try
                '-----------------------------------------------------
                'シリアライザオブジェクト作成
                Dim serializer As New XmlSerializer(GetType(clsEnvF))
                'シリアル化
                serializer.Serialize(sw, Fields)
            Catch ex As System.Exception
                ' The exception rethrown by this inner handler is caught again by the outer Catch,
                ' so a serialization failure is logged twice and reaches the caller wrapped twice.
                msg = "環境設定ファイル(" & FilePath & ")の書き込みに失敗しました。"
                WriteTraceLog("Serialize Error:" & msg, Nothing)
                WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
                Throw New System.Exception(msg, ex)
            Finally
                ' The writer is closed whether serialization worked or not, so the file handle is
                ' released before the exception travels on.
                sw.Close()
            End Try
            '===========================
        Catch ex As System.Exception
            ' This catches failures outside the serializer, such as a folder that cannot be
            ' created or a file that cannot be opened, and the wrapped inner error.
            msg = "環境設定ファイル(" & FilePath & ")の書き込みに失敗しました。"
            WriteTraceLog("Serialize Error:" & msg, Nothing)
            WriteTraceLog("Serialize Error:" & ex.Message, Nothing)
            Throw New System.Exception(msg, ex)
        End Try
        '----------------------------

    End Sub
    '-----------------------------------------------------------------------------
    '   ファイルから環境設定情報を入力する
    '-----------------------------------------------------------------------------
    Public Shared Sub deserialize()
        Dim CurrentPath As String = AppDomain.CurrentDomain.BaseDirectory
        Dim msg As String
        Dim FilePath As String = CurrentPath & FLD_SETTINGS & "\" & FIL_SETTINGS
        '----------------------------
        '   ファイルの読込み
        '----------------------------
        Try
            '===========================
            Dim sr As StreamReader = New StreamReader(FilePath, Encoding.Default)
            ' The StreamReader is opened outside this inner Try, so a missing file or folder
            ' raises FileNotFoundException or DirectoryNotFoundException straight to the outer
            ' handlers, which write a default file.
            Try
                '-----------------------------------------------------
                'シリアライザオブジェクト作成
                Dim serializer As New XmlSerializer(GetType(clsEnvF))
                'シリアル化
                Fields = DirectCast(serializer.Deserialize(sr), clsEnvF)
            Catch ex As System.Exception
                ' When parsing fails, Fields is not reassigned and keeps the instance it already
                ' held. That is the defaults of a new clsEnvF when nothing was loaded before. The
                ' wrapped exception reaches the general handler at the end, which logs it and does
                ' not rethrow.
                msg = "環境設定ファイル(" & FilePath & ")の読み込みに失敗しました。"
                WriteTraceLog("Deserialize Error:" & msg, Nothing)
                WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
                Throw New System.Exception(msg, ex)
            Finally
                ' The reader is closed before the version check below, because serialize opens the
                ' same path for writing.
                sr.Close()
            End Try
            '===========================
            If Fields.VersionDate < VersionDateOrg Then '//// VB用 20130227000004
                Fields.VersionDate = CStr(VersionDateOrg)
                serialize()
            End If
        Catch ex As System.IO.FileNotFoundException
            ' This writes the current Fields, the defaults of a fresh clsEnvF, so the next start
            ' finds a file. An exception from serialize inside this Catch is not handled by the
            ' other Catch blocks and leaves deserialize.
            serialize()
            msg = "環境設定ファイル(" & FilePath & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & msg, Nothing)
        Catch ex As System.IO.DirectoryNotFoundException
            ' A missing Env folder is handled like a missing file; serialize creates the folder
            ' before writing.
            serialize()
            msg = "環境設定ファイル(" & FilePath & ")を作成しました。"
            WriteTraceLog("Deserialize Info:" & msg, Nothing)
        Catch ex As System.Exception
            ' Any other failure, including a parse error wrapped above or a failed version
            ' rewrite, is only logged, so initialize goes on with whatever Fields holds.
            msg = "環境設定ファイル(" & FilePath & ")の読み込みに失敗しました。"
            WriteTraceLog("Deserialize Error:" & msg, Nothing)
            WriteTraceLog("Deserialize Error:" & ex.Message, Nothing)
        End Try
        '----------------------------
    End Sub
    '-----------------------------------------------------------------------------
    '   設定データ領域
    '-----------------------------------------------------------------------------
    Public Class clsEnvF
        '-----------------------------------------------------------------------------
        '   共通設定(System)
        '-----------------------------------------------------------------------------
        ''' <summary>
        ''' XmlSerializer writes each public field as an element of the same name. A renamed field
        ''' is not read from older files and keeps the default shown here.
        ''' </summary>
        Public MainLoopTimer As Integer = 600000                    '主処理のループするミリ秒
        Public MailSendWait As Integer = 0                          'メール送信後強制待機秒数
        Public CmdExecWait As Integer = 0                           'コマンド実行後強制待機秒数
        Public MailApndMax As Integer = 500000                      'メール通知のファイル内容のカットバイト数(10MB基準:1000000)

        Public UpdLogList As Integer = 1000                         '一覧に表示する送信ログ件数

        Public MailBinJudge As Boolean = True                       'バイナリファイルの添付可否
        Public DiffBinJudge As Boolean = True                       'バイナリファイルの差分表示可否
        Public DiffFitLAuto As Boolean = True                       '差分表示無効行間での自動囲い込み
        Public DiffFitLines As Integer = 5                          '差分行間の自動あわせ込み行数
        Public DiffSepaChar As String = "<[SEPA]>"                  '差分表示時の前後比較区分文字

        Public ProxyServer As String = ""                           'Proxyサーバの指定
        Public SyncDelete As Boolean = True                         'BOX<->PC同期時の削除機能の有効無効

        Public FtpFlNmCode As String = "SJIS"                       'FTPでのファイル一覧文字コード("SJIS"、"UTF-8"等)

        Public NoneADUMsg As String = "(NON-UPD)"                   '最終行に表示する追加削除更新無しの表示内容

        '-----------------------------------------------------------------------------
        '   フォルダ設定単位の項目
        '-----------------------------------------------------------------------------
        ''' <summary>
        ''' These arrays are read by the same index. Adding or removing an entry must touch every
        ''' array to keep their lengths equal. Each starts with one element.
        ''' </summary>
        Public ChkFoldCHK() As Boolean = {False}
        ''' <summary>
        ''' Together with the same index of the other arrays, the single default entry forms one
        ''' sample folder row.
        ''' </summary>
        Public ChkFoldPTH() As String = {"C:\Sample\"}
        Public ChkFoldUID() As String = {""}
        Public ChkFoldPSW() As String = {""}
        Public ChkFoldPSV() As Boolean = {False}
        Public ChkFoldEXT() As String = {""}
        Public ChkFoldSFD() As Boolean = {True}
        ''' <summary>
        ''' By default all three change kinds are enabled, written as the ADU constant texts joined
        ''' by commas.
        ''' </summary>
        Public ChkFoldADU() As String = {"ADD,UPD,DEL"}
        ''' <summary>
        ''' The value 3 sets both bit 1 (date) and bit 2 (size), the same combination that
        ''' FolderCompare's dsf parameter defaults to.
        ''' </summary>
        Public ChkFoldDSF() As Integer = {3}
        Public ChkFoldKWD() As String = {""}
        Public ChkFoldMAL() As Boolean = {False}
        Public ChkFoldMAD() As String = {""}
        ''' <summary>
        ''' The default notification type is the MTP_PTH constant, so a new row holds the text
        ''' "PTH".
        ''' </summary>
        Public ChkFoldMTP() As String = {MTP_PTH}
        Public ChkFoldMLS() As Integer = {-10}
        Public ChkFoldMFS() As Integer = {5}
        Public ChkFoldMOO() As Boolean = {True}
        Public ChkFoldCMD() As Boolean = {False}
        ''' <summary>
        ''' The default command line contains the CLN_PTH placeholder "%F%".
        ''' </summary>
        Public ChkFoldCLN() As String = {"Test.bat %F%"}
        Public ChkFoldCOO() As Boolean = {True}
        Public ChkFoldCMI() As Boolean = {False}
        Public ChkFoldBAL() As Boolean = {False}
        Public ChkFoldICO() As Boolean = {True}
        Public ChkFoldSYN() As Boolean = {False}
        Public ChkFoldDAT() As String = {""}
        Public ChkFoldMTM() As String = {""}
        Public ChkFoldCTM() As String = {""}
        '-----------------------------------------------------------------------------
        '   通知設定(Mail)
        '-----------------------------------------------------------------------------
        Public MailAuth As String = SMTPauthLOGIN                   'メール認証方式
        Public MailPopSvr As String = ""                            'POP受信サーバー
        ''' <summary>
        ''' Ports are stored as text rather than numbers, like the server names.
        ''' </summary>
        Public MailPopPrt As String = "110"                         'POP受信ポート
        Public MailSmtpSvr As String = ""                           'SMTP送信サーバー
        Public MailSmtpPrt As String = "25"                         'SMTP送信ポート
        Public MailSmtpSSL As Boolean = False                       'SMTP SSL
        Public MailUser As String = ""                              'メールユーザー名
        Public MailPass As String = ""                              'メールパスワード
        Public MailTo As String = ""                                'TO:
        Public MailFrom As String = ""                              'FROM:
        ''' <summary>
        ''' This value is taken from clsMain.ProgTitle when a clsEnvF is constructed; a title saved
        ''' in the file replaces it on load.
        ''' </summary>
        Public MailTitle As String = clsMain.ProgTitle              '件名
        ''' <summary>
        ''' initialize rewrites the line breaks of whatever text ends up here, whether it is this
        ''' default or a loaded value.
        ''' </summary>
        Public MailBody As String = "監視中のファイルが通知条件に一致しました。"    '本文
        '-----------------------------------------------------------------------------
        '   そのた設定(Other)
        '-----------------------------------------------------------------------------
        Public RdDfTxLines As Integer = 10000                       '差分表示に含めるテキスト行数[行]
        Public EvaFlag As Boolean = False                           '試用期間フラグ
        Public EvaDate As String = ""                               '初回体験開始日
        '-----------------------------------------------------------------------------
        '   固定設定(Fix)
        '-----------------------------------------------------------------------------
        Public License As String = "***KOHdaKKYDAJoaJDKHGeLKKanJJdjuSUKOHR***"  'ライセンス
        ''' <summary>
        ''' New instances start at the minimum version, so a default file written by deserialize
        ''' passes the version check without another rewrite.
        ''' </summary>
        Public VersionDate As String = CStr(VersionDateOrg)         'バージョン日付
    End Class
    '-----------------------------------------------------------------------------
End Class
