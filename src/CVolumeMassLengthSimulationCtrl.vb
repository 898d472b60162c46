Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports MIDETRA.DTM.PrivateFunctions
Imports Jaldeto.Utils
Imports DALNOTEC.HART.Commands
Imports DALNOTEC.HART.DTMFunctions.HART7
Imports DALNOTEC.HART.DTMFunctions
Imports DALNOTEC.HART.Types
Imports JALDETO.GUI


''' <summary>
''' Simulation page for a volume, mass or length value. The trackbar works in percent (0..100) of
''' the span between the lower and upper limit, and the typed value is checked against the same
''' span.
''' </summary>
Friend Class CVolumeMassLengthSimulationCtrl
    Inherits System.Windows.Forms.UserControl

#Region "Member Variables"

    'Reference to environment of DTM
    Private m_env As IAppEnvironment

    'Reference to parent for Communication
    '------------------------------------------------------------------------------------
    Private WithEvents m_Parent As CVolumeMassLengthSimulation

    Private m_UpperTransducerLimit As Double = 0.1 'Top of the Roof
    Private m_LowerTransducerLimit As Double = 0   'Bottom of the Tank

    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0

    Private m_SimulationValue As Double = 0
    ''' <summary>
    ''' Up to three decimals, no trailing zeros: 12.34567 shows as "12.346" and 5 as "5".
    ''' </summary>
    Private m_NumberFormat As String = "0.###"

    ' Sub control to draw a tank
    '-------------------------------------------------------------------------------------
    Private m_TankVisualization As CSimulationTankVisualization = Nothing
    Private m_VirtualOffset As Double = 0

    Private m_DirectionInverted As Boolean = False

    'This contains the old value of the simulation value
    Private m_OldSimulationValueInTextBox As String = "0"

    Private m_TextChanged As Boolean = False

    Private m_DeviceType As Integer

#End Region

