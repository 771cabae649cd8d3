''' <summary>
''' A DataGridView that keeps its column widths from one run to the next in clsFormInfo's
''' WindowInfo array, stored under "form_grid" so the form's own size file is left alone.
''' </summary>
Public Class clsDataGridView
    Inherits System.Windows.Forms.DataGridView

    Private Function InfoName() As String
        Return Me.FindForm().Name & "_" & Me.Name
    End Function

    Public Sub ReadColWidths()
        Dim frmLeft, frmTop, frmWidth, frmHeight As Integer
        Dim WinState As FormWindowState
        Dim widths() As String = Nothing
        With New clsFormInfo
            .ReadFromSize(InfoName(), frmLeft, frmTop, frmWidth, frmHeight, WinState, widths)
        End With
        For idx As Integer = 0 To Math.Min(widths.Length, Me.Columns.Count) - 1
            If Val(widths(idx)) > 0 Then
                Me.Columns(idx).Width = CInt(Val(widths(idx)))
            End If
        Next
    End Sub

    Public Sub SaveColWidths()
        Dim widths(Me.Columns.Count - 1) As String
        For idx As Integer = 0 To Me.Columns.Count - 1
            widths(idx) = CStr(Me.Columns(idx).Width)
        Next
        With New clsFormInfo
            .SaveFromSize(InfoName(), 0, 0, 0, 0, FormWindowState.Normal, widths)
        End With
    End Sub
End Class
