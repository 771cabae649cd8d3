''' <summary>
''' Reads a text file whose encoding is not declared, guesses the encoding from its bytes, and
''' returns a chosen run of its lines with CR+LF endings. ReadTextFile loads all the bytes and
''' passes them to JudgeCode. JudgeCode asks each Judge function in turn for a score over at most
''' the first JUDGESIZEMAX bytes, with UniPoint supplying per-character points to JudgeUNI. Every
''' score is points times 100 divided by twice the bytes examined, so two points per byte gives 100
''' and one point per byte gives 50. ReadTextFile decodes with the winning encoding, or returns
''' BinJudgeStr when the answer is BIN.
''' </summary>
Module modJUDG
    ''=================================================================
    ''プライベート定数定義
    ''=================================================================
    Private Const JUDGEFIX As Integer = 9999            ''一定点数判定
    ''' <summary>
    ''' Each Judge function examines at most this many leading bytes, indexes 0 to JUDGESIZEMAX - 1,
    ''' though a multi-byte look-ahead may read a few bytes past that cap; decoding still uses the
    ''' whole file.
    ''' </summary>
    Private Const JUDGESIZEMAX As Integer = 100000      ''判定サイズMAX(900912)

    ''' <summary>
    ''' Points per byte: control bytes other than tab, CR and LF earn BinaryByteWeight, plain single
    ''' bytes SingleByteWeight, and a valid multi-byte sequence usually earns Multi_ByteWeight per
    ''' byte, that is 2 * n for an n-byte sequence.
    ''' </summary>
    Private Const BinaryByteWeight As Double = 0.5      ''バイナリベタ重み
    Private Const SingleByteWeight As Integer = 1       ''一バイト重み
    Private Const Multi_ByteWeight As Integer = 2       ''二バイト重み


    ''' <summary>
    ''' Fixed marker string that ReadTextFile returns in place of text when JudgeCode answers BIN,
    ''' so a caller can compare the result against it.
    ''' </summary>
    Public BinJudgeStr As String = vbNullChar + vbNullChar + vbTab + "<BINARY>" + vbTab + vbNullChar + vbNullChar
    ''----------------------------------------------------
    ''ファイル文字コードを判別して読み込む
    ''----------------------------------------------------
    ''引数:ファイルパス
    ''戻り値:ファイルデータ(文字配列)
    ''----------------------------------------------------
    Public Function ReadTextFile(ByVal fpath As String, ByVal ln As Integer, ByVal bin As Boolean) As String
        ' Convenience overload that discards the line count reported through mx.
        Dim mx As Integer
        Return ReadTextFile(fpath, ln, bin, mx)
    End Function

    ''----------------------------------------------------
    ''ファイル文字コードを判別して読み込む
    ''----------------------------------------------------
    ''引数:ファイルパス
    ''戻り値:ファイルデータ(文字配列)
    ''----------------------------------------------------
    Public Function ReadTextFile(ByVal fpath As String, ByVal ln As Integer, ByVal bin As Boolean, ByRef mx As Integer) As String

        ' Starts as an empty array so the trailing-blank loop and UBound below still work when the
        ' decoded text is empty.
        Dim lines() As String = {}
        Dim chkStr As String = ""
        Dim reader As System.IO.BinaryReader = Nothing
        Dim stream As System.IO.Stream = Nothing

        Try
            Dim fsize As Integer
            Dim allText As String
            ' mx is cleared first so that a missing or binary file reports 0 lines.
            mx = 0

            ' A missing file yields an empty string rather than an exception; failures while
            ' opening or reading are rethrown, and the Finally block closes the reader and stream
            ' either way.
            If Not System.IO.File.Exists(fpath) Then
                ReadTextFile = ""
                Exit Function
            End If

            stream = System.IO.File.Open(fpath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            reader = New System.IO.BinaryReader(stream)
            ' The whole file is read into memory at once; judging looks only at the first
            ' JUDGESIZEMAX bytes, but decoding uses every byte.
            Dim bin_dat() As Byte = reader.ReadBytes(CInt(stream.Length))
            Dim code As String = ""

            'ファイルコードを判別
            code = JudgeCode(bin_dat, bin)
            ' Each name JudgeCode can return, other than BIN, selects the matching .NET decoder
            ' for the entire byte array.
            If code = "SJIS" Then
                allText = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(bin_dat)
            ElseIf code = "JIS" Then
                allText = System.Text.Encoding.GetEncoding("ISO-2022-JP").GetString(bin_dat)
            ElseIf code = "EUC" Then
                allText = System.Text.Encoding.GetEncoding("EUC-JP").GetString(bin_dat)
            ElseIf code = "UNICODE" Then
                ' The .NET encoding named UNICODE is little-endian UTF-16, matching JudgeUNI,
                ' which treats the second byte of each pair as the high byte.
                allText = System.Text.Encoding.GetEncoding("UNICODE").GetString(bin_dat)
            ElseIf code = "UTF7" Then
                allText = System.Text.Encoding.GetEncoding("UTF-7").GetString(bin_dat)
            ElseIf code = "UTF8" Then
                allText = System.Text.Encoding.GetEncoding("UTF-8").GetString(bin_dat)
            Else 'バイナリ
                ' Binary content is not decoded: the marker is returned and mx stays 0.
                ReadTextFile = BinJudgeStr
                Exit Function
            End If

            ' A byte order mark that the decoder kept is not part of the first line.
            If allText.Length > 0 AndAlso allText(0) = ChrW(&HFEFF) Then allText = allText.Substring(1)

            If allText <> "" Then
                '改行コードをCR+LFに統一する
                allText = allText.Replace(vbCrLf, vbLf)
                allText = allText.Replace(vbCr, vbLf)
                allText = allText.Replace(vbLf, vbCrLf)
                'テキストを改行コードで分割する
                lines = Split(allText, vbCrLf)
            End If

            ''末尾の空白行をスキップする
            For fsize = UBound(lines) To 0 Step -1
                ' Walks back to the last non-empty line; if every line is empty the loop finishes
                ' with fsize = -1 and the ReDim below leaves an empty array.
                If lines(fsize) <> "" Then
                    Exit For
                End If
            Next fsize
            ' Example: a CR+LF b CR+LF CR+LF splits into {a, b, "", ""}, fsize stops at 1 and
            ' lines becomes {a, b}, so mx is 2.
            ReDim Preserve lines(fsize)

            ' mx counts lines after trailing blank lines are dropped, whatever ln selects.
            mx = UBound(lines) + 1

            Dim i As Integer
            ''先頭取得
            If ln >= 0 Then
                ' Non-negative ln takes the first ln lines, each followed by CR+LF, and ln = 0
                ' exits at once and returns an empty string. With lines {A, B, C}, ln = 2 gives A
                ' CR+LF B CR+LF, and ln = 5 gives all three.
                For i = 0 To UBound(lines)
                    If i >= Math.Abs(ln) Then
                        Exit For
                    End If
                    chkStr = chkStr + lines(i) + vbCrLf
                Next i
            Else
                ''末尾取得
                For i = UBound(lines) To 0 Step -1
                    ' Negative ln takes the last |ln| lines, prepending each so they keep file
                    ' order: with {A, B, C} and ln = -2 the loop takes C, then B, and yields B
                    ' CR+LF C CR+LF.
                    If UBound(lines) - i >= Math.Abs(ln) Then
                        Exit For
                    End If
                    chkStr = lines(i) + vbCrLf + chkStr
                Next i
            End If

            ''最終行末の改行コードは無条件でCR+LF 2011/02/23 
            If chkStr <> "" Then
                ' Trimming CR and LF from both ends and adding one CR+LF leaves exactly one final
                ' break. It also drops blank lines at the start of the selection: lines {"", X}
                ' with ln = 2 give X CR+LF, not CR+LF X CR+LF.
                chkStr = chkStr.Trim(CChar(vbCr), CChar(vbLf)) + vbCrLf
            End If
            ReadTextFile = chkStr
            Exit Function
        Catch ex As Exception
            Throw ex
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If

            If Not stream Is Nothing Then
                stream.Close()
            End If
        End Try
    End Function

    ''----------------------------------------------------
    ''コード判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　blnBin：バイナリ用フラグ
    ''戻値：文字コード名
    ''----------------------------------------------------
    Public Function JudgeCode(ByRef bytCode() As Byte, Optional ByVal blnBin As Boolean = False) As String
        ' SJIS is the fallback answer. An empty array makes every score 0 divided by 0, which is
        ' NaN, and every comparison with NaN is false. No branch below fires, so an empty file is
        ' reported as SJIS.
        JudgeCode = "SJIS"

        Dim bnr As Double 'バイナリベタ重み
        Dim eup As Double 'EUCベタ重み
        Dim uni As Double 'UNICODEベタ重み
        Dim jis As Double 'JISベタ重み
        Dim utf8 As Double 'UTF8ベタ重み
        Dim utf7 As Double 'UTF7ベタ重み
        Dim sjs As Double 'SHIFT-JISベタ重み

        ' Detectors run in the order JIS, UNICODE, UTF8, UTF7, SJIS, EUC, then BIN. A score
        ' reaching JUDGEFIX stops the chain, and each later detector runs only when all earlier
        ' ones fell short.
        jis = JudgeJIS(bytCode)
        If jis >= JUDGEFIX Then
            JudgeCode = "JIS"
        Else
            uni = JudgeUNI(bytCode)
            If uni >= JUDGEFIX Then
                JudgeCode = "UNICODE"
            Else
                utf8 = JudgeUTF8(bytCode)
                If utf8 >= JUDGEFIX Then
                    JudgeCode = "UTF8"
                Else
                    utf7 = JudgeUTF7(bytCode)
                    If utf7 >= JUDGEFIX Then
                        JudgeCode = "UTF7"
                    Else
                        sjs = JudgeSJIS(bytCode)
                        If sjs >= JUDGEFIX Then
                            JudgeCode = "SJIS"
                        Else
                            eup = JudgeEUC(bytCode)
                            If eup >= JUDGEFIX Then
                                JudgeCode = "EUC"
                            Else
                                ' Binary is scored only when the caller passes blnBin; a BIN score
                                ' reaching JUDGEFIX returns at once.
                                If blnBin Then
                                    bnr = JudgeBIN(bytCode)
                                    If bnr >= JUDGEFIX Then
                                        JudgeCode = "BIN"
                                        Exit Function
                                    End If
                                Else
                                    ' With bnr fixed at 0, BIN can still win the comparison below,
                                    ' but only when every other score is negative.
                                    bnr = 0
                                End If
                                ' Picks the highest score. Every branch requires >= against all
                                ' seven scores, so ties go to the first in the order SJIS,
                                ' UNICODE, JIS, UTF7, UTF8, EUC, BIN. Text of printable ASCII,
                                ' tab, CR and LF without '+' scores 50 under SJIS, JIS, UTF7, UTF8
                                ' and EUC and at most 50 under UNICODE, so it is reported as SJIS.
                                If sjs >= sjs And sjs >= uni And sjs >= jis And sjs >= utf7 And sjs >= utf8 And sjs >= eup And sjs >= bnr Then
                                    JudgeCode = "SJIS"
                                ElseIf uni >= sjs And uni >= uni And uni >= jis And uni >= utf7 And uni >= utf8 And uni >= eup And uni >= bnr Then
                                    JudgeCode = "UNICODE"
                                ElseIf jis >= sjs And jis >= uni And jis >= jis And jis >= utf7 And jis >= utf8 And jis >= eup And jis >= bnr Then
                                    JudgeCode = "JIS"
                                ElseIf utf7 >= sjs And utf7 >= uni And utf7 >= jis And utf7 >= utf7 And utf7 >= utf8 And utf7 >= eup And utf7 >= bnr Then
                                    JudgeCode = "UTF7"
                                ElseIf utf8 >= sjs And utf8 >= uni And utf8 >= jis And utf8 >= utf7 And utf8 >= utf8 And utf8 >= eup And utf8 >= bnr Then
                                    JudgeCode = "UTF8"
                                ElseIf eup >= sjs And eup >= uni And eup >= jis And eup >= utf7 And eup >= utf8 And eup >= eup And eup >= bnr Then
                                    JudgeCode = "EUC"
                                ElseIf bnr >= sjs And bnr >= uni And bnr >= jis And bnr >= utf7 And bnr >= utf8 And bnr >= eup And bnr >= bnr Then
                                    JudgeCode = "BIN"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''----------------------------------------------------
    ''SHIFT_JIS判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeSJIS(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double
        ' Shift_JIS score. A lead byte 0x81-0x9F or 0xE0-0xEF followed by a trail byte 0x40-0x7E
        ' or 0x80-0xFC earns 4, and a wrong trail costs 4. Half-width katakana 0xA1-0xDF,
        ' printable ASCII, tab, CR and LF earn 1. Other control bytes earn 0.5. Bytes 0x80, 0xA0
        ' and 0xF0-0xFF earn nothing.
        Dim sjo As Double = 0 'ベタ加算
        Dim o As Double

        Dim i As Long
        ' lmt is the last index examined: JUDGESIZEMAX - 1, or the array's last index for a
        ' shorter file. It is -1 for an empty array, so the loop is skipped.
        Dim lmt As Double = JUDGESIZEMAX - 1

        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            '$81-$9F,$e0-$eF
            If ((bytCode(i) >= &H81 And bytCode(i) <= &H9F) Or (bytCode(i) >= &HE0 And bytCode(i) <= &HEF)) Then
                ' A lead byte in the final position has no trail to check and scores nothing.
                If i <= UBound(bytCode) - 1 Then
                    ''$40-$7E, $80-$FC
                    If ((bytCode(i + 1) >= &H40 And bytCode(i + 1) <= &H7E) Or (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HFC)) Then
                        sjo += Multi_ByteWeight * 2
                    Else
                        sjo -= Multi_ByteWeight * 2
                    End If
                    ' Advancing i inside the For loop, plus the Next step, skips the trail byte so
                    ' it is never scored again on its own; this happens for a wrong trail too.
                    i = i + 1
                End If
            ElseIf bytCode(i) >= &HA1 And bytCode(i) <= &HDF Then
                sjo += SingleByteWeight
            ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                sjo += SingleByteWeight
            ElseIf (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                    sjo += SingleByteWeight
                Else
                    sjo += BinaryByteWeight
                End If
            End If
        Next i

        ' ----パーセント----
        o = sjo * 100 / ((lmt + 1) * 2)
        ' Example: bytes 41 82 A0 0D score 1 + 4 + 1 = 6, and 6 * 100 / (4 * 2) = 75. All-ASCII
        ' text gives 50 and all valid pairs give 100.
        Return o
    End Function

    ''----------------------------------------------------
    ''JIS判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeJIS(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double

        Dim jio As Double = 0 'ベタ加算
        Dim o As Double
        ' jm starts at 0, which is JISMODE.ctrl, so bytes before any escape sequence are scored as
        ' ASCII.
        Dim jm As JISMODE

        Dim i As Long
        Dim lmt As Double = JUDGESIZEMAX - 1

        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            ''エスケープシーケンス有り
            If bytCode(i) = &H1B Then
                ' An ESC with fewer than two bytes after it, or followed by an unlisted sequence,
                ' scores nothing and leaves the mode unchanged; the bytes after it are then scored
                ' on their own.
                If i <= UBound(bytCode) - 2 Then
                    ' ESC + ( +  B
                    If bytCode(i + 1) = &H28 And bytCode(i + 2) = &H42 Then
                        jm = JISMODE.asci
                        ' Each recognised three-byte escape earns 6, and the two bytes after ESC
                        ' are skipped.
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                        ' ESC + ( +  J
                    ElseIf bytCode(i + 1) = &H28 And bytCode(i + 2) = &H4A Then
                        jm = JISMODE.roma
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                        ' ESC + ( +  I
                    ElseIf bytCode(i + 1) = &H28 And bytCode(i + 2) = &H49 Then
                        jm = JISMODE.kana
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                        ' ESC + $ +  @
                    ElseIf bytCode(i + 1) = &H24 And bytCode(i + 2) = &H40 Then
                        jm = JISMODE.kanO
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                        ' ESC + $ +  B
                    ElseIf bytCode(i + 1) = &H24 And bytCode(i + 2) = &H42 Then
                        jm = JISMODE.kanN
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                        ' ESC + $ +  D
                    ElseIf bytCode(i + 1) = &H24 And bytCode(i + 2) = &H44 Then
                        jm = JISMODE.kanH
                        jio += Multi_ByteWeight * 3
                        i = i + 2
                    End If
                End If
            Else
                ' Bytes are scored by the mode set by the last escape. ASCII modes use the same
                ' rules as the other detectors, kana mode gives 1 for 0x21-0x5F, and kanji modes
                ' score only 0x21-0x7E pairs. Any other byte earns 0, including CR and LF while a
                ' kanji mode is active.
                Select Case jm
                    Case JISMODE.ctrl, JISMODE.asci, JISMODE.roma
                        If (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                            If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                                jio += SingleByteWeight
                            Else
                                jio += BinaryByteWeight
                            End If
                        ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                            jio += SingleByteWeight
                        End If
                    Case JISMODE.kana
                        If bytCode(i) >= &H21 And bytCode(i) <= &H5F Then
                            jio += SingleByteWeight
                        End If
                    Case JISMODE.kanO, JISMODE.kanN, JISMODE.kanH
                        If i <= UBound(bytCode) - 1 Then
                            ' A valid kanji pair earns 4 and consumes both bytes; otherwise only
                            ' the current byte is consumed, and the next byte is tried as the
                            ' start of a pair.
                            If bytCode(i) >= &H21 And bytCode(i) <= &H7E And (bytCode(i + 1) >= &H21 And bytCode(i + 1) <= &H7E) Then
                                jio += Multi_ByteWeight * 2
                                i = i + 1
                            End If
                        End If
                End Select
            End If
        Next i

        ' ----パーセント----
        o = jio * 100 / ((lmt + 1) * 2)
        ' Example: ESC $ B, 30 22, ESC ( B scores 6 + 4 + 6 = 16 over 8 bytes, and 16 * 100 / 16 =
        ' 100.
        Return o
    End Function

    ''----------------------------------------------------
    ''EUC判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeEUC(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double
        Dim euo As Double = 0 ' ベタ加算
        Dim o As Double

        Dim i As Long
        Dim lmt As Double = JUDGESIZEMAX - 1
        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            ' EUC score. 0x8E must be followed by 0xA1-0xDF, 0x8F by two bytes 0xA1-0xFE, and a
            ' lead 0xA1-0xFE by a trail 0xA1-0xFE. Each sequence earns 2 per byte when valid,
            ' loses the same when not, and is consumed whole either way. A lead too close to the
            ' end scores nothing, as do 0x80-0x8D, 0x90-0xA0 and 0xFF.
            If bytCode(i) = &H8E Then
                If i <= UBound(bytCode) - 1 Then
                    If bytCode(i + 1) >= &HA1 And bytCode(i + 1) <= &HDF Then
                        euo += Multi_ByteWeight * 2
                    Else
                        euo -= Multi_ByteWeight * 2
                    End If
                    i = i + 1
                End If
            ElseIf bytCode(i) = &H8F Then
                If i <= UBound(bytCode) - 2 Then
                    If (bytCode(i + 1) >= &HA1 And bytCode(i + 1) <= &HFE) And _
                       (bytCode(i + 2) >= &HA1 And bytCode(i + 2) <= &HFE) Then
                        euo += Multi_ByteWeight * 3
                    Else
                        euo -= Multi_ByteWeight * 3
                    End If
                    i = i + 2
                End If
            ElseIf bytCode(i) >= &HA1 And bytCode(i) <= &HFE Then
                If i <= UBound(bytCode) - 1 Then
                    If bytCode(i + 1) >= &HA1 And bytCode(i + 1) <= &HFE Then
                        euo += Multi_ByteWeight * 2
                    Else
                        euo -= Multi_ByteWeight * 2
                    End If
                    i = i + 1
                End If
            ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                euo += SingleByteWeight
            ElseIf (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                    euo += SingleByteWeight
                Else
                    euo += BinaryByteWeight
                End If
            End If
        Next i

        ' ----パーセント----
        o = euo * 100 / ((lmt + 1) * 2)
        Return o
    End Function

    ''----------------------------------------------------
    ''UNICODE判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeUNI(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double
        ' UTF-16LE score. Bytes are taken in pairs with the second as the high byte. Pairs whose
        ' high byte is 0x00-0x33, 0x4E-0x9F, 0xD8-0xDF or 0xF8-0xFF go to UniPoint; all others
        ' score 0. A trailing odd byte is never scored.
        Dim utfo As Double = 0
        Dim o As Double

        Dim i As Long
        Dim lmt As Double = JUDGESIZEMAX - 1
        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            If i = 0 Then ''最初のみ
                If fixFlag Then
                    ' With fixFlag, a leading FF FE byte-order mark returns JUDGEFIX at once,
                    ' which JudgeCode treats as a sure match.
                    If bytCode(i) = &HFF AndAlso i <= UBound(bytCode) - 1 AndAlso bytCode(i + 1) = &HFE Then
                        Return JUDGEFIX
                    End If
                End If
            End If

            If i <= UBound(bytCode) - 1 Then
                'U+0000 ～ U+00FF
                If bytCode(i + 1) = &H0 Then
                    utfo += UniPoint(bytCode, i)
                    'U+0100～U+33FF
                ElseIf bytCode(i + 1) >= &H1 And bytCode(i + 1) <= &H33 Then
                    utfo += UniPoint(bytCode, i)
                    'U+3400～U+4DFF
                ElseIf bytCode(i + 1) >= &H34 And bytCode(i + 1) <= &H4D Then
                    utfo += 0
                    'U+4E00～U+9FFF
                ElseIf bytCode(i + 1) >= &H4E And bytCode(i + 1) <= &H9F Then
                    utfo += UniPoint(bytCode, i)
                    'U+A000～U+ABFF
                ElseIf bytCode(i + 1) >= &HA0 And bytCode(i + 1) <= &HAB Then
                    utfo += 0
                    'U+AC00～U+D7FF
                ElseIf bytCode(i + 1) >= &HAC And bytCode(i + 1) <= &HD7 Then
                    utfo += 0
                    'U+D800～U+DFFF
                ElseIf bytCode(i + 1) >= &HD8 And bytCode(i + 1) <= &HDF Then
                    utfo += UniPoint(bytCode, i)
                    'U+E000～U+F7FF
                ElseIf bytCode(i + 1) >= &HE0 And bytCode(i + 1) <= &HF7 Then
                    utfo += 0
                    'U+F800～U+FFFF
                ElseIf bytCode(i + 1) >= &HF8 And bytCode(i + 1) <= &HFF Then
                    utfo += UniPoint(bytCode, i)
                End If
                ' Each pair advances i by two in total, so pairs always start at even offsets.
                i = i + 1
            End If
        Next i

        ' ----パーセント----
        o = utfo * 100 / ((lmt + 1) * 2)
        ' Example: 41 00 42 00, which is A and B in UTF-16LE, earns 4 per pair from UniPoint, and
        ' 8 * 100 / 8 = 100.
        Return o
    End Function

    ''----------------------------------------------------
    ''ユニコード文字のポイント数カウント
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　idx：位置
    ''戻値：double換算点数
    ''----------------------------------------------------
    Private Function UniPoint(ByRef dat() As Byte, ByVal idx As Long) As Double
        ' Runtime errors here are skipped statement by statement instead of reaching JudgeUNI.
        On Error Resume Next
        Dim w() As Byte
        Dim tmp As String
        UniPoint = 0

        ' Returns 0 when idx is past the last index; JudgeUNI only calls with idx + 1 inside the
        ' array.
        If UBound(dat) <= idx - 1 Then
            Exit Function
        End If

        ReDim w(1)
        w(0) = dat(idx)
        w(1) = dat(idx + 1)
        ' The pair is decoded as one UTF-16LE code unit, low byte first.
        tmp = System.Text.Encoding.GetEncoding("UNICODE").GetString(w)
        If tmp = "" Then
            tmp = "?"
        End If
        ' A pair that reads back as '?' (code 3F) scores 0. Asc converts through the system ANSI
        ' code page, so the result depends on how that code page represents the decoded character.
        If Hex(Asc(tmp)) <> "3F" Then '?コードなら無効文字
            'ベタ0x1~0x7Eの組み合わせなら一文字に換算
            If w(0) >= &H0 And w(0) <= &H7E And w(1) >= &H1 And w(1) <= &H7E Then
                If w(0) <= &H1F Then
                    UniPoint += BinaryByteWeight
                Else
                    UniPoint += SingleByteWeight
                End If
                If w(1) <= &H1F Then
                    UniPoint += BinaryByteWeight
                Else
                    UniPoint += SingleByteWeight
                End If
            ElseIf w(1) = &H0 Then 'ベタ0x00＋制御ならバイナリ
                If w(0) <= &H1F Then
                    If w(0) = &H9 Or w(0) = &HD Or w(0) = &HA Then
                        UniPoint += Multi_ByteWeight * 2
                    Else
                        UniPoint += SingleByteWeight
                    End If
                Else
                    UniPoint += Multi_ByteWeight * 2
                End If
            Else
                ' Any other character that does not read back as '?' earns 4, the full two points
                ' per byte.
                UniPoint += Multi_ByteWeight * 2
            End If
        End If
    End Function

    ''----------------------------------------------------
    ''UTF7判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeUTF7(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double

        ' UTF-7 score. uf7Flg marks a '+' shift into Base64, and utf7Sft counts the '+' plus the
        ' Base64 characters after it. isso is the number of bits left over after the last Base64
        ' character, and utf7LastBinChk is a mask of that many low bits.
        Dim uf7Flg As Boolean
        Dim utf7o As Double = 0
        Dim utf7Sft As Long = 0 'Shift用
        Dim utf7LastBinChk As Long

        Dim i As Long
        Dim bairitu As Long
        Dim isso As Long
        ' Base64 alphabet; a character's InStr position less one is its 6-bit value.
        Dim dat As String = _
        "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"

        Dim o As Double
        Dim lmt As Double = JUDGESIZEMAX - 1
        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            '「+」+ かつ フラグが立っていない場合　Shift50（仮）
            If bytCode(i) = 43 And Not uf7Flg Then
                ' A '+' outside a shift starts one and scores nothing yet; inside a shift, '+' is
                ' an ordinary Base64 character.
                utf7Sft = 1 ' + を超えたことを定義
                uf7Flg = True
                '「-」の場合
            ElseIf bytCode(i) = 45 Then
                'Shift50が継続していない
                If utf7Sft <= 0 Then
                    ' A '-' outside any shift is plain ASCII and earns 1.
                    utf7Sft = utf7Sft + 1
                    utf7o = utf7o + (utf7Sft * 1)
                    'Shift50が継続していなくて次の文字が「-」の時
                ElseIf utf7Sft = 1 Then
                    ' '+' directly followed by '-' stands for a literal '+'; utf7Sft becomes 2 and
                    ' the pair earns 4.
                    utf7Sft = utf7Sft + 1
                    utf7o = utf7o + (utf7Sft * 2)
                    'Shift50の最後のバイト検査：Shift50が3バイト以上継続：6Sftが6ビット未満で終わって：検査していないビットが全部0の場合も有効
                ElseIf utf7Sft >= 4 And isso < 6 And (InStr(dat, CType(Chr(bytCode(i - 1)), String)) - 1 And utf7LastBinChk) = 0 Then
                    ' A '-' closing at least three Base64 characters earns 2 * (count + 2) when
                    ' the leftover bits of the last character are zero. Example +AGE-: after A, G,
                    ' E utf7Sft is 4 and isso is 2. E has value 4, and 4 And 3 = 0, so utf7Sft
                    ' becomes 5 and 10 points over 5 bytes give 100. Any other '-' ending a shift
                    ' earns nothing.
                    utf7Sft = utf7Sft + 1
                    utf7o = utf7o + (utf7Sft * 2)
                End If
                utf7Sft = 0
                uf7Flg = False
                'フラグ立っている：Base64文字
            ElseIf uf7Flg Then
                'Base64批評：アルファベット大小、数字、「+」,「/」)あてはまる場合
                If InStr(dat, CType(Chr(bytCode(i)), String)) > 0 Then
                    ' 6Sft時点の変換バイト数
                    bairitu = Int(utf7Sft * 6 / 8)
                    '全体から、変換バイト×8ビットを引いた差 : 検査してないビット数
                    isso = utf7Sft * 6 - bairitu * 8
                    'バッファ：検査済みのビットを取り除くための計算 検査していないビットが全部立つ状況 
                    utf7LastBinChk = 2 ^ isso - 1
                    ' bairitu and isso use utf7Sft before this increment, which equals the number
                    ' of Base64 characters so far including this one. After k characters isso is
                    ' 6k mod 8, that is 6, 4, 2, 0 and repeating.
                    utf7Sft = utf7Sft + 1
                Else
                    ' Base64の範囲以外の文字
                    utf7Sft = 0
                    ' A non-Base64 character other than '-' ends the shift silently; neither that
                    ' character nor the shift earns points.
                    uf7Flg = False
                End If
                'フラグ立っていない、かつ、ベタ0x20～0x7Eの場合
            ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                ' Outside a shift, printable ASCII earns 1 and control bytes score as in the other
                ' detectors; bytes 0x80-0xFF earn nothing.
                utf7o = utf7o + SingleByteWeight 'やはりここは1ポイントだな・・・
            ElseIf (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                    utf7o = utf7o + SingleByteWeight
                Else
                    utf7o = utf7o + BinaryByteWeight
                End If
            End If
        Next i

        ' ----パーセント----
        o = utf7o * 100 / ((lmt + 1) * 2)
        Return o
    End Function

    ''----------------------------------------------------
    ''UTF8判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeUTF8(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double
        ' UTF-8 score. A lead byte followed by the right number of continuation bytes 0x80-0xBF
        ' earns 2 per byte of the sequence, and the sequence is consumed. A lead without them, or
        ' a stray continuation byte, earns nothing and consumes only itself.
        Dim utfo As Double = 0
        'ベタ EFBBBF
        Dim o As Double

        Dim i As Long
        Dim lmt As Double = JUDGESIZEMAX - 1
        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            If i = 0 Then '最初のみ
                If fixFlag Then
                    ' With fixFlag, a leading EF BB BF byte-order mark returns JUDGEFIX at once.
                    If bytCode(i) = &HEF AndAlso i <= UBound(bytCode) - 2 AndAlso bytCode(i + 1) = &HBB And bytCode(i + 2) = &HBF Then
                        Return JUDGEFIX
                    End If
                End If
            End If

            ' Masks are tested from the widest down, so 0xFC-0xFF expect 5 continuation bytes,
            ' 0xF8-0xFB 4, 0xF0-0xF7 3, 0xE0-0xEF 2 and 0xC0-0xDF 1. Example: E3 81 82 earns 6
            ' over 3 bytes, giving 100.
            If (bytCode(i) And &HFC) = &HFC Then
                If i <= UBound(bytCode) - 5 Then
                    If (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HBF) And _
                        (bytCode(i + 2) >= &H80 And bytCode(i + 2) <= &HBF) And _
                        (bytCode(i + 3) >= &H80 And bytCode(i + 3) <= &HBF) And _
                        (bytCode(i + 4) >= &H80 And bytCode(i + 4) <= &HBF) And _
                        (bytCode(i + 5) >= &H80 And bytCode(i + 5) <= &HBF) Then
                        utfo += Multi_ByteWeight * 6
                        i = i + 5
                    End If
                End If
            ElseIf (bytCode(i) And &HF8) = &HF8 Then
                If i <= UBound(bytCode) - 4 Then
                    If (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HBF) And _
                        (bytCode(i + 2) >= &H80 And bytCode(i + 2) <= &HBF) And _
                        (bytCode(i + 3) >= &H80 And bytCode(i + 3) <= &HBF) And _
                        (bytCode(i + 4) >= &H80 And bytCode(i + 4) <= &HBF) Then
                        utfo += Multi_ByteWeight * 5
                        i = i + 4
                    End If
                End If
            ElseIf (bytCode(i) And &HF0) = &HF0 Then
                If i <= UBound(bytCode) - 3 Then
                    If (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HBF) And _
                        (bytCode(i + 2) >= &H80 And bytCode(i + 2) <= &HBF) And _
                        (bytCode(i + 3) >= &H80 And bytCode(i + 3) <= &HBF) Then
                        utfo += Multi_ByteWeight * 4
                        i = i + 3
                    End If
                End If
            ElseIf (bytCode(i) And &HE0) = &HE0 Then
                If i <= UBound(bytCode) - 2 Then
                    If (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HBF) And _
                        (bytCode(i + 2) >= &H80 And bytCode(i + 2) <= &HBF) Then
                        utfo += Multi_ByteWeight * 3
                        i = i + 2
                    End If
                End If
            ElseIf (bytCode(i) And &HC0) = &HC0 Then
                If i <= UBound(bytCode) - 1 Then
                    If (bytCode(i + 1) >= &H80 And bytCode(i + 1) <= &HBF) Then
                        utfo += Multi_ByteWeight * 2
                        i = i + 1
                    End If
                End If
            ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                utfo += SingleByteWeight
            ElseIf (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                    utfo += SingleByteWeight
                Else
                    utfo += BinaryByteWeight
                End If
            End If
        Next i

        ' ----パーセント----
        o = utfo * 100 / ((lmt + 1) * 2)
        Return o
    End Function

    ''----------------------------------------------------
    ''BIN判定
    ''----------------------------------------------------
    ''引数：byte[][]ファイルバイナリデータ　fixFlag：BOM判定用フラグ
    ''戻値：double既定（）
    ''----------------------------------------------------
    Private Function JudgeBIN(ByRef bytCode() As Byte, Optional ByVal fixFlag As Boolean = False) As Double
        Dim o As Double
        Dim bino As Double = 0

        Dim i As Long
        Dim lmt As Double = JUDGESIZEMAX - 1
        Dim cnt As Long
        If lmt > UBound(bytCode) Then
            lmt = UBound(bytCode)
        End If

        For i = 0 To lmt
            If (bytCode(i) >= &H0 And bytCode(i) <= &H1F) Or bytCode(i) = &H7F Then
                ' Binary score: control bytes other than tab, CR and LF earn 2 each, and every
                ' other byte earns 1, so plain text scores 50 and control-heavy data approaches
                ' 100.
                If bytCode(i) = &H9 Or bytCode(i) = &HD Or bytCode(i) = &HA Then
                    bino += SingleByteWeight
                    cnt = 0
                Else
                    cnt = cnt + 1
                    If cnt >= 2 Then
                        bino += Multi_ByteWeight
                    Else
                        bino += Multi_ByteWeight
                    End If
                End If
            ElseIf bytCode(i) >= &H20 And bytCode(i) <= &H7E Then
                bino += SingleByteWeight
            Else
                bino += SingleByteWeight
                cnt = 0
            End If
        Next i

        ' ----パーセント----
        o = bino * 100 / ((lmt + 1) * 2)
        ' Example: bytes 00 01 02 03 score 8 * 100 / 8 = 100 here, while SJIS, EUC, JIS, UTF8 and
        ' UTF7 each give 0.5 per byte, or 25.
        Return o
    End Function


#Region "列挙"

    ''■列挙■ 【JISMODE】 JIS用モード 
    Private Enum JISMODE
        ''' <summary>
        ''' ctrl is the zero value, the mode JudgeJIS starts in before any escape sequence; it
        ''' scores bytes exactly like asci and roma.
        ''' </summary>
        ctrl = 0
        asci = 1
        roma = 2
        kana = 3
        kanO = 4
        kanN = 5
        kanH = 6
    End Enum

#End Region
End Module
