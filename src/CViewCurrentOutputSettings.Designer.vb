Partial Class CViewCurrentOutputSettings
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUI

    Friend WithEvents lbl_Headline As System.Windows.Forms.Label
    Friend WithEvents pnl_CurrentOutput As System.Windows.Forms.Panel
    Friend WithEvents CCurrentOutputSettings1 As CommonCtrls.Controls.CCurrentOutputSettings
    Private Sub InitializeComponent()
        Me.CCurrentOutputSettings1 = New CommonCtrls.Controls.CCurrentOutputSettings
        Me.lbl_Headline = New System.Windows.Forms.Label
        Me.pnl_CurrentOutput = New System.Windows.Forms.Panel
        Me.pnl_CurrentOutput.SuspendLayout()
        Me.SuspendLayout()
        '
        'CCurrentOutputSettings1
        '
        Me.CCurrentOutputSettings1.ActualCurrent = -1
        Me.CCurrentOutputSettings1.ActualCurrentVisible = False
        Me.CCurrentOutputSettings1.BackColor = System.Drawing.Color.White
        Me.CCurrentOutputSettings1.CurrentMax = 20
        Me.CCurrentOutputSettings1.CurrentMin = 4
        Me.CCurrentOutputSettings1.ErrorCurrent = 3.6
        Me.CCurrentOutputSettings1.ErrorCurrentActive = False
        Me.CCurrentOutputSettings1.ErrorCurrentText = "I Error"
        Me.CCurrentOutputSettings1.ErrorCurrentVisible = True
        Me.CCurrentOutputSettings1.Location = New System.Drawing.Point(15, 0)
        Me.CCurrentOutputSettings1.MaximumSize = New System.Drawing.Size(540, 345)
        Me.CCurrentOutputSettings1.MinimumSize = New System.Drawing.Size(540, 345)
        Me.CCurrentOutputSettings1.Name = "CCurrentOutputSettings1"
        Me.CCurrentOutputSettings1.RangeMax = 100
        Me.CCurrentOutputSettings1.RangeMin = 0
        Me.CCurrentOutputSettings1.ScaleLabelsVisible = True
        Me.CCurrentOutputSettings1.ScaleMax = 90
        Me.CCurrentOutputSettings1.ScaleMaxText = "Scale max."
        Me.CCurrentOutputSettings1.ScaleMin = 10
        Me.CCurrentOutputSettings1.ScaleMinText = "Scale min."
        Me.CCurrentOutputSettings1.Size = New System.Drawing.Size(540, 345)
        Me.CCurrentOutputSettings1.TabIndex = 0
        Me.CCurrentOutputSettings1.TextXAxis = "Axis X"
        Me.CCurrentOutputSettings1.TextXAxisAlignment = System.Drawing.StringAlignment.Center
        Me.CCurrentOutputSettings1.TextYAxis = "Axis Y"
        Me.CCurrentOutputSettings1.TextYAxisAlignment = System.Drawing.StringAlignment.Center
        Me.CCurrentOutputSettings1.TextYAxisHorizontal = False
        '
        'lbl_Headline
        '
        Me.lbl_Headline.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_Headline.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Headline.Location = New System.Drawing.Point(0, 0)
        Me.lbl_Headline.Name = "lbl_Headline"
        Me.lbl_Headline.Size = New System.Drawing.Size(871, 35)
        Me.lbl_Headline.TabIndex = 1
        Me.lbl_Headline.Text = "lbl_Headline"
        Me.lbl_Headline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnl_CurrentOutput
        '
        Me.pnl_CurrentOutput.Controls.Add(Me.CCurrentOutputSettings1)
        Me.pnl_CurrentOutput.Location = New System.Drawing.Point(152, 38)
        Me.pnl_CurrentOutput.Name = "pnl_CurrentOutput"
        Me.pnl_CurrentOutput.Size = New System.Drawing.Size(569, 385)
        Me.pnl_CurrentOutput.TabIndex = 2
        '
        'CViewCurrentOutputSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(871, 423)
        Me.Controls.Add(Me.pnl_CurrentOutput)
        Me.Controls.Add(Me.lbl_Headline)
        Me.Name = "CViewCurrentOutputSettings"
        Me.Size = New System.Drawing.Size(871, 423)
        Me.pnl_CurrentOutput.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