#Region "Constant Definitions"

    ''' <summary>
    ''' Translator keys looked up in SetLanguage.
    ''' </summary>
    Private Const NAME_MIN As String = "HARTLib.Min", _
            NAME_MAX As String = "HARTLib.Max", _
            NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue", _
            NAME_SET As String = "Simulation.Set"

    ''' <summary>
    ''' The offset is always zero, so the level passed to the tank picture equals the simulation
    ''' value.
    ''' </summary>
    Private Const FIX_VIRTUEL_OFFSET_ZERO As Double = 0

#End Region

#Region "Constructor"
    Public Sub New(ByVal a_parent As CVolumeMassLengthSimulation, ByVal a_env As IAppEnvironment, ByVal a_DeviceType As Integer)

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Übergabe der Parameter
        '-----------------------------------------------------------------------------------
        m_Parent = a_parent
        m_env = a_env
        m_DeviceType = a_DeviceType
        MyInitialize()

    End Sub
#End Region

#Region "Initialization"
    Private Sub MyInitialize()
        ' Runs before the limits below are set, so it uses the field defaults. The trackbar is
        ' still at 0 here, so the result is the lower limit, 0.
        Dim simulationValueAsDouble As Double = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

        ' Set the background color of the UserControl
        '-----------------------------------------------------------------------------------
        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA



        ' Initialize the controls
        '-----------------------------------------------------------------------------------
        CenterControl()

        'Set internal values
        '------------------
        m_UpperTransducerLimit = 100
        ' The fields are set directly rather than through the properties, so UpdateCtrl, which
        ' reads m_Parent, does not run during construction.
        m_LowerTransducerLimit = 0

        m_UnitCode = 0
        m_UnitClass = 0

        m_SimulationValue = 0

        'Set the textboxes
        '-----------------
        tbx_SimulationValue.Text = simulationValueAsDouble.ToString(m_NumberFormat)

        'create tank visualization user control and add it to the panel
        '--------------------------------------------------------------
        m_TankVisualization = New CSimulationTankVisualization(3, m_DeviceType)
        ' Draws an empty tank until the first trackbar move or accepted entry.
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(0.0, 0, FIX_VIRTUEL_OFFSET_ZERO, CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
        m_TankVisualization.Dock = DockStyle.Fill
        PanelTankView.Controls.Add(m_TankVisualization)
    End Sub
#End Region

#Region "Change Control elements to new values - Update the internals"
    Private Sub UpdateCtrl()
        ' Trackbar percent to value: with limits 0..200 and the trackbar at 25 this gives 0 + 200
        ' / 100 * 25 = 50.
        Dim simulationValueAsDouble As Double = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value

        ' lower and upper Transducer Limits
        '----------------------------------
        lbl_Unit1.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

        'show new values of Transducer Limits
        '----------------------------------------------------------------------------------
        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)

        ' The stored value and the text box follow the new limits, unless the stored value lies on
        ' the trackbar's step. The tank picture is not redrawn here.
        If Math.Abs(m_SimulationValue - simulationValueAsDouble) > (UpperTransducerLimit - LowerTransducerLimit) / 200 Then
            m_SimulationValue = simulationValueAsDouble
            tbx_SimulationValue.Text = simulationValueAsDouble.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If

    End Sub

#End Region

#Region "Locates the user controls in the middle of the screen"
    Private Sub CenterControl()
        Dim positionX As Integer = CInt(Me.Width / 2 - Me.Panel1.Width / 2)
        Me.Panel1.Location = New Point(positionX, 0)
    End Sub
#End Region

#Region "Correct possible falz input because of different separators"
    Private Function PrepareStringForParsing(ByVal a_str As String) As String

        ' Both ',' and '.' become the current culture's decimal separator, so "2.5" and "2,5"
        ' parse alike. A value with a group separator, such as "1,234.5", then holds two
        ' separators and fails to parse.
        Return a_str.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

    End Function
#End Region

#Region "Change Language"

    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)

        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)

    End Sub

#End Region

#Region " Properties "

    '-----------------------------------------------------------------------
    ' Purpose         : read / write the current value of UpperTransducerLimit
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal Value As Double)
            ' Every limit, unit or device type change recomputes m_SimulationValue from the
            ' trackbar position. A typed value that lies between two trackbar steps is replaced by
            ' the step value.
            m_UpperTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    '-----------------------------------------------------------------------
    ' Purpose         : read / write the current value of LowerTransducerLimit
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_LowerTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    '-----------------------------------------------------------------------
    ' Purpose         : read / write the current value of UnitCode
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal Value As Integer)
            m_UnitCode = Value
            UpdateCtrl()
        End Set

    End Property

    '-----------------------------------------------------------------------
    ' Purpose         : read / write the current value of UnitClass
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As Integer)
            m_UnitClass = Value
            UpdateCtrl()
        End Set

    End Property

    '-----------------------------------------------------------------------
    ' Purpose         : read the current value of the SimulationValue
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            Return m_SimulationValue
        End Get

    End Property

    '-----------------------------------------------------------------------
    ' Purpose         : read / write the current value of DeviceType
    '-----------------------------------------------------------------------
    <Browsable(False)> _
    Public Property DeviceType As Integer
        Get
            Return m_DeviceType
        End Get
        Set(ByVal Value As Integer)
            ' m_TankVisualization is created in MyInitialize, so this setter must not be reached
            ' before construction has finished.
            m_TankVisualization.DeviceType = Value
            UpdateCtrl()
            m_DeviceType = Value
        End Set
    End Property


#End Region

#Region " Class Events "

    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Handlers for UI events "

    Private Sub CVolumeMassLengthSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        CenterControl()
    End Sub


    ''' <summary>
    ''' Releasing the mouse reports a slider change; keyboard and wheel moves of the trackbar are
    ''' reported in Scroll.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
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

    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        ' Set by UpdateSimulationValue, so that moving the trackbar to a typed value does not
        ' overwrite that exact value with the rounded trackbar step.
        If m_TextChanged Then
            m_TextChanged = False

        Else
            Dim simulationValueAsDouble As Double = LowerTransducerLimit + (UpperTransducerLimit - LowerTransducerLimit) / 100 * tbr_SimulationValue.Value
            tbx_SimulationValue.Text = simulationValueAsDouble.ToString(m_NumberFormat)

            m_SimulationValue = simulationValueAsDouble

            m_TankVisualization.UpdateTankGraphicLevelOrDistance(tbr_SimulationValue.Value, simulationValueAsDouble - FIX_VIRTUEL_OFFSET_ZERO, FIX_VIRTUEL_OFFSET_ZERO, _
                                                                 CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")

            'Set the old simulation value in the textbox
            '-------------------------------------------
            tbx_SimulationValue.Text = simulationValueAsDouble.ToString(m_NumberFormat)

            ' Last accepted text, restored when a later entry is rejected.
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If

    End Sub


#End Region

#Region "Update control if letter in input field"

    Public Sub UpdateSimulationValue()
        Dim parsingWasSuccessful As Boolean
        Dim newSimulationValue As Double = 0

        ' Set before parsing and cleared at the end of this method.
        m_TextChanged = True

        'Parse the value in the dynamic gauge TextBox and build a double value with his
        '------------------------------------------------------------------------------
        parsingWasSuccessful = Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), newSimulationValue)

        If parsingWasSuccessful Then

            'Check if the new value may be inside the simulation range
            '---------------------------------------------------------
            If UpperTransducerLimit - LowerTransducerLimit > 0 Then

                ' Both limits are inclusive.
                If newSimulationValue <= UpperTransducerLimit And newSimulationValue >= LowerTransducerLimit Then
                    'Update the simulation value
                    '---------------------------
                    m_SimulationValue = newSimulationValue

                    'Update the trackbar
                    '---------------------------
                    tbr_SimulationValue.Value = CType((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit) * 100, Integer)

                    'Update the Tank Visualization
                    '-----------------------------
                    If Not m_env Is Nothing And Not m_UnitCode = 0 Then
                        m_TankVisualization.UpdateTankGraphicLevelOrDistance(tbr_SimulationValue.Value, m_SimulationValue - FIX_VIRTUEL_OFFSET_ZERO, FIX_VIRTUEL_OFFSET_ZERO, _
                                                                             CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env), "%1.3lf")
                    End If
                    'Set the old simulation value in the textbox
                    '-------------------------------------------
                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text

                    'Trigger new Simulationvalue
                    '---------------------------
                    RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)

                ElseIf Not tbx_SimulationValue.Text = "" Then
                    'The value to parse is outside the simulation range, and not equal null,
                    'so reset the old value in the textbox
                    '-----------------------------------------------------------------------
                    tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                End If

            End If

        ElseIf Not tbx_SimulationValue.Text = "" Then
            'The parsing was not successful and the value of the textbox wasn't empty
            'so reset the old value in the textbox
            '-------------------------------------------------------------------------
            tbx_SimulationValue.Text = m_OldSimulationValueInTextBox

        End If

        m_TextChanged = False

    End Sub

    ''' <summary>
    ''' Runs on KeyDown. Only Return commits the typed value; other keys only edit the text.
    ''' </summary>
    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = Keys.Return Then

            'Stop the pling sound when ENTER is pressed
            '------------------------------------------
            e.Handled = True
            e.SuppressKeyPress = True

            'If new value in textbox, then update it
            '---------------------------------------
            UpdateSimulationValue()

        End If

    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        UpdateSimulationValue()
    End Sub

#End Region

End Class
