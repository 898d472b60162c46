' Builds the simulation screen on top of the base communication class. It loads translations,
' enables or disables the whole control by the current simulation state, and switches the
' start/stop button caption and the status label. On every StateChanged from the base it repaints
' the screen. For InitializationFailed or CommunicationError it also fetches the last error and
' shows it in a message, with placeholders filled in. Button clicks become the protected
' SimulationStart or SimulationStop events, and the headline is filled from a function argument
' once the base finishes its external control update.
#Region "Imports used Namespaces"

Imports System
Imports System.ComponentModel
Imports System.Timers
Imports System.Windows.Forms

Imports DTM
Imports IKS.DTM.PrivateFunctions
Imports Serialization
Imports HART.HART_dll
Imports JALDETO.GUI

#End Region

Partial Friend Class CSimulationBaseGUISensorValue
    Inherits CSimulationBaseCommSensorValue

#Region "Definitions"

    ''' <summary>
    ''' Index into FunctionArguments whose Value becomes the headline text once the base reports its
    ''' external control update finished.
    ''' </summary>
    Private Const PARAM_HEADLINE_TEXT As Integer = 18
    '-----------------------------------------------------------------------------------------------------------------
    ' class constants
    '-----------------------------------------------------------------------------------------------------------------
    Private Const NAME_START As String = "HARTLib.Start"
    ''' <summary>
    ''' Translator keys; UpdateGui picks NAME_STOP or NAME_START for the button caption by
    ''' SimulationActive.
    ''' </summary>
    Private Const NAME_STOP As String = "HARTLib.Stop"

    Private Const NAME_CAP_SIM_COMM_ERROR As String = "HARTLib.CAP_SimulationCommError"
    Private Const NAME_MSG_SIM_COMM_ERROR As String = "HARTLib.Msg_SimulationCommError"

    Private Const NAME_SIM_ACTIVE As String = "HARTLib.SIM_Active"
    Private Const NAME_SIM_INACTIVE As String = "HARTLib.SIM_Inactive"

    Private Const NAME_CAP_SIM_INIT_FAILED As String = "HARTLib.CapSimulationInitializationFailed"
    Private Const NAME_MSG_SIM_INIT_FAILED As String = "HARTLib.Msg_SimulationInitializationFailed"

    ''' <summary>
    ''' Placeholders in the translated error messages. They are replaced by the failing command
    ''' item, the response code as decimal text and its description. None is a substring of another,
    ''' so the order of the Replace calls does not matter.
    ''' </summary>
    Private Const TAG_ITEM As String = "[COMM_ITEM]"
    Private Const TAG_RESP_CODE As String = "[RESP_CODE]"
    Private Const TAG_RESP_CODE_TEXT As String = "[RESP_CODE_TEXT]"

#End Region

#Region "Constructor / Destructor / Initialization"

    ''' <summary>
    ''' Designer constructor; it skips MyInitialize, so no dictionaries are added and no language is
    ''' set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        'Initialisierungen nach InitializeComponent() hinzufügen.

    End Sub

    ''' <summary>
    ''' Constructor that is called by the IKS DTM main function
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        'Initialisierungen nach InitializeComponent() hinzufügen.

        MyInitialize()
    End Sub

    ''' <summary>
    ''' The dictionaries must be added before SetLanguage, because the overridden SetLanguage calls
    ''' UpdateGui, which already looks up entries through Translator.
    ''' </summary>
    Private Sub MyInitialize()
        '
        'Translator instance
        Translator.AddDictionaryFile("HARTLibDictionary")
        Translator.AddDictionaryFile("DTMFunctions")

        SetLanguage(AppEnvironment.Language)

        'GUI Elements
        lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        pnl_ControlArea.BackColor = ManufacturerInfo.IdentificationAreaBackColor

    End Sub

#End Region

