<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CPVCCommunicatorConfig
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
        Me.gbx_BlockTransfer = New System.Windows.Forms.GroupBox
        Me.cbx_SegmentLength = New System.Windows.Forms.ComboBox
        Me.CheckBoxReadTimeSignal = New System.Windows.Forms.CheckBox
        Me.gbx_BlockTransfer.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbx_BlockTransfer
        '
        Me.gbx_BlockTransfer.Controls.Add(Me.cbx_SegmentLength)
        Me.gbx_BlockTransfer.Location = New System.Drawing.Point(3, 3)
        Me.gbx_BlockTransfer.Name = "gbx_BlockTransfer"
        Me.gbx_BlockTransfer.Size = New System.Drawing.Size(200, 53)
        Me.gbx_BlockTransfer.TabIndex = 0
        Me.gbx_BlockTransfer.TabStop = False
        Me.gbx_BlockTransfer.Text = "gbx_BlockTransfer"
        '
        'cbx_SegmentLength
        '
        Me.cbx_SegmentLength.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbx_SegmentLength.FormattingEnabled = True
        Me.cbx_SegmentLength.Location = New System.Drawing.Point(6, 19)
        Me.cbx_SegmentLength.Name = "cbx_SegmentLength"
        Me.cbx_SegmentLength.Size = New System.Drawing.Size(188, 21)
        Me.cbx_SegmentLength.TabIndex = 0
        '
        'CheckBoxReadTimeSignal
        '
        Me.CheckBoxReadTimeSignal.Location = New System.Drawing.Point(9, 71)
        Me.CheckBoxReadTimeSignal.Name = "CheckBoxReadTimeSignal"
        Me.CheckBoxReadTimeSignal.Size = New System.Drawing.Size(188, 23)
        Me.CheckBoxReadTimeSignal.TabIndex = 1
        Me.CheckBoxReadTimeSignal.Text = "Read Time Signal"
        Me.CheckBoxReadTimeSignal.UseVisualStyleBackColor = True
        '
        'CPVCCommunicatorConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CheckBoxReadTimeSignal)
        Me.Controls.Add(Me.gbx_BlockTransfer)
        Me.Name = "CPVCCommunicatorConfig"
        Me.Size = New System.Drawing.Size(206, 116)
        Me.gbx_BlockTransfer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbx_BlockTransfer As System.Windows.Forms.GroupBox
    Friend WithEvents cbx_SegmentLength As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxReadTimeSignal As System.Windows.Forms.CheckBox

End Class 'CPVCCommunicatorConfig
