<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHistory
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHistory))
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnReLoad = New System.Windows.Forms.Button()
        Me.btnText = New System.Windows.Forms.Button()
        Me.btnExec = New System.Windows.Forms.Button()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.dgvList = New FoldCheckEvt.clsDataGridView()
        Me.clmCheckDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmFile = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmOldDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmOldSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmNewDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmNewSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmUid = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPsw = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPsv = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPxy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(12, 673)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(120, 12)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "0 / 0"
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelect.Location = New System.Drawing.Point(326, 675)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(165, 21)
        Me.btnSelect.TabIndex = 2
        Me.btnSelect.Text = "SELECT ALL(全選択)"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCopy.Location = New System.Drawing.Point(497, 675)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(165, 21)
        Me.btnCopy.TabIndex = 3
        Me.btnCopy.Text = "COPY CLIPBOARD(コピー)"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnReLoad
        '
        Me.btnReLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReLoad.Location = New System.Drawing.Point(155, 675)
        Me.btnReLoad.Name = "btnReLoad"
        Me.btnReLoad.Size = New System.Drawing.Size(165, 21)
        Me.btnReLoad.TabIndex = 1
        Me.btnReLoad.Text = "RELOAD(再読込)"
        Me.btnReLoad.UseVisualStyleBackColor = True
        '
        'btnText
        '
        Me.btnText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnText.Location = New System.Drawing.Point(839, 675)
        Me.btnText.Name = "btnText"
        Me.btnText.Size = New System.Drawing.Size(165, 21)
        Me.btnText.TabIndex = 5
        Me.btnText.Text = "OPEN TEXT(テキストで開く)"
        Me.btnText.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExec.Location = New System.Drawing.Point(669, 675)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(165, 21)
        Me.btnExec.TabIndex = 4
        Me.btnExec.Text = "OPEN/EXEC(開く/実行)"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'tmrMain
        '
        Me.tmrMain.Enabled = True
        Me.tmrMain.Interval = 10000
        '
        'dgvList
        '
        Me.dgvList.AllowUserToAddRows = False
        Me.dgvList.AllowUserToDeleteRows = False
        Me.dgvList.AllowUserToResizeRows = False
        Me.dgvList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmCheckDate, Me.clmMode, Me.clmFile, Me.clmOldDate, Me.clmOldSize, Me.clmNewDate, Me.clmNewSize, Me.clmUid, Me.clmPsw, Me.clmPsv, Me.clmPxy})
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvList.DefaultCellStyle = DataGridViewCellStyle8
        Me.dgvList.Location = New System.Drawing.Point(12, 12)
        Me.dgvList.Name = "dgvList"
        Me.dgvList.ReadOnly = True
        Me.dgvList.RowHeadersVisible = False
        Me.dgvList.RowTemplate.Height = 21
        Me.dgvList.Size = New System.Drawing.Size(992, 658)
        Me.dgvList.TabIndex = 0
        '
        'clmCheckDate
        '
        Me.clmCheckDate.HeaderText = "Check Date"
        Me.clmCheckDate.Name = "clmCheckDate"
        Me.clmCheckDate.ReadOnly = True
        Me.clmCheckDate.Width = 125
        '
        'clmMode
        '
        Me.clmMode.HeaderText = "ADD/UPD/DEL"
        Me.clmMode.Name = "clmMode"
        Me.clmMode.ReadOnly = True
        Me.clmMode.Width = 80
        '
        'clmFile
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.clmFile.DefaultCellStyle = DataGridViewCellStyle11
        Me.clmFile.HeaderText = "File Path"
        Me.clmFile.Name = "clmFile"
        Me.clmFile.ReadOnly = True
        Me.clmFile.Width = 350
        '
        'clmOldDate
        '
        Me.clmOldDate.HeaderText = "Old File Date"
        Me.clmOldDate.Name = "clmOldDate"
        Me.clmOldDate.ReadOnly = True
        Me.clmOldDate.Width = 125
        '
        'clmOldSize
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmOldSize.DefaultCellStyle = DataGridViewCellStyle9
        Me.clmOldSize.HeaderText = "Old File Size"
        Me.clmOldSize.Name = "clmOldSize"
        Me.clmOldSize.ReadOnly = True
        Me.clmOldSize.Width = 80
        '
        'clmNewDate
        '
        Me.clmNewDate.HeaderText = "New File Date"
        Me.clmNewDate.Name = "clmNewDate"
        Me.clmNewDate.ReadOnly = True
        Me.clmNewDate.Width = 125
        '
        'clmNewSize
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.clmNewSize.DefaultCellStyle = DataGridViewCellStyle10
        Me.clmNewSize.HeaderText = "New File Size"
        Me.clmNewSize.Name = "clmNewSize"
        Me.clmNewSize.ReadOnly = True
        Me.clmNewSize.Width = 80
        '
        'clmUid
        '
        Me.clmUid.HeaderText = ""
        Me.clmUid.Name = "clmUid"
        Me.clmUid.ReadOnly = True
        Me.clmUid.Visible = False
        '
        'clmPsw
        '
        Me.clmPsw.HeaderText = ""
        Me.clmPsw.Name = "clmPsw"
        Me.clmPsw.ReadOnly = True
        Me.clmPsw.Visible = False
        '
        'clmPsv
        '
        Me.clmPsv.HeaderText = ""
        Me.clmPsv.Name = "clmPsv"
        Me.clmPsv.ReadOnly = True
        Me.clmPsv.Visible = False
        '
        'clmPxy
        '
        Me.clmPxy.HeaderText = ""
        Me.clmPxy.Name = "clmPxy"
        Me.clmPxy.ReadOnly = True
        Me.clmPxy.Visible = False
        '
        'frmHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1016, 704)
        Me.Controls.Add(Me.btnText)
        Me.Controls.Add(Me.btnReLoad)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.dgvList)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmHistory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dsp Update Log(更新履歴表示)"
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvList As clsDataGridView
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnReLoad As System.Windows.Forms.Button
    Friend WithEvents btnText As System.Windows.Forms.Button
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents clmCheckDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmMode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmFile As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmOldDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmOldSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmNewDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmNewSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmUid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmPsw As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmPsv As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmPxy As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
