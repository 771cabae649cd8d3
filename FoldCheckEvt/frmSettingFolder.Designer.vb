<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingFolder
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネント一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle3 = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingFolder))
        Me.dgvList = New System.Windows.Forms.DataGridView()
        Me.clmNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCHK = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.clmPTH = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmEXT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmSFD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmUID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPSW = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPSV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmADU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmDSF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmKWD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmICO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmBAL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmSYN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMAL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMAD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMTP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMLS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMFS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMOO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCMD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCLN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCOO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCMI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmDAT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMTM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCTM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtPTH = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkSFD = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtEXT = New System.Windows.Forms.TextBox()
        Me.chkADUADD = New System.Windows.Forms.CheckBox()
        Me.chkADUUPD = New System.Windows.Forms.CheckBox()
        Me.chkADUDEL = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkBAL = New System.Windows.Forms.CheckBox()
        Me.txtCLN = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUID = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPSW = New System.Windows.Forms.TextBox()
        Me.chkMTPBD = New System.Windows.Forms.CheckBox()
        Me.chkMTPBT = New System.Windows.Forms.CheckBox()
        Me.chkMTPBP = New System.Windows.Forms.CheckBox()
        Me.chkMTPAO = New System.Windows.Forms.CheckBox()
        Me.chkMTPAZ = New System.Windows.Forms.CheckBox()
        Me.lblMLS1 = New System.Windows.Forms.Label()
        Me.txtMLS = New System.Windows.Forms.TextBox()
        Me.lblCLN = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnUpd = New System.Windows.Forms.Button()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblMLS2 = New System.Windows.Forms.Label()
        Me.chkMAL = New System.Windows.Forms.CheckBox()
        Me.chkCMD = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkDSFSIZE = New System.Windows.Forms.CheckBox()
        Me.chkDSFDATE = New System.Windows.Forms.CheckBox()
        Me.txtMAD = New System.Windows.Forms.TextBox()
        Me.lblMAD = New System.Windows.Forms.Label()
        Me.chkPSV = New System.Windows.Forms.CheckBox()
        Me.chkSYN = New System.Windows.Forms.CheckBox()
        Me.tmrRowBak = New System.Windows.Forms.Timer(Me.components)
        Me.chkICO = New System.Windows.Forms.CheckBox()
        Me.chkCMI = New System.Windows.Forms.CheckBox()
        Me.chkCOO = New System.Windows.Forms.CheckBox()
        Me.txtMFS = New System.Windows.Forms.TextBox()
        Me.lblMFS = New System.Windows.Forms.Label()
        Me.chkMOO = New System.Windows.Forms.CheckBox()
        Me.txtKWD = New System.Windows.Forms.TextBox()
        Me.chkKWD = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkADUNON = New System.Windows.Forms.CheckBox()
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvList
        '
        Me.dgvList.AllowUserToAddRows = False
        Me.dgvList.AllowUserToDeleteRows = False
        Me.dgvList.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmNo, Me.clmCHK, Me.clmPTH, Me.clmEXT, Me.clmSFD, Me.clmUID, Me.clmPSW, Me.clmPSV, Me.clmADU, Me.clmDSF, Me.clmKWD, Me.clmICO, Me.clmBAL, Me.clmSYN, Me.clmMAL, Me.clmMAD, Me.clmMTP, Me.clmMLS, Me.clmMFS, Me.clmMOO, Me.clmCMD, Me.clmCLN, Me.clmCOO, Me.clmCMI, Me.clmDAT, Me.clmMTM, Me.clmCTM})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvList.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvList.Location = New System.Drawing.Point(12, 12)
        Me.dgvList.MultiSelect = False
        Me.dgvList.Name = "dgvList"
        Me.dgvList.RowHeadersVisible = False
        Me.dgvList.RowTemplate.Height = 21
        Me.dgvList.Size = New System.Drawing.Size(887, 192)
        Me.dgvList.TabIndex = 33
        Me.dgvList.TabStop = False
        '
        'clmNo
        '
        Me.clmNo.HeaderText = "No."
        Me.clmNo.Name = "clmNo"
        Me.clmNo.ReadOnly = True
        Me.clmNo.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmNo.Width = 40
        '
        'clmCHK
        '
        Me.clmCHK.HeaderText = "Check"
        Me.clmCHK.Name = "clmCHK"
        Me.clmCHK.ToolTipText = "Enable(有効)/Disable(無効)"
        Me.clmCHK.Width = 40
        '
        'clmPTH
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.clmPTH.DefaultCellStyle = DataGridViewCellStyle3
        Me.clmPTH.HeaderText = "Folder/File Path"
        Me.clmPTH.Name = "clmPTH"
        Me.clmPTH.ReadOnly = True
        Me.clmPTH.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmPTH.Width = 240
        '
        'clmEXT
        '
        Me.clmEXT.HeaderText = "Extensions"
        Me.clmEXT.Name = "clmEXT"
        Me.clmEXT.ReadOnly = True
        Me.clmEXT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmEXT.Width = 80
        '
        'clmSFD
        '
        Me.clmSFD.HeaderText = "Sub Folder"
        Me.clmSFD.Name = "clmSFD"
        Me.clmSFD.ReadOnly = True
        Me.clmSFD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmSFD.Width = 80
        '
        'clmUID
        '
        Me.clmUID.HeaderText = "User Id"
        Me.clmUID.Name = "clmUID"
        Me.clmUID.ReadOnly = True
        Me.clmUID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmUID.Visible = False
        Me.clmUID.Width = 60
        '
        'clmPSW
        '
        Me.clmPSW.HeaderText = "Password"
        Me.clmPSW.Name = "clmPSW"
        Me.clmPSW.ReadOnly = True
        Me.clmPSW.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmPSW.Visible = False
        Me.clmPSW.Width = 60
        '
        'clmPSV
        '
        Me.clmPSV.HeaderText = "PASV"
        Me.clmPSV.Name = "clmPSV"
        Me.clmPSV.ReadOnly = True
        Me.clmPSV.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmPSV.Visible = False
        Me.clmPSV.Width = 60
        '
        'clmADU
        '
        Me.clmADU.HeaderText = "ADD/UPD/DEL"
        Me.clmADU.Name = "clmADU"
        Me.clmADU.ReadOnly = True
        Me.clmADU.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmADU.Width = 80
        '
        'clmDSF
        '
        Me.clmDSF.HeaderText = "Comparison Item"
        Me.clmDSF.Name = "clmDSF"
        Me.clmDSF.ReadOnly = True
        Me.clmDSF.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmDSF.Visible = False
        Me.clmDSF.Width = 60
        '
        'clmKWD
        '
        Me.clmKWD.HeaderText = "Diff Text Keyword"
        Me.clmKWD.Name = "clmKWD"
        Me.clmKWD.ReadOnly = True
        Me.clmKWD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmKWD.Visible = False
        Me.clmKWD.Width = 60
        '
        'clmICO
        '
        Me.clmICO.HeaderText = "Icon"
        Me.clmICO.Name = "clmICO"
        Me.clmICO.ReadOnly = True
        Me.clmICO.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmICO.Width = 60
        '
        'clmBAL
        '
        Me.clmBAL.HeaderText = "Balloon"
        Me.clmBAL.Name = "clmBAL"
        Me.clmBAL.ReadOnly = True
        Me.clmBAL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmBAL.Width = 60
        '
        'clmSYN
        '
        Me.clmSYN.HeaderText = "Sync"
        Me.clmSYN.Name = "clmSYN"
        Me.clmSYN.ReadOnly = True
        Me.clmSYN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmSYN.Width = 60
        '
        'clmMAL
        '
        Me.clmMAL.HeaderText = "Mail"
        Me.clmMAL.Name = "clmMAL"
        Me.clmMAL.ReadOnly = True
        Me.clmMAL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMAL.Width = 60
        '
        'clmMAD
        '
        Me.clmMAD.HeaderText = "Mail To"
        Me.clmMAD.Name = "clmMAD"
        Me.clmMAD.ReadOnly = True
        Me.clmMAD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMAD.Visible = False
        Me.clmMAD.Width = 60
        '
        'clmMTP
        '
        Me.clmMTP.HeaderText = "Mail Type"
        Me.clmMTP.Name = "clmMTP"
        Me.clmMTP.ReadOnly = True
        Me.clmMTP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMTP.Visible = False
        Me.clmMTP.Width = 60
        '
        'clmMLS
        '
        Me.clmMLS.HeaderText = "Mail Lines"
        Me.clmMLS.Name = "clmMLS"
        Me.clmMLS.ReadOnly = True
        Me.clmMLS.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMLS.Visible = False
        Me.clmMLS.Width = 60
        '
        'clmMFS
        '
        Me.clmMFS.HeaderText = "Mail Files"
        Me.clmMFS.Name = "clmMFS"
        Me.clmMFS.ReadOnly = True
        Me.clmMFS.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMFS.Visible = False
        Me.clmMFS.Width = 60
        '
        'clmMOO
        '
        Me.clmMOO.HeaderText = "Mail Once"
        Me.clmMOO.Name = "clmMOO"
        Me.clmMOO.ReadOnly = True
        Me.clmMOO.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMOO.Visible = False
        Me.clmMOO.Width = 60
        '
        'clmCMD
        '
        Me.clmCMD.HeaderText = "Command"
        Me.clmCMD.Name = "clmCMD"
        Me.clmCMD.ReadOnly = True
        Me.clmCMD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCMD.Width = 60
        '
        'clmCLN
        '
        Me.clmCLN.HeaderText = "Comman Line"
        Me.clmCLN.Name = "clmCLN"
        Me.clmCLN.ReadOnly = True
        Me.clmCLN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCLN.Visible = False
        Me.clmCLN.Width = 60
        '
        'clmCOO
        '
        Me.clmCOO.HeaderText = "Command Once"
        Me.clmCOO.Name = "clmCOO"
        Me.clmCOO.ReadOnly = True
        Me.clmCOO.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCOO.Visible = False
        Me.clmCOO.Width = 60
        '
        'clmCMI
        '
        Me.clmCMI.HeaderText = "Command Minimized"
        Me.clmCMI.Name = "clmCMI"
        Me.clmCMI.ReadOnly = True
        Me.clmCMI.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCMI.Visible = False
        Me.clmCMI.Width = 60
        '
        'clmDAT
        '
        Me.clmDAT.HeaderText = "Data Path"
        Me.clmDAT.Name = "clmDAT"
        Me.clmDAT.ReadOnly = True
        Me.clmDAT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmDAT.Visible = False
        Me.clmDAT.Width = 60
        '
        'clmMTM
        '
        Me.clmMTM.HeaderText = ""
        Me.clmMTM.Name = "clmMTM"
        Me.clmMTM.ReadOnly = True
        Me.clmMTM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMTM.Visible = False
        Me.clmMTM.Width = 60
        '
        'clmCTM
        '
        Me.clmCTM.HeaderText = ""
        Me.clmCTM.Name = "clmCTM"
        Me.clmCTM.ReadOnly = True
        Me.clmCTM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmCTM.Visible = False
        Me.clmCTM.Width = 60
        '
        'txtPTH
        '
        Me.txtPTH.AllowDrop = True
        Me.txtPTH.Location = New System.Drawing.Point(18, 230)
        Me.txtPTH.Name = "txtPTH"
        Me.txtPTH.Size = New System.Drawing.Size(423, 19)
        Me.txtPTH.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 215)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(425, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Folder/File Path(監視フォルダ/ファイルPATH) (フォルダの最後の\や/必須)"
        '
        'chkSFD
        '
        Me.chkSFD.AutoSize = True
        Me.chkSFD.Location = New System.Drawing.Point(18, 360)
        Me.chkSFD.Name = "chkSFD"
        Me.chkSFD.Size = New System.Drawing.Size(228, 16)
        Me.chkSFD.TabIndex = 5
        Me.chkSFD.Text = "Sub Folder(サブフォルダを監視する)"
        Me.chkSFD.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 339)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(203, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Extensions(監視する拡張子:複数可)"
        '
        'txtEXT
        '
        Me.txtEXT.Location = New System.Drawing.Point(225, 335)
        Me.txtEXT.Name = "txtEXT"
        Me.txtEXT.Size = New System.Drawing.Size(216, 19)
        Me.txtEXT.TabIndex = 4
        '
        'chkADUADD
        '
        Me.chkADUADD.AutoSize = True
        Me.chkADUADD.Location = New System.Drawing.Point(203, 390)
        Me.chkADUADD.Name = "chkADUADD"
        Me.chkADUADD.Size = New System.Drawing.Size(78, 16)
        Me.chkADUADD.TabIndex = 6
        Me.chkADUADD.Text = "ADD(追加)"
        Me.chkADUADD.UseVisualStyleBackColor = True
        '
        'chkADUUPD
        '
        Me.chkADUUPD.AutoSize = True
        Me.chkADUUPD.Location = New System.Drawing.Point(283, 390)
        Me.chkADUUPD.Name = "chkADUUPD"
        Me.chkADUUPD.Size = New System.Drawing.Size(78, 16)
        Me.chkADUUPD.TabIndex = 7
        Me.chkADUUPD.Text = "UPD(更新)"
        Me.chkADUUPD.UseVisualStyleBackColor = True
        '
        'chkADUDEL
        '
        Me.chkADUDEL.AutoSize = True
        Me.chkADUDEL.Location = New System.Drawing.Point(363, 390)
        Me.chkADUDEL.Name = "chkADUDEL"
        Me.chkADUDEL.Size = New System.Drawing.Size(78, 16)
        Me.chkADUDEL.TabIndex = 8
        Me.chkADUDEL.Text = "DEL(削除)"
        Me.chkADUDEL.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 391)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(179, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "ADD/UPD/DEL(監視する更新状態)"
        '
        'chkBAL
        '
        Me.chkBAL.AutoSize = True
        Me.chkBAL.Location = New System.Drawing.Point(18, 526)
        Me.chkBAL.Name = "chkBAL"
        Me.chkBAL.Size = New System.Drawing.Size(276, 16)
        Me.chkBAL.TabIndex = 14
        Me.chkBAL.Text = "Baloon(監視条件一致時にバルーンを表示する)"
        Me.chkBAL.UseVisualStyleBackColor = True
        '
        'txtCLN
        '
        Me.txtCLN.AllowDrop = True
        Me.txtCLN.Location = New System.Drawing.Point(470, 420)
        Me.txtCLN.Name = "txtCLN"
        Me.txtCLN.Size = New System.Drawing.Size(423, 19)
        Me.txtCLN.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 295)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(137, 12)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Ftp User Id (ユーザID)"
        '
        'txtUID
        '
        Me.txtUID.Location = New System.Drawing.Point(225, 291)
        Me.txtUID.Name = "txtUID"
        Me.txtUID.Size = New System.Drawing.Size(216, 19)
        Me.txtUID.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 317)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(149, 12)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Ftp Password(パスワード)"
        '
        'txtPSW
        '
        Me.txtPSW.Location = New System.Drawing.Point(225, 313)
        Me.txtPSW.Name = "txtPSW"
        Me.txtPSW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPSW.Size = New System.Drawing.Size(138, 19)
        Me.txtPSW.TabIndex = 2
        '
        'chkMTPBD
        '
        Me.chkMTPBD.AutoSize = True
        Me.chkMTPBD.Location = New System.Drawing.Point(474, 300)
        Me.chkMTPBD.Name = "chkMTPBD"
        Me.chkMTPBD.Size = New System.Drawing.Size(228, 16)
        Me.chkMTPBD.TabIndex = 20
        Me.chkMTPBD.Text = "BODY DIFF(本文:更新ファイルの差分)"
        Me.chkMTPBD.UseVisualStyleBackColor = True
        '
        'chkMTPBT
        '
        Me.chkMTPBT.AutoSize = True
        Me.chkMTPBT.Location = New System.Drawing.Point(474, 283)
        Me.chkMTPBT.Name = "chkMTPBT"
        Me.chkMTPBT.Size = New System.Drawing.Size(228, 16)
        Me.chkMTPBT.TabIndex = 19
        Me.chkMTPBT.Text = "BODY TEXT(本文:更新ファイルの内容)"
        Me.chkMTPBT.UseVisualStyleBackColor = True
        '
        'chkMTPBP
        '
        Me.chkMTPBP.AutoSize = True
        Me.chkMTPBP.Location = New System.Drawing.Point(474, 266)
        Me.chkMTPBP.Name = "chkMTPBP"
        Me.chkMTPBP.Size = New System.Drawing.Size(228, 16)
        Me.chkMTPBP.TabIndex = 18
        Me.chkMTPBP.Text = "BODY PATH(本文:更新ファイルのPATH)"
        Me.chkMTPBP.UseVisualStyleBackColor = True
        '
        'chkMTPAO
        '
        Me.chkMTPAO.AutoSize = True
        Me.chkMTPAO.Location = New System.Drawing.Point(474, 317)
        Me.chkMTPAO.Name = "chkMTPAO"
        Me.chkMTPAO.Size = New System.Drawing.Size(174, 16)
        Me.chkMTPAO.TabIndex = 21
        Me.chkMTPAO.Text = "APPEND ORG(添付:そのまま)"
        Me.chkMTPAO.UseVisualStyleBackColor = True
        '
        'chkMTPAZ
        '
        Me.chkMTPAZ.AutoSize = True
        Me.chkMTPAZ.Location = New System.Drawing.Point(474, 334)
        Me.chkMTPAZ.Name = "chkMTPAZ"
        Me.chkMTPAZ.Size = New System.Drawing.Size(168, 16)
        Me.chkMTPAZ.TabIndex = 22
        Me.chkMTPAZ.Text = "APPEND ZIP(添付:ZIP圧縮)"
        Me.chkMTPAZ.UseVisualStyleBackColor = True
        '
        'lblMLS1
        '
        Me.lblMLS1.AutoSize = True
        Me.lblMLS1.Location = New System.Drawing.Point(718, 277)
        Me.lblMLS1.Name = "lblMLS1"
        Me.lblMLS1.Size = New System.Drawing.Size(77, 24)
        Me.lblMLS1.TabIndex = 25
        Me.lblMLS1.Text = "Mail Lines" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(メール行数)"
        Me.lblMLS1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMLS
        '
        Me.txtMLS.Location = New System.Drawing.Point(797, 280)
        Me.txtMLS.Name = "txtMLS"
        Me.txtMLS.Size = New System.Drawing.Size(82, 19)
        Me.txtMLS.TabIndex = 23
        Me.txtMLS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCLN
        '
        Me.lblCLN.AutoSize = True
        Me.lblCLN.Location = New System.Drawing.Point(472, 442)
        Me.lblCLN.Name = "lblCLN"
        Me.lblCLN.Size = New System.Drawing.Size(365, 48)
        Me.lblCLN.TabIndex = 26
        Me.lblCLN.Text = resources.GetString("lblCLN.Text")
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(472, 535)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(137, 21)
        Me.btnAdd.TabIndex = 30
        Me.btnAdd.Text = "ADD(一覧追加)"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnUpd
        '
        Me.btnUpd.Location = New System.Drawing.Point(615, 535)
        Me.btnUpd.Name = "btnUpd"
        Me.btnUpd.Size = New System.Drawing.Size(137, 21)
        Me.btnUpd.TabIndex = 31
        Me.btnUpd.Text = "UPD(一覧更新)"
        Me.btnUpd.UseVisualStyleBackColor = True
        '
        'btnDel
        '
        Me.btnDel.Location = New System.Drawing.Point(758, 535)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(137, 21)
        Me.btnDel.TabIndex = 32
        Me.btnDel.Text = "DEL(一覧削除)"
        Me.btnDel.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(18, 251)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(413, 36)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "Ex1. C:\Temp\                     Ex2. C:\Temp\Test.txt" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ex3" & _
            ". \\MyPc\Temp\                 Ex4. \\MyPc\Temp\Text.txt" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ex5. ftp://localhost/Temp/        Ex6" & _
            ". ftp://localhost/Temp/Test.txt"
        '
        'lblMLS2
        '
        Me.lblMLS2.AutoSize = True
        Me.lblMLS2.Location = New System.Drawing.Point(718, 302)
        Me.lblMLS2.Name = "lblMLS2"
        Me.lblMLS2.Size = New System.Drawing.Size(161, 12)
        Me.lblMLS2.TabIndex = 34
        Me.lblMLS2.Text = "(負値の時は末尾から Ex.-5)"
        '
        'chkMAL
        '
        Me.chkMAL.AutoSize = True
        Me.chkMAL.Location = New System.Drawing.Point(470, 214)
        Me.chkMAL.Name = "chkMAL"
        Me.chkMAL.Size = New System.Drawing.Size(426, 16)
        Me.chkMAL.TabIndex = 16
        Me.chkMAL.Text = "Mail(監視条件一致時にメールで通知する)            Mail To Address↓"
        Me.chkMAL.UseVisualStyleBackColor = True
        '
        'chkCMD
        '
        Me.chkCMD.AutoSize = True
        Me.chkCMD.Location = New System.Drawing.Point(470, 404)
        Me.chkCMD.Name = "chkCMD"
        Me.chkCMD.Size = New System.Drawing.Size(426, 16)
        Me.chkCMD.TabIndex = 26
        Me.chkCMD.Text = "Command(監視条件一致時にコマンドを実行する)          Command Line↓"
        Me.chkCMD.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 425)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(179, 12)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "Comparison Item(比較する項目)"
        '
        'chkDSFSIZE
        '
        Me.chkDSFSIZE.AutoSize = True
        Me.chkDSFSIZE.Location = New System.Drawing.Point(317, 424)
        Me.chkDSFSIZE.Name = "chkDSFSIZE"
        Me.chkDSFSIZE.Size = New System.Drawing.Size(96, 16)
        Me.chkDSFSIZE.TabIndex = 10
        Me.chkDSFSIZE.Text = "SIZE(サイズ)"
        Me.chkDSFSIZE.UseVisualStyleBackColor = True
        '
        'chkDSFDATE
        '
        Me.chkDSFDATE.AutoSize = True
        Me.chkDSFDATE.Location = New System.Drawing.Point(203, 424)
        Me.chkDSFDATE.Name = "chkDSFDATE"
        Me.chkDSFDATE.Size = New System.Drawing.Size(108, 16)
        Me.chkDSFDATE.TabIndex = 9
        Me.chkDSFDATE.Text = "DATE(更新日時)"
        Me.chkDSFDATE.UseVisualStyleBackColor = True
        '
        'txtMAD
        '
        Me.txtMAD.Location = New System.Drawing.Point(470, 230)
        Me.txtMAD.Name = "txtMAD"
        Me.txtMAD.Size = New System.Drawing.Size(423, 19)
        Me.txtMAD.TabIndex = 17
        '
        'lblMAD
        '
        Me.lblMAD.AutoSize = True
        Me.lblMAD.Location = New System.Drawing.Point(472, 251)
        Me.lblMAD.Name = "lblMAD"
        Me.lblMAD.Size = New System.Drawing.Size(419, 12)
        Me.lblMAD.TabIndex = 39
        Me.lblMAD.Text = "Ex. <aaa@xxx.com>;<bbb@xxx.com>          (Default=Setting Mail Value)"
        '
        'chkPSV
        '
        Me.chkPSV.AutoSize = True
        Me.chkPSV.Location = New System.Drawing.Point(369, 315)
        Me.chkPSV.Name = "chkPSV"
        Me.chkPSV.Size = New System.Drawing.Size(72, 16)
        Me.chkPSV.TabIndex = 3
        Me.chkPSV.Text = "Ftp PASV"
        Me.chkPSV.UseVisualStyleBackColor = True
        '
        'chkSYN
        '
        Me.chkSYN.AutoSize = True
        Me.chkSYN.Location = New System.Drawing.Point(18, 543)
        Me.chkSYN.Name = "chkSYN"
        Me.chkSYN.Size = New System.Drawing.Size(354, 16)
        Me.chkSYN.TabIndex = 15
        Me.chkSYN.Text = "Sync Folder(オリジナルフォルダのミラーを作成し同期する)"
        Me.chkSYN.UseVisualStyleBackColor = True
        '
        'tmrRowBak
        '
        Me.tmrRowBak.Interval = 1
        '
        'chkICO
        '
        Me.chkICO.AutoSize = True
        Me.chkICO.Location = New System.Drawing.Point(18, 509)
        Me.chkICO.Name = "chkICO"
        Me.chkICO.Size = New System.Drawing.Size(276, 16)
        Me.chkICO.TabIndex = 13
        Me.chkICO.Text = "Icon  (監視条件一致時にアイコンを点滅する)"
        Me.chkICO.UseVisualStyleBackColor = True
        '
        'chkCMI
        '
        Me.chkCMI.AutoSize = True
        Me.chkCMI.Location = New System.Drawing.Point(474, 509)
        Me.chkCMI.Name = "chkCMI"
        Me.chkCMI.Size = New System.Drawing.Size(264, 16)
        Me.chkCMI.TabIndex = 29
        Me.chkCMI.Text = "Hidden(ウィンドウを表示しないで実行する)"
        Me.chkCMI.UseVisualStyleBackColor = True
        '
        'chkCOO
        '
        Me.chkCOO.AutoSize = True
        Me.chkCOO.Location = New System.Drawing.Point(474, 492)
        Me.chkCOO.Name = "chkCOO"
        Me.chkCOO.Size = New System.Drawing.Size(396, 16)
        Me.chkCOO.TabIndex = 28
        Me.chkCOO.Text = "Only Once(監視間隔内の複数の更新をリスト渡しで1回だけ実行する)"
        Me.chkCOO.UseVisualStyleBackColor = True
        '
        'txtMFS
        '
        Me.txtMFS.Location = New System.Drawing.Point(797, 346)
        Me.txtMFS.Name = "txtMFS"
        Me.txtMFS.Size = New System.Drawing.Size(82, 19)
        Me.txtMFS.TabIndex = 24
        Me.txtMFS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblMFS
        '
        Me.lblMFS.AutoSize = True
        Me.lblMFS.Location = New System.Drawing.Point(473, 352)
        Me.lblMFS.Name = "lblMFS"
        Me.lblMFS.Size = New System.Drawing.Size(317, 12)
        Me.lblMFS.TabIndex = 47
        Me.lblMFS.Text = "Files One Mail(１通のメールで通知する更新ファイル数)"
        '
        'chkMOO
        '
        Me.chkMOO.AutoSize = True
        Me.chkMOO.Location = New System.Drawing.Point(474, 368)
        Me.chkMOO.Name = "chkMOO"
        Me.chkMOO.Size = New System.Drawing.Size(408, 16)
        Me.chkMOO.TabIndex = 25
        Me.chkMOO.Text = "Only Once(監視間隔内に複数の通知メールがあっても1回だけ送信する)"
        Me.chkMOO.UseVisualStyleBackColor = True
        '
        'txtKWD
        '
        Me.txtKWD.Location = New System.Drawing.Point(18, 458)
        Me.txtKWD.Name = "txtKWD"
        Me.txtKWD.Size = New System.Drawing.Size(423, 19)
        Me.txtKWD.TabIndex = 12
        '
        'chkKWD
        '
        Me.chkKWD.AutoSize = True
        Me.chkKWD.Location = New System.Drawing.Point(18, 441)
        Me.chkKWD.Name = "chkKWD"
        Me.chkKWD.Size = New System.Drawing.Size(402, 16)
        Me.chkKWD.TabIndex = 11
        Me.chkKWD.Text = "Diff Text Keyword(指定キーワードが差分テキストに含まれる時のみ)"
        Me.chkKWD.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 479)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(425, 12)
        Me.Label4.TabIndex = 48
        Me.Label4.Text = "Ex1. key1 key2 key3   Ex2. key1 OR key2   Ex3. key1 AND (key2 OR key3)"
        '
        'chkADUNON
        '
        Me.chkADUNON.AutoSize = True
        Me.chkADUNON.Location = New System.Drawing.Point(203, 407)
        Me.chkADUNON.Name = "chkADUNON"
        Me.chkADUNON.Size = New System.Drawing.Size(222, 16)
        Me.chkADUNON.TabIndex = 49
        Me.chkADUNON.Text = "NON(追加/更新/削除が無い事を監視)"
        Me.chkADUNON.UseVisualStyleBackColor = True
        '
        'frmSettingFolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 569)
        Me.Controls.Add(Me.chkADUNON)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkKWD)
        Me.Controls.Add(Me.txtKWD)
        Me.Controls.Add(Me.chkMOO)
        Me.Controls.Add(Me.txtMFS)
        Me.Controls.Add(Me.lblMFS)
        Me.Controls.Add(Me.chkCOO)
        Me.Controls.Add(Me.chkCMI)
        Me.Controls.Add(Me.chkICO)
        Me.Controls.Add(Me.chkSYN)
        Me.Controls.Add(Me.chkPSV)
        Me.Controls.Add(Me.lblMAD)
        Me.Controls.Add(Me.txtMAD)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkDSFSIZE)
        Me.Controls.Add(Me.chkDSFDATE)
        Me.Controls.Add(Me.chkCMD)
        Me.Controls.Add(Me.chkMAL)
        Me.Controls.Add(Me.lblMLS2)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnUpd)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lblCLN)
        Me.Controls.Add(Me.lblMLS1)
        Me.Controls.Add(Me.txtMLS)
        Me.Controls.Add(Me.chkMTPAZ)
        Me.Controls.Add(Me.chkMTPAO)
        Me.Controls.Add(Me.chkMTPBD)
        Me.Controls.Add(Me.chkMTPBT)
        Me.Controls.Add(Me.chkMTPBP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtPSW)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtUID)
        Me.Controls.Add(Me.txtCLN)
        Me.Controls.Add(Me.chkBAL)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkADUDEL)
        Me.Controls.Add(Me.chkADUUPD)
        Me.Controls.Add(Me.chkADUADD)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtEXT)
        Me.Controls.Add(Me.chkSFD)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPTH)
        Me.Controls.Add(Me.dgvList)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSettingFolder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setting Folder(フォルダ設定)"
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvList As System.Windows.Forms.DataGridView
    Friend WithEvents txtPTH As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkSFD As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtEXT As System.Windows.Forms.TextBox
    Friend WithEvents chkADUADD As System.Windows.Forms.CheckBox
    Friend WithEvents chkADUUPD As System.Windows.Forms.CheckBox
    Friend WithEvents chkADUDEL As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkBAL As System.Windows.Forms.CheckBox
    Friend WithEvents txtCLN As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUID As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPSW As System.Windows.Forms.TextBox
    Friend WithEvents chkMTPBD As System.Windows.Forms.CheckBox
    Friend WithEvents chkMTPBT As System.Windows.Forms.CheckBox
    Friend WithEvents chkMTPBP As System.Windows.Forms.CheckBox
    Friend WithEvents chkMTPAO As System.Windows.Forms.CheckBox
    Friend WithEvents chkMTPAZ As System.Windows.Forms.CheckBox
    Friend WithEvents lblMLS1 As System.Windows.Forms.Label
    Friend WithEvents txtMLS As System.Windows.Forms.TextBox
    Friend WithEvents lblCLN As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnUpd As System.Windows.Forms.Button
    Friend WithEvents btnDel As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblMLS2 As System.Windows.Forms.Label
    Friend WithEvents chkMAL As System.Windows.Forms.CheckBox
    Friend WithEvents chkCMD As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkDSFSIZE As System.Windows.Forms.CheckBox
    Friend WithEvents chkDSFDATE As System.Windows.Forms.CheckBox
    Friend WithEvents txtMAD As System.Windows.Forms.TextBox
    Friend WithEvents lblMAD As System.Windows.Forms.Label
    Friend WithEvents chkPSV As System.Windows.Forms.CheckBox
    Friend WithEvents chkSYN As System.Windows.Forms.CheckBox
    Friend WithEvents tmrRowBak As System.Windows.Forms.Timer
    Friend WithEvents chkICO As System.Windows.Forms.CheckBox
    Friend WithEvents chkCMI As System.Windows.Forms.CheckBox
    Friend WithEvents chkCOO As System.Windows.Forms.CheckBox
    Friend WithEvents txtMFS As System.Windows.Forms.TextBox
    Friend WithEvents lblMFS As System.Windows.Forms.Label
    Friend WithEvents chkMOO As System.Windows.Forms.CheckBox
    Friend WithEvents txtKWD As System.Windows.Forms.TextBox
    Friend WithEvents chkKWD As System.Windows.Forms.CheckBox
    Friend WithEvents clmNo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCHK As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents clmPTH As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmEXT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmSFD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmUID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmPSW As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmPSV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmADU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDSF As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmKWD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmICO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmBAL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmSYN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMAL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMAD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMTP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMLS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMFS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMOO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCMD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCLN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCOO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCMI As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmDAT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMTM As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCTM As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkADUNON As System.Windows.Forms.CheckBox
End Class
