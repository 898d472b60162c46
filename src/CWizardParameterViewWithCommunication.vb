Imports JALDETO.GUI
Imports JALDETO.QuickSetupWizard
Imports IKS.DTM.GUI
Imports IKS.GUI.ControlFunctions
Imports IKS.HMGUI

Imports IKS.DTM.PrivateFunctions
Imports IKS.Conversion

''' <summary>
''' Wizard page that talks to the device through a chain of asynchronous reads and writes. Each step
''' stores the reply it expects in m_MyState and then starts a transaction.
''' UserControl_CommTransactionsFinished picks the next step from that state. Closing is signalled
''' through OnReadyToBeClosed, which ResetStateMashine calls wherever the sequence ends.
''' </summary>
Public Class CWizardParameterViewWithCommunication

  Inherits CWizardParameterView

#Region "private declaration"
  ''' <summary>
  ''' Each state names the reply being awaited. DoNothing means idle: CommTransactionsFinished then
  ''' ignores replies, and CreateDeviceControlCommunication only starts from this state.
  ''' </summary>
  Private Enum MyStateMachine
    DoNothing = 0
    CreateCommunication_CheckFunctionRunning = 1
    CreateCommunication_TerminatingRunningFunction = 2
    CreateCommunication_WaitingForFunctionTermination = 3
    DeviceFunctionStep1 = 4
    PerformTransferFunction = 5
    AbortCommunication_WaitingForFunctionTermination = 6
    AbortCommunication_ResettingFunctionStep = 7
    AbortCommunication_PerformingResetFunctionStep = 8
    AbortCommunication_WaitingForResetFunctionStep = 9
    ReadAllParameters = 10
  End Enum
  ''' <summary>
  ''' These are offsets from the "AdditionalCommunication" marker in FunctionArguments. For example,
  ''' with the marker at 20, scope is 21, time is 26 and the error message is 29. Offsets 1 to 4
  ''' must stay contiguous because PerformTransferCo1Settings copies them in a loop.
  ''' </summary>
  Private Const FUNCTION_SCOPE_INDEX = 1
  Private Const FUNCTION_CHANNEL_INDEX = 2
  Private Const FUNCTION_CODE_INDEX = 3
  Private Const FUNCTION_STEP_INDEX = 4
  Private Const FUNCTION_STATE_INDEX = 5
  Private Const FUNCTION_TIME_INDEX = 6
  Private Const FUNCTION_CODE_VALUE_INDEX = 7
  Private Const FUNCTION_CHANNEL_VALUE_INDEX = 8
  Private Const ERROR_MESSAGE_DEVICE_FUNCTION_FAILURE_INDEX = 9
  ''' <summary>
  ''' The wait counter starts at -1 and goes up once per wait in every waiting phase. Only
  ''' CreateDeviceControlCommunication sets it back. It exceeds this limit at 5, which is the sixth
  ''' wait.
  ''' </summary>
  Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION = 4
  Private m_StepsWaitedForFunctionTermination As Integer
  Private m_PrivateDialogsAllowed As Boolean

  Private m_MyState As MyStateMachine

  Private m_PrivateDictionaryInitalized As Boolean = False


#End Region


