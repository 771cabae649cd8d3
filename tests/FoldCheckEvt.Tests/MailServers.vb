''' <summary>
''' Loopback SMTP (AUTH LOGIN, PLAIN, CRAM-MD5) and POP3 servers for the mail tests, on 127.0.0.1
''' with a port of their own. They accept user "user" with password "p@ss word".
''' </summary>
Public Class MailServer
    Public Const User As String = "user"
    Public Const Password As String = "p@ss word"
    Public ReadOnly Port As Integer
    ''' <summary>What happened, one line each: "AUTH LOGIN ok", "STAT", ...</summary>
    Public ReadOnly Events As New List(Of String)
    ''' <summary>The raw messages received by DATA.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly listener As Net.Sockets.TcpListener
    Private ReadOnly pop As Boolean

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which is read back into Port after Start so tests
    ''' can point the program at it; Runner passes fixedPort for its hand-run servers. The accept
    ''' loop runs on a background thread, so it does not keep the process alive.
    ''' </summary>
    Public Sub New(ByVal pop3 As Boolean, Optional ByVal fixedPort As Integer = 0)
        pop = pop3
        listener = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, fixedPort)
        listener.Start()
        Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Dim t As New Threading.Thread(AddressOf Serve)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>
    ''' Serves one client at a time until that client quits or disconnects, then waits for the next;
    ''' an IOException from a dropped connection ends only that session.
    ''' </summary>
    Private Sub Serve()
        Do
            Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                Dim stream As Net.Sockets.NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
                ' AutoFlush sends each reply as soon as it is written, and NewLine gives the CRLF
                ' endings both protocols expect.
                Dim writer As New StreamWriter(stream, Text.Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                Try
                    If pop Then Pop3(reader, writer) Else Smtp(reader, writer)
                Catch ex As IOException
                End Try
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' Decodes base64 to UTF-8 text; malformed input throws FormatException rather than counting as
    ''' a refusal.
    ''' </summary>
    Private Shared Function B64(ByVal s As String) As String
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(s))
    End Function

    ''' <summary>
    ''' Adds under a lock on the list itself, since this thread writes while test code reads.
    ''' </summary>
    Private Sub Record(ByVal line As String)
        SyncLock Events
            Events.Add(line)
        End SyncLock
    End Sub

    Private Sub Smtp(ByVal reader As StreamReader, ByVal writer As StreamWriter)
        writer.WriteLine("220 localhost ready")
        Do
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then Return
            ' Splits on every space, so "AUTH LOGIN <base64>" gives three parts and an initial
            ' response sits in parts(2).
            Dim parts() As String = line.Split(" "c)
            Select Case parts(0).ToUpper()
                Case "EHLO", "HELO"
                    ' Earlier lines of a multi-line reply put a dash after the code and the last
                    ' line a space; the last line lists the three mechanisms.
                    writer.WriteLine("250-localhost" & vbCrLf & "250 AUTH LOGIN PLAIN CRAM-MD5")
                Case "AUTH"
                    Dim ok As Boolean
                    Select Case parts(1).ToUpper()
                        Case "LOGIN"
                            Dim name As String
                            ' The name may come with the AUTH command; otherwise the server sends
                            ' a base64 prompt and reads the next line.
                            If parts.Length > 2 Then
                                name = B64(parts(2))
                            Else
                                writer.WriteLine("334 VXNlcm5hbWU6")
                                name = B64(reader.ReadLine())
                            End If
                            writer.WriteLine("334 UGFzc3dvcmQ6")
                            ok = name = User AndAlso B64(reader.ReadLine()) = Password
                        Case "PLAIN"
                            If parts.Length <= 2 Then writer.WriteLine("334 ")
                            ' PLAIN expects NUL, user, NUL, password in one base64 string, either
                            ' after AUTH or on the line after an empty 334.
                            ok = B64(If(parts.Length > 2, parts(2), reader.ReadLine())) = vbNullChar & User & vbNullChar & Password
                        Case "CRAM-MD5"
                            ' The current ticks make a new challenge per session. The expected
                            ' answer is the user, a space and the lowercase hex HMAC-MD5 of the
                            ' challenge keyed by the password, so BitConverter's "AB-CD-…" becomes
                            ' "abcd…".
                            Dim challenge As String = "<" & Now.Ticks & "@localhost>"
                            writer.WriteLine("334 " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(challenge)))
                            Dim hash() As Byte = New Security.Cryptography.HMACMD5(Text.Encoding.UTF8.GetBytes(Password)).ComputeHash(Text.Encoding.ASCII.GetBytes(challenge))
                            ok = B64(reader.ReadLine()) = User & " " & BitConverter.ToString(hash).Replace("-", "").ToLower()
                    End Select
                    ' Only the mechanism and the outcome are recorded, such as "AUTH PLAIN ok",
                    ' which is what the mail tests compare; an unlisted mechanism leaves ok False
                    ' and is refused.
                    Record("AUTH " & parts(1).ToUpper() & If(ok, " ok", " refused"))
                    writer.WriteLine(If(ok, "235 ok", "535 refused"))
                Case "DATA"
                    writer.WriteLine("354 go on")
                    Dim msg As New Text.StringBuilder
                    ' Reads until a line holding a single dot; a leading doubled dot is undone, so
                    ' "..x" is stored as ".x", and each line is kept with CRLF.
                    Do
                        Dim l As String = reader.ReadLine()
                        If l = "." Then Exit Do
                        msg.Append(If(l.StartsWith(".."), l.Substring(1), l)).Append(vbCrLf)
                    Loop
                    SyncLock Messages
                        Messages.Add(msg.ToString())
                    End SyncLock
                    writer.WriteLine("250 queued")
                Case "QUIT"
                    writer.WriteLine("221 bye")
                    Return
                Case Else
                    ' MAIL FROM, RCPT TO and any other command get a plain 250.
                    writer.WriteLine("250 ok")
            End Select
        Loop
    End Sub

    Private Sub Pop3(ByVal reader As StreamReader, ByVal writer As StreamWriter)
        writer.WriteLine("+OK ready")
        Dim name As String = ""
        Do
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then Return
            ' Splits at the first space only, so a password with a space, such as "p@ss word",
            ' stays whole in parts(1).
            Dim parts() As String = line.Split(New Char() {" "c}, 2)
            Select Case parts(0).ToUpper()
                Case "CAPA"
                    ' CAPA, LIST and UIDL reply with several lines ended by a dot line; LIST and
                    ' UIDL list no messages.
                    writer.WriteLine("+OK" & vbCrLf & "USER" & vbCrLf & "UIDL" & vbCrLf & ".")
                Case "USER"
                    name = parts(1)
                    writer.WriteLine("+OK")
                Case "PASS"
                    ' Compares against the name from the last USER of this session; without USER
                    ' the name stays empty and the login is refused.
                    Dim ok As Boolean = name = User AndAlso parts(1) = Password
                    Record("PASS" & If(ok, " ok", " refused"))
                    writer.WriteLine(If(ok, "+OK", "-ERR refused"))
                Case "STAT"
                    Record("STAT")
                    ' Reports an empty mailbox: zero messages and zero bytes.
                    writer.WriteLine("+OK 0 0")
                Case "LIST", "UIDL"
                    writer.WriteLine("+OK" & vbCrLf & ".")
                Case "QUIT"
                    writer.WriteLine("+OK bye")
                    Return
                Case Else
                    writer.WriteLine("-ERR unknown")
            End Select
        Loop
    End Sub
End Class
