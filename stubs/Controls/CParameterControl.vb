' Stand-in for JALDETO.GUI.Controls.CParameterControl (outside GUI framework that can't be had here):
' one parameter row: caption, value box and unit. The value is shown with the printf format in Edit,
' multiplied by Conversion. A row bound to an argument (FuncArg) takes its caption, value and unit
' from it; when it is not Locked, a value typed in is written back to that argument.
Namespace Global.JALDETO.GUI.Controls

    Public Class CParameterControl
        Inherits UserControl

        ''' <summary>How the row shows itself.</summary>
        Public Enum e_ParamType
            ''' <summary>A value row: white value box.</summary>
            edtImportanceContainer
            ''' <summary>A status row: the value box is coloured by DataState.</summary>
            edtStatusContainer
        End Enum

        ''' <summary>The state of the shown value; -1 = not known yet.</summary>
        Public Enum e_DataState
            dsUndefined = -1
            dsValid = 0
            dsChanged = 1
            dsInvalid = 2
        End Enum

        Private WithEvents m_ValueBox As TextBox
        Private m_CaptionLabel As Label
        Private m_UnitLabel As Label

        Private m_CaptionKey As String = ""
        Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
        Private m_ControlType As e_ParamType = e_ParamType.edtImportanceContainer
        Private m_Conversion As Double = 1.0
        Private m_Edit As String = ""
        Private m_Splitter1Pos As Integer = 40
        Private m_Splitter2Pos As Integer = 12
        Private m_DataState As e_DataState = e_DataState.dsUndefined
        Private m_DblValue As Double = Double.NaN
        Private m_AppEnv As Global.IKS.DTM.PrivateFunctions.IAppEnvironment
        Private m_FuncArg As Global.IKS.DTM.PrivateFunctions.IFunctionArgument

        Public Sub New()
            m_CaptionLabel = New Label()
            m_CaptionLabel.TextAlign = ContentAlignment.MiddleLeft
            m_CaptionLabel.AutoEllipsis = True
            m_ValueBox = New TextBox()
            m_ValueBox.TextAlign = HorizontalAlignment.Right
            m_UnitLabel = New Label()
            m_UnitLabel.TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(m_CaptionLabel)
            Me.Controls.Add(m_ValueBox)
            Me.Controls.Add(m_UnitLabel)
            Me.Size = New Size(400, 24)
            LayoutParts()
            ShowState()
        End Sub

#Region "Properties"

        ''' <summary>The caption (a dictionary key or text; SetLanguage translates it).</summary>
        Public Property Caption() As String
            Get
                Return m_CaptionKey
            End Get
            Set(ByVal value As String)
                m_CaptionKey = If(value, "")
                ShowCaption()
            End Set
        End Property

        Public Property ControlType() As e_ParamType
            Get
                Return m_ControlType
            End Get
            Set(ByVal value As e_ParamType)
                m_ControlType = value
                ShowState()
            End Set
        End Property

        ''' <summary>Factor from the argument's value to the shown value.</summary>
        Public Property Conversion() As Double
            Get
                Return m_Conversion
            End Get
            Set(ByVal value As Double)
                m_Conversion = value
                ShowValue()
            End Set
        End Property

        ''' <summary>printf format of the shown value, e.g. "%.3f"; empty = as the number is.</summary>
        Public Property Edit() As String
            Get
                Return m_Edit
            End Get
            Set(ByVal value As String)
                m_Edit = If(value, "")
                ShowValue()
            End Set
        End Property

        ''' <summary>Width of the caption, in percent of the row.</summary>
        Public Property Splitter1Pos() As Integer
            Get
                Return m_Splitter1Pos
            End Get
            Set(ByVal value As Integer)
                m_Splitter1Pos = Math.Max(0, Math.Min(100, value))
                LayoutParts()
            End Set
        End Property

        ''' <summary>Width of the unit, in percent of the row.</summary>
        Public Property Splitter2Pos() As Integer
            Get
                Return m_Splitter2Pos
            End Get
            Set(ByVal value As Integer)
                m_Splitter2Pos = Math.Max(0, Math.Min(100, value))
                LayoutParts()
            End Set
        End Property

        ''' <summary>Longest text the value box takes.</summary>
        Public Property StringLength() As Integer
            Get
                Return m_ValueBox.MaxLength
            End Get
            Set(ByVal value As Integer)
                m_ValueBox.MaxLength = Math.Max(0, value)
            End Set
        End Property

        Public Property Unit() As String
            Get
                Return m_UnitLabel.Text
            End Get
            Set(ByVal value As String)
                m_UnitLabel.Text = If(value, "")
            End Set
        End Property

        ''' <summary>The host environment; it reports a value that can't be taken.</summary>
        Public Property AppEnv() As Global.IKS.DTM.PrivateFunctions.IAppEnvironment
            Get
                Return m_AppEnv
            End Get
            Set(ByVal value As Global.IKS.DTM.PrivateFunctions.IAppEnvironment)
                m_AppEnv = value
            End Set
        End Property

        ''' <summary>The bound argument: caption, value and unit are taken from it.</summary>
        Public Property FuncArg() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument
            Get
                Return m_FuncArg
            End Get
            Set(ByVal value As Global.IKS.DTM.PrivateFunctions.IFunctionArgument)
                m_FuncArg = value
                If m_FuncArg IsNot Nothing Then
                    m_CaptionKey = If(m_FuncArg.Name, "")
                    ShowCaption()
                    Me.Unit = m_FuncArg.Unit
                    Dim l_Value As Double
                    If Double.TryParse(If(m_FuncArg.Value, "").Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, l_Value) Then
                        m_DblValue = m_FuncArg.DoubleValue
                        ShowValue()
                    Else
                        m_DblValue = Double.NaN
                        m_ValueBox.Text = If(String.IsNullOrEmpty(m_FuncArg.DisplayValue), m_FuncArg.Value, m_FuncArg.DisplayValue)
                    End If
                End If
            End Set
        End Property

        Public Property DataState() As e_DataState
            Get
                Return m_DataState
            End Get
            Set(ByVal value As e_DataState)
                m_DataState = value
                ShowState()
            End Set
        End Property

        ''' <summary>True: read-only.</summary>
        Public Property Locked() As Boolean
            Get
                Return m_ValueBox.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_ValueBox.ReadOnly = value
                ShowState()
            End Set
        End Property

        ''' <summary>The value (before Conversion); shown with Edit.</summary>
        Public Property DblValue() As Double
            Get
                Return m_DblValue
            End Get
            Set(ByVal value As Double)
                m_DblValue = value
                ShowValue()
            End Set
        End Property

