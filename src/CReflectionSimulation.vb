''' <summary>
''' Embeds a CReflectionSimulationCtrl in the base simulation form and passes data both ways between
''' them. The base class's start, stop and state events drive the control, and values the control
''' produces go to SetSimulationValue. On start, the control's current value is sent only after the
''' user confirms a warning. Later values are forwarded only while SimulationActive. The transducer
''' limits and unit are copied into the control each time the state becomes Ready.
''' </summary>
Friend Class CReflectionSimulation
    Inherits CSimulationBaseGUI

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env, False)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' MyInitialize must run after InitializeComponent because it adds the new control to
        ' pnl_SimCtrlArea, which the designer code creates.
        MyInitialize()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    ''' <summary>
    ''' This constructor skips MyInitialize, so m_SimCtrl stays Nothing on this path.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private WithEvents m_SimCtrl As CReflectionSimulationCtrl

    Private Sub MyInitialize()
        m_SimCtrl = New CReflectionSimulationCtrl(Me, AppEnvironment)
        Me.pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = DockStyle.Fill

        SetLanguage(AppEnvironment.Language)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' Guards calls made while m_SimCtrl has not been created, as after the parameterless
        ' constructor.
        If Not (m_SimCtrl Is Nothing) Then
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub


    Private Sub CReflectionSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStart
        ' Only a Yes answer sends the control's current value; on No nothing is sent here.
        If AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub
    Private Sub CReflectionSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
        StopSimulation()
    End Sub

    Private Sub CReflectionSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged
        ' Limits and unit are copied only on the change to Ready; other states leave the control
        ' as it is.
        If (a_NewState = CSimulationBaseComm.eState.Ready) Then
            ' initialize controls
            m_SimCtrl.UpperTransducerLimit = UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = LowerTransducerLimit
            m_SimCtrl.UnitClass = UnitClass
            m_SimCtrl.UnitCode = UnitCode
        End If
    End Sub
    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        ' Values produced while no simulation is active are dropped; the start handler sends
        ' whatever value is current at that moment.
        If SimulationActive Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

End Class
