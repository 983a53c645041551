<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGradient
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pBottom = New System.Windows.Forms.Panel()
        Me.cmdCancel = New GraphicsUI.UIButton()
        Me.cmdOK = New GraphicsUI.UIButton()
        Me.cmdApply = New GraphicsUI.UIButton()
        Me.gStops = New GTDesigner.UIGradientSlider()
        Me.cboGradientType = New System.Windows.Forms.ComboBox()
        Me.cmdAddStop = New GraphicsUI.UIButton()
        Me.cmdRemoveStop = New GraphicsUI.UIButton()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.txtPosition = New System.Windows.Forms.TextBox()
        Me.tAngle = New GTDesigner.UITrackTextBar()
        Me.lblWrap = New System.Windows.Forms.Label()
        Me.cboWrap = New System.Windows.Forms.ComboBox()
        Me.cColor = New GraphicsUI.UIColorPicker()
        Me.pBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pBottom
        '
        Me.pBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.pBottom.Controls.Add(Me.cmdCancel)
        Me.pBottom.Controls.Add(Me.cmdOK)
        Me.pBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pBottom.Location = New System.Drawing.Point(0, 325)
        Me.pBottom.Name = "pBottom"
        Me.pBottom.Size = New System.Drawing.Size(444, 48)
        Me.pBottom.TabIndex = 5
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ExtraText = Nothing
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdCancel.FlatAppearance.BorderSize = 0
        Me.cmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.Color.White
        Me.cmdCancel.Location = New System.Drawing.Point(331, 7)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.PaletteMode = GraphicsUI.PaletteMode.Inherit
        Me.cmdCancel.Size = New System.Drawing.Size(106, 33)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "取消"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(117, Byte), Integer))
        Me.cmdOK.ExtraText = Nothing
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdOK.FlatAppearance.BorderSize = 0
        Me.cmdOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.Color.White
        Me.cmdOK.Location = New System.Drawing.Point(250, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PaletteMode = GraphicsUI.PaletteMode.Inherit
        Me.cmdOK.Size = New System.Drawing.Size(75, 33)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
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
        Me.cmdApply.Location = New System.Drawing.Point(315, 190)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.PaletteMode = GraphicsUI.PaletteMode.Inherit
        Me.cmdApply.Size = New System.Drawing.Size(104, 58)
        Me.cmdApply.TabIndex = 2
        Me.cmdApply.Text = "应用"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'gStops
        '
        Me.gStops.Location = New System.Drawing.Point(24, 156)
        Me.gStops.Name = "gStops"
        Me.gStops.Size = New System.Drawing.Size(395, 23)
        Me.gStops.TabIndex = 6
        Me.gStops.Text = "UiGradientSlider1"
        '
        'cboGradientType
        '
        Me.cboGradientType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGradientType.FormattingEnabled = True
        Me.cboGradientType.Location = New System.Drawing.Point(24, 12)
        Me.cboGradientType.Name = "cboGradientType"
        Me.cboGradientType.Size = New System.Drawing.Size(395, 21)
        Me.cboGradientType.TabIndex = 7
        '
        'cmdAddStop
        '
        Me.cmdAddStop.BackColor = System.Drawing.Color.DodgerBlue
        Me.cmdAddStop.ExtraText = Nothing
        Me.cmdAddStop.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdAddStop.FlatAppearance.BorderSize = 0
        Me.cmdAddStop.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdAddStop.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdAddStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAddStop.ForeColor = System.Drawing.Color.White
        Me.cmdAddStop.Location = New System.Drawing.Point(24, 272)
        Me.cmdAddStop.Name = "cmdAddStop"
        Me.cmdAddStop.PaletteMode = GraphicsUI.PaletteMode.Inherit
        Me.cmdAddStop.Size = New System.Drawing.Size(74, 23)
        Me.cmdAddStop.TabIndex = 8
        Me.cmdAddStop.Text = "添加色标"
        Me.cmdAddStop.UseVisualStyleBackColor = False
        '
        'cmdRemoveStop
        '
        Me.cmdRemoveStop.BackColor = System.Drawing.Color.DodgerBlue
        Me.cmdRemoveStop.ExtraText = Nothing
        Me.cmdRemoveStop.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdRemoveStop.FlatAppearance.BorderSize = 0
        Me.cmdRemoveStop.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdRemoveStop.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdRemoveStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdRemoveStop.ForeColor = System.Drawing.Color.White
        Me.cmdRemoveStop.Location = New System.Drawing.Point(104, 272)
        Me.cmdRemoveStop.Name = "cmdRemoveStop"
        Me.cmdRemoveStop.PaletteMode = GraphicsUI.PaletteMode.Inherit
        Me.cmdRemoveStop.Size = New System.Drawing.Size(90, 23)
        Me.cmdRemoveStop.TabIndex = 9
        Me.cmdRemoveStop.Text = "删除色标"
        Me.cmdRemoveStop.UseVisualStyleBackColor = False
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.ForeColor = System.Drawing.Color.White
        Me.lblColor.Location = New System.Drawing.Point(28, 200)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(35, 13)
        Me.lblColor.TabIndex = 11
        Me.lblColor.Text = "Color"
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = True
        Me.lblPosition.ForeColor = System.Drawing.Color.White
        Me.lblPosition.Location = New System.Drawing.Point(28, 229)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(49, 13)
        Me.lblPosition.TabIndex = 12
        Me.lblPosition.Text = "Position"
        '
        'txtPosition
        '
        Me.txtPosition.Location = New System.Drawing.Point(113, 226)
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Size = New System.Drawing.Size(150, 22)
        Me.txtPosition.TabIndex = 13
        '
        'tAngle
        '
        Me.tAngle.ForeColor = System.Drawing.Color.White
        Me.tAngle.Label = "Angle"
        Me.tAngle.Location = New System.Drawing.Point(24, 49)
        Me.tAngle.Maximum = 360
        Me.tAngle.Minimum = 0
        Me.tAngle.Name = "tAngle"
        Me.tAngle.Size = New System.Drawing.Size(245, 28)
        Me.tAngle.TabIndex = 14
        Me.tAngle.Value = 0
        '
        'lblWrap
        '
        Me.lblWrap.AutoSize = True
        Me.lblWrap.ForeColor = System.Drawing.Color.White
        Me.lblWrap.Location = New System.Drawing.Point(25, 93)
        Me.lblWrap.Name = "lblWrap"
        Me.lblWrap.Size = New System.Drawing.Size(35, 13)
        Me.lblWrap.TabIndex = 15
        Me.lblWrap.Text = "Wrap"
        '
        'cboWrap
        '
        Me.cboWrap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWrap.FormattingEnabled = True
        Me.cboWrap.Location = New System.Drawing.Point(73, 90)
        Me.cboWrap.Name = "cboWrap"
        Me.cboWrap.Size = New System.Drawing.Size(196, 21)
        Me.cboWrap.TabIndex = 16
        '
        'cColor
        '
        Me.cColor.ApplyVisible = True
        Me.cColor.Color = System.Drawing.Color.White
        Me.cColor.Location = New System.Drawing.Point(113, 193)
        Me.cColor.Name = "cColor"
        Me.cColor.RecentColors = Nothing
        Me.cColor.Size = New System.Drawing.Size(150, 20)
        Me.cColor.TabIndex = 17
        '
        'frmGradient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(155, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(444, 373)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cColor)
        Me.Controls.Add(Me.cboWrap)
        Me.Controls.Add(Me.lblWrap)
        Me.Controls.Add(Me.tAngle)
        Me.Controls.Add(Me.txtPosition)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.cmdRemoveStop)
        Me.Controls.Add(Me.cmdAddStop)
        Me.Controls.Add(Me.cboGradientType)
        Me.Controls.Add(Me.gStops)
        Me.Controls.Add(Me.pBottom)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGradient"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "渐变编辑器"
        Me.pBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pBottom As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As GraphicsUI.UIButton
    Friend WithEvents cmdOK As GraphicsUI.UIButton
    Friend WithEvents gStops As UIGradientSlider
    Friend WithEvents cboGradientType As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddStop As GraphicsUI.UIButton
    Friend WithEvents cmdRemoveStop As GraphicsUI.UIButton
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
    Friend WithEvents cmdApply As GraphicsUI.UIButton
    Friend WithEvents tAngle As UITrackTextBar
    Friend WithEvents lblWrap As System.Windows.Forms.Label
    Friend WithEvents cboWrap As System.Windows.Forms.ComboBox
    Friend WithEvents cColor As GraphicsUI.UIColorPicker
End Class
