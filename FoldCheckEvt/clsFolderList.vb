''' <summary>
''' Base for folder sources: subclasses list a folder's files, copy its contents into a temporary
''' directory, duplicate it and release resources, while the base supplies keyword matching that
''' subclasses can call. CheckKeyword turns a search expression into tokens and hands them to
''' CheckKeyword_Sub. That function walks the tokens left to right, recursing at each opening
''' parenthesis and resuming after the matching closing one. The two share the token array and pass
''' the closing position back through idx2. AND and OR have equal precedence, so only parentheses
''' group terms.
''' </summary>
Public MustInherit Class clsFolderList

    '***************************************************************
    'フォルダ内のリストを返す
    '***************************************************************
    Public MustOverride Function GetFolderList(ByVal ipath As String, ByVal ext As String, _
                                               ByVal sfd As Boolean, ByVal abf As Boolean, _
                                                Optional ByVal uid As String = "", _
                                                Optional ByVal psw As String = "", _
                                                Optional ByVal psv As Boolean = False) As String()

    '***************************************************************
    'フォルダの中身を一時ディレクトリに展開
    '***************************************************************
    Public MustOverride Function GetTempFile(ByVal rtp As String, ByRef strcp() As String, _
                                             ByVal dnm As String, ByVal key As String, _
                                             ByVal oldF As Boolean, ByVal newF As Boolean, _
                                             ByVal zipF As Boolean, ByVal difF As Boolean, _
                                             ByVal bakF As Boolean, _
                                             ByRef oldC As String, ByRef newC As String, _
                                             ByRef zipC As String, ByRef difC As String) As Boolean

    '***************************************************************
    'フォルダを複製する
    '***************************************************************
    Public MustOverride Sub BackUp(ByVal rtp As String, ByVal dtp As String, ByRef fcomp() As String)

    '***************************************************************
    'クローズ処理
    '***************************************************************
    Public MustOverride Sub Close()

    '***************************************************************
    'キーワードのチェック
    '***************************************************************
    Protected Function CheckKeyword(ByVal str As String, _
                                    ByVal key As String) As Boolean

        '括弧の前後に空白を入れる
        key = key.Replace("(", " ( ")
        ' Padding the parentheses makes them separate tokens after the split, so "(a" becomes "("
        ' and "a" rather than one search term that contains a bracket.
        key = key.Replace(")", " ) ")

        '空白を１つにする
        While key.IndexOf("  ") >= 0
            ' One Replace pass only halves a run of spaces, so the loop repeats until no double
            ' space is left; otherwise Split would produce empty tokens, and empty tokens count as
            ' matches.
            key = key.Replace("  ", " ")
        End While
        key = key.Trim()

        ' An empty key splits into a single empty token, which CheckKeyword_Sub treats as a match,
        ' so an empty expression accepts every string.
        Dim key_a() As String = Split(key, " ")

        Dim resF As Boolean
        Dim idx1 As Integer = 0
        Dim idx2 As Integer
        ' idx2 only receives the end position from the recursive walk; the top-level result does
        ' not use it.
        resF = CheckKeyword_Sub(str, key_a, idx1, idx2)

        Return resF

    End Function
    ''' <summary>
    ''' Evaluates from idx1 strictly left to right, so "a OR b AND c" means (a OR b) AND c. It
    ''' returns at the first ")" with idx2 set to that index, or at the end with idx2 set to the
    ''' last index; a ")" without a matching "(" therefore ends evaluation and later tokens are
    ''' ignored.
    ''' </summary>
    Private Function CheckKeyword_Sub(ByVal str As String, _
                                      ByVal ary() As String, _
                                      ByRef idx1 As Integer, _
                                      ByRef idx2 As Integer) As Boolean

        Dim resF As Boolean = True
        ' orFlg is the operator for the next operand and resets to AND after each operand, so two
        ' terms with no operator between them are ANDed.
        Dim orFlg As Boolean = False

        Dim i As Integer
        For i = idx1 To UBound(ary)

            ' Operators compare case-insensitively, but terms are matched case-sensitively by
            ' IndexOf below.
            If ary(i).ToUpper = "AND" Then
                orFlg = False

            ElseIf ary(i).ToUpper = "OR" Then
                orFlg = True

            ElseIf ary(i).ToUpper = ")" Then
                idx2 = i
                Return resF

            ElseIf ary(i).ToUpper = "(" Then
                ' Example: str "abc", key "x OR (a AND b)" gives tokens x, OR, (, a, AND, b, ).
                ' Here x is false, and the group starting at index 3 is true and returns with idx2
                ' = 6. False OR true gives True.
                Dim resF2 As Boolean = Me.CheckKeyword_Sub(str, ary, i + 1, idx2)
                ' The first operand at this level has no left side, so its value is taken as is.
                If i = idx1 Then
                    resF = resF2
                Else
                    Dim grF As Boolean = resF
                    resF = False
                    If orFlg = True Then
                        If grF = True Or resF2 = True Then
                            resF = True
                        End If
                    Else
                        If grF = True And resF2 = True Then
                            resF = True
                        End If
                    End If
                End If

                ' Jumps to the closing parenthesis so that Next resumes after it; without this the
                ' group's tokens would be evaluated again at this level.
                i = idx2
                orFlg = False

            Else
                Dim resF2 As Boolean = False
                ' A term matches if it occurs anywhere in str, including inside a longer word.
                If ary(i) = "" Or str.IndexOf(ary(i)) >= 0 Then
                    resF2 = True
                End If

                If i = idx1 Then
                    resF = resF2
                Else
                    Dim grF As Boolean = resF
                    resF = False
                    If orFlg = True Then
                        If grF = True Or resF2 = True Then
                            resF = True
                        End If
                    Else
                        If grF = True And resF2 = True Then
                            resF = True
                        End If
                    End If
                End If

                orFlg = False

            End If

        Next i

        idx2 = UBound(ary)
        Return resF

    End Function

End Class
