<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CDeviceVariablesConfigCtrl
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbx_AmountOfVisibleValues = New System.Windows.Forms.GroupBox
        Me.cbx_ShowAll = New System.Windows.Forms.CheckBox
        Me.nud_NoOfVisibleValues = New System.Windows.Forms.NumericUpDown
        Me.gbx_Settings = New System.Windows.Forms.GroupBox
        Me.LabelVolumeFlow = New System.Windows.Forms.Label
        Me.LabelVolume = New System.Windows.Forms.Label
        Me.LabelUllageVolume = New System.Windows.Forms.Label
        Me.LabelUllageMass = New System.Windows.Forms.Label
        Me.LabelSensorValue = New System.Windows.Forms.Label
        Me.LabelReflection = New System.Windows.Forms.Label
        Me.LabelMass = New System.Windows.Forms.Label
        Me.LabelLevel = New System.Windows.Forms.Label
        Me.LabelLevelLin = New System.Windows.Forms.Label
        Me.LabelDistance = New System.Windows.Forms.Label
        Me.LabelDistanceLin = New System.Windows.Forms.Label
        Me.cbx_ValueMarks = New System.Windows.Forms.CheckBox
        Me.cbx_Legend = New System.Windows.Forms.CheckBox
        Me.CColorPickerVolumeFlow = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerVolume = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerUllageVolume = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerUllageMass = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerSensorValue = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerReflection = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerMass = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerLevel = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerLevelLin = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerDistance = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.CColorPickerDistanceLin = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
        Me.gbx_AmountOfVisibleValues.SuspendLayout()
        CType(Me.nud_NoOfVisibleValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbx_Settings.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx_AmountOfVisibleValues
        '
        Me.gbx_AmountOfVisibleValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbx_AmountOfVisibleValues.Controls.Add(Me.cbx_ShowAll)
        Me.gbx_AmountOfVisibleValues.Controls.Add(Me.nud_NoOfVisibleValues)
        Me.gbx_AmountOfVisibleValues.Location = New System.Drawing.Point(12, 0)
        Me.gbx_AmountOfVisibleValues.Name = "gbx_AmountOfVisibleValues"
        Me.gbx_AmountOfVisibleValues.Size = New System.Drawing.Size(297, 72)
        Me.gbx_AmountOfVisibleValues.TabIndex = 0
        Me.gbx_AmountOfVisibleValues.TabStop = False
        Me.gbx_AmountOfVisibleValues.Text = "GroupBox1"
        '
        'cbx_ShowAll
        '
        Me.cbx_ShowAll.AutoSize = True
        Me.cbx_ShowAll.Location = New System.Drawing.Point(9, 45)
        Me.cbx_ShowAll.Name = "cbx_ShowAll"
        Me.cbx_ShowAll.Size = New System.Drawing.Size(81, 17)
        Me.cbx_ShowAll.TabIndex = 2
        Me.cbx_ShowAll.Text = "CheckBox1"
        Me.cbx_ShowAll.UseVisualStyleBackColor = True
        '
        'nud_NoOfVisibleValues
        '
        Me.nud_NoOfVisibleValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nud_NoOfVisibleValues.Location = New System.Drawing.Point(9, 19)
        Me.nud_NoOfVisibleValues.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nud_NoOfVisibleValues.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nud_NoOfVisibleValues.Name = "nud_NoOfVisibleValues"
        Me.nud_NoOfVisibleValues.Size = New System.Drawing.Size(273, 20)
        Me.nud_NoOfVisibleValues.TabIndex = 1
        Me.nud_NoOfVisibleValues.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nud_NoOfVisibleValues.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'gbx_Settings
        '
        Me.gbx_Settings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerVolumeFlow)
        Me.gbx_Settings.Controls.Add(Me.LabelVolumeFlow)
        Me.gbx_Settings.Controls.Add(Me.LabelVolume)
        Me.gbx_Settings.Controls.Add(Me.LabelUllageVolume)
        Me.gbx_Settings.Controls.Add(Me.LabelUllageMass)
        Me.gbx_Settings.Controls.Add(Me.LabelSensorValue)
        Me.gbx_Settings.Controls.Add(Me.LabelReflection)
        Me.gbx_Settings.Controls.Add(Me.LabelMass)
        Me.gbx_Settings.Controls.Add(Me.LabelLevel)
        Me.gbx_Settings.Controls.Add(Me.LabelLevelLin)
        Me.gbx_Settings.Controls.Add(Me.LabelDistance)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerVolume)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerUllageVolume)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerUllageMass)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerSensorValue)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerReflection)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerMass)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerLevel)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerLevelLin)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerDistance)
        Me.gbx_Settings.Controls.Add(Me.LabelDistanceLin)
        Me.gbx_Settings.Controls.Add(Me.CColorPickerDistanceLin)
        Me.gbx_Settings.Controls.Add(Me.cbx_ValueMarks)
        Me.gbx_Settings.Controls.Add(Me.cbx_Legend)
        Me.gbx_Settings.Location = New System.Drawing.Point(3, 81)
        Me.gbx_Settings.Name = "gbx_Settings"
        Me.gbx_Settings.Size = New System.Drawing.Size(297, 404)
        Me.gbx_Settings.TabIndex = 1
        Me.gbx_Settings.TabStop = False
        Me.gbx_Settings.Text = "GroupBox1"
        '
        'LabelVolumeFlow
        '
        Me.LabelVolumeFlow.Location = New System.Drawing.Point(6, 353)
        Me.LabelVolumeFlow.Name = "LabelVolumeFlow"
        Me.LabelVolumeFlow.Size = New System.Drawing.Size(222, 18)
        Me.LabelVolumeFlow.TabIndex = 22
        Me.LabelVolumeFlow.Text = "LabelVolumeFlow"
        '
        'LabelVolume
        '
        Me.LabelVolume.Location = New System.Drawing.Point(6, 327)
        Me.LabelVolume.Name = "LabelVolume"
        Me.LabelVolume.Size = New System.Drawing.Size(222, 18)
        Me.LabelVolume.TabIndex = 21
        Me.LabelVolume.Text = "LabelVolume"
        '
        'LabelUllageVolume
        '
        Me.LabelUllageVolume.Location = New System.Drawing.Point(6, 300)
        Me.LabelUllageVolume.Name = "LabelUllageVolume"
        Me.LabelUllageVolume.Size = New System.Drawing.Size(222, 18)
        Me.LabelUllageVolume.TabIndex = 20
        Me.LabelUllageVolume.Text = "LabelUllageVolume"
        '
        'LabelUllageMass
        '
        Me.LabelUllageMass.Location = New System.Drawing.Point(6, 273)
        Me.LabelUllageMass.Name = "LabelUllageMass"
        Me.LabelUllageMass.Size = New System.Drawing.Size(222, 18)
        Me.LabelUllageMass.TabIndex = 19
        Me.LabelUllageMass.Text = "LabelUllageMass"
        '
        'LabelSensorValue
        '
        Me.LabelSensorValue.Location = New System.Drawing.Point(6, 245)
        Me.LabelSensorValue.Name = "LabelSensorValue"
        Me.LabelSensorValue.Size = New System.Drawing.Size(222, 18)
        Me.LabelSensorValue.TabIndex = 18
        Me.LabelSensorValue.Text = "LabelSensorValue"
        '
        'LabelReflection
        '
        Me.LabelReflection.Location = New System.Drawing.Point(6, 217)
        Me.LabelReflection.Name = "LabelReflection"
        Me.LabelReflection.Size = New System.Drawing.Size(222, 18)
        Me.LabelReflection.TabIndex = 17
        Me.LabelReflection.Text = "LabelReflection"
        '
        'LabelMass
        '
        Me.LabelMass.Location = New System.Drawing.Point(6, 189)
        Me.LabelMass.Name = "LabelMass"
        Me.LabelMass.Size = New System.Drawing.Size(222, 18)
        Me.LabelMass.TabIndex = 16
        Me.LabelMass.Text = "LabelMass"
        '
        'LabelLevel
        '
        Me.LabelLevel.Location = New System.Drawing.Point(6, 162)
        Me.LabelLevel.Name = "LabelLevel"
        Me.LabelLevel.Size = New System.Drawing.Size(222, 18)
        Me.LabelLevel.TabIndex = 15
        Me.LabelLevel.Text = "LabelLevel"
        '
        'LabelLevelLin
        '
        Me.LabelLevelLin.Location = New System.Drawing.Point(6, 135)
        Me.LabelLevelLin.Name = "LabelLevelLin"
        Me.LabelLevelLin.Size = New System.Drawing.Size(222, 18)
        Me.LabelLevelLin.TabIndex = 14
        Me.LabelLevelLin.Text = "LabelLevelLin"
        '
        'LabelDistance
        '
        Me.LabelDistance.Location = New System.Drawing.Point(6, 107)
        Me.LabelDistance.Name = "LabelDistance"
        Me.LabelDistance.Size = New System.Drawing.Size(222, 18)
        Me.LabelDistance.TabIndex = 13
        Me.LabelDistance.Text = "Distance"
        '
        'LabelDistanceLin
        '
        Me.LabelDistanceLin.Location = New System.Drawing.Point(6, 79)
        Me.LabelDistanceLin.Name = "LabelDistanceLin"
        Me.LabelDistanceLin.Size = New System.Drawing.Size(222, 18)
        Me.LabelDistanceLin.TabIndex = 3
        Me.LabelDistanceLin.Text = "DistanceLin"
        '
        'cbx_ValueMarks
        '
        Me.cbx_ValueMarks.AutoSize = True
        Me.cbx_ValueMarks.Checked = True
        Me.cbx_ValueMarks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbx_ValueMarks.Location = New System.Drawing.Point(9, 45)
        Me.cbx_ValueMarks.Name = "cbx_ValueMarks"
        Me.cbx_ValueMarks.Size = New System.Drawing.Size(81, 17)
        Me.cbx_ValueMarks.TabIndex = 1
        Me.cbx_ValueMarks.Text = "CheckBox2"
        Me.cbx_ValueMarks.UseVisualStyleBackColor = True
        '
        'cbx_Legend
        '
        Me.cbx_Legend.AutoSize = True
        Me.cbx_Legend.Location = New System.Drawing.Point(9, 22)
        Me.cbx_Legend.Name = "cbx_Legend"
        Me.cbx_Legend.Size = New System.Drawing.Size(81, 17)
        Me.cbx_Legend.TabIndex = 0
        Me.cbx_Legend.Text = "CheckBox1"
        Me.cbx_Legend.UseVisualStyleBackColor = True
        '
        'CColorPickerVolumeFlow
        '
        Me.CColorPickerVolumeFlow.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerVolumeFlow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerVolumeFlow.FormattingEnabled = True
        Me.CColorPickerVolumeFlow.Location = New System.Drawing.Point(244, 350)
        Me.CColorPickerVolumeFlow.Name = "CColorPickerVolumeFlow"
        Me.CColorPickerVolumeFlow.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerVolumeFlow.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerVolumeFlow.TabIndex = 23
        '
        'CColorPickerVolume
        '
        Me.CColorPickerVolume.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerVolume.FormattingEnabled = True
        Me.CColorPickerVolume.Location = New System.Drawing.Point(244, 324)
        Me.CColorPickerVolume.Name = "CColorPickerVolume"
        Me.CColorPickerVolume.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerVolume.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerVolume.TabIndex = 12
        '
        'CColorPickerUllageVolume
        '
        Me.CColorPickerUllageVolume.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerUllageVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerUllageVolume.FormattingEnabled = True
        Me.CColorPickerUllageVolume.Location = New System.Drawing.Point(244, 297)
        Me.CColorPickerUllageVolume.Name = "CColorPickerUllageVolume"
        Me.CColorPickerUllageVolume.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerUllageVolume.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerUllageVolume.TabIndex = 11
        '
        'CColorPickerUllageMass
        '
        Me.CColorPickerUllageMass.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerUllageMass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerUllageMass.FormattingEnabled = True
        Me.CColorPickerUllageMass.Location = New System.Drawing.Point(244, 270)
        Me.CColorPickerUllageMass.Name = "CColorPickerUllageMass"
        Me.CColorPickerUllageMass.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerUllageMass.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerUllageMass.TabIndex = 10
        '
        'CColorPickerSensorValue
        '
        Me.CColorPickerSensorValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerSensorValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerSensorValue.FormattingEnabled = True
        Me.CColorPickerSensorValue.Location = New System.Drawing.Point(244, 242)
        Me.CColorPickerSensorValue.Name = "CColorPickerSensorValue"
        Me.CColorPickerSensorValue.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerSensorValue.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerSensorValue.TabIndex = 9
        '
        'CColorPickerReflection
        '
        Me.CColorPickerReflection.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerReflection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerReflection.FormattingEnabled = True
        Me.CColorPickerReflection.Location = New System.Drawing.Point(244, 214)
        Me.CColorPickerReflection.Name = "CColorPickerReflection"
        Me.CColorPickerReflection.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerReflection.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerReflection.TabIndex = 8
        '
        'CColorPickerMass
        '
        Me.CColorPickerMass.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerMass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerMass.FormattingEnabled = True
        Me.CColorPickerMass.Location = New System.Drawing.Point(244, 186)
        Me.CColorPickerMass.Name = "CColorPickerMass"
        Me.CColorPickerMass.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerMass.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerMass.TabIndex = 7
        '
        'CColorPickerLevel
        '
        Me.CColorPickerLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerLevel.FormattingEnabled = True
        Me.CColorPickerLevel.Location = New System.Drawing.Point(244, 159)
        Me.CColorPickerLevel.Name = "CColorPickerLevel"
        Me.CColorPickerLevel.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerLevel.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerLevel.TabIndex = 6
        '
        'CColorPickerLevelLin
        '
        Me.CColorPickerLevelLin.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerLevelLin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerLevelLin.FormattingEnabled = True
        Me.CColorPickerLevelLin.Location = New System.Drawing.Point(244, 132)
        Me.CColorPickerLevelLin.Name = "CColorPickerLevelLin"
        Me.CColorPickerLevelLin.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerLevelLin.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerLevelLin.TabIndex = 5
        '
        'CColorPickerDistance
        '
        Me.CColorPickerDistance.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerDistance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerDistance.FormattingEnabled = True
        Me.CColorPickerDistance.Location = New System.Drawing.Point(244, 104)
        Me.CColorPickerDistance.Name = "CColorPickerDistance"
        Me.CColorPickerDistance.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerDistance.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerDistance.TabIndex = 4
        '
        'CColorPickerDistanceLin
        '
        Me.CColorPickerDistanceLin.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CColorPickerDistanceLin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CColorPickerDistanceLin.FormattingEnabled = True
        Me.CColorPickerDistanceLin.Location = New System.Drawing.Point(244, 76)
        Me.CColorPickerDistanceLin.Name = "CColorPickerDistanceLin"
        Me.CColorPickerDistanceLin.SelectedColor = System.Drawing.Color.Black
        Me.CColorPickerDistanceLin.Size = New System.Drawing.Size(47, 21)
        Me.CColorPickerDistanceLin.TabIndex = 2
        '
        'CDeviceVariablesConfigCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbx_Settings)
        Me.Controls.Add(Me.gbx_AmountOfVisibleValues)
        Me.Name = "CDeviceVariablesConfigCtrl"
        Me.Size = New System.Drawing.Size(300, 480)
        Me.gbx_AmountOfVisibleValues.ResumeLayout(False)
        Me.gbx_AmountOfVisibleValues.PerformLayout()
        CType(Me.nud_NoOfVisibleValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbx_Settings.ResumeLayout(False)
        Me.gbx_Settings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx_AmountOfVisibleValues As System.Windows.Forms.GroupBox
    Friend WithEvents cbx_ShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents nud_NoOfVisibleValues As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbx_Settings As System.Windows.Forms.GroupBox
    Friend WithEvents cbx_ValueMarks As System.Windows.Forms.CheckBox
    Friend WithEvents cbx_Legend As System.Windows.Forms.CheckBox
    Friend WithEvents LabelDistanceLin As System.Windows.Forms.Label
    Friend WithEvents CColorPickerDistanceLin As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents LabelVolume As System.Windows.Forms.Label
    Friend WithEvents LabelUllageVolume As System.Windows.Forms.Label
    Friend WithEvents LabelUllageMass As System.Windows.Forms.Label
    Friend WithEvents LabelSensorValue As System.Windows.Forms.Label
    Friend WithEvents LabelReflection As System.Windows.Forms.Label
    Friend WithEvents LabelMass As System.Windows.Forms.Label
    Friend WithEvents LabelLevel As System.Windows.Forms.Label
    Friend WithEvents LabelLevelLin As System.Windows.Forms.Label
    Friend WithEvents LabelDistance As System.Windows.Forms.Label
    Friend WithEvents CColorPickerVolume As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerUllageVolume As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerUllageMass As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerSensorValue As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerReflection As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerMass As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerLevel As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerLevelLin As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerDistance As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerVolumeFlow As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents LabelVolumeFlow As System.Windows.Forms.Label

End Class
