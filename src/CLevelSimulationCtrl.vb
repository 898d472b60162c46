Imports System.Globalization
Friend Class CLevelSimulationCtrl

    Private WithEvents m_Parent As CLevelSimulation
    Private m_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment

    'Private Properties
    Private m_UpperTransducerLimit As Double = 0.1
    Private m_LowerTransducerLimit As Double = 0
    Private m_UnitCode As Integer = 0 'Unit code from HART command
    Private m_UnitClass As Integer = 0 'Unit class from HART command
    Private m_SimulationValue As Double = 0
    Private m_NumberFormat As String = "0.###"
    Private m_TankVisualization As CSimulationTankVisualization = Nothing
    Private m_VirtualOffset As Double = 0
    Private m_DirectionInverted As Boolean = False
    Private m_OldSimulationValueInTextBox As String = "0"
    Private m_TextChanged As Boolean = False
    Private m_SupressSimulationValueChanged As Boolean = False
    Private m_SupressUpdateControlForXTimes As Integer = 0
    Private m_DeviceType As Integer

    'Member const
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Private Const NAME_SET As String = "Simulation.Set"

    'Eventhandler definition
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs)

#Region "private member functions"

    ''' <summary>
    ''' a_parent supplies the limits shown by UpdateCtrl, so it must be set before any property
    ''' setter runs.
    ''' </summary>
    Public Sub New(ByVal a_parent As CLevelSimulation, _
                   ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment, _
                   ByVal a_DeviceType As Integer)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_Parent = a_parent
        m_env = a_env
        m_DeviceType = a_DeviceType

        'Add any initialization after the InitializeComponent() call.
        MyInitialize()

    End Sub

    Private Sub MyInitialize()
        Dim l_InitialValue As Double

        ' This runs before the limits are reset below, so it uses the field initialisers 0.1 and
        ' 0. With the bar at 0 the result is the lower limit, 0.
        l_InitialValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA

        CenterControl()

        ' The fields are assigned directly so that no setter calls UpdateCtrl during construction.
        m_UpperTransducerLimit = 100 'Later from reading of 0x42
        m_LowerTransducerLimit = 0 'Later from reading of 0x42
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0
        tbx_SimulationValue.Text = l_InitialValue.ToString(m_NumberFormat)

        m_TankVisualization = New CSimulationTankVisualization(1, m_DeviceType)
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(0, 0, 0, DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        m_TankVisualization.Dock = System.Windows.Forms.DockStyle.Fill
        PanelTankView.Controls.Add(m_TankVisualization)

    End Sub

    Private Sub UpdateCtrl()
        Dim l_InitialValue As Double

        If m_SupressUpdateControlForXTimes <= 0 Then
            ' Linear mapping from bar percent to value. Lower 0, upper 200 and bar 25 give 0 + 200
            ' / 100 * 25 = 50.
            l_InitialValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

            lbl_Unit1.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
            lbl_Unit2.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
            lbl_Unit3.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

            ' The limit boxes show the parent's limits, not this control's own properties.
            tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
            tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
            ' A typed value on the bar's step stays; else the value and its text follow the bar.
            If Math.Abs(m_SimulationValue - l_InitialValue) > (UpperTransducerLimit - LowerTransducerLimit) / 200 Then
                m_SimulationValue = l_InitialValue
                tbx_SimulationValue.Text = l_InitialValue.ToString(m_NumberFormat)
                m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
            End If

            ' The tank graphic is redrawn only when an environment exists and a unit code has been
            ' set.
            If Not m_env Is Nothing And m_UnitCode <> 0 Then
                m_TankVisualization.UpdateTankGraphicLevelOrDistance(tbr_SimulationValue.Value, m_SimulationValue - VirtualOffset, VirtualOffset, DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
            End If
        Else
            m_SupressUpdateControlForXTimes -= 1
        End If
    End Sub

    Private Sub CenterControl()
        Dim l_X As Integer
        ' The division yields a Double that is rounded into the Integer. A width of 524 and a
        ' panel of 523 give 0.5, which rounds to 0.
        l_X = (Me.Width / 2) - (Panel1.Width / 2)
        Panel1.Location = New System.Drawing.Point(l_X, 0)
    End Sub

    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        ' Both ',' and '.' become the current culture's decimal separator, so "1,5" and "1.5"
        ' parse alike. "1.234,5" ends up with two separators, fails to parse and is reverted.
        Return a_str.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function

#End Region

#Region "public member functions"

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)
    End Sub

#End Region

#Region "public properties"

    <System.ComponentModel.Browsable(False)> _
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_UpperTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal value As Double)
            m_LowerTransducerLimit = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal value As Integer)
            m_UnitCode = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal value As Integer)
            m_UnitClass = value
            UpdateCtrl()
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property VirtualOffset() As Double
        Get
            Return m_VirtualOffset
        End Get
        Set(ByVal value As Double)
            m_VirtualOffset = value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
        Set(ByVal value As Integer)
            ' m_TankVisualization is created in MyInitialize, so it exists here. UpdateCtrl does
            ' not read m_DeviceType, so storing it afterwards does not affect the refresh.
            m_TankVisualization.DeviceType = value
            UpdateCtrl()
            m_DeviceType = value
        End Set
    End Property


