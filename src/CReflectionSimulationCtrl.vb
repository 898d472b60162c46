''' <summary>
''' Lets the user pick a simulation value between the lower and upper limits, either with the
''' vertical trackbar or by typing it.
''' </summary>
Friend Class CReflectionSimulationCtrl

#Region " Constants "

    ' Name for translation.
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Private Const NAME_SET As String = "Simulation.Set"


#End Region ' Constants

#Region " Declarations "

    ' Handle to main frame
    Private WithEvents m_Parent As CReflectionSimulation

    Private m_env As IKS.DTM.PrivateFunctions.IAppEnvironment

    Private m_UpperTransducerLimit As Double = 0.1
    Private m_LowerTransducerLimit As Double = 0.0
    Private m_UnitCode As Integer = 0
    Private m_UnitClass As Integer = 0

    Private m_SimulationValue As Double = 0.0
    Private m_NumberFormat As String = "0.###"
    Private m_OldSimulationValueInTextBox As String = "0"
    Private m_TextChanged As Boolean = False

    ''' <summary>
    ''' Raised after a trackbar mouse release or an accepted typed value; handlers read
    ''' SimulationValue.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region " Methods "

    ''' <summary>
    ''' COnstructor
    ''' </summary>
    Public Sub New(ByVal a_parent As CReflectionSimulation, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        m_Parent = a_parent

        m_env = a_env

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyInitialize()

    End Sub

    ''' <summary>
    ''' Initialize the new control
    ''' </summary>
    Private Sub MyInitialize()

        ' initialize graphical layout
        Dim initialValue As Double = Me.LowerTransducerLimit + ((Me.UpperTransducerLimit - Me.LowerTransducerLimit) / 100 * tbr_SimulationValue.Value)

        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA

        CenterControl()
        ' These assign the fields directly, so UpdateCtrl does not run during construction.
        ' initialValue was computed from the field initializers; with the trackbar at 0 it equals
        ' the lower limit.
        m_UpperTransducerLimit = 100.0
        m_LowerTransducerLimit = 0.0

        m_UnitCode = 0
        m_UnitClass = 0

        m_SimulationValue = 0.0

        tbx_SimulationValue.Text = initialValue.ToString(m_NumberFormat)

    End Sub

    ''' <summary>
    ''' Update the control
    ''' </summary>
    Private Sub UpdateCtrl()

        Dim temp As Double

        ' re calculate simulation value
        temp = Me.LowerTransducerLimit + ((Me.UpperTransducerLimit - Me.LowerTransducerLimit) / 100 * tbr_SimulationValue.Value)

        ' update the three unit textboxes
        lbl_Unit1.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = DALNOTEC.HART.DTMFunctions.HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

        ' The limit text boxes show m_Parent's limits, while the calculations use this control's
        ' own properties.
        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat)
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)

        ' Recomputes the value, and the text box with it, from the trackbar position without
        ' raising NewSimulationValueAvailable, unless the value lies on the trackbar's step.
        If Math.Abs(m_SimulationValue - temp) > (Me.UpperTransducerLimit - Me.LowerTransducerLimit) / 200 Then
            m_SimulationValue = temp
            tbx_SimulationValue.Text = temp.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If

    End Sub

    ''' <summary>
    ''' Center the panel inside this control
    ''' </summary>
    Private Sub CenterControl()
        Dim x As Integer

        ' With a width of 800 the panel starts at x = 85. A control narrower than 630 gives a
        ' negative x.
        x = CInt(Me.Width / 2 - Panel1.Width / 2)

        Panel1.Location = New System.Drawing.Point(x, 0)
    End Sub

    ''' <summary>
    ''' Replace the decimal point/comma with the correct one.
    ''' </summary>
    ''' <param name="a_str">String to be converted</param>
    Private Function PrepareStringForParsing(ByVal a_str As String) As String

        ' Both comma and dot become the current culture's decimal separator, so "12.5" and "12,5"
        ' parse alike. Text with a thousands separator, such as "1.234,5", then holds two
        ' separators, fails to parse and is reverted.
        Return a_str.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

    End Function

    ''' <summary>
    ''' Translate the control to the current selected language
    ''' </summary>
    ''' <param name="a_Translator"></param>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)

        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)

    End Sub

#End Region

#Region " Properties "

    <System.ComponentModel.Browsable(False)> Public Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_UpperTransducerLimit = Value
            ' Every setter calls UpdateCtrl, which dereferences m_Parent and moves
            ' m_SimulationValue to the trackbar position.
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_LowerTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal Value As Integer)
            m_UnitCode = Value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As Integer)
            m_UnitClass = Value
            UpdateCtrl()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SimulationValue() As Double
        Get
            Return Me.m_SimulationValue
        End Get
    End Property

#End Region

    Private Sub CReflectionSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        CenterControl()


    End Sub

    ''' <summary>
    ''' Raised on every mouse release, even if the position did not change. Keyboard and wheel
    ''' moves of the trackbar notify the host in Scroll.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp

        ' send the new selected value to the main content control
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

    ''' <summary>
    ''' The trackbar runs 0 to 100 as a percentage of the span. With limits 10 and 60, position 50
    ''' gives 10 + 50 / 100 * 50 = 35.
    ''' </summary>
    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged

        ' this code ist added because this event is also raise when a_new value from
        ' the HART device is received. so when this message is raised by the trackbar
        ' movement false is set to avoit a message with a new value added in the 
        ' message queue
        If m_TextChanged = True Then

            m_TextChanged = False

            Return

        End If

        ' get value from trackbar and calculate new value
        Dim value As Double = Me.LowerTransducerLimit + ((Me.UpperTransducerLimit - Me.LowerTransducerLimit) / 100 * tbr_SimulationValue.Value)

        ' set new value in the display text box
        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)
        ' The value is only stored here; the host is notified on MouseUp.
        m_SimulationValue = value

        tbx_SimulationValue.Text = value.ToString(m_NumberFormat)

        ' Save the current text, so if a false value is entered it is possible
        ' to fall back to the correct value.
        m_OldSimulationValueInTextBox = tbx_SimulationValue.Text

    End Sub

    ''' <summary>
    ''' Updates the simulation value
    ''' </summary>
    Public Sub UpdateSimulationValue()

        Dim tempValue As Double

        ' try to parse the new simulation value...
        If Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), tempValue) = True Then

            ' parsing succeed, so check if its inside the boundaries
            If (UpperTransducerLimit - LowerTransducerLimit > 0.0) Then
                ' The range check is inclusive at both ends and runs only when upper exceeds
                ' lower; with a zero or negative span the typed text is neither accepted nor
                ' reverted, and no event is raised.
                If (tempValue <= UpperTransducerLimit) And (tempValue >= LowerTransducerLimit) Then

                    m_SimulationValue = tempValue


                    ' set the trackbar; the flag makes the ValueChanged raised by this move return
                    ' early so it does not overwrite the typed text with the trackbar's rounded value.
                    m_TextChanged = True
                    tbr_SimulationValue.Value = CInt((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit) * 100)
                    m_TextChanged = False

                    ' Save the current text, so if a wrong value is entered it is possible
                    ' to fall back to the correct value.
                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text

                    ' update the measurment
                    RaiseEvent NewSimulationValueAvailable(Me, New System.EventArgs)

                Else

                    ' Do nothing when the string is empty.
                    If tbx_SimulationValue.Text = "" Then
                        Return
                    End If

                    ' The new value in the text box is not within the valid bounds,
                    ' so set it to the previous value.
                    tbx_SimulationValue.Text = m_OldSimulationValueInTextBox

                End If
            End If
        Else

            ' Do nothing when the string is empty.
            If tbx_SimulationValue.Text = "" Then
                Return
            End If

            ' There is no proper value in the text box, so set it
            ' to the previous value.
            tbx_SimulationValue.Text = m_OldSimulationValueInTextBox

        End If

    End Sub

    ''' <summary>
    ''' Handles KeyDown, not TextChanged.
    ''' </summary>
    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown

        ' Is it the return key ?
        If (e.KeyCode = Keys.Return) Then

            ' We handled the return key, so dont forward it to the TextBox
            e.Handled = True
            ' Stops the Enter key from reaching the TextBox as a key press.
            e.SuppressKeyPress = True

            ' Update the simulation values
            UpdateSimulationValue()

        End If

    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click

        UpdateSimulationValue()

    End Sub


End Class
