<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIVector
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtX = New System.Windows.Forms.TextBox()
        Me.txtY = New System.Windows.Forms.TextBox()
        Me.txtZ = New System.Windows.Forms.TextBox()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(3, 2)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(71, 23)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Location"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtX
        '
        Me.txtX.Location = New System.Drawing.Point(130, 3)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(68, 22)
        Me.txtX.TabIndex = 1
        Me.txtX.Text = "0"
        '
        'txtY
        '
        Me.txtY.Location = New System.Drawing.Point(252, 3)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(68, 22)
        Me.txtY.TabIndex = 2
        Me.txtY.Text = "0"
        '
        'txtZ
        '
        Me.txtZ.Location = New System.Drawing.Point(377, 3)
        Me.txtZ.Name = "txtZ"
        Me.txtZ.Size = New System.Drawing.Size(68, 22)
        Me.txtZ.TabIndex = 3
        Me.txtZ.Text = "0"
        '
        'lblX
        '
        Me.lblX.Location = New System.Drawing.Point(80, 2)
        Me.lblX.Name = "lblX"
        Me.lblX.Size = New System.Drawing.Size(45, 23)
        Me.lblX.TabIndex = 4
        Me.lblX.Text = "Width"
        Me.lblX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblY
        '
        Me.lblY.Location = New System.Drawing.Point(204, 2)
        Me.lblY.Name = "lblY"
        Me.lblY.Size = New System.Drawing.Size(45, 23)
        Me.lblY.TabIndex = 5
        Me.lblY.Text = "Height"
        Me.lblY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblZ
        '
        Me.lblZ.Location = New System.Drawing.Point(326, 2)
        Me.lblZ.Name = "lblZ"
        Me.lblZ.Size = New System.Drawing.Size(45, 23)
        Me.lblZ.TabIndex = 6
        Me.lblZ.Text = "深度"
        Me.lblZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UIVector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblZ)
        Me.Controls.Add(Me.lblY)
        Me.Controls.Add(Me.lblX)
        Me.Controls.Add(Me.txtZ)
        Me.Controls.Add(Me.txtY)
        Me.Controls.Add(Me.txtX)
        Me.Controls.Add(Me.lblName)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UIVector"
        Me.Size = New System.Drawing.Size(456, 31)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents txtZ As System.Windows.Forms.TextBox
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label

End Class
