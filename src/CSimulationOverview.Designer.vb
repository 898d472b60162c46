<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationOverview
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonStop = New System.Windows.Forms.Button
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonStop
        '
        Me.ButtonStop.Location = New System.Drawing.Point(3, 72)
        Me.ButtonStop.Name = "ButtonStop"
        Me.ButtonStop.Size = New System.Drawing.Size(320, 23)
        Me.ButtonStop.TabIndex = 0
        Me.ButtonStop.Text = "ButtonStop"
        Me.ButtonStop.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelTop.Controls.Add(Me.LabelHeadline)
        Me.PanelTop.Location = New System.Drawing.Point(4, 4)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(783, 41)
        Me.PanelTop.TabIndex = 1
        '
        'LabelHeadline
        '
        Me.LabelHeadline.BackColor = System.Drawing.Color.Transparent
        Me.LabelHeadline.Location = New System.Drawing.Point(12, 14)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(755, 16)
        Me.LabelHeadline.TabIndex = 0
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'CSimulationOverview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.ButtonStop)
        Me.Name = "CSimulationOverview"
        Me.Size = New System.Drawing.Size(787, 462)
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonStop As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label

End Class
