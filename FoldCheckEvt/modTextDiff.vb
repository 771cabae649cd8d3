' Builds and reads a tab-like five-column line diff between two text files, written as a Shift-JIS
' file whose separator is clsEnv.Fields.DiffSepaChar. WriteDiffFile reads both files, runs
' TextDiff (once, or in auto mode several times with different run lengths, keeping the result
' with the fewest changed rows) and writes a header plus one TYP/OLD NO./OLD TXT/NEW NO./NEW TXT
' row per aligned line. TextDiff walks both line arrays with two pointers, asking FitAnalysis for
' the next matching anchor pair and using FitAnalysis2 to lay out the unmatched lines between
' anchors. ReadDiffFile reads such a file back into a 5×n string array.
Option Strict Off
Option Explicit On


Module modTextDiff

    'テキストファイルを差分ファイル（DIF）として読み込む
    Public Function ReadDiffFile(ByVal difPath As String) As String(,)
        ' Starts with an empty second dimension (upper bound -1), so an empty file returns an
        ' array whose UBound(diff, 2) is -1; every line, including the header row, becomes one
        ' column.
        Dim diff(4, -1) As String
        Dim oneLine As String
        Dim Sp() As String
        Dim sr As System.IO.StreamReader = Nothing

        Try
            sr = New System.IO.StreamReader(difPath, System.Text.Encoding.GetEncoding("Shift-JIS"))
            While sr.Peek() >= 0
                oneLine = sr.ReadLine()
                ' Appending four separators guarantees at least five elements, so a line without
                ' separators gives Sp(0) = the whole line and four empty fields; fields after the
                ' fifth are dropped.
                Sp = Split(oneLine & clsEnv.Fields.DiffSepaChar & clsEnv.Fields.DiffSepaChar & clsEnv.Fields.DiffSepaChar & clsEnv.Fields.DiffSepaChar, clsEnv.Fields.DiffSepaChar)
                ' ReDim Preserve can only grow the last dimension, which is why lines are stored
                ' as columns rather than rows.
                ReDim Preserve diff(4, UBound(diff, 2) + 1)
                diff(0, UBound(diff, 2)) = Sp(0)
                diff(1, UBound(diff, 2)) = Sp(1)
                diff(2, UBound(diff, 2)) = Sp(2)
                diff(3, UBound(diff, 2)) = Sp(3)
                diff(4, UBound(diff, 2)) = Sp(4)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try
        Return diff
    End Function

    'テキストファイルの差分をDIFファイルに書き込む
    Public Function WriteDiffFile(ByVal difPath As String, ByVal oldPath As String, ByVal newPath As String) As String
        ' Collects the new-side text of every written ADD and UPD row, each followed by vbCrLf;
        ' this is the function's return value.
        Dim newTyp As String = ""

        Dim strData0, strData1 As String
        Dim B0, B1 As Boolean
        Dim blin1, blin0 As Integer
        Dim diff_m1(,) As String
        Dim diff_m2(,) As String
        Dim out_flg As Boolean
        Dim oldRecCnt, vj As Integer
        Dim sw As System.IO.StreamWriter = Nothing

        Try
            ' Both sides are read with the same negated RdDfTxLines and DiffBinJudge settings; a
            ' result equal to modJUDG.BinJudgeStr marks that side as binary.
            strData0 = modJUDG.ReadTextFile(oldPath, -1 * clsEnv.Fields.RdDfTxLines, clsEnv.Fields.DiffBinJudge, blin0)
            strData1 = modJUDG.ReadTextFile(newPath, -1 * clsEnv.Fields.RdDfTxLines, clsEnv.Fields.DiffBinJudge, blin1)

            B0 = False : B1 = False

            ' A binary side is diffed as empty text, so its lines never appear in diff_m1; a
            ' placeholder <BINARY...> row is written for it instead.
            If (strData0 = modJUDG.BinJudgeStr) Then
                strData0 = ""
                B0 = True
            End If

            If (strData1 = modJUDG.BinJudgeStr) Then
                strData1 = ""
                B1 = True
            End If

            ReDim diff_m1(4, -1)

            ' Fixed mode uses DiffFitLines as the required run of equal lines (p1) with p2 = 1;
            ' auto mode searches p1 values itself.
            If Not clsEnv.Fields.DiffFitLAuto Then
                diff_m1 = TextDiff(strData0, strData1, False, clsEnv.Fields.DiffFitLines, 1, 1)
            Else
                ' Auto mode starts from a 10-line run with no character minimum (p2 = 0) as the
                ' baseline result.
                diff_m1 = TextDiff(strData0, strData1, False, 10, 0, 1)
                oldRecCnt = DiffCnt(diff_m1)

                ' Tries runs of 9 down to 1 line, keeping any result with fewer non-"===" rows;
                ' for example counts 12 (p1 = 10), 9 (p1 = 9), 11 (p1 = 8) keep the p1 = 9 result
                ' and stop at 8.
                For vj = 9 To 1 Step -1
                    diff_m2 = TextDiff(strData0, strData1, False, vj, 1, 1)
                    If oldRecCnt > DiffCnt(diff_m2) Then
                        diff_m1 = diff_m2
                        oldRecCnt = DiffCnt(diff_m2)
                    Else
                        ' Stops as soon as a shorter run produces more changed rows than the best
                        ' so far; an equal count just continues.
                        If DiffCnt(diff_m1) < DiffCnt(diff_m2) Then
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Opens with append = False, so an existing diff file is overwritten.
            sw = New System.IO.StreamWriter(difPath, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            sw.WriteLine("TYP" & clsEnv.Fields.DiffSepaChar & "OLD NO." & clsEnv.Fields.DiffSepaChar & "OLD TXT" & clsEnv.Fields.DiffSepaChar & "NEW NO." & clsEnv.Fields.DiffSepaChar & "NEW TXT")

            If (B0 = True And B1 = True) Then
                ' 新旧バイナリーファイル
                sw.WriteLine("UPD" & clsEnv.Fields.DiffSepaChar & "1" & clsEnv.Fields.DiffSepaChar & "<BINARY...>" & clsEnv.Fields.DiffSepaChar & "1" & clsEnv.Fields.DiffSepaChar & "<BINARY...>")
                ' Exit Try skips the per-line rows when both sides are binary; the Finally block
                ' still closes the writer and newTyp stays empty.
                Exit Try
            ElseIf (B0 = True) Then
                ' 旧バイナリーファイル
                sw.WriteLine("DEL" & clsEnv.Fields.DiffSepaChar & "1" & clsEnv.Fields.DiffSepaChar & "<BINARY...>" & clsEnv.Fields.DiffSepaChar & "" & clsEnv.Fields.DiffSepaChar & "")
            End If

            ' Once out_flg turns True it stays True, so only a leading stretch of rows can be
            ' suppressed.
            out_flg = False

            For vj = 1 To UBound(diff_m1, 2)
                If (out_flg = False) Then
                    ' When both blin0 and blin1 are within Math.Abs(RdDfTxLines), every row is
                    ' written; otherwise both branches below skip leading ADD and DEL rows until
                    ' the first UPD or "===" row.
                    If ((blin0 <= Math.Abs(clsEnv.Fields.RdDfTxLines))) And (blin1 <= Math.Abs(clsEnv.Fields.RdDfTxLines)) Then
                        out_flg = True
                    Else
                        If (blin0 < blin1) Then
                            If (diff_m1(0, vj) <> "DEL") Then
                                If (diff_m1(0, vj) <> "ADD") Then
                                    out_flg = True
                                End If
                            End If
                        Else
                            If (diff_m1(0, vj) <> "ADD") Then
                                If (diff_m1(0, vj) <> "DEL") Then
                                    out_flg = True
                                End If
                            End If
                        End If
                    End If
                End If

                If (out_flg = True) Then
                    sw.WriteLine(diff_m1(0, vj) & clsEnv.Fields.DiffSepaChar & diff_m1(1, vj) & clsEnv.Fields.DiffSepaChar & diff_m1(2, vj) & clsEnv.Fields.DiffSepaChar & diff_m1(3, vj) & clsEnv.Fields.DiffSepaChar & diff_m1(4, vj))

                    ' Only rows that are actually written contribute to newTyp, so suppressed
                    ' leading ADD rows are not returned.
                    If (diff_m1(0, vj) = "ADD") Or (diff_m1(0, vj) = "UPD") Then
                        newTyp = newTyp & diff_m1(4, vj) & vbCrLf
                    End If
                End If
            Next vj
            ' The new-side binary placeholder goes after the text rows, which here are all DEL
            ' rows because the new text was treated as empty.
            If (B1 = True) Then
                ' 新バイナリーファイル
                sw.WriteLine("ADD" & clsEnv.Fields.DiffSepaChar & "" & clsEnv.Fields.DiffSepaChar & "" & clsEnv.Fields.DiffSepaChar & "1" & clsEnv.Fields.DiffSepaChar & "<BINARY...>")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If sw IsNot Nothing Then sw.Close()
        End Try
        Return newTyp
    End Function

    ''' <summary>
    ''' Counts columns whose type is not "===", including column 0; for a TextDiff result that
    ''' header says "TYPE", so the count is changed rows + 1, which does not affect comparisons
    ''' between results.
    ''' </summary>
    Public Function DiffCnt(ByVal diff(,) As String) As Integer
        Dim iCnt As Integer = 0
        Dim oj As Integer

        For oj = 0 To UBound(diff, 2)
            If (diff(0, oj) <> "===") Then
                iCnt = iCnt + 1
            End If
        Next
        Return iCnt
    End Function


    '     :TextDiff            ***テキストの差分を抽出***
    '     :共     D/L          (string)     string( 0,n) == {UPD,ADD,DEL} type
    '     :     S/U          (string)     string( 1,n) == file(NO.0) No.
    '     :                                 string( 2,n) == file(NO.0) Data
    '     :                                 string( 3,n) == file(NO.1) No.
    '     :                                 string( 4,n) == file(NO.1) Data
    '     :     S/U          (String)     strData0     ::比較対象テキスト0
    '     :     S/U          (String)     strData1     ::比較対象テキスト1
    '     :     S/U          (Boolean)    blnNoSp      ::空白を無視(True)、空行は無視
    '     :     S/U          (Long)       p1,p2,p3     ::解析ｹｰｽ数(1/8/100)
    '     :                                注)p1:3以上、p2:40以上、p3:5以上は重くなる
    Public Function TextDiff(ByVal strData0 As String, ByVal strData1 As String, ByVal blnNoSp As Boolean, ByVal p1 As Long, ByVal p2 As Long, ByVal p3 As Long, Optional ByVal file0 As String = "file0PATH", Optional ByVal file1 As String = "file1PATH") As String(,)
        ' Rows 1..oldIX1 of rtn_main are filled as the loop at Rtrue advances from one anchor pair
        ' to the next; types in row 0 are assigned only after the loop, from the line numbers
        ' present.
        Dim dt0() As String
        Dim att0() As String
        Dim dt1() As String
        Dim att1() As String
        Dim ix0 As Long
        Dim ix1 As Long
        Dim fit As Collection
        Dim qi As Long
        Dim rtn_main(,) As String
        Dim oldIX0, oldIX1, nowIX0, nowIX1 As Long
        Dim lastIX As Long
        Dim i As Long
        Dim ii As Long
        Dim lastix2 As Long
        Dim lastix3 As Long
        Dim choseType As Long
        Dim oldRecCnt As Long
        Dim r_m1(,) As String
        Dim r_m2(,) As String

        On Error Resume Next

        ' Normalizing CRLF and CR to LF and then prefixing an LF puts an empty sentinel at index
        ' 0, so real lines are 1-based: "a" & vbLf & "b" & vbLf becomes {"", "a", "b"}.
        strData0 = Replace(strData0, vbCrLf, vbLf)
        strData0 = Replace(strData0, vbCr, vbLf)
        strData0 = vbLf & strData0
        dt0 = Split(strData0, vbLf)

        ' Drops the empty element left by a trailing line break; an empty input ends as the
        ' single-element array {""}, with UBound 0.
        If (dt0(UBound(dt0)) = "") Then
            ReDim Preserve dt0(UBound(dt0) - 1)
        End If

        ' With blnNoSp, comparisons use the whitespace-stripped dt0 while att0 keeps the original
        ' text for output, so lines differing only in spaces or tabs compare equal.
        If (blnNoSp = True) Then
            ReDim att0(UBound(dt0))
            For qi = 0 To UBound(att0)
                att0(qi) = dt0(qi)
                dt0(qi) = MyTrim(dt0(qi))
            Next qi
        Else
            ' Without blnNoSp, att0 and dt0 refer to the same array.
            att0 = dt0
        End If

        strData1 = Replace(strData1, vbCrLf, vbLf)
        strData1 = Replace(strData1, vbCr, vbLf)
        strData1 = vbLf & strData1
        dt1 = Split(strData1, vbLf)

        If (dt1(UBound(dt1)) = "") Then
            ReDim Preserve dt1(UBound(dt1) - 1)
        End If

        If (blnNoSp = True) Then
            ReDim att1(UBound(dt1))
            For qi = 0 To UBound(att1)
                att1(qi) = dt1(qi)
                dt1(qi) = MyTrim(dt1(qi))
            Next qi
        Else
            att1 = dt1
        End If

        ' The upper bound exceeds the worst case of every line being unmatched (one row per line
        ' of either side, plus header row 0).
        ReDim rtn_main(4, UBound(dt0) + 1 + (UBound(dt1) + 1))

        ' oldIX0 and lastIX are the last anchored line indices in dt0 and dt1; oldIX1 counts the
        ' output rows written so far.
        oldIX0 = 0 : oldIX1 = 0 : lastIX = 0

Rtrue:
        ' DoEvents keeps the calling form responsive during long comparisons.
        System.Windows.Forms.Application.DoEvents()
        ' Ends once both pointers have reached or passed the last line; a "no match" step sets
        ' them past the ends, so the next pass exits.
        If (oldIX0 >= UBound(dt0) And lastIX >= UBound(dt1)) Then
            GoTo Rfalse
        End If

        ' FitAnalysis returns candidate (old index, new index) anchor pairs after the current
        ' pointers.
        fit = FitAnalysis(dt0, dt1, oldIX0, lastIX, p1, p2, p3)
        ' These defaults (one past each end) are what an empty candidate collection leaves in
        ' effect, turning all remaining lines into gap lines.
        nowIX0 = UBound(dt0) + 1
        nowIX1 = UBound(dt1) + 1

        ' A single entry is either the only anchor found or FitAnalysis's end-of-both sentinel.
        If (fit.Count = 1) Then
            ' 発見できず
            nowIX0 = fit(1)(0)
            nowIX1 = fit(1)(1)
        ElseIf (fit.Count > 1) Then
            ' 複数発見
            ix0 = 0
            ' Picks the candidate skipping the fewest lines in total: from (0,0), candidates (3,5)
            ' cost 8 and (6,1) cost 7, so (6,1) wins; ix0 = 0 means unset because every cost is at
            ' least 2.
            For i = 1 To fit.Count
                ix1 = fit(i)(0) - oldIX0 + (fit(i)(1) - lastIX)
                If ix0 = 0 Or ix0 > ix1 Then
                    ix0 = ix1
                    nowIX0 = fit(i)(0)
                    nowIX1 = fit(i)(1)
                End If
            Next i
        End If

        ' Moves the anchor back over equal lines immediately preceding it while both gaps still
        ' contain lines, so those lines become matches instead of gap lines.
        While dt0(nowIX0 - 1) = dt1(nowIX1 - 1) And (nowIX0 - 1 - oldIX0 > 0 And nowIX1 - 1 - lastIX > 0)
            nowIX0 = nowIX0 - 1
            nowIX1 = nowIX1 - 1
        End While

        'UPDブロック判定（DEL部までの範囲が近かった場合にはまとめる）
        If (nowIX0 - 1 - oldIX0 > 0 And nowIX1 - 1 - lastIX > 0) Then
            ix0 = nowIX0 - 1 - oldIX0
            If (ix0 < nowIX1 - 1 - lastIX) Then
                ix0 = nowIX1 - 1 - lastIX
            End If
            ' Remembers the row count before this gap so the positional layout below can place
            ' both sides starting at the same row.
            oldRecCnt = oldIX1
            ReDim r_m1(4, -1)
            lastix2 = FitAnalysis2(r_m1, att0, att1, dt0, dt1, oldIX0, lastIX, nowIX0, nowIX1, p1, p2, p3)
            ReDim r_m2(4, -1)
            lastix3 = FitAnalysis2(r_m2, att1, att0, dt1, dt0, lastIX, oldIX0, nowIX1, nowIX0, p1, p2, p3)
            choseType = 0
            ' Old-driven r_m1 wins on fewer rows, or equal rows with at least as many paired
            ' lines; e.g. gaps 4 and 2 give ix0 = 4, so a 5-row r_m1 is accepted (6 ≥ 5) and a
            ' 7-row one is not.
            If (UBound(r_m1, 2) < UBound(r_m2, 2)) Or (UBound(r_m1, 2) = UBound(r_m2, 2) And lastix2 >= lastix3) Then
                If (ix0 * 1.5 >= UBound(r_m1, 2)) Then
                    choseType = 1
                End If
            ElseIf (ix0 * 1.5 >= UBound(r_m2, 2)) Then
                choseType = 2
            End If
            If (choseType = 1) Then
                For ii = 1 To UBound(r_m1, 2)
                    oldIX1 = oldIX1 + 1
                    rtn_main(1, oldIX1) = r_m1(1, ii)
                    rtn_main(2, oldIX1) = r_m1(2, ii)
                    rtn_main(3, oldIX1) = r_m1(3, ii)
                    rtn_main(4, oldIX1) = r_m1(4, ii)
                Next ii
            ElseIf (choseType = 2) Then
                For ii = 1 To UBound(r_m2, 2)
                    oldIX1 = oldIX1 + 1
                    ' r_m2 was built with the sides swapped, so its columns are swapped back here.
                    rtn_main(1, oldIX1) = r_m2(3, ii)
                    rtn_main(2, oldIX1) = r_m2(4, ii)
                    rtn_main(3, oldIX1) = r_m2(1, ii)
                    rtn_main(4, oldIX1) = r_m2(2, ii)
                Next ii
            Else
                ' Fallback: old gap lines and new gap lines are paired by position, e.g. gaps of 2
                ' and 3 give rows (o1,n1), (o2,n2), (-,n3), typed later as UPD, UPD, ADD.
                For ii = oldIX0 + 1 To nowIX0 - 1
                    oldIX1 = oldIX1 + 1

                    rtn_main(1, oldRecCnt + (ii - oldIX0)) = CStr(ii)
                    rtn_main(2, oldRecCnt + (ii - oldIX0)) = att0(ii)
                Next ii

                For ii = lastIX + 1 To nowIX1 - 1
                    ' Row count grows only to the longer of the two gaps, since the new side
                    ' reuses rows already opened by old lines.
                    If (oldIX1 < oldRecCnt + (ii - lastIX)) Then oldIX1 = oldIX1 + 1

                    rtn_main(3, oldRecCnt + (ii - lastIX)) = CStr(ii)
                    rtn_main(4, oldRecCnt + (ii - lastIX)) = att1(ii)
                Next ii
            End If
        ElseIf (nowIX0 - 1 - oldIX0 > 0 And (nowIX1 - 1 - lastIX <= 0)) Then
            ' Only the old side has gap lines, so each becomes a row with empty new columns (typed
            ' DEL).
            For ii = oldIX0 + 1 To nowIX0 - 1
                oldIX1 = oldIX1 + 1
                rtn_main(1, oldIX1) = CStr(ii)
                rtn_main(2, oldIX1) = att0(ii)
            Next ii
        ElseIf (nowIX0 - 1 - oldIX0 <= 0 And (nowIX1 - 1 - lastIX > 0)) Then
            ' Only the new side has gap lines, so each becomes a row with empty old columns (typed
            ' ADD).
            For ii = lastIX + 1 To nowIX1 - 1
                oldIX1 = oldIX1 + 1
                rtn_main(3, oldIX1) = CStr(ii)
                rtn_main(4, oldIX1) = att1(ii)
            Next ii
        End If

        ' Writes the anchor line itself as a paired row; the following equal lines are picked up
        ' one per pass, since FitAnalysis then matches the very next pair directly.
        If (nowIX0 <= UBound(dt0) And nowIX1 <= UBound(dt1)) Then
            oldIX1 = oldIX1 + 1
            rtn_main(1, oldIX1) = CStr(nowIX0)
            rtn_main(2, oldIX1) = att0(nowIX0)
            rtn_main(3, oldIX1) = CStr(nowIX1)
            rtn_main(4, oldIX1) = att1(nowIX1)
        End If
        oldIX0 = nowIX0 : lastIX = nowIX1
        GoTo Rtrue
Rfalse:

        ' Row 0 becomes a header naming the two inputs through file0 and file1.
        rtn_main(0, 0) = "TYPE"
        rtn_main(1, 0) = "NO."
        rtn_main(2, 0) = file0
        rtn_main(3, 0) = "NO."
        rtn_main(4, 0) = file1
        ' Types derive from the filled columns: no old number means ADD, no new number means DEL,
        ' and paired lines are UPD only if their compared (possibly stripped) text differs.
        For i = 1 To oldIX1
            rtn_main(0, i) = "==="
            If (rtn_main(1, i) = "") Then
                rtn_main(0, i) = "ADD"
            ElseIf (rtn_main(3, i) = "") Then
                rtn_main(0, i) = "DEL"
            ElseIf (dt0(CInt(rtn_main(1, i))) <> dt1(CInt(rtn_main(3, i)))) Then
                rtn_main(0, i) = "UPD"
            End If
        Next i

        ' Trims the spare capacity reserved at the start.
        ReDim Preserve rtn_main(4, oldIX1)

        TextDiff = rtn_main

    End Function

    '     :FitAnalysis         ***一致するデータを見つける***
    '     :     D/L          (Vari As)    Collection::(0,n)は元データ(UBound==最大/
    '     :                                Count==最大+1) (1,n)は対象データ
    '     :     S/U          (string)     dataOLD   :::元データ
    '     :     S/U          (string)     dataNEW   :::対象データ
    '     :     S/U          (long)       sumi0     :::元データの参照当初ポインタ
    '     :     S/U          (long)       sumi1     :::対象データの参照当初ポインタ
    '     :     S/U          (long)       p1        :::解析ｹｰｽ数
    '     :     S/U          (long)       p2        :::解析文字列とみなす文字数
    '     :     S/U          (long)       p3        :::近似ﾊﾟﾀｰﾝ検索抜き取り数
    '     :                                 注)p1:3以上、p2:40以上、p3:5以上は重くなる
    Private Function FitAnalysis(ByRef fdata0() As String, ByRef fdata1() As String, ByVal sumi0 As Long, ByVal sumi1 As Long, ByVal p1 As Long, ByVal p2 As Long, ByVal p3 As Long) As Collection
        Dim i As Long
        Dim ii As Long
        Dim i2 As Long
        Dim bf As Boolean
        Dim bf0 As Boolean
        Dim bf1 As Boolean
        Dim lastrec As Long
        Dim cse0(1) As Object
        Dim rtn As Collection
        Dim s1 As String

        On Error Resume Next
        ' The first entry is a sentinel one past both ends; it survives only if no comparison was
        ' made, i.e. one side had no lines left.
        rtn = New Collection
        cse0(0) = UBound(fdata0) + 1
        cse0(1) = UBound(fdata1) + 1
        rtn.Add(cse0.Clone())

        ' bf records that the first compared pair differed, and bf0 that some equal pair was seen
        ' while searching.
        bf = False : bf0 = False : lastrec = 0

        For i = sumi0 + 1 To UBound(fdata0)
            System.Windows.Forms.Application.DoEvents()
            For i2 = sumi1 + 1 To UBound(fdata1)
                If bf = True Then
                    If fdata0(i + 0) = fdata1(i2 + 0) Then
                        s1 = fdata0(i + 0)

                        bf1 = False : bf0 = True

                        ' Accepts an equal pair only if at least p1 consecutive lines match and
                        ' their joined text reaches p2 characters (joining further equal lines if
                        ' needed), or the run reaches the end of the old lines; up to 99 lines are
                        ' checked.
                        For ii = 1 To 99
                            If (ii >= p1 And Len(s1) >= p2) Or i + ii > UBound(fdata0) Then
                                bf1 = True
                                Exit For
                            End If
                            ' Running off the end of the new lines first rejects the candidate.
                            If (i + ii > UBound(fdata0)) Or (i2 + ii > UBound(fdata1)) Then
                                Exit For
                            End If
                            If (fdata0(i + ii) <> fdata1(i2 + ii)) Then
                                Exit For
                            End If
                            If (Len(s1) < p2) Then
                                s1 = s1 & fdata0(i + ii)
                            End If
                        Next ii

                        If (bf1 = True) Then
                            cse0(0) = i
                            cse0(1) = i2
                            rtn.Add(cse0.Clone())
                            Exit For
                        End If
                    End If
                Else
                    ' Only the very first comparison normally takes this path: it discards the
                    ' sentinel and, if the two next lines are equal, returns that pair as the
                    ' anchor without a run check.
                    rtn = New Collection

                    If (fdata0(i) = fdata1(i2)) Then
                        cse0(0) = i
                        cse0(1) = i2
                        rtn.Add(cse0.Clone())
                        Exit For
                    Else
                        bf = True
                    End If
                End If
            Next i2
            ' Stops after p3 candidates have been collected by this pass, one per old line at
            ' most.
            If (rtn.Count - lastrec >= p3) Then
                Exit For
            End If
        Next i

        lastrec = rtn.Count

        ' Second pass scans new lines in the outer loop, so candidates are also gathered from the
        ' new side's order; it runs only after an initial mismatch and at least one equal pair.
        If (bf = True And bf0 = True) Then
            For i2 = sumi1 + 1 To UBound(fdata1)
                System.Windows.Forms.Application.DoEvents()
                For i = sumi0 + 1 To UBound(fdata0)
                    If fdata0(i + 0) = fdata1(i2 + 0) Then
                        s1 = fdata0(i + 0)
                        bf1 = False
                        For ii = 1 To 99
                            ' In this pass reaching the end of the new lines is what accepts a
                            ' run.
                            If (ii >= p1 And Len(s1) >= p2) Or i2 + ii > UBound(fdata1) Then
                                bf1 = True
                                Exit For
                            End If
                            If (i + ii > UBound(fdata0)) Or (i2 + ii > UBound(fdata1)) Then
                                Exit For
                            End If
                            If (fdata0(i + ii) <> fdata1(i2 + ii)) Then
                                Exit For
                            End If
                            If (Len(s1) < p2) Then
                                s1 = s1 & fdata0(i + ii)
                            End If
                        Next ii
                        If (bf1 = True) Then
                            cse0(0) = i
                            cse0(1) = i2
                            rtn.Add(cse0.Clone())
                            Exit For
                        End If
                    End If
                Next i

                If (rtn.Count - lastrec >= p3) Then
                    Exit For
                End If
            Next i2
        End If

        FitAnalysis = rtn

    End Function

    '     :FitAnalysis2        ***一致しないデータのイメージを設定する***
    '     :     D/L          (long)       FitAnalysis2:::一致しない件数
    '     :     D/L          (string 1)   rtn(1,n)  ::file(NO.0) No. 格納
    '     :                                rtn(2,n)  ::file(NO.0) Data 格納
    '     :                                rtn(3,n)  ::file(NO.1) No. 格納
    '     :                                rtn(4,n)  ::file(NO.1) Data 格納
    '     :     S/U          (string)     fdisp0(n) ::元データ
    '     :     S/U          (string)     fdisp1(n) ::対象データ
    '     :     S/U          (string)     fdata0(n) ::元データ(半角スペース・タブ・改行が除外)
    '     :     S/U          (string)     fdata1(n) ::対象データ(半角スペース・タブ・改行が除外)
    '     :     S/U          (long)       sumi0     ::元データのポインタ
    '     :     S/U          (long)       sumi1     ::対象データのポインタ
    '     :     S/U          (long)       fit0      ::一致する元データのポインタ
    '     :     S/U          (long)       fit1      ::一致する対象データのポインタ
    '     :     S/U          (long)       p1        ::解析ｹｰｽ数
    '     :     S/U          (long)       p2        ::解析文字列とみなす文字数
    '     :     S/U          (long)       p3        ::近似ﾊﾟﾀｰﾝ検索抜き取り数
    '     :                                 注)p1:3以上、p2:40以上、p3:5以上は重くなる
    Private Function FitAnalysis2(ByRef rtn(,) As String, ByRef fdisp0() As String, ByRef fdisp1() As String, ByRef fdata0() As String, ByRef fdata1() As String, ByVal sumi0 As Long, ByVal sumi1 As Long, ByVal fit0 As Long, ByVal fit1 As Long, ByVal p1 As Long, ByVal p2 As Long, ByVal p3 As Long) As Long
        Dim i As Long
        Dim i2 As Long
        Dim sumj As Long
        Dim sum0 As Long
        Dim sumi As Long
        Dim sumk As Long
        Dim bf As Boolean

        On Error Resume Next

        FitAnalysis2 = 0

        ' Sized for the worst case of no pairing: one row per gap line on either side.
        ReDim rtn(4, CType((fit0 - sumi0 - 1) + (fit1 - sumi1 - 1), Integer))
        ' sum0 is rows used, sumi the row of the last paired line, and sumk the last new-side
        ' index consumed.
        sum0 = 0 : sumi = 0
        sumk = sumi1
        For i = sumi0 + 1 To fit0 - 1
            System.Windows.Forms.Application.DoEvents()
            bf = True

            ' Pairing is skipped only when p1 <= 1 and p2 <= 0; then every old line gets its own
            ' row and new lines are laid alongside from row 1.
            If (p1 > 1) Or (p2 > 0) Then
                For i2 = sumk + 1 To fit1 - 1
                    ' Anchors on a single equal line; empty lines are never used, so blank lines
                    ' cannot pull the layout out of step.
                    If fdata0(i) <> "" And fdata0(i) = fdata1(i2) Then
                        ' New lines skipped before the pair fill the new columns of rows after the
                        ' last pair, beside unpaired old lines, adding rows only when they
                        ' outnumber them; e.g. old a,b,c against new x,b,y,z gives (a,x), (b,b),
                        ' (c,y), (-,z) and returns 1.
                        For sumj = sumk + 1 To i2 - 1
                            If (sum0 < sumi + (sumj - sumk)) Then
                                sum0 = sum0 + 1
                            End If
                            rtn(3, sumi + (sumj - sumk)) = CStr(sumj)
                            rtn(4, sumi + (sumj - sumk)) = fdisp1(sumj)
                        Next sumj
                        FitAnalysis2 = FitAnalysis2 + 1
                        sum0 = sum0 + 1
                        rtn(1, sum0) = CStr(i)
                        rtn(2, sum0) = fdisp0(i)
                        rtn(3, sum0) = CStr(i2)
                        rtn(4, sum0) = fdisp1(i2)
                        sumi = sum0
                        sumk = i2
                        bf = False
                        Exit For
                    End If
                Next i2
            End If

            ' An old line with no later equal new line gets a row with empty new columns.
            If (bf = True) Then
                sum0 = sum0 + 1
                rtn(1, sum0) = CStr(i)
                rtn(2, sum0) = fdisp0(i)
            End If
        Next i

        ' Remaining new lines after the last pair are laid beside trailing unpaired old lines,
        ' adding rows as needed.
        For i2 = sumk + 1 To fit1 - 1
            If (sum0 < sumi + (i2 - sumk)) Then
                sum0 = sum0 + 1
            End If
            rtn(3, sumi + (i2 - sumk)) = CStr(i2)
            rtn(4, sumi + (i2 - sumk)) = fdisp1(i2)
        Next i2

        ' Trims to the rows used; the function's value is the number of paired lines, used by
        ' TextDiff as a tiebreak.
        ReDim Preserve rtn(4, sum0)
    End Function

    Private Function MyTrim(ByVal str As String) As String
        ' Removes every half-width space, full-width space and tab anywhere in the line, not just
        ' at its ends.
        str = Replace(str, " ", "")
        str = Replace(str, "　", "")
        MyTrim = Replace(str, vbTab, "")
    End Function

End Module
