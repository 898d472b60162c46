<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CFinishPage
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
        Me.PanelFinish = New System.Windows.Forms.Panel
        Me.LabelFinishInfo = New System.Windows.Forms.Label
        Me.PanelFinish.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelFinish
        '
        Me.PanelFinish.Controls.Add(Me.LabelFinishInfo)
        Me.PanelFinish.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFinish.Location = New System.Drawing.Point(0, 35)
        Me.PanelFinish.Name = "PanelFinish"
        Me.PanelFinish.Size = New System.Drawing.Size(630, 375)
        Me.PanelFinish.TabIndex = 0
        '
        'LabelFinishInfo
        '
        Me.LabelFinishInfo.Location = New System.Drawing.Point(22, 20)
        Me.LabelFinishInfo.Name = "LabelFinishInfo"
        Me.LabelFinishInfo.Size = New System.Drawing.Size(580, 320)
        Me.LabelFinishInfo.TabIndex = 0
        Me.LabelFinishInfo.Text = "Label1"
        '
        'CFinishPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelFinish)
        Me.Name = "CFinishPage"
        Me.NoOfSteps = 1
        Me.Size = New System.Drawing.Size(630, 460)
        Me.Controls.SetChildIndex(Me.PanelFinish, 0)
        Me.PanelFinish.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelFinish As System.Windows.Forms.Panel
    Friend WithEvents LabelFinishInfo As System.Windows.Forms.Label

End Class
