' Provides a simulation panel where a value is picked on a slider or typed into a text box, drawn
' on a tank graphic, and announced to the host through NewSimulationValueAvailable. The slider
' position is read inverted and mapped linearly onto the range from the lower to the upper limit.
' A typed value takes the reverse path: it is checked against that range and turned into a slider
' position. Both paths write m_SimulationValue, which the host reads through SimulationValue. The
' m_TextChanged flag keeps a typed value from being overwritten by the slider's rounded one, and
' changing a limit, the unit or the device type relabels the control and may move the value back
' onto the slider.
Option Strict On
Option Explicit On
Imports System.Math
Imports JALDETO.GUI
Imports DALNOTEC.HART.DTMFunctions.HART7
Friend Class CUllageVolumeMassLengthSimulationCtrl

#Region "Fields"
    Private WithEvents m_Parent As CUllageVolumeMassLengthSimulation  'Parent control (to get values / report changes)
    Private m_env As IKS.DTM.PrivateFunctions.IAppEnvironment       'DTM application environment
    Private m_UpperTransducerLimit As Double = 0.1                  'Maximum value of the simulation range
    Private m_LowerTransducerLimit As Double = 0.0                  'Minimal value of the simulation range
    Private m_UnitCode As Int32 = 0                                 'Unit of the value
    Dim m_UnitClass As Int32 = 0
    Private m_SimulationValue As Double = 0.0                       'Value to be simulated
    Private m_NumberFormat As String = "0.###"
    Private m_TankVisualization As CSimulationTankVisualization = Nothing
    Private m_VirtualOffset As Double = 0.0
    Private m_DirectionInverted As Boolean = False
    ''' <summary>
    ''' Last text taken from the slider or from a valid entry; it is restored when a typed entry
    ''' fails to parse or lies outside the limits.
    ''' </summary>
    Private m_OldSimulationValueInTextBox As String = "0"
    ''' <summary>
    ''' Set while UpdateSimulationValue moves the slider, so the ValueChanged event that follows
    ''' does not recompute the value from the slider position.
    ''' </summary>
    Private m_TextChanged As Boolean = False
    Private m_DeviceTYpe As Integer
    'Resource names
    Const NAME_MIN As String = "HARTLib.Min"
    Const NAME_MAX As String = "HARTLib.Max"
    Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Const NAME_SET As String = "Simulation.Set"
#End Region

    ''' <summary>
    ''' Subtracted from every value handed to the tank graphic; at 0 the graphic gets the simulation
    ''' value unchanged.
    ''' </summary>
    Const FIX_VIRTUEL_OFFSET_ZERO As Double = 0.0#

#Region "Constructor"
    Public Sub New(ByVal a_parent As CUllageVolumeMassLengthSimulation, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_DeviceType As Integer)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu
        m_Parent = a_parent
        m_env = a_env
        m_DeviceTYpe = a_DeviceType
        ' Runs only after the parent, environment and device type are stored, because it builds
        ' the tank graphic with the device type and the environment's unit text.
        MyInitialize()
    End Sub
#End Region