#End Region

        ''' <summary>Translates the caption with the translator given (kept for later caption changes).</summary>
        Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
            m_Translator = a_Translator
            ShowCaption()
        End Sub

#Region "Showing"

        Private Sub ShowCaption()
            If m_Translator IsNot Nothing AndAlso m_CaptionKey <> "" Then
                m_CaptionLabel.Text = m_Translator.GetEntry(m_CaptionKey)
            Else
                m_CaptionLabel.Text = m_CaptionKey
            End If
        End Sub

        Private Sub ShowValue()
            If Double.IsNaN(m_DblValue) Then
                Return
            End If
            m_ValueBox.Text = IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(m_Edit, m_DblValue * m_Conversion)
        End Sub

        Private Sub ShowState()
            Dim l_Back As Color = If(m_ValueBox.ReadOnly, SystemColors.Control, SystemColors.Window)
            If m_ControlType = e_ParamType.edtStatusContainer OrElse m_DataState <> e_DataState.dsUndefined Then
                Select Case m_DataState
                    Case e_DataState.dsValid
                        l_Back = Color.FromArgb(200, 240, 200)
                    Case e_DataState.dsChanged
                        l_Back = Color.FromArgb(255, 245, 180)
                    Case e_DataState.dsInvalid
                        l_Back = Color.FromArgb(250, 200, 200)
                End Select
            End If
            m_ValueBox.BackColor = l_Back
        End Sub

        Private Sub LayoutParts()
            If m_ValueBox Is Nothing Then
                Return
            End If
            Dim l_Width As Integer = Me.ClientSize.Width
            Dim l_CaptionWidth As Integer = l_Width * m_Splitter1Pos \ 100
            Dim l_UnitWidth As Integer = l_Width * m_Splitter2Pos \ 100
            Dim l_ValueWidth As Integer = Math.Max(10, l_Width - l_CaptionWidth - l_UnitWidth - 8)
            Dim l_Height As Integer = Me.ClientSize.Height
            m_CaptionLabel.SetBounds(0, 0, l_CaptionWidth, l_Height)
            m_ValueBox.SetBounds(l_CaptionWidth + 2, Math.Max(0, (l_Height - m_ValueBox.PreferredHeight) \ 2), l_ValueWidth, m_ValueBox.PreferredHeight)
            m_UnitLabel.SetBounds(l_CaptionWidth + l_ValueWidth + 6, 0, l_UnitWidth, l_Height)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutParts()
        End Sub

#End Region

#Region "Editing"

        ''' <summary>A value typed into an unlocked row goes to the bound argument when the box is left.</summary>
        Private Sub m_ValueBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles m_ValueBox.Validated
            If m_ValueBox.ReadOnly OrElse m_FuncArg Is Nothing Then
                Return
            End If
            Dim l_Text As String = m_ValueBox.Text.Trim()
            If Double.IsNaN(m_DblValue) Then
                ' A text parameter.
                If l_Text <> m_FuncArg.Value Then
                    m_FuncArg.Value = l_Text
                    Me.DataState = e_DataState.dsChanged
                End If
                Return
            End If
            Dim l_Value As Double
            If Double.TryParse(l_Text.Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, l_Value) AndAlso m_Conversion <> 0 Then
                m_DblValue = l_Value / m_Conversion
                m_FuncArg.DoubleValue = m_DblValue
                Me.DataState = e_DataState.dsChanged
                ShowValue()
            Else
                If m_AppEnv IsNot Nothing Then
                    m_AppEnv.ShowMessage("'" & l_Text & "' is not a number.", m_CaptionLabel.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End If
                ShowValue()
            End If
        End Sub

#End Region

    End Class

End Namespace
