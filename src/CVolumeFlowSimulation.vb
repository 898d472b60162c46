' A form that hosts a volume flow simulation control inside the base simulation GUI and passes the
' control's value to the base class's simulation. When the base reports the Ready state,
' transducer limits and unit data are copied into the control. Starting asks the user to confirm
' before sending the current value, and later value changes are sent only while a simulation is
' active.
Option Explicit On

Imports DALNOTEC.HART.CommonCtrls

Friend Class CVolumeFlowSimulation
    Inherits CSimulationBaseGUI

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call if required
        MyInitialize()
    End Sub

    ''' <summary>
    ''' This constructor skips MyInitialize, so m_SimCtrl stays Nothing.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call if required
    End Sub

#Region " Private Member "
    Private WithEvents m_SimCtrl As CVolumeFlowSimulationCtrl

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Initialize
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MyInitialize()
        m_SimCtrl = New CVolumeFlowSimulationCtrl(Me, AppEnvironment)
        pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        m_SimCtrl.Dock = DockStyle.Fill
        ' This runs after m_SimCtrl is assigned, so the control gets the translated texts too.
        SetLanguage(AppEnvironment.Language)
    End Sub
#End Region

#Region " Public Methods "
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' m_SimCtrl is Nothing until MyInitialize has run.
        If m_SimCtrl Is Nothing = False Then
            m_SimCtrl.SetLanguage(Translator)
        End If

    End Sub
#End Region

#Region " Functions called by base class "
    ''' <summary>
    ''' start simulation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CVolumeFlowSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStart
        'ask if realy safe
        If Me.AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(WARNING_TEXT).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
        MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            ' If the user answers No, no value is sent.
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If

    End Sub


    Private Sub CVolumeFlowSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SimulationStop
        Me.StopSimulation()
    End Sub

    Private Sub CVolumeFlowSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles MyBase.StateChanged
        ' In other states the control keeps the limits and units it received earlier.
        If a_NewState = CSimulationBaseComm.eState.Ready Then
            'Get necessary parameter
            m_SimCtrl.UpperTransducerLimit = UpperTransducerLimit
            m_SimCtrl.LowerTransducerLimit = LowerTransducerLimit
            m_SimCtrl.UnitClass = UnitClass
            m_SimCtrl.UnitCode = UnitCode

        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        ' Values edited while no simulation is active are not sent, but the next start sends the
        ' control's current value.
        If SimulationActive Then
            SetSimulationValue(m_SimCtrl.SimulationValue)
        End If
    End Sub
#End Region
End Class
