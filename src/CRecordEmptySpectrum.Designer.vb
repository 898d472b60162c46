Imports JALDETO.GUI
Imports IKS.DTM
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class CRecordEmptySpectrum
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    ' Das Bearbeiten mit dem Code-Editor ist NICHT möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelConfiguration = New System.Windows.Forms.Panel()
        Me.ParameterControl2 = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.LabelReadingEmptySpectrumPreview = New System.Windows.Forms.Label()
        Me.ProgressBarReadingPreview = New System.Windows.Forms.ProgressBar()
        Me.LabelComDoneRejected = New System.Windows.Forms.Label()
        Me.ParameterControl1 = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.ParameterControlEmptySpectrumType = New IKS.DTM.GUI.ParameterControl.ParameterControl()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.LabelWaitingForDeviceRecording = New System.Windows.Forms.Label()
        Me.LabelOverallProgress = New System.Windows.Forms.Label()
        Me.ProgressBarOverallProgress = New System.Windows.Forms.ProgressBar()
        Me.LabelComDone = New System.Windows.Forms.Label()
        Me.ProgressBarRequestingEmptySpectrum = New System.Windows.Forms.ProgressBar()
        Me.Button_StartRecording = New System.Windows.Forms.Button()
        Me.TimerProgressbarProgress = New System.Windows.Forms.Timer(Me.components)
        Me.PanelEmptySpectrum = New System.Windows.Forms.Panel()
        Me.PanelConfiguration.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelConfiguration
        '
        Me.PanelConfiguration.Controls.Add(Me.ParameterControl2)
        Me.PanelConfiguration.Controls.Add(Me.LabelReadingEmptySpectrumPreview)
        Me.PanelConfiguration.Controls.Add(Me.ProgressBarReadingPreview)
        Me.PanelConfiguration.Controls.Add(Me.LabelComDoneRejected)
        Me.PanelConfiguration.Controls.Add(Me.ParameterControl1)
        Me.PanelConfiguration.Controls.Add(Me.ParameterControlEmptySpectrumType)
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
        'ParameterControl2
        '
        Me.ParameterControl2.LabelWidth = 200
        Me.ParameterControl2.Location = New System.Drawing.Point(23, 56)
        Me.ParameterControl2.Name = "ParameterControl2"
        Me.ParameterControl2.ParameterId = "1664"
        Me.ParameterControl2.Size = New System.Drawing.Size(427, 21)
        Me.ParameterControl2.TabIndex = 15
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
        'ParameterControl1
        '
        Me.ParameterControl1.LabelWidth = 200
        Me.ParameterControl1.Location = New System.Drawing.Point(23, 136)
        Me.ParameterControl1.Name = "ParameterControl1"
        Me.ParameterControl1.ParameterId = "1933"
        Me.ParameterControl1.Size = New System.Drawing.Size(427, 21)
        Me.ParameterControl1.TabIndex = 15
        '
        'ParameterControlEmptySpectrumType
        '
        Me.ParameterControlEmptySpectrumType.LabelWidth = 200
        Me.ParameterControlEmptySpectrumType.Location = New System.Drawing.Point(23, 97)
        Me.ParameterControlEmptySpectrumType.Name = "ParameterControlEmptySpectrumType"
        Me.ParameterControlEmptySpectrumType.ParameterId = "1929"
        Me.ParameterControlEmptySpectrumType.Size = New System.Drawing.Size(427, 21)
        Me.ParameterControlEmptySpectrumType.TabIndex = 14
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
        'CRecordEmptySpectrum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.PanelEmptySpectrum)
        Me.Controls.Add(Me.PanelConfiguration)
        Me.Name = "CRecordEmptySpectrum"
        Me.Size = New System.Drawing.Size(1075, 523)
        Me.PanelConfiguration.ResumeLayout(False)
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
    Friend WithEvents ParameterControlEmptySpectrumType As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents ParameterControl1 As IKS.DTM.GUI.ParameterControl.ParameterControl
    Friend WithEvents LabelComDoneRejected As System.Windows.Forms.Label
    Friend WithEvents PanelEmptySpectrum As System.Windows.Forms.Panel
    Friend WithEvents LabelReadingEmptySpectrumPreview As System.Windows.Forms.Label
    Friend WithEvents ProgressBarReadingPreview As System.Windows.Forms.ProgressBar
    Friend WithEvents ParameterControl2 As IKS.DTM.GUI.ParameterControl.ParameterControl

End Class
