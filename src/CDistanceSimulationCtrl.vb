Imports System.ComponentModel
Imports DTMLib.Common.PrimFunc
Imports JALDETO.GUI
Imports DALNOTEC.HART.DTMFunctions.HART7
Friend Class CDistanceSimulationCtrl
    Inherits UserControl


    '======================================================================
    '= Private class members
    '======================================================================
    Private WithEvents m_Parent As CDistanceSimulation
    Private m_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment

    'Declaration of private class members
    Private m_UpperTransducerLimit As Double = 100 / 1000
    Private m_LowerTransducerLimit As Double = 0
    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0
    Private m_SimulationValue As Double = 0
    Private m_NumberFormat As String = "0.###"
    Private m_TankVisualization As CSimulationTankVisualization = Nothing
    Private m_VirtualOffset As Double = 0

    'Remember besides old value also old text, because of french simulation value starts with ","
    Private m_OldSimulationValueInTextBox As String = "0"

    'TextChanged event will always be called, when sim value text box is updated, even if this update is done by this class
    'Thus, aftre update trb_SimulationValue_ValueChanged() will be called in order to update also tank visualization
    'This update should be avoided here, since it kills the key_down() method when rising simulation value by one
    'Was not triggered by text changing (until now) -> if TextChanged event comes from this class -> flag will be set
    Private m_TextChanged As Boolean = False

    'If a value update comes from simulation value Textbox, then the Trackbar event ValueChanged() will be called directly after
    'In order to avoid a NewSimulationValueAvailable() event too fast after this event can be supressed with this flag
    Private m_SupressSimulationValueChanged As Boolean = False

    'At application level, there can be updated events while the simulation input value box is focused
    'The value box will then toggle between updated value and user input
    'This can be supressed for the next x events
    Private m_SupressUpdateControlForXTimes As Integer = 0

    'Device
    Private m_DeviceType As Integer '0: ModbusGenericDevice ; other value HRCDevice

    'Names for dictionary
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Private Const NAME_SET As String = "Simulation.Set"

    '======================================================================
    '= Constructor
    '======================================================================
    Public Sub New(ByVal a_parent As CDistanceSimulation, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment, ByVal a_DeviceType As Integer)
        InitializeComponent()
        m_Parent = a_parent
        m_env = a_env
        m_DeviceType = a_DeviceType
        MyInitialize()
    End Sub


    '======================================================================
    '= Named methods
    '======================================================================
    ' PURPOSE: Initiation of the control's measuring unit (mm),
    '          values (0 mm, 100 mm) and description
    ' PARAMS:  void
    ' RETURNS: void
    ' INPUTS:  void
    ' OUTPUTS: void
    Private Sub MyInitialize()
        ' This is computed before the limits are reset below, so it uses the field initial values
        ' (0 and 0.1) and the slider's designer value of 0. The inverted position is then 100,
        ' which gives 0.1.
        Dim l_VisualizationValue As Double = m_LowerTransducerLimit + (m_UpperTransducerLimit - m_LowerTransducerLimit) / 100 * GetInvertTrackBarValue()
        'initialize work area color
        Me.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA

        'Center control
        CenterControl()

        'Initialise controls variables
        m_UpperTransducerLimit = 100
        m_LowerTransducerLimit = 0
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0

        tbx_SimulationValue.Text = l_VisualizationValue.ToString(m_NumberFormat)

        'Init tank visual
        m_TankVisualization = New CSimulationTankVisualization(2, m_DeviceType)
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(0, 0, 0, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        m_TankVisualization.Dock = DockStyle.Fill

        PanelTankView.Controls.Add(m_TankVisualization)

        ' This raises ValueChanged, which reads m_TankVisualization. The tank must therefore be
        ' created first. With Value 100 the inverted position is 0, so the text box shows the
        ' lower limit.
        tbr_SimulationValue.Value = 100
    End Sub

    Private Sub UpdateCtrl()
        Dim l_VisualizationValue As Double = m_LowerTransducerLimit + (m_UpperTransducerLimit - m_LowerTransducerLimit) / 100 * GetInvertTrackBarValue()

        ' While the counter is above zero, each call only counts down, and labels, limits and the
        ' tank are left untouched. The Set button loads it with 6.
        If m_SupressUpdateControlForXTimes <= 0 Then

            lbl_Unit1.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
            lbl_Unit2.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
            lbl_Unit3.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

            ' These boxes show the parent's limits, not this control's own fields.
            tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
            tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)

            ' The value is recomputed from the slider position, and the text with it, unless it
            ' lies on the slider's step. For example, with limits 0..200, a typed 50.3 gives
            ' CInt(25.15) = 25, the step of 50, and stays.
            If Math.Abs(m_SimulationValue - l_VisualizationValue) > (m_UpperTransducerLimit - m_LowerTransducerLimit) / 200 Then
                m_SimulationValue = l_VisualizationValue
                tbx_SimulationValue.Text = l_VisualizationValue.ToString(m_NumberFormat)
                m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
            End If

            ' The tank is redrawn only when an environment is present and a unit code other than 0
            ' is set.
            If Not m_env Is Nothing And m_UnitCode <> 0 Then
                m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - m_VirtualOffset, m_VirtualOffset, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
            End If
        Else
            m_SupressUpdateControlForXTimes -= 1
        End If


    End Sub

    Private Sub CenterControl()
        ' The result is negative when this control is narrower than Panel1.
        Dim l_X As Integer = CInt(Me.Width / 2 - Panel1.Width / 2)
        Panel1.Location = New Point(l_X, 0)
    End Sub
    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        ' Both "," and "." become the culture's decimal separator, so "1,5" and "1.5" both parse.
        ' A value that also has a thousands separator, such as "1.234,5", ends up with two
        ' separators and fails to parse.
        Return a_str.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        'LOOKUPTABLE
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)
    End Sub

    '======================================================================
    '= Properties
    '======================================================================
    <Browsable(False)> _
    Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_UpperTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property

    <Browsable(False)> _
    Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_LowerTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property

    <Browsable(False)> _
    Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal value As Integer)
            m_UnitCode = value
            UpdateCtrl()
        End Set
    End Property

    <Browsable(False)> _
    Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal value As Integer)
            m_UnitClass = value
            UpdateCtrl()
        End Set
    End Property

    <Browsable(False)> _
    ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property

    <Browsable(False)> _
    Property VirtualOffset() As Double
        Get
            Return m_VirtualOffset
        End Get
        Set(ByVal value As Double)
            m_VirtualOffset = value
            UpdateCtrl()
        End Set
    End Property

    <Browsable(False)> _
    Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
        Set(ByVal value As Integer)
            ' UpdateCtrl runs before m_DeviceType is stored, so only the tank sees the new type
            ' during this update.
            m_TankVisualization.DeviceType = value
            UpdateCtrl()
            m_DeviceType = value
        End Set
    End Property

    ' Create events
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)


    '======================================================================
    '= Event handlers
    '======================================================================
    Private Sub CDistanceSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        CenterControl()
    End Sub


    ''' <summary>
    ''' Dragging updates the text and the tank on every step. The host is told when the mouse
    ''' is released, or on a keyboard or wheel move, because ValueChanged raises no event.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
        RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
    End Sub

    Private Sub tbr_SimulationValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.Scroll
        If Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            ' Scroll comes before ValueChanged, so the value is taken from the slider first.
            tbr_SimulationValue_ValueChanged(sender, e)
            RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' With Minimum 0 and Maximum 100, this is 100 - Value. For example, Value 75 gives 25.
    ''' </summary>
    Private Function GetInvertTrackBarValue() As Integer
        Return tbr_SimulationValue.Maximum - tbr_SimulationValue.Value + tbr_SimulationValue.Minimum
    End Function

    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        'Value Changes by trackbar, event is sent to the outside world, while mouse button is pushed. 
        If Not m_SupressSimulationValueChanged Then

            'If changes is not based on trackbar, do not update simulation value and do not raise event 
            If m_TextChanged Then
                m_TextChanged = False
            Else
                ' Maps the position 0..100 onto the limits. For example, with limits 0..200 and
                ' position 25, 0 + 200/100*25 = 50.
                Dim l_VisualizationValue As Double = m_LowerTransducerLimit + (m_UpperTransducerLimit - m_LowerTransducerLimit) / 100 * GetInvertTrackBarValue()

                tbx_SimulationValue.Text = l_VisualizationValue.ToString(m_NumberFormat)
                m_SimulationValue = l_VisualizationValue
                m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), l_VisualizationValue - m_VirtualOffset, m_VirtualOffset, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                tbx_SimulationValue.Text = l_VisualizationValue.ToString(m_NumberFormat)

                'Remember update
                m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
            End If
        End If

        'The value changed event was comming from tbr_SimulationValue_ValueChanged(); Supression flag can be reset now
        m_SupressSimulationValueChanged = False

    End Sub

    Public Sub UpdateSimulationValue()
        'Value Changes by textbox, event is not sent to the outside world
        Dim l_NewSimulationValue As Double = 0
        ' If parsing fails, non-empty text is reverted to the last accepted text. Empty text is
        ' left as it is, and no event is raised.
        If Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), l_NewSimulationValue) Then
            ' If the span is zero or negative, nothing is applied and no event is raised.
            If (m_UpperTransducerLimit - m_LowerTransducerLimit > 0) Then
                'Are the set values in between given limits?
                If (l_NewSimulationValue <= m_UpperTransducerLimit And l_NewSimulationValue >= m_LowerTransducerLimit) Then
                    m_SimulationValue = l_NewSimulationValue
                    ' The slider runs inverted: its top (Value 100) is the lower limit. For
                    ' example, with limits 0..200 and 50 typed, 50/200*100 = 25, so Value becomes
                    ' 75. Setting Value raises ValueChanged synchronously, and the m_TextChanged
                    ' flag set above stops that handler from overwriting the typed text.
                    m_TextChanged = True
                    tbr_SimulationValue.Value = 100 - CInt((m_SimulationValue - m_LowerTransducerLimit) / (m_UpperTransducerLimit - m_LowerTransducerLimit) * 100)
                    m_TextChanged = False

                    'Update Tank visual
                    If Not m_env Is Nothing And m_UnitCode <> 0 Then
                        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - m_VirtualOffset, m_VirtualOffset, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                    End If

                    ' Update visible last value (necessary for e.g. comma at end of french simulation value)
                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
                    ' RAISE EVENT
                    RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
                ElseIf (tbx_SimulationValue.Text <> "") Then
                    ' A value outside the limits is rejected by restoring the last accepted text.
                    tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                    Exit Sub
                End If
            End If

        ElseIf (tbx_SimulationValue.Text <> "") Then
            tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
            Exit Sub
        End If
    End Sub


    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            'Enter key has been pressed in text box > Apply textbox content as simulation value
            e.Handled = True
            ' Enter only applies the value. Suppressing the key press keeps it out of the text
            ' box.
            e.SuppressKeyPress = True
            UpdateSimulationValue()
        End If
    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        ' Both flags must be set before UpdateSimulationValue. The slider's ValueChanged then
        ' skips its work and clears the first flag itself.
        m_SupressSimulationValueChanged = True
        m_SupressUpdateControlForXTimes = 6
        UpdateSimulationValue()
        m_SupressSimulationValueChanged = False
    End Sub

End Class
