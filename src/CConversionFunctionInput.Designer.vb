Partial Class CConversionFunctionInput
    Inherits JALDETO.GUI.CWizardCtrl
    Implements IComunicationControl

    '''<summary>
    '''Methode zur Unterstützung des Designers. Der Inhalt der Methode darf mit dem
    '''Code-Editor nicht geändert werden.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CConversionFunctionInput))
        Me.PanelPage1 = New System.Windows.Forms.Panel
        Me.LabelPage_1_Info = New System.Windows.Forms.Label
        Me.PanelPage2 = New System.Windows.Forms.Panel
        Me.ComboBoxPage_2_ConversionUnit = New System.Windows.Forms.ComboBox
        Me.ComboBoxPage_2_Conversion = New System.Windows.Forms.ComboBox
        Me.ComboBoxPage_2_LengthUnit = New System.Windows.Forms.ComboBox
        Me.LabelPage_2_ConversionUnit = New System.Windows.Forms.Label
        Me.LabelPage_2_Conversion = New System.Windows.Forms.Label
        Me.LabelPage_2_LengthUnit = New System.Windows.Forms.Label
        Me.PanelPage3 = New System.Windows.Forms.Panel
        Me.warning_picture = New System.Windows.Forms.PictureBox
        Me.label_warnin_msg = New System.Windows.Forms.Label
        Me.LabelPage3_H_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_H = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PictureBoxPage3_TankForms = New System.Windows.Forms.PictureBox
        Me.ComboBoxPage3_DensityUnitSelector = New System.Windows.Forms.ComboBox
        Me.LabelPage3_Density_UnitSelector = New System.Windows.Forms.Label
        Me.LabelPage3_DensityUnit = New System.Windows.Forms.Label
        Me.LabelPage3_Density = New System.Windows.Forms.Label
        Me.LabelPage3_R2_or_M_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_R1_or_m_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_F_or_L_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_E_or_B_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_D_or_P_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_C_or_A_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_B_or_b_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_A_or_hMax_Unit = New System.Windows.Forms.Label
        Me.LabelPage3_R2_or_M = New System.Windows.Forms.Label
        Me.LabelPage3_R1_or_m = New System.Windows.Forms.Label
        Me.LabelPage3_F_or_L = New System.Windows.Forms.Label
        Me.LabelPage3_E_or_B = New System.Windows.Forms.Label
        Me.LabelPage3_D_or_P = New System.Windows.Forms.Label
        Me.LabelPage3_C_or_A = New System.Windows.Forms.Label
        Me.LabelPage3_B_or_b = New System.Windows.Forms.Label
        Me.LabelPage3_A_or_hMax = New System.Windows.Forms.Label
        Me.ButtonPage3_Next = New System.Windows.Forms.Button
        Me.ButtonPage3_Previous = New System.Windows.Forms.Button
        Me.ComboBox_Page_3_Forms = New System.Windows.Forms.ComboBox
        Me.LabelPage3_DegreeUnit = New System.Windows.Forms.Label
        Me.LabelPage_3_R2 = New System.Windows.Forms.Label
        Me.LabelPage_3_R1 = New System.Windows.Forms.Label
        Me.LabelPage_3_F = New System.Windows.Forms.Label
        Me.LabelPage_3_E = New System.Windows.Forms.Label
        Me.LabelPage_3_D = New System.Windows.Forms.Label
        Me.LabelPage_3_C = New System.Windows.Forms.Label
        Me.LabelPage_3_B = New System.Windows.Forms.Label
        Me.LabelPage_3_A = New System.Windows.Forms.Label
        Me.ButtonPage_3_Next = New System.Windows.Forms.Button
        Me.ButtonPage_3_Previous = New System.Windows.Forms.Button
        Me.PanelPage4 = New System.Windows.Forms.Panel
        Me.PanelBetweenGridAndChart = New System.Windows.Forms.Panel
        Me.ButtonPage4_Import = New System.Windows.Forms.Button
        Me.ButtonPage4_Export = New System.Windows.Forms.Button
        Me.PanelPage4ForChart = New System.Windows.Forms.Panel
        Me.C1ChartPage4 = New C1.Win.C1Chart.C1Chart
        Me.PanelPage4ForDataGrid = New System.Windows.Forms.Panel
        Me.PanelPage4ButtomSpace = New System.Windows.Forms.Panel
        Me.ButtonPage4_DeleteRow = New System.Windows.Forms.Button
        Me.ButtonPage4_InsertRow = New System.Windows.Forms.Button
        Me.PanelPage5 = New System.Windows.Forms.Panel
        Me.LabelPage5_1_Info = New System.Windows.Forms.Label
        Me.PanelPage6 = New System.Windows.Forms.Panel
        Me.LabelPage6_1_CommunicationProgress = New System.Windows.Forms.Label
        Me.ProgressBarPage6_1 = New System.Windows.Forms.ProgressBar
        Me.LabelPage6_1_Info = New System.Windows.Forms.Label
        Me.SaveFileDialogPage4 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TextBoxDoublePage3_H = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_Density = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_R2_or_M = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_R1_or_m = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_F_or_L = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_E_or_B = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_D_or_P = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_C_or_A = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_B_or_b = New IksDtmGuiParameterControl.TextBoxDouble
        Me.TextBoxDoublePage3_A_or_hMax = New IksDtmGuiParameterControl.TextBoxDouble
        Me.C1FlexGridPage4 = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.conversion_table_warning_label = New System.Windows.Forms.Label
        Me.conversion_table_warning_img = New System.Windows.Forms.PictureBox
        Me.PanelPage1.SuspendLayout()
        Me.PanelPage2.SuspendLayout()
        Me.PanelPage3.SuspendLayout()
        CType(Me.warning_picture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBoxPage3_TankForms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPage4.SuspendLayout()
        Me.PanelBetweenGridAndChart.SuspendLayout()
        Me.PanelPage4ForChart.SuspendLayout()
        CType(Me.C1ChartPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPage4ForDataGrid.SuspendLayout()
        Me.PanelPage4ButtomSpace.SuspendLayout()
        Me.PanelPage5.SuspendLayout()
        Me.PanelPage6.SuspendLayout()
        CType(Me.C1FlexGridPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.conversion_table_warning_img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelPage1
        '
        Me.PanelPage1.Controls.Add(Me.LabelPage_1_Info)
        Me.PanelPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage1.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage1.Name = "PanelPage1"
        Me.PanelPage1.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage1.TabIndex = 3
        '
        'LabelPage_1_Info
        '
        Me.LabelPage_1_Info.Location = New System.Drawing.Point(22, 20)
        Me.LabelPage_1_Info.Name = "LabelPage_1_Info"
        Me.LabelPage_1_Info.Size = New System.Drawing.Size(460, 213)
        Me.LabelPage_1_Info.TabIndex = 0
        Me.LabelPage_1_Info.Text = "Label1"
        '
        'PanelPage2
        '
        Me.PanelPage2.Controls.Add(Me.ComboBoxPage_2_ConversionUnit)
        Me.PanelPage2.Controls.Add(Me.ComboBoxPage_2_Conversion)
        Me.PanelPage2.Controls.Add(Me.ComboBoxPage_2_LengthUnit)
        Me.PanelPage2.Controls.Add(Me.LabelPage_2_ConversionUnit)
        Me.PanelPage2.Controls.Add(Me.LabelPage_2_Conversion)
        Me.PanelPage2.Controls.Add(Me.LabelPage_2_LengthUnit)
        Me.PanelPage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage2.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage2.Name = "PanelPage2"
        Me.PanelPage2.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage2.TabIndex = 4
        Me.PanelPage2.Visible = False
        '
        'ComboBoxPage_2_ConversionUnit
        '
        Me.ComboBoxPage_2_ConversionUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage_2_ConversionUnit.FormattingEnabled = True
        Me.ComboBoxPage_2_ConversionUnit.Location = New System.Drawing.Point(328, 142)
        Me.ComboBoxPage_2_ConversionUnit.Name = "ComboBoxPage_2_ConversionUnit"
        Me.ComboBoxPage_2_ConversionUnit.Size = New System.Drawing.Size(121, 21)
        Me.ComboBoxPage_2_ConversionUnit.TabIndex = 5
        '
        'ComboBoxPage_2_Conversion
        '
        Me.ComboBoxPage_2_Conversion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage_2_Conversion.FormattingEnabled = True
        Me.ComboBoxPage_2_Conversion.Location = New System.Drawing.Point(328, 113)
        Me.ComboBoxPage_2_Conversion.Name = "ComboBoxPage_2_Conversion"
        Me.ComboBoxPage_2_Conversion.Size = New System.Drawing.Size(121, 21)
        Me.ComboBoxPage_2_Conversion.TabIndex = 4
        '
        'ComboBoxPage_2_LengthUnit
        '
        Me.ComboBoxPage_2_LengthUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage_2_LengthUnit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxPage_2_LengthUnit.FormattingEnabled = True
        Me.ComboBoxPage_2_LengthUnit.Location = New System.Drawing.Point(328, 85)
        Me.ComboBoxPage_2_LengthUnit.Name = "ComboBoxPage_2_LengthUnit"
        Me.ComboBoxPage_2_LengthUnit.Size = New System.Drawing.Size(121, 21)
        Me.ComboBoxPage_2_LengthUnit.TabIndex = 3
        '
        'LabelPage_2_ConversionUnit
        '
        Me.LabelPage_2_ConversionUnit.Location = New System.Drawing.Point(43, 145)
        Me.LabelPage_2_ConversionUnit.Name = "LabelPage_2_ConversionUnit"
        Me.LabelPage_2_ConversionUnit.Size = New System.Drawing.Size(279, 13)
        Me.LabelPage_2_ConversionUnit.TabIndex = 2
        Me.LabelPage_2_ConversionUnit.Text = "Label1"
        '
        'LabelPage_2_Conversion
        '
        Me.LabelPage_2_Conversion.Location = New System.Drawing.Point(43, 116)
        Me.LabelPage_2_Conversion.Name = "LabelPage_2_Conversion"
        Me.LabelPage_2_Conversion.Size = New System.Drawing.Size(279, 13)
        Me.LabelPage_2_Conversion.TabIndex = 1
        Me.LabelPage_2_Conversion.Text = "Label1"
        '
        'LabelPage_2_LengthUnit
        '
        Me.LabelPage_2_LengthUnit.Location = New System.Drawing.Point(43, 88)
        Me.LabelPage_2_LengthUnit.Name = "LabelPage_2_LengthUnit"
        Me.LabelPage_2_LengthUnit.Size = New System.Drawing.Size(279, 18)
        Me.LabelPage_2_LengthUnit.TabIndex = 0
        Me.LabelPage_2_LengthUnit.Text = "Label1"
        '
        'PanelPage3
        '
        Me.PanelPage3.Controls.Add(Me.warning_picture)
        Me.PanelPage3.Controls.Add(Me.label_warnin_msg)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_H_Unit)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_H)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_H)
        Me.PanelPage3.Controls.Add(Me.Panel2)
        Me.PanelPage3.Controls.Add(Me.ComboBoxPage3_DensityUnitSelector)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_Density_UnitSelector)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_DensityUnit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_Density)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_Density)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_R2_or_M_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_R1_or_m_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_F_or_L_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_E_or_B_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_D_or_P_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_C_or_A_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_B_or_b_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_A_or_hMax_Unit)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_R2_or_M)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_R1_or_m)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_F_or_L)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_E_or_B)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_D_or_P)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_C_or_A)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_B_or_b)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_A_or_hMax)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_R2_or_M)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_R1_or_m)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_F_or_L)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_E_or_B)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_D_or_P)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_C_or_A)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_B_or_b)
        Me.PanelPage3.Controls.Add(Me.TextBoxDoublePage3_A_or_hMax)
        Me.PanelPage3.Controls.Add(Me.ButtonPage3_Next)
        Me.PanelPage3.Controls.Add(Me.ButtonPage3_Previous)
        Me.PanelPage3.Controls.Add(Me.ComboBox_Page_3_Forms)
        Me.PanelPage3.Controls.Add(Me.LabelPage3_DegreeUnit)
        Me.PanelPage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage3.Location = New System.Drawing.Point(0, 0)
        Me.PanelPage3.Name = "PanelPage3"
        Me.PanelPage3.Size = New System.Drawing.Size(817, 460)
        Me.PanelPage3.TabIndex = 5
        Me.PanelPage3.Visible = False
        '
        'warning_picture
        '
        Me.warning_picture.Image = Global.DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.My.Resources.Resources.warning_32
        Me.warning_picture.Location = New System.Drawing.Point(62, 47)
        Me.warning_picture.Name = "warning_picture"
        Me.warning_picture.Size = New System.Drawing.Size(32, 32)
        Me.warning_picture.TabIndex = 41
        Me.warning_picture.TabStop = False
        '
        'label_warnin_msg
        '
        Me.label_warnin_msg.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!)
        Me.label_warnin_msg.Location = New System.Drawing.Point(100, 45)
        Me.label_warnin_msg.Margin = New System.Windows.Forms.Padding(3)
        Me.label_warnin_msg.Name = "label_warnin_msg"
        Me.label_warnin_msg.Size = New System.Drawing.Size(561, 36)
        Me.label_warnin_msg.TabIndex = 40
        Me.label_warnin_msg.Text = "warning message"
        Me.label_warnin_msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelPage3_H_Unit
        '
        Me.LabelPage3_H_Unit.Location = New System.Drawing.Point(396, 116)
        Me.LabelPage3_H_Unit.Name = "LabelPage3_H_Unit"
        Me.LabelPage3_H_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_H_Unit.TabIndex = 39
        Me.LabelPage3_H_Unit.Text = "h_unit"
        '
        'LabelPage3_H
        '
        Me.LabelPage3_H.Location = New System.Drawing.Point(62, 117)
        Me.LabelPage3_H.Name = "LabelPage3_H"
        Me.LabelPage3_H.Size = New System.Drawing.Size(138, 17)
        Me.LabelPage3_H.TabIndex = 37
        Me.LabelPage3_H.Text = "h"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PictureBoxPage3_TankForms)
        Me.Panel2.Location = New System.Drawing.Point(445, 90)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 265)
        Me.Panel2.TabIndex = 20
        '
        'PictureBoxPage3_TankForms
        '
        Me.PictureBoxPage3_TankForms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBoxPage3_TankForms.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxPage3_TankForms.Name = "PictureBoxPage3_TankForms"
        Me.PictureBoxPage3_TankForms.Size = New System.Drawing.Size(216, 265)
        Me.PictureBoxPage3_TankForms.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxPage3_TankForms.TabIndex = 0
        Me.PictureBoxPage3_TankForms.TabStop = False
        '
        'ComboBoxPage3_DensityUnitSelector
        '
        Me.ComboBoxPage3_DensityUnitSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage3_DensityUnitSelector.FormattingEnabled = True
        Me.ComboBoxPage3_DensityUnitSelector.Location = New System.Drawing.Point(206, 307)
        Me.ComboBoxPage3_DensityUnitSelector.Name = "ComboBoxPage3_DensityUnitSelector"
        Me.ComboBoxPage3_DensityUnitSelector.Size = New System.Drawing.Size(183, 21)
        Me.ComboBoxPage3_DensityUnitSelector.TabIndex = 33
        '
        'LabelPage3_Density_UnitSelector
        '
        Me.LabelPage3_Density_UnitSelector.Location = New System.Drawing.Point(62, 316)
        Me.LabelPage3_Density_UnitSelector.Name = "LabelPage3_Density_UnitSelector"
        Me.LabelPage3_Density_UnitSelector.Size = New System.Drawing.Size(100, 22)
        Me.LabelPage3_Density_UnitSelector.TabIndex = 32
        Me.LabelPage3_Density_UnitSelector.Text = "Density Unit"
        '
        'LabelPage3_DensityUnit
        '
        Me.LabelPage3_DensityUnit.Location = New System.Drawing.Point(396, 338)
        Me.LabelPage3_DensityUnit.Name = "LabelPage3_DensityUnit"
        Me.LabelPage3_DensityUnit.Size = New System.Drawing.Size(43, 17)
        Me.LabelPage3_DensityUnit.TabIndex = 31
        '
        'LabelPage3_Density
        '
        Me.LabelPage3_Density.Location = New System.Drawing.Point(62, 338)
        Me.LabelPage3_Density.Name = "LabelPage3_Density"
        Me.LabelPage3_Density.Size = New System.Drawing.Size(100, 26)
        Me.LabelPage3_Density.TabIndex = 30
        Me.LabelPage3_Density.Text = "Density"
        '
        'LabelPage3_R2_or_M_Unit
        '
        Me.LabelPage3_R2_or_M_Unit.Location = New System.Drawing.Point(396, 277)
        Me.LabelPage3_R2_or_M_Unit.Name = "LabelPage3_R2_or_M_Unit"
        Me.LabelPage3_R2_or_M_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_R2_or_M_Unit.TabIndex = 28
        '
        'LabelPage3_R1_or_m_Unit
        '
        Me.LabelPage3_R1_or_m_Unit.Location = New System.Drawing.Point(396, 254)
        Me.LabelPage3_R1_or_m_Unit.Name = "LabelPage3_R1_or_m_Unit"
        Me.LabelPage3_R1_or_m_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_R1_or_m_Unit.TabIndex = 27
        '
        'LabelPage3_F_or_L_Unit
        '
        Me.LabelPage3_F_or_L_Unit.Location = New System.Drawing.Point(396, 231)
        Me.LabelPage3_F_or_L_Unit.Name = "LabelPage3_F_or_L_Unit"
        Me.LabelPage3_F_or_L_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_F_or_L_Unit.TabIndex = 26
        '
        'LabelPage3_E_or_B_Unit
        '
        Me.LabelPage3_E_or_B_Unit.Location = New System.Drawing.Point(396, 208)
        Me.LabelPage3_E_or_B_Unit.Name = "LabelPage3_E_or_B_Unit"
        Me.LabelPage3_E_or_B_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_E_or_B_Unit.TabIndex = 25
        '
        'LabelPage3_D_or_P_Unit
        '
        Me.LabelPage3_D_or_P_Unit.Location = New System.Drawing.Point(396, 185)
        Me.LabelPage3_D_or_P_Unit.Name = "LabelPage3_D_or_P_Unit"
        Me.LabelPage3_D_or_P_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_D_or_P_Unit.TabIndex = 24
        '
        'LabelPage3_C_or_A_Unit
        '
        Me.LabelPage3_C_or_A_Unit.Location = New System.Drawing.Point(396, 162)
        Me.LabelPage3_C_or_A_Unit.Name = "LabelPage3_C_or_A_Unit"
        Me.LabelPage3_C_or_A_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_C_or_A_Unit.TabIndex = 23
        Me.LabelPage3_C_or_A_Unit.Text = "c_or_a"
        '
        'LabelPage3_B_or_b_Unit
        '
        Me.LabelPage3_B_or_b_Unit.Location = New System.Drawing.Point(396, 140)
        Me.LabelPage3_B_or_b_Unit.Name = "LabelPage3_B_or_b_Unit"
        Me.LabelPage3_B_or_b_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_B_or_b_Unit.TabIndex = 22
        '
        'LabelPage3_A_or_hMax_Unit
        '
        Me.LabelPage3_A_or_hMax_Unit.Location = New System.Drawing.Point(396, 93)
        Me.LabelPage3_A_or_hMax_Unit.Name = "LabelPage3_A_or_hMax_Unit"
        Me.LabelPage3_A_or_hMax_Unit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_A_or_hMax_Unit.TabIndex = 21
        '
        'LabelPage3_R2_or_M
        '
        Me.LabelPage3_R2_or_M.Location = New System.Drawing.Point(62, 277)
        Me.LabelPage3_R2_or_M.Name = "LabelPage3_R2_or_M"
        Me.LabelPage3_R2_or_M.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_R2_or_M.TabIndex = 19
        Me.LabelPage3_R2_or_M.Text = "R2"
        '
        'LabelPage3_R1_or_m
        '
        Me.LabelPage3_R1_or_m.Location = New System.Drawing.Point(62, 254)
        Me.LabelPage3_R1_or_m.Name = "LabelPage3_R1_or_m"
        Me.LabelPage3_R1_or_m.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_R1_or_m.TabIndex = 18
        Me.LabelPage3_R1_or_m.Text = "R1"
        '
        'LabelPage3_F_or_L
        '
        Me.LabelPage3_F_or_L.Location = New System.Drawing.Point(62, 231)
        Me.LabelPage3_F_or_L.Name = "LabelPage3_F_or_L"
        Me.LabelPage3_F_or_L.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_F_or_L.TabIndex = 17
        Me.LabelPage3_F_or_L.Text = "F"
        '
        'LabelPage3_E_or_B
        '
        Me.LabelPage3_E_or_B.Location = New System.Drawing.Point(62, 208)
        Me.LabelPage3_E_or_B.Name = "LabelPage3_E_or_B"
        Me.LabelPage3_E_or_B.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_E_or_B.TabIndex = 16
        Me.LabelPage3_E_or_B.Text = "E"
        '
        'LabelPage3_D_or_P
        '
        Me.LabelPage3_D_or_P.Location = New System.Drawing.Point(62, 185)
        Me.LabelPage3_D_or_P.Name = "LabelPage3_D_or_P"
        Me.LabelPage3_D_or_P.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_D_or_P.TabIndex = 15
        Me.LabelPage3_D_or_P.Text = "D"
        '
        'LabelPage3_C_or_A
        '
        Me.LabelPage3_C_or_A.Location = New System.Drawing.Point(62, 162)
        Me.LabelPage3_C_or_A.Name = "LabelPage3_C_or_A"
        Me.LabelPage3_C_or_A.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_C_or_A.TabIndex = 9
        Me.LabelPage3_C_or_A.Text = "C"
        '
        'LabelPage3_B_or_b
        '
        Me.LabelPage3_B_or_b.Location = New System.Drawing.Point(62, 140)
        Me.LabelPage3_B_or_b.Name = "LabelPage3_B_or_b"
        Me.LabelPage3_B_or_b.Size = New System.Drawing.Size(100, 17)
        Me.LabelPage3_B_or_b.TabIndex = 13
        Me.LabelPage3_B_or_b.Text = "B"
        '
        'LabelPage3_A_or_hMax
        '
        Me.LabelPage3_A_or_hMax.Location = New System.Drawing.Point(62, 94)
        Me.LabelPage3_A_or_hMax.Name = "LabelPage3_A_or_hMax"
        Me.LabelPage3_A_or_hMax.Size = New System.Drawing.Size(138, 17)
        Me.LabelPage3_A_or_hMax.TabIndex = 12
        Me.LabelPage3_A_or_hMax.Text = "A"
        '
        'ButtonPage3_Next
        '
        Me.ButtonPage3_Next.Location = New System.Drawing.Point(586, 13)
        Me.ButtonPage3_Next.Name = "ButtonPage3_Next"
        Me.ButtonPage3_Next.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPage3_Next.TabIndex = 2
        Me.ButtonPage3_Next.Text = ">>"
        Me.ButtonPage3_Next.UseVisualStyleBackColor = True
        '
        'ButtonPage3_Previous
        '
        Me.ButtonPage3_Previous.Location = New System.Drawing.Point(445, 15)
        Me.ButtonPage3_Previous.Name = "ButtonPage3_Previous"
        Me.ButtonPage3_Previous.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPage3_Previous.TabIndex = 1
        Me.ButtonPage3_Previous.Text = "<<"
        Me.ButtonPage3_Previous.UseVisualStyleBackColor = True
        '
        'ComboBox_Page_3_Forms
        '
        Me.ComboBox_Page_3_Forms.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Page_3_Forms.FormattingEnabled = True
        Me.ComboBox_Page_3_Forms.Location = New System.Drawing.Point(58, 15)
        Me.ComboBox_Page_3_Forms.Name = "ComboBox_Page_3_Forms"
        Me.ComboBox_Page_3_Forms.Size = New System.Drawing.Size(331, 21)
        Me.ComboBox_Page_3_Forms.TabIndex = 0
        '
        'LabelPage3_DegreeUnit
        '
        Me.LabelPage3_DegreeUnit.Location = New System.Drawing.Point(396, 162)
        Me.LabelPage3_DegreeUnit.Name = "LabelPage3_DegreeUnit"
        Me.LabelPage3_DegreeUnit.Size = New System.Drawing.Size(39, 13)
        Me.LabelPage3_DegreeUnit.TabIndex = 34
        Me.LabelPage3_DegreeUnit.Text = "degree_unit"
        '
        'LabelPage_3_R2
        '
        Me.LabelPage_3_R2.Location = New System.Drawing.Point(23, 249)
        Me.LabelPage_3_R2.Name = "LabelPage_3_R2"
        Me.LabelPage_3_R2.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_R2.TabIndex = 10
        Me.LabelPage_3_R2.Text = "R2"
        '
        'LabelPage_3_R1
        '
        Me.LabelPage_3_R1.Location = New System.Drawing.Point(23, 227)
        Me.LabelPage_3_R1.Name = "LabelPage_3_R1"
        Me.LabelPage_3_R1.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_R1.TabIndex = 9
        Me.LabelPage_3_R1.Text = "R1"
        '
        'LabelPage_3_F
        '
        Me.LabelPage_3_F.Location = New System.Drawing.Point(23, 204)
        Me.LabelPage_3_F.Name = "LabelPage_3_F"
        Me.LabelPage_3_F.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_F.TabIndex = 8
        Me.LabelPage_3_F.Text = "F"
        '
        'LabelPage_3_E
        '
        Me.LabelPage_3_E.Location = New System.Drawing.Point(23, 181)
        Me.LabelPage_3_E.Name = "LabelPage_3_E"
        Me.LabelPage_3_E.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_E.TabIndex = 7
        Me.LabelPage_3_E.Text = "E"
        '
        'LabelPage_3_D
        '
        Me.LabelPage_3_D.Location = New System.Drawing.Point(23, 159)
        Me.LabelPage_3_D.Name = "LabelPage_3_D"
        Me.LabelPage_3_D.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_D.TabIndex = 6
        Me.LabelPage_3_D.Text = "D"
        '
        'LabelPage_3_C
        '
        Me.LabelPage_3_C.Location = New System.Drawing.Point(23, 137)
        Me.LabelPage_3_C.Name = "LabelPage_3_C"
        Me.LabelPage_3_C.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_C.TabIndex = 5
        Me.LabelPage_3_C.Text = "C"
        '
        'LabelPage_3_B
        '
        Me.LabelPage_3_B.Location = New System.Drawing.Point(23, 115)
        Me.LabelPage_3_B.Name = "LabelPage_3_B"
        Me.LabelPage_3_B.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_B.TabIndex = 4
        Me.LabelPage_3_B.Text = "B"
        '
        'LabelPage_3_A
        '
        Me.LabelPage_3_A.Location = New System.Drawing.Point(23, 93)
        Me.LabelPage_3_A.Name = "LabelPage_3_A"
        Me.LabelPage_3_A.Size = New System.Drawing.Size(146, 17)
        Me.LabelPage_3_A.TabIndex = 3
        Me.LabelPage_3_A.Text = "A"
        '
        'ButtonPage_3_Next
        '
        Me.ButtonPage_3_Next.Location = New System.Drawing.Point(378, 37)
        Me.ButtonPage_3_Next.Name = "ButtonPage_3_Next"
        Me.ButtonPage_3_Next.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPage_3_Next.TabIndex = 2
        Me.ButtonPage_3_Next.Text = ">>"
        Me.ButtonPage_3_Next.UseVisualStyleBackColor = True
        '
        'ButtonPage_3_Previous
        '
        Me.ButtonPage_3_Previous.Location = New System.Drawing.Point(297, 37)
        Me.ButtonPage_3_Previous.Name = "ButtonPage_3_Previous"
        Me.ButtonPage_3_Previous.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPage_3_Previous.TabIndex = 1
        Me.ButtonPage_3_Previous.Text = "<<"
        Me.ButtonPage_3_Previous.UseVisualStyleBackColor = True
        '
        'PanelPage4
        '
        Me.PanelPage4.AutoScroll = True
        Me.PanelPage4.AutoScrollMinSize = New System.Drawing.Size(700, 0)
        Me.PanelPage4.Controls.Add(Me.PanelBetweenGridAndChart)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ForChart)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ForDataGrid)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ButtomSpace)
        Me.PanelPage4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage4.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage4.Name = "PanelPage4"
        Me.PanelPage4.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage4.TabIndex = 6
        Me.PanelPage4.Visible = False
        '
        'PanelBetweenGridAndChart
        '
        Me.PanelBetweenGridAndChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelBetweenGridAndChart.Controls.Add(Me.ButtonPage4_Import)
        Me.PanelBetweenGridAndChart.Controls.Add(Me.ButtonPage4_Export)
        Me.PanelBetweenGridAndChart.Location = New System.Drawing.Point(346, 9)
        Me.PanelBetweenGridAndChart.Name = "PanelBetweenGridAndChart"
        Me.PanelBetweenGridAndChart.Size = New System.Drawing.Size(123, 299)
        Me.PanelBetweenGridAndChart.TabIndex = 3
        '
        'ButtonPage4_Import
        '
        Me.ButtonPage4_Import.Location = New System.Drawing.Point(4, 143)
        Me.ButtonPage4_Import.Name = "ButtonPage4_Import"
        Me.ButtonPage4_Import.Size = New System.Drawing.Size(116, 23)
        Me.ButtonPage4_Import.TabIndex = 1
        Me.ButtonPage4_Import.Text = "Button1"
        Me.ButtonPage4_Import.UseVisualStyleBackColor = True
        '
        'ButtonPage4_Export
        '
        Me.ButtonPage4_Export.Location = New System.Drawing.Point(4, 107)
        Me.ButtonPage4_Export.Name = "ButtonPage4_Export"
        Me.ButtonPage4_Export.Size = New System.Drawing.Size(116, 23)
        Me.ButtonPage4_Export.TabIndex = 0
        Me.ButtonPage4_Export.Text = "Button1"
        Me.ButtonPage4_Export.UseVisualStyleBackColor = True
        '
        'PanelPage4ForChart
        '
        Me.PanelPage4ForChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ForChart.Controls.Add(Me.C1ChartPage4)
        Me.PanelPage4ForChart.Location = New System.Drawing.Point(475, 6)
        Me.PanelPage4ForChart.Name = "PanelPage4ForChart"
        Me.PanelPage4ForChart.Size = New System.Drawing.Size(339, 302)
        Me.PanelPage4ForChart.TabIndex = 2
        '
        'C1ChartPage4
        '
        Me.C1ChartPage4.BackColor = System.Drawing.Color.White
        Me.C1ChartPage4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1ChartPage4.Location = New System.Drawing.Point(0, 0)
        Me.C1ChartPage4.Name = "C1ChartPage4"
        Me.C1ChartPage4.PropBag = resources.GetString("C1ChartPage4.PropBag")
        Me.C1ChartPage4.Size = New System.Drawing.Size(339, 302)
        Me.C1ChartPage4.TabIndex = 0
        '
        'PanelPage4ForDataGrid
        '
        Me.PanelPage4ForDataGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ForDataGrid.Controls.Add(Me.conversion_table_warning_label)
        Me.PanelPage4ForDataGrid.Controls.Add(Me.conversion_table_warning_img)
        Me.PanelPage4ForDataGrid.Controls.Add(Me.C1FlexGridPage4)
        Me.PanelPage4ForDataGrid.Location = New System.Drawing.Point(25, 0)
        Me.PanelPage4ForDataGrid.Name = "PanelPage4ForDataGrid"
        Me.PanelPage4ForDataGrid.Size = New System.Drawing.Size(315, 308)
        Me.PanelPage4ForDataGrid.TabIndex = 0
        '
        'PanelPage4ButtomSpace
        '
        Me.PanelPage4ButtomSpace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ButtomSpace.BackColor = System.Drawing.Color.Transparent
        Me.PanelPage4ButtomSpace.Controls.Add(Me.ButtonPage4_DeleteRow)
        Me.PanelPage4ButtomSpace.Controls.Add(Me.ButtonPage4_InsertRow)
        Me.PanelPage4ButtomSpace.Location = New System.Drawing.Point(0, 311)
        Me.PanelPage4ButtomSpace.Name = "PanelPage4ButtomSpace"
        Me.PanelPage4ButtomSpace.Size = New System.Drawing.Size(817, 64)
        Me.PanelPage4ButtomSpace.TabIndex = 1
        '
        'ButtonPage4_DeleteRow
        '
        Me.ButtonPage4_DeleteRow.Location = New System.Drawing.Point(192, 16)
        Me.ButtonPage4_DeleteRow.Name = "ButtonPage4_DeleteRow"
        Me.ButtonPage4_DeleteRow.Size = New System.Drawing.Size(148, 23)
        Me.ButtonPage4_DeleteRow.TabIndex = 1
        Me.ButtonPage4_DeleteRow.Text = "Delete"
        Me.ButtonPage4_DeleteRow.UseVisualStyleBackColor = True
        '
        'ButtonPage4_InsertRow
        '
        Me.ButtonPage4_InsertRow.Location = New System.Drawing.Point(25, 16)
        Me.ButtonPage4_InsertRow.Name = "ButtonPage4_InsertRow"
        Me.ButtonPage4_InsertRow.Size = New System.Drawing.Size(148, 23)
        Me.ButtonPage4_InsertRow.TabIndex = 0
        Me.ButtonPage4_InsertRow.Text = "Insert"
        Me.ButtonPage4_InsertRow.UseVisualStyleBackColor = True
        '
        'PanelPage5
        '
        Me.PanelPage5.Controls.Add(Me.LabelPage5_1_Info)
        Me.PanelPage5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage5.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage5.Name = "PanelPage5"
        Me.PanelPage5.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage5.TabIndex = 7
        Me.PanelPage5.Visible = False
        '
        'LabelPage5_1_Info
        '
        Me.LabelPage5_1_Info.Location = New System.Drawing.Point(22, 20)
        Me.LabelPage5_1_Info.Name = "LabelPage5_1_Info"
        Me.LabelPage5_1_Info.Size = New System.Drawing.Size(460, 213)
        Me.LabelPage5_1_Info.TabIndex = 0
        Me.LabelPage5_1_Info.Text = "Label1"
        '
        'PanelPage6
        '
        Me.PanelPage6.Controls.Add(Me.LabelPage6_1_CommunicationProgress)
        Me.PanelPage6.Controls.Add(Me.ProgressBarPage6_1)
        Me.PanelPage6.Controls.Add(Me.LabelPage6_1_Info)
        Me.PanelPage6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage6.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage6.Name = "PanelPage6"
        Me.PanelPage6.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage6.TabIndex = 0
        Me.PanelPage6.Visible = False
        '
        'LabelPage6_1_CommunicationProgress
        '
        Me.LabelPage6_1_CommunicationProgress.Location = New System.Drawing.Point(22, 37)
        Me.LabelPage6_1_CommunicationProgress.Name = "LabelPage6_1_CommunicationProgress"
        Me.LabelPage6_1_CommunicationProgress.Size = New System.Drawing.Size(669, 22)
        Me.LabelPage6_1_CommunicationProgress.TabIndex = 3
        Me.LabelPage6_1_CommunicationProgress.Text = "Label1"
        Me.LabelPage6_1_CommunicationProgress.Visible = False
        '
        'ProgressBarPage6_1
        '
        Me.ProgressBarPage6_1.Location = New System.Drawing.Point(25, 62)
        Me.ProgressBarPage6_1.Name = "ProgressBarPage6_1"
        Me.ProgressBarPage6_1.Size = New System.Drawing.Size(666, 23)
        Me.ProgressBarPage6_1.TabIndex = 2
        Me.ProgressBarPage6_1.Visible = False
        '
        'LabelPage6_1_Info
        '
        Me.LabelPage6_1_Info.Location = New System.Drawing.Point(22, 20)
        Me.LabelPage6_1_Info.Name = "LabelPage6_1_Info"
        Me.LabelPage6_1_Info.Size = New System.Drawing.Size(669, 33)
        Me.LabelPage6_1_Info.TabIndex = 0
        Me.LabelPage6_1_Info.Text = "Label2"
        Me.LabelPage6_1_Info.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TextBoxDoublePage3_H
        '
        Me.TextBoxDoublePage3_H.Location = New System.Drawing.Point(206, 114)
        Me.TextBoxDoublePage3_H.Name = "TextBoxDoublePage3_H"
        Me.TextBoxDoublePage3_H.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_H.TabIndex = 35
        Me.TextBoxDoublePage3_H.Text = "0.0"
        '
        'TextBoxDoublePage3_Density
        '
        Me.TextBoxDoublePage3_Density.Location = New System.Drawing.Point(206, 335)
        Me.TextBoxDoublePage3_Density.Name = "TextBoxDoublePage3_Density"
        Me.TextBoxDoublePage3_Density.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_Density.TabIndex = 29
        Me.TextBoxDoublePage3_Density.Text = "0.0"
        '
        'TextBoxDoublePage3_R2_or_M
        '
        Me.TextBoxDoublePage3_R2_or_M.Location = New System.Drawing.Point(206, 274)
        Me.TextBoxDoublePage3_R2_or_M.Name = "TextBoxDoublePage3_R2_or_M"
        Me.TextBoxDoublePage3_R2_or_M.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_R2_or_M.TabIndex = 11
        Me.TextBoxDoublePage3_R2_or_M.Text = "0.0"
        '
        'TextBoxDoublePage3_R1_or_m
        '
        Me.TextBoxDoublePage3_R1_or_m.Location = New System.Drawing.Point(206, 251)
        Me.TextBoxDoublePage3_R1_or_m.Name = "TextBoxDoublePage3_R1_or_m"
        Me.TextBoxDoublePage3_R1_or_m.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_R1_or_m.TabIndex = 10
        Me.TextBoxDoublePage3_R1_or_m.Text = "0.0"
        '
        'TextBoxDoublePage3_F_or_L
        '
        Me.TextBoxDoublePage3_F_or_L.Location = New System.Drawing.Point(206, 228)
        Me.TextBoxDoublePage3_F_or_L.Name = "TextBoxDoublePage3_F_or_L"
        Me.TextBoxDoublePage3_F_or_L.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_F_or_L.TabIndex = 8
        Me.TextBoxDoublePage3_F_or_L.Text = "0.0"
        '
        'TextBoxDoublePage3_E_or_B
        '
        Me.TextBoxDoublePage3_E_or_B.Location = New System.Drawing.Point(206, 205)
        Me.TextBoxDoublePage3_E_or_B.Name = "TextBoxDoublePage3_E_or_B"
        Me.TextBoxDoublePage3_E_or_B.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_E_or_B.TabIndex = 7
        Me.TextBoxDoublePage3_E_or_B.Text = "0.0"
        '
        'TextBoxDoublePage3_D_or_P
        '
        Me.TextBoxDoublePage3_D_or_P.Location = New System.Drawing.Point(206, 182)
        Me.TextBoxDoublePage3_D_or_P.Name = "TextBoxDoublePage3_D_or_P"
        Me.TextBoxDoublePage3_D_or_P.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_D_or_P.TabIndex = 6
        Me.TextBoxDoublePage3_D_or_P.Text = "0.0"
        '
        'TextBoxDoublePage3_C_or_A
        '
        Me.TextBoxDoublePage3_C_or_A.Location = New System.Drawing.Point(206, 160)
        Me.TextBoxDoublePage3_C_or_A.Name = "TextBoxDoublePage3_C_or_A"
        Me.TextBoxDoublePage3_C_or_A.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_C_or_A.TabIndex = 5
        Me.TextBoxDoublePage3_C_or_A.Text = "0.0"
        '
        'TextBoxDoublePage3_B_or_b
        '
        Me.TextBoxDoublePage3_B_or_b.Location = New System.Drawing.Point(206, 137)
        Me.TextBoxDoublePage3_B_or_b.Name = "TextBoxDoublePage3_B_or_b"
        Me.TextBoxDoublePage3_B_or_b.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_B_or_b.TabIndex = 4
        Me.TextBoxDoublePage3_B_or_b.Text = "0.0"
        '
        'TextBoxDoublePage3_A_or_hMax
        '
        Me.TextBoxDoublePage3_A_or_hMax.Location = New System.Drawing.Point(206, 91)
        Me.TextBoxDoublePage3_A_or_hMax.Name = "TextBoxDoublePage3_A_or_hMax"
        Me.TextBoxDoublePage3_A_or_hMax.Size = New System.Drawing.Size(183, 20)
        Me.TextBoxDoublePage3_A_or_hMax.TabIndex = 3
        Me.TextBoxDoublePage3_A_or_hMax.Text = "0.0"
        '
        'C1FlexGridPage4
        '
        Me.C1FlexGridPage4.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.C1FlexGridPage4.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridPage4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.C1FlexGridPage4.ColumnInfo = resources.GetString("C1FlexGridPage4.ColumnInfo")
        Me.C1FlexGridPage4.ExtendLastCol = True
        Me.C1FlexGridPage4.Location = New System.Drawing.Point(0, 65)
        Me.C1FlexGridPage4.Name = "C1FlexGridPage4"
        Me.C1FlexGridPage4.Rows.Count = 51
        Me.C1FlexGridPage4.Rows.DefaultSize = 17
        Me.C1FlexGridPage4.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.C1FlexGridPage4.Size = New System.Drawing.Size(315, 240)
        Me.C1FlexGridPage4.StyleInfo = resources.GetString("C1FlexGridPage4.StyleInfo")
        Me.C1FlexGridPage4.TabIndex = 2
        '
        'conversion_table_warning_label
        '
        Me.conversion_table_warning_label.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!)
        Me.conversion_table_warning_label.Location = New System.Drawing.Point(41, 9)
        Me.conversion_table_warning_label.Margin = New System.Windows.Forms.Padding(3)
        Me.conversion_table_warning_label.Name = "conversion_table_warning_label"
        Me.conversion_table_warning_label.Size = New System.Drawing.Size(271, 50)
        Me.conversion_table_warning_label.TabIndex = 45
        Me.conversion_table_warning_label.Text = "warning message"
        Me.conversion_table_warning_label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'conversion_table_warning_img
        '
        Me.conversion_table_warning_img.Image = Global.DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.My.Resources.Resources.warning_32
        Me.conversion_table_warning_img.Location = New System.Drawing.Point(3, 18)
        Me.conversion_table_warning_img.Name = "conversion_table_warning_img"
        Me.conversion_table_warning_img.Size = New System.Drawing.Size(32, 32)
        Me.conversion_table_warning_img.TabIndex = 44
        Me.conversion_table_warning_img.TabStop = False
        '
        'CConversionFunctionInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelPage4)
        Me.Controls.Add(Me.PanelPage2)
        Me.Controls.Add(Me.PanelPage1)
        Me.Controls.Add(Me.PanelPage5)
        Me.Controls.Add(Me.PanelPage6)
        Me.Controls.Add(Me.PanelPage3)
        Me.Name = "CConversionFunctionInput"
        Me.NoOfSteps = 6
        Me.Size = New System.Drawing.Size(817, 460)
        Me.Controls.SetChildIndex(Me.PanelPage3, 0)
        Me.Controls.SetChildIndex(Me.PanelPage6, 0)
        Me.Controls.SetChildIndex(Me.PanelPage5, 0)
        Me.Controls.SetChildIndex(Me.PanelPage1, 0)
        Me.Controls.SetChildIndex(Me.PanelPage2, 0)
        Me.Controls.SetChildIndex(Me.PanelPage4, 0)
        Me.PanelPage1.ResumeLayout(False)
        Me.PanelPage2.ResumeLayout(False)
        Me.PanelPage3.ResumeLayout(False)
        Me.PanelPage3.PerformLayout()
        CType(Me.warning_picture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBoxPage3_TankForms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPage4.ResumeLayout(False)
        Me.PanelBetweenGridAndChart.ResumeLayout(False)
        Me.PanelPage4ForChart.ResumeLayout(False)
        CType(Me.C1ChartPage4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPage4ForDataGrid.ResumeLayout(False)
        Me.PanelPage4ButtomSpace.ResumeLayout(False)
        Me.PanelPage5.ResumeLayout(False)
        Me.PanelPage6.ResumeLayout(False)
        CType(Me.C1FlexGridPage4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.conversion_table_warning_img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
