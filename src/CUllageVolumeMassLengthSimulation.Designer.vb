<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CUllageVolumeMassLengthSimulation

#Region " Method - Dispose "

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

#End Region

#Region " Method - InitializeComponent "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'CUllageVolumeMassLengthSimulation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScrollMinSize = New System.Drawing.Size(630, 528)
        Me.Name = "CLevelSimulation"
        Me.Size = New System.Drawing.Size(630, 582)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
