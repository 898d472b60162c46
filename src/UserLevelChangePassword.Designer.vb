<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserLevelChangePassword
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not m_Tooltip Is Nothing Then
                m_Tooltip.Dispose()
            End If
        Catch ex As Exception
        End Try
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
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelCurrentUserLevel = New System.Windows.Forms.Label
        Me.ComboBoxCurrentUserLevel = New System.Windows.Forms.ComboBox
        Me.LabelOldPassword = New System.Windows.Forms.Label
        Me.LabelNewPassword = New System.Windows.Forms.Label
        Me.LabelPasswordConfirmation = New System.Windows.Forms.Label
        Me.ButtonChangePassword = New System.Windows.Forms.Button
        Me.TextBoxOldPassword1 = New TextBoxHex
        Me.TextBoxNewPassword1 = New TextBoxHex
        Me.TextBoxConfirmationPassword1 = New TextBoxHex
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(554, 32)
        Me.Panel1.TabIndex = 0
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
        Me.Panel2.Location = New System.Drawing.Point(0, 322)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(555, 36)
        Me.Panel2.TabIndex = 1
        '
        'LabelCurrentUserLevel
        '
        Me.LabelCurrentUserLevel.Location = New System.Drawing.Point(18, 78)
        Me.LabelCurrentUserLevel.Name = "LabelCurrentUserLevel"
        Me.LabelCurrentUserLevel.Size = New System.Drawing.Size(156, 14)
        Me.LabelCurrentUserLevel.TabIndex = 3
        Me.LabelCurrentUserLevel.Text = "LabelUserLevel"
        '
        'ComboBoxCurrentUserLevel
        '
        Me.ComboBoxCurrentUserLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentUserLevel.Enabled = False
        Me.ComboBoxCurrentUserLevel.FormattingEnabled = True
        Me.ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(227, 75)
        Me.ComboBoxCurrentUserLevel.Name = "ComboBoxCurrentUserLevel"
        Me.ComboBoxCurrentUserLevel.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentUserLevel.TabIndex = 6
        '
        'LabelOldPassword
        '
        Me.LabelOldPassword.Location = New System.Drawing.Point(18, 128)
        Me.LabelOldPassword.Name = "LabelOldPassword"
        Me.LabelOldPassword.Size = New System.Drawing.Size(156, 14)
        Me.LabelOldPassword.TabIndex = 7
        Me.LabelOldPassword.Text = "LabelOldPassword"
        '
        'LabelNewPassword
        '
        Me.LabelNewPassword.Location = New System.Drawing.Point(18, 162)
        Me.LabelNewPassword.Name = "LabelNewPassword"
        Me.LabelNewPassword.Size = New System.Drawing.Size(156, 14)
        Me.LabelNewPassword.TabIndex = 8
        Me.LabelNewPassword.Text = "LabelNewPassword"
        '
        'LabelPasswordConfirmation
        '
        Me.LabelPasswordConfirmation.Location = New System.Drawing.Point(18, 196)
        Me.LabelPasswordConfirmation.Name = "LabelPasswordConfirmation"
        Me.LabelPasswordConfirmation.Size = New System.Drawing.Size(168, 14)
        Me.LabelPasswordConfirmation.TabIndex = 9
        Me.LabelPasswordConfirmation.Text = "LabelPasswordConfirmation"
        '
        'ButtonChangePassword
        '
        Me.ButtonChangePassword.Location = New System.Drawing.Point(235, 248)
        Me.ButtonChangePassword.Name = "ButtonChangePassword"
        Me.ButtonChangePassword.Size = New System.Drawing.Size(300, 30)
        Me.ButtonChangePassword.TabIndex = 10
        Me.ButtonChangePassword.Text = "ButtonChangePassword"
        Me.ButtonChangePassword.UseVisualStyleBackColor = True
        '
        'TextBoxOldPassword1
        '
        Me.TextBoxOldPassword1.Location = New System.Drawing.Point(227, 125)
        Me.TextBoxOldPassword1.Name = "TextBoxOldPassword1"
        Me.TextBoxOldPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxOldPassword1.TabIndex = 11
        Me.TextBoxOldPassword1.Text = "0"
        '
        'TextBoxNewPassword1
        '
        Me.TextBoxNewPassword1.Location = New System.Drawing.Point(227, 159)
        Me.TextBoxNewPassword1.Name = "TextBoxNewPassword1"
        Me.TextBoxNewPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxNewPassword1.TabIndex = 12
        Me.TextBoxNewPassword1.Text = "0"
        '
        'TextBoxConfirmationPassword1
        '
        Me.TextBoxConfirmationPassword1.Location = New System.Drawing.Point(227, 193)
        Me.TextBoxConfirmationPassword1.Name = "TextBoxConfirmationPassword1"
        Me.TextBoxConfirmationPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxConfirmationPassword1.TabIndex = 13
        Me.TextBoxConfirmationPassword1.Text = "0"
        '
        'UserLevelChangePassword
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(555, 340)
        Me.Controls.Add(Me.TextBoxConfirmationPassword1)
        Me.Controls.Add(Me.TextBoxNewPassword1)
        Me.Controls.Add(Me.TextBoxOldPassword1)
        Me.Controls.Add(Me.ButtonChangePassword)
        Me.Controls.Add(Me.LabelPasswordConfirmation)
        Me.Controls.Add(Me.LabelNewPassword)
        Me.Controls.Add(Me.LabelOldPassword)
        Me.Controls.Add(Me.ComboBoxCurrentUserLevel)
        Me.Controls.Add(Me.LabelCurrentUserLevel)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "UserLevelChangePassword"
        Me.Size = New System.Drawing.Size(555, 358)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelCurrentUserLevel As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentUserLevel As System.Windows.Forms.ComboBox
    Friend WithEvents LabelOldPassword As System.Windows.Forms.Label
    Friend WithEvents LabelNewPassword As System.Windows.Forms.Label
    Friend WithEvents LabelPasswordConfirmation As System.Windows.Forms.Label
    Friend WithEvents ButtonChangePassword As System.Windows.Forms.Button
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents TextBoxOldPassword1 As TextBoxHex
    Friend WithEvents TextBoxNewPassword1 As TextBoxHex
    Friend WithEvents TextBoxConfirmationPassword1 As TextBoxHex
End Class
