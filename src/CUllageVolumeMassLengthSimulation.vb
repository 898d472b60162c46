' Hosts a simulation control inside the conversion-table simulation base form and relays values
' between the two. The argument constructor builds the control, docks it and applies the language.
' When the base reports Ready, the device limits, units and type are pushed into the control.
' Starting a simulation asks the user to confirm a translated warning before the control's value
' is sent, and later values are forwarded only while a simulation is active.
Option Explicit On 
Option Strict On
Imports IKS.DTM.PrivateFunctions
Imports Ixririo.PresentationUtilities.Controls.GUIConversionTables
Imports System.Windows.Forms
Imports System.Drawing

Imports IXRIRIO.CommonTools2 
Imports IXRIRIO.PresentationUtilities.Controls

Partial Friend Class CUllageVolumeMassLengthSimulation
    Inherits CSimulationBaseGUIConversionTable

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.MyInitialize()

    End Sub

    ''' <summary>
    ''' This constructor skips MyInitialize, so m_SimCtrl stays Nothing and no control is added to
    ''' the panel.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " Instance Variables "

    Private WithEvents m_SimCtrl As CUllageVolumeMassLengthSimulationCtrl

#End Region

#Region " Method - MyInitialize "

    Private Sub MyInitialize()

        'create the GUI object (control extender)
        'the extender is really some sort of master/detail control
        Me.m_SimCtrl = New CUllageVolumeMassLengthSimulationCtrl(Me, AppEnvironment, DeviceType) 
        Me.pnl_SimCtrlArea.Controls.Add(m_SimCtrl)
        Me.m_SimCtrl.Dock = DockStyle.Fill
        Me.SetLanguage(AppEnvironment.Language)

    End Sub


    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' m_SimCtrl is Nothing after the parameterless constructor, so the translator is passed on
        ' only once the control exists.
        If Not (m_SimCtrl Is Nothing) Then
            m_SimCtrl.SetLanguage(Translator)
        End If
    End Sub

    Private Sub CUllageVolumeMassLengthSimulation_SimulationStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStart
        ' Only a Yes answer sends the value; No leaves the simulation value unchanged.
        If Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(Me.FunctionArguments(WARNING_TEXT).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            Me.SetSimulationValue(Me.m_SimCtrl.SimulationValue)
        End If

    End Sub

    Private Sub CUllageVolumeMassLengthSimulation_SimulationStop(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SimulationStop
        StopSimulation()
    End Sub

    Private Sub CUllageVolumeMassLengthSimulation_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseCommConversionTable.eState) Handles Me.StateChanged
        ' Copies the device data into the control each time the state becomes Ready; other states
        ' leave the control's values as they were.
        If a_NewState = CSimulationBaseCommConversionTable.eState.Ready Then
            Me.m_SimCtrl.UpperTransducerLimit = Me.UpperTransducerLimit
            Me.m_SimCtrl.LowerTransducerLimit = Me.LowerTransducerLimit
            Me.m_SimCtrl.UnitClass = Me.UnitClass
            Me.m_SimCtrl.UnitCode = Me.UnitCode
            Me.m_SimCtrl.DeviceType = Me.DeviceType
        End If
    End Sub

    Private Sub m_SimCtrl_NewSimulationValueAvailable(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SimCtrl.NewSimulationValueAvailable
        ' Values produced while no simulation is active are dropped, and the start handler sends
        ' the control's current value instead.
        If Me.SimulationActive Then
            Me.SetSimulationValue(Me.m_SimCtrl.SimulationValue)
        End If
    End Sub

#End Region

End Class
