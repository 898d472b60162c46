' Embeds a sensor value simulation control in a panel and passes its values on to the base class.
' On a start event, the user must confirm a translated warning before the control's current value
' is applied; later values are applied only while a simulation is active. When the state turns
' Ready, the base class's limits, units and device type are copied into the control.
Partial Class CSensorValueSimulation

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.new(a_args, a_env)

        InitializeComponent()

        'Fügt Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        MyInitialize()

    End Sub

    ''' <summary>
    ''' No simulation control is created here, so m_SimCtrl stays Nothing; SetLanguage checks for
    ''' that.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()

        'Fügt Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

#Region "Klassenvariablen"

    Private WithEvents m_SimCtrl As CSensorValueSimulationCtrl

#End Region 'Klassenvariablen

#Region "Hilfsmethoden"
    Private Sub MyInitialize()

        m_SimCtrl = New CSensorValueSimulationCtrl(Me, AppEnvironment, DeviceType)

        ' Must run after InitializeComponent, which builds pnl_SimCtrlArea.
        Me.pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = System.Windows.Forms.DockStyle.Fill

        ' Called once m_SimCtrl exists, so the control is translated too.
        Me.SetLanguage(Me.AppEnvironment.Language)

    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        'Sprache an die Controls weitergeben
        If m_SimCtrl IsNot Nothing Then
            m_SimCtrl.SetLanguage(Me.Translator)
        End If

    End Sub
#End Region 'Hilfsmethoden

#Region "Reaktionsroutinen auf eigene Events"
    Private Sub CSensorValueSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStart

        ' Only a Yes answer applies the value; any other answer leaves the simulation unstarted.
        If AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            Me.SetSimulationValue(m_SimCtrl.SimulationValue)
        End If

    End Sub
    Private Sub CSensorValueSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStop

        Me.StopSimulation()

    End Sub
#End Region 'Reaktionsroutinen auf eigene Events

#Region "Reaktionsroutinen auf fremde Events"
    Private Sub CSensorValueSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseCommSensorValue.eState) Handles Me.StateChanged


        ' Other states are ignored, so the control keeps its last copied values.
        If a_NewState = CSimulationBaseCommSensorValue.eState.Ready Then
            m_SimCtrl.UpperTransducerLimit = Me.UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = Me.LowerTransducerLimit
            m_SimCtrl.UnitClass = Me.UnitClass
            m_SimCtrl.UnitCode = Me.UnitCode
            m_SimCtrl.DeviceType = DeviceType
        End If

    End Sub
    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable

        If Me.SimulationActive = True Then
            Me.SetSimulationValue(m_SimCtrl.SimulationValue)
        End If

    End Sub

#End Region 'Reaktionsroutinen auf fremde Events

End Class
