<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LockDevice
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'UserControl Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            Try
                If disposing Then
                    If Not m_Tooltip Is Nothing Then
                        m_Tooltip.Dispose()
                    End If
                End If
            Catch ex As Exception

            End Try

            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: II tracciato che segue è richiesto da Progettazione Windows Form.
    'Può essere modificato in Progettazione Windows Form.  
    'Non modificarlo nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelLockStatus = New System.Windows.Forms.Label()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LabelLockDevice = New System.Windows.Forms.Label()
        Me.ComboBoxLockDevice = New System.Windows.Forms.ComboBox()
        Me.ButtonPerformLock = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelLockStatus
        '
        Me.LabelLockStatus.Location = New System.Drawing.Point(23, 143)
        Me.LabelLockStatus.Name = "LabelLockStatus"
        Me.LabelLockStatus.Size = New System.Drawing.Size(171, 15)
        Me.LabelLockStatus.TabIndex = 0
        Me.LabelLockStatus.Text = "LabelLockStatus"
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(23, 11)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(721, 15)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(0, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(709, 34)
        Me.Panel1.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = True
        Me.Panel2.Location = New System.Drawing.Point(0, 334)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(712, 36)
        Me.Panel2.TabIndex = 11
        '
        'CheckBox1
        '
        Me.CheckBox1.Enabled = False
        Me.CheckBox1.Location = New System.Drawing.Point(6, 9)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(371, 24)
        Me.CheckBox1.TabIndex = 12
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Enabled = False
        Me.CheckBox2.Location = New System.Drawing.Point(6, 34)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(371, 24)
        Me.CheckBox2.TabIndex = 13
        Me.CheckBox2.Text = "CheckBox2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.Enabled = False
        Me.CheckBox3.Location = New System.Drawing.Point(6, 58)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(371, 24)
        Me.CheckBox3.TabIndex = 14
        Me.CheckBox3.Text = "CheckBox3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.Enabled = False
        Me.CheckBox4.Location = New System.Drawing.Point(6, 82)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(371, 24)
        Me.CheckBox4.TabIndex = 15
        Me.CheckBox4.Text = "CheckBox4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.Enabled = False
        Me.CheckBox5.Location = New System.Drawing.Point(6, 104)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(371, 24)
        Me.CheckBox5.TabIndex = 16
        Me.CheckBox5.Text = "CheckBox5"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.CheckBox5)
        Me.Panel3.Controls.Add(Me.CheckBox4)
        Me.Panel3.Controls.Add(Me.CheckBox3)
        Me.Panel3.Controls.Add(Me.CheckBox2)
        Me.Panel3.Controls.Add(Me.CheckBox1)
        Me.Panel3.Location = New System.Drawing.Point(200, 78)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(384, 139)
        Me.Panel3.TabIndex = 17
        '
        'LabelLockDevice
        '
        Me.LabelLockDevice.Location = New System.Drawing.Point(23, 257)
        Me.LabelLockDevice.Name = "LabelLockDevice"
        Me.LabelLockDevice.Size = New System.Drawing.Size(171, 15)
        Me.LabelLockDevice.TabIndex = 18
        Me.LabelLockDevice.Text = "LabelLockDevice"
        '
        'ComboBoxLockDevice
        '
        Me.ComboBoxLockDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLockDevice.FormattingEnabled = True
        Me.ComboBoxLockDevice.Location = New System.Drawing.Point(200, 254)
        Me.ComboBoxLockDevice.Name = "ComboBoxLockDevice"
        Me.ComboBoxLockDevice.Size = New System.Drawing.Size(384, 21)
        Me.ComboBoxLockDevice.TabIndex = 19
        '
        'ButtonPerformLock
        '
        Me.ButtonPerformLock.Location = New System.Drawing.Point(199, 293)
        Me.ButtonPerformLock.Name = "ButtonPerformLock"
        Me.ButtonPerformLock.Size = New System.Drawing.Size(385, 28)
        Me.ButtonPerformLock.TabIndex = 20
        Me.ButtonPerformLock.Text = "ButtonPerformLock"
        Me.ButtonPerformLock.UseVisualStyleBackColor = True
        '
        'LockDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(532, 370)
        Me.Controls.Add(Me.ButtonPerformLock)
        Me.Controls.Add(Me.ComboBoxLockDevice)
        Me.Controls.Add(Me.LabelLockDevice)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LabelLockStatus)
        Me.Name = "LockDevice"
        Me.Size = New System.Drawing.Size(712, 370)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelLockStatus As System.Windows.Forms.Label
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LabelLockDevice As System.Windows.Forms.Label
    Friend WithEvents ComboBoxLockDevice As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonPerformLock As System.Windows.Forms.Button

End Class
