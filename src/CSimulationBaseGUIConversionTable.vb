''' <summary>
''' Simulation frame of the converted value (volume, mass or linearised length): headline, Start/Stop
''' button, status label and the panel pnl_SimCtrlArea, into which the subclass puts its slider and
''' value box. The panel is enabled only in Ready and CommunicationError; the limits (0 .. the
''' conversion value of the table's last pair) come from CSimulationBaseCommConversionTable.
''' </summary>
Partial Friend Class CSimulationBaseGUIConversionTable
    Inherits CSimulationBaseCommConversionTable

#Region "Definitions"

    ''' <summary>
    ''' Index into FunctionArguments whose Value becomes the headline text once
    ''' UpdateDataToExternalControlFinished fires: the first argument after the conversion type of
    ''' this GUI (index 13), as the headline follows the last fixed argument in the sibling bases.
    ''' </summary>
    Private Const PARAM_HEADLINE_TEXT As Integer = 14

    Private Const NAME_START As String = "HARTLib.Start"
    Private Const NAME_STOP As String = "HARTLib.Stop"

    Private Const NAME_CAP_SIM_COMM_ERROR As String = "HARTLib.CAP_SimulationCommError"
    Private Const NAME_MSG_SIM_COMM_ERROR As String = "HARTLib.Msg_SimulationCommError"

    Private Const NAME_SIM_ACTIVE As String = "HARTLib.SIM_Active"
    Private Const NAME_SIM_INACTIVE As String = "HARTLib.SIM_Inactive"

    Private Const NAME_CAP_SIM_INIT_FAILED As String = "HARTLib.CapSimulationInitializationFailed"
    Private Const NAME_MSG_SIM_INIT_FAILED As String = "HARTLib.Msg_SimulationInitializationFailed"

    ''' <summary>
    ''' Placeholders in the translated messages, replaced by the failing item, its response code
    ''' and the code's text.
    ''' </summary>
    Private Const TAG_ITEM As String = "[COMM_ITEM]"
    Private Const TAG_RESP_CODE As String = "[RESP_CODE]"
    Private Const TAG_RESP_CODE_TEXT As String = "[RESP_CODE_TEXT]"

#End Region

#Region "Constructor / Initialization"

    ''' <summary>
    ''' Designer constructor: no dictionaries are loaded and texts stay as set in the designer.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor that is called through the subclasses by the DTM main function.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        InitializeComponent()

        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' Both dictionaries must be loaded before SetLanguage, which runs UpdateGui and looks up
        ' the Start/Stop and status entries.
        Translator.AddDictionaryFile("HARTLibDictionary")
        Translator.AddDictionaryFile("DTMFunctions")

        SetLanguage(AppEnvironment.Language)

        lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        pnl_ControlArea.BackColor = ManufacturerInfo.IdentificationAreaBackColor

        ' The communication base raises no update after a successful read, so the headline is set here.
        lbl_Headline.Text = FunctionArguments(PARAM_HEADLINE_TEXT).Value
    End Sub

#End Region

#Region "Repaint function for UI elements"

    ''' <summary>
    ''' The panel accepts input only in Ready and CommunicationError; the button caption and the
    ''' status label follow SimulationActive.
    ''' </summary>
    Private Sub UpdateGui()

        Select Case SimulationState
            Case eState.Initialization
                Me.Enabled = False
            Case eState.InitializationFailed
                Me.Enabled = False
            Case eState.WaitingForConnection
                Me.Enabled = False
            Case eState.ReadDeviceVariableInfoStep1
                Me.Enabled = False
            Case eState.ReadDeviceVariableInfoStep2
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

        If SimulationActive Then
            CSimulationButton1.Text = Translator.GetEntry(NAME_STOP)
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_ACTIVE)
            lbl_SimStatus.BackColor = Color.LightGreen
        Else
            CSimulationButton1.Text = Translator.GetEntry(NAME_START)
            lbl_SimStatus.Text = Translator.GetEntry(NAME_SIM_INACTIVE)
            lbl_SimStatus.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        End If

    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' UpdateGui runs again so the button and status texts switch to the new language.
        UpdateGui()
    End Sub

#End Region

#Region "Start/Stop Events (Protected)"

    ''' <summary>
    ''' This class only raises these events. The subclass does the actual start or stop.
    ''' </summary>
    Protected Event SimulationStart(ByVal sender As Object, ByVal e As EventArgs)
    Protected Event SimulationStop(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Event Handler"

    Private Sub CSimulationBaseGUIConversionTable_StateChanged(ByVal a_sender As Object, ByVal a_NewState As CSimulationBaseCommConversionTable.eState) Handles Me.StateChanged

        Dim l_LastErrorState As eState = eState.none
        Dim l_LastErrorCmdItem As String = ""
        Dim l_LastErrorRespCode As Integer = -1
        Dim l_LastErrorRespCodeText As String = ""
        Dim l_Caption As String
        Dim l_Message As String

        ' The panel is updated before any message is shown, so it already reflects the new state.
        UpdateGui()

        Select Case a_NewState
            Case eState.InitializationFailed
                ' An invalid table or one of another type records no error: no message then.
                If GetLastError(l_LastErrorState, l_LastErrorCmdItem, l_LastErrorRespCode, l_LastErrorRespCodeText) = False Then
                    Exit Sub
                End If
                l_Caption = Translator.GetEntry(NAME_CAP_SIM_INIT_FAILED)
                l_Message = Translator.GetEntry(NAME_MSG_SIM_INIT_FAILED)

            Case eState.CommunicationError
                If GetLastError(l_LastErrorState, l_LastErrorCmdItem, l_LastErrorRespCode, l_LastErrorRespCodeText) = False Then
                    Exit Sub
                End If
                l_Caption = Translator.GetEntry(NAME_CAP_SIM_COMM_ERROR)
                l_Message = Translator.GetEntry(NAME_MSG_SIM_COMM_ERROR)

            Case Else
                Exit Sub
        End Select

        l_Message = l_Message.Replace(TAG_ITEM, l_LastErrorCmdItem)
        l_Message = l_Message.Replace(TAG_RESP_CODE, l_LastErrorRespCode.ToString)
        l_Message = l_Message.Replace(TAG_RESP_CODE_TEXT, l_LastErrorRespCodeText)

        AppEnvironment.ShowMessage(l_Message, l_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

    End Sub

    ''' <summary>
    ''' The click action and the button caption both follow SimulationActive.
    ''' </summary>
    Private Sub CSimulationButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CSimulationButton1.Click
        If SimulationActive Then
            RaiseEvent SimulationStop(Me, New EventArgs)
        Else
            RaiseEvent SimulationStart(Me, New EventArgs)
        End If
    End Sub

    Private Sub CSimulationBaseGUIConversionTable_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' The headline keeps its designer text until this event fires.
        lbl_Headline.Text = FunctionArguments(PARAM_HEADLINE_TEXT).Value
    End Sub

#End Region

End Class
