''' <summary>
''' Compares two file listings by walking them together like a merge join and returns one tagged row
''' per added, deleted or updated file, plus unchanged rows when asked. Each listing is an array of
''' tab-separated name, date and size rows. Both inputs must be sorted by the same case-insensitive
''' name comparison used here; otherwise a matching name is missed and reported as a DEL and an ADD.
''' </summary>
Public Class clsFolderCompare
    '-----------------------------------------------------------------------------
    '   比較処理
    '        IN:       String() リスト1
    '        IN:       String() リスト2
    '        IN:       Integer  比較判断フラグ(1:更新日時、2:サイズ)の論理和から、比較対象を設定
    '        IN:      Boolean   異動なしの行を省略するかのフラグ
    '        IN:       Integer  更新日時の許容誤差秒数
    '       OUT:       String() リスト3
    '             追加、更新、削除はリスト2を前提
    '-----------------------------------------------------------------------------
    Public Function FolderCompare(ByVal flist1() As String, ByVal flist2() As String,
                             Optional ByVal dsf As Integer = 3,
                             Optional ByVal saf As Boolean = True,
                             Optional ByVal dtg As Integer = 0) As String()
        '   取得一覧のテンポラリ用変数宣言
        Try
            ' The result array starts empty (Length 0) and grows by one element per emitted row
            ' through ReDim Preserve. Two identical lists with saf True therefore return an empty
            ' array, and two empty lists do too.
            Dim flist3(-1) As String                                    '比較結果配列(-1は項目無し)
            '   開始の現在のカウント
            Dim lp1count, lp2count As Long
            ' lp1count and lp2count index flist1 and flist2. Each pass advances one or both, so
            ' the loop ends after at most flist1.Length + flist2.Length passes. A Nothing input
            ' fails on its Length.
            lp1count = 0
            lp2count = 0
            '   ２つのリストの中身を比較
            Do
                ' Both buffers start as three empty strings, so the side not read on a pass
                ' formats as empty fields in the output row.
                Dim flist1vw() As String = {"", "", ""}                     '取得一覧(バッファ)
                Dim flist2vw() As String = {"", "", ""}
                Dim compareResult As Integer = 0                            '異動なし:0、追加:1、削除:2、更新:3
                '   リストの最後まで比較が終わっているかのチェック
                If lp1count >= flist1.Length Then                           'リスト1が終わっている
                    If lp2count >= flist2.Length Then                       'リスト2が終わっている
                        Exit Do                                                 'どちらも終わっているため、全体を終了
                    Else                                                    'リスト2のみ終わっていない
                        ' Once list 1 is used up, every remaining list 2 row is an addition.
                        ' Appending two tabs before Split guarantees at least three fields, so a
                        ' row holding only a name gives an empty date and size instead of an index
                        ' error.
                        flist2vw = Split(flist2(CInt(lp2count)) & vbTab & vbTab, vbTab)
                        compareResult = 1
                    End If
                Else                                                        'リストー1が終わっていない
                    If lp2count >= flist2.Length Then                       'リスト2が終わっている
                        If lp1count >= flist1.Length Then                       'リスト1が終わっている
                            Exit Do
                        Else                                                    'リスト1のみ終わっていない
                            ' Once list 2 is used up, every remaining list 1 row is a deletion.
                            flist1vw = Split(flist1(CInt(lp1count)) & vbTab & vbTab, vbTab)
                            compareResult = 2
                        End If
                    Else                                                    'どちらも終わっていない
                        '   比較バッファへの格納
                        flist1vw = Split(flist1(CInt(lp1count)) & vbTab & vbTab, vbTab)
                        flist2vw = Split(flist2(CInt(lp2count)) & vbTab & vbTab, vbTab)
                        '   存在比較
                        If String.Compare(flist1vw(0).ToLower, flist2vw(0).ToLower) > 0 Then
                            ' Names are compared lowercased, so case alone never separates two
                            ' entries. A list 1 name sorting after the list 2 name means the list
                            ' 2 name has no match in list 1 and is an addition; the reverse is a
                            ' deletion. For list1 {a, c} and list2 {b, c}: a before b gives DEL a,
                            ' c after b gives ADD b, and c equals c goes on to the date and size
                            ' checks.
                            compareResult = 1
                        ElseIf String.Compare(flist1vw(0).ToLower, flist2vw(0).ToLower) < 0 Then
                            compareResult = 2
                        Else
                            ''   選択フラグの更新日時判断
                            If compareResult = 0 AndAlso (dsf And 1) = 1 Then
                                ' An unparsable date becomes Date.MinValue and is treated as
                                ' missing. A date missing on both sides counts as no change; a
                                ' date missing on only one side counts as an update.
                                Dim lp1date As Date = Date.MinValue
                                Dim lp2date As Date = Date.MinValue
                                If IsDate(flist1vw(1)) Then lp1date = CDate(flist1vw(1))
                                If IsDate(flist2vw(1)) Then lp2date = CDate(flist2vw(1))
                                If lp1date = Date.MinValue And lp2date = Date.MinValue Then
                                    'どちらも日付なし。
                                ElseIf lp1date = Date.MinValue And lp2date <> Date.MinValue Then
                                    compareResult = 3
                                ElseIf lp1date <> Date.MinValue And lp2date = Date.MinValue Then
                                    compareResult = 3
                                ElseIf lp1date.AddSeconds(-dtg) > lp2date Or lp1date.AddSeconds(dtg) < lp2date Then
                                    compareResult = 3
                                End If
                            End If
                            ''   選択フラグのサイズ判断
                            If compareResult = 0 AndAlso (dsf And 2) = 2 Then
                                ' -1 marks a size that is not numeric, so a parsed negative size
                                ' is also treated as unknown. A size unknown on both sides counts
                                ' as unchanged and unknown on one side as an update; otherwise any
                                ' difference in value is an update.
                                Dim lp1size As Long = -1
                                Dim lp2size As Long = -1
                                If IsNumeric(flist1vw(2)) Then lp1size = CLng(flist1vw(2))
                                If IsNumeric(flist2vw(2)) Then lp2size = CLng(flist2vw(2))
                                If lp1size < 0 And lp2size < 0 Then
                                    'どちらも不明なので何もしない
                                ElseIf lp1size < 0 And lp2size >= 0 Then
                                    compareResult = 3
                                ElseIf lp1size >= 0 And lp2size < 0 Then
                                    compareResult = 3
                                ElseIf lp1size <> lp2size Then
                                    compareResult = 3
                                End If
                            End If
                        End If
                    End If
                End If
                '   比較結果バッファへ出力する
                Dim lp1flvw As String = flist1vw(0)
                ' Every output row has six tab-separated fields: tag, name, list 1 date, list 2
                ' date, list 1 size, list 2 size. The side that has no row leaves its two fields
                ' empty.
                Dim lp1dtvw As String = flist1vw(1)
                Dim lp2dtvw As String = flist2vw(1)
                Dim lp1szvw As String = flist1vw(2)
                Dim lp2szvw As String = flist2vw(2)
                If compareResult = 0 Then
                    ' With saf False, unchanged rows are kept with the tag "___" rather than
                    ' ADU_NON.
                    If saf = False Then
                        ReDim Preserve flist3(flist3.Length)
                        Dim strvw As String = lp1flvw & vbTab & lp1dtvw & vbTab & lp2dtvw & vbTab & lp1szvw & vbTab & lp2szvw
                        flist3(flist3.Length - 1) = "___" & vbTab & strvw
                    End If
                    ' Both lists advance because the same name was matched on each side.
                    lp1count += 1                                           'リストのカウントを加算
                    lp2count += 1
                ElseIf compareResult = 1 Then
                    ReDim Preserve flist3(flist3.Length)
                    ' The name comes from list 2, because on this pass list 1's buffer holds a
                    ' later name or is empty.
                    lp1flvw = flist2vw(0)
                    Dim strvw As String = lp1flvw & vbTab & vbTab & lp2dtvw & vbTab & vbTab & lp2szvw
                    flist3(flist3.Length - 1) = clsEnv.ADU_ADD & vbTab & strvw
                    ' Only list 2 advances, so the current list 1 row is compared again against
                    ' the next list 2 row.
                    lp2count += 1
                ElseIf compareResult = 2 Then
                    ReDim Preserve flist3(flist3.Length)
                    Dim strvw As String = lp1flvw & vbTab & lp1dtvw & vbTab & vbTab & lp1szvw & vbTab
                    flist3(flist3.Length - 1) = clsEnv.ADU_DEL & vbTab & strvw
                    ' Only list 1 advances, so the current list 2 row waits for the next list 1
                    ' row.
                    lp1count += 1
                ElseIf compareResult = 3 Then
                    ReDim Preserve flist3(flist3.Length)
                    Dim strvw As String = lp1flvw & vbTab & lp1dtvw & vbTab & lp2dtvw & vbTab & lp1szvw & vbTab & lp2szvw
                    flist3(flist3.Length - 1) = clsEnv.ADU_UPD & vbTab & strvw
                    ' Both lists advance because an update pairs one row from each side.
                    lp1count += 1
                    lp2count += 1
                End If
            Loop
            Return flist3
        Catch ex As Exception
            Throw ex
        End Try
        '-----------------------------------------------------------------------------
    End Function
End Class
