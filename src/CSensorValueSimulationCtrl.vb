' Shows a sensor value to simulate as both a slider and a text box, and draws it in a tank
' graphic. Slider positions map linearly onto the range between the lower and upper transducer
' limits, one hundredth of the range per step. Values typed and confirmed with Enter or the Set
' button are parsed, checked against the range and pushed back onto the slider. The m_TextChanged
' flag stops the slider change caused by a typed value from overwriting the typed text. Accepted
' values land in m_SimulationValue, and NewSimulationValueAvailable tells the owner to read
' SimulationValue.
Imports DALNOTEC.HART.DTMFunctions.HART7

Partial Friend Class CSensorValueSimulationCtrl

    ''' <summary>
    ''' UpdateCtrl shows this owner's limits in the limit boxes, while the value mapping uses this
    ''' control's own limit fields.
    ''' </summary>
    Private WithEvents m_Parent As CSensorValueSimulation
    Dim m_env As IKS.DTM.PrivateFunctions.IAppEnvironment

    Dim m_UpperTransducerLimit As Double = 0.1
    Dim m_LowerTransducerLimit As Double = 0.0
    Dim m_UnitCode As Integer = 0
    Dim m_UnitClass As Integer = 0
    Dim m_SimulationValue As Double = 0.0
    ''' <summary>
    ''' Up to three decimals with trailing zeros dropped, e.g. 1.23456 shows as 1.235 and 2.5 as
    ''' 2.5.
    ''' </summary>
    Dim m_NumberFormat As String = "0.###"

    Dim m_TankVisualization As CSimulationTankVisualization = Nothing
    Dim m_VirtualOffset As Double = 0.0

    ''' <summary>
    ''' Last text the control accepted or produced, restored when typed text fails to parse or lies
    ''' outside the limits.
    ''' </summary>
    Dim m_OldSimulationValueInTextBox As String = "0"
    ''' <summary>
    ''' Set by UpdateSimulationValue while it moves the slider so the resulting ValueChanged leaves
    ''' the typed text alone; that handler clears it again.
    ''' </summary>
    Dim m_TextChanged As Boolean = False
    Dim m_DeviceType As Integer

    ''' <summary>
    ''' Translator keys read by SetLanguage.
    ''' </summary>
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Private Const NAME_SET As String = "Simulation.Set"

    Public Sub New(ByVal a_parent As CSensorValueSimulation,
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment,
                   ByVal a_DeviceType As Integer)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_Parent = a_parent
        m_env = a_env
        m_DeviceType = a_DeviceType

        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' Computed from the limits as they stand before the reset below.
        Dim value As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * GetInvertTrackBarValue()
        BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA
        CenterControl()
        m_UpperTransducerLimit = 100.0
        m_LowerTransducerLimit = 0.0
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0.0

        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)

        m_TankVisualization = New CSimulationTankVisualization(4, m_DeviceType)
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(0.0, 0.0, 0.0, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        m_TankVisualization.Dock = DockStyle.Fill
        PanelTankView.Controls.Add(m_TankVisualization)

        ' With Maximum 100 this puts the inverted position at Minimum; if Value changes,
        ' ValueChanged rewrites the text box and tank from the reset limits.
        tbr_SimulationValue.Value = 100
    End Sub

    Private Sub UpdateCtrl()
        ' With limits 0 and 10 and inverted position 42, value is 0 + 0.1 * 42 = 4.2.
        Dim value As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * GetInvertTrackBarValue()
        lbl_Unit1.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
        ' A limit or unit change replaces a typed value with the value taken from the slider
        ' position, unless the typed value lies on the slider's step.
        If Math.Abs(m_SimulationValue - value) > (UpperTransducerLimit - LowerTransducerLimit) / 200.0 Then
            ' Tolerance is half a slider step: with limits 0 and 10 it is 0.05, so a stored 4.23
            ' beside a slider value of 4.2 is kept, but after the upper limit moves to 20 the
            ' slider gives 8.4 and replaces it.
            m_SimulationValue = value
            tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If
        ' The tank receives the inverted slider position, a percentage of the range, alongside the
        ' absolute value.
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - 0.0, 0.0, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
    End Sub

    Private Sub CenterControl()
        ' Half the spare width: a 400 wide control with a 300 wide panel gives x = 50; a wider
        ' panel gives a negative x.
        Dim x As Integer = CInt((Width / 2.0) - (Panel1.Width / 2.0))
        Panel1.Location = New Point(x, 0)
    End Sub

    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        ' Comma and point both become the current culture's decimal separator, so "1,5" and "1.5"
        ' both parse as 1.5, and a thousands separator is read as a decimal separator too.
        Return a_str.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function

    'update the strings in this control, e.g. for a new language
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)
    End Sub


#Region "Properties"
    <System.ComponentModel.Browsable(False)>
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_UpperTransducerLimit = value
            ' Each limit, unit or device setter redraws through UpdateCtrl, once per property set.
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_LowerTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal value As Integer)
            m_UnitCode = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal value As Integer)
            m_UnitClass = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
        Set(ByVal value As Integer)
            ' UpdateCtrl does not read m_DeviceType, so storing the field after the redraw does
            ' not change it.
            m_TankVisualization.DeviceType = value
            UpdateCtrl()
            m_DeviceType = value
        End Set
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised on slider release, keyboard or wheel moves and accepted typed values; handlers read
    ''' SimulationValue.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Callbacks"
    Private Sub CSensorValueSimulationCtrl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        CenterControl()
    End Sub
