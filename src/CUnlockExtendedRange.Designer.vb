<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CUnlockExtendedRange
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'UserControl overrides Dispose to clean up the component list.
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LabelExtendedRange = New System.Windows.Forms.Label()
        Me.ComboBoxCurrentExtendedRange = New System.Windows.Forms.ComboBox()
        Me.LabelUnlockCode = New System.Windows.Forms.Label()
        Me.TextBoxPassword1 = New TextBoxHex()
        Me.ButtonPerformUnlock = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(549, 32)
        Me.Panel1.TabIndex = 1
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(18, 9)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(3, 319)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(549, 36)
        Me.Panel2.TabIndex = 2
        '
        'LabelExtendedRange
        '
        Me.LabelExtendedRange.Location = New System.Drawing.Point(21, 78)
        Me.LabelExtendedRange.Name = "LabelExtendedRange"
        Me.LabelExtendedRange.Size = New System.Drawing.Size(156, 14)
        Me.LabelExtendedRange.TabIndex = 3
        Me.LabelExtendedRange.Text = "LabelExtendedRange"
        '
        'ComboBoxCurrentExtendedRange
        '
        Me.ComboBoxCurrentExtendedRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentExtendedRange.Enabled = False
        Me.ComboBoxCurrentExtendedRange.FormattingEnabled = True
        Me.ComboBoxCurrentExtendedRange.Location = New System.Drawing.Point(194, 75)
        Me.ComboBoxCurrentExtendedRange.Name = "ComboBoxCurrentExtendedRange"
        Me.ComboBoxCurrentExtendedRange.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentExtendedRange.TabIndex = 6
        '
        'LabelUnlockCode
        '
        Me.LabelUnlockCode.Location = New System.Drawing.Point(21, 114)
        Me.LabelUnlockCode.Name = "LabelUnlockCode"
        Me.LabelUnlockCode.Size = New System.Drawing.Size(156, 14)
        Me.LabelUnlockCode.TabIndex = 7
        Me.LabelUnlockCode.Text = "LabelUnlockCode"
        '
        'TextBoxPassword1
        '
        Me.TextBoxPassword1.Location = New System.Drawing.Point(194, 111)
        Me.TextBoxPassword1.Name = "TextBoxPassword1"
        Me.TextBoxPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxPassword1.TabIndex = 9
        Me.TextBoxPassword1.Text = "0"
        '
        'ButtonPerformUnlock
        '
        Me.ButtonPerformUnlock.Location = New System.Drawing.Point(194, 154)
        Me.ButtonPerformUnlock.Name = "ButtonPerformUnlock"
        Me.ButtonPerformUnlock.Size = New System.Drawing.Size(308, 26)
        Me.ButtonPerformUnlock.TabIndex = 10
        Me.ButtonPerformUnlock.Text = "ButtonPerformUnlock"
        Me.ButtonPerformUnlock.UseVisualStyleBackColor = True
        '
        'CUnlockExtendedRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(555, 358)
        Me.Controls.Add(Me.ButtonPerformUnlock)
        Me.Controls.Add(Me.TextBoxPassword1)
        Me.Controls.Add(Me.LabelUnlockCode)
        Me.Controls.Add(Me.ComboBoxCurrentExtendedRange)
        Me.Controls.Add(Me.LabelExtendedRange)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CUnlockExtendedRange"
        Me.Size = New System.Drawing.Size(555, 358)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelExtendedRange As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentExtendedRange As System.Windows.Forms.ComboBox
    Friend WithEvents LabelUnlockCode As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassword1 As TextBoxHex
    Friend WithEvents ButtonPerformUnlock As System.Windows.Forms.Button

End Class
