<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CConversionFunctionInputWet
    Inherits JALDETO.GUI.CWizardCtrl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CConversionFunctionInputWet))
        Me.PanelPage3 = New System.Windows.Forms.Panel()
        Me.ComboBoxPage_3_ConversionUnit = New System.Windows.Forms.ComboBox()
        Me.ComboBoxPage_3_Conversion = New System.Windows.Forms.ComboBox()
        Me.LabelPage_3_ConversionUnit = New System.Windows.Forms.Label()
        Me.LabelPage_3_Conversion = New System.Windows.Forms.Label()
        Me.PanelPage2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButton_EditTable = New System.Windows.Forms.RadioButton()
        Me.RadioButton_NewTable = New System.Windows.Forms.RadioButton()
        Me.LabelPage_2_Info = New System.Windows.Forms.Label()
        Me.PanelPage4 = New System.Windows.Forms.Panel()
        Me.PanelBetweenGridAndChart = New System.Windows.Forms.Panel()
        Me.ButtonPage4_Export = New System.Windows.Forms.Button()
        Me.PanelPage4ForChart = New System.Windows.Forms.Panel()
        Me.C1ChartPage4 = New C1.Win.C1Chart.C1Chart()
        Me.PanelPage4ForDataGrid = New System.Windows.Forms.Panel()
        Me.C1FlexGridPage4 = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.PanelPage4ButtomSpace = New System.Windows.Forms.Panel()
        Me.ProgressBar_Page4 = New System.Windows.Forms.ProgressBar()
        Me.LabelPage4Conversion = New System.Windows.Forms.Label()
        Me.ButtonPage4_AddPoint = New System.Windows.Forms.Button()
        Me.Label_Page4_ConversionUnit = New System.Windows.Forms.Label()
        Me.TextBoxDoubleConversionValue = New TextBoxDouble()
        Me.LabelPage_1_Info = New System.Windows.Forms.Label()
        Me.PanelPage1 = New System.Windows.Forms.Panel()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.PanelPage3.SuspendLayout()
        Me.PanelPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelPage4.SuspendLayout()
        Me.PanelBetweenGridAndChart.SuspendLayout()
        Me.PanelPage4ForChart.SuspendLayout()
        CType(Me.C1ChartPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPage4ForDataGrid.SuspendLayout()
        CType(Me.C1FlexGridPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPage4ButtomSpace.SuspendLayout()
        Me.PanelPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelPage3
        '
        Me.PanelPage3.Controls.Add(Me.ComboBoxPage_3_ConversionUnit)
        Me.PanelPage3.Controls.Add(Me.ComboBoxPage_3_Conversion)
        Me.PanelPage3.Controls.Add(Me.LabelPage_3_ConversionUnit)
        Me.PanelPage3.Controls.Add(Me.LabelPage_3_Conversion)
        Me.PanelPage3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage3.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage3.Name = "PanelPage3"
        Me.PanelPage3.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage3.TabIndex = 10
        Me.PanelPage3.Visible = False
        '
        'ComboBoxPage_3_ConversionUnit
        '
        Me.ComboBoxPage_3_ConversionUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage_3_ConversionUnit.FormattingEnabled = True
        Me.ComboBoxPage_3_ConversionUnit.Location = New System.Drawing.Point(329, 142)
        Me.ComboBoxPage_3_ConversionUnit.Name = "ComboBoxPage_3_ConversionUnit"
        Me.ComboBoxPage_3_ConversionUnit.Size = New System.Drawing.Size(121, 21)
        Me.ComboBoxPage_3_ConversionUnit.TabIndex = 11
        '
        'ComboBoxPage_3_Conversion
        '
        Me.ComboBoxPage_3_Conversion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPage_3_Conversion.FormattingEnabled = True
        Me.ComboBoxPage_3_Conversion.Location = New System.Drawing.Point(329, 113)
        Me.ComboBoxPage_3_Conversion.Name = "ComboBoxPage_3_Conversion"
        Me.ComboBoxPage_3_Conversion.Size = New System.Drawing.Size(121, 21)
        Me.ComboBoxPage_3_Conversion.TabIndex = 10
        '
        'LabelPage_3_ConversionUnit
        '
        Me.LabelPage_3_ConversionUnit.Location = New System.Drawing.Point(44, 145)
        Me.LabelPage_3_ConversionUnit.Name = "LabelPage_3_ConversionUnit"
        Me.LabelPage_3_ConversionUnit.Size = New System.Drawing.Size(279, 13)
        Me.LabelPage_3_ConversionUnit.TabIndex = 8
        Me.LabelPage_3_ConversionUnit.Text = "Label1"
        '
        'LabelPage_3_Conversion
        '
        Me.LabelPage_3_Conversion.Location = New System.Drawing.Point(44, 116)
        Me.LabelPage_3_Conversion.Name = "LabelPage_3_Conversion"
        Me.LabelPage_3_Conversion.Size = New System.Drawing.Size(279, 13)
        Me.LabelPage_3_Conversion.TabIndex = 7
        Me.LabelPage_3_Conversion.Text = "Label1"
        '
        'PanelPage2
        '
        Me.PanelPage2.Controls.Add(Me.Panel1)
        Me.PanelPage2.Controls.Add(Me.LabelPage_2_Info)
        Me.PanelPage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage2.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage2.Name = "PanelPage2"
        Me.PanelPage2.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage2.TabIndex = 13
        Me.PanelPage2.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButton_EditTable)
        Me.Panel1.Controls.Add(Me.RadioButton_NewTable)
        Me.Panel1.Location = New System.Drawing.Point(28, 69)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(762, 94)
        Me.Panel1.TabIndex = 2
        '
        'RadioButton_EditTable
        '
        Me.RadioButton_EditTable.Location = New System.Drawing.Point(18, 34)
        Me.RadioButton_EditTable.Name = "RadioButton_EditTable"
        Me.RadioButton_EditTable.Size = New System.Drawing.Size(710, 37)
        Me.RadioButton_EditTable.TabIndex = 2
        Me.RadioButton_EditTable.TabStop = True
        Me.RadioButton_EditTable.Text = "RadioButton2"
        Me.RadioButton_EditTable.UseVisualStyleBackColor = True
        '
        'RadioButton_NewTable
        '
        Me.RadioButton_NewTable.Location = New System.Drawing.Point(18, 7)
        Me.RadioButton_NewTable.Name = "RadioButton_NewTable"
        Me.RadioButton_NewTable.Size = New System.Drawing.Size(710, 31)
        Me.RadioButton_NewTable.TabIndex = 1
        Me.RadioButton_NewTable.TabStop = True
        Me.RadioButton_NewTable.Text = "RadioButton1"
        Me.RadioButton_NewTable.UseVisualStyleBackColor = True
        '
        'LabelPage_2_Info
        '
        Me.LabelPage_2_Info.Location = New System.Drawing.Point(25, 20)
        Me.LabelPage_2_Info.Name = "LabelPage_2_Info"
        Me.LabelPage_2_Info.Size = New System.Drawing.Size(581, 62)
        Me.LabelPage_2_Info.TabIndex = 0
        Me.LabelPage_2_Info.Text = "Label1"
        '
        'PanelPage4
        '
        Me.PanelPage4.Controls.Add(Me.PanelBetweenGridAndChart)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ForChart)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ForDataGrid)
        Me.PanelPage4.Controls.Add(Me.PanelPage4ButtomSpace)
        Me.PanelPage4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage4.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage4.Name = "PanelPage4"
        Me.PanelPage4.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage4.TabIndex = 14
        Me.PanelPage4.Visible = False
        '
        'PanelBetweenGridAndChart
        '
        Me.PanelBetweenGridAndChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelBetweenGridAndChart.Controls.Add(Me.ButtonPage4_Export)
        Me.PanelBetweenGridAndChart.Location = New System.Drawing.Point(346, 9)
        Me.PanelBetweenGridAndChart.Name = "PanelBetweenGridAndChart"
        Me.PanelBetweenGridAndChart.Size = New System.Drawing.Size(125, 268)
        Me.PanelBetweenGridAndChart.TabIndex = 7
        '
        'ButtonPage4_Export
        '
        Me.ButtonPage4_Export.Location = New System.Drawing.Point(4, 107)
        Me.ButtonPage4_Export.Name = "ButtonPage4_Export"
        Me.ButtonPage4_Export.Size = New System.Drawing.Size(116, 23)
        Me.ButtonPage4_Export.TabIndex = 0
        Me.ButtonPage4_Export.Text = "Button_Export"
        Me.ButtonPage4_Export.UseVisualStyleBackColor = True
        '
        'PanelPage4ForChart
        '
        Me.PanelPage4ForChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ForChart.Controls.Add(Me.C1ChartPage4)
        Me.PanelPage4ForChart.Location = New System.Drawing.Point(472, 6)
        Me.PanelPage4ForChart.Name = "PanelPage4ForChart"
        Me.PanelPage4ForChart.Size = New System.Drawing.Size(345, 271)
        Me.PanelPage4ForChart.TabIndex = 6
        '
        'C1ChartPage4
        '
        Me.C1ChartPage4.BackColor = System.Drawing.Color.White
        Me.C1ChartPage4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1ChartPage4.Location = New System.Drawing.Point(0, 0)
        Me.C1ChartPage4.Name = "C1ChartPage4"
        Me.C1ChartPage4.PropBag = resources.GetString("C1ChartPage4.PropBag")
        Me.C1ChartPage4.Size = New System.Drawing.Size(345, 271)
        Me.C1ChartPage4.TabIndex = 0
        '
        'PanelPage4ForDataGrid
        '
        Me.PanelPage4ForDataGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ForDataGrid.Controls.Add(Me.C1FlexGridPage4)
        Me.PanelPage4ForDataGrid.Location = New System.Drawing.Point(25, 0)
        Me.PanelPage4ForDataGrid.Name = "PanelPage4ForDataGrid"
        Me.PanelPage4ForDataGrid.Size = New System.Drawing.Size(315, 277)
        Me.PanelPage4ForDataGrid.TabIndex = 4
        '
        'C1FlexGridPage4
        '
        Me.C1FlexGridPage4.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.C1FlexGridPage4.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexGridPage4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.C1FlexGridPage4.ColumnInfo = resources.GetString("C1FlexGridPage4.ColumnInfo")
        Me.C1FlexGridPage4.ExtendLastCol = True
        Me.C1FlexGridPage4.Location = New System.Drawing.Point(0, 3)
        Me.C1FlexGridPage4.Name = "C1FlexGridPage4"
        Me.C1FlexGridPage4.Rows.Count = 51
        Me.C1FlexGridPage4.Rows.DefaultSize = 17
        Me.C1FlexGridPage4.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.C1FlexGridPage4.Size = New System.Drawing.Size(315, 274)
        Me.C1FlexGridPage4.StyleInfo = resources.GetString("C1FlexGridPage4.StyleInfo")
        Me.C1FlexGridPage4.TabIndex = 2
        '
        'PanelPage4ButtomSpace
        '
        Me.PanelPage4ButtomSpace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelPage4ButtomSpace.BackColor = System.Drawing.Color.Transparent
        Me.PanelPage4ButtomSpace.Controls.Add(Me.ProgressBar_Page4)
        Me.PanelPage4ButtomSpace.Controls.Add(Me.LabelPage4Conversion)
        Me.PanelPage4ButtomSpace.Controls.Add(Me.ButtonPage4_AddPoint)
        Me.PanelPage4ButtomSpace.Controls.Add(Me.Label_Page4_ConversionUnit)
        Me.PanelPage4ButtomSpace.Controls.Add(Me.TextBoxDoubleConversionValue)
        Me.PanelPage4ButtomSpace.Location = New System.Drawing.Point(0, 283)
        Me.PanelPage4ButtomSpace.Name = "PanelPage4ButtomSpace"
        Me.PanelPage4ButtomSpace.Size = New System.Drawing.Size(817, 92)
        Me.PanelPage4ButtomSpace.TabIndex = 5
        '
        'ProgressBar_Page4
        '
        Me.ProgressBar_Page4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar_Page4.Location = New System.Drawing.Point(427, 52)
        Me.ProgressBar_Page4.Name = "ProgressBar_Page4"
        Me.ProgressBar_Page4.Size = New System.Drawing.Size(390, 23)
        Me.ProgressBar_Page4.TabIndex = 5
        '
        'LabelPage4Conversion
        '
        Me.LabelPage4Conversion.Location = New System.Drawing.Point(22, 16)
        Me.LabelPage4Conversion.Name = "LabelPage4Conversion"
        Me.LabelPage4Conversion.Size = New System.Drawing.Size(129, 19)
        Me.LabelPage4Conversion.TabIndex = 4
        Me.LabelPage4Conversion.Text = "Conversion"
        '
        'ButtonPage4_AddPoint
        '
        Me.ButtonPage4_AddPoint.Location = New System.Drawing.Point(18, 52)
        Me.ButtonPage4_AddPoint.Name = "ButtonPage4_AddPoint"
        Me.ButtonPage4_AddPoint.Size = New System.Drawing.Size(322, 23)
        Me.ButtonPage4_AddPoint.TabIndex = 3
        Me.ButtonPage4_AddPoint.Text = "Add additional Point"
        Me.ButtonPage4_AddPoint.UseVisualStyleBackColor = True
        '
        'Label_Page4_ConversionUnit
        '
        Me.Label_Page4_ConversionUnit.Location = New System.Drawing.Point(287, 17)
        Me.Label_Page4_ConversionUnit.Name = "Label_Page4_ConversionUnit"
        Me.Label_Page4_ConversionUnit.Size = New System.Drawing.Size(55, 23)
        Me.Label_Page4_ConversionUnit.TabIndex = 2
        Me.Label_Page4_ConversionUnit.Text = "Unit"
        '
        'TextBoxDoubleConversionValue
        '
        Me.TextBoxDoubleConversionValue.Location = New System.Drawing.Point(157, 14)
        Me.TextBoxDoubleConversionValue.Name = "TextBoxDoubleConversionValue"
        Me.TextBoxDoubleConversionValue.Size = New System.Drawing.Size(124, 20)
        Me.TextBoxDoubleConversionValue.TabIndex = 1
        Me.TextBoxDoubleConversionValue.Text = "0,0"
        '
        'LabelPage_1_Info
        '
        Me.LabelPage_1_Info.Location = New System.Drawing.Point(22, 20)
        Me.LabelPage_1_Info.Name = "LabelPage_1_Info"
        Me.LabelPage_1_Info.Size = New System.Drawing.Size(460, 213)
        Me.LabelPage_1_Info.TabIndex = 1
        Me.LabelPage_1_Info.Text = "Label1"
        '
        'PanelPage1
        '
        Me.PanelPage1.Controls.Add(Me.LabelPage_1_Info)
        Me.PanelPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPage1.Location = New System.Drawing.Point(0, 35)
        Me.PanelPage1.Name = "PanelPage1"
        Me.PanelPage1.Size = New System.Drawing.Size(817, 375)
        Me.PanelPage1.TabIndex = 12
        '
        'CConversionFunctionInputWet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScrollMinSize = New System.Drawing.Size(700, 0)
        Me.Controls.Add(Me.PanelPage4)
        Me.Controls.Add(Me.PanelPage2)
        Me.Controls.Add(Me.PanelPage3)
        Me.Controls.Add(Me.PanelPage1)
        Me.Name = "CConversionFunctionInputWet"
        Me.NoOfSteps = 4
        Me.Size = New System.Drawing.Size(817, 460)
        Me.Controls.SetChildIndex(Me.PanelPage1, 0)
        Me.Controls.SetChildIndex(Me.PanelPage3, 0)
        Me.Controls.SetChildIndex(Me.PanelPage2, 0)
        Me.Controls.SetChildIndex(Me.PanelPage4, 0)
        Me.PanelPage3.ResumeLayout(False)
        Me.PanelPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PanelPage4.ResumeLayout(False)
        Me.PanelBetweenGridAndChart.ResumeLayout(False)
        Me.PanelPage4ForChart.ResumeLayout(False)
        CType(Me.C1ChartPage4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPage4ForDataGrid.ResumeLayout(False)
        CType(Me.C1FlexGridPage4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPage4ButtomSpace.ResumeLayout(False)
        Me.PanelPage4ButtomSpace.PerformLayout()
        Me.PanelPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelPage3 As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxPage_3_ConversionUnit As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxPage_3_Conversion As System.Windows.Forms.ComboBox
    Friend WithEvents LabelPage_3_ConversionUnit As System.Windows.Forms.Label
    Friend WithEvents LabelPage_3_Conversion As System.Windows.Forms.Label
    Friend WithEvents PanelPage2 As System.Windows.Forms.Panel
    Friend WithEvents PanelPage4 As System.Windows.Forms.Panel
    Friend WithEvents PanelBetweenGridAndChart As System.Windows.Forms.Panel
    Friend WithEvents ButtonPage4_Export As System.Windows.Forms.Button
    Friend WithEvents PanelPage4ForChart As System.Windows.Forms.Panel
    Friend WithEvents C1ChartPage4 As C1.Win.C1Chart.C1Chart
    Friend WithEvents PanelPage4ForDataGrid As System.Windows.Forms.Panel
    Friend WithEvents C1FlexGridPage4 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelPage4ButtomSpace As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RadioButton_EditTable As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_NewTable As System.Windows.Forms.RadioButton
    Friend WithEvents LabelPage_2_Info As System.Windows.Forms.Label
    Friend WithEvents LabelPage_1_Info As System.Windows.Forms.Label
    Friend WithEvents PanelPage1 As System.Windows.Forms.Panel
    Friend WithEvents Label_Page4_ConversionUnit As System.Windows.Forms.Label
    Friend WithEvents TextBoxDoubleConversionValue As TextBoxDouble
    Friend WithEvents LabelPage4Conversion As System.Windows.Forms.Label
    Friend WithEvents ButtonPage4_AddPoint As System.Windows.Forms.Button
    Friend WithEvents ProgressBar_Page4 As System.Windows.Forms.ProgressBar
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

End Class
