<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UITrackTextBar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbTrack = New System.Windows.Forms.TrackBar()
        Me.tbValue = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tbTrack
        '
        Me.tbTrack.AutoSize = False
        Me.tbTrack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbTrack.Name = "tbTrack"
        Me.tbTrack.TabIndex = 1
        Me.tbTrack.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbValue
        '
        Me.tbValue.Dock = System.Windows.Forms.DockStyle.Right
        Me.tbValue.Name = "tbValue"
        Me.tbValue.Size = New System.Drawing.Size(40, 20)
        Me.tbValue.TabIndex = 2
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(50, 24)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UITrackTextBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.tbTrack)
        Me.Controls.Add(Me.tbValue)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "UITrackTextBar"
        Me.Size = New System.Drawing.Size(180, 24)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tbTrack As System.Windows.Forms.TrackBar
    Friend WithEvents tbValue As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label

End Class
