<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CVolumeFlowSimulation
    Inherits DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CSimulationBaseGUI
    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components Is Nothing = False Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub
    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'CReflectionSimulation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScrollMinSize = New System.Drawing.Size(630, 528)
        Me.Name = "CReflectionSimulation"
        Me.Size = New System.Drawing.Size(632, 603)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
