''' <summary>
''' Lets the user choose a simulation value between a lower and upper limit, either with a slider
''' whose position is read as a percentage of that range or by typing a number and committing it.
''' The owner pushes limits and unit codes through the properties, and each such change refreshes
''' the labels and may re-derive the value from the slider. Slider and text box are kept in step
''' through m_SimulationValue, the last accepted text and the m_TextChanged guard. Whenever a new
''' value is accepted, NewSimulationValueAvailable is raised and listeners read it back through
''' SimulationValue.
''' </summary>
Friend Class CVolumeFlowSimulationCtrl
    ' The Ctrl is used in the CSimulationMenu


#Region "Members"

    ''' <summary>
    ''' Source of the limits shown in the two limit text boxes in UpdateCtrl; these can differ from
    ''' this control's own limit fields.
    ''' </summary>
    Private WithEvents m_Parent As CVolumeFlowSimulation

    ''' <summary>
    ''' Used only to look up the unit text for the unit labels.
    ''' </summary>
    Private m_env As IKS.DTM.PrivateFunctions.IAppEnvironment


    ' Bereich für die Simulationswerte ( Millivolt, beliebig )
    Private m_UpperTransducerLimit As Double = 0.1
    Private m_LowerTransducerLimit As Double = 0.0

    ' Unit der Simulation
    Private m_UnitCode As Integer = 0 ' No Unit
    Private m_UnitClass As Integer = 0 ' No Class

    Private m_SimulationValue As Double = 0.0
    ''' <summary>
    ''' At most three decimals, rounded: 12.34567 is shown as "12.346".
    ''' </summary>
    Private m_NumberFormat As String = "0.###"
    ''' <summary>
    ''' Last text that was accepted; put back when a typed entry is rejected.
    ''' </summary>
    Private m_OldSimulationValueInTextBox As String = "0"
    ''' <summary>
    ''' Set while UpdateSimulationValue moves the slider, so that ValueChanged keeps the typed value
    ''' instead of overwriting it with the slider-derived one.
    ''' </summary>
    Private m_TextChanged As Boolean = False

#End Region


