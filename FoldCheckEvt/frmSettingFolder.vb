' Runs the settings window for the list of watched folders or files: a grid mirrors the parallel
' ChkFold* arrays in clsEnv.Fields, and a panel of text boxes and check boxes edits the selected
' entry. DspList fills the grid from the arrays and loads the selected row into the panel through
' dgvList_CurrentCellChanged. Add and Update pass the panel through SetList, which normalizes it
' and writes one grid row; SaveList then rebuilds the arrays and the main form's two menus and
' calls clsEnv.serialize. EventOkFlag is cleared whenever code fills controls, so only user
' changes raise FolEditFlag, and FolEditFlag triggers a discard prompt before switching rows or
' closing. When an entry's PTH, SYN, EXT or SFD value changes, or the entry is deleted, or the
' form closes with it unchecked, its cached data under AppPath Dat is removed.
Imports System.Diagnostics


Public Class frmSettingFolder

    ''' <summary>
    ''' The cell whose row was last loaded into the edit panel. dgvList_CurrentCellChanged compares
    ''' its RowIndex with the new current row to tell a real row change from a column move, and
    ''' tmrRowBak_Tick selects it again when the user refuses to discard edits. DspList sets it to
    ''' Nothing so the next call always reloads the panel.
    ''' </summary>
    Dim CurCell As DataGridViewCell = Nothing
    ''' <summary>
    ''' True only while control change events come from the user. Code clears it before it fills
    ''' controls and restores it afterwards, so programmatic changes neither set FolEditFlag nor
    ''' show balloon tips.
    ''' </summary>
    Dim EventOkFlag As Boolean = False
    ''' <summary>
    ''' True when the edit panel holds changes not yet written to the grid by Add or Update.
    ''' FormClosing and row changes ask before discarding them; SetList and btnDel clear it before
    ''' they redraw the grid.
    ''' </summary>
    Dim FolEditFlag As Boolean = False

    ''' <summary>
    ''' load
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSettingFolder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CN As String
        Dim FN As String
        ' Frame 0 of this trace is the running method, so CN and FN give its class full name and
        ' method name, which SystemError shows as the error location; every handler that reports
        ' through SystemError builds them the same way.
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name

        Try

            ' Cleared first so the defaults below do not count as user edits; the Finally block
            ' sets it back to True.
            EventOkFlag = False
            txtPTH.Text = ""
            txtUID.Text = ""
            txtPSW.Text = ""
            chkPSV.Checked = False
            txtEXT.Text = ""
            chkSFD.Checked = False
            ' The four ADU boxes and the two DSF boxes start checked, so a new entry by default
            ' has all ADU tokens and a DSF value of 3 unless the user clears some.
            chkADUADD.Checked = True
            chkADUUPD.Checked = True
            chkADUDEL.Checked = True
            chkADUNON.Checked = True
            chkDSFDATE.Checked = True
            chkDSFSIZE.Checked = True
            txtKWD.Text = ""
            chkMAL.Checked = False
            ' A new entry's mail address starts as the global MailTo setting from clsEnv.Fields.
            txtMAD.Text = clsEnv.Fields.MailTo
            chkMTPBP.Checked = False
            chkMTPBT.Checked = False
            chkMTPBD.Checked = False
            chkMTPAO.Checked = False
            chkMTPAZ.Checked = False
            ' Default MLS and MFS values; SetList later turns them into numbers and forces MFS to
            ' at least 1.
            txtMLS.Text = "-100"
            txtMFS.Text = "100"
            chkMOO.Checked = False
            chkCMD.Checked = False
            txtCLN.Text = ""
            chkCOO.Checked = True
            chkCMI.Checked = True
            chkBAL.Checked = True
            chkICO.Checked = True
            chkSYN.Checked = False
            ' Passing -1 selects the last row and loads it into the panel, so the defaults above
            ' only remain when the list is empty.
            DspList(-1)

            ' Update and Delete work on the current row, so they stay disabled when no row is
            ' selected, as with an empty list.
            If (Not dgvList.CurrentRow Is Nothing AndAlso dgvList.CurrentRow.Index >= 0) Then
                btnUpd.Enabled = True
                btnDel.Enabled = True
            Else
                btnUpd.Enabled = False
                btnDel.Enabled = False
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
            ' Reset after DspList has filled the panel, so loading the selected row never leaves
            ' the form marked as edited.
            FolEditFlag = False
            EventOkFlag = True
        End Try

    End Sub


    ''' <summary>
    ''' FormClosing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSettingFolder_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name
        Try

            ' Only asks when the panel holds unsaved edits; with no edits the form closes without
            ' a prompt.
            If (FolEditFlag) Then
                If (MessageBox.Show("変更を無効にしますが、宜しいですか?           " & vbCrLf & "Invalidate a change. Are you OK?              ", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then
                    ' Answering No (the default button) cancels the close and leaves the edits in
                    ' place.
                    e.Cancel = True
                Else
                    ' Cleared so that a later close attempt in the same session does not ask
                    ' again.
                    FolEditFlag = False
                End If
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' FormClosed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmSettingFolder_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name

        Try
            ' Runs once per saved entry after the window has closed, using the arrays SaveList
            ' last wrote.
            For cnt = 0 To clsEnv.Fields.ChkFoldPTH.Length - 1

                '-- EXEC COUNT ZERO CLEAR
                If clsEnv.Fields.ChkFoldDAT(cnt) <> "" AndAlso clsEnv.Fields.ChkFoldCHK(cnt) = False Then

                    ' The DAT value names the entry's cache folder; an entry with an empty DAT has
                    ' nothing to remove, and only entries whose CHK is off are cleared here.
                    Dim DatDir As String = clsEnv.Fields.ChkFoldDAT(cnt)

                    '-- DELETE LISTTABLE
                    Try
                        ' Each of the three removal steps has its own empty Catch, so a failure in
                        ' one, such as a missing list entry, does not stop the file and folder
                        ' from being removed.
                        clsEnv.ColFolderList.Remove(DatDir)
                    Catch ex As Exception
                    End Try

                    '-- DELETE LIST FILE
                    Try
                        ' The list file lives at AppPath & "Dat\" & DAT & "\" & FListName; the
                        ' same path is built in btnUpd_Click and btnDel_Click.
                        Dim ListPth As String = clsMain.AppPath & "Dat\" & DatDir & "\" & clsEnv.FListName
                        If (System.IO.File.Exists(ListPth) = True) Then
                            System.IO.File.Delete(ListPth)
                        End If
                    Catch ex As Exception
                    End Try

                    '-- DELETE DAT DIR
                    Try
                        ' The whole DAT folder is removed last, after its list file, through
                        ' clsUtil.DeleteDirectory.
                        Dim DPath As String = clsMain.AppPath & "Dat\" & DatDir
                        If System.IO.Directory.Exists(DPath) Then
                            Call clsUtil.DeleteDirectory(DPath)
                        End If
                    Catch ex As Exception
                    End Try

                End If

            Next cnt

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' DspList
    ''' </summary>
    ''' <param name="idx"></param>
    ''' <remarks></remarks>
    Private Sub DspList(ByVal idx As Integer)
        ' Shows the arrays in clsEnv.Fields in dgvList and selects row idx; -1 or an index past
        ' the end selects the last row. Errors are thrown on to the caller's handler.
        Dim cnt As Integer = 0
        Dim tmp As String
        Try
            ' The grid is rebuilt from scratch each time, so it always matches the arrays after
            ' SaveList.
            dgvList.Rows.Clear()

            If clsEnv.Fields.ChkFoldPTH.Length > 0 Then
                ' Adds all rows in one call; ChkFoldPTH's length serves as the entry count for
                ' every parallel array.
                dgvList.Rows.Add(clsEnv.Fields.ChkFoldPTH.Length)
                For cnt = 0 To clsEnv.Fields.ChkFoldPTH.Length - 1

                    dgvList.Rows(cnt).Cells("clmNO").Value = cnt + 1
                    dgvList.Rows(cnt).Cells("clmCHK").Value = clsEnv.Fields.ChkFoldCHK(cnt)
                    dgvList.Rows(cnt).Cells("clmPTH").Value = clsEnv.Fields.ChkFoldPTH(cnt)
                    dgvList.Rows(cnt).Cells("clmEXT").Value = clsEnv.Fields.ChkFoldEXT(cnt)
                    dgvList.Rows(cnt).Cells("clmSFD").Value = clsEnv.Fields.ChkFoldSFD(cnt)
                    dgvList.Rows(cnt).Cells("clmUID").Value = clsEnv.Fields.ChkFoldUID(cnt)
                    ' A stored password is either plain text or PSW_HEADER followed by its
                    ' encrypted form, as written by SaveList; only the prefixed form is decrypted
                    ' here, so the grid and the panel always hold plain text.
                    tmp = clsEnv.Fields.ChkFoldPSW(cnt)
                    If (tmp.IndexOf(clsEnv.PSW_HEADER) = 0 And tmp.Length >= clsEnv.PSW_HEADER.Length) Then
                        tmp = tmp.Substring(clsEnv.PSW_HEADER.Length)
                        ' The False argument runs CryptDesStrs in the opposite direction to the
                        ' True call in SaveList, with the same third argument, which turns the
                        ' stored text back into the typed password.
                        tmp = clsCriptDes3.CryptDesStrs(tmp, False, "20050530")
                    End If
                    dgvList.Rows(cnt).Cells("clmPSW").Value = tmp
                    dgvList.Rows(cnt).Cells("clmPSV").Value = clsEnv.Fields.ChkFoldPSV(cnt)
                    dgvList.Rows(cnt).Cells("clmADU").Value = clsEnv.Fields.ChkFoldADU(cnt)
                    dgvList.Rows(cnt).Cells("clmDSF").Value = clsEnv.Fields.ChkFoldDSF(cnt)
                    dgvList.Rows(cnt).Cells("clmKWD").Value = clsEnv.Fields.ChkFoldKWD(cnt)
                    dgvList.Rows(cnt).Cells("clmMAL").Value = clsEnv.Fields.ChkFoldMAL(cnt)
                    dgvList.Rows(cnt).Cells("clmMAD").Value = clsEnv.Fields.ChkFoldMAD(cnt)
                    dgvList.Rows(cnt).Cells("clmMTP").Value = clsEnv.Fields.ChkFoldMTP(cnt)
                    dgvList.Rows(cnt).Cells("clmMLS").Value = clsEnv.Fields.ChkFoldMLS(cnt)
                    dgvList.Rows(cnt).Cells("clmMFS").Value = clsEnv.Fields.ChkFoldMFS(cnt)
                    dgvList.Rows(cnt).Cells("clmMOO").Value = clsEnv.Fields.ChkFoldMOO(cnt)
                    dgvList.Rows(cnt).Cells("clmCMD").Value = clsEnv.Fields.ChkFoldCMD(cnt)
                    dgvList.Rows(cnt).Cells("clmCLN").Value = clsEnv.Fields.ChkFoldCLN(cnt)
                    dgvList.Rows(cnt).Cells("clmCOO").Value = clsEnv.Fields.ChkFoldCOO(cnt)
                    dgvList.Rows(cnt).Cells("clmCMI").Value = clsEnv.Fields.ChkFoldCMI(cnt)
                    dgvList.Rows(cnt).Cells("clmBAL").Value = clsEnv.Fields.ChkFoldBAL(cnt)
                    dgvList.Rows(cnt).Cells("clmICO").Value = clsEnv.Fields.ChkFoldICO(cnt)
                    dgvList.Rows(cnt).Cells("clmSYN").Value = clsEnv.Fields.ChkFoldSYN(cnt)
                    dgvList.Rows(cnt).Cells("clmDAT").Value = clsEnv.Fields.ChkFoldDAT(cnt)
                    dgvList.Rows(cnt).Cells("clmMTM").Value = clsEnv.Fields.ChkFoldMTM(cnt)
                    dgvList.Rows(cnt).Cells("clmCTM").Value = clsEnv.Fields.ChkFoldCTM(cnt)

                Next cnt
            End If
            ' Forgetting the loaded cell makes dgvList_CurrentCellChanged treat the selection as a
            ' new row and reload the panel.
            CurCell = Nothing
            ' Clamps the requested row: with 3 rows, idx 5 becomes 2, and idx -1 also becomes 2.
            ' With an empty grid both give -1 and nothing is selected.
            If idx >= 0 Then
                If dgvList.Rows.Count <= idx Then
                    idx = dgvList.Rows.Count - 1
                End If
            Else
                idx = dgvList.Rows.Count - 1
            End If
            ' Setting CurrentCell raises CurrentCellChanged with a real sender, so callers clear
            ' FolEditFlag beforehand to keep the discard prompt from showing.
            If idx >= 0 Then
                dgvList.CurrentCell = dgvList.Rows(idx).Cells("clmNO")
            End If
            ' A Nothing sender skips the discard prompt in the handler, which then loads the
            ' selected row into the panel and updates the button states.
            Call dgvList_CurrentCellChanged(Nothing, Nothing)

        Catch ex As Exception
            ' Rethrown so the calling handler reports it through SystemError with its own
            ' location.
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' 一覧保存
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveList()

        ' Every array is resized to the grid's row count, discarding old contents; with an empty
        ' grid the bound is -1, giving empty arrays. Grid row order becomes the stored order.
        ReDim clsEnv.Fields.ChkFoldCHK(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldPTH(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldEXT(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldSFD(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldUID(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldPSW(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldPSV(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldADU(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldDSF(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldKWD(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMAL(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMAD(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMTP(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMLS(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMFS(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMOO(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldCMD(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldCLN(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldCOO(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldCMI(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldBAL(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldICO(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldSYN(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldDAT(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldMTM(dgvList.Rows.Count - 1)
        ReDim clsEnv.Fields.ChkFoldCTM(dgvList.Rows.Count - 1)

        ' Both menus on the main form are rebuilt to match the list, one item per entry, numbered
        ' the same way as the clmNO column.
        frmMain.mnuOrg.Items.Clear()
        frmMain.mnuSync.Items.Clear()
        ' Exceptions from these conversions are not caught here and reach the calling handler's
        ' SystemError.
        For cnt = 0 To dgvList.Rows.Count - 1

            clsEnv.Fields.ChkFoldCHK(cnt) = CBool(dgvList.Rows(cnt).Cells("clmCHK").Value)
            clsEnv.Fields.ChkFoldPTH(cnt) = CStr(dgvList.Rows(cnt).Cells("clmPTH").Value)
            clsEnv.Fields.ChkFoldEXT(cnt) = CStr(dgvList.Rows(cnt).Cells("clmEXT").Value)
            clsEnv.Fields.ChkFoldSFD(cnt) = CBool(dgvList.Rows(cnt).Cells("clmSFD").Value)
            clsEnv.Fields.ChkFoldUID(cnt) = CStr(dgvList.Rows(cnt).Cells("clmUID").Value)

            '-- Password Checp Work
            clsEnv.Fields.ChkFoldPSW(cnt) = CStr(dgvList.Rows(cnt).Cells("clmPSW").Value)
            ' An empty password is stored as an empty string with no header.
            If (clsEnv.Fields.ChkFoldPSW(cnt) <> "") Then
                ' Encrypts with True, then decrypts the result with False; the encrypted text is
                ' kept, prefixed with PSW_HEADER, only when decrypting gives back the exact typed
                ' password. Otherwise the plain text is stored without the header, which DspList
                ' shows unchanged.
                Dim tmp1 As String = clsCriptDes3.CryptDesStrs(clsEnv.Fields.ChkFoldPSW(cnt), True, "20050530")
                If (tmp1 <> "") Then
                    Dim tmp2 As String = clsCriptDes3.CryptDesStrs(tmp1, False, "20050530")
                    If (tmp2 = clsEnv.Fields.ChkFoldPSW(cnt)) Then
                        clsEnv.Fields.ChkFoldPSW(cnt) = clsEnv.PSW_HEADER & tmp1
                    End If
                End If
            End If

            clsEnv.Fields.ChkFoldPSV(cnt) = CBool(dgvList.Rows(cnt).Cells("clmPSV").Value)
            clsEnv.Fields.ChkFoldADU(cnt) = CStr(dgvList.Rows(cnt).Cells("clmADU").Value)
            ' DSF holds a bit set built by SetList: 1 for the date box, 2 for the size box, so
            ' both checked gives 3.
            clsEnv.Fields.ChkFoldDSF(cnt) = CInt(dgvList.Rows(cnt).Cells("clmDSF").Value)
            clsEnv.Fields.ChkFoldKWD(cnt) = CStr(dgvList.Rows(cnt).Cells("clmKWD").Value)
            clsEnv.Fields.ChkFoldMAL(cnt) = CBool(dgvList.Rows(cnt).Cells("clmMAL").Value)
            clsEnv.Fields.ChkFoldMAD(cnt) = CStr(dgvList.Rows(cnt).Cells("clmMAD").Value)
            clsEnv.Fields.ChkFoldMTP(cnt) = CStr(dgvList.Rows(cnt).Cells("clmMTP").Value)
            ' Val reads the leading number of the text and gives 0 for text without one, so a cell
            ' holding "abc" stores 0.
            clsEnv.Fields.ChkFoldMLS(cnt) = CInt(Val(dgvList.Rows(cnt).Cells("clmMLS").Value))
            clsEnv.Fields.ChkFoldMFS(cnt) = CInt(Val(dgvList.Rows(cnt).Cells("clmMFS").Value))
            clsEnv.Fields.ChkFoldMOO(cnt) = CBool(dgvList.Rows(cnt).Cells("clmMOO").Value)
            clsEnv.Fields.ChkFoldCMD(cnt) = CBool(dgvList.Rows(cnt).Cells("clmCMD").Value)
            clsEnv.Fields.ChkFoldCLN(cnt) = CStr(dgvList.Rows(cnt).Cells("clmCLN").Value)
            clsEnv.Fields.ChkFoldCOO(cnt) = CBool(dgvList.Rows(cnt).Cells("clmCOO").Value)
            clsEnv.Fields.ChkFoldCMI(cnt) = CBool(dgvList.Rows(cnt).Cells("clmCMI").Value)
            clsEnv.Fields.ChkFoldBAL(cnt) = CBool(dgvList.Rows(cnt).Cells("clmBAL").Value)
            clsEnv.Fields.ChkFoldICO(cnt) = CBool(dgvList.Rows(cnt).Cells("clmICO").Value)
            clsEnv.Fields.ChkFoldSYN(cnt) = CBool(dgvList.Rows(cnt).Cells("clmSYN").Value)
            clsEnv.Fields.ChkFoldDAT(cnt) = CStr(dgvList.Rows(cnt).Cells("clmDAT").Value)
            clsEnv.Fields.ChkFoldMTM(cnt) = CStr(dgvList.Rows(cnt).Cells("clmMTM").Value)
            clsEnv.Fields.ChkFoldCTM(cnt) = CStr(dgvList.Rows(cnt).Cells("clmCTM").Value)
            ' Items read like "1.C:\data\" for the first entry.
            frmMain.mnuOrg.Items.Add("" & (cnt + 1) & "." & clsEnv.Fields.ChkFoldPTH(cnt))
            frmMain.mnuSync.Items.Add("" & (cnt + 1) & "." & clsEnv.Fields.ChkFoldPTH(cnt))

        Next cnt
        ' Writes the updated settings out; DspList and later checks read from the same arrays.
        Call clsEnv.serialize()

    End Sub

    ''' <summary>
    ''' tmrRowBak Tick
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tmrRowBak_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRowBak.Tick
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name

        Try

            ' One-shot: the timer is stopped on its first tick.
            tmrRowBak.Enabled = False
            ' Reselects the cell whose row was loaded before the refused change. The resulting
            ' CurrentCellChanged finds the same row as CurCell, so it neither prompts nor reloads,
            ' and the unsaved edits remain in the panel.
            If Not CurCell Is Nothing Then
                dgvList.CurrentCell = CurCell
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        End Try

    End Sub

    ''' <summary>
    ''' CurrentCellChanged
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvList.CurrentCellChanged
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name
        Try

            ' Cleared while the panel is filled from the row so the change handlers below do not
            ' mark edits; the Finally block restores it, also after the Exit Sub below.
            EventOkFlag = False
            Dim Crw As DataGridViewRow
            Dim Chg As Boolean

            Crw = dgvList.CurrentRow
            If Not Crw Is Nothing Then

                Chg = False
                ' A row change is detected only when the row index differs; moving between columns
                ' of the same row keeps the panel and its edits.
                If CurCell Is Nothing Then
                    Chg = True
                Else
                    ' CurCell belongs to the row loaded last, so a differing index means the user
                    ' picked a different entry.
                    If CurCell.RowIndex <> Crw.Index Then
                        Chg = True
                    End If
                End If

                If Chg Then
                    ' Only events raised by the grid itself carry a sender; calls from DspList
                    ' pass Nothing and never prompt.
                    If Not sender Is Nothing AndAlso FolEditFlag Then
                        If MessageBox.Show("変更を無効にしますが、宜しいですか?           " & vbCrLf & "Invalidate a change. Are you OK?              ", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                           MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                            ' The selection cannot simply be set back inside this handler, so
                            ' tmrRowBak does it on a later tick; the panel is left untouched by
                            ' exiting here.
                            tmrRowBak.Enabled = True
                            Exit Sub
                        End If
                    End If

                    ' A row with an empty path is not loaded into the panel and CurCell is not
                    ' updated, though FolEditFlag is still cleared below.
                    If Crw.Cells("clmPTH").Value <> "" Then
                        txtPTH.Text = Crw.Cells("clmPTH").Value()
                        txtEXT.Text = Crw.Cells("clmEXT").Value()
                        chkSFD.Checked = Crw.Cells("clmSFD").Value()
                        txtUID.Text = Crw.Cells("clmUID").Value()
                        txtPSW.Text = Crw.Cells("clmPSW").Value()
                        chkPSV.Checked = Crw.Cells("clmPSV").Value()
                        chkADUADD.Checked = False
                        chkADUUPD.Checked = False
                        chkADUDEL.Checked = False
                        chkADUNON.Checked = False
                        ' ADU is a comma list of ADU_* tokens; each box is checked when its token
                        ' appears anywhere in the text, so order in the list does not matter.
                        If Not Crw.Cells("clmADU").Value() Is Nothing Then
                            If Crw.Cells("clmADU").Value().IndexOf(clsEnv.ADU_ADD) >= 0 Then
                                chkADUADD.Checked = True
                            End If
                            If Crw.Cells("clmADU").Value().IndexOf(clsEnv.ADU_UPD) >= 0 Then
                                chkADUUPD.Checked = True
                            End If
                            If Crw.Cells("clmADU").Value().IndexOf(clsEnv.ADU_DEL) >= 0 Then
                                chkADUDEL.Checked = True
                            End If
                            If Crw.Cells("clmADU").Value().IndexOf(clsEnv.ADU_NON) >= 0 Then
                                chkADUNON.Checked = True
                            End If
                        End If
                        chkDSFDATE.Checked = False
                        chkDSFSIZE.Checked = False
                        ' Bit 1 of DSF drives the date box and bit 2 the size box: a DSF of 3
                        ' checks both, 2 checks only the size box.
                        If (Val(Crw.Cells("clmDSF").Value()) And 1) = 1 Then
                            chkDSFDATE.Checked = True
                        End If
                        If (Val(Crw.Cells("clmDSF").Value()) And 2) = 2 Then
                            chkDSFSIZE.Checked = True
                        End If
                        txtKWD.Text = Crw.Cells("clmKWD").Value()
                        ' The keyword check box has no column of its own; it is derived from
                        ' whether the stored keyword is empty.
                        chkKWD.Checked = Not (txtKWD.Text = "")
                        chkMAL.Checked = Crw.Cells("clmMAL").Value()
                        txtMAD.Text = Crw.Cells("clmMAD").Value()
                        chkMTPBP.Checked = False
                        chkMTPBT.Checked = False
                        chkMTPBD.Checked = False
                        chkMTPAO.Checked = False
                        chkMTPAZ.Checked = False
                        If Not Crw.Cells("clmMTP").Value() Is Nothing Then
                            If Crw.Cells("clmMTP").Value.IndexOf(clsEnv.MTP_PTH) >= 0 Then
                                chkMTPBP.Checked = True
                            End If
                            If Crw.Cells("clmMTP").Value.IndexOf(clsEnv.MTP_TXT) >= 0 Then
                                chkMTPBT.Checked = True
                            End If
                            If Crw.Cells("clmMTP").Value.IndexOf(clsEnv.MTP_DIF) >= 0 Then
                                chkMTPBD.Checked = True
                            End If
                            If Crw.Cells("clmMTP").Value.IndexOf(clsEnv.MTP_NWO) >= 0 Then
                                chkMTPAO.Checked = True
                            End If
                            If Crw.Cells("clmMTP").Value.IndexOf(clsEnv.MTP_NWZ) >= 0 Then
                                chkMTPAZ.Checked = True
                            End If
                        End If
                        txtMLS.Text = Crw.Cells("clmMLS").Value()
                        txtMFS.Text = Crw.Cells("clmMFS").Value()
                        chkMOO.Checked = Crw.Cells("clmMOO").Value()
                        chkCMD.Checked = Crw.Cells("clmCMD").Value()
                        txtCLN.Text = Crw.Cells("clmCLN").Value()
                        chkCOO.Checked = Crw.Cells("clmCOO").Value()
                        chkCMI.Checked = Crw.Cells("clmCMI").Value()
                        chkBAL.Checked = Crw.Cells("clmBAL").Value()
                        chkICO.Checked = Crw.Cells("clmICO").Value()
                        chkSYN.Checked = Crw.Cells("clmSYN").Value()
                        ' Recorded only after the whole row is loaded, so CurCell always points at
                        ' the row whose values the panel shows.
                        CurCell = dgvList.CurrentCell
                    End If

                    '-----------------
                    'OK
                    '-----------------
                    FolEditFlag = False

                End If

            End If
            ' Called directly so the enabled state of dependent controls matches the loaded
            ' values; EventOkFlag is still False here, so they raise no edit flag and no balloon.
            ' chkKWD also clears txtKWD when unchecked.
            chkKWD_CheckedChanged(Nothing, Nothing)
            chkMAL_CheckedChanged(Nothing, Nothing)
            chkCMD_CheckedChanged(Nothing, Nothing)

            ' With no current row the panel is ready for a new entry, so focus goes to the path
            ' box and Update and Delete are disabled.
            If (Not dgvList.CurrentRow Is Nothing AndAlso dgvList.CurrentRow.Index >= 0) Then
                btnUpd.Enabled = True
                btnDel.Enabled = True
            Else
                txtPTH.Focus()
                btnUpd.Enabled = False
                btnDel.Enabled = False
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
            EventOkFlag = True
        End Try

    End Sub

    ''' <summary>
    ''' CurrentCellDirtyStateChanged
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvList.CurrentCellDirtyStateChanged
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name

        Try

            ' Column 1 is the CHK check box; committing its edit at once makes CellValueChanged
            ' fire on the click itself instead of when the cell is left.
            If dgvList.CurrentCellAddress.X = 1 AndAlso dgvList.IsCurrentCellDirty Then
                dgvList.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        End Try

    End Sub

    ''' <summary>
    ''' CellValueChanged
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellValueChanged
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name

        Try

            ' Acts on column 1 only, within the bounds of the stored array, and only when the grid
            ' value differs from the stored one. This skips grid fills by DspList, which copy the
            ' stored value, and rows that SaveList has not stored yet.
            If (e.ColumnIndex = 1 AndAlso e.RowIndex >= 0 AndAlso e.RowIndex < clsEnv.Fields.ChkFoldCHK.Length AndAlso clsEnv.Fields.ChkFoldCHK(e.RowIndex) <> dgvList.Rows(e.RowIndex).Cells("clmCHK").Value) Then
                clsEnv.Fields.ChkFoldCHK(e.RowIndex) = Convert.ToBoolean(dgvList.Rows(e.RowIndex).Cells("clmCHK").Value)
                ' A CHK toggle is saved at once, without Add or Update; btnUpd_Click depends on
                ' this when it turns on CHK after an update.
                Call clsEnv.serialize()
            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        End Try

    End Sub


    '//////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' txtPTH Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtPTH_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPTH.TextChanged
        ' Every edit control's change handler follows this pattern: it marks the panel as edited
        ' only for user changes.
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtUID Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtUID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUID.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtPSW Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtPSW_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPSW.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkPSV Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkPSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPSV.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtEXT Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtEXT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEXT.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkSFD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkSFD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSFD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkADUADD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkADUADD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADUADD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkADUUPD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkADUUPD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADUUPD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkADUDEL Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkADUDEL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADUDEL.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkADUNON Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkADUNON_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADUNON.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkDSFDATE Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkDSFDATE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDSFDATE.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkDSFSIZE Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkDSFSIZE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDSFSIZE.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkKWD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkKWD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkKWD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
        ' Unchecking the keyword box empties the keyword and disables the text box, so an
        ' unchecked box always means an empty keyword.
        If Not chkKWD.Checked Then
            txtKWD.Text = ""
        End If
        txtKWD.Enabled = chkKWD.Checked
    End Sub
    ''' <summary>
    ''' txtKWD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtKWD_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKWD.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkMAL Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMAL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMAL.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
        Try
            ' All mail detail controls follow the mail check box, enabled only while mail is on.
            txtMAD.Enabled = chkMAL.Checked
            lblMAD.Enabled = chkMAL.Checked
            chkMTPBP.Enabled = chkMAL.Checked
            chkMTPBT.Enabled = chkMAL.Checked
            chkMTPBD.Enabled = chkMAL.Checked
            chkMTPAO.Enabled = chkMAL.Checked
            chkMTPAZ.Enabled = chkMAL.Checked
            txtMLS.Enabled = chkMAL.Checked
            lblMLS1.Enabled = chkMAL.Checked
            lblMLS2.Enabled = chkMAL.Checked
            txtMFS.Enabled = chkMAL.Checked
            lblMFS.Enabled = chkMAL.Checked
            chkMOO.Enabled = chkMAL.Checked
            ' Turning mail on with an empty address fills in the global MailTo value.
            If chkMAL.Checked Then
                If txtMAD.Text = "" Then
                    txtMAD.Text = clsEnv.Fields.MailTo
                End If
            End If
            ' Mail on together with the MTPBD option (token MTP_DIF) needs the sync option, so
            ' sync is switched on; the balloon appears only for user changes. The same rule is
            ' applied in chkMTPBD_CheckedChanged and enforced in chkSYN_CheckedChanged.
            If chkMAL.Checked And chkMTPBD.Checked And chkSYN.Checked = False Then
                chkSYN.Checked = True
                If EventOkFlag Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Sync Folder is set", ToolTipIcon.Info)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' chkMTPBP Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMTPBP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMTPBP.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkMTPBT Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMTPBT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMTPBT.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkMTPBD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMTPBD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMTPBD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
        Try
            ' Same sync rule as in chkMAL_CheckedChanged, run when the MTPBD box changes instead.
            If chkMAL.Checked And chkMTPBD.Checked And chkSYN.Checked = False Then
                chkSYN.Checked = True
                If EventOkFlag Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Sync Folder is set", ToolTipIcon.Info)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' chkMTPAO Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMTPAO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMTPAO.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkMTPAZ Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMTPAZ_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMTPAZ.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtMAD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtMAD_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMAD.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtMLS Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtMLS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMLS.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' txtMFS Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtMFS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMFS.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkMOO Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkMOO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMOO.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkCMD Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkCMD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCMD.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
        Try
            ' The command line box and its two option boxes follow the command check box.
            txtCLN.Enabled = chkCMD.Checked
            lblCLN.Enabled = chkCMD.Checked
            chkCOO.Enabled = chkCMD.Checked
            chkCMI.Enabled = chkCMD.Checked
            ' A command line that contains the CLN_ODO or CLN_DIF token needs sync, so sync is
            ' switched on. Only tokens in their canonical case match; txtCLN_Validated fixes the
            ' case first.
            If chkCMD.Checked And (txtCLN.Text.IndexOf(clsEnv.CLN_ODO) >= 0 Or txtCLN.Text.IndexOf(clsEnv.CLN_DIF) >= 0) And chkSYN.Checked = False Then
                chkSYN.Checked = True
                If EventOkFlag Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Sync Folder is set", ToolTipIcon.Info)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' txtCLN Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtCLN_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCLN.TextChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkCMI Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkCMI_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCMI.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkCOO Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkCOO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCOO.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkBAL Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkBAL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBAL.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkICO Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkICO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkICO.CheckedChanged
        If EventOkFlag Then
            FolEditFlag = True
        End If
    End Sub
    ''' <summary>
    ''' chkSYN Change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub chkSYN_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSYN.CheckedChanged
        ' The incoming flag is kept in ok and the flag is cleared, so the re-check below reaches
        ' this handler again with ok False and neither marks an edit nor shows a balloon. Finally
        ' restores it.
        Dim ok As Boolean = EventOkFlag
        EventOkFlag = False
        Try

            ' Sync is required when any of three settings needs it: mail with the MTPBD option, a
            ' command line with CLN_ODO or CLN_DIF, or a non-empty keyword.
            Dim syncNeeded As Boolean = False
            If chkMAL.Checked And chkMTPBD.Checked Then
                syncNeeded = True
            End If
            If chkCMD.Checked And (txtCLN.Text.IndexOf(clsEnv.CLN_ODO) >= 0 Or txtCLN.Text.IndexOf(clsEnv.CLN_DIF) >= 0) Then
                syncNeeded = True
            End If
            ' A keyword forces sync even when the keyword check box state has not been applied
            ' yet, since only the text is tested.
            If txtKWD.Text <> "" Then
                syncNeeded = True
            End If
            ' Unchecking sync while it is required is undone. The re-check runs this handler
            ' again, which then finds it checked and, with ok False, does nothing more.
            If syncNeeded AndAlso chkSYN.Checked = False Then
                chkSYN.Checked = True
                ' The warning is shown only when the user caused the change, not during loading.
                If ok Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Cannot change Sync Folder" & vbCrLf & "(Because ""DIFF"" or ""%O%"" or ""%D%"" is set)", ToolTipIcon.Warning)
                End If
            Else
                ' Any change that is kept counts as a user edit, but only when the event came from
                ' the user.
                If ok Then
                    FolEditFlag = True
                End If
            End If

        Catch ex As Exception
        Finally
            ' Restores the caller's flag even when an exception was swallowed, so later user edits
            ' are still tracked.
            EventOkFlag = ok
        End Try
    End Sub
    ''' <summary>
    ''' txtKWD Validated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtKWD_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKWD.Validated
        Try
            ' Leaving the keyword box with a keyword set forces sync on. If sync is already
            ' checked, no change event fires.
            If txtKWD.Text <> "" Then
                chkSYN.Checked = True
                If EventOkFlag Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Sync Folder is set", ToolTipIcon.Info)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' txtMAD Validated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtMAD_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMAD.Validated
        Try
            ' Leaving the address box empty while mail is on puts the global MailTo back, so an
            ' enabled mail entry always has an address.
            If chkMAL.Checked Then
                If txtMAD.Text = "" Then
                    txtMAD.Text = clsEnv.Fields.MailTo
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' txtCLN Validated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtCLN_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCLN.Validated
        Try
            ' Each CLN_* token typed in lower case is replaced by its stored form, for example
            ' CLN_PTH.ToLower becomes CLN_PTH; only an all-lower-case spelling is matched, mixed
            ' case is left alone. The sync checks search for the canonical forms.
            txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_PTH.ToLower, clsEnv.CLN_PTH)
            txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_NWO.ToLower, clsEnv.CLN_NWO)
            txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_ODO.ToLower, clsEnv.CLN_ODO)
            txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_DIF.ToLower, clsEnv.CLN_DIF)
            ' After normalizing, the same sync rule as chkCMD_CheckedChanged is applied to the new
            ' text.
            If chkCMD.Checked And (txtCLN.Text.IndexOf(clsEnv.CLN_ODO) >= 0 Or txtCLN.Text.IndexOf(clsEnv.CLN_DIF) >= 0) And chkSYN.Checked = False Then
                chkSYN.Checked = True
                If EventOkFlag Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "Sync Folder is set", ToolTipIcon.Info)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' txtPTH DragEnter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtPTH_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPTH.DragEnter
        Dim strs() As String

        Try
            ' Dropped data without a file list makes this line throw; the empty Catch then leaves
            ' the effect at none and the drop is refused.
            strs = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If strs.Length > 0 Then
                ' Only the first dropped item is considered; a folder or an existing file is
                ' accepted.
                If System.IO.Directory.Exists(strs(0)) Then
                    e.Effect = DragDropEffects.Move
                Else
                    If System.IO.File.Exists(strs(0)) Then
                        e.Effect = DragDropEffects.Move
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' txtPTH DragDrop
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtPTH_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPTH.DragDrop
        Dim strs() As String

        Try
            strs = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If strs.Length > 0 Then
                If System.IO.Directory.Exists(strs(0)) Then
                    ' A folder gets a trailing backslash, which SetList uses to tell folders from
                    ' files when the path yields no listing.
                    txtPTH.Text = strs(0) & "\"
                Else
                    If System.IO.File.Exists(strs(0)) Then
                        txtPTH.Text = strs(0)
                    End If
                End If
                ' Brings this window forward after the drop, since the drag started in another
                ' window.
                Me.BringToFront()
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' txtCLN DragEnter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtCLN_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCLN.DragEnter
        Dim strs() As String

        Try
            strs = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If strs.Length > 0 Then
                ' The command line box accepts only an existing file, not a folder.
                If System.IO.File.Exists(strs(0)) Then
                    e.Effect = DragDropEffects.Move
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' txtCLN DragDrop
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtCLN_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtCLN.DragDrop
        Dim strs() As String

        Try
            strs = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            If strs.Length > 0 Then
                If System.IO.File.Exists(strs(0)) Then
                    ' The dropped file's full path replaces the whole command line text.
                    txtCLN.Text = strs(0)
                End If
            End If
            Me.BringToFront()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' ADD Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name
        Try

            ' A path is required; SetList reads its last character, so an empty path never reaches
            ' it.
            If txtPTH.Text = "" Then
                MessageBox.Show("ERROR (Folder/File Path)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtPTH.Focus()
                Exit Sub
            End If
            ' Answering No, the default button, stops the add with nothing changed.
            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then _
               Exit Sub
            ' Lets the closed message box repaint before the slow folder listing in SetList.
            Application.DoEvents()
            Cursor = Cursors.WaitCursor()

            ' Keeps the programmatic control changes made by SetList from counting as edits;
            ' Finally sets it back.
            EventOkFlag = False

            '-- LIST SET
            If SetList(dgvList.Rows.Count) = False Then

                ' Reached only when SetList, called with the current row count so it appends a new
                ' row, returned False, which means the row was added and saved.
                Cursor = Cursors.Default
                ' The balloon is skipped when blnCheckStop on the main form is set.
                If Not frmMain.blnCheckStop Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "ウィンドウを閉じると開始します" & vbCrLf & "(Start when window has closed)", ToolTipIcon.Info)
                End If
                MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
            EventOkFlag = True
            Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' UPD Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnUpd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpd.Click
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name
        Try

            If txtPTH.Text = "" Then
                MessageBox.Show("ERROR (Folder/File Path)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtPTH.Focus()
                Exit Sub
            End If
            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then _
              Exit Sub
            Application.DoEvents()
            ' Update needs a selected row; without one the method ends after the confirmation with
            ' nothing changed.
            If Not dgvList.CurrentRow Is Nothing AndAlso dgvList.CurrentRow.Index >= 0 Then
                Cursor = Cursors.WaitCursor()

                ' SetList and the cache clearing below change controls in code, so edit tracking
                ' is suspended until Finally.
                EventOkFlag = False

                '-- BEFORE CACHE CLEAR CHECK
                Dim tmpdat As String
                Dim pthChg As Boolean
                Dim syncChg As Boolean
                Dim extChg As Boolean
                Dim sfdChg As Boolean

                ' The old row values are read before SetList overwrites the row, so a changed PTH,
                ' SYN, EXT or SFD can be detected afterwards; the comparisons are late bound
                ' against the panel values.
                pthChg = (dgvList.CurrentRow.Cells("clmPTH").Value <> txtPTH.Text)
                syncChg = (dgvList.CurrentRow.Cells("clmSYN").Value <> chkSYN.Checked)
                extChg = (dgvList.CurrentRow.Cells("clmEXT").Value <> txtEXT.Text)
                sfdChg = (dgvList.CurrentRow.Cells("clmSFD").Value <> chkSFD.Checked)
                ' The DAT value survives the update because SetList keeps DAT for existing rows;
                ' it names the cache that may have to go.
                tmpdat = dgvList.CurrentRow.Cells("clmDAT").Value

                '-- LIST SET
                If SetList(dgvList.CurrentRow.Index) = False Then

                    '-- CACHE CLEAR
                    If tmpdat <> "" AndAlso (pthChg Or syncChg Or extChg Or sfdChg) Then

                        'DELETE LISTTABLE
                        Try
                            ' Empty Catch blocks let each removal step fail alone without stopping
                            ' the others or the success path; the steps match those in FormClosed
                            ' and btnDel_Click.
                            clsEnv.ColFolderList.Remove(tmpdat)
                        Catch ex As Exception
                        End Try

                        'DELETE LIST FILE
                        Try
                            ' Same list file path as in frmSettingFolder_FormClosed.
                            Dim ListPth As String = clsMain.AppPath & "Dat\" & tmpdat & "\" & clsEnv.FListName
                            If (System.IO.File.Exists(ListPth) = True) Then
                                System.IO.File.Delete(ListPth)
                            End If
                        Catch ex As Exception
                        End Try

                        'DELETE DAT DIR
                        Try
                            ' The DAT folder itself is removed after its list file.
                            Dim DPath As String = clsMain.AppPath & "Dat\" & tmpdat
                            If System.IO.Directory.Exists(DPath) Then
                                Call clsUtil.DeleteDirectory(DPath)
                            End If
                        Catch ex As Exception
                        End Try

                    End If

                    Cursor = Cursors.Default
                    If Not frmMain.blnCheckStop Then
                        frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "ウィンドウを閉じると開始します" & vbCrLf & "(Start when window has closed)", ToolTipIcon.Info)
                    End If
                    ' SetList has redrawn the grid and selected the updated row, so CurrentRow
                    ' refers to the updated entry.
                    If Not dgvList.CurrentRow Is Nothing AndAlso dgvList.CurrentRow.Index >= 0 Then
                        If dgvList.CurrentRow.Cells("clmCHK").Value = False Then
                            If MessageBox.Show("監視(Check)を有効にしますか?       " & vbCrLf & "Do you enable a check?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                               MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                ' Setting CHK here raises CellValueChanged, which stores and
                                ' serializes the new flag; declining leaves the entry unchecked
                                ' and shows no success message.
                                dgvList.CurrentRow.Cells("clmCHK").Value = True
                            End If
                        Else
                            MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
            EventOkFlag = True
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' DEL Click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Dim CN As String
        Dim FN As String
        Dim ST As New StackTrace(False)
        CN = ST.GetFrame(0).GetMethod.ReflectedType.FullName
        FN = ST.GetFrame(0).GetMethod.Name
        Try

            If MessageBox.Show("Are you OK?　", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                                 MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then _
              Exit Sub
            Application.DoEvents()

            ' Delete needs a selected row; without one the method ends after the confirmation.
            If Not dgvList.CurrentRow Is Nothing AndAlso dgvList.CurrentRow.Index >= 0 Then
                Cursor = Cursors.WaitCursor()

                EventOkFlag = False

                '-- BEFORE CACHE CLEAR CHECK
                Dim tmpdat As String = dgvList.CurrentRow.Cells("clmDAT").Value
                ' The index is taken before the row is removed so the selection can return to the
                ' same position.
                Dim cnt As Integer = dgvList.CurrentRow.Index

                '-- LIST SET
                dgvList.Rows.Remove(dgvList.CurrentRow)
                ' The removed row vanishes from the arrays and menus here, before the grid is
                ' redrawn from them.
                Call SaveList()
                '-- Cursor Change and List Draw
                FolEditFlag = False
                ' Selects the row now at the old index, or the last row when the deleted one was
                ' last: deleting index 2 of 3 rows leaves 2 rows, and DspList clamps to index 1.
                ' Deleting the only row selects nothing.
                DspList(cnt)

                '-- CACHE CLEAR
                If tmpdat <> "" Then

                    'DELETE LISTTABLE
                    Try
                        ' The cache of the deleted entry is removed after the settings are saved;
                        ' each step ignores its own failure.
                        clsEnv.ColFolderList.Remove(tmpdat)
                    Catch ex As Exception
                    End Try

                    'DELETE LIST FILE
                    Try
                        Dim ListPth As String = clsMain.AppPath & "Dat\" & tmpdat & "\" & clsEnv.FListName
                        If (System.IO.File.Exists(ListPth) = True) Then
                            System.IO.File.Delete(ListPth)
                        End If
                    Catch ex As Exception
                    End Try

                    'DELETE DAT DIR
                    Try
                        Dim DPath As String = clsMain.AppPath & "Dat\" & tmpdat
                        If System.IO.Directory.Exists(DPath) Then
                            Call clsUtil.DeleteDirectory(DPath)
                        End If
                    Catch ex As Exception
                    End Try

                End If

                Cursor = Cursors.Default
                If Not frmMain.blnCheckStop Then
                    frmMain.nicMain.ShowBalloonTip(10000, clsMain.ProgTitle, "ウィンドウを閉じると開始します" & vbCrLf & "(Start when window has closed)", ToolTipIcon.Info)
                End If
                MessageBox.Show("成功(Success!!)               ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            Call SystemError(CN & "." & FN, ex)
        Finally
            EventOkFlag = True
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' リスト設定
    ''' </summary>
    ''' <param name="idx">追加位置</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetList(ByVal idx As Integer) As Boolean
        ' Returns False on success and True when the user cancels or the path cannot be listed. On
        ' success it writes the panel into row idx, appending a row when idx equals the row count,
        ' then saves and redraws.
        Dim cnt As Integer
        Dim drec As Integer

        ' And binds tighter than Or, so the POP server and POP port are required only when
        ' MailAuth equals POPbeforeSMTP; every other listed field is required whenever mail is on.
        If (chkMAL.Checked AndAlso (clsEnv.Fields.MailAuth = "" Or clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP And clsEnv.Fields.MailPopSvr = "" Or clsEnv.Fields.MailAuth = clsEnv.POPbeforeSMTP And clsEnv.Fields.MailPopPrt = "" Or _
            clsEnv.Fields.MailSmtpSvr = "" Or clsEnv.Fields.MailSmtpPrt = "" Or clsEnv.Fields.MailUser = "" Or clsEnv.Fields.MailPass = "" Or txtMAD.Text = "" Or clsEnv.Fields.MailFrom = "")) Then
            ' Only a warning: incomplete mail settings do not stop the entry from being saved.
            MessageBox.Show("WARNING (Please Set Mail Settings)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Dl becomes the path separator of the chosen lister and is used below to mark a path as a
        ' folder.
        Dim Dl As String = ""
        Dim FoldList As clsFolderList = Nothing
        Dim Files(-1) As String
        Try
            If txtPTH.Text.IndexOf("ftp://") = 0 Then
                Dl = "/"
                FoldList = New clsFtpFolderList
            Else
                Dl = "\"
                FoldList = New clsWinFolderList
            End If
            ' Any error from the listing, such as a bad path or login, is reported and ends the
            ' method with True before anything is saved.
            Files = FoldList.GetFolderList(txtPTH.Text, "", False, True, txtUID.Text, txtPSW.Text, chkPSV.Checked)
        Catch ex As Exception
            txtPTH.Focus()
            MessageBox.Show("ERROR (Folder/File Path or User Id or Password)           ", clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' True tells btnAdd_Click and btnUpd_Click to skip their success steps.
            Return True
        End Try

        ' No listing result means the path was not found; the user may keep it anyway.
        If Files.Length <= 0 Then
            If MessageBox.Show("フォルダまたはファイルが存在しませんが宜しいですか?       " & vbCrLf & "(Folder or File does not exist. Are you OK?)", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
               MessageBoxIcon.Question) = DialogResult.No Then
                txtPTH.Focus()
                Return True
            Else
                ' A kept path not ending in the separator is asked about: answering that it is not
                ' a file appends the separator, so "C:\data" becomes "C:\data\".
                If txtPTH.Text.Substring(txtPTH.Text.Length - 1, 1) <> Dl Then
                    If MessageBox.Show("このPATHはファイルですか(フォルダでは無い)？　　　" & vbCrLf & "(Is this PATH a file(not folder)?)", clsMain.ProgTitle, MessageBoxButtons.YesNo, _
                      MessageBoxIcon.Question) = DialogResult.No Then
                        txtPTH.Text = txtPTH.Text & Dl
                    End If
                End If
            End If
        Else
            ' The first listed item is tab separated and its first field replaces the typed path,
            ' so the stored path takes the form the lister reports.
            Dim dtl() As String = Split(Files(0), vbTab)
            txtPTH.Text = dtl(0)
        End If

        '-- EDIT CHECK
        txtEXT.Text = txtEXT.Text.Replace(" ", ",")
        ' Extensions become a plain comma list: " .txt  .log" turns into ",txt,,.log" after the
        ' space step, ",txt,,log" after dropping dots, and ",txt,log" after the loop.
        txtEXT.Text = txtEXT.Text.Replace(".", "")
        ' Repeats until no double comma is left, since one Replace pass on ",,," still leaves
        ' ",,".
        While txtEXT.Text.IndexOf(",,") >= 0
            txtEXT.Text = txtEXT.Text.Replace(",,", ",")
        End While
        ' Addresses separated by commas are turned into a semicolon list with repeated separators
        ' collapsed the same way.
        txtMAD.Text = txtMAD.Text.Replace(",", ";")
        While txtMAD.Text.IndexOf(";;") >= 0
            txtMAD.Text = txtMAD.Text.Replace(";;", ";")
        End While
        ' MLS is reduced to its numeric value by Val, so "abc" becomes 0.
        txtMLS.Text = Val(txtMLS.Text)
        ' MFS must be positive: "0", "-5" or "abc" become "1", while "250" stays 250.
        If Val(txtMFS.Text) <= 0 Then
            txtMFS.Text = "1"
        Else
            txtMFS.Text = Val(txtMFS.Text)
        End If
        ' Same lower-case token fixing as txtCLN_Validated, applied again in case the text changed
        ' without leaving the box.
        txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_PTH.ToLower, clsEnv.CLN_PTH)
        txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_NWO.ToLower, clsEnv.CLN_NWO)
        txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_ODO.ToLower, clsEnv.CLN_ODO)
        txtCLN.Text = txtCLN.Text.Replace(clsEnv.CLN_DIF.ToLower, clsEnv.CLN_DIF)

        ' drec remembers the row count before any row is added, to tell an appended row from an
        ' updated one.
        drec = dgvList.Rows.Count
        ' With idx equal to the row count this adds exactly one row; for an existing row the loop
        ' does not run.
        For cnt = dgvList.Rows.Count To idx
            dgvList.Rows.Add()
        Next cnt

        ' clmNO is the 1-based position of the row.
        dgvList.Rows(idx).Cells("clmNO").Value = idx + 1
        ' Only new rows get CHK on and an empty DAT; an updated row keeps its CHK state and its
        ' DAT cache name.
        If idx >= drec Then
            dgvList.Rows(idx).Cells("clmCHK").Value = True
            dgvList.Rows(idx).Cells("clmDAT").Value = ""
        End If
        dgvList.Rows(idx).Cells("clmPTH").Value = txtPTH.Text
        dgvList.Rows(idx).Cells("clmEXT").Value = txtEXT.Text
        dgvList.Rows(idx).Cells("clmSFD").Value = chkSFD.Checked
        dgvList.Rows(idx).Cells("clmUID").Value = txtUID.Text
        dgvList.Rows(idx).Cells("clmPSW").Value = txtPSW.Text
        dgvList.Rows(idx).Cells("clmPSV").Value = chkPSV.Checked
        ' ADU is built as a comma list of the checked tokens in fixed order, so all four boxes
        ' give ADU_ADD,ADU_UPD,ADU_DEL,ADU_NON and only the second and fourth give
        ' ADU_UPD,ADU_NON.
        dgvList.Rows(idx).Cells("clmADU").Value = ""
        If chkADUADD.Checked Then
            If dgvList.Rows(idx).Cells("clmADU").Value <> "" Then
                dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & clsEnv.ADU_ADD
        End If
        If chkADUUPD.Checked Then
            If dgvList.Rows(idx).Cells("clmADU").Value <> "" Then
                dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & clsEnv.ADU_UPD
        End If
        If chkADUDEL.Checked Then
            If dgvList.Rows(idx).Cells("clmADU").Value <> "" Then
                dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & clsEnv.ADU_DEL
        End If
        If chkADUNON.Checked Then
            If dgvList.Rows(idx).Cells("clmADU").Value <> "" Then
                dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmADU").Value = dgvList.Rows(idx).Cells("clmADU").Value & clsEnv.ADU_NON
        End If

        ' DSF starts at 0 and adds 1 for the date box and 2 for the size box, giving 0 to 3.
        dgvList.Rows(idx).Cells("clmDSF").Value = "0"
        If chkDSFDATE.Checked Then
            dgvList.Rows(idx).Cells("clmDSF").Value = Val(dgvList.Rows(idx).Cells("clmDSF").Value) + 1
        End If
        If chkDSFSIZE.Checked Then
            dgvList.Rows(idx).Cells("clmDSF").Value = Val(dgvList.Rows(idx).Cells("clmDSF").Value) + 2
        End If

        dgvList.Rows(idx).Cells("clmKWD").Value = txtKWD.Text
        dgvList.Rows(idx).Cells("clmMAL").Value = chkMAL.Checked
        dgvList.Rows(idx).Cells("clmMAD").Value = txtMAD.Text
        ' MTP is built the same way as ADU from the five MTP boxes, comma separated in a fixed
        ' order.
        dgvList.Rows(idx).Cells("clmMTP").Value = ""
        If chkMTPBP.Checked Then
            If dgvList.Rows(idx).Cells("clmMTP").Value <> "" Then
                dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & clsEnv.MTP_PTH
        End If
        If chkMTPBT.Checked Then
            If dgvList.Rows(idx).Cells("clmMTP").Value <> "" Then
                dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & clsEnv.MTP_TXT
        End If
        If chkMTPBD.Checked Then
            If dgvList.Rows(idx).Cells("clmMTP").Value <> "" Then
                dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & clsEnv.MTP_DIF
        End If
        If chkMTPAO.Checked Then
            If dgvList.Rows(idx).Cells("clmMTP").Value <> "" Then
                dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & clsEnv.MTP_NWO
        End If
        If chkMTPAZ.Checked Then
            If dgvList.Rows(idx).Cells("clmMTP").Value <> "" Then
                dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & ","
            End If
            dgvList.Rows(idx).Cells("clmMTP").Value = dgvList.Rows(idx).Cells("clmMTP").Value & clsEnv.MTP_NWZ
        End If
        dgvList.Rows(idx).Cells("clmMLS").Value = txtMLS.Text
        dgvList.Rows(idx).Cells("clmMFS").Value = txtMFS.Text
        dgvList.Rows(idx).Cells("clmMOO").Value = chkMOO.Checked
        dgvList.Rows(idx).Cells("clmCMD").Value = chkCMD.Checked
        dgvList.Rows(idx).Cells("clmCLN").Value = txtCLN.Text
        dgvList.Rows(idx).Cells("clmCMI").Value = chkCMI.Checked
        dgvList.Rows(idx).Cells("clmCOO").Value = chkCOO.Checked
        dgvList.Rows(idx).Cells("clmBAL").Value = chkBAL.Checked
        dgvList.Rows(idx).Cells("clmICO").Value = chkICO.Checked
        dgvList.Rows(idx).Cells("clmSYN").Value = chkSYN.Checked

        ' The grid row is written to the arrays and serialized before the redraw, since DspList
        ' reads from the arrays.
        Call SaveList()
        '-- Cursor Change and List Draw
        FolEditFlag = False
        ' FolEditFlag is already False, so selecting the row inside DspList raises no discard
        ' prompt; the panel is then reloaded from the saved row.
        DspList(idx)

        ' False signals success to the button handlers.
        Return False

    End Function


    ''' <summary>
    ''' エラー表示
    ''' </summary>
    ''' <param name="funcnm">エラー箇所字列</param>
    ''' <param name="ex">システムエラー</param>
    ''' <remarks></remarks>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        ' The two-argument form always shows the message box after logging.
        Call SystemError(funcnm, ex, True)
    End Sub
    ''' <summary>
    ''' Logs the location and exception through WriteTraceLog and, when dsp is True, shows them in a
    ''' message box.
    ''' </summary>
    Private Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)
        Try

            ' Logging comes first so the error is recorded even if showing the box fails; any
            ' failure here is swallowed so error reporting never raises a new error.
            WriteTraceLog(funcnm, ex)
            If dsp Then
                MessageBox.Show("<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, clsMain.ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch e As Exception
        End Try
    End Sub

End Class
