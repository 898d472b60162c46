Partial Class CTimeSignalDisplay
    Inherits CTimeSignalDisplayTwoWirePlatform

    Private Sub InitializeComponent()
        Me.lbl_TimeStamp = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl_TimeStamp
        '
        Me.lbl_TimeStamp.BackColor = System.Drawing.Color.White
        Me.lbl_TimeStamp.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_TimeStamp.Location = New System.Drawing.Point(0, 0)
        Me.lbl_TimeStamp.Name = "lbl_TimeStamp"
        Me.lbl_TimeStamp.Size = New System.Drawing.Size(560, 15)
        Me.lbl_TimeStamp.TabIndex = 1
        Me.lbl_TimeStamp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'CPVCSpectrumDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.lbl_TimeStamp)
        Me.Name = "CPVCSpectrumDisplay"
        Me.Controls.SetChildIndex(Me.lbl_TimeStamp, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lbl_TimeStamp As System.Windows.Forms.Label

End Class
