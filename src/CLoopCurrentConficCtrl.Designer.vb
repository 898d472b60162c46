<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CLoopCurrentConficCtrl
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
		Me.LabelSearchRangeWindow = New System.Windows.Forms.Label
		Me.CColorPickerSearchRange = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.LabelPlausibilityWindow = New System.Windows.Forms.Label
		Me.CColorPickerPlausibilityRange = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.LabelMaxPeakIndex = New System.Windows.Forms.Label
		Me.CColorPickerMaxPeakIndex = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.LabelLastEvaluatedPeakIndex = New System.Windows.Forms.Label
		Me.CColorPickerLastEvaluatedPeakIndex = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.cbx_ValueMarks = New System.Windows.Forms.CheckBox
		Me.cbx_Legend = New System.Windows.Forms.CheckBox
		Me.LabelCurrentOut1 = New System.Windows.Forms.Label
		Me.LabelMaxPeakAmplitude = New System.Windows.Forms.Label
		Me.LabelConverterTemperature = New System.Windows.Forms.Label
		Me.LabelSensorTemperature = New System.Windows.Forms.Label
		Me.LabelRecordingTimeInterval = New System.Windows.Forms.Label
		Me.CColorPickerRecordingTimeInterval = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.CColorPickerSensorTemperature = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.CColorPickerConverterTemperature = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.CColorPickerMaxPeakAmplitude = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
		Me.CColorPickerCurrentOut1 = New DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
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
		Me.gbx_AmountOfVisibleValues.Location = New System.Drawing.Point(0, 3)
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
		Me.nud_NoOfVisibleValues.Size = New System.Drawing.Size(282, 20)
		Me.nud_NoOfVisibleValues.TabIndex = 1
		Me.nud_NoOfVisibleValues.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.nud_NoOfVisibleValues.Value = New Decimal(New Integer() {20, 0, 0, 0})
		'
		'gbx_Settings
		'
		Me.gbx_Settings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.gbx_Settings.Controls.Add(Me.LabelSearchRangeWindow)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerSearchRange)
		Me.gbx_Settings.Controls.Add(Me.LabelPlausibilityWindow)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerPlausibilityRange)
		Me.gbx_Settings.Controls.Add(Me.LabelMaxPeakIndex)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerRecordingTimeInterval)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerSensorTemperature)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerMaxPeakIndex)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerConverterTemperature)
		Me.gbx_Settings.Controls.Add(Me.LabelLastEvaluatedPeakIndex)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerMaxPeakAmplitude)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerLastEvaluatedPeakIndex)
		Me.gbx_Settings.Controls.Add(Me.CColorPickerCurrentOut1)
		Me.gbx_Settings.Controls.Add(Me.cbx_ValueMarks)
		Me.gbx_Settings.Controls.Add(Me.cbx_Legend)
		Me.gbx_Settings.Location = New System.Drawing.Point(0, 81)
		Me.gbx_Settings.Name = "gbx_Settings"
		Me.gbx_Settings.Size = New System.Drawing.Size(297, 444)
		Me.gbx_Settings.TabIndex = 1
		Me.gbx_Settings.TabStop = False
		Me.gbx_Settings.Text = "GroupBox1"
		'
		'LabelSearchRangeWindow
		'
		Me.LabelSearchRangeWindow.Location = New System.Drawing.Point(6, 299)
		Me.LabelSearchRangeWindow.Name = "LabelSearchRangeWindow"
		Me.LabelSearchRangeWindow.Size = New System.Drawing.Size(220, 18)
		Me.LabelSearchRangeWindow.TabIndex = 9
		Me.LabelSearchRangeWindow.Text = "Search Range Window"
		'
		'CColorPickerSearchRange
		'
		Me.CColorPickerSearchRange.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerSearchRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerSearchRange.FormattingEnabled = True
		Me.CColorPickerSearchRange.Location = New System.Drawing.Point(244, 296)
		Me.CColorPickerSearchRange.Name = "CColorPickerSearchRange"
		Me.CColorPickerSearchRange.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerSearchRange.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerSearchRange.TabIndex = 8
		'
		'LabelPlausibilityWindow
		'
		Me.LabelPlausibilityWindow.Location = New System.Drawing.Point(6, 271)
		Me.LabelPlausibilityWindow.Name = "LabelPlausibilityWindow"
		Me.LabelPlausibilityWindow.Size = New System.Drawing.Size(220, 18)
		Me.LabelPlausibilityWindow.TabIndex = 7
		Me.LabelPlausibilityWindow.Text = "Plausibility Range Window"
		'
		'CColorPickerPlausibilityRange
		'
		Me.CColorPickerPlausibilityRange.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerPlausibilityRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerPlausibilityRange.FormattingEnabled = True
		Me.CColorPickerPlausibilityRange.Location = New System.Drawing.Point(244, 268)
		Me.CColorPickerPlausibilityRange.Name = "CColorPickerPlausibilityRange"
		Me.CColorPickerPlausibilityRange.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerPlausibilityRange.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerPlausibilityRange.TabIndex = 6
		'
		'LabelMaxPeakIndex
		'
		Me.LabelMaxPeakIndex.Location = New System.Drawing.Point(6, 243)
		Me.LabelMaxPeakIndex.Name = "LabelMaxPeakIndex"
		Me.LabelMaxPeakIndex.Size = New System.Drawing.Size(220, 18)
		Me.LabelMaxPeakIndex.TabIndex = 5
		Me.LabelMaxPeakIndex.Text = "Max. Peax Index"
		'
		'CColorPickerMaxPeakIndex
		'
		Me.CColorPickerMaxPeakIndex.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerMaxPeakIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerMaxPeakIndex.FormattingEnabled = True
		Me.CColorPickerMaxPeakIndex.Location = New System.Drawing.Point(244, 240)
		Me.CColorPickerMaxPeakIndex.Name = "CColorPickerMaxPeakIndex"
		Me.CColorPickerMaxPeakIndex.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerMaxPeakIndex.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerMaxPeakIndex.TabIndex = 4
		'
		'LabelLastEvaluatedPeakIndex
		'
		Me.LabelLastEvaluatedPeakIndex.Location = New System.Drawing.Point(6, 215)
		Me.LabelLastEvaluatedPeakIndex.Name = "LabelLastEvaluatedPeakIndex"
		Me.LabelLastEvaluatedPeakIndex.Size = New System.Drawing.Size(220, 18)
		Me.LabelLastEvaluatedPeakIndex.TabIndex = 3
		Me.LabelLastEvaluatedPeakIndex.Text = "Last Eval. Peak Index"
		'
		'CColorPickerLastEvaluatedPeakIndex
		'
		Me.CColorPickerLastEvaluatedPeakIndex.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerLastEvaluatedPeakIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerLastEvaluatedPeakIndex.FormattingEnabled = True
		Me.CColorPickerLastEvaluatedPeakIndex.Location = New System.Drawing.Point(244, 212)
		Me.CColorPickerLastEvaluatedPeakIndex.Name = "CColorPickerLastEvaluatedPeakIndex"
		Me.CColorPickerLastEvaluatedPeakIndex.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerLastEvaluatedPeakIndex.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerLastEvaluatedPeakIndex.TabIndex = 2
		'
		'cbx_ValueMarks
		'
		Me.cbx_ValueMarks.AutoSize = True
		Me.cbx_ValueMarks.Checked = True
		Me.cbx_ValueMarks.CheckState = System.Windows.Forms.CheckState.Checked
		Me.cbx_ValueMarks.Location = New System.Drawing.Point(9, 42)
		Me.cbx_ValueMarks.Name = "cbx_ValueMarks"
		Me.cbx_ValueMarks.Size = New System.Drawing.Size(81, 17)
		Me.cbx_ValueMarks.TabIndex = 1
		Me.cbx_ValueMarks.Text = "CheckBox2"
		Me.cbx_ValueMarks.UseVisualStyleBackColor = True
		'
		'cbx_Legend
		'
		Me.cbx_Legend.AutoSize = True
		Me.cbx_Legend.Location = New System.Drawing.Point(9, 19)
		Me.cbx_Legend.Name = "cbx_Legend"
		Me.cbx_Legend.Size = New System.Drawing.Size(81, 17)
		Me.cbx_Legend.TabIndex = 0
		Me.cbx_Legend.Text = "CheckBox1"
		Me.cbx_Legend.UseVisualStyleBackColor = True
		'
		'LabelCurrentOut1
		'
		Me.LabelCurrentOut1.Location = New System.Drawing.Point(6, 159)
		Me.LabelCurrentOut1.Name = "LabelCurrentOut1"
		Me.LabelCurrentOut1.Size = New System.Drawing.Size(220, 18)
		Me.LabelCurrentOut1.TabIndex = 7
		Me.LabelCurrentOut1.Text = "CurrentOut1"
		'
		'LabelMaxPeakAmplitude
		'
		Me.LabelMaxPeakAmplitude.Location = New System.Drawing.Point(6, 186)
		Me.LabelMaxPeakAmplitude.Name = "LabelMaxPeakAmplitude"
		Me.LabelMaxPeakAmplitude.Size = New System.Drawing.Size(220, 18)
		Me.LabelMaxPeakAmplitude.TabIndex = 8
		Me.LabelMaxPeakAmplitude.Text = "MaxPeakAmplitude"
		'
		'LabelConverterTemperature
		'
		Me.LabelConverterTemperature.Location = New System.Drawing.Point(6, 214)
		Me.LabelConverterTemperature.Name = "LabelConverterTemperature"
		Me.LabelConverterTemperature.Size = New System.Drawing.Size(220, 18)
		Me.LabelConverterTemperature.TabIndex = 9
		Me.LabelConverterTemperature.Text = "ConverterTemperature"
		'
		'LabelSensorTemperature
		'
		Me.LabelSensorTemperature.Location = New System.Drawing.Point(6, 241)
		Me.LabelSensorTemperature.Name = "LabelSensorTemperature"
		Me.LabelSensorTemperature.Size = New System.Drawing.Size(220, 18)
		Me.LabelSensorTemperature.TabIndex = 10
		Me.LabelSensorTemperature.Text = "SensorTemperature"
		'
		'LabelRecordingTimeInterval
		'
		Me.LabelRecordingTimeInterval.Location = New System.Drawing.Point(6, 268)
		Me.LabelRecordingTimeInterval.Name = "LabelRecordingTimeInterval"
		Me.LabelRecordingTimeInterval.Size = New System.Drawing.Size(220, 18)
		Me.LabelRecordingTimeInterval.TabIndex = 11
		Me.LabelRecordingTimeInterval.Text = "RecordingTimeIntervall"
		'
		'CColorPickerRecordingTimeInterval
		'
		Me.CColorPickerRecordingTimeInterval.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerRecordingTimeInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerRecordingTimeInterval.FormattingEnabled = True
		Me.CColorPickerRecordingTimeInterval.Location = New System.Drawing.Point(244, 184)
		Me.CColorPickerRecordingTimeInterval.Name = "CColorPickerRecordingTimeInterval"
		Me.CColorPickerRecordingTimeInterval.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerRecordingTimeInterval.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerRecordingTimeInterval.TabIndex = 6
		'
		'CColorPickerSensorTemperature
		'
		Me.CColorPickerSensorTemperature.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerSensorTemperature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerSensorTemperature.FormattingEnabled = True
		Me.CColorPickerSensorTemperature.Location = New System.Drawing.Point(244, 157)
		Me.CColorPickerSensorTemperature.Name = "CColorPickerSensorTemperature"
		Me.CColorPickerSensorTemperature.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerSensorTemperature.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerSensorTemperature.TabIndex = 5
		'
		'CColorPickerConverterTemperature
		'
		Me.CColorPickerConverterTemperature.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerConverterTemperature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerConverterTemperature.FormattingEnabled = True
		Me.CColorPickerConverterTemperature.Location = New System.Drawing.Point(244, 130)
		Me.CColorPickerConverterTemperature.Name = "CColorPickerConverterTemperature"
		Me.CColorPickerConverterTemperature.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerConverterTemperature.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerConverterTemperature.TabIndex = 4
		'
		'CColorPickerMaxPeakAmplitude
		'
		Me.CColorPickerMaxPeakAmplitude.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerMaxPeakAmplitude.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerMaxPeakAmplitude.FormattingEnabled = True
		Me.CColorPickerMaxPeakAmplitude.Location = New System.Drawing.Point(244, 102)
		Me.CColorPickerMaxPeakAmplitude.Name = "CColorPickerMaxPeakAmplitude"
		Me.CColorPickerMaxPeakAmplitude.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerMaxPeakAmplitude.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerMaxPeakAmplitude.TabIndex = 3
		'
		'CColorPickerCurrentOut1
		'
		Me.CColorPickerCurrentOut1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.CColorPickerCurrentOut1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CColorPickerCurrentOut1.FormattingEnabled = True
		Me.CColorPickerCurrentOut1.Location = New System.Drawing.Point(244, 75)
		Me.CColorPickerCurrentOut1.Name = "CColorPickerCurrentOut1"
		Me.CColorPickerCurrentOut1.SelectedColor = System.Drawing.Color.Black
		Me.CColorPickerCurrentOut1.Size = New System.Drawing.Size(47, 21)
		Me.CColorPickerCurrentOut1.TabIndex = 2
		'
		'CLoopCurrentConficCtrl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.LabelRecordingTimeInterval)
		Me.Controls.Add(Me.LabelSensorTemperature)
		Me.Controls.Add(Me.LabelConverterTemperature)
		Me.Controls.Add(Me.LabelMaxPeakAmplitude)
		Me.Controls.Add(Me.LabelCurrentOut1)
		Me.Controls.Add(Me.gbx_Settings)
		Me.Controls.Add(Me.gbx_AmountOfVisibleValues)
		Me.Name = "CLoopCurrentConficCtrl"
		Me.Size = New System.Drawing.Size(300, 527)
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
	Friend WithEvents CColorPickerCurrentOut1 As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
	Friend WithEvents CColorPickerMaxPeakAmplitude As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
	Friend WithEvents CColorPickerConverterTemperature As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
	Friend WithEvents CColorPickerSensorTemperature As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
	Friend WithEvents CColorPickerRecordingTimeInterval As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
	Friend WithEvents LabelCurrentOut1 As System.Windows.Forms.Label
	Friend WithEvents LabelMaxPeakAmplitude As System.Windows.Forms.Label
	Friend WithEvents LabelConverterTemperature As System.Windows.Forms.Label
	Friend WithEvents LabelSensorTemperature As System.Windows.Forms.Label
	Friend WithEvents LabelRecordingTimeInterval As System.Windows.Forms.Label
    Friend WithEvents LabelLastEvaluatedPeakIndex As System.Windows.Forms.Label
    Friend WithEvents CColorPickerLastEvaluatedPeakIndex As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents CColorPickerMaxPeakIndex As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents LabelMaxPeakIndex As System.Windows.Forms.Label
    Friend WithEvents LabelPlausibilityWindow As System.Windows.Forms.Label
    Friend WithEvents CColorPickerPlausibilityRange As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker
    Friend WithEvents LabelSearchRangeWindow As System.Windows.Forms.Label
    Friend WithEvents CColorPickerSearchRange As DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CColorPicker

End Class
