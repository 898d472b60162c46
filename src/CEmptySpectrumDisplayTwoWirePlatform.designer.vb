<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEmptySpectrumDisplayTwoWirePlatform
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CEmptySpectrumDisplayTwoWirePlatform))
        Me.Chart1 = New C1.Win.C1Chart.C1Chart()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Chart1
        '
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart1.Interaction.Enabled = True
        Me.Chart1.Interaction.RotateData = "AxesXY;None;None"
        Me.Chart1.Interaction.ScaleData = "AxesXY;None;None"
        Me.Chart1.Interaction.TranslationData = "AxesXY;None;None"
        Me.Chart1.Interaction.ZoomData = "AxesXY;None;Right"
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.PropBag = resources.GetString("Chart1.PropBag")
        Me.Chart1.Size = New System.Drawing.Size(560, 360)
        Me.Chart1.TabIndex = 0
        '
        'CEmptySpectrumDisplayTwoWirePlatform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Chart1)
        Me.Name = "CEmptySpectrumDisplayTwoWirePlatform"
        Me.Size = New System.Drawing.Size(560, 360)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Chart1 As C1.Win.C1Chart.C1Chart

End Class