#Region "Repaint function for UI elements"
    ''' <summary>
    ''' Only Ready and CommunicationError enable the control. Every other listed state disables it,
    ''' so start/stop can't be clicked while the simulation is busy. A state not listed leaves
    ''' Enabled unchanged.
    ''' </summary>
    Private Sub UpdateGui()

        Select Case SimulationState
            Case eState.Initialization
                Me.Enabled = False
            Case eState.InitializationFailed
                Me.Enabled = False
            Case eState.WaitingForConnection
                Me.Enabled = False
            Case eState.ReadDeviceVariableInfo
                Me.Enabled = False
            Case eState.Ready
                Me.Enabled = True
            Case eState.SetSimulationValue
                Me.Enabled = False
            Case eState.StopSimulation
                Me.Enabled = False
            Case eState.CommunicationError
                Me.Enabled = True
        End Select

        ' The caption names the action a click will perform: Stop while the simulation is active,
        ' Start otherwise.
        If SimulationActive Then
            CSimulationButton1.Text = Translator.GetEntry(NAME_STOP)
        Else
            CSimulationButton1.Text = Translator.GetEntry(NAME_START)
        End If

        If SimulationActive Then
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_ACTIVE)
            lbl_SimStatus.BackColor = Color.LightGreen
        Else
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_INACTIVE)
            lbl_SimStatus.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        End If


    End Sub

    ''' <summary>
    ''' Repaints after the base switches language, so the button and status texts follow the new
    ''' language.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)
        UpdateGui()
    End Sub
#End Region

#Region "Start/Stop Events (Protected)"

    ''' <summary>
    ''' This class only raises these events from the button click; it handles neither of them.
    ''' </summary>
    Protected Delegate Sub SimulationStartEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Protected Delegate Sub SimulationStopEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Protected Event SimulationStart As SimulationStartEventHandler
    Protected Event SimulationStop As SimulationStopEventHandler

#End Region

#Region "Event Handler"

    Private Sub CSimulationBaseGUI_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseCommSensorValue.eState) Handles Me.StateChanged

        ' Defaults for the error details: -1 as response code and empty texts.
        Dim l_LastErrorState As eState = Nothing
        Dim l_LastErrorCmdItem As String = ""
        Dim l_LastErrorRespCode As Integer = -1
        Dim l_LastErrorRespCodeText As String = ""
        Dim strCaption As String
        Dim strData As String
        Dim bResult As Boolean

        strCaption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)

        ' Repaint before any message is shown, so the enabled state and texts already match the
        ' new state.
        UpdateGui()

        'if we have a communication error or simulation initialization failed get the last error
        Select Case a_NewState
            Case eState.InitializationFailed
                ' If GetLastError returns False, a failed initialization shows no message at all.
                bResult = GetLastError(l_LastErrorState, l_LastErrorCmdItem, l_LastErrorRespCode, l_LastErrorRespCodeText)
                If (bResult = False) Then
                    Exit Sub
                End If

                strCaption = Translator.GetEntry(NAME_CAP_SIM_INIT_FAILED)
                strData = Translator.GetEntry(NAME_MSG_SIM_INIT_FAILED)
                ' Example: the template "Item [COMM_ITEM] answered [RESP_CODE] ([RESP_CODE_TEXT])"
                ' with item "Cmd 3", code 5 and text "Too few data bytes" yields "Item Cmd 3
                ' answered 5 (Too few data bytes)".
                strData = strData.Replace(TAG_ITEM, l_LastErrorCmdItem)
                strData = strData.Replace(TAG_RESP_CODE, l_LastErrorRespCode.ToString)
                strData = strData.Replace(TAG_RESP_CODE_TEXT, l_LastErrorRespCodeText)

                AppEnvironment.ShowMessage(strData, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            ' Same filling as for a failed initialization, but with the communication-error
            ' caption and message. Any other new state shows nothing.
            Case eState.CommunicationError
                bResult = GetLastError(l_LastErrorState, l_LastErrorCmdItem, l_LastErrorRespCode, l_LastErrorRespCodeText)
                If (bResult = True) Then
                    strCaption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)
                    strData = Translator.GetEntry(NAME_MSG_SIM_COMM_ERROR)
                    strData = strData.Replace(TAG_ITEM, l_LastErrorCmdItem)
                    strData = strData.Replace(TAG_RESP_CODE, l_LastErrorRespCode.ToString)
                    strData = strData.Replace(TAG_RESP_CODE_TEXT, l_LastErrorRespCodeText)

                    AppEnvironment.ShowMessage(strData, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                End If

        End Select

    End Sub

    ''' <summary>
    ''' The caption and the raised event both depend on SimulationActive, so a click raises the
    ''' event matching the text shown.
    ''' </summary>
    Private Sub CSimulationButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CSimulationButton1.Click
        'Startet Simulation oder stoppt

        If SimulationActive Then
            RaiseEvent SimulationStop(Me, New EventArgs)
        Else
            RaiseEvent SimulationStart(Me, New EventArgs)
        End If

    End Sub

    Private Sub CSimulationBaseGUI_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished

        ' The headline is read only after the base signals that its data update for the external
        ' control is done.
        lbl_Headline.Text = FunctionArguments(PARAM_HEADLINE_TEXT).Value

    End Sub

#End Region

End Class
