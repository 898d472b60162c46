<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CQuickSetup
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUICommWizardQuickSetup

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CQuickSetup))
        Me.ParameterControlTanmkHeight = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlStilwellHeight = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlStilwellDiameter = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControl_TankType = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.TankPictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ParameterControlTanmkHeight
        '
        Me.ParameterControlTanmkHeight.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlTanmkHeight.LabelWidth = 210
        Me.ParameterControlTanmkHeight.Location = New System.Drawing.Point(14, 107)
        Me.ParameterControlTanmkHeight.Name = "ParameterControlTanmkHeight"
        Me.ParameterControlTanmkHeight.ParameterId = "1711"
        Me.ParameterControlTanmkHeight.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlTanmkHeight.TabIndex = 5
        Me.ParameterControlTanmkHeight.UnitWidth = 30
        '
        'ParameterControlStilwellHeight
        '
        Me.ParameterControlStilwellHeight.LabelWidth = 210
        Me.ParameterControlStilwellHeight.Location = New System.Drawing.Point(14, 135)
        Me.ParameterControlStilwellHeight.Name = "ParameterControlStilwellHeight"
        Me.ParameterControlStilwellHeight.ParameterId = "1857"
        Me.ParameterControlStilwellHeight.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlStilwellHeight.TabIndex = 10
        Me.ParameterControlStilwellHeight.UnitWidth = 30
        '
        'ParameterControlStilwellDiameter
        '
        Me.ParameterControlStilwellDiameter.LabelWidth = 210
        Me.ParameterControlStilwellDiameter.Location = New System.Drawing.Point(14, 163)
        Me.ParameterControlStilwellDiameter.Name = "ParameterControlStilwellDiameter"
        Me.ParameterControlStilwellDiameter.ParameterId = "1859"
        Me.ParameterControlStilwellDiameter.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlStilwellDiameter.TabIndex = 11
        Me.ParameterControlStilwellDiameter.UnitWidth = 30
        '
        'ParameterControl_TankType
        '
        Me.ParameterControl_TankType.LabelWidth = 210
        Me.ParameterControl_TankType.Location = New System.Drawing.Point(14, 79)
        Me.ParameterControl_TankType.Name = "ParameterControl_TankType"
        Me.ParameterControl_TankType.ParameterId = "1858"
        Me.ParameterControl_TankType.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControl_TankType.TabIndex = 18
        Me.ParameterControl_TankType.UnitWidth = 30
        '
        'TankPictureBox
        '
        Me.TankPictureBox.BackColor = System.Drawing.Color.White
        Me.TankPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TankPictureBox.Image = CType(resources.GetObject("TankPictureBox.Image"), System.Drawing.Image)
        Me.TankPictureBox.Location = New System.Drawing.Point(516, 23)
        Me.TankPictureBox.Name = "TankPictureBox"
        Me.TankPictureBox.Size = New System.Drawing.Size(296, 479)
        Me.TankPictureBox.TabIndex = 17
        Me.TankPictureBox.TabStop = False
        '
        'CQuickSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(821, 518)
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ParameterControl_TankType)
        Me.Controls.Add(Me.ParameterControlStilwellDiameter)
        Me.Controls.Add(Me.ParameterControlStilwellHeight)
        Me.Controls.Add(Me.ParameterControlTanmkHeight)
        Me.Controls.Add(Me.TankPictureBox)
        Me.Name = "CQuickSetup"
        Me.Size = New System.Drawing.Size(838, 518)
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ParameterControlTanmkHeight As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlStilwellHeight As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlStilwellDiameter As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents TankPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ParameterControl_TankType As IKS.DTM.GUI.ParameterControl.ParameterControl

End Class
