<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFontSelector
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
        Me.vertScroll = New UIVScrollBar()
        Me.SuspendLayout()
        '
        'vertScroll
        '
        Me.vertScroll.Dock = System.Windows.Forms.DockStyle.Right
        Me.vertScroll.LargeChange = 1
        Me.vertScroll.Location = New System.Drawing.Point(233, 0)
        Me.vertScroll.Name = "vertScroll"
        Me.vertScroll.Size = New System.Drawing.Size(17, 600)
        Me.vertScroll.TabIndex = 0
        '
        'frmFontSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(250, 600)
        Me.Controls.Add(Me.vertScroll)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmFontSelector"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents vertScroll As UIVScrollBar
End Class
