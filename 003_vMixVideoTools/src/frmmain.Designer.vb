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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblDest = New System.Windows.Forms.Label()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.txtDest = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboTask = New System.Windows.Forms.ComboBox()
        Me.cmdDest = New vMixVideoTools.UIButton()
        Me.cmdBrowseSource = New vMixVideoTools.UIButton()
        Me.cmdConvert = New vMixVideoTools.UIButton()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.White
        Me.lblInfo.Location = New System.Drawing.Point(128, 58)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(8, 16)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = vbCrLf
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSource.ForeColor = System.Drawing.Color.White
        Me.lblSource.Location = New System.Drawing.Point(21, 92)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(91, 16)
        Me.lblSource.TabIndex = 1
        Me.lblSource.Text = "源文件："
        Me.lblSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDest
        '
        Me.lblDest.AutoSize = True
        Me.lblDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDest.ForeColor = System.Drawing.Color.White
        Me.lblDest.Location = New System.Drawing.Point(21, 130)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(86, 16)
        Me.lblDest.TabIndex = 2
        Me.lblDest.Text = "输出文件："
        Me.lblDest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(131, 91)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.ReadOnly = True
        Me.txtSource.Size = New System.Drawing.Size(578, 20)
        Me.txtSource.TabIndex = 4
        '
        'txtDest
        '
        Me.txtDest.Location = New System.Drawing.Point(131, 130)
        Me.txtDest.Name = "txtDest"
        Me.txtDest.ReadOnly = True
        Me.txtDest.Size = New System.Drawing.Size(578, 20)
        Me.txtDest.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(60, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "任务："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboTask
        '
        Me.cboTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTask.FormattingEnabled = True
        Me.cboTask.Location = New System.Drawing.Point(131, 25)
        Me.cboTask.Name = "cboTask"
        Me.cboTask.Size = New System.Drawing.Size(395, 21)
        Me.cboTask.TabIndex = 9
        '
        'cmdDest
        '
        Me.cmdDest.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.cmdDest.ExtraText = Nothing
        Me.cmdDest.FlatAppearance.BorderSize = 0
        Me.cmdDest.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdDest.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdDest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDest.ForeColor = System.Drawing.Color.White
        Me.cmdDest.Location = New System.Drawing.Point(729, 129)
        Me.cmdDest.Name = "cmdDest"
        Me.cmdDest.PaletteMode = vMixVideoTools.PaletteMode.[Default]
        Me.cmdDest.Size = New System.Drawing.Size(135, 27)
        Me.cmdDest.TabIndex = 7
        Me.cmdDest.Text = "浏览"
        Me.cmdDest.UseVisualStyleBackColor = False
        '
        'cmdBrowseSource
        '
        Me.cmdBrowseSource.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.cmdBrowseSource.ExtraText = Nothing
        Me.cmdBrowseSource.FlatAppearance.BorderSize = 0
        Me.cmdBrowseSource.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdBrowseSource.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdBrowseSource.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowseSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowseSource.ForeColor = System.Drawing.Color.White
        Me.cmdBrowseSource.Location = New System.Drawing.Point(729, 91)
        Me.cmdBrowseSource.Name = "cmdBrowseSource"
        Me.cmdBrowseSource.PaletteMode = vMixVideoTools.PaletteMode.[Default]
        Me.cmdBrowseSource.Size = New System.Drawing.Size(135, 27)
        Me.cmdBrowseSource.TabIndex = 6
        Me.cmdBrowseSource.Text = "浏览"
        Me.cmdBrowseSource.UseVisualStyleBackColor = False
        '
        'cmdConvert
        '
        Me.cmdConvert.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.cmdConvert.ExtraText = Nothing
        Me.cmdConvert.FlatAppearance.BorderSize = 0
        Me.cmdConvert.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdConvert.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.cmdConvert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdConvert.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConvert.ForeColor = System.Drawing.Color.White
        Me.cmdConvert.Location = New System.Drawing.Point(729, 188)
        Me.cmdConvert.Name = "cmdConvert"
        Me.cmdConvert.PaletteMode = vMixVideoTools.PaletteMode.[Default]
        Me.cmdConvert.Size = New System.Drawing.Size(135, 40)
        Me.cmdConvert.TabIndex = 3
        Me.cmdConvert.Text = "转换"
        Me.cmdConvert.UseVisualStyleBackColor = False
        '
        'frmmain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(35, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(876, 249)
        Me.Controls.Add(Me.cboTask)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdDest)
        Me.Controls.Add(Me.cmdBrowseSource)
        Me.Controls.Add(Me.txtDest)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Me.cmdConvert)
        Me.Controls.Add(Me.lblDest)
        Me.Controls.Add(Me.lblSource)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmmain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "vMix 视频工具"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblDest As System.Windows.Forms.Label
    Friend WithEvents cmdConvert As vMixVideoTools.UIButton
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents txtDest As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowseSource As vMixVideoTools.UIButton
    Friend WithEvents cmdDest As vMixVideoTools.UIButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboTask As System.Windows.Forms.ComboBox

End Class