#Region "Constructors"
  ''' <summary>
  ''' default constructor; needed by designer; don't use it!
  ''' </summary>
  Public Sub New()
    MyBase.New()

    InitializeComponent()
  End Sub

  ''' <summary>
  ''' main constructor
  ''' </summary>
  ''' <param name="a_args">function arguments for construction of all parameter controls</param>
  Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    MyBase.New(a_args, a_env)


    ' The DTMFunctions dictionary is added before SetLanguage, so entries looked up later, such as
    ' the connection texts in the error handler, can come from it.
    Translator.AddDictionaryFile("DTMFunctions")
    m_PrivateDictionaryInitalized = True

    InitializeComponent()
    SetLanguage(AppEnvironment.Language)
    m_PrivateDialogsAllowed = False
    SetPrivateDialogBehaviour()

  End Sub
  

  Private Sub SetPrivateDialogBehaviour()

    If AppEnvironment.PrivateDialogEnabled = True Then
      m_PrivateDialogsAllowed = True
    Else
      m_PrivateDialogsAllowed = False
      Exit Sub
    End If


  End Sub

#End Region


#Region "base class overrides"
  ''' <summary>
  ''' appropriately sets the language
  ''' </summary>
  ''' <param name="a_strLanguage">new language to set to</param>
  ''' <remarks></remarks>
  Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
    MyBase.SetLanguage(a_strLanguage)
  End Sub


  ''' <summary>
  ''' Going back to DoNothing makes later finished events do nothing and allows a new sequence to
  ''' start. Every call ends the close sequence, so the page then reports that it may close.
  ''' </summary>
  Private Sub ResetStateMashine()
    m_MyState = MyStateMachine.DoNothing
    OnReadyToBeClosed()
  End Sub

  ''' <summary>
  ''' Initiates a sequence of Write commands which initiates a temporary DV to PV transfer function
  ''' in the device. This function then sets the device back to the state it was when the DTM was opened
  ''' the first time. The communication is implemented as state machine so the methods will be used in 
  ''' different order to perform the flow-charted sequence. After the function is resetted in the device
  ''' a normal parameter transfer can be performed in the DTM
  ''' </summary>
  ''' <remarks></remarks>
  Public Overrides Sub PrepareToBeClosed()
    ' This only starts the sequence and returns. The page reports that it may close later, through
    ' OnReadyToBeClosed.
    CreateDeviceControlCommunication()
  End Sub

