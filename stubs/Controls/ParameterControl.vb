' Stand-in for IKS.DTM.GUI.ParameterControl.ParameterControl (outside host GUI library that can't be
' had here): a row that shows and edits the host parameter whose ID it is given: label (the
' parameter's Name), text box (its Value) and unit (its Unit).
'
' The host hands its parameters over through the shared ParameterSource: a function from a
' parameter ID to the parameter (Nothing when the ID is unknown). A control looks its parameter up
' whenever ParameterId is set and again when its handle is created, and shows the parameter's
' value as it is now whenever the host says its data changed (RefreshValue). Leaving the text box
' after the user changed the shown text writes the text to the parameter's Value and tells the host
' (ParameterEdited). A parameter that the host does not flag ShowToUser is not shown.
Namespace Global.IKS.DTM.GUI.ParameterControl

    Public Class ParameterControl
        Inherits UserControl

        ''' <summary>Set by the host: returns the parameter with the given ID, or Nothing.</summary>
        Public Shared Property ParameterSource As Func(Of String, Global.IKS.DTM.PrivateFunctions.IFunctionArgument)
        ''' <summary>Set by the host: called after the user's text was written to a parameter.</summary>
        Public Shared Property ParameterEdited As Action

        Private m_ParameterId As String = ""
        Private m_Parameter As Global.IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>The value as last shown: a text that differs from it is the user's.</summary>
        Private m_ShownValue As String = ""
        Private m_LabelWidth As Integer = 150
        Private m_UnitWidth As Integer = 50

        Private m_Label As Label
        Private WithEvents m_ValueBox As TextBox
        Private m_UnitLabel As Label

        Public Sub New()
            m_Label = New Label()
            m_Label.TextAlign = ContentAlignment.MiddleLeft
            m_Label.AutoEllipsis = True
            m_ValueBox = New TextBox()
            m_UnitLabel = New Label()
            m_UnitLabel.TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(m_Label)
            Me.Controls.Add(m_ValueBox)
            Me.Controls.Add(m_UnitLabel)
            Me.Size = New Size(400, 25)
            LayoutParts()
        End Sub

#Region "Properties"

        ''' <summary>The ID of the host parameter shown, e.g. "1689".</summary>
        Public Property ParameterId() As String
            Get
                Return m_ParameterId
            End Get
            Set(ByVal value As String)
                m_ParameterId = If(value, "")
                BindParameter()
            End Set
        End Property

        ''' <summary>Width of the label in pixels.</summary>
        Public Property LabelWidth() As Integer
            Get
                Return m_LabelWidth
            End Get
            Set(ByVal value As Integer)
                m_LabelWidth = Math.Max(0, value)
                LayoutParts()
            End Set
        End Property

        ''' <summary>Width of the unit in pixels.</summary>
        Public Property UnitWidth() As Integer
            Get
                Return m_UnitWidth
            End Get
            Set(ByVal value As Integer)
                m_UnitWidth = Math.Max(0, value)
                LayoutParts()
            End Set
        End Property

#End Region

#Region "Binding"

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            BindParameter()
        End Sub

        Private Sub BindParameter()
            m_Parameter = Nothing
            Dim l_Source As Func(Of String, Global.IKS.DTM.PrivateFunctions.IFunctionArgument) = ParameterSource
            If l_Source IsNot Nothing AndAlso m_ParameterId <> "" Then
                m_Parameter = l_Source(m_ParameterId)
            End If
            RefreshValue()
        End Sub

        ''' <summary>Shows the parameter's name, value and unit as they are now; hidden when not flagged ShowToUser.</summary>
        Public Sub RefreshValue()
            If m_Parameter Is Nothing Then
                m_Label.Text = m_ParameterId
                m_ShownValue = ""
                m_ValueBox.Text = ""
                m_UnitLabel.Text = ""
                m_ValueBox.Enabled = False
                Return
            End If
            m_Label.Text = m_Parameter.Name
            m_ShownValue = m_Parameter.Value
            m_ValueBox.Text = m_ShownValue
            m_UnitLabel.Text = m_Parameter.Unit
            m_ValueBox.Enabled = True
            Me.Visible = (m_Parameter.ParameterFlags And Global.IKS.DTM.PrivateFunctions.eArgParamFlags.ShowToUser) <> 0
        End Sub

        ''' <summary>A text the user changed goes to the parameter's Value when the box is left.</summary>
        Private Sub m_ValueBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles m_ValueBox.Validated
            If m_Parameter Is Nothing Then
                Return
            End If
            If m_ValueBox.Text <> m_ShownValue Then
                m_Parameter.Value = m_ValueBox.Text
                RefreshValue()
                If ParameterEdited IsNot Nothing Then
                    ParameterEdited.Invoke()
                End If
            End If
        End Sub

#End Region

#Region "Layout"

        Private Sub LayoutParts()
            If m_UnitLabel Is Nothing Then
                Return
            End If
            Dim l_Height As Integer = Me.ClientSize.Height
            Dim l_LabelWidth As Integer = Math.Min(m_LabelWidth, Me.ClientSize.Width)
            Dim l_UnitWidth As Integer = Math.Min(m_UnitWidth, Math.Max(0, Me.ClientSize.Width - l_LabelWidth))
            Dim l_ValueWidth As Integer = Math.Max(10, Me.ClientSize.Width - l_LabelWidth - l_UnitWidth - 8)
            m_Label.SetBounds(0, 0, l_LabelWidth, l_Height)
            m_ValueBox.SetBounds(l_LabelWidth + 2, Math.Max(0, (l_Height - m_ValueBox.PreferredHeight) \ 2), l_ValueWidth, m_ValueBox.PreferredHeight)
            m_UnitLabel.SetBounds(l_LabelWidth + l_ValueWidth + 6, 0, l_UnitWidth, l_Height)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutParts()
        End Sub

#End Region

    End Class

End Namespace
