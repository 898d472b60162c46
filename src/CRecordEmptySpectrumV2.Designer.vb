<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CRecordEmptySpectrumV2
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PanelConfiguration = New System.Windows.Forms.Panel
        Me.LabelPartialDIstanceUnit = New System.Windows.Forms.Label
        Me.LabelPartialDistance = New System.Windows.Forms.Label
        Me.LabelSpectrumType = New System.Windows.Forms.Label
        Me.LabelSpectrumEnabled = New System.Windows.Forms.Label
        Me.TextBoxDoublePartialDistance = New TextBoxDouble
        Me.ComboBoxSpectrumEnabled = New System.Windows.Forms.ComboBox
        Me.ComboBoxEmptySpectrumType = New System.Windows.Forms.ComboBox
        Me.LabelReadingEmptySpectrumPreview = New System.Windows.Forms.Label
        Me.ProgressBarReadingPreview = New System.Windows.Forms.ProgressBar
        Me.LabelComDoneRejected = New System.Windows.Forms.Label
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.LabelWaitingForDeviceRecording = New System.Windows.Forms.Label
        Me.LabelOverallProgress = New System.Windows.Forms.Label
        Me.ProgressBarOverallProgress = New System.Windows.Forms.ProgressBar
        Me.LabelComDone = New System.Windows.Forms.Label
        Me.ProgressBarRequestingEmptySpectrum = New System.Windows.Forms.ProgressBar
        Me.Button_StartRecording = New System.Windows.Forms.Button
        Me.TimerProgressbarProgress = New System.Windows.Forms.Timer(Me.components)
        Me.PanelEmptySpectrum = New System.Windows.Forms.Panel
        Me.PanelConfiguration.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelConfiguration
        '
        Me.PanelConfiguration.Controls.Add(Me.LabelPartialDIstanceUnit)
        Me.PanelConfiguration.Controls.Add(Me.LabelPartialDistance)
        Me.PanelConfiguration.Controls.Add(Me.LabelSpectrumType)
        Me.PanelConfiguration.Controls.Add(Me.LabelSpectrumEnabled)
        Me.PanelConfiguration.Controls.Add(Me.TextBoxDoublePartialDistance)
        Me.PanelConfiguration.Controls.Add(Me.ComboBoxSpectrumEnabled)
        Me.PanelConfiguration.Controls.Add(Me.ComboBoxEmptySpectrumType)
        Me.PanelConfiguration.Controls.Add(Me.LabelReadingEmptySpectrumPreview)
        Me.PanelConfiguration.Controls.Add(Me.ProgressBarReadingPreview)
        Me.PanelConfiguration.Controls.Add(Me.LabelComDoneRejected)
        Me.PanelConfiguration.Controls.Add(Me.LabelHeadline)
        Me.PanelConfiguration.Controls.Add(Me.LabelWaitingForDeviceRecording)
        Me.PanelConfiguration.Controls.Add(Me.LabelOverallProgress)
        Me.PanelConfiguration.Controls.Add(Me.ProgressBarOverallProgress)
        Me.PanelConfiguration.Controls.Add(Me.LabelComDone)
        Me.PanelConfiguration.Controls.Add(Me.ProgressBarRequestingEmptySpectrum)
        Me.PanelConfiguration.Controls.Add(Me.Button_StartRecording)
        Me.PanelConfiguration.Location = New System.Drawing.Point(0, 3)
        Me.PanelConfiguration.Name = "PanelConfiguration"
        Me.PanelConfiguration.Size = New System.Drawing.Size(494, 518)
        Me.PanelConfiguration.TabIndex = 0
        '
        'LabelPartialDIstanceUnit
        '
        Me.LabelPartialDIstanceUnit.Location = New System.Drawing.Point(415, 117)
        Me.LabelPartialDIstanceUnit.Name = "LabelPartialDIstanceUnit"
        Me.LabelPartialDIstanceUnit.Size = New System.Drawing.Size(65, 23)
        Me.LabelPartialDIstanceUnit.TabIndex = 25
        Me.LabelPartialDIstanceUnit.Text = "Label1"
        '
        'LabelPartialDistance
        '
        Me.LabelPartialDistance.Location = New System.Drawing.Point(23, 117)
        Me.LabelPartialDistance.Name = "LabelPartialDistance"
        Me.LabelPartialDistance.Size = New System.Drawing.Size(220, 16)
        Me.LabelPartialDistance.TabIndex = 24
        Me.LabelPartialDistance.Text = "Label3"
        '
        'LabelSpectrumType
        '
        Me.LabelSpectrumType.Location = New System.Drawing.Point(23, 90)
        Me.LabelSpectrumType.Name = "LabelSpectrumType"
        Me.LabelSpectrumType.Size = New System.Drawing.Size(220, 16)
        Me.LabelSpectrumType.TabIndex = 23
        Me.LabelSpectrumType.Text = "Label2"
        '
        'LabelSpectrumEnabled
        '
        Me.LabelSpectrumEnabled.Location = New System.Drawing.Point(23, 63)
        Me.LabelSpectrumEnabled.Name = "LabelSpectrumEnabled"
        Me.LabelSpectrumEnabled.Size = New System.Drawing.Size(220, 16)
        Me.LabelSpectrumEnabled.TabIndex = 22
        Me.LabelSpectrumEnabled.Text = "Label1"
        Me.LabelSpectrumEnabled.Visible = False
        '
        'TextBoxDoublePartialDistance
        '
        Me.TextBoxDoublePartialDistance.Location = New System.Drawing.Point(249, 114)
        Me.TextBoxDoublePartialDistance.Name = "TextBoxDoublePartialDistance"
        Me.TextBoxDoublePartialDistance.Size = New System.Drawing.Size(160, 20)
        Me.TextBoxDoublePartialDistance.TabIndex = 21
        Me.TextBoxDoublePartialDistance.Text = "0.0"
        '
        'ComboBoxSpectrumEnabled
        '
        Me.ComboBoxSpectrumEnabled.FormattingEnabled = True
        Me.ComboBoxSpectrumEnabled.Location = New System.Drawing.Point(249, 60)
        Me.ComboBoxSpectrumEnabled.Name = "ComboBoxSpectrumEnabled"
        Me.ComboBoxSpectrumEnabled.Size = New System.Drawing.Size(198, 21)
        Me.ComboBoxSpectrumEnabled.TabIndex = 20
        Me.ComboBoxSpectrumEnabled.Visible = False
        '
        'ComboBoxEmptySpectrumType
        '
        Me.ComboBoxEmptySpectrumType.FormattingEnabled = True
        Me.ComboBoxEmptySpectrumType.Location = New System.Drawing.Point(249, 87)
        Me.ComboBoxEmptySpectrumType.Name = "ComboBoxEmptySpectrumType"
        Me.ComboBoxEmptySpectrumType.Size = New System.Drawing.Size(198, 21)
        Me.ComboBoxEmptySpectrumType.TabIndex = 19
        '
        'LabelReadingEmptySpectrumPreview
        '
        Me.LabelReadingEmptySpectrumPreview.Location = New System.Drawing.Point(23, 374)
        Me.LabelReadingEmptySpectrumPreview.Name = "LabelReadingEmptySpectrumPreview"
        Me.LabelReadingEmptySpectrumPreview.Size = New System.Drawing.Size(427, 23)
        Me.LabelReadingEmptySpectrumPreview.TabIndex = 18
        Me.LabelReadingEmptySpectrumPreview.Text = "ReadingEmptySpectrumPreview"
        Me.LabelReadingEmptySpectrumPreview.Visible = False
        '
        'ProgressBarReadingPreview
        '
        Me.ProgressBarReadingPreview.Location = New System.Drawing.Point(23, 400)
        Me.ProgressBarReadingPreview.Name = "ProgressBarReadingPreview"
        Me.ProgressBarReadingPreview.Size = New System.Drawing.Size(424, 23)
        Me.ProgressBarReadingPreview.TabIndex = 17
        Me.ProgressBarReadingPreview.Visible = False
        '
        'LabelComDoneRejected
        '
        Me.LabelComDoneRejected.Location = New System.Drawing.Point(23, 453)
        Me.LabelComDoneRejected.Name = "LabelComDoneRejected"
        Me.LabelComDoneRejected.Size = New System.Drawing.Size(427, 23)
        Me.LabelComDoneRejected.TabIndex = 16
        Me.LabelComDoneRejected.Text = "Com-Done-Rejected"
        Me.LabelComDoneRejected.Visible = False
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(20, 12)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(303, 21)
        Me.LabelHeadline.TabIndex = 13
        Me.LabelHeadline.Text = "Headline"
        '
        'LabelWaitingForDeviceRecording
        '
        Me.LabelWaitingForDeviceRecording.Location = New System.Drawing.Point(20, 304)
        Me.LabelWaitingForDeviceRecording.Name = "LabelWaitingForDeviceRecording"
        Me.LabelWaitingForDeviceRecording.Size = New System.Drawing.Size(430, 22)
        Me.LabelWaitingForDeviceRecording.TabIndex = 12
        Me.LabelWaitingForDeviceRecording.Text = "WaitingForDeviceRecording"
        '
        'LabelOverallProgress
        '
        Me.LabelOverallProgress.Location = New System.Drawing.Point(20, 237)
        Me.LabelOverallProgress.Name = "LabelOverallProgress"
        Me.LabelOverallProgress.Size = New System.Drawing.Size(430, 23)
        Me.LabelOverallProgress.TabIndex = 11
        Me.LabelOverallProgress.Text = "OverallProgress"
        '
        'ProgressBarOverallProgress
        '
        Me.ProgressBarOverallProgress.Location = New System.Drawing.Point(23, 263)
        Me.ProgressBarOverallProgress.Name = "ProgressBarOverallProgress"
        Me.ProgressBarOverallProgress.Size = New System.Drawing.Size(427, 23)
        Me.ProgressBarOverallProgress.TabIndex = 10
        '
        'LabelComDone
        '
        Me.LabelComDone.Location = New System.Drawing.Point(23, 453)
        Me.LabelComDone.Name = "LabelComDone"
        Me.LabelComDone.Size = New System.Drawing.Size(427, 29)
        Me.LabelComDone.TabIndex = 9
        Me.LabelComDone.Text = "Com-Done"
        '
        'ProgressBarRequestingEmptySpectrum
        '
        Me.ProgressBarRequestingEmptySpectrum.Location = New System.Drawing.Point(23, 329)
        Me.ProgressBarRequestingEmptySpectrum.Name = "ProgressBarRequestingEmptySpectrum"
        Me.ProgressBarRequestingEmptySpectrum.Size = New System.Drawing.Size(427, 23)
        Me.ProgressBarRequestingEmptySpectrum.TabIndex = 8
        Me.ProgressBarRequestingEmptySpectrum.Visible = False
        '
        'Button_StartRecording
        '
        Me.Button_StartRecording.Location = New System.Drawing.Point(23, 183)
        Me.Button_StartRecording.Name = "Button_StartRecording"
        Me.Button_StartRecording.Size = New System.Drawing.Size(427, 31)
        Me.Button_StartRecording.TabIndex = 0
        Me.Button_StartRecording.Text = "Record"
        Me.Button_StartRecording.UseVisualStyleBackColor = True
        '
        'PanelEmptySpectrum
        '
        Me.PanelEmptySpectrum.Location = New System.Drawing.Point(500, 3)
        Me.PanelEmptySpectrum.Name = "PanelEmptySpectrum"
        Me.PanelEmptySpectrum.Size = New System.Drawing.Size(572, 520)
        Me.PanelEmptySpectrum.TabIndex = 1
        '
        'CRecordEmptySpectrumV2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.PanelEmptySpectrum)
        Me.Controls.Add(Me.PanelConfiguration)
        Me.Name = "CRecordEmptySpectrumV2"
        Me.Size = New System.Drawing.Size(1075, 523)
        Me.PanelConfiguration.ResumeLayout(False)
        Me.PanelConfiguration.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelConfiguration As System.Windows.Forms.Panel
    Friend WithEvents Button_StartRecording As System.Windows.Forms.Button
    Friend WithEvents TimerProgressbarProgress As System.Windows.Forms.Timer
    Friend WithEvents ProgressBarRequestingEmptySpectrum As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelComDone As System.Windows.Forms.Label
    Friend WithEvents LabelWaitingForDeviceRecording As System.Windows.Forms.Label
    Friend WithEvents LabelOverallProgress As System.Windows.Forms.Label
    Friend WithEvents ProgressBarOverallProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents LabelComDoneRejected As System.Windows.Forms.Label
    Friend WithEvents PanelEmptySpectrum As System.Windows.Forms.Panel
    Friend WithEvents LabelReadingEmptySpectrumPreview As System.Windows.Forms.Label
    Friend WithEvents ProgressBarReadingPreview As System.Windows.Forms.ProgressBar
    Friend WithEvents ComboBoxEmptySpectrumType As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxSpectrumEnabled As System.Windows.Forms.ComboBox
    Friend WithEvents LabelPartialDistance As System.Windows.Forms.Label
    Friend WithEvents LabelSpectrumType As System.Windows.Forms.Label
    Friend WithEvents LabelSpectrumEnabled As System.Windows.Forms.Label
    Friend WithEvents TextBoxDoublePartialDistance As TextBoxDouble
    Friend WithEvents LabelPartialDIstanceUnit As System.Windows.Forms.Label

End Class