#End Region

#Region "event handler"

    Private Sub CLevelSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        CenterControl()
    End Sub

    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
        ' A mouse release on the bar notifies the parent; keyboard and wheel moves do so in Scroll.
        RaiseEvent NewSimulationValueAvailable(Me, New System.EventArgs)
    End Sub

    Private Sub tbr_SimulationValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.Scroll
        ' Keyboard and wheel moves are told here, a drag on release. Scroll comes before
        ' ValueChanged, so the value is taken from the slider first.
        If Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            tbr_SimulationValue_ValueChanged(sender, e)
            RaiseEvent NewSimulationValueAvailable(Me, New System.EventArgs)
        End If
    End Sub

    'The user changed the value of the actual trackbar.
    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        Dim l_SimulationValue As Double

        'The m_SupperesSimulationValueChanged flag is used if the value is changed manually. In this case the event is not needed.
        If Not m_SupressSimulationValueChanged Then
            'The value was changed in this DTM.
            'flag was set to FALSE in the sub UpdateSimulationValue() 
            If m_TextChanged Then
                ' Consumes the flag set in UpdateSimulationValue, so the typed value is not
                ' replaced by one recomputed from the rounded bar position.
                m_TextChanged = False
            Else
                'Value was not changed in this DTM or its coming from NE53 or from animation. 
                l_SimulationValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value
                tbx_SimulationValue.Text = l_SimulationValue.ToString(m_NumberFormat)
                m_SimulationValue = l_SimulationValue
                m_TankVisualization.UpdateTankGraphicLevelOrDistance(tbr_SimulationValue.Value, l_SimulationValue - VirtualOffset, VirtualOffset, DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                tbx_SimulationValue.Text = l_SimulationValue.ToString(m_NumberFormat)
                m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
            End If
        End If

        ' Cleared on every call, so the suppression covers exactly one ValueChanged.
        m_SupressSimulationValueChanged = False

    End Sub

    ''' <summary>
    ''' Accepts values within the limits inclusive, then moves the bar and the tank and notifies the
    ''' parent.
    ''' </summary>
    Public Sub UpdateSimulationValue()

        Dim l_EnteredValue As Double = 0
        Dim l_Result As Boolean
        Dim l_ValueInPercent As Double

        'Try to parse the number
        l_Result = Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), l_EnteredValue)

        If l_Result Then
            'The value is a valid number
            'now make -
            'check the upper limit, need to be below
            'check the lower limit, need to be above
            If (UpperTransducerLimit - LowerTransducerLimit) > 0 Then
                If ((l_EnteredValue <= UpperTransducerLimit) And (l_EnteredValue >= LowerTransducerLimit)) Then
                    'set control values and tank
                    m_SimulationValue = l_EnteredValue
                    ' Example: limits 0 and 200 with an entry of 50 gives 25 percent.
                    l_ValueInPercent = ((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit)) * 100
                    ' The percentage is a Double but the track bar position is an Integer, so VB
                    ' rounds it, with halves going to the even number. With limits 0 and 200 and
                    ' an entry of 101, the percentage is 50.5 and the bar moves to 50. Setting the
                    ' bar raises ValueChanged, and m_TextChanged makes that handler keep the typed
                    ' value rather than recompute it from the rounded position.
                    'Set flag to prevent restoring the old value in tbr_SimulationValue_ValueChanged
                    m_TextChanged = True
                    tbr_SimulationValue.Value = l_ValueInPercent
                    m_TextChanged = False
                    If Not m_env Is Nothing And m_UnitCode <> 0 Then
                        m_TankVisualization.UpdateTankGraphicLevelOrDistance(tbr_SimulationValue.Value, m_SimulationValue - VirtualOffset, VirtualOffset, DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                    End If

                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
                    'Notification new sim value available

                    RaiseEvent NewSimulationValueAvailable(Me, New System.EventArgs)
                Else
                    ' Out-of-range text goes back to the last accepted text. An empty box stays
                    ' empty.
                    If (tbx_SimulationValue.Text <> "") Then
                        tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                    End If
                End If
            End If
        Else
            If (tbx_SimulationValue.Text <> "") Then
                tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
            End If
        End If

    End Sub

    'catch the return key and do the action and not refresh the whole screen
    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True 'Marks the event as handled; otherwise the event will be passed one control down.
            e.SuppressKeyPress = True 'Stops the event from being passed to the text box.

            UpdateSimulationValue()
        End If
    End Sub

    Private Sub ButtonSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSet.Click

        'For NE53/NE107 the value from NE53/NE107 must not updated in the text box in case of 
        'an other device type. A workaround over 2 update cycles is neseary to achieve this
        'result.
        m_SupressSimulationValueChanged = True 'Suppress the update (1. cycle)
        ' Each UpdateCtrl call while this counter is above zero only decrements it. The next six
        ' property assignments therefore leave the labels, the limit boxes and m_SimulationValue
        ' untouched.
        m_SupressUpdateControlForXTimes = 6 '(2. cycle)

        ' With both flags set, the ValueChanged from this call clears only the suppression flag;
        ' it is cleared below also when the bar did not move.
        UpdateSimulationValue()
        m_SupressSimulationValueChanged = False

    End Sub

#End Region

End Class