#End Region

  ''' <summary>
  ''' Adds one control for each argument before the "AdditionalCommunication" marker, starting at
  ''' index 1. Only arguments flagged ShowToUser move the row down, so a hidden argument's control
  ''' takes the same position as the next one. Rows start at 1, so y is 50, then 80, and so on.
  ''' </summary>
  Public Overrides Sub InitializeParameterControls(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

    Dim i As Integer
    Dim iLastStandardParamCtrlIndex As Integer = 1
    Dim iAdditionalCommStartIndex As Integer
    Dim ParameterControlItem As ParameterControl.ParameterControl
    'Now add also the function arguments into the dependencies
    iAdditionalCommStartIndex = SimpleHelpFunctions.ArgIndex(a_args, "AdditionalCommunication")
    For i = 1 To (iAdditionalCommStartIndex - 1)
      ParameterControlItem = New ParameterControl.ParameterControl
      ParameterControlItem.Size = New System.Drawing.Size(800, 21)
      ParameterControlItem.LabelWidth = 350
      ParameterControlItem.UnitWidth = 100
      ParameterControlItem.Location = New System.Drawing.Point(3, 20 + iLastStandardParamCtrlIndex * 30)
      ParameterControlItem.Name = "ParameterControl1"
      ParameterControlItem.ParameterId = a_args(i).ID
      ParameterControlItem.TabIndex = 10 + i
      Me.Controls.Add(ParameterControlItem)
      m_Dependencies.Add(ParameterControlItem, Nothing, Nothing, Nothing)
      If ((a_args(i).ParameterFlags And IKS.DTM.PrivateFunctions.eArgParamFlags.ShowToUser) <> 0) Then
        iLastStandardParamCtrlIndex += 1
      End If
    Next
  End Sub

  Public Sub CreateDeviceControlCommunication()

    Dim additionalCommStartIndex As Integer
    Dim readFunctionArguments(5) As IKS.DTM.PrivateFunctions.IFunctionArgument


    ' If a sequence is running, a second call is dropped rather than queued.
    If m_MyState <> MyStateMachine.DoNothing Then
      'if reached here the state machine is still busy
      Exit Sub
    End If
    ' Set to -1 so that the first wait brings it to 0.
    m_StepsWaitedForFunctionTermination = -1

    'in a first step, we need to find out, if the function is running
    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If
    'as the first step check if the function is already running in the device
    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    readFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    readFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    readFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    readFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_STEP_INDEX)
    readFunctionArguments(4) = FunctionArguments(additionalCommStartIndex + FUNCTION_STATE_INDEX)
    readFunctionArguments(5) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    ' The state is set before the request so that the finished event always dispatches to the
    ' matching handler.
    m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning
    ReadFromDevice(readFunctionArguments)

  End Sub


  ''' <summary>
  ''' Goes straight to the transfer only when the device reports exactly the values that the abort
  ''' and reset writes set, with state 0. Any other combination, including state 255, is aborted
  ''' first.
  ''' </summary>
  Private Sub CreateCommunication_CheckIfFunctionRunning()
    Dim addCommStartIndex As Integer
    addCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    If (FunctionArguments(addCommStartIndex + FUNCTION_CODE_INDEX).IntValue = 251 _
    And FunctionArguments(addCommStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 251 _
    And FunctionArguments(addCommStartIndex + FUNCTION_STEP_INDEX).IntValue = 251 _
    And FunctionArguments(addCommStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250 _
    And FunctionArguments(addCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 0) Then

      PerformTransferCo1Settings()
      Exit Sub
    End If
    'if reached here, we will have to reset the function for a at min 1 sec and then restart normal communication
    CreateCommunication_AbortRunningFunction()
  End Sub

  ''' <summary>
  ''' The values go into the shared argument objects before the communication check. The write array
  ''' refers to those same objects, so the device gets what was just set.
  ''' </summary>
  Private Sub CreateCommunication_AbortRunningFunction()
    Dim additionalCommStartIndex As Integer
    Dim writeFunctionArguments(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_STEP_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250

    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    writeFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    writeFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    writeFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_STEP_INDEX)
    writeFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
    WriteToDevice(writeFunctionArguments)
  End Sub

  Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
    Dim additionalCommStartIndex As Integer
    Dim readFunctionArguments(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    readFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    readFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    readFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    readFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    readFunctionArguments(4) = FunctionArguments(additionalCommStartIndex + FUNCTION_STATE_INDEX)
    readFunctionArguments(5) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
    ReadFromDevice(readFunctionArguments)
  End Sub

  'check if state is terminating (=3) and the step time to wait is >0; then the step has
  'to wait the given time in 50 msec slices before the next check
  'if the state is terminated (=0) the function has terminated
  Private Sub CreateCommunication_WaitForFunctionTerminating()
    Dim iAdditionalCommStartIndex As Integer
    Dim iWaitingTimeMSec As Integer

    iAdditionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    If (FunctionArguments(iAdditionalCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 _
    And FunctionArguments(iAdditionalCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue > 0) Then
      'wait exactly the given time
      iWaitingTimeMSec = Convert.ToInt32(FunctionArguments(iAdditionalCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue * 1000 + 1)
      ' DoEvents between slices keeps the window responsive. It also lets other events run while
      ' this handler is still on the stack.
      While iWaitingTimeMSec > 0
        System.Threading.Thread.Sleep(50)
        iWaitingTimeMSec -= 50
        System.Windows.Forms.Application.DoEvents()
      End While
      m_StepsWaitedForFunctionTermination += 1   ' wait exactly max x steps
      If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
        ResetStateMashine() : Exit Sub
      End If
      CreateCommunication_CheckIfFunctionTerminatingRunning()
      Exit Sub
    End If
    'if the state is terminated (=0) the function is ready to receive commands
    If (FunctionArguments(iAdditionalCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 0) Then
      PerformTransferCo1Settings()
      Exit Sub
    End If
    'something went wrong..
    ResetStateMashine()
  End Sub

  ''' <summary>
  ''' Sets scope to 4, takes channel and code from their value slots at offsets 8 and 7, and sets
  ''' step to 1. The loop then writes offsets 1 to 4 in the order scope, channel, code, step.
  ''' </summary>
  Private Sub PerformTransferCo1Settings()
    Dim i As Integer
    Dim iAdditionalCommStartIndex As Integer
    Dim functionArgumentsToWrite(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

    iAdditionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    FunctionArguments(iAdditionalCommStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 4
    FunctionArguments(iAdditionalCommStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = FunctionArguments(iAdditionalCommStartIndex + FUNCTION_CHANNEL_VALUE_INDEX).IntValue
    FunctionArguments(iAdditionalCommStartIndex + FUNCTION_CODE_INDEX).IntValue = FunctionArguments(iAdditionalCommStartIndex + FUNCTION_CODE_VALUE_INDEX).IntValue
    FunctionArguments(iAdditionalCommStartIndex + FUNCTION_STEP_INDEX).IntValue = 1


    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    For i = 0 To 3
      functionArgumentsToWrite(i) = FunctionArguments(iAdditionalCommStartIndex + FUNCTION_SCOPE_INDEX + i)
    Next

    ' When this write finishes, the dispatcher goes straight to AbortDeviceControlCommunication.
    ' The started function is then waited for and reset.
    m_MyState = MyStateMachine.DeviceFunctionStep1
    WriteToDevice(functionArgumentsToWrite)
  End Sub


  ''' <summary>
  ''' at first, it is checked if the function is still performing it's action, if it terminates
  ''' the function will be reset in the device. Then a normal parameter transfer can be performed
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub AbortDeviceControlCommunication()
    ' Unlike CreateDeviceControlCommunication, this has no busy check and does not reset the wait
    ' counter.
    AbortCommunication_CheckIfFunctionIsRunning()
  End Sub

  Private Sub AbortCommunication_CheckIfFunctionIsRunning()
    Dim additionalCommStartIndex As Integer
    Dim readFunctionArguments(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    'as the first step check if the function is already running in the device
    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    readFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    readFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    readFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    readFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    readFunctionArguments(4) = FunctionArguments(additionalCommStartIndex + FUNCTION_STATE_INDEX)
    readFunctionArguments(5) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
    ReadFromDevice(readFunctionArguments)


  End Sub

  ''' <summary>
  ''' Here every state other than 3 with a positive time counts as terminated and moves on to the
  ''' reset. The create path ends the sequence instead.
  ''' </summary>
  Private Sub AbortCommunication_WaitingForFunctionTermination()
    Dim addCommStartIndex As Integer
    Dim iWaitingTimeMSec As Integer

    addCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    If (FunctionArguments(addCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 _
    And FunctionArguments(addCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue > 0) Then
      iWaitingTimeMSec = Convert.ToInt32(FunctionArguments(addCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue * 1000 + 1)
      While iWaitingTimeMSec > 0
        System.Threading.Thread.Sleep(50)
        iWaitingTimeMSec -= 50
        System.Windows.Forms.Application.DoEvents()
      End While
      m_StepsWaitedForFunctionTermination += 1   ' wait exactly max x steps
      If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
        ResetStateMashine() : Exit Sub
      End If
      AbortCommunication_CheckIfFunctionIsRunning()
      Exit Sub
    End If
    'if reached here, the function is terminated and the function will be reset
    m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep
    AbortCommunication_ResetFunctionStep()
  End Sub

  ''' <summary>
  ''' Writes the same values as CreateCommunication_AbortRunningFunction. These are the values
  ''' CreateCommunication_CheckIfFunctionRunning accepts as idle.
  ''' </summary>
  Private Sub AbortCommunication_ResetFunctionStep()
    Dim additionalCommStartIndex As Integer
    Dim writeFunctionArguments(3) As IKS.DTM.PrivateFunctions.IFunctionArgument


    'To avoid a waiting time we set the variables for the ResetFunction in the device
    'and reset the DTM variables to the state it was at the first start of the DTM
    'so that the DTM can start normal parameter transmission and communication
    'at the beginning.
    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_STEP_INDEX).IntValue = 251
    FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250


    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    writeFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    writeFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    writeFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_STEP_INDEX)
    writeFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
    WriteToDevice(writeFunctionArguments)
  End Sub

  ''' <summary>
  ''' Both an error and 100 % progress end the sequence and signal close, so a failed read-all does
  ''' not keep the page open.
  ''' </summary>
  Private Sub ReadAllParametersDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)
    If String.IsNullOrEmpty(a_strErrorMsg) = False Then
      'an Error during communication
      ResetStateMashine()
      Exit Sub
    End If
    If a_nProgressPercent >= 100 Then
      ResetStateMashine()
    End If
  End Sub
  Private Sub PerformReadAllParameters()

    ' ReadAllParameters has no branch in the dispatcher, so finished events during the read have
    ' no effect. Progress arrives only through the delegate.
    m_MyState = MyStateMachine.ReadAllParameters

    ICommunication.readCompleteDeviceAsync(AddressOf ReadAllParametersDelegate)

  End Sub

  ''' <summary>
  ''' After the reset write, state 3 with a positive time waits and rereads. Anything else goes on
  ''' to read all parameters.
  ''' </summary>
  Private Sub AbortCommunication_WaitingForResetFunctionStep()
    Dim iAdditionalCommStartIndex As Integer
    Dim iWaitingTimeMSec As Integer
    iAdditionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    If (FunctionArguments(iAdditionalCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 _
    And FunctionArguments(iAdditionalCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue > 0) Then
      'wait exactly the given time
      iWaitingTimeMSec = Convert.ToInt32(FunctionArguments(iAdditionalCommStartIndex + FUNCTION_TIME_INDEX).DoubleValue * 1000 + 1)
      While iWaitingTimeMSec > 0
        System.Threading.Thread.Sleep(50)
        iWaitingTimeMSec -= 50
        System.Windows.Forms.Application.DoEvents()
      End While
      m_StepsWaitedForFunctionTermination += 1   ' wait exactly max x steps
      If (m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
        ResetStateMashine() : Exit Sub
      End If
      AbortCommunication_CheckFunctionResetState()
      Exit Sub
    End If
    'if reached here, the reset function terminated
    PerformReadAllParameters()
  End Sub

  Private Sub AbortCommunication_CheckFunctionResetState()
    Dim additionalCommStartIndex As Integer
    Dim readFunctionArguments(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

    If ICommunication Is Nothing Then
      ResetStateMashine()
      Exit Sub
    End If

    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    readFunctionArguments(0) = FunctionArguments(additionalCommStartIndex + FUNCTION_SCOPE_INDEX)
    readFunctionArguments(1) = FunctionArguments(additionalCommStartIndex + FUNCTION_CHANNEL_INDEX)
    readFunctionArguments(2) = FunctionArguments(additionalCommStartIndex + FUNCTION_CODE_INDEX)
    readFunctionArguments(3) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    readFunctionArguments(4) = FunctionArguments(additionalCommStartIndex + FUNCTION_STATE_INDEX)
    readFunctionArguments(5) = FunctionArguments(additionalCommStartIndex + FUNCTION_TIME_INDEX)
    m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
    ReadFromDevice(readFunctionArguments)
  End Sub


#Region "Write and Read from device asynchronous finished events"
  ''' <summary>
  ''' State 255 during the first check goes straight back to the check, which then aborts. During
  ''' the abort wait it first shows the message text stored in the Name of the argument at offset 9,
  ''' then goes on with the normal dispatch below.
  ''' </summary>
  Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
    Dim additionalCommStartIndex As Integer
    Dim retrievedMessage As String

    If m_MyState = MyStateMachine.DoNothing Then
      Exit Sub
    End If

    'Handle also the case that READ FUNCTION CODE (temp. DV to PV transfer)
    'did not return a value
    additionalCommStartIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, "AdditionalCommunication")
    If (FunctionArguments(additionalCommStartIndex + FUNCTION_STATE_INDEX).IntValue = 255) Then
      If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
        CreateCommunication_CheckIfFunctionRunning()
        Exit Sub
      ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
        retrievedMessage = FunctionArguments(additionalCommStartIndex + ERROR_MESSAGE_DEVICE_FUNCTION_FAILURE_INDEX).Name
        AppEnvironment.ShowMessage(retrievedMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
      End If
    End If

    If (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning) Then
      'next step after check for function running is reset of the function
      CreateCommunication_CheckIfFunctionRunning()
    ElseIf (m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction) Then
      CreateCommunication_CheckIfFunctionTerminatingRunning()
    ElseIf (m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination) Then
      CreateCommunication_WaitForFunctionTerminating()
    ElseIf m_MyState = MyStateMachine.DeviceFunctionStep1 Then
      AbortDeviceControlCommunication()
      Exit Sub
    ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
      AbortCommunication_WaitingForFunctionTermination()
      Exit Sub
    ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
      AbortCommunication_WaitingForResetFunctionStep()
    ElseIf m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
      AbortCommunication_CheckFunctionResetState()
      Exit Sub
    ElseIf m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
      AbortCommunication_CheckFunctionResetState()
      Exit Sub
    End If

  End Sub
  ''' <summary>
  ''' Any failed transaction ends the sequence and signals close. Only a failure of the first read
  ''' shows the no-connection message.
  ''' </summary>
  Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
    Dim strMessage As String
    Dim strTitle As String

    If m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
      strMessage = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
      strTitle = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
      AppEnvironment.ShowMessage(strMessage, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
      ResetStateMashine()
      Exit Sub
    End If
    ResetStateMashine()
  End Sub
#End Region

End Class
