' Puts a Windows Forms surface on top of the simulation communication base class. Each state
' change reported by the base refreshes the form: the form is enabled or disabled, and the
' start/stop button and status label follow SimulationActive. Failed initialization and
' communication errors also produce a translated message, filled with the details from
' GetLastError. The button does not start or stop anything itself; it raises SimulationStart or
' SimulationStop for derived classes to act on. The parameterized constructor must call
' InitializeComponent before MyInitialize, because MyInitialize sets colours on designer controls.
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CSimulationBaseComm.eState

Friend Class CSimulationBaseGUI
    Inherits CSimulationBaseComm

    '******************************************************************************************************************************************************
    '*
    '* Constants
    '*
    '******************************************************************************************************************************************************
    Private Const PARAM_HEADLINE_TEXT As Integer = 19

    ''' <summary>
    ''' Dictionary keys resolved through Translator; they only translate after MyInitialize has
    ''' loaded the dictionaries.
    ''' </summary>
    Private Const NAME_START As String = "HARTLib.Start"
    Private Const NAME_STOP As String = "HARTLib.Stop"

    Private Const NAME_CAP_SIM_COMM_ERROR As String = "HARTLib.CAP_SimulationCommError"
    Private Const NAME_MSG_SIM_COMM_ERROR As String = "HARTLib.Msg_SimulationCommError"

    Private Const NAME_SIM_ACTIVE As String = "HARTLib.SIM_Active"
    Private Const NAME_SIM_INACTIVE As String = "HARTLib.SIM_Inactive"

    Private Const NAME_CAP_SIM_INIT_FAILED As String = "HARTLib.CapSimulationInitializationFailed"
    Private Const NAME_MSG_SIM_INIT_FAILED As String = "HARTLib.Msg_SimulationInitializationFailed"

    ''' <summary>
    ''' Placeholders in the translated error texts. "[RESP_CODE]" is not contained in
    ''' "[RESP_CODE_TEXT]" (the fifth-last character differs: "]" versus "_"), so the order of the
    ''' Replace calls does not matter.
    ''' </summary>
    Private Const TAG_ITEM As String = "[COMM_ITEM]"
    Private Const TAG_RESP_CODE As String = "[RESP_CODE]"
    Private Const TAG_RESP_CODE_TEXT As String = "[RESP_CODE_TEXT]"


    '******************************************************************************************************************************************************
    '*
    '* Events
    '*
    '******************************************************************************************************************************************************
    Protected Event SimulationStart(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised only from the button click handler; derived classes react to them.
    ''' </summary>
    Protected Event SimulationStop(ByVal sender As Object, ByVal e As EventArgs)

    '******************************************************************************************************************************************************
    '*
    '* Methods
    '*
    '******************************************************************************************************************************************************
    Public Sub New()
        ' Unlike the other constructor, this one skips MyInitialize, so no dictionaries are loaded
        ' and no colours or texts are set.
        MyBase.New()

        'Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment, ByVal a_UseOffset As Boolean)
        MyBase.New(a_args, a_env, a_UseOffset)

        'Dieser Aufruf ist für Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Call MyInitialize()
    End Sub

    Private Sub MyInitialize()

        ' Both dictionaries are added before SetLanguage, so the UpdateGui call that SetLanguage
        ' triggers already finds the button and status texts.
        Call Translator.AddDictionaryFile("HARTLibDictionary")
        Call Translator.AddDictionaryFile("DTMFunctions")

        Call SetLanguage(AppEnvironment.Language)

        lbl_Headline.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        pnl_ControlArea.BackColor = ManufacturerInfo.IdentificationAreaBackColor

    End Sub

    Private Sub UpdateGui()

        ' Only Ready and CommunicationError enable the form, so the user can act again after an
        ' error. Any state not listed here leaves Enabled unchanged.
        Select Case SimulationState
            Case eState.Initialization
                Enabled = False

            Case eState.InitializationFailed
                Enabled = False

            Case eState.WaitingForConnection
                Enabled = False

            Case eState.ReadDeviceVariableInfo
                Enabled = False

            Case eState.Ready
                Enabled = True

            Case eState.SetSimulationValue
                Enabled = False

            Case eState.StopSimulation
                Enabled = False

            Case eState.CommunicationError
                Enabled = True
        End Select

        ' While a simulation runs, the button offers Stop; otherwise it offers Start.
        If SimulationActive = True Then
            CSimulationButton1.Text = Translator.GetEntry(NAME_STOP)
        Else
            CSimulationButton1.Text = Translator.GetEntry(NAME_START)
        End If

        If SimulationActive = True Then
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_ACTIVE)
            lbl_SimStatus.BackColor = Color.LightGreen
        Else
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_INACTIVE)
            lbl_SimStatus.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        End If

    End Sub

    ''' <summary>
    ''' Calls the base first, so the new language is in effect before UpdateGui re-reads the
    ''' translated texts.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        Call UpdateGui()
    End Sub


    Private Sub CSimulationBaseGUI_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseComm.eState) Handles Me.StateChanged

        Dim eErrState As eState
        Dim strErrItem As String = ""
        Dim iErrRespCode As Integer = -1
        Dim strErrRespCodeText As String = ""

        Dim strMsg As String
        Dim strCaption As String

        strCaption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)

        ' Refreshes the form before any message box appears, so the dialog opens over a form that
        ' already shows the new state.
        Call UpdateGui()

        Select Case a_NewState

            Case eState.InitializationFailed
                ' If the base has no stored error, no message is shown. The caption then stays
                ' unused.
                If GetLastError(eErrState, strErrItem, iErrRespCode, strErrRespCodeText) = False Then
                    Exit Sub
                End If

                strCaption = Translator.GetEntry(NAME_CAP_SIM_INIT_FAILED)

                strMsg = Translator.GetEntry(NAME_MSG_SIM_INIT_FAILED)
                strMsg = strMsg.Replace(TAG_ITEM, strErrItem)
                ' For example, the text "Item [COMM_ITEM], code [RESP_CODE] ([RESP_CODE_TEXT])"
                ' with item "Cmd 48", code 5 and text "Too few" becomes "Item Cmd 48, code 5 (Too
                ' few)".
                strMsg = strMsg.Replace(TAG_RESP_CODE, iErrRespCode.ToString())
                strMsg = strMsg.Replace(TAG_RESP_CODE_TEXT, strErrRespCodeText)
                AppEnvironment.ShowMessage(strMsg, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            ' Same message flow as failed initialization, but with the communication error caption
            ' and text.
            Case eState.CommunicationError
                If GetLastError(eErrState, strErrItem, iErrRespCode, strErrRespCodeText) = False Then
                    Exit Sub
                End If

                strCaption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)

                strMsg = Translator.GetEntry(NAME_MSG_SIM_COMM_ERROR)
                strMsg = strMsg.Replace(TAG_ITEM, strErrItem)
                strMsg = strMsg.Replace(TAG_RESP_CODE, iErrRespCode.ToString())
                strMsg = strMsg.Replace(TAG_RESP_CODE_TEXT, strErrRespCodeText)
                AppEnvironment.ShowMessage(strMsg, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        End Select
    End Sub

    ''' <summary>
    ''' Picks the event from the current SimulationActive value; the label and button text change
    ''' only when a later state change calls UpdateGui.
    ''' </summary>
    Private Sub CSimulationButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CSimulationButton1.Click

        If SimulationActive = True Then
            RaiseEvent SimulationStop(Me, New System.EventArgs)
        Else
            RaiseEvent SimulationStart(Me, New System.EventArgs)
        End If

    End Sub


    Private Sub CSimulationBaseGUI_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished

        ' Reads the argument value each time the base signals the update is finished, so the
        ' headline follows the current arguments.
        lbl_Headline.Text = FunctionArguments(PARAM_HEADLINE_TEXT).Value

    End Sub

End Class
