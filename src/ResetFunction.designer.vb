<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.CLSCompliant(False)> _
Partial Class ResetFunction
    Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling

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
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1RestFunctionName = New System.Windows.Forms.Label
        Me.Button1PerformReset = New System.Windows.Forms.Button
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
        'Label1RestFunctionName
        '
        Me.Label1RestFunctionName.Location = New System.Drawing.Point(15, 74)
        Me.Label1RestFunctionName.Name = "Label1RestFunctionName"
        Me.Label1RestFunctionName.Size = New System.Drawing.Size(293, 21)
        Me.Label1RestFunctionName.TabIndex = 2
        Me.Label1RestFunctionName.Text = "Label1RestFunctionName"
        '
        'Button1PerformReset
        '
        Me.Button1PerformReset.Location = New System.Drawing.Point(342, 65)
        Me.Button1PerformReset.Name = "Button1PerformReset"
        Me.Button1PerformReset.Size = New System.Drawing.Size(145, 30)
        Me.Button1PerformReset.TabIndex = 3
        Me.Button1PerformReset.Text = "Button1PerformReset"
        Me.Button1PerformReset.UseVisualStyleBackColor = True
        '
        'ResetFunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(750, 220)
        Me.Controls.Add(Me.Button1PerformReset)
        Me.Controls.Add(Me.Label1RestFunctionName)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ResetFunction"
        Me.Size = New System.Drawing.Size(750, 329)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1RestFunctionName As System.Windows.Forms.Label
    Friend WithEvents Button1PerformReset As System.Windows.Forms.Button
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label

End Class
