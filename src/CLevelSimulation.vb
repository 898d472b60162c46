' Hosts a level-simulation control inside the base simulation form and ties it to the form's
' lifecycle. When simulation starts, the user must confirm a translated warning before the
' control's current value is sent. While simulation is active, each new value from the control is
' forwarded. Stopping is passed straight to the base. Each time the base reaches the Ready state,
' its transducer limits, units, offset and device type are copied into the control.
Option Strict On
Option Explicit On 

Friend Class CLevelSimulation
    Inherits CSimulationBaseGUI

#Region "Constructor"

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env, True)

        InitializeComponent()

        ' The designer constructor skips this step, so there the simulation control is never
        ' created and m_SimCtrl stays Nothing.
        Call MyInitialize()

    End Sub

    ''' <summary>
    ''' Standard Constructor for Designer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        InitializeComponent()

    End Sub

    Private WithEvents m_SimCtrl As CLevelSimulationCtrl

    Private Sub MyInitialize()
        m_SimCtrl = New CLevelSimulationCtrl(Me, AppEnvironment, DeviceType)

        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = System.Windows.Forms.DockStyle.Fill

        ' This runs after m_SimCtrl is assigned, so the override below also passes the Translator
        ' to the control.
        Call SetLanguage(AppEnvironment.Language)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' This guard covers calls made while no control exists, as with the designer constructor.
        If Not m_SimCtrl Is Nothing Then
            m_SimCtrl.SetLanguage(Translator)
        End If

    End Sub

#End Region

    Private Sub CLevelSimulation_SimulationStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SimulationStart
        ' Request confirmation from the user to ensure that the device does no longer control the current value.
        Dim l_Answer As DialogResult


        l_Answer = AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

        ' Only a Yes answer sends a value; No leaves the simulation value unset.
        If l_Answer = Windows.Forms.DialogResult.Yes Then
            Call SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

    Private Sub CLevelSimulation_SimulationStop(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
        Call StopSimulation()
    End Sub

    Private Sub CLevelSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged
        ' Other states are ignored. The control's settings are refreshed each time Ready is
        ' entered.
        If a_NewState = eState.Ready Then
            m_SimCtrl.UpperTransducerLimit = UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = LowerTransducerLimit

            m_SimCtrl.UnitClass = UnitClass
            m_SimCtrl.UnitCode = UnitCode

            m_SimCtrl.VirtualOffset = VirtualOffset
            m_SimCtrl.DeviceType = DeviceType
        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        ' Values that arrive while simulation is inactive are dropped, which is why the start
        ' handler sends the current value itself.
        If Me.SimulationActive = True Then
            Call SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub

End Class
