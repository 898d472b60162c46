Partial Class CMeasurementDefault
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Try
                If Not (CParameterControl1 Is Nothing) Then CParameterControl1.Dispose()
                If Not (CParameterControl2 Is Nothing) Then CParameterControl2.Dispose()
                If Not (CParameterControl3 Is Nothing) Then CParameterControl3.Dispose()
                If Not (CParameterControl4 Is Nothing) Then CParameterControl4.Dispose()
            Catch ex As Exception

            End Try

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ValueBar As JALDETO.GUI.Controls.CJaldetoValueBar
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents CParameterControl1 As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents CParameterControl2 As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents CParameterControl3 As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents CParameterControl4 As JALDETO.GUI.Controls.CParameterControl
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ValueBar = New JALDETO.GUI.Controls.CJaldetoValueBar()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CParameterControl1 = New JALDETO.GUI.Controls.CParameterControl()
        Me.CParameterControl2 = New JALDETO.GUI.Controls.CParameterControl()
        Me.CParameterControl3 = New JALDETO.GUI.Controls.CParameterControl()
        Me.CParameterControl4 = New JALDETO.GUI.Controls.CParameterControl()
        Me.SuspendLayout()
        '
        'ValueBar
        '
        Me.ValueBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueBar.BackColor = System.Drawing.Color.White
        Me.ValueBar.BarColor = System.Drawing.Color.Blue
        Me.ValueBar.Location = New System.Drawing.Point(16, 194)
        Me.ValueBar.Name = "ValueBar"
        Me.ValueBar.ScaleFixed = False
        Me.ValueBar.ScaleMax = 40.0R
        Me.ValueBar.ScaleMin = 0.0R
        Me.ValueBar.Size = New System.Drawing.Size(608, 40)
        Me.ValueBar.TabIndex = 1
        Me.ValueBar.Value = 0.0R
        '
        'lblHeader
        '
        Me.lblHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.lblHeader.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(0, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(640, 32)
        Me.lblHeader.TabIndex = 17
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 300)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(640, 80)
        Me.Label2.TabIndex = 18
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CParameterControl1
        '
        Me.CParameterControl1.Caption = "Parameter Name"
        Me.CParameterControl1.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.edtImportanceContainer
        Me.CParameterControl1.Conversion = 1.0R
        Me.CParameterControl1.Edit = ""
        Me.CParameterControl1.Location = New System.Drawing.Point(16, 43)
        Me.CParameterControl1.Name = "CParameterControl1"
        Me.CParameterControl1.Size = New System.Drawing.Size(550, 24)
        Me.CParameterControl1.Splitter1Pos = 40
        Me.CParameterControl1.Splitter2Pos = 12
        Me.CParameterControl1.StringLength = 2147483647
        Me.CParameterControl1.TabIndex = 23
        Me.CParameterControl1.Unit = ""
        '
        'CParameterControl2
        '
        Me.CParameterControl2.Caption = "Parameter Name"
        Me.CParameterControl2.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.edtImportanceContainer
        Me.CParameterControl2.Conversion = 1.0R
        Me.CParameterControl2.Edit = ""
        Me.CParameterControl2.Location = New System.Drawing.Point(16, 73)
        Me.CParameterControl2.Name = "CParameterControl2"
        Me.CParameterControl2.Size = New System.Drawing.Size(550, 24)
        Me.CParameterControl2.Splitter1Pos = 40
        Me.CParameterControl2.Splitter2Pos = 12
        Me.CParameterControl2.StringLength = 2147483647
        Me.CParameterControl2.TabIndex = 24
        Me.CParameterControl2.Unit = ""
        '
        'CParameterControl3
        '
        Me.CParameterControl3.Caption = "Parameter Name"
        Me.CParameterControl3.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.edtImportanceContainer
        Me.CParameterControl3.Conversion = 1.0R
        Me.CParameterControl3.Edit = ""
        Me.CParameterControl3.Location = New System.Drawing.Point(16, 103)
        Me.CParameterControl3.Name = "CParameterControl3"
        Me.CParameterControl3.Size = New System.Drawing.Size(550, 24)
        Me.CParameterControl3.Splitter1Pos = 40
        Me.CParameterControl3.Splitter2Pos = 12
        Me.CParameterControl3.StringLength = 2147483647
        Me.CParameterControl3.TabIndex = 25
        Me.CParameterControl3.Unit = ""
        '
        'CParameterControl4
        '
        Me.CParameterControl4.Caption = "Parameter Name"
        Me.CParameterControl4.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.edtStatusContainer
        Me.CParameterControl4.Conversion = 1.0R
        Me.CParameterControl4.Edit = ""
        Me.CParameterControl4.Location = New System.Drawing.Point(16, 133)
        Me.CParameterControl4.Name = "CParameterControl4"
        Me.CParameterControl4.Size = New System.Drawing.Size(550, 24)
        Me.CParameterControl4.Splitter1Pos = 40
        Me.CParameterControl4.Splitter2Pos = 12
        Me.CParameterControl4.StringLength = 2147483647
        Me.CParameterControl4.TabIndex = 26
        Me.CParameterControl4.Unit = ""
        '
        'CMeasurementDefault
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(640, 380)
        Me.Controls.Add(Me.CParameterControl4)
        Me.Controls.Add(Me.CParameterControl3)
        Me.Controls.Add(Me.CParameterControl2)
        Me.Controls.Add(Me.CParameterControl1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.ValueBar)
        Me.Name = "CMeasurementDefault"
        Me.Size = New System.Drawing.Size(640, 380)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
