<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CImportExport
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
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.pnl_Step1 = New System.Windows.Forms.Panel
        Me.lbl_ImportInfo = New System.Windows.Forms.Label
        Me.lbl_ExportInfo = New System.Windows.Forms.Label
        Me.rgb_Export = New System.Windows.Forms.RadioButton
        Me.rgb_Import = New System.Windows.Forms.RadioButton
        Me.lbl_StartText = New System.Windows.Forms.Label
        Me.pnl_Step2_CommunicationProgress = New System.Windows.Forms.Panel
        Me.lbl_MethodFinishedExport = New System.Windows.Forms.Label
        Me.lbl_MethodFinishedImport = New System.Windows.Forms.Label
        Me.Label_Empty_Spectrum_Progress = New System.Windows.Forms.Label
        Me.lbl_ConversionTableProgress = New System.Windows.Forms.Label
        Me.PB_EmptySpectrum = New System.Windows.Forms.ProgressBar
        Me.PB_ConversionTable = New System.Windows.Forms.ProgressBar
        Me.pnl_Step3_Export = New System.Windows.Forms.Panel
        Me.lbl_PressFinishExport = New System.Windows.Forms.Label
        Me.tbx_EnterCommentExport = New System.Windows.Forms.TextBox
        Me.lbl_EnterCommentExport = New System.Windows.Forms.Label
        Me.tbx_FileCommentExport = New System.Windows.Forms.TextBox
        Me.lbl_FileCommentExport = New System.Windows.Forms.Label
        Me.tbx_DeviceDescriptionExport = New System.Windows.Forms.TextBox
        Me.lbl_DeviceDescriptionExport = New System.Windows.Forms.Label
        Me.lbl_FileIdentificationExport = New System.Windows.Forms.Label
        Me.tbx_FileIdentificationExport = New System.Windows.Forms.TextBox
        Me.lbl_Step2ExportDescription = New System.Windows.Forms.Label
        Me.pnl_Step3_Import = New System.Windows.Forms.Panel
        Me.lbl_PressFinishImport = New System.Windows.Forms.Label
        Me.tbx_CommentBlockImport = New System.Windows.Forms.TextBox
        Me.lbl_CommentBlockImport = New System.Windows.Forms.Label
        Me.tbx_FileCommentImport = New System.Windows.Forms.TextBox
        Me.lbl_FileCommentImport = New System.Windows.Forms.Label
        Me.tbx_DeviceDescriptionImport = New System.Windows.Forms.TextBox
        Me.lbl_DeviceDescriptionImport = New System.Windows.Forms.Label
        Me.lbl_CheckHeaderImport = New System.Windows.Forms.Label
        Me.pnl_Step2_Import = New System.Windows.Forms.Panel
        Me.lbl_TimeStampEmptySpectrum = New System.Windows.Forms.Label
        Me.lbl_TimeStamp_Conversion = New System.Windows.Forms.Label
        Me.lbl_TimeStampConfiguration = New System.Windows.Forms.Label
        Me.NumericUpDownEmptySpectrum = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownConversion = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDownConfiguration = New System.Windows.Forms.NumericUpDown
        Me.lbl_SelectIndexEmptySpectrum = New System.Windows.Forms.Label
        Me.lbl_SelectIndexConversion = New System.Windows.Forms.Label
        Me.lbl_SelectIndexConfiguration = New System.Windows.Forms.Label
        Me.cbx_Empty_Spectrum = New System.Windows.Forms.CheckBox
        Me.cbx_Conversion_Table = New System.Windows.Forms.CheckBox
        Me.lbl_PressNextImport = New System.Windows.Forms.Label
        Me.cbx_ConfigurationDataImport = New System.Windows.Forms.CheckBox
        Me.lbl_SelectDataGroupImport = New System.Windows.Forms.Label
        Me.pnl_Step1.SuspendLayout()
        Me.pnl_Step2_CommunicationProgress.SuspendLayout()
        Me.pnl_Step3_Export.SuspendLayout()
        Me.pnl_Step3_Import.SuspendLayout()
        Me.pnl_Step2_Import.SuspendLayout()
        CType(Me.NumericUpDownEmptySpectrum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownConversion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownConfiguration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        '
        'pnl_Step1
        '
        Me.pnl_Step1.Controls.Add(Me.lbl_ImportInfo)
        Me.pnl_Step1.Controls.Add(Me.lbl_ExportInfo)
        Me.pnl_Step1.Controls.Add(Me.rgb_Export)
        Me.pnl_Step1.Controls.Add(Me.rgb_Import)
        Me.pnl_Step1.Controls.Add(Me.lbl_StartText)
        Me.pnl_Step1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Step1.Location = New System.Drawing.Point(0, 0)
        Me.pnl_Step1.Name = "pnl_Step1"
        Me.pnl_Step1.Size = New System.Drawing.Size(804, 625)
        Me.pnl_Step1.TabIndex = 4
        '
        'lbl_ImportInfo
        '
        Me.lbl_ImportInfo.Location = New System.Drawing.Point(46, 92)
        Me.lbl_ImportInfo.Name = "lbl_ImportInfo"
        Me.lbl_ImportInfo.Size = New System.Drawing.Size(548, 45)
        Me.lbl_ImportInfo.TabIndex = 4
        Me.lbl_ImportInfo.Text = "lbl_ImportInfo "
        '
        'lbl_ExportInfo
        '
        Me.lbl_ExportInfo.Location = New System.Drawing.Point(47, 182)
        Me.lbl_ExportInfo.Name = "lbl_ExportInfo"
        Me.lbl_ExportInfo.Size = New System.Drawing.Size(540, 45)
        Me.lbl_ExportInfo.TabIndex = 3
        Me.lbl_ExportInfo.Text = "lbl_ExportInfo"
        '
        'rgb_Export
        '
        Me.rgb_Export.Location = New System.Drawing.Point(30, 160)
        Me.rgb_Export.Name = "rgb_Export"
        Me.rgb_Export.Size = New System.Drawing.Size(540, 17)
        Me.rgb_Export.TabIndex = 2
        Me.rgb_Export.TabStop = True
        Me.rgb_Export.Text = "rgb_Export"
        Me.rgb_Export.UseVisualStyleBackColor = True
        '
        'rgb_Import
        '
        Me.rgb_Import.Checked = True
        Me.rgb_Import.Location = New System.Drawing.Point(30, 70)
        Me.rgb_Import.Name = "rgb_Import"
        Me.rgb_Import.Size = New System.Drawing.Size(564, 17)
        Me.rgb_Import.TabIndex = 1
        Me.rgb_Import.TabStop = True
        Me.rgb_Import.Text = "rgb_Import"
        Me.rgb_Import.UseVisualStyleBackColor = True
        '
        'lbl_StartText
        '
        Me.lbl_StartText.Location = New System.Drawing.Point(30, 20)
        Me.lbl_StartText.Name = "lbl_StartText"
        Me.lbl_StartText.Size = New System.Drawing.Size(540, 50)
        Me.lbl_StartText.TabIndex = 0
        Me.lbl_StartText.Text = "lbl_StartText"
        '
        'pnl_Step2_CommunicationProgress
        '
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.lbl_MethodFinishedExport)
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.lbl_MethodFinishedImport)
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.Label_Empty_Spectrum_Progress)
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.lbl_ConversionTableProgress)
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.PB_EmptySpectrum)
        Me.pnl_Step2_CommunicationProgress.Controls.Add(Me.PB_ConversionTable)
        Me.pnl_Step2_CommunicationProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Step2_CommunicationProgress.Location = New System.Drawing.Point(0, 35)
        Me.pnl_Step2_CommunicationProgress.Name = "pnl_Step2_CommunicationProgress"
        Me.pnl_Step2_CommunicationProgress.Size = New System.Drawing.Size(804, 540)
        Me.pnl_Step2_CommunicationProgress.TabIndex = 5
        Me.pnl_Step2_CommunicationProgress.Visible = False
        '
        'lbl_MethodFinishedExport
        '
        Me.lbl_MethodFinishedExport.Location = New System.Drawing.Point(51, 205)
        Me.lbl_MethodFinishedExport.Name = "lbl_MethodFinishedExport"
        Me.lbl_MethodFinishedExport.Size = New System.Drawing.Size(610, 23)
        Me.lbl_MethodFinishedExport.TabIndex = 6
        Me.lbl_MethodFinishedExport.Text = "Export finished"
        '
        'lbl_MethodFinishedImport
        '
        Me.lbl_MethodFinishedImport.Location = New System.Drawing.Point(51, 197)
        Me.lbl_MethodFinishedImport.Name = "lbl_MethodFinishedImport"
        Me.lbl_MethodFinishedImport.Size = New System.Drawing.Size(627, 26)
        Me.lbl_MethodFinishedImport.TabIndex = 5
        Me.lbl_MethodFinishedImport.Text = "Import finished"
        '
        'Label_Empty_Spectrum_Progress
        '
        Me.Label_Empty_Spectrum_Progress.Location = New System.Drawing.Point(52, 110)
        Me.Label_Empty_Spectrum_Progress.Name = "Label_Empty_Spectrum_Progress"
        Me.Label_Empty_Spectrum_Progress.Size = New System.Drawing.Size(466, 23)
        Me.Label_Empty_Spectrum_Progress.TabIndex = 3
        Me.Label_Empty_Spectrum_Progress.Text = "Label2"
        '
        'lbl_ConversionTableProgress
        '
        Me.lbl_ConversionTableProgress.Location = New System.Drawing.Point(51, 35)
        Me.lbl_ConversionTableProgress.Name = "lbl_ConversionTableProgress"
        Me.lbl_ConversionTableProgress.Size = New System.Drawing.Size(466, 27)
        Me.lbl_ConversionTableProgress.TabIndex = 2
        Me.lbl_ConversionTableProgress.Text = "Label1"
        '
        'PB_EmptySpectrum
        '
        Me.PB_EmptySpectrum.Location = New System.Drawing.Point(54, 136)
        Me.PB_EmptySpectrum.Name = "PB_EmptySpectrum"
        Me.PB_EmptySpectrum.Size = New System.Drawing.Size(464, 23)
        Me.PB_EmptySpectrum.TabIndex = 1
        '
        'PB_ConversionTable
        '
        Me.PB_ConversionTable.Location = New System.Drawing.Point(54, 62)
        Me.PB_ConversionTable.Name = "PB_ConversionTable"
        Me.PB_ConversionTable.Size = New System.Drawing.Size(464, 23)
        Me.PB_ConversionTable.TabIndex = 0
        '
        'pnl_Step3_Export
        '
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_PressFinishExport)
        Me.pnl_Step3_Export.Controls.Add(Me.tbx_EnterCommentExport)
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_EnterCommentExport)
        Me.pnl_Step3_Export.Controls.Add(Me.tbx_FileCommentExport)
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_FileCommentExport)
        Me.pnl_Step3_Export.Controls.Add(Me.tbx_DeviceDescriptionExport)
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_DeviceDescriptionExport)
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_FileIdentificationExport)
        Me.pnl_Step3_Export.Controls.Add(Me.tbx_FileIdentificationExport)
        Me.pnl_Step3_Export.Controls.Add(Me.lbl_Step2ExportDescription)
        Me.pnl_Step3_Export.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Step3_Export.Location = New System.Drawing.Point(0, 35)
        Me.pnl_Step3_Export.Name = "pnl_Step3_Export"
        Me.pnl_Step3_Export.Size = New System.Drawing.Size(804, 540)
        Me.pnl_Step3_Export.TabIndex = 5
        '
        'lbl_PressFinishExport
        '
        Me.lbl_PressFinishExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_PressFinishExport.Location = New System.Drawing.Point(30, 425)
        Me.lbl_PressFinishExport.Name = "lbl_PressFinishExport"
        Me.lbl_PressFinishExport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_PressFinishExport.TabIndex = 9
        Me.lbl_PressFinishExport.Text = "lbl_PressFinishExport"
        '
        'tbx_EnterCommentExport
        '
        Me.tbx_EnterCommentExport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbx_EnterCommentExport.Location = New System.Drawing.Point(30, 200)
        Me.tbx_EnterCommentExport.Multiline = True
        Me.tbx_EnterCommentExport.Name = "tbx_EnterCommentExport"
        Me.tbx_EnterCommentExport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbx_EnterCommentExport.Size = New System.Drawing.Size(744, 218)
        Me.tbx_EnterCommentExport.TabIndex = 8
        '
        'lbl_EnterCommentExport
        '
        Me.lbl_EnterCommentExport.Location = New System.Drawing.Point(30, 180)
        Me.lbl_EnterCommentExport.Name = "lbl_EnterCommentExport"
        Me.lbl_EnterCommentExport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_EnterCommentExport.TabIndex = 7
        Me.lbl_EnterCommentExport.Text = "lbl_EnterCommentExport"
        '
        'tbx_FileCommentExport
        '
        Me.tbx_FileCommentExport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbx_FileCommentExport.Location = New System.Drawing.Point(30, 155)
        Me.tbx_FileCommentExport.MaxLength = 32
        Me.tbx_FileCommentExport.Name = "tbx_FileCommentExport"
        Me.tbx_FileCommentExport.Size = New System.Drawing.Size(744, 20)
        Me.tbx_FileCommentExport.TabIndex = 6
        '
        'lbl_FileCommentExport
        '
        Me.lbl_FileCommentExport.Location = New System.Drawing.Point(30, 135)
        Me.lbl_FileCommentExport.Name = "lbl_FileCommentExport"
        Me.lbl_FileCommentExport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_FileCommentExport.TabIndex = 5
        Me.lbl_FileCommentExport.Text = "lbl_FileCommentExport"
        '
        'tbx_DeviceDescriptionExport
        '
        Me.tbx_DeviceDescriptionExport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbx_DeviceDescriptionExport.Enabled = False
        Me.tbx_DeviceDescriptionExport.Location = New System.Drawing.Point(30, 110)
        Me.tbx_DeviceDescriptionExport.Name = "tbx_DeviceDescriptionExport"
        Me.tbx_DeviceDescriptionExport.Size = New System.Drawing.Size(744, 20)
        Me.tbx_DeviceDescriptionExport.TabIndex = 4
        '
        'lbl_DeviceDescriptionExport
        '
        Me.lbl_DeviceDescriptionExport.Location = New System.Drawing.Point(30, 90)
        Me.lbl_DeviceDescriptionExport.Name = "lbl_DeviceDescriptionExport"
        Me.lbl_DeviceDescriptionExport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_DeviceDescriptionExport.TabIndex = 3
        Me.lbl_DeviceDescriptionExport.Text = "lbl_DeviceDescriptionExport"
        '
        'lbl_FileIdentificationExport
        '
        Me.lbl_FileIdentificationExport.Location = New System.Drawing.Point(30, 45)
        Me.lbl_FileIdentificationExport.Name = "lbl_FileIdentificationExport"
        Me.lbl_FileIdentificationExport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_FileIdentificationExport.TabIndex = 2
        Me.lbl_FileIdentificationExport.Text = "lbl_FileIdentificationExport"
        '
        'tbx_FileIdentificationExport
        '
        Me.tbx_FileIdentificationExport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbx_FileIdentificationExport.Enabled = False
        Me.tbx_FileIdentificationExport.Location = New System.Drawing.Point(30, 65)
        Me.tbx_FileIdentificationExport.Name = "tbx_FileIdentificationExport"
        Me.tbx_FileIdentificationExport.Size = New System.Drawing.Size(744, 20)
        Me.tbx_FileIdentificationExport.TabIndex = 1
        '
        'lbl_Step2ExportDescription
        '
        Me.lbl_Step2ExportDescription.Location = New System.Drawing.Point(30, 20)
        Me.lbl_Step2ExportDescription.Name = "lbl_Step2ExportDescription"
        Me.lbl_Step2ExportDescription.Size = New System.Drawing.Size(540, 17)
        Me.lbl_Step2ExportDescription.TabIndex = 0
        Me.lbl_Step2ExportDescription.Text = "lbl_Step2ExportDescription"
        '
        'pnl_Step3_Import
        '
        Me.pnl_Step3_Import.Controls.Add(Me.lbl_PressFinishImport)
        Me.pnl_Step3_Import.Controls.Add(Me.tbx_CommentBlockImport)
        Me.pnl_Step3_Import.Controls.Add(Me.lbl_CommentBlockImport)
        Me.pnl_Step3_Import.Controls.Add(Me.tbx_FileCommentImport)
        Me.pnl_Step3_Import.Controls.Add(Me.lbl_FileCommentImport)
        Me.pnl_Step3_Import.Controls.Add(Me.tbx_DeviceDescriptionImport)
        Me.pnl_Step3_Import.Controls.Add(Me.lbl_DeviceDescriptionImport)
        Me.pnl_Step3_Import.Controls.Add(Me.lbl_CheckHeaderImport)
        Me.pnl_Step3_Import.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Step3_Import.Location = New System.Drawing.Point(0, 35)
        Me.pnl_Step3_Import.Name = "pnl_Step3_Import"
        Me.pnl_Step3_Import.Size = New System.Drawing.Size(804, 540)
        Me.pnl_Step3_Import.TabIndex = 7
        '
        'lbl_PressFinishImport
        '
        Me.lbl_PressFinishImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_PressFinishImport.Location = New System.Drawing.Point(30, 425)
        Me.lbl_PressFinishImport.Name = "lbl_PressFinishImport"
        Me.lbl_PressFinishImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_PressFinishImport.TabIndex = 10
        Me.lbl_PressFinishImport.Text = "lbl_PressFinishImport"
        '
        'tbx_CommentBlockImport
        '
        Me.tbx_CommentBlockImport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbx_CommentBlockImport.Enabled = False
        Me.tbx_CommentBlockImport.Location = New System.Drawing.Point(30, 155)
        Me.tbx_CommentBlockImport.Multiline = True
        Me.tbx_CommentBlockImport.Name = "tbx_CommentBlockImport"
        Me.tbx_CommentBlockImport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbx_CommentBlockImport.Size = New System.Drawing.Size(744, 218)
        Me.tbx_CommentBlockImport.TabIndex = 9
        '
        'lbl_CommentBlockImport
        '
        Me.lbl_CommentBlockImport.Location = New System.Drawing.Point(30, 135)
        Me.lbl_CommentBlockImport.Name = "lbl_CommentBlockImport"
        Me.lbl_CommentBlockImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_CommentBlockImport.TabIndex = 8
        Me.lbl_CommentBlockImport.Text = "lbl_CommentBlockImport"
        '
        'tbx_FileCommentImport
        '
        Me.tbx_FileCommentImport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbx_FileCommentImport.Enabled = False
        Me.tbx_FileCommentImport.Location = New System.Drawing.Point(30, 110)
        Me.tbx_FileCommentImport.Name = "tbx_FileCommentImport"
        Me.tbx_FileCommentImport.Size = New System.Drawing.Size(744, 20)
        Me.tbx_FileCommentImport.TabIndex = 4
        '
        'lbl_FileCommentImport
        '
        Me.lbl_FileCommentImport.Location = New System.Drawing.Point(30, 90)
        Me.lbl_FileCommentImport.Name = "lbl_FileCommentImport"
        Me.lbl_FileCommentImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_FileCommentImport.TabIndex = 3
        Me.lbl_FileCommentImport.Text = "lbl_FileCommentImport"
        '
        'tbx_DeviceDescriptionImport
        '
        Me.tbx_DeviceDescriptionImport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbx_DeviceDescriptionImport.Enabled = False
        Me.tbx_DeviceDescriptionImport.Location = New System.Drawing.Point(30, 65)
        Me.tbx_DeviceDescriptionImport.Name = "tbx_DeviceDescriptionImport"
        Me.tbx_DeviceDescriptionImport.Size = New System.Drawing.Size(744, 20)
        Me.tbx_DeviceDescriptionImport.TabIndex = 2
        '
        'lbl_DeviceDescriptionImport
        '
        Me.lbl_DeviceDescriptionImport.Location = New System.Drawing.Point(30, 45)
        Me.lbl_DeviceDescriptionImport.Name = "lbl_DeviceDescriptionImport"
        Me.lbl_DeviceDescriptionImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_DeviceDescriptionImport.TabIndex = 1
        Me.lbl_DeviceDescriptionImport.Text = "lbl_DeviceDescriptionImport"
        '
        'lbl_CheckHeaderImport
        '
        Me.lbl_CheckHeaderImport.Location = New System.Drawing.Point(30, 20)
        Me.lbl_CheckHeaderImport.Name = "lbl_CheckHeaderImport"
        Me.lbl_CheckHeaderImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_CheckHeaderImport.TabIndex = 0
        Me.lbl_CheckHeaderImport.Text = "lbl_CheckHeaderImport"
        '
        'pnl_Step2_Import
        '
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_TimeStampEmptySpectrum)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_TimeStamp_Conversion)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_TimeStampConfiguration)
        Me.pnl_Step2_Import.Controls.Add(Me.NumericUpDownEmptySpectrum)
        Me.pnl_Step2_Import.Controls.Add(Me.NumericUpDownConversion)
        Me.pnl_Step2_Import.Controls.Add(Me.NumericUpDownConfiguration)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_SelectIndexEmptySpectrum)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_SelectIndexConversion)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_SelectIndexConfiguration)
        Me.pnl_Step2_Import.Controls.Add(Me.cbx_Empty_Spectrum)
        Me.pnl_Step2_Import.Controls.Add(Me.cbx_Conversion_Table)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_PressNextImport)
        Me.pnl_Step2_Import.Controls.Add(Me.cbx_ConfigurationDataImport)
        Me.pnl_Step2_Import.Controls.Add(Me.lbl_SelectDataGroupImport)
        Me.pnl_Step2_Import.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_Step2_Import.Location = New System.Drawing.Point(0, 35)
        Me.pnl_Step2_Import.Name = "pnl_Step2_Import"
        Me.pnl_Step2_Import.Size = New System.Drawing.Size(804, 540)
        Me.pnl_Step2_Import.TabIndex = 8
        '
        'lbl_TimeStampEmptySpectrum
        '
        Me.lbl_TimeStampEmptySpectrum.Location = New System.Drawing.Point(545, 88)
        Me.lbl_TimeStampEmptySpectrum.Name = "lbl_TimeStampEmptySpectrum"
        Me.lbl_TimeStampEmptySpectrum.Size = New System.Drawing.Size(251, 23)
        Me.lbl_TimeStampEmptySpectrum.TabIndex = 15
        Me.lbl_TimeStampEmptySpectrum.Text = "Label3"
        '
        'lbl_TimeStamp_Conversion
        '
        Me.lbl_TimeStamp_Conversion.Location = New System.Drawing.Point(545, 66)
        Me.lbl_TimeStamp_Conversion.Name = "lbl_TimeStamp_Conversion"
        Me.lbl_TimeStamp_Conversion.Size = New System.Drawing.Size(251, 23)
        Me.lbl_TimeStamp_Conversion.TabIndex = 14
        Me.lbl_TimeStamp_Conversion.Text = "Label2"
        '
        'lbl_TimeStampConfiguration
        '
        Me.lbl_TimeStampConfiguration.Location = New System.Drawing.Point(545, 42)
        Me.lbl_TimeStampConfiguration.Name = "lbl_TimeStampConfiguration"
        Me.lbl_TimeStampConfiguration.Size = New System.Drawing.Size(251, 23)
        Me.lbl_TimeStampConfiguration.TabIndex = 13
        Me.lbl_TimeStampConfiguration.Text = "Label1"
        '
        'NumericUpDownEmptySpectrum
        '
        Me.NumericUpDownEmptySpectrum.Location = New System.Drawing.Point(451, 89)
        Me.NumericUpDownEmptySpectrum.Name = "NumericUpDownEmptySpectrum"
        Me.NumericUpDownEmptySpectrum.Size = New System.Drawing.Size(54, 20)
        Me.NumericUpDownEmptySpectrum.TabIndex = 12
        '
        'NumericUpDownConversion
        '
        Me.NumericUpDownConversion.Location = New System.Drawing.Point(451, 64)
        Me.NumericUpDownConversion.Name = "NumericUpDownConversion"
        Me.NumericUpDownConversion.Size = New System.Drawing.Size(54, 20)
        Me.NumericUpDownConversion.TabIndex = 11
        '
        'NumericUpDownConfiguration
        '
        Me.NumericUpDownConfiguration.Location = New System.Drawing.Point(451, 40)
        Me.NumericUpDownConfiguration.Name = "NumericUpDownConfiguration"
        Me.NumericUpDownConfiguration.Size = New System.Drawing.Size(54, 20)
        Me.NumericUpDownConfiguration.TabIndex = 10
        '
        'lbl_SelectIndexEmptySpectrum
        '
        Me.lbl_SelectIndexEmptySpectrum.Location = New System.Drawing.Point(383, 90)
        Me.lbl_SelectIndexEmptySpectrum.Name = "lbl_SelectIndexEmptySpectrum"
        Me.lbl_SelectIndexEmptySpectrum.Size = New System.Drawing.Size(62, 23)
        Me.lbl_SelectIndexEmptySpectrum.TabIndex = 9
        Me.lbl_SelectIndexEmptySpectrum.Text = "Label3"
        '
        'lbl_SelectIndexConversion
        '
        Me.lbl_SelectIndexConversion.Location = New System.Drawing.Point(383, 68)
        Me.lbl_SelectIndexConversion.Name = "lbl_SelectIndexConversion"
        Me.lbl_SelectIndexConversion.Size = New System.Drawing.Size(62, 23)
        Me.lbl_SelectIndexConversion.TabIndex = 8
        Me.lbl_SelectIndexConversion.Text = "Label2"
        '
        'lbl_SelectIndexConfiguration
        '
        Me.lbl_SelectIndexConfiguration.Location = New System.Drawing.Point(383, 43)
        Me.lbl_SelectIndexConfiguration.Name = "lbl_SelectIndexConfiguration"
        Me.lbl_SelectIndexConfiguration.Size = New System.Drawing.Size(62, 23)
        Me.lbl_SelectIndexConfiguration.TabIndex = 7
        Me.lbl_SelectIndexConfiguration.Text = "Label1"
        '
        'cbx_Empty_Spectrum
        '
        Me.cbx_Empty_Spectrum.Location = New System.Drawing.Point(30, 89)
        Me.cbx_Empty_Spectrum.Name = "cbx_Empty_Spectrum"
        Me.cbx_Empty_Spectrum.Size = New System.Drawing.Size(342, 17)
        Me.cbx_Empty_Spectrum.TabIndex = 6
        Me.cbx_Empty_Spectrum.Text = "cbx_Empty_Spectrum"
        Me.cbx_Empty_Spectrum.UseVisualStyleBackColor = True
        '
        'cbx_Conversion_Table
        '
        Me.cbx_Conversion_Table.Location = New System.Drawing.Point(30, 65)
        Me.cbx_Conversion_Table.Name = "cbx_Conversion_Table"
        Me.cbx_Conversion_Table.Size = New System.Drawing.Size(342, 17)
        Me.cbx_Conversion_Table.TabIndex = 5
        Me.cbx_Conversion_Table.Text = "cbx_Conversion_Table"
        Me.cbx_Conversion_Table.UseVisualStyleBackColor = True
        '
        'lbl_PressNextImport
        '
        Me.lbl_PressNextImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_PressNextImport.Location = New System.Drawing.Point(30, 425)
        Me.lbl_PressNextImport.Name = "lbl_PressNextImport"
        Me.lbl_PressNextImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_PressNextImport.TabIndex = 3
        Me.lbl_PressNextImport.Text = "lbl_PressNextImport"
        '
        'cbx_ConfigurationDataImport
        '
        Me.cbx_ConfigurationDataImport.Checked = True
        Me.cbx_ConfigurationDataImport.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbx_ConfigurationDataImport.Location = New System.Drawing.Point(30, 40)
        Me.cbx_ConfigurationDataImport.Name = "cbx_ConfigurationDataImport"
        Me.cbx_ConfigurationDataImport.Size = New System.Drawing.Size(342, 20)
        Me.cbx_ConfigurationDataImport.TabIndex = 1
        Me.cbx_ConfigurationDataImport.Text = "cbx_ConfigurationDataImport"
        Me.cbx_ConfigurationDataImport.UseVisualStyleBackColor = True
        '
        'lbl_SelectDataGroupImport
        '
        Me.lbl_SelectDataGroupImport.Location = New System.Drawing.Point(30, 20)
        Me.lbl_SelectDataGroupImport.Name = "lbl_SelectDataGroupImport"
        Me.lbl_SelectDataGroupImport.Size = New System.Drawing.Size(540, 17)
        Me.lbl_SelectDataGroupImport.TabIndex = 0
        Me.lbl_SelectDataGroupImport.Text = "lbl_SelectDataGroupImport"
        '
        'CImportExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnl_Step2_Import)
        Me.Controls.Add(Me.pnl_Step2_CommunicationProgress)
        Me.Controls.Add(Me.pnl_Step3_Export)
        Me.Controls.Add(Me.pnl_Step3_Import)
        Me.Controls.Add(Me.pnl_Step1)
        Me.Name = "CImportExport"
        Me.Size = New System.Drawing.Size(804, 625)
        Me.Controls.SetChildIndex(Me.pnl_Step1, 0)
        Me.Controls.SetChildIndex(Me.pnl_Step3_Import, 0)
        Me.Controls.SetChildIndex(Me.pnl_Step3_Export, 0)
        Me.Controls.SetChildIndex(Me.pnl_Step2_CommunicationProgress, 0)
        Me.Controls.SetChildIndex(Me.pnl_Step2_Import, 0)
        Me.pnl_Step1.ResumeLayout(False)
        Me.pnl_Step2_CommunicationProgress.ResumeLayout(False)
        Me.pnl_Step3_Export.ResumeLayout(False)
        Me.pnl_Step3_Export.PerformLayout()
        Me.pnl_Step3_Import.ResumeLayout(False)
        Me.pnl_Step3_Import.PerformLayout()
        Me.pnl_Step2_Import.ResumeLayout(False)
        CType(Me.NumericUpDownEmptySpectrum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownConversion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownConfiguration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents pnl_Step1 As System.Windows.Forms.Panel
    Friend WithEvents lbl_ExportInfo As System.Windows.Forms.Label
    Friend WithEvents rgb_Export As System.Windows.Forms.RadioButton
    Friend WithEvents rgb_Import As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_StartText As System.Windows.Forms.Label
    Friend WithEvents pnl_Step3_Export As System.Windows.Forms.Panel
    Friend WithEvents lbl_PressFinishExport As System.Windows.Forms.Label
    Friend WithEvents tbx_EnterCommentExport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_EnterCommentExport As System.Windows.Forms.Label
    Friend WithEvents tbx_FileCommentExport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_FileCommentExport As System.Windows.Forms.Label
    Friend WithEvents tbx_DeviceDescriptionExport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DeviceDescriptionExport As System.Windows.Forms.Label
    Friend WithEvents lbl_FileIdentificationExport As System.Windows.Forms.Label
    Friend WithEvents tbx_FileIdentificationExport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Step2ExportDescription As System.Windows.Forms.Label
    Friend WithEvents pnl_Step3_Import As System.Windows.Forms.Panel
    Friend WithEvents lbl_PressFinishImport As System.Windows.Forms.Label
    Friend WithEvents tbx_CommentBlockImport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_CommentBlockImport As System.Windows.Forms.Label
    Friend WithEvents tbx_FileCommentImport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_FileCommentImport As System.Windows.Forms.Label
    Friend WithEvents tbx_DeviceDescriptionImport As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DeviceDescriptionImport As System.Windows.Forms.Label
    Friend WithEvents lbl_CheckHeaderImport As System.Windows.Forms.Label
    Friend WithEvents pnl_Step2_Import As System.Windows.Forms.Panel
    Friend WithEvents lbl_PressNextImport As System.Windows.Forms.Label
    Friend WithEvents cbx_ConfigurationDataImport As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_SelectDataGroupImport As System.Windows.Forms.Label
    Friend WithEvents pnl_Step2_CommunicationProgress As System.Windows.Forms.Panel
    Friend WithEvents PB_EmptySpectrum As System.Windows.Forms.ProgressBar
    Friend WithEvents PB_ConversionTable As System.Windows.Forms.ProgressBar
    Friend WithEvents Label_Empty_Spectrum_Progress As System.Windows.Forms.Label
    Friend WithEvents lbl_ConversionTableProgress As System.Windows.Forms.Label
    Friend WithEvents cbx_Empty_Spectrum As System.Windows.Forms.CheckBox
    Friend WithEvents cbx_Conversion_Table As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_MethodFinishedImport As System.Windows.Forms.Label
    Friend WithEvents lbl_MethodFinishedExport As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownEmptySpectrum As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownConversion As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownConfiguration As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_SelectIndexEmptySpectrum As System.Windows.Forms.Label
    Friend WithEvents lbl_SelectIndexConversion As System.Windows.Forms.Label
    Friend WithEvents lbl_SelectIndexConfiguration As System.Windows.Forms.Label
    Friend WithEvents lbl_TimeStampEmptySpectrum As System.Windows.Forms.Label
    Friend WithEvents lbl_TimeStamp_Conversion As System.Windows.Forms.Label
    Friend WithEvents lbl_TimeStampConfiguration As System.Windows.Forms.Label
    Friend WithEvents lbl_ImportInfo As System.Windows.Forms.Label

End Class
