<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBitmap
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
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New GraphicsUI.UIButton()
        Me.cboSizeMode = New System.Windows.Forms.ComboBox()
        Me.lblSizeMode = New System.Windows.Forms.Label()
        Me.pBottom = New System.Windows.Forms.Panel()
        Me.cmdApply = New GraphicsUI.UIButton()
        Me.cmdCancel = New GraphicsUI.UIButton()
        Me.cmdOK = New GraphicsUI.UIButton()
        Me.lblWrapX = New System.Windows.Forms.Label()
        Me.cboWrapX = New System.Windows.Forms.ComboBox()
        Me.lblWrapY = New System.Windows.Forms.Label()
        Me.cboWrapY = New System.Windows.Forms.ComboBox()
        Me.lstTextures = New System.Windows.Forms.ListView()
        Me.lstCategories = New System.Windows.Forms.ListBox()
        Me.lblScaleX = New System.Windows.Forms.Label()
        Me.txtScaleX = New System.Windows.Forms.TextBox()
        Me.txtScaleY = New System.Windows.Forms.TextBox()
        Me.lblScaleY = New System.Windows.Forms.Label()
        Me.pTop = New System.Windows.Forms.Panel()
        Me.pBottom.SuspendLayout()
        Me.pTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(12, 174)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(460, 22)
        Me.txtSource.TabIndex = 0
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.Color.DodgerBlue
        Me.cmdBrowse.ExtraText = Nothing
        Me.cmdBrowse.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdBrowse.FlatAppearance.BorderSize = 0
        Me.cmdBrowse.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdBrowse.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowse.ForeColor = System.Drawing.Color.White
        Me.cmdBrowse.Location = New System.Drawing.Point(478, 172)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.PaletteMode = GraphicsUI.PaletteMode.Custom
        Me.cmdBrowse.Size = New System.Drawing.Size(75, 23)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "浏览"
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'cboSizeMode
        '
        Me.cboSizeMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSizeMode.FormattingEnabled = True
        Me.cboSizeMode.Location = New System.Drawing.Point(87, 203)
        Me.cboSizeMode.Name = "cboSizeMode"
        Me.cboSizeMode.Size = New System.Drawing.Size(121, 21)
        Me.cboSizeMode.TabIndex = 2
        '
        'lblSizeMode
        '
        Me.lblSizeMode.AutoSize = True
        Me.lblSizeMode.ForeColor = System.Drawing.Color.White
        Me.lblSizeMode.Location = New System.Drawing.Point(12, 206)
        Me.lblSizeMode.Name = "lblSizeMode"
        Me.lblSizeMode.Size = New System.Drawing.Size(60, 13)
        Me.lblSizeMode.TabIndex = 3
        Me.lblSizeMode.Text = "尺寸模式"
        '
        'pBottom
        '
        Me.pBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.pBottom.Controls.Add(Me.cmdApply)
        Me.pBottom.Controls.Add(Me.cmdCancel)
        Me.pBottom.Controls.Add(Me.cmdOK)
        Me.pBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pBottom.Location = New System.Drawing.Point(0, 350)
        Me.pBottom.Name = "pBottom"
        Me.pBottom.Size = New System.Drawing.Size(565, 48)
        Me.pBottom.TabIndex = 4
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.cmdApply.ExtraText = Nothing
        Me.cmdApply.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdApply.FlatAppearance.BorderSize = 0
        Me.cmdApply.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdApply.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdApply.ForeColor = System.Drawing.Color.White
        Me.cmdApply.Location = New System.Drawing.Point(12, 7)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.PaletteMode = GraphicsUI.PaletteMode.Custom
        Me.cmdApply.Size = New System.Drawing.Size(75, 33)
        Me.cmdApply.TabIndex = 3
        Me.cmdApply.Text = "应用"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ExtraText = Nothing
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdCancel.FlatAppearance.BorderSize = 0
        Me.cmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.Location = New System.Drawing.Point(447, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.PaletteMode = GraphicsUI.PaletteMode.Custom
        Me.cmdCancel.Size = New System.Drawing.Size(106, 33)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "取消"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.cmdOK.ExtraText = Nothing
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdOK.FlatAppearance.BorderSize = 0
        Me.cmdOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(366, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PaletteMode = GraphicsUI.PaletteMode.Custom
        Me.cmdOK.Size = New System.Drawing.Size(75, 33)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lblWrapX
        '
        Me.lblWrapX.AutoSize = True
        Me.lblWrapX.ForeColor = System.Drawing.Color.White
        Me.lblWrapX.Location = New System.Drawing.Point(12, 233)
        Me.lblWrapX.Name = "lblWrapX"
        Me.lblWrapX.Size = New System.Drawing.Size(44, 13)
        Me.lblWrapX.TabIndex = 6
        Me.lblWrapX.Text = "Wrap X"
        '
        'cboWrapX
        '
        Me.cboWrapX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWrapX.FormattingEnabled = True
        Me.cboWrapX.Location = New System.Drawing.Point(87, 230)
        Me.cboWrapX.Name = "cboWrapX"
        Me.cboWrapX.Size = New System.Drawing.Size(121, 21)
        Me.cboWrapX.TabIndex = 5
        '
        'lblWrapY
        '
        Me.lblWrapY.AutoSize = True
        Me.lblWrapY.ForeColor = System.Drawing.Color.White
        Me.lblWrapY.Location = New System.Drawing.Point(12, 260)
        Me.lblWrapY.Name = "lblWrapY"
        Me.lblWrapY.Size = New System.Drawing.Size(43, 13)
        Me.lblWrapY.TabIndex = 8
        Me.lblWrapY.Text = "Wrap Y"
        '
        'cboWrapY
        '
        Me.cboWrapY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWrapY.FormattingEnabled = True
        Me.cboWrapY.Location = New System.Drawing.Point(87, 257)
        Me.cboWrapY.Name = "cboWrapY"
        Me.cboWrapY.Size = New System.Drawing.Size(121, 21)
        Me.cboWrapY.TabIndex = 7
        '
        'lstTextures
        '
        Me.lstTextures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstTextures.HideSelection = False
        Me.lstTextures.Location = New System.Drawing.Point(130, 10)
        Me.lstTextures.Name = "lstTextures"
        Me.lstTextures.Size = New System.Drawing.Size(425, 146)
        Me.lstTextures.TabIndex = 0
        Me.lstTextures.UseCompatibleStateImageBehavior = False
        '
        'lstCategories
        '
        Me.lstCategories.Dock = System.Windows.Forms.DockStyle.Left
        Me.lstCategories.FormattingEnabled = True
        Me.lstCategories.Location = New System.Drawing.Point(10, 10)
        Me.lstCategories.Name = "lstCategories"
        Me.lstCategories.Size = New System.Drawing.Size(120, 146)
        Me.lstCategories.TabIndex = 9
        '
        'lblScaleX
        '
        Me.lblScaleX.AutoSize = True
        Me.lblScaleX.ForeColor = System.Drawing.Color.White
        Me.lblScaleX.Location = New System.Drawing.Point(12, 287)
        Me.lblScaleX.Name = "lblScaleX"
        Me.lblScaleX.Size = New System.Drawing.Size(42, 13)
        Me.lblScaleX.TabIndex = 10
        Me.lblScaleX.Text = "X 缩放"
        '
        'txtScaleX
        '
        Me.txtScaleX.Location = New System.Drawing.Point(87, 284)
        Me.txtScaleX.Name = "txtScaleX"
        Me.txtScaleX.Size = New System.Drawing.Size(121, 22)
        Me.txtScaleX.TabIndex = 11
        Me.txtScaleX.Text = "1"
        '
        'txtScaleY
        '
        Me.txtScaleY.Location = New System.Drawing.Point(87, 312)
        Me.txtScaleY.Name = "txtScaleY"
        Me.txtScaleY.Size = New System.Drawing.Size(121, 22)
        Me.txtScaleY.TabIndex = 13
        Me.txtScaleY.Text = "1"
        '
        'lblScaleY
        '
        Me.lblScaleY.AutoSize = True
        Me.lblScaleY.ForeColor = System.Drawing.Color.White
        Me.lblScaleY.Location = New System.Drawing.Point(12, 315)
        Me.lblScaleY.Name = "lblScaleY"
        Me.lblScaleY.Size = New System.Drawing.Size(41, 13)
        Me.lblScaleY.TabIndex = 12
        Me.lblScaleY.Text = "Y 缩放"
        '
        'pTop
        '
        Me.pTop.Controls.Add(Me.lstTextures)
        Me.pTop.Controls.Add(Me.lstCategories)
        Me.pTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pTop.Location = New System.Drawing.Point(0, 0)
        Me.pTop.Name = "pTop"
        Me.pTop.Padding = New System.Windows.Forms.Padding(10)
        Me.pTop.Size = New System.Drawing.Size(565, 166)
        Me.pTop.TabIndex = 14
        '
        'frmBitmap
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(155, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(565, 398)
        Me.Controls.Add(Me.pTop)
        Me.Controls.Add(Me.txtScaleY)
        Me.Controls.Add(Me.lblScaleY)
        Me.Controls.Add(Me.txtScaleX)
        Me.Controls.Add(Me.lblScaleX)
        Me.Controls.Add(Me.lblWrapY)
        Me.Controls.Add(Me.cboWrapY)
        Me.Controls.Add(Me.lblWrapX)
        Me.Controls.Add(Me.cboWrapX)
        Me.Controls.Add(Me.pBottom)
        Me.Controls.Add(Me.lblSizeMode)
        Me.Controls.Add(Me.cboSizeMode)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtSource)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBitmap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "图片"
        Me.pBottom.ResumeLayout(False)
        Me.pTop.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As GraphicsUI.UIButton
    Friend WithEvents cboSizeMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblSizeMode As System.Windows.Forms.Label
    Friend WithEvents pBottom As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As GraphicsUI.UIButton
    Friend WithEvents cmdOK As GraphicsUI.UIButton
    Friend WithEvents lblWrapX As System.Windows.Forms.Label
    Friend WithEvents cboWrapX As System.Windows.Forms.ComboBox
    Friend WithEvents lblWrapY As System.Windows.Forms.Label
    Friend WithEvents cboWrapY As System.Windows.Forms.ComboBox
    Friend WithEvents lstTextures As System.Windows.Forms.ListView
    Friend WithEvents lstCategories As System.Windows.Forms.ListBox
    Friend WithEvents lblScaleX As System.Windows.Forms.Label
    Friend WithEvents txtScaleX As System.Windows.Forms.TextBox
    Friend WithEvents txtScaleY As System.Windows.Forms.TextBox
    Friend WithEvents lblScaleY As System.Windows.Forms.Label
    Friend WithEvents cmdApply As GraphicsUI.UIButton
    Friend WithEvents pTop As System.Windows.Forms.Panel
End Class
