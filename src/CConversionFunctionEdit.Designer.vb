<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CConversionFunctionEdit
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CConversionFunctionEdit))
        Me.PanelButtomSpace = New System.Windows.Forms.Panel
        Me.lbl_TimeStampConversion = New System.Windows.Forms.Label
        Me.NumericUpDownConversion = New System.Windows.Forms.NumericUpDown
        Me.Label_Index = New System.Windows.Forms.Label
        Me.ButtonImportCfgDatFile = New System.Windows.Forms.Button
        Me.Label_CommunicationProgress = New System.Windows.Forms.Label
        Me.ButtonDeleteRow = New System.Windows.Forms.Button
        Me.ButtonInsertRow = New System.Windows.Forms.Button
        Me.ButtonWrite = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.ButtonRead = New System.Windows.Forms.Button
        Me.PanelForDataGrid = New System.Windows.Forms.Panel
        Me.C1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelBetweenGridAndChart = New System.Windows.Forms.Panel
        Me.Button_Import = New System.Windows.Forms.Button
        Me.Button_Export = New System.Windows.Forms.Button
        Me.PanelForChart = New System.Windows.Forms.Panel
        Me.C1Chart = New C1.Win.C1Chart.C1Chart
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ButtonRemoveTable = New System.Windows.Forms.Button
        Me.PanelButtomSpace.SuspendLayout()
        CType(Me.NumericUpDownConversion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelForDataGrid.SuspendLayout()
        CType(Me.C1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBetweenGridAndChart.SuspendLayout()
        Me.PanelForChart.SuspendLayout()
        CType(Me.C1Chart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelButtomSpace
        '
        Me.PanelButtomSpace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelButtomSpace.BackColor = System.Drawing.Color.Transparent
        Me.PanelButtomSpace.Controls.Add(Me.ButtonRemoveTable)
        Me.PanelButtomSpace.Controls.Add(Me.lbl_TimeStampConversion)
        Me.PanelButtomSpace.Controls.Add(Me.NumericUpDownConversion)
        Me.PanelButtomSpace.Controls.Add(Me.Label_Index)
        Me.PanelButtomSpace.Controls.Add(Me.ButtonImportCfgDatFile)
        Me.PanelButtomSpace.Controls.Add(Me.Label_CommunicationProgress)
        Me.PanelButtomSpace.Controls.Add(Me.ButtonDeleteRow)
        Me.PanelButtomSpace.Controls.Add(Me.ButtonInsertRow)
        Me.PanelButtomSpace.Controls.Add(Me.ButtonWrite)
        Me.PanelButtomSpace.Controls.Add(Me.ProgressBar1)
        Me.PanelButtomSpace.Controls.Add(Me.ButtonRead)
        Me.PanelButtomSpace.Location = New System.Drawing.Point(0, 359)
        Me.PanelButtomSpace.Name = "PanelButtomSpace"
        Me.PanelButtomSpace.Size = New System.Drawing.Size(990, 101)
        Me.PanelButtomSpace.TabIndex = 2
        '
        'lbl_TimeStampConversion
        '
        Me.lbl_TimeStampConversion.Location = New System.Drawing.Point(767, 13)
        Me.lbl_TimeStampConversion.Name = "lbl_TimeStampConversion"
        Me.lbl_TimeStampConversion.Size = New System.Drawing.Size(210, 23)
        Me.lbl_TimeStampConversion.TabIndex = 14
        Me.lbl_TimeStampConversion.Text = "Label1"
        Me.lbl_TimeStampConversion.Visible = False
        '
        'NumericUpDownConversion
        '
        Me.NumericUpDownConversion.Location = New System.Drawing.Point(691, 13)
        Me.NumericUpDownConversion.Name = "NumericUpDownConversion"
        Me.NumericUpDownConversion.Size = New System.Drawing.Size(42, 20)
        Me.NumericUpDownConversion.TabIndex = 17
        Me.NumericUpDownConversion.Visible = False
        '
        'Label_Index
        '
        Me.Label_Index.Location = New System.Drawing.Point(623, 13)
        Me.Label_Index.Name = "Label_Index"
        Me.Label_Index.Size = New System.Drawing.Size(50, 23)
        Me.Label_Index.TabIndex = 16
        Me.Label_Index.Text = "Label1"
        Me.Label_Index.Visible = False
        '
        'ButtonImportCfgDatFile
        '
        Me.ButtonImportCfgDatFile.Location = New System.Drawing.Point(462, 10)
        Me.ButtonImportCfgDatFile.Name = "ButtonImportCfgDatFile"
        Me.ButtonImportCfgDatFile.Size = New System.Drawing.Size(143, 23)
        Me.ButtonImportCfgDatFile.TabIndex = 15
        Me.ButtonImportCfgDatFile.Text = "Import File"
        Me.ButtonImportCfgDatFile.UseVisualStyleBackColor = True
        '
        'Label_CommunicationProgress
        '
        Me.Label_CommunicationProgress.Location = New System.Drawing.Point(459, 44)
        Me.Label_CommunicationProgress.Name = "Label_CommunicationProgress"
        Me.Label_CommunicationProgress.Size = New System.Drawing.Size(193, 23)
        Me.Label_CommunicationProgress.TabIndex = 14
        Me.Label_CommunicationProgress.Text = "Label1"
        Me.Label_CommunicationProgress.Visible = False
        '
        'ButtonDeleteRow
        '
        Me.ButtonDeleteRow.Location = New System.Drawing.Point(190, 39)
        Me.ButtonDeleteRow.Name = "ButtonDeleteRow"
        Me.ButtonDeleteRow.Size = New System.Drawing.Size(140, 23)
        Me.ButtonDeleteRow.TabIndex = 13
        Me.ButtonDeleteRow.Text = "Delete"
        Me.ButtonDeleteRow.UseVisualStyleBackColor = True
        '
        'ButtonInsertRow
        '
        Me.ButtonInsertRow.Location = New System.Drawing.Point(15, 39)
        Me.ButtonInsertRow.Name = "ButtonInsertRow"
        Me.ButtonInsertRow.Size = New System.Drawing.Size(140, 23)
        Me.ButtonInsertRow.TabIndex = 12
        Me.ButtonInsertRow.Text = "Insert"
        Me.ButtonInsertRow.UseVisualStyleBackColor = True
        '
        'ButtonWrite
        '
        Me.ButtonWrite.Location = New System.Drawing.Point(190, 10)
        Me.ButtonWrite.Name = "ButtonWrite"
        Me.ButtonWrite.Size = New System.Drawing.Size(140, 23)
        Me.ButtonWrite.TabIndex = 11
        Me.ButtonWrite.Text = "Write"
        Me.ButtonWrite.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(462, 68)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(515, 23)
        Me.ProgressBar1.TabIndex = 10
        Me.ProgressBar1.Visible = False
        '
        'ButtonRead
        '
        Me.ButtonRead.Location = New System.Drawing.Point(15, 10)
        Me.ButtonRead.Name = "ButtonRead"
        Me.ButtonRead.Size = New System.Drawing.Size(140, 23)
        Me.ButtonRead.TabIndex = 9
        Me.ButtonRead.Text = "Read"
        Me.ButtonRead.UseVisualStyleBackColor = True
        '
        'PanelForDataGrid
        '
        Me.PanelForDataGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelForDataGrid.Controls.Add(Me.C1FlexGrid)
        Me.PanelForDataGrid.Location = New System.Drawing.Point(15, 21)
        Me.PanelForDataGrid.Name = "PanelForDataGrid"
        Me.PanelForDataGrid.Size = New System.Drawing.Size(315, 332)
        Me.PanelForDataGrid.TabIndex = 1
        '
        'C1FlexGrid
        '
        Me.C1FlexGrid.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.C1FlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.C1FlexGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.C1FlexGrid.ColumnInfo = resources.GetString("C1FlexGrid.ColumnInfo")
        Me.C1FlexGrid.ExtendLastCol = True
        Me.C1FlexGrid.Location = New System.Drawing.Point(0, 0)
        Me.C1FlexGrid.Name = "C1FlexGrid"
        Me.C1FlexGrid.Rows.Count = 51
        Me.C1FlexGrid.Rows.DefaultSize = 17
        Me.C1FlexGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.C1FlexGrid.Size = New System.Drawing.Size(315, 332)
        Me.C1FlexGrid.StyleInfo = resources.GetString("C1FlexGrid.StyleInfo")
        Me.C1FlexGrid.TabIndex = 2
        '
        'PanelBetweenGridAndChart
        '
        Me.PanelBetweenGridAndChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelBetweenGridAndChart.Controls.Add(Me.Button_Import)
        Me.PanelBetweenGridAndChart.Controls.Add(Me.Button_Export)
        Me.PanelBetweenGridAndChart.Location = New System.Drawing.Point(336, 21)
        Me.PanelBetweenGridAndChart.Name = "PanelBetweenGridAndChart"
        Me.PanelBetweenGridAndChart.Size = New System.Drawing.Size(125, 332)
        Me.PanelBetweenGridAndChart.TabIndex = 4
        '
        'Button_Import
        '
        Me.Button_Import.Location = New System.Drawing.Point(4, 143)
        Me.Button_Import.Name = "Button_Import"
        Me.Button_Import.Size = New System.Drawing.Size(116, 23)
        Me.Button_Import.TabIndex = 1
        Me.Button_Import.Text = "Button1"
        Me.Button_Import.UseVisualStyleBackColor = True
        '
        'Button_Export
        '
        Me.Button_Export.Location = New System.Drawing.Point(4, 107)
        Me.Button_Export.Name = "Button_Export"
        Me.Button_Export.Size = New System.Drawing.Size(116, 23)
        Me.Button_Export.TabIndex = 0
        Me.Button_Export.Text = "Button"
        Me.Button_Export.UseVisualStyleBackColor = True
        '
        'PanelForChart
        '
        Me.PanelForChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelForChart.Controls.Add(Me.C1Chart)
        Me.PanelForChart.Location = New System.Drawing.Point(462, 21)
        Me.PanelForChart.Name = "PanelForChart"
        Me.PanelForChart.Size = New System.Drawing.Size(515, 332)
        Me.PanelForChart.TabIndex = 5
        '
        'C1Chart
        '
        Me.C1Chart.BackColor = System.Drawing.Color.White
        Me.C1Chart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1Chart.Location = New System.Drawing.Point(0, 0)
        Me.C1Chart.Name = "C1Chart"
        Me.C1Chart.PropBag = resources.GetString("C1Chart.PropBag")
        Me.C1Chart.Size = New System.Drawing.Size(515, 332)
        Me.C1Chart.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ButtonRemoveTable
        '
        Me.ButtonRemoveTable.Location = New System.Drawing.Point(15, 67)
        Me.ButtonRemoveTable.Name = "ButtonRemoveTable"
        Me.ButtonRemoveTable.Size = New System.Drawing.Size(315, 23)
        Me.ButtonRemoveTable.TabIndex = 18
        Me.ButtonRemoveTable.Text = "Button1"
        Me.ButtonRemoveTable.UseVisualStyleBackColor = True
        '
        'CConversionFunctionEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(700, 0)
        Me.Controls.Add(Me.PanelForChart)
        Me.Controls.Add(Me.PanelBetweenGridAndChart)
        Me.Controls.Add(Me.PanelForDataGrid)
        Me.Controls.Add(Me.PanelButtomSpace)
        Me.Name = "CConversionFunctionEdit"
        Me.Size = New System.Drawing.Size(990, 460)
        Me.PanelButtomSpace.ResumeLayout(False)
        CType(Me.NumericUpDownConversion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelForDataGrid.ResumeLayout(False)
        CType(Me.C1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBetweenGridAndChart.ResumeLayout(False)
        Me.PanelForChart.ResumeLayout(False)
        CType(Me.C1Chart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelButtomSpace As System.Windows.Forms.Panel
    Friend WithEvents PanelForDataGrid As System.Windows.Forms.Panel
    Friend WithEvents C1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents PanelBetweenGridAndChart As System.Windows.Forms.Panel
    Friend WithEvents Button_Export As System.Windows.Forms.Button
    Friend WithEvents PanelForChart As System.Windows.Forms.Panel
    Friend WithEvents C1Chart As C1.Win.C1Chart.C1Chart
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ButtonRead As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ButtonWrite As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteRow As System.Windows.Forms.Button
    Friend WithEvents ButtonInsertRow As System.Windows.Forms.Button
    Friend WithEvents Label_CommunicationProgress As System.Windows.Forms.Label
    Friend WithEvents Button_Import As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ButtonImportCfgDatFile As System.Windows.Forms.Button
    Friend WithEvents NumericUpDownConversion As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Index As System.Windows.Forms.Label
    Friend WithEvents lbl_TimeStampConversion As System.Windows.Forms.Label
    Friend WithEvents ButtonRemoveTable As System.Windows.Forms.Button

End Class
