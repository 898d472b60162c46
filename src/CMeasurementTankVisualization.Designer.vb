<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CMeasurementTankVisualization
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            SolidBrushColorLiquidBlue.Dispose()
            SolidBrushColorSolidGrey.Dispose()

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CMeasurementTankVisualization))
        Me.LabelResult = New System.Windows.Forms.Label()
        Me.LabelTankBottomOffset = New System.Windows.Forms.Label()
        Me.LabelReferenceOffset = New System.Windows.Forms.Label()
        Me.LabelLevelOrDistance = New System.Windows.Forms.Label()
        Me.LabelLevelOrDistanceText = New System.Windows.Forms.Label()
        Me.LabelStatusText = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.TankPictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelResult
        '
        Me.LabelResult.BackColor = System.Drawing.Color.White
        Me.LabelResult.Location = New System.Drawing.Point(116, 319)
        Me.LabelResult.Name = "LabelResult"
        Me.LabelResult.Size = New System.Drawing.Size(72, 26)
        Me.LabelResult.TabIndex = 18
        Me.LabelResult.Text = "---"
        Me.LabelResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelTankBottomOffset
        '
        Me.LabelTankBottomOffset.BackColor = System.Drawing.Color.White
        Me.LabelTankBottomOffset.Location = New System.Drawing.Point(234, 422)
        Me.LabelTankBottomOffset.Name = "LabelTankBottomOffset"
        Me.LabelTankBottomOffset.Size = New System.Drawing.Size(72, 26)
        Me.LabelTankBottomOffset.TabIndex = 19
        Me.LabelTankBottomOffset.Text = "---"
        Me.LabelTankBottomOffset.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelReferenceOffset
        '
        Me.LabelReferenceOffset.BackColor = System.Drawing.Color.White
        Me.LabelReferenceOffset.Location = New System.Drawing.Point(234, 76)
        Me.LabelReferenceOffset.Name = "LabelReferenceOffset"
        Me.LabelReferenceOffset.Size = New System.Drawing.Size(72, 26)
        Me.LabelReferenceOffset.TabIndex = 20
        Me.LabelReferenceOffset.Text = "---"
        Me.LabelReferenceOffset.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelLevelOrDistance
        '
        Me.LabelLevelOrDistance.BackColor = System.Drawing.Color.White
        Me.LabelLevelOrDistance.Location = New System.Drawing.Point(112, 26)
        Me.LabelLevelOrDistance.Name = "LabelLevelOrDistance"
        Me.LabelLevelOrDistance.Size = New System.Drawing.Size(108, 16)
        Me.LabelLevelOrDistance.TabIndex = 21
        Me.LabelLevelOrDistance.Text = "---"
        '
        'LabelLevelOrDistanceText
        '
        Me.LabelLevelOrDistanceText.BackColor = System.Drawing.Color.White
        Me.LabelLevelOrDistanceText.Location = New System.Drawing.Point(10, 26)
        Me.LabelLevelOrDistanceText.Name = "LabelLevelOrDistanceText"
        Me.LabelLevelOrDistanceText.Size = New System.Drawing.Size(99, 16)
        Me.LabelLevelOrDistanceText.TabIndex = 22
        Me.LabelLevelOrDistanceText.Text = "Label2"
        '
        'LabelStatusText
        '
        Me.LabelStatusText.BackColor = System.Drawing.Color.White
        Me.LabelStatusText.Location = New System.Drawing.Point(10, 46)
        Me.LabelStatusText.Name = "LabelStatusText"
        Me.LabelStatusText.Size = New System.Drawing.Size(99, 16)
        Me.LabelStatusText.TabIndex = 23
        Me.LabelStatusText.Text = "Label1"
        '
        'LabelStatus
        '
        Me.LabelStatus.BackColor = System.Drawing.Color.White
        Me.LabelStatus.Location = New System.Drawing.Point(112, 46)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(111, 28)
        Me.LabelStatus.TabIndex = 24
        Me.LabelStatus.Text = "---"
        '
        'TankPictureBox
        '
        Me.TankPictureBox.BackColor = System.Drawing.Color.White
        Me.TankPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TankPictureBox.Image = CType(resources.GetObject("TankPictureBox.Image"), System.Drawing.Image)
        Me.TankPictureBox.Location = New System.Drawing.Point(3, 3)
        Me.TankPictureBox.Name = "TankPictureBox"
        Me.TankPictureBox.Size = New System.Drawing.Size(306, 479)
        Me.TankPictureBox.TabIndex = 17
        Me.TankPictureBox.TabStop = False
        '
        'CMeasurementTankVisualization
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(309, 491)
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.LabelStatusText)
        Me.Controls.Add(Me.LabelLevelOrDistanceText)
        Me.Controls.Add(Me.LabelLevelOrDistance)
        Me.Controls.Add(Me.LabelReferenceOffset)
        Me.Controls.Add(Me.LabelTankBottomOffset)
        Me.Controls.Add(Me.LabelResult)
        Me.Controls.Add(Me.TankPictureBox)
        Me.Name = "CMeasurementTankVisualization"
        Me.Size = New System.Drawing.Size(309, 491)
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TankPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents LabelResult As System.Windows.Forms.Label
    Friend WithEvents LabelTankBottomOffset As System.Windows.Forms.Label
    Friend WithEvents LabelReferenceOffset As System.Windows.Forms.Label
    Friend WithEvents LabelLevelOrDistance As System.Windows.Forms.Label
    Friend WithEvents LabelLevelOrDistanceText As System.Windows.Forms.Label
    Friend WithEvents LabelStatusText As System.Windows.Forms.Label
    Friend WithEvents LabelStatus As System.Windows.Forms.Label

End Class
