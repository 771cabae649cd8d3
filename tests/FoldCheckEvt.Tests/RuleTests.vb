''' <summary>The rules the folder check rests on: what FolderCompare calls a change, and the keyword expression.</summary>
Public Class RuleTests
    Private Shared Function Compare(ByVal dsf As Integer, ByVal before As String, ByVal after As String) As String()
        ' Each record is path, timestamp and size separated by tabs, and only the leading change
        ' kind of each result line is kept.
        Return New clsFolderCompare().FolderCompare({before}, {after}, dsf, True, 0).Select(Function(l) l.Split(ControlChars.Tab)(0)).ToArray()
    End Function

    Public Sub TestCompareByDateOnlyOrSizeOnly()
        Dim a As String = "/w/a.txt" & vbTab & "2024/01/01 10:00:00" & vbTab & "5"
        Dim newerSameSize As String = "/w/a.txt" & vbTab & "2024/01/01 10:05:00" & vbTab & "5"
        Dim sameTimeBigger As String = "/w/a.txt" & vbTab & "2024/01/01 10:00:00" & vbTab & "9"
        ' With dsf 1 only the timestamp counts, with 2 only the size; with 3 a renamed file shows
        ' as DEL of the old path and then ADD of the new one.
        Assert.Equal({"UPD"}, Compare(1, a, newerSameSize))
        Assert.Empty(Compare(1, a, sameTimeBigger))
        Assert.Empty(Compare(2, a, newerSameSize))
        Assert.Equal({"UPD"}, Compare(2, a, sameTimeBigger))
        ' Sizes beyond Int32, 3000000000 against 3000000001, still compare as different, and an
        ' empty timestamp does not stop the size comparison.
        Assert.Equal({"UPD"}, Compare(2, "/w/a.txt" & vbTab & vbTab & "3000000000", "/w/a.txt" & vbTab & vbTab & "3000000001"))
        Assert.Equal({"DEL", "ADD"}, Compare(3, a, "/w/b.txt" & vbTab & "2024/01/01 10:00:00" & vbTab & "5"))
    End Sub

    Public Sub TestKeywordAndOrParentheses()
        ' CheckKeyword is private to clsFolderList, so it is called through reflection on a
        ' clsWinFolderList instance.
        Dim check As Reflection.MethodInfo = GetType(clsFolderList).GetMethod("CheckKeyword", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim list As New clsWinFolderList
        Dim matches = Function(text As String, key As String) CBool(check.Invoke(list, New Object() {text, key}))
        ' Space-separated words must all appear, OR needs either side, and parentheses group, so
        ' "(alpha OR beta) gamma" needs gamma plus alpha or beta.
        Assert.True(matches("alpha beta", "alpha beta"))
        Assert.False(matches("alpha", "alpha beta"))
        Assert.True(matches("beta", "alpha OR beta"))
        Assert.False(matches("alpha", "gamma or delta"))
        Assert.True(matches("beta gamma", "(alpha OR beta) gamma"))
        Assert.False(matches("beta", "(alpha OR beta) gamma"))
        Assert.True(matches("delta", "gamma OR (alpha delta) OR delta"))
    End Sub
End Class
