<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnuMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuLicense = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSepa1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSettingCommon = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSettingMail = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSettingFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSepa2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSyncFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSync = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCheckFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOrg = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuHistory = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSepa3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuStart = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuStop = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSepa4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuEnd = New System.Windows.Forms.ToolStripMenuItem
        Me.nicMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.lblMessage = New System.Windows.Forms.Label
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrUpd = New System.Windows.Forms.Timer(Me.components)
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLicense, Me.mnuSepa1, Me.mnuSettingCommon, Me.mnuSettingMail, Me.mnuSettingFolder, Me.mnuSepa2, Me.mnuSyncFolder, Me.mnuCheckFolder, Me.mnuHistory, Me.mnuSepa3, Me.mnuStart, Me.mnuStop, Me.mnuSepa4, Me.mnuEnd})
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.ShowImageMargin = False
        Me.mnuMain.Size = New System.Drawing.Size(250, 248)
        '
        'mnuLicense
        '
        Me.mnuLicense.Name = "mnuLicense"
        Me.mnuLicense.Size = New System.Drawing.Size(249, 22)
        Me.mnuLicense.Text = "License Key"
        '
        'mnuSepa1
        '
        Me.mnuSepa1.Name = "mnuSepa1"
        Me.mnuSepa1.Size = New System.Drawing.Size(246, 6)
        '
        'mnuSettingCommon
        '
        Me.mnuSettingCommon.Name = "mnuSettingCommon"
        Me.mnuSettingCommon.Size = New System.Drawing.Size(249, 22)
        Me.mnuSettingCommon.Text = "Setting Common  (共通設定)"
        '
        'mnuSettingMail
        '
        Me.mnuSettingMail.Name = "mnuSettingMail"
        Me.mnuSettingMail.Size = New System.Drawing.Size(249, 22)
        Me.mnuSettingMail.Text = "Setting Mail    (メール設定)"
        '
        'mnuSettingFolder
        '
        Me.mnuSettingFolder.Name = "mnuSettingFolder"
        Me.mnuSettingFolder.Size = New System.Drawing.Size(249, 22)
        Me.mnuSettingFolder.Text = "Setting Folder  (フォルダ設定)"
        '
        'mnuSepa2
        '
        Me.mnuSepa2.Name = "mnuSepa2"
        Me.mnuSepa2.Size = New System.Drawing.Size(246, 6)
        '
        'mnuSyncFolder
        '
        Me.mnuSyncFolder.DropDown = Me.mnuSync
        Me.mnuSyncFolder.Name = "mnuSyncFolder"
        Me.mnuSyncFolder.Size = New System.Drawing.Size(249, 22)
        Me.mnuSyncFolder.Text = "Dsp Sync Folder (同期フォルダ表示)"
        '
        'mnuSync
        '
        Me.mnuSync.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.mnuSync.Name = "mnuMain"
        Me.mnuSync.OwnerItem = Me.mnuSyncFolder
        Me.mnuSync.ShowImageMargin = False
        Me.mnuSync.Size = New System.Drawing.Size(36, 4)
        '
        'mnuCheckFolder
        '
        Me.mnuCheckFolder.DropDown = Me.mnuOrg
        Me.mnuCheckFolder.Name = "mnuCheckFolder"
        Me.mnuCheckFolder.Size = New System.Drawing.Size(249, 22)
        Me.mnuCheckFolder.Text = "Dsp Org  Folder (監視フォルダ表示)"
        '
        'mnuOrg
        '
        Me.mnuOrg.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.mnuOrg.Name = "mnuMain"
        Me.mnuOrg.OwnerItem = Me.mnuCheckFolder
        Me.mnuOrg.ShowImageMargin = False
        Me.mnuOrg.Size = New System.Drawing.Size(36, 4)
        '
        'mnuHistory
        '
        Me.mnuHistory.Name = "mnuHistory"
        Me.mnuHistory.Size = New System.Drawing.Size(249, 22)
        Me.mnuHistory.Text = "Dsp Update Log  (更新履歴表示)"
        '
        'mnuSepa3
        '
        Me.mnuSepa3.Name = "mnuSepa3"
        Me.mnuSepa3.Size = New System.Drawing.Size(246, 6)
        '
        'mnuStart
        '
        Me.mnuStart.Name = "mnuStart"
        Me.mnuStart.Size = New System.Drawing.Size(249, 22)
        Me.mnuStart.Text = "Check Start     (監視開始)"
        '
        'mnuStop
        '
        Me.mnuStop.Name = "mnuStop"
        Me.mnuStop.Size = New System.Drawing.Size(249, 22)
        Me.mnuStop.Text = "Check Stop      (監視停止)"
        '
        'mnuSepa4
        '
        Me.mnuSepa4.Name = "mnuSepa4"
        Me.mnuSepa4.Size = New System.Drawing.Size(246, 6)
        '
        'mnuEnd
        '
        Me.mnuEnd.Name = "mnuEnd"
        Me.mnuEnd.Size = New System.Drawing.Size(249, 22)
        Me.mnuEnd.Text = "End"
        '
        'nicMain
        '
        Me.nicMain.ContextMenuStrip = Me.mnuMain
        Me.nicMain.Icon = CType(resources.GetObject("nicMain.Icon"), System.Drawing.Icon)
        Me.nicMain.Visible = True
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(0, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(227, 40)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "icon.ico")
        Me.imgList.Images.SetKeyName(1, "icon3.ico")
        Me.imgList.Images.SetKeyName(2, "icon2.ico")
        '
        'tmrUpd
        '
        Me.tmrUpd.Interval = 500
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(225, 42)
        Me.Controls.Add(Me.lblMessage)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.mnuMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuLicense As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepa1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSettingMail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepa2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSettingFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSepa3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nicMain As System.Windows.Forms.NotifyIcon
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents mnuHistory As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSyncFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSync As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSepa4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCheckFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOrg As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents tmrUpd As System.Windows.Forms.Timer
    Friend WithEvents mnuSettingCommon As System.Windows.Forms.ToolStripMenuItem

End Class
