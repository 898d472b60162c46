<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CVolumeFlowSimulationCtrl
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ButtonSet = New System.Windows.Forms.Button
        Me.lbl_Unit3 = New System.Windows.Forms.Label
        Me.lbl_Unit2 = New System.Windows.Forms.Label
        Me.lbl_Unit1 = New System.Windows.Forms.Label
        Me.tbx_LowerTransducerLimit = New System.Windows.Forms.TextBox
        Me.tbx_SimulationValue = New System.Windows.Forms.TextBox
        Me.tbx_UpperTransducerLimit = New System.Windows.Forms.TextBox
        Me.lbl_Max = New System.Windows.Forms.Label
        Me.lbl_SimulationValue = New System.Windows.Forms.Label
        Me.lbl_Min = New System.Windows.Forms.Label
        Me.tbr_SimulationValue = New System.Windows.Forms.TrackBar
        Me.Panel1.SuspendLayout()
        CType(Me.tbr_SimulationValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.ButtonSet)
        Me.Panel1.Controls.Add(Me.lbl_Unit3)
        Me.Panel1.Controls.Add(Me.lbl_Unit2)
        Me.Panel1.Controls.Add(Me.lbl_Unit1)
        Me.Panel1.Controls.Add(Me.tbx_LowerTransducerLimit)
        Me.Panel1.Controls.Add(Me.tbx_SimulationValue)
        Me.Panel1.Controls.Add(Me.tbx_UpperTransducerLimit)
        Me.Panel1.Controls.Add(Me.lbl_Max)
        Me.Panel1.Controls.Add(Me.lbl_SimulationValue)
        Me.Panel1.Controls.Add(Me.lbl_Min)
        Me.Panel1.Controls.Add(Me.tbr_SimulationValue)
        Me.Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(630, 385)
        Me.Panel1.TabIndex = 0
        '
        'ButtonSet
        '
        Me.ButtonSet.Location = New System.Drawing.Point(237, 201)
        Me.ButtonSet.Name = "ButtonSet"
        Me.ButtonSet.Size = New System.Drawing.Size(103, 23)
        Me.ButtonSet.TabIndex = 22
        Me.ButtonSet.UseVisualStyleBackColor = True
        '
        'lbl_Unit3
        '
        Me.lbl_Unit3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Unit3.Location = New System.Drawing.Point(344, 333)
        Me.lbl_Unit3.Name = "lbl_Unit3"
        Me.lbl_Unit3.Size = New System.Drawing.Size(137, 20)
        Me.lbl_Unit3.TabIndex = 19
        Me.lbl_Unit3.Text = "none"
        Me.lbl_Unit3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Unit2
        '
        Me.lbl_Unit2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Unit2.Location = New System.Drawing.Point(344, 175)
        Me.lbl_Unit2.Name = "lbl_Unit2"
        Me.lbl_Unit2.Size = New System.Drawing.Size(137, 20)
        Me.lbl_Unit2.TabIndex = 18
        Me.lbl_Unit2.Text = "none"
        Me.lbl_Unit2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Unit1
        '
        Me.lbl_Unit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Unit1.Location = New System.Drawing.Point(344, 32)
        Me.lbl_Unit1.Name = "lbl_Unit1"
        Me.lbl_Unit1.Size = New System.Drawing.Size(137, 20)
        Me.lbl_Unit1.TabIndex = 17
        Me.lbl_Unit1.Text = "none"
        Me.lbl_Unit1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbx_LowerTransducerLimit
        '
        Me.tbx_LowerTransducerLimit.Location = New System.Drawing.Point(237, 333)
        Me.tbx_LowerTransducerLimit.Name = "tbx_LowerTransducerLimit"
        Me.tbx_LowerTransducerLimit.ReadOnly = True
        Me.tbx_LowerTransducerLimit.Size = New System.Drawing.Size(103, 20)
        Me.tbx_LowerTransducerLimit.TabIndex = 16
        Me.tbx_LowerTransducerLimit.Text = "0"
        Me.tbx_LowerTransducerLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbx_SimulationValue
        '
        Me.tbx_SimulationValue.Location = New System.Drawing.Point(237, 175)
        Me.tbx_SimulationValue.Name = "tbx_SimulationValue"
        Me.tbx_SimulationValue.Size = New System.Drawing.Size(103, 20)
        Me.tbx_SimulationValue.TabIndex = 15
        Me.tbx_SimulationValue.Text = "0"
        Me.tbx_SimulationValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbx_UpperTransducerLimit
        '
        Me.tbx_UpperTransducerLimit.Location = New System.Drawing.Point(237, 33)
        Me.tbx_UpperTransducerLimit.Name = "tbx_UpperTransducerLimit"
        Me.tbx_UpperTransducerLimit.ReadOnly = True
        Me.tbx_UpperTransducerLimit.Size = New System.Drawing.Size(103, 20)
        Me.tbx_UpperTransducerLimit.TabIndex = 14
        Me.tbx_UpperTransducerLimit.Text = "100"
        Me.tbx_UpperTransducerLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Max
        '
        Me.lbl_Max.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Max.Location = New System.Drawing.Point(234, 10)
        Me.lbl_Max.Name = "lbl_Max"
        Me.lbl_Max.Size = New System.Drawing.Size(120, 20)
        Me.lbl_Max.TabIndex = 13
        Me.lbl_Max.Text = "Max"
        Me.lbl_Max.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_SimulationValue
        '
        Me.lbl_SimulationValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_SimulationValue.Location = New System.Drawing.Point(234, 152)
        Me.lbl_SimulationValue.Name = "lbl_SimulationValue"
        Me.lbl_SimulationValue.Size = New System.Drawing.Size(120, 20)
        Me.lbl_SimulationValue.TabIndex = 12
        Me.lbl_SimulationValue.Text = "Simulation value"
        Me.lbl_SimulationValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Min
        '
        Me.lbl_Min.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Min.Location = New System.Drawing.Point(234, 310)
        Me.lbl_Min.Name = "lbl_Min"
        Me.lbl_Min.Size = New System.Drawing.Size(120, 20)
        Me.lbl_Min.TabIndex = 11
        Me.lbl_Min.Text = "Min"
        Me.lbl_Min.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbr_SimulationValue
        '
        Me.tbr_SimulationValue.Location = New System.Drawing.Point(181, 30)
        Me.tbr_SimulationValue.Maximum = 100
        Me.tbr_SimulationValue.Name = "tbr_SimulationValue"
        Me.tbr_SimulationValue.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbr_SimulationValue.Size = New System.Drawing.Size(45, 326)
        Me.tbr_SimulationValue.TabIndex = 0
        Me.tbr_SimulationValue.TickFrequency = 10
        '
        'CVolumeFlowSimulationCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CVolumeFlowSimulationCtrl"
        Me.Size = New System.Drawing.Size(630, 385)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.tbr_SimulationValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tbr_SimulationValue As System.Windows.Forms.TrackBar
    Friend WithEvents lbl_Unit3 As System.Windows.Forms.Label
    Friend WithEvents lbl_Unit2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Unit1 As System.Windows.Forms.Label
    Friend WithEvents tbx_LowerTransducerLimit As System.Windows.Forms.TextBox
    Friend WithEvents tbx_SimulationValue As System.Windows.Forms.TextBox
    Friend WithEvents tbx_UpperTransducerLimit As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Max As System.Windows.Forms.Label
    Friend WithEvents lbl_SimulationValue As System.Windows.Forms.Label
    Friend WithEvents lbl_Min As System.Windows.Forms.Label
    Friend WithEvents ButtonSet As System.Windows.Forms.Button

End Class
