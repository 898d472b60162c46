' Hosts a simulation control in a form panel and connects it to the base class's simulation
' events. Starting a simulation asks the user to confirm, then sends the control's current value
' through SetSimulationValue. While a simulation is active, each new value from the control is
' sent the same way. When the base reports the Ready state, the transducer limits, unit data and
' device type are copied into the control.
Imports IKS.DTM.PrivateFunctions

Partial Friend Class CVolumeMassLengthSimulation
    Inherits CSimulationBaseGUIConversionTable

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyInitialize must run after InitializeComponent, because it adds the control to
    ''' pnl_SimCtrlArea, which the designer code creates.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyInitialize()

    End Sub

#End Region

    ''' <summary>
    ''' This constructor skips MyInitialize, so m_SimCtrl stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private WithEvents m_SimCtrl As CVolumeMassLengthSimulationCtrl

#Region "Methods"
    Private Sub MyInitialize()
        m_SimCtrl = New CVolumeMassLengthSimulationCtrl(Me, MyBase.AppEnvironment, MyBase.DeviceType)
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = DockStyle.Fill

        SetLanguage(MyBase.AppEnvironment.Language) ' hoping for an correct startup language here, "" == default language
    End Sub

#End Region

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' The check covers the parameterless constructor and any call made before MyInitialize
        ' assigns the control.
        If Not m_SimCtrl Is Nothing Then
            m_SimCtrl.SetLanguage(Translator)
        End If

    End Sub

    Private Sub CVolumeMassLengthSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStart
        ' first ask user if he really wants to run sim on device:
        If AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            ' If the user picks anything but Yes, no value is sent.
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

    Private Sub CVolumeMassLengthSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStop
        StopSimulation()
    End Sub


    Private Sub CVolumeMassLengthSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseCommConversionTable.eState) Handles MyBase.StateChanged
        ' Other states leave the control's limits and units unchanged.
        If a_NewState = CSimulationBaseCommConversionTable.eState.Ready Then
            m_SimCtrl.UpperTransducerLimit = Me.UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = Me.LowerTransducerLimit
            m_SimCtrl.UnitClass = Me.UnitClass
            m_SimCtrl.UnitCode = Me.UnitCode
            m_SimCtrl.DeviceType = Me.DeviceType
        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        ' Values changed while idle are not sent here; the start handler sends the current value
        ' later.
        If Me.SimulationActive Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

End Class
