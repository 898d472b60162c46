<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorTrackingConfigCtrl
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
        Me.gbx_AmountOfVisibleValues = New System.Windows.Forms.GroupBox()
        Me.cbx_ShowAll = New System.Windows.Forms.CheckBox()
        Me.nud_NoOfVisibleValues = New System.Windows.Forms.NumericUpDown()
        Me.gbx_AmountOfVisibleValues.SuspendLayout()
        CType(Me.nud_NoOfVisibleValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbx_AmountOfVisibleValues
        '
        Me.gbx_AmountOfVisibleValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbx_AmountOfVisibleValues.Controls.Add(Me.cbx_ShowAll)
        Me.gbx_AmountOfVisibleValues.Controls.Add(Me.nud_NoOfVisibleValues)
        Me.gbx_AmountOfVisibleValues.Location = New System.Drawing.Point(0, 3)
        Me.gbx_AmountOfVisibleValues.Name = "gbx_AmountOfVisibleValues"
        Me.gbx_AmountOfVisibleValues.Size = New System.Drawing.Size(297, 72)
        Me.gbx_AmountOfVisibleValues.TabIndex = 0
        Me.gbx_AmountOfVisibleValues.TabStop = False
        Me.gbx_AmountOfVisibleValues.Text = "GroupBox1"
        '
        'cbx_ShowAll
        '
        Me.cbx_ShowAll.AutoSize = True
        Me.cbx_ShowAll.Location = New System.Drawing.Point(9, 45)
        Me.cbx_ShowAll.Name = "cbx_ShowAll"
        Me.cbx_ShowAll.Size = New System.Drawing.Size(81, 17)
        Me.cbx_ShowAll.TabIndex = 2
        Me.cbx_ShowAll.Text = "CheckBox1"
        Me.cbx_ShowAll.UseVisualStyleBackColor = True
        '
        'nud_NoOfVisibleValues
        '
        Me.nud_NoOfVisibleValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nud_NoOfVisibleValues.Location = New System.Drawing.Point(9, 19)
        Me.nud_NoOfVisibleValues.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nud_NoOfVisibleValues.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nud_NoOfVisibleValues.Name = "nud_NoOfVisibleValues"
        Me.nud_NoOfVisibleValues.Size = New System.Drawing.Size(285, 20)
        Me.nud_NoOfVisibleValues.TabIndex = 1
        Me.nud_NoOfVisibleValues.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nud_NoOfVisibleValues.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'ErrorTrackingConfigCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbx_AmountOfVisibleValues)
        Me.Name = "ErrorTrackingConfigCtrl"
        Me.Size = New System.Drawing.Size(300, 98)
        Me.gbx_AmountOfVisibleValues.ResumeLayout(False)
        Me.gbx_AmountOfVisibleValues.PerformLayout()
        CType(Me.nud_NoOfVisibleValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx_AmountOfVisibleValues As System.Windows.Forms.GroupBox
    Friend WithEvents cbx_ShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents nud_NoOfVisibleValues As System.Windows.Forms.NumericUpDown

End Class