#Region "Private methods"

    Private Sub MyInitialize()
        Dim TransducerValue As Double
        ' Computed before the limits below are assigned, so it uses the field initializers (0 to
        ' 0.1) and the slider's position at this moment.
        TransducerValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * (GetInvertTrackBarValue())
        Me.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA
        CenterControl()
        'Initialize members
        m_UpperTransducerLimit = 100.0
        m_LowerTransducerLimit = 0.0
        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0.0

        Me.tbx_SimulationValue.Text = TransducerValue.ToString(m_NumberFormat)
        m_TankVisualization = New CSimulationTankVisualization(4, m_DeviceTYpe)
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(0, 0, 0, HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        m_TankVisualization.Dock = DockStyle.Fill
        PanelTankView.Controls.Add(m_TankVisualization)

        ' The inverted position is Maximum - 100 + Minimum, which is 0 on a 0 to 100 slider and so
        ' means the lower limit; if this changes the value, ValueChanged refreshes the text and
        ' the graphic.
        Me.tbr_SimulationValue.Value = 100
    End Sub
    Private Sub UpdateCtrl()
        Dim TransducerValue As Double
        ' Each slider step is one hundredth of the range, e.g. limits 0 and 20 with inverted
        ' position 70 give 14.
        TransducerValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * (GetInvertTrackBarValue())
        lbl_Unit1.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        ' The limit boxes show the parent's limits, not this control's own limit fields.
        Me.tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        Me.tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
        ' Changing a limit, unit or device type resets the value to the slider position on the new
        ' range, unless the typed value lies on the slider's step.
        If Math.Abs(m_SimulationValue - TransducerValue) > (UpperTransducerLimit - LowerTransducerLimit) / 200 Then
            m_SimulationValue = TransducerValue
            tbx_SimulationValue.Text = TransducerValue.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = Me.tbx_SimulationValue.Text
        End If
        ' Draws m_SimulationValue, so a kept typed value is shown rather than the slider's rounded
        ' value.
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - FIX_VIRTUEL_OFFSET_ZERO, 0, HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
    End Sub
    ''' <summary>
    ''' Sets the left position of the control to make it central in the parent container
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CenterControl()
        ' Half the width difference; a control narrower than Panel1 gives a negative X, and CType
        ' rounds any half pixel.
        Dim PosX As Int32 = CType(Me.Width / 2 - Me.Panel1.Width / 2, Int32)
        Me.Panel1.Location = New System.Drawing.Point(PosX, 0)
    End Sub
    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        ' Both ',' and '.' become the current culture's decimal separator, so a value typed with
        ' either mark parses.
        Return a_str.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Sets the language entries
    ''' </summary>
    ''' <param name="a_Translator"></param>
    ''' <remarks></remarks>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        ' Each text is looked up by its resource key in the translator.
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)
    End Sub
#End Region

#Region "Public properties"
    <ComponentModel.Browsable(False)> _
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_UpperTransducerLimit = Value
            ' Every setter refreshes the labels, limit boxes and graphic at once, so a host
            ' setting both limits triggers two refreshes.
            UpdateCtrl()
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_LowerTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property UnitCode() As Int32
        Get
            Return m_UnitCode
        End Get
        Set(ByVal Value As Int32)
            m_UnitCode = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
Public Property UnitClass() As Int32
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As Int32)
            m_UnitClass = Value
            UpdateCtrl()
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
Public Property DeviceType() As Int32
        Get
            Return m_DeviceTYpe
        End Get
        Set(ByVal Value As Int32)
            ' The graphic gets the new type before UpdateCtrl runs; UpdateCtrl does not read
            ' m_DeviceTYpe, so storing the field afterwards does not change its result.
            m_TankVisualization.DeviceType = Value
            UpdateCtrl()
            m_DeviceTYpe = Value
        End Set
    End Property
#End Region

#Region "Public Events"
    ''' <summary>
    ''' Raised only after m_SimulationValue holds the new value, so handlers can read
    ''' SimulationValue.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Event handling"
    Private Sub CUllageVolumeMassLengthSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Keeps Panel1 centred whenever the control is resized.
        CenterControl()
    End Sub
    ''' <summary>
    ''' Releasing the mouse, the Set button, Enter, and keyboard or wheel moves (in Scroll) notify the
    ''' host. Dragging raises nothing until the release.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
        'Simulation value changed on the slider
        RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
    End Sub
    Private Sub tbr_SimulationValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.Scroll
        ' Keyboard and wheel moves are told here, a drag on release. Scroll comes before
        ' ValueChanged, so the value is taken from the slider first.
        If Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            ' The ValueChanged event that arrives later computes the same value from the same
            ' slider position, so handling it twice changes nothing.
            tbr_SimulationValue_ValueChanged(sender, e)
            RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
        End If
    End Sub
    ''' <summary>
    ''' Returns a value that is inverted to the actual value of the trackbar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetInvertTrackBarValue() As Int32

        ' Mirrors the slider range, e.g. with Minimum 0 and Maximum 100 a Value of 30 gives 70.
        Return tbr_SimulationValue.Maximum - tbr_SimulationValue.Value + tbr_SimulationValue.Minimum

    End Function

    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        Dim TransducerValue As Double
        ' Skips exactly one change caused by UpdateSimulationValue and clears the flag, so the
        ' next real slider move is handled again.
        If m_TextChanged Then
            m_TextChanged = False
            Exit Sub
        End If
        TransducerValue = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * (GetInvertTrackBarValue())
        tbx_SimulationValue.Text = TransducerValue.ToString(m_NumberFormat)
        m_SimulationValue = TransducerValue
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), TransducerValue - FIX_VIRTUEL_OFFSET_ZERO, 0, HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        tbx_SimulationValue.Text = TransducerValue.ToString(m_NumberFormat)
        m_OldSimulationValueInTextBox = Me.tbx_SimulationValue.Text
    End Sub
    ''' <summary>
    ''' Checks the value entered in the textbox field and updates the screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateSimulationValue()
        ' Set before the slider is moved, because assigning its Value raises ValueChanged right
        ' away.
        m_TextChanged = True
        Dim Result As Double = 0.0
        Dim SafePositioning As Int32
        'PrepareStringForParsing
        If Double.TryParse(PrepareStringForParsing(Me.tbx_SimulationValue.Text), Result) Then
            'Is it bigger than 0
            If Me.UpperTransducerLimit - Me.LowerTransducerLimit > 0.0 Then
                ' Reached only when the upper limit exceeds the lower one; otherwise any entry
                ' stays as typed, with no change and no event. An out-of-range entry brings back
                ' the last accepted text, while an empty box stays empty.
                If Result <= UpperTransducerLimit And Result >= LowerTransducerLimit Then

                    m_SimulationValue = Result
                    'Calculate number value for trackbar
                    SafePositioning = 100 - CType((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit) * 100, Int32)

                    ' Example: limits 0 and 20 and a typed 5 give 25 percent, position 75 and
                    ' inverted position 25, which maps back to 5; CType rounds half to even, so
                    ' 25.5 percent becomes 26.
                    Me.tbr_SimulationValue.Value = SafePositioning
                    ' The graphic is redrawn only when an environment exists and a non-zero unit
                    ' code is set.
                    If Not m_env Is Nothing And m_UnitCode <> 0 Then
                        m_TankVisualization.UpdateTankGraphicLevelOrDistance(GetInvertTrackBarValue(), m_SimulationValue - FIX_VIRTUEL_OFFSET_ZERO, 0, HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                    End If
                    m_OldSimulationValueInTextBox = Me.tbx_SimulationValue.Text
                    'Raise the event 
                    RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
                ElseIf Not Me.tbx_SimulationValue.Text = "" Then
                    Me.tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                End If
            End If
        Else
            If Not Me.tbx_SimulationValue.Text = "" Then
                Me.tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
            End If
        End If
        ' Cleared here too, because if the slider value did not change, no ValueChanged event
        ' fires and the flag would otherwise swallow the next real slider move.
        m_TextChanged = False

    End Sub

    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = Keys.Return Then
            ' Suppressing the key press keeps Enter from reaching the text box as a character.
            e.Handled = True
            e.SuppressKeyPress = True
            UpdateSimulationValue()
        End If
    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        ' Commits the typed value by the same path as pressing Enter.
        UpdateSimulationValue()
    End Sub
#End Region
End Class
