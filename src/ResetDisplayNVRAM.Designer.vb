<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ResetDisplayNVRAM
    Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1RestFunctionName = New System.Windows.Forms.Label()
        Me.PerformResetNVRAMButton = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(3, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(744, 34)
        Me.Panel1.TabIndex = 0
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(15, 11)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(411, 13)
        Me.LabelHeadline.TabIndex = 0
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(3, 295)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(747, 34)
        Me.Panel2.TabIndex = 1
        '
        'Timer1
        '
        '
        'Label1RestFunctionName
        '
        Me.Label1RestFunctionName.Location = New System.Drawing.Point(15, 74)
        Me.Label1RestFunctionName.Name = "Label1RestFunctionName"
        Me.Label1RestFunctionName.Size = New System.Drawing.Size(293, 21)
        Me.Label1RestFunctionName.TabIndex = 2
        Me.Label1RestFunctionName.Text = "Label1RestFunctionName"
        '
        'PerformResetNVRAMButton
        '
        Me.PerformResetNVRAMButton.Location = New System.Drawing.Point(342, 65)
        Me.PerformResetNVRAMButton.Name = "PerformResetNVRAMButton"
        Me.PerformResetNVRAMButton.Size = New System.Drawing.Size(145, 30)
        Me.PerformResetNVRAMButton.TabIndex = 3
        Me.PerformResetNVRAMButton.Text = "Perform reset HMI NVRAM"
        Me.PerformResetNVRAMButton.UseVisualStyleBackColor = True
        '
        'ResetDisplayNVRAM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(750, 220)
        Me.Controls.Add(Me.PerformResetNVRAMButton)
        Me.Controls.Add(Me.Label1RestFunctionName)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ResetDisplayNVRAM"
        Me.Size = New System.Drawing.Size(750, 329)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1RestFunctionName As System.Windows.Forms.Label
    Friend WithEvents PerformResetNVRAMButton As System.Windows.Forms.Button
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
End Class
