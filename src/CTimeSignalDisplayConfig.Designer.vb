<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTimeSignalDisplayConfig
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
        Me.gbx_XAxis = New System.Windows.Forms.GroupBox()
        Me.gbx_XAxis.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx_XAxis
        '
        Me.gbx_XAxis.Location = New System.Drawing.Point(3, 3)
        Me.gbx_XAxis.Name = "gbx_XAxis"
        Me.gbx_XAxis.Size = New System.Drawing.Size(200, 49)
        Me.gbx_XAxis.TabIndex = 0
        Me.gbx_XAxis.TabStop = False
        Me.gbx_XAxis.Text = "X Axis"
        '
        'CPVCSpectrumDisplayConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(206, 60)
        Me.Controls.Add(Me.gbx_XAxis)
        Me.Name = "CPVCSpectrumDisplayConfig"
        Me.Size = New System.Drawing.Size(206, 60)
        Me.gbx_XAxis.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx_XAxis As System.Windows.Forms.GroupBox

End Class
