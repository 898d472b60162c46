<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CDeviceTypeSelection
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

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
        Me.PanelButtom = New System.Windows.Forms.Panel
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.LabelCurrentDeviceTyped = New System.Windows.Forms.Label
        Me.ComboBoxCurrentDeviceType = New System.Windows.Forms.ComboBox
        Me.LabelNewDeviceType = New System.Windows.Forms.Label
        Me.ButtonChangeDeviceType = New System.Windows.Forms.Button
        Me.ComboBoxNewDeviceType = New System.Windows.Forms.ComboBox
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelButtom
        '
        Me.PanelButtom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelButtom.Location = New System.Drawing.Point(0, 322)
        Me.PanelButtom.Name = "PanelButtom"
        Me.PanelButtom.Size = New System.Drawing.Size(555, 36)
        Me.PanelButtom.TabIndex = 2
        '
        'PanelTop
        '
        Me.PanelTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelTop.Controls.Add(Me.LabelHeadline)
        Me.PanelTop.Location = New System.Drawing.Point(0, 3)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(554, 32)
        Me.PanelTop.TabIndex = 3
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(18, 9)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'LabelCurrentDeviceTyped
        '
        Me.LabelCurrentDeviceTyped.Location = New System.Drawing.Point(18, 78)
        Me.LabelCurrentDeviceTyped.Name = "LabelCurrentDeviceTyped"
        Me.LabelCurrentDeviceTyped.Size = New System.Drawing.Size(156, 14)
        Me.LabelCurrentDeviceTyped.TabIndex = 4
        Me.LabelCurrentDeviceTyped.Text = "LabelCurrentDeviceType"
        '
        'ComboBoxCurrentDeviceType
        '
        Me.ComboBoxCurrentDeviceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentDeviceType.Enabled = False
        Me.ComboBoxCurrentDeviceType.FormattingEnabled = True
        Me.ComboBoxCurrentDeviceType.Location = New System.Drawing.Point(227, 75)
        Me.ComboBoxCurrentDeviceType.Name = "ComboBoxCurrentDeviceType"
        Me.ComboBoxCurrentDeviceType.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentDeviceType.TabIndex = 7
        '
        'LabelNewDeviceType
        '
        Me.LabelNewDeviceType.Location = New System.Drawing.Point(18, 122)
        Me.LabelNewDeviceType.Name = "LabelNewDeviceType"
        Me.LabelNewDeviceType.Size = New System.Drawing.Size(156, 14)
        Me.LabelNewDeviceType.TabIndex = 8
        Me.LabelNewDeviceType.Text = "LabelNewDeviceType"
        '
        'ButtonChangeDeviceType
        '
        Me.ButtonChangeDeviceType.Location = New System.Drawing.Point(227, 177)
        Me.ButtonChangeDeviceType.Name = "ButtonChangeDeviceType"
        Me.ButtonChangeDeviceType.Size = New System.Drawing.Size(308, 25)
        Me.ButtonChangeDeviceType.TabIndex = 10
        Me.ButtonChangeDeviceType.Text = "ButtonChangeDeviceType"
        Me.ButtonChangeDeviceType.UseVisualStyleBackColor = True
        '
        'ComboBoxNewDeviceType
        '
        Me.ComboBoxNewDeviceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNewDeviceType.FormattingEnabled = True
        Me.ComboBoxNewDeviceType.Location = New System.Drawing.Point(227, 119)
        Me.ComboBoxNewDeviceType.Name = "ComboBoxNewDeviceType"
        Me.ComboBoxNewDeviceType.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxNewDeviceType.TabIndex = 11
        '
        'CDeviceTypeSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComboBoxNewDeviceType)
        Me.Controls.Add(Me.ButtonChangeDeviceType)
        Me.Controls.Add(Me.LabelNewDeviceType)
        Me.Controls.Add(Me.ComboBoxCurrentDeviceType)
        Me.Controls.Add(Me.LabelCurrentDeviceTyped)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelButtom)
        Me.Name = "CDeviceTypeSelection"
        Me.Size = New System.Drawing.Size(555, 358)
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelButtom As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentDeviceTyped As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentDeviceType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelNewDeviceType As System.Windows.Forms.Label
    Friend WithEvents ButtonChangeDeviceType As System.Windows.Forms.Button
    Friend WithEvents ComboBoxNewDeviceType As System.Windows.Forms.ComboBox

End Class
