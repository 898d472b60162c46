Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClusterChecks
	Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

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
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.LabelHeadline = New System.Windows.Forms.Label()
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.LabelClusterFailurePresent = New System.Windows.Forms.Label()
		Me.TextBoxClusterFailurePresent = New System.Windows.Forms.TextBox()
		Me.LabelClusterNumber = New System.Windows.Forms.Label()
		Me.TextBoxClusterNumber = New System.Windows.Forms.TextBox()
		Me.LabelParametersToCheck = New System.Windows.Forms.Label()
		Me.ListBoxParametersToCheck = New System.Windows.Forms.ListBox()
		Me.ButtonRefresh = New System.Windows.Forms.Button()
		Me.Panel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel1.Controls.Add(Me.LabelHeadline)
		Me.Panel1.Location = New System.Drawing.Point(0, 3)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(500, 52)
		Me.Panel1.TabIndex = 11
		'
		'LabelHeadline
		'
		Me.LabelHeadline.Location = New System.Drawing.Point(3, 18)
		Me.LabelHeadline.Name = "LabelHeadline"
		Me.LabelHeadline.Size = New System.Drawing.Size(612, 15)
		Me.LabelHeadline.TabIndex = 1
		Me.LabelHeadline.Text = "LabelHeadline"
		'
		'Panel2
		'
		Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel2.AutoScroll = True
		Me.Panel2.Location = New System.Drawing.Point(0, 554)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(500, 36)
		Me.Panel2.TabIndex = 12
		'
		'LabelClusterFailurePresent
		'
		Me.LabelClusterFailurePresent.Location = New System.Drawing.Point(11, 85)
		Me.LabelClusterFailurePresent.Name = "LabelClusterFailurePresent"
		Me.LabelClusterFailurePresent.Size = New System.Drawing.Size(244, 33)
		Me.LabelClusterFailurePresent.TabIndex = 13
		Me.LabelClusterFailurePresent.Text = "LabelCluster"
		'
		'TextBoxClusterFailurePresent
		'
		Me.TextBoxClusterFailurePresent.Location = New System.Drawing.Point(14, 101)
		Me.TextBoxClusterFailurePresent.Name = "TextBoxClusterFailurePresent"
		Me.TextBoxClusterFailurePresent.ReadOnly = True
		Me.TextBoxClusterFailurePresent.Size = New System.Drawing.Size(350, 20)
		Me.TextBoxClusterFailurePresent.TabIndex = 14
		Me.TextBoxClusterFailurePresent.Text = "---"
		'
		'LabelClusterNumber
		'
		Me.LabelClusterNumber.Location = New System.Drawing.Point(11, 134)
		Me.LabelClusterNumber.Name = "LabelClusterNumber"
		Me.LabelClusterNumber.Size = New System.Drawing.Size(348, 29)
		Me.LabelClusterNumber.TabIndex = 15
		Me.LabelClusterNumber.Text = "LabelClusterNumber"
		'
		'TextBoxClusterNumber
		'
		Me.TextBoxClusterNumber.Location = New System.Drawing.Point(14, 150)
		Me.TextBoxClusterNumber.Name = "TextBoxClusterNumber"
		Me.TextBoxClusterNumber.ReadOnly = True
		Me.TextBoxClusterNumber.Size = New System.Drawing.Size(350, 20)
		Me.TextBoxClusterNumber.TabIndex = 16
		Me.TextBoxClusterNumber.Text = "0"
		'
		'LabelParametersToCheck
		'
		Me.LabelParametersToCheck.Location = New System.Drawing.Point(11, 196)
		Me.LabelParametersToCheck.Name = "LabelParametersToCheck"
		Me.LabelParametersToCheck.Size = New System.Drawing.Size(238, 23)
		Me.LabelParametersToCheck.TabIndex = 18
		Me.LabelParametersToCheck.Text = "LabelParametersToCheck"
		'
		'ListBoxParametersToCheck
		'
		Me.ListBoxParametersToCheck.FormattingEnabled = True
		Me.ListBoxParametersToCheck.Location = New System.Drawing.Point(14, 210)
		Me.ListBoxParametersToCheck.Name = "ListBoxParametersToCheck"
		Me.ListBoxParametersToCheck.Size = New System.Drawing.Size(350, 277)
		Me.ListBoxParametersToCheck.TabIndex = 20
		'
		'ButtonRefresh
		'
		Me.ButtonRefresh.Location = New System.Drawing.Point(14, 508)
		Me.ButtonRefresh.Name = "ButtonRefresh"
		Me.ButtonRefresh.Size = New System.Drawing.Size(169, 31)
		Me.ButtonRefresh.TabIndex = 21
		Me.ButtonRefresh.Text = "Button1"
		Me.ButtonRefresh.UseVisualStyleBackColor = True
		'
		'ClusterChecks
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoScroll = True
		Me.AutoScrollMinSize = New System.Drawing.Size(500, 590)
		Me.Controls.Add(Me.ButtonRefresh)
		Me.Controls.Add(Me.ListBoxParametersToCheck)
		Me.Controls.Add(Me.LabelParametersToCheck)
		Me.Controls.Add(Me.TextBoxClusterNumber)
		Me.Controls.Add(Me.LabelClusterNumber)
		Me.Controls.Add(Me.TextBoxClusterFailurePresent)
		Me.Controls.Add(Me.LabelClusterFailurePresent)
		Me.Controls.Add(Me.Panel2)
		Me.Controls.Add(Me.Panel1)
		Me.Name = "ClusterChecks"
		Me.Size = New System.Drawing.Size(500, 590)
		Me.Panel1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents LabelHeadline As System.Windows.Forms.Label
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents LabelClusterFailurePresent As System.Windows.Forms.Label
	Friend WithEvents TextBoxClusterFailurePresent As System.Windows.Forms.TextBox
	Friend WithEvents LabelClusterNumber As System.Windows.Forms.Label
	Friend WithEvents TextBoxClusterNumber As System.Windows.Forms.TextBox
	Friend WithEvents LabelParametersToCheck As System.Windows.Forms.Label
	Friend WithEvents ListBoxParametersToCheck As System.Windows.Forms.ListBox
	Friend WithEvents ButtonRefresh As System.Windows.Forms.Button

End Class
