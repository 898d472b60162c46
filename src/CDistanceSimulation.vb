''' <summary>
''' Hosts the distance-simulation user control inside a simulation function panel and relays values
''' between it and the simulation base class. The argument constructor creates the control, docks it
''' into pnl_SimCtrlArea and translates it. When the base reports the Ready state, the transducer
''' limits, units, offset and device type are pushed into the control. A confirmed start sends the
''' control's current value, later values from the control are forwarded only while a simulation is
''' active, and a stop request ends the simulation.
''' </summary>
Friend Class CDistanceSimulation

#Region "UserControls"
    Private WithEvents m_SimCtrl As CDistanceSimulationCtrl
#End Region

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env, True)
        InitializeComponent()
        MyInitialize()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MyInitialize()
        'Instantiate user-control that displays/simulates the distance value and add control to panelcontrol
        m_SimCtrl = New CDistanceSimulationCtrl(Me, AppEnvironment, DeviceType)
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = DockStyle.Fill

        SetLanguage(AppEnvironment.Language)

    End Sub

    ''' <summary>
    ''' Adapts all text for the selected language
    ''' </summary>
    ''' <param name="a_strLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' m_SimCtrl stays Nothing when the parameterless constructor was used, so the control is
        ' only translated once MyInitialize has created it.
        If Not m_SimCtrl Is Nothing Then
            'Change language of used user-control to needed language
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub

    Private Sub CDistanceSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStart

        'show confirmation message
        If AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

    Private Sub CDistanceSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
        StopSimulation()
    End Sub

    Private Sub CDistanceSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged
        If a_NewState = CSimulationBaseComm.eState.Ready Then
            ' Ready is the only state that refreshes these values, so the control keeps the limits
            ' and units read at that moment until the next Ready.
            m_SimCtrl.UpperTransducerLimit = UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = LowerTransducerLimit
            m_SimCtrl.UnitClass = UnitClass
            m_SimCtrl.UnitCode = UnitCode
            m_SimCtrl.VirtualOffset = VirtualOffset
            m_SimCtrl.DeviceType = DeviceType

        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        'Check if simulation is active
        If (SimulationActive = True) Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If

    End Sub


End Class
