<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CEmptySpectrumDisplayConfig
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
        Me.gbx_XAxis = New System.Windows.Forms.GroupBox
        Me.cbx_XAxisSelection = New System.Windows.Forms.ComboBox
        Me.CheckBoxShowAll = New System.Windows.Forms.CheckBox
        Me.gbx_XAxis.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx_XAxis
        '
        Me.gbx_XAxis.Controls.Add(Me.CheckBoxShowAll)
        Me.gbx_XAxis.Controls.Add(Me.cbx_XAxisSelection)
        Me.gbx_XAxis.Location = New System.Drawing.Point(3, 3)
        Me.gbx_XAxis.Name = "gbx_XAxis"
        Me.gbx_XAxis.Size = New System.Drawing.Size(200, 75)
        Me.gbx_XAxis.TabIndex = 0
        Me.gbx_XAxis.TabStop = False
        Me.gbx_XAxis.Text = "X Axis"
        '
        'cbx_XAxisSelection
        '
        Me.cbx_XAxisSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_XAxisSelection.FormattingEnabled = True
        Me.cbx_XAxisSelection.Location = New System.Drawing.Point(6, 19)
        Me.cbx_XAxisSelection.Name = "cbx_XAxisSelection"
        Me.cbx_XAxisSelection.Size = New System.Drawing.Size(188, 21)
        Me.cbx_XAxisSelection.TabIndex = 0
        '
        'CheckBoxShowAll
        '
        Me.CheckBoxShowAll.AutoSize = True
        Me.CheckBoxShowAll.Location = New System.Drawing.Point(6, 52)
        Me.CheckBoxShowAll.Name = "CheckBoxShowAll"
        Me.CheckBoxShowAll.Size = New System.Drawing.Size(113, 17)
        Me.CheckBoxShowAll.TabIndex = 2
        Me.CheckBoxShowAll.Text = "CheckBoxShowAll"
        Me.CheckBoxShowAll.UseVisualStyleBackColor = True
        '
        'CEmptySpectrumDisplayConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(206, 60)
        Me.Controls.Add(Me.gbx_XAxis)
        Me.Name = "CEmptySpectrumDisplayConfig"
        Me.Size = New System.Drawing.Size(206, 81)
        Me.gbx_XAxis.ResumeLayout(False)
        Me.gbx_XAxis.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx_XAxis As System.Windows.Forms.GroupBox
    Friend WithEvents cbx_XAxisSelection As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxShowAll As System.Windows.Forms.CheckBox

End Class