#End Region

    ''' <summary>
    ''' Dragging is announced only on mouse release. Keyboard and wheel moves are announced in
    ''' Scroll.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
        ' Raised on every release over the slider, even when the thumb did not move.
        RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
    End Sub

    Private Sub tbr_SimulationValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.Scroll
        ' Keyboard and wheel moves are told here, a drag on release. Scroll comes before
        ' ValueChanged, so the value is taken from the slider first.
        If Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            tbr_SimulationValue_ValueChanged(sender, e)
            RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
        End If
    End Sub

    Private Function GetInvertTrackBarValue() As Integer
        ' With Minimum 0 and Maximum 100, Value 30 gives 70, so a smaller Value means a larger
        ' simulation value.
        Return tbr_SimulationValue.Maximum - tbr_SimulationValue.Value + tbr_SimulationValue.Minimum
    End Function


    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        'if true, do nothing
        If (m_TextChanged = True) Then
            m_TextChanged = False
            Exit Sub
        End If

        Dim value As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * GetInvertTrackBarValue()

        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)

        m_SimulationValue = value
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), value - 0.0, 0.0, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
        m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
    End Sub

    Public Sub UpdateSimulationValue()
        ' Cleared again at the end, which also covers the case where Value does not change and
        ' ValueChanged never runs.
        m_TextChanged = True
        Dim value As Double = 0.0
        'if parsing OK continue
        If (Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), value)) Then
            'check limits
            If ((UpperTransducerLimit - LowerTransducerLimit) > 0.0) Then
                'valid range
                If ((value <= UpperTransducerLimit) And (value >= LowerTransducerLimit)) Then
                    m_SimulationValue = value
                    ' Rounds to the nearest percent of the range and inverts it for a 0 to 100
                    ' slider: with limits 0 and 10, 4.26 gives 42.6, CInt makes 43 and Value
                    ' becomes 57, while m_SimulationValue keeps 4.26.
                    tbr_SimulationValue.Value = 100 - CInt((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit) * 100.0)
                    ' Here the tank is redrawn only when an environment is present and the unit
                    ' code is nonzero.
                    If ((Not m_env Is Nothing) And (Not m_UnitCode = 0)) Then
                        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - 0.0, 0.0, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                    End If
                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text

                    'raise event
                    RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
                Else
                    ' Out-of-range input, limits included as valid, reverts to the last accepted
                    ' text.
                    If (tbx_SimulationValue.Text <> "") Then
                        tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                    End If
                End If
            End If
        Else
            'if text is entirely removed, reset control
            If (tbx_SimulationValue.Text <> "") Then
                ' Unparseable text reverts the same way; empty text is kept and no event is
                ' raised.
                tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
            End If
        End If
        m_TextChanged = False
    End Sub

    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        ' Enter commits the typed value; suppressing the key press keeps it from reaching the text
        ' box.
        If (e.KeyCode = Keys.Return) Then
            e.Handled = True
            e.SuppressKeyPress = True
            UpdateSimulationValue()
        End If
    End Sub

    Private Sub ButtonSet_Click(sender As Object, e As EventArgs) Handles ButtonSet.Click
        ' Same path as pressing Enter in the text box.
        UpdateSimulationValue()
    End Sub
End Class
