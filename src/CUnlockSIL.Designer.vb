<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CUnlockSIL
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (Me.components IsNot Nothing) Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form Designer generated code
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.ButtonPerformUnlock = New System.Windows.Forms.Button
        Me.TextBoxPassword1 = New TextBoxHex
        Me.LabelUnlockCode = New System.Windows.Forms.Label
        Me.ComboBoxCurrentSIL = New System.Windows.Forms.ComboBox
        Me.LabelSIL = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(0, 322)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(555, 36)
        Me.Panel2.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(0, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(555, 32)
        Me.Panel1.TabIndex = 4
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(18, 9)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'ButtonPerformUnlock
        '
        Me.ButtonPerformUnlock.Location = New System.Drawing.Point(194, 154)
        Me.ButtonPerformUnlock.Name = "ButtonPerformUnlock"
        Me.ButtonPerformUnlock.Size = New System.Drawing.Size(308, 26)
        Me.ButtonPerformUnlock.TabIndex = 15
        Me.ButtonPerformUnlock.Text = "ButtonPerformUnlock"
        Me.ButtonPerformUnlock.UseVisualStyleBackColor = True
        '
        'TextBoxPassword1
        '
        Me.TextBoxPassword1.Location = New System.Drawing.Point(194, 111)
        Me.TextBoxPassword1.Name = "TextBoxPassword1"
        Me.TextBoxPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxPassword1.TabIndex = 14
        Me.TextBoxPassword1.Text = "0"
        '
        'LabelUnlockCode
        '
        Me.LabelUnlockCode.Location = New System.Drawing.Point(21, 114)
        Me.LabelUnlockCode.Name = "LabelUnlockCode"
        Me.LabelUnlockCode.Size = New System.Drawing.Size(156, 14)
        Me.LabelUnlockCode.TabIndex = 13
        Me.LabelUnlockCode.Text = "LabelUnlockCode"
        '
        'ComboBoxCurrentSIL
        '
        Me.ComboBoxCurrentSIL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentSIL.Enabled = False
        Me.ComboBoxCurrentSIL.FormattingEnabled = True
        Me.ComboBoxCurrentSIL.Location = New System.Drawing.Point(194, 75)
        Me.ComboBoxCurrentSIL.Name = "ComboBoxCurrentSIL"
        Me.ComboBoxCurrentSIL.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentSIL.TabIndex = 12
        '
        'LabelSIL
        '
        Me.LabelSIL.Location = New System.Drawing.Point(21, 78)
        Me.LabelSIL.Name = "LabelSIL"
        Me.LabelSIL.Size = New System.Drawing.Size(156, 14)
        Me.LabelSIL.TabIndex = 11
        Me.LabelSIL.Text = "LabelSIL"
        '
        'CUnlockSIL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonPerformUnlock)
        Me.Controls.Add(Me.TextBoxPassword1)
        Me.Controls.Add(Me.LabelUnlockCode)
        Me.Controls.Add(Me.ComboBoxCurrentSIL)
        Me.Controls.Add(Me.LabelSIL)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Name = "CUnlockSIL"
        Me.Size = New System.Drawing.Size(555, 358)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents ButtonPerformUnlock As System.Windows.Forms.Button
    Friend WithEvents TextBoxPassword1 As TextBoxHex
    Friend WithEvents LabelUnlockCode As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentSIL As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSIL As System.Windows.Forms.Label

End Class
