<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmain))
        Me.lstItems = New System.Windows.Forms.ListView()
        Me.cFilename = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cDuration = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cInfo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cProgress = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pBottom = New System.Windows.Forms.Panel()
        Me.cmdBrowseOutputFolder = New GraphicsUI.UIButton()
        Me.txtOutputFolder = New System.Windows.Forms.TextBox()
        Me.chkSpecifyOutputFolder = New System.Windows.Forms.CheckBox()
        Me.cboProfile = New System.Windows.Forms.ComboBox()
        Me.lblQuality = New System.Windows.Forms.Label()
        Me.cmdRemove = New GraphicsUI.UIButton()
        Me.cmdAdd = New GraphicsUI.UIButton()
        Me.cmdConvert = New GraphicsUI.UIButton()
        Me.pTop = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pBottom.SuspendLayout
        Me.pTop.SuspendLayout
        Me.SuspendLayout
        '
        'lstItems
        '
        Me.lstItems.BackColor = System.Drawing.Color.FromArgb(CType(CType(40,Byte),Integer), CType(CType(81,Byte),Integer), CType(CType(155,Byte),Integer))
        Me.lstItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.cFilename, Me.cDuration, Me.cInfo, Me.cProgress})
        Me.lstItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstItems.ForeColor = System.Drawing.Color.White
        Me.lstItems.FullRowSelect = true
        Me.lstItems.Location = New System.Drawing.Point(0, 57)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(1184, 509)
        Me.lstItems.TabIndex = 0
        Me.lstItems.UseCompatibleStateImageBehavior = false
        Me.lstItems.View = System.Windows.Forms.View.Details
        '
        'cFilename
        '
        Me.cFilename.Text = "文件名"
        Me.cFilename.Width = 300
        '
        'cDuration
        '
        Me.cDuration.Text = "时长"
        Me.cDuration.Width = 120
        '
        'cInfo
        '
        Me.cInfo.Text = "信息"
        Me.cInfo.Width = 300
        '
        'cProgress
        '
        Me.cProgress.Text = "进度"
        Me.cProgress.Width = 250
        '
        'pBottom
        '
        Me.pBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.pBottom.Controls.Add(Me.cmdBrowseOutputFolder)
        Me.pBottom.Controls.Add(Me.txtOutputFolder)
        Me.pBottom.Controls.Add(Me.chkSpecifyOutputFolder)
        Me.pBottom.Controls.Add(Me.cboProfile)
        Me.pBottom.Controls.Add(Me.lblQuality)
        Me.pBottom.Controls.Add(Me.cmdRemove)
        Me.pBottom.Controls.Add(Me.cmdAdd)
        Me.pBottom.Controls.Add(Me.cmdConvert)
        Me.pBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pBottom.Location = New System.Drawing.Point(0, 566)
        Me.pBottom.Name = "pBottom"
        Me.pBottom.Size = New System.Drawing.Size(1184, 53)
        Me.pBottom.TabIndex = 2
        '
        'cmdBrowseOutputFolder
        '
        Me.cmdBrowseOutputFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdBrowseOutputFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.cmdBrowseOutputFolder.ExtraText = Nothing
        Me.cmdBrowseOutputFolder.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdBrowseOutputFolder.FlatAppearance.BorderSize = 0
        Me.cmdBrowseOutputFolder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdBrowseOutputFolder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdBrowseOutputFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowseOutputFolder.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdBrowseOutputFolder.ForeColor = System.Drawing.Color.White
        Me.cmdBrowseOutputFolder.Location = New System.Drawing.Point(704, 8)
        Me.cmdBrowseOutputFolder.Name = "cmdBrowseOutputFolder"
        Me.cmdBrowseOutputFolder.PaletteMode = Global.GraphicsUI.PaletteMode.WindowsDefault
        Me.cmdBrowseOutputFolder.Size = New System.Drawing.Size(84, 33)
        Me.cmdBrowseOutputFolder.TabIndex = 8
        Me.cmdBrowseOutputFolder.Text = "浏览"
        Me.cmdBrowseOutputFolder.UseVisualStyleBackColor = false
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(545, 14)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.ReadOnly = true
        Me.txtOutputFolder.Size = New System.Drawing.Size(153, 22)
        Me.txtOutputFolder.TabIndex = 7
        '
        'chkSpecifyOutputFolder
        '
        Me.chkSpecifyOutputFolder.AutoSize = true
        Me.chkSpecifyOutputFolder.ForeColor = System.Drawing.Color.White
        Me.chkSpecifyOutputFolder.Location = New System.Drawing.Point(400, 19)
        Me.chkSpecifyOutputFolder.Name = "chkSpecifyOutputFolder"
        Me.chkSpecifyOutputFolder.Size = New System.Drawing.Size(139, 17)
        Me.chkSpecifyOutputFolder.TabIndex = 6
        Me.chkSpecifyOutputFolder.Text = "指定输出文件夹"
        Me.chkSpecifyOutputFolder.UseVisualStyleBackColor = true
        '
        'cboProfile
        '
        Me.cboProfile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cboProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfile.FormattingEnabled = true
        Me.cboProfile.Location = New System.Drawing.Point(866, 14)
        Me.cboProfile.Name = "cboProfile"
        Me.cboProfile.Size = New System.Drawing.Size(87, 21)
        Me.cboProfile.TabIndex = 5
        '
        'lblQuality
        '
        Me.lblQuality.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblQuality.AutoSize = true
        Me.lblQuality.ForeColor = System.Drawing.Color.White
        Me.lblQuality.Location = New System.Drawing.Point(817, 17)
        Me.lblQuality.Name = "lblQuality"
        Me.lblQuality.Size = New System.Drawing.Size(43, 13)
        Me.lblQuality.TabIndex = 4
        Me.lblQuality.Text = "画质"
        '
        'cmdRemove
        '
        Me.cmdRemove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.cmdRemove.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.cmdRemove.ExtraText = Nothing
        Me.cmdRemove.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdRemove.FlatAppearance.BorderSize = 0
        Me.cmdRemove.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdRemove.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdRemove.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdRemove.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdRemove.ForeColor = System.Drawing.Color.White
        Me.cmdRemove.Location = New System.Drawing.Point(139, 8)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.PaletteMode = Global.GraphicsUI.PaletteMode.WindowsDefault
        Me.cmdRemove.Size = New System.Drawing.Size(201, 33)
        Me.cmdRemove.TabIndex = 3
        Me.cmdRemove.Text = "从列表移除文件"
        Me.cmdRemove.UseVisualStyleBackColor = false
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.cmdAdd.ExtraText = Nothing
        Me.cmdAdd.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdAdd.FlatAppearance.BorderSize = 0
        Me.cmdAdd.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdd.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdAdd.ForeColor = System.Drawing.Color.White
        Me.cmdAdd.Location = New System.Drawing.Point(12, 8)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.PaletteMode = Global.GraphicsUI.PaletteMode.WindowsDefault
        Me.cmdAdd.Size = New System.Drawing.Size(121, 33)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "添加文件"
        Me.cmdAdd.UseVisualStyleBackColor = false
        '
        'cmdConvert
        '
        Me.cmdConvert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdConvert.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.cmdConvert.ExtraText = Nothing
        Me.cmdConvert.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdConvert.FlatAppearance.BorderSize = 0
        Me.cmdConvert.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdConvert.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39,Byte),Integer), CType(CType(90,Byte),Integer), CType(CType(176,Byte),Integer))
        Me.cmdConvert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdConvert.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.cmdConvert.ForeColor = System.Drawing.Color.White
        Me.cmdConvert.Location = New System.Drawing.Point(968, 8)
        Me.cmdConvert.Name = "cmdConvert"
        Me.cmdConvert.PaletteMode = Global.GraphicsUI.PaletteMode.WindowsDefault
        Me.cmdConvert.Size = New System.Drawing.Size(204, 33)
        Me.cmdConvert.TabIndex = 1
        Me.cmdConvert.Text = "开始转换"
        Me.cmdConvert.UseVisualStyleBackColor = false
        '
        'pTop
        '
        Me.pTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(26,Byte),Integer), CType(CType(60,Byte),Integer), CType(CType(117,Byte),Integer))
        Me.pTop.Controls.Add(Me.lblTitle)
        Me.pTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pTop.Location = New System.Drawing.Point(0, 0)
        Me.pTop.Name = "pTop"
        Me.pTop.Size = New System.Drawing.Size(1184, 57)
        Me.pTop.TabIndex = 3
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = true
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(24, 19)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(260, 21)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "将 vMix AVI 转换为 ProRes MOV"
        '
        'frmmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40,Byte),Integer), CType(CType(81,Byte),Integer), CType(CType(155,Byte),Integer))
        Me.ClientSize = New System.Drawing.Size(1184, 619)
        Me.Controls.Add(Me.lstItems)
        Me.Controls.Add(Me.pTop)
        Me.Controls.Add(Me.pBottom)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "frmmain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "vMix 媒体转换器"
        Me.pBottom.ResumeLayout(false)
        Me.pBottom.PerformLayout
        Me.pTop.ResumeLayout(false)
        Me.pTop.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents lstItems As System.Windows.Forms.ListView
    Friend WithEvents pBottom As System.Windows.Forms.Panel
    Friend WithEvents cmdConvert As GraphicsUI.UIButton
    Friend WithEvents cFilename As System.Windows.Forms.ColumnHeader
    Friend WithEvents cInfo As System.Windows.Forms.ColumnHeader
    Friend WithEvents cProgress As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdAdd As GraphicsUI.UIButton
    Friend WithEvents cmdRemove As GraphicsUI.UIButton
    Friend WithEvents cDuration As System.Windows.Forms.ColumnHeader
    Friend WithEvents pTop As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblQuality As System.Windows.Forms.Label
    Friend WithEvents cboProfile As System.Windows.Forms.ComboBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents chkSpecifyOutputFolder As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBrowseOutputFolder As GraphicsUI.UIButton
End Class
