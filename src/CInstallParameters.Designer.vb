Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CInstallParameters
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CInstallParameters))
        Me.ParameterControl_ReferenceOffset = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlReferencePiece = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlAntennaExtension = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlBlockingDistance = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlTanmkHeight = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlTankBottomOffset = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControl_AntennaType = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlTimeConstant = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlStilwellHeight = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlStilwellDiameter = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControl_TankType = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.TankPictureBox = New System.Windows.Forms.PictureBox()
        Me.ParameterControlHomRedInstall = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ParameterControl_ReferenceOffset
        '
        Me.ParameterControl_ReferenceOffset.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControl_ReferenceOffset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ParameterControl_ReferenceOffset.LabelWidth = 210
        Me.ParameterControl_ReferenceOffset.Location = New System.Drawing.Point(14, 301)
        Me.ParameterControl_ReferenceOffset.Name = "ParameterControl_ReferenceOffset"
        Me.ParameterControl_ReferenceOffset.ParameterId = "1689"
        Me.ParameterControl_ReferenceOffset.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControl_ReferenceOffset.TabIndex = 1
        Me.ParameterControl_ReferenceOffset.UnitWidth = 30
        '
        'ParameterControlReferencePiece
        '
        Me.ParameterControlReferencePiece.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlReferencePiece.LabelWidth = 210
        Me.ParameterControlReferencePiece.Location = New System.Drawing.Point(14, 273)
        Me.ParameterControlReferencePiece.Name = "ParameterControlReferencePiece"
        Me.ParameterControlReferencePiece.ParameterId = "1654"
        Me.ParameterControlReferencePiece.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlReferencePiece.TabIndex = 2
        Me.ParameterControlReferencePiece.UnitWidth = 30
        '
        'ParameterControlAntennaExtension
        '
        Me.ParameterControlAntennaExtension.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlAntennaExtension.LabelWidth = 210
        Me.ParameterControlAntennaExtension.Location = New System.Drawing.Point(14, 245)
        Me.ParameterControlAntennaExtension.Name = "ParameterControlAntennaExtension"
        Me.ParameterControlAntennaExtension.ParameterId = "1655"
        Me.ParameterControlAntennaExtension.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlAntennaExtension.TabIndex = 3
        Me.ParameterControlAntennaExtension.UnitWidth = 30
        '
        'ParameterControlBlockingDistance
        '
        Me.ParameterControlBlockingDistance.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlBlockingDistance.LabelWidth = 210
        Me.ParameterControlBlockingDistance.Location = New System.Drawing.Point(14, 161)
        Me.ParameterControlBlockingDistance.Name = "ParameterControlBlockingDistance"
        Me.ParameterControlBlockingDistance.ParameterId = "1652"
        Me.ParameterControlBlockingDistance.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlBlockingDistance.TabIndex = 4
        Me.ParameterControlBlockingDistance.UnitWidth = 30
        '
        'ParameterControlTanmkHeight
        '
        Me.ParameterControlTanmkHeight.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlTanmkHeight.LabelWidth = 210
        Me.ParameterControlTanmkHeight.Location = New System.Drawing.Point(14, 77)
        Me.ParameterControlTanmkHeight.Name = "ParameterControlTanmkHeight"
        Me.ParameterControlTanmkHeight.ParameterId = "1711"
        Me.ParameterControlTanmkHeight.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlTanmkHeight.TabIndex = 5
        Me.ParameterControlTanmkHeight.UnitWidth = 30
        '
        'ParameterControlTankBottomOffset
        '
        Me.ParameterControlTankBottomOffset.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlTankBottomOffset.LabelWidth = 210
        Me.ParameterControlTankBottomOffset.Location = New System.Drawing.Point(14, 329)
        Me.ParameterControlTankBottomOffset.Name = "ParameterControlTankBottomOffset"
        Me.ParameterControlTankBottomOffset.ParameterId = "1688"
        Me.ParameterControlTankBottomOffset.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlTankBottomOffset.TabIndex = 6
        Me.ParameterControlTankBottomOffset.UnitWidth = 30
        '
        'ParameterControl_AntennaType
        '
        Me.ParameterControl_AntennaType.LabelWidth = 210
        Me.ParameterControl_AntennaType.Location = New System.Drawing.Point(14, 217)
        Me.ParameterControl_AntennaType.Name = "ParameterControl_AntennaType"
        Me.ParameterControl_AntennaType.ParameterId = "2019"
        Me.ParameterControl_AntennaType.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControl_AntennaType.TabIndex = 8
        Me.ParameterControl_AntennaType.UnitWidth = 30
        '
        'ParameterControlTimeConstant
        '
        Me.ParameterControlTimeConstant.LabelWidth = 210
        Me.ParameterControlTimeConstant.Location = New System.Drawing.Point(14, 189)
        Me.ParameterControlTimeConstant.Name = "ParameterControlTimeConstant"
        Me.ParameterControlTimeConstant.ParameterId = "249"
        Me.ParameterControlTimeConstant.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlTimeConstant.TabIndex = 9
        Me.ParameterControlTimeConstant.UnitWidth = 30
        '
        'ParameterControlStilwellHeight
        '
        Me.ParameterControlStilwellHeight.LabelWidth = 210
        Me.ParameterControlStilwellHeight.Location = New System.Drawing.Point(14, 105)
        Me.ParameterControlStilwellHeight.Name = "ParameterControlStilwellHeight"
        Me.ParameterControlStilwellHeight.ParameterId = "1857"
        Me.ParameterControlStilwellHeight.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlStilwellHeight.TabIndex = 10
        Me.ParameterControlStilwellHeight.UnitWidth = 30
        '
        'ParameterControlStilwellDiameter
        '
        Me.ParameterControlStilwellDiameter.LabelWidth = 210
        Me.ParameterControlStilwellDiameter.Location = New System.Drawing.Point(14, 133)
        Me.ParameterControlStilwellDiameter.Name = "ParameterControlStilwellDiameter"
        Me.ParameterControlStilwellDiameter.ParameterId = "1859"
        Me.ParameterControlStilwellDiameter.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlStilwellDiameter.TabIndex = 11
        Me.ParameterControlStilwellDiameter.UnitWidth = 30
        '
        'ParameterControl_TankType
        '
        Me.ParameterControl_TankType.LabelWidth = 210
        Me.ParameterControl_TankType.Location = New System.Drawing.Point(14, 49)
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
        Me.TankPictureBox.Size = New System.Drawing.Size(365, 479)
        Me.TankPictureBox.TabIndex = 17
        Me.TankPictureBox.TabStop = False
        '
        'ParameterControlHomRedInstall
        '
        Me.ParameterControlHomRedInstall.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ParameterControlHomRedInstall.LabelWidth = 210
        Me.ParameterControlHomRedInstall.Location = New System.Drawing.Point(14, 358)
        Me.ParameterControlHomRedInstall.Name = "ParameterControlHomRedInstall"
        Me.ParameterControlHomRedInstall.ParameterId = "1000839"
        Me.ParameterControlHomRedInstall.Size = New System.Drawing.Size(495, 25)
        Me.ParameterControlHomRedInstall.TabIndex = 19
        Me.ParameterControlHomRedInstall.UnitWidth = 30
        '
        'CInstallParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(821, 518)
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.ParameterControlHomRedInstall)
        Me.Controls.Add(Me.ParameterControl_TankType)
        Me.Controls.Add(Me.ParameterControlStilwellDiameter)
        Me.Controls.Add(Me.ParameterControlStilwellHeight)
        Me.Controls.Add(Me.ParameterControlTimeConstant)
        Me.Controls.Add(Me.ParameterControl_AntennaType)
        Me.Controls.Add(Me.ParameterControlTankBottomOffset)
        Me.Controls.Add(Me.ParameterControlTanmkHeight)
        Me.Controls.Add(Me.ParameterControlBlockingDistance)
        Me.Controls.Add(Me.ParameterControlAntennaExtension)
        Me.Controls.Add(Me.ParameterControlReferencePiece)
        Me.Controls.Add(Me.ParameterControl_ReferenceOffset)
        Me.Controls.Add(Me.TankPictureBox)
        Me.Name = "CInstallParameters"
        Me.Size = New System.Drawing.Size(821, 501)
        CType(Me.TankPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ParameterControl_ReferenceOffset As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlReferencePiece As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlAntennaExtension As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlBlockingDistance As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlTanmkHeight As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlTankBottomOffset As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControl_AntennaType As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlTimeConstant As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlStilwellHeight As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlStilwellDiameter As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents TankPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ParameterControl_TankType As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControlHomRedInstall As IKS.DTM.GUI.ParameterControl.ParameterControl

End Class