#Region "Translator"

    ''' <summary>
    ''' Keys looked up in SetLanguage to caption the labels and the Set button.
    ''' </summary>
    Private Const NAME_MIN As String = "HARTLib.Min"
    Private Const NAME_MAX As String = "HARTLib.Max"
    Private Const NAME_SIMULATION_VALUE As String = "HARTLib.SimulationValue"
    Private Const NAME_SET As String = "Simulation.Set"

#End Region


#Region "Constructor"

    Public Sub New(ByVal a_parent As CVolumeFlowSimulation, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.new()

        InitializeComponent()

        m_Parent = a_parent
        m_env = a_env

        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' This runs before the limits below are set, so it uses the field initial values 0.0 and
        ' 0.1: a slider at 50 gives 0.05.
        Dim SimulationValue As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * tbr_SimulationValue.Value

        Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_APP_AREA
        CenterControl()
        ' The fields are written directly rather than through the properties, so UpdateCtrl does
        ' not run here.
        m_UpperTransducerLimit = 100.0
        m_LowerTransducerLimit = 0.0

        m_UnitCode = 0
        m_UnitClass = 0
        m_SimulationValue = 0.0
        tbx_SimulationValue.Text = SimulationValue.ToString(m_NumberFormat)

    End Sub

    Private Sub UpdateCtrl()
        ' The slider position is a percentage of the range: with limits 0 to 200 and the slider at
        ' 25, this gives 0 + 2 * 25 = 50.
        Dim SimulationValue As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * tbr_SimulationValue.Value


        lbl_Unit1.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit2.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)
        lbl_Unit3.Text = HART7.CSimulationUnits.GetUnitText(m_UnitClass, m_UnitCode, m_env)

        ' These boxes show the parent's limits, not this control's UpperTransducerLimit and
        ' LowerTransducerLimit.
        tbx_LowerTransducerLimit.Text = m_Parent.LowerTransducerLimit.ToString(m_NumberFormat) ' Nicht alles auf konstante umrechnen !
        tbx_UpperTransducerLimit.Text = m_Parent.UpperTransducerLimit.ToString(m_NumberFormat)
        ' Each limit or unit change re-derives the value from the slider position, unless the
        ' typed value lies on the slider's step.
        If Math.Abs(m_SimulationValue - SimulationValue) > (UpperTransducerLimit - LowerTransducerLimit) / 200.0 Then
            m_SimulationValue = SimulationValue ' Nicht alles auf konstante umrechnen !
            tbx_SimulationValue.Text = SimulationValue.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If

    End Sub

    Private Sub CenterControl()
        ' A control 400 wide with a 300-wide panel gives x = 50; the panel always sits at the top.
        Dim x As Integer = CInt((Me.Width / 2) - (Panel1.Width / 2))
        Panel1.Location = New System.Drawing.Point(x, 0)
    End Sub

    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        ' Both comma and period become the culture's decimal separator, so "1,5" and "1.5" both
        ' parse as one and a half. A string with both marks ends up with two decimal separators,
        ' fails to parse and is rejected.
        Return a_str.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

    End Function

#End Region


#Region "Language-Function"

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        lbl_Min.Text = a_Translator.GetEntry(NAME_MIN)
        lbl_Max.Text = a_Translator.GetEntry(NAME_MAX)
        lbl_SimulationValue.Text = a_Translator.GetEntry(NAME_SIMULATION_VALUE)
        ButtonSet.Text = a_Translator.GetEntry(NAME_SET)

    End Sub

#End Region


#Region "Properties"

    <ComponentModel.Browsable(False)> _
    Public Property UpperTransducerLimit() As Double ' Nur interne Darstellung, intern auf Sollunit, für die Kommunikation muss auf Slimeinheit umgerechnet werden (Slimeinheit sind contrinuos, discrete .. mit 0 beginnend aufsteigende Codes)
        Get
            Return m_UpperTransducerLimit
        End Get
        Set(ByVal Value As Double)
            ' Each property setter below refreshes the control, so setting a limit or unit can
            ' also change SimulationValue.
            m_UpperTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property LowerTransducerLimit() As Double ' Nur interne Darstellung, intern auf Sollunit, für die Kommunikation muss auf Slimeinheit umgerechnet werden (Slimeinheit sind contrinuos, discrete .. mit 0 beginnend aufsteigende Codes)
        Get
            Return m_LowerTransducerLimit
        End Get
        Set(ByVal Value As Double)
            m_LowerTransducerLimit = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
        Set(ByVal Value As Integer)
            m_UnitCode = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As Integer)
            m_UnitClass = Value
            UpdateCtrl()
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property SimulationValue() As Double
        Get
            ' Read-only; it changes only through the slider handlers and UpdateSimulationValue.
            Return m_SimulationValue
        End Get
    End Property

#End Region


#Region "Events"

    ''' <summary>
    ''' Carries no value; handlers read SimulationValue.
    ''' </summary>
    Public Event NewSimulationValueAvailable(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub CVolumeFlowSimulationCtrl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        CenterControl()

    End Sub

    ''' <summary>
    ''' A mouse release on the slider signals a new value; keyboard and wheel moves do so in Scroll.
    ''' </summary>
    Private Sub tbr_SimulationValue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbr_SimulationValue.MouseUp
        RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)

    End Sub

    Private Sub tbr_SimulationValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.Scroll
        ' Keyboard and wheel moves are told here, a drag on release. Scroll comes before
        ' ValueChanged, so the value is taken from the slider first.
        If Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            ' Called first so that m_SimulationValue holds the new position before listeners read
            ' it.
            tbr_SimulationValue_ValueChanged(sender, e)
            RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
        End If
    End Sub

    Private Sub tbr_SimulationValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbr_SimulationValue.ValueChanged
        ' Skips the update once after UpdateSimulationValue has set the slider, so a typed 37.4 is
        ' not replaced by the slider's 37.
        If m_TextChanged Then
            m_TextChanged = False

        Else

            Dim SimulationValue As Double = LowerTransducerLimit + ((UpperTransducerLimit - LowerTransducerLimit) / 100.0) * tbr_SimulationValue.Value ' Wir brauchen die Grenzen in Slimeinheit 

            tbx_SimulationValue.Text = SimulationValue.ToString(m_NumberFormat)

            m_SimulationValue = SimulationValue ' Nicht alles auf konstante umrechnen !
            tbx_SimulationValue.Text = SimulationValue.ToString(m_NumberFormat)
            m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
        End If

    End Sub

    Public Sub UpdateSimulationValue()
        ' Set before the slider is assigned, because that assignment can fire ValueChanged
        ' synchronously.
        m_TextChanged = True
        Dim MyDoubleValue As Double = 0

        If Double.TryParse(PrepareStringForParsing(tbx_SimulationValue.Text), MyDoubleValue) Then
            ' With a zero or negative range, nothing is accepted and the typed text stays as it
            ' is.
            If UpperTransducerLimit - LowerTransducerLimit > 0 Then
                ' Both limits are inclusive.
                If ((MyDoubleValue <= UpperTransducerLimit) And (MyDoubleValue >= LowerTransducerLimit)) Then
                    m_SimulationValue = MyDoubleValue ' Nicht alles auf konstante umrechnen !
                    ' CInt rounds to the nearest integer, with halves going to the even value:
                    ' 37.4 becomes 37 and 37.5 becomes 38. This is why the slider can lag the
                    ' typed value.
                    tbr_SimulationValue.Value = CInt((m_SimulationValue - LowerTransducerLimit) / (UpperTransducerLimit - LowerTransducerLimit) * 100.0)
                    m_OldSimulationValueInTextBox = tbx_SimulationValue.Text
                    RaiseEvent NewSimulationValueAvailable(Me, New EventArgs)
                Else
                    ' An empty box is left empty rather than restored.
                    If Not tbx_SimulationValue.Text = "" Then tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
                End If
            End If
        Else
            If Not tbx_SimulationValue.Text = "" Then tbx_SimulationValue.Text = m_OldSimulationValueInTextBox
        End If
        ' Cleared here as well, because the slider may not fire ValueChanged when its position
        ' does not change.
        m_TextChanged = False
    End Sub

    Private Sub tbx_SimulationValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbx_SimulationValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Swallowing the key stops the text box from processing Enter itself.
            e.Handled = True
            e.SuppressKeyPress = True
            UpdateSimulationValue()
        End If

    End Sub

    Private Sub ButtonSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        ' Commits the typed value in the same way as pressing Enter.
        UpdateSimulationValue()
    End Sub


#End Region


End Class
