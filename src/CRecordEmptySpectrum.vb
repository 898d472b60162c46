' Runs the device's empty-spectrum recording as a dialog driven by a state machine, where each
' asynchronous device read or write sets m_MyStateMachineStatus before it starts. The
' CommTransactionsFinished, parameter-tree and update-data events then use that status to choose
' the next step. Before recording it checks the device for a running function and stops it if
' needed. It writes the recording parameters and starts steps 1 and 2, then polls until the device
' has finished. It can block-transfer the spectrum and draw it as a preview, and then either
' accepts it with step 3 or rejects it. Every path ends with a reset sequence that returns the
' status to DoNothing.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports IKS.DTM.GUI.ParameterControl

''' <summary>
''' class for record empty spectrum user interface.
''' </summary>
<CLSCompliant(False)> Partial Public Class CRecordEmptySpectrum
    Inherits CJaldetoAuxPrivateGUIComm

    'Constants of index in args of Block transfer byte array
    Private Const BLOCK_TRANSFER_BYTE_ARRAY_START_INDEX As Integer = 0
    ''' <summary>
    ''' Port passed to CBlockTransfer.ReadSequence when the preview spectrum is read.
    ''' </summary>
    Private Const PORT_FOR_BLOCK_TRANSFER As Integer = 127
    ''' <summary>
    ''' Used only as the Maximum of the preview progress bar, so TransmissionStep values above 4096
    ''' leave the bar where it is.
    ''' </summary>
    Private Const MAX_BYTES_OF_SPECTRUM_LINES As Integer = 4096
    'Constants for the function and parameter selection arrays
    Private Const KEY_COM_START As String = "COM_START"
    'and the function argument indexes for the Device function call
    Private Const FUNCTION_SCOPE_INDEX As Integer = 1
    ''' <summary>
    ''' Offsets added to the index ArgIndex returns for KEY_COM_START, so the argument list must
    ''' hold its entries in this order after that key; changing one value moves every read and write
    ''' that uses it.
    ''' </summary>
    Private Const FUNCTION_CHANNEL_INDEX As Integer = 2
    Private Const FUNCTION_CODE_RENAME As Integer = 3
    Private Const FUNCTION_STEP_INDEX As Integer = 4
    Private Const FUNCTION_STATE_INDEX As Integer = 5
    Private Const FUNCTION_TIME_INDEX As Integer = 6
    ''' <summary>
    ''' Offset of the argument passed as the tree node to ParameterTreeCommunication_WithFinishEvent
    ''' when the recording parameters are written; offset 22 plays the same role for the enabled
    ''' flag.
    ''' </summary>
    Private Const TREE_NODE_OF_SPECIAL_FOLDER_TO_WRITE_WITH_TREE_FOLDER_2 As Integer = 7
    ''' <summary>
    ''' Offsets 8 to 10 are the three values written together in Write_Recording_Parameters and read
    ''' again to build the preview.
    ''' </summary>
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX As Integer = 8
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE As Integer = 9
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE As Integer = 10
    ''' <summary>
    ''' Offsets 11 to 19 and 21 are the ten values LoadPreviewParameter reads before the preview
    ''' spectrum is drawn.
    ''' </summary>
    Private Const PREVIEW_SENSOR_CALIBRATION_OFFSET As Integer = 11
    Private Const PREVIEW_SENSOR_CALIBRATION_FACTOR As Integer = 12
    Private Const PREVIEW_ANTENNA_EXTENSION As Integer = 13
    Private Const PREVIEW_DISTANCE_PIECE As Integer = 14
    Private Const PREVIEW_REFERENCE_OFFSET As Integer = 15
    Private Const PREVIEW_TANK_HEIGHT As Integer = 16
    Private Const PREVIEW_LENGTH_UNIT As Integer = 17
    Private Const PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR As Integer = 18
    Private Const PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET As Integer = 19
    ''' <summary>
    ''' Sent with function step 2, and set to 1 and written to the parameter tree before step 3 is
    ''' sent.
    ''' </summary>
    Private Const PARAMETER_EMPTY_SPECTRUM_ENABLED As Integer = 20
    Private Const PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR As Integer = 21
    Private Const TREE_NODE_OF_SPECIAL_FOLDER_TO_WRITE_WITH_TREE_FOLDER_1 As Integer = 22

    'and the text index constant
    Private Const KEY_TEXT_COMMON_START As String = "TEXT_COMMON_START"
    ''' <summary>
    ''' Offsets from the KEY_TEXT_COMMON_START index; each entry's Value is a dictionary key that is
    ''' passed through Translator.GetEntry.
    ''' </summary>
    Private Const TXT_EMPTY_SPECTRUM_HEADLINE As Integer = 1
    Private Const TXT_USER_INTERACTION_ABORT_FUNCTION_INDEX As Integer = 2
    Private Const TXT_EMPTY_SPECTRUM_PERFORM_RECORDING_INDEX As Integer = 3
    Private Const TXT_EMPTY_SPECTRUM_RECORDING_SUCCESS_INDEX As Integer = 4
    Private Const TXT_EMPTY_SPECTRUM_ACCEPT_EMPTY_SPECTRUM_INDEX As Integer = 5
    Private Const TXT_EMPTY_SPECTRUM_OVERALL_PROGRESS_INDEX As Integer = 6
    Private Const TXT_EMPTY_SPECTRUM_WAITING_FOR_THE_DEVICE_INDEX As Integer = 7
    Private Const TXT_EMPTY_SPECTRUM_RECORDING_ENDED_INDEX As Integer = 8
    Private Const TXT_EMPTY_SPECTRUM_LOAD_PREVIEW_QUESTION_INDEX As Integer = 9
    Private Const TXT_EMPTY_SPECTRUM_EMPTY_SPETRUM_PREVIEW_INDEX As Integer = 10
    Private Const TXT_EMPTY_SPECTRUM_FUNCTION_STILL_RUNNING_INDEX As Integer = 11
    Private Const TEXT_DEVICE_FUNCTION_FAILED_INDEX As Integer = 12

    'Constants for text array of comboboxes start
    Private Const KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START As String = "TEXT_START_EMPTY_SPECTRUM_TYPE"
    ''' <summary>
    ''' Offsets from the KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START index, one for each recording type.
    ''' </summary>
    Private Const TXT_EMPTY_SPECTRUM_TYPE_FULL_MAX_INDEX As Integer = 1
    Private Const TXT_EMPTY_SPECTRUM_TYPE_FULL_AVERAGE_INDEX As Integer = 2
    Private Const TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_MAX_INDEX As Integer = 3
    Private Const TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_AVERAGE_INDEX As Integer = 4
    Private Const TXT_EMPTY_SPECTRUM_TYPE_ADAPTIVE_MAX_INDEX As Integer = 5
    Private Const TXT_EMPTY_SPECTRUM_TYPE_ADAPTIVE_AVERAGE_INDEX As Integer = 6


    'Constants for length unit 
    'Constants for the function and parameter selection arrays
    Private Const KEY_LENGTH_UNIT_START As String = "UNIT_START"
    'and the function argument indexes for the Device function call
    Private Const LENGTH_UNIT_INDEX As Integer = 1
    ''' <summary>
    ''' Offsets from the KEY_LENGTH_UNIT_START index; offset 1 is copied into the unit class code
    ''' before the recording parameters are written.
    ''' </summary>
    Private Const USER_DEFINED_LENGTH_UNIT_TEXT_INDEX As Integer = 2
    ''' <summary>
    ''' Turns the device's time value into milliseconds for the sleep loops and the waiting progress
    ''' bar; for example, 2.5 becomes 2500.
    ''' </summary>
    Private Const MILLISECONDS_FACTOR As Integer = 1000

    'constant for progress bar update
    Private Const PROGRESS_BAR_UPDATE_SPEED As Integer = 100 'means 1/10 sec or 100 msec
    ''' <summary>
    ''' Maximum of the overall progress bar. The code sets it to 1 when step 1 starts, to 2 on
    ''' accept, to 3 on reject or after step 3, and to 4 when a run ends in any way.
    ''' </summary>
    Private Const OVERALL_UPDATE_MAX_STEPS As Integer = 4

    ''' <summary>
    ''' Block transfer protocol object for the reading of the empty spectrum.
    ''' </summary>
    Friend WithEvents m_BlockTransfer As CBlockTransfer
    ''' <summary>
    ''' Collects the preview parameters and the scaled spectrum lines that are passed to
    ''' DrawSpectrum.
    ''' </summary>
    Private m_SpectrumInformation As CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum.TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum

    ''' <summary>
    ''' Private status variable of the state machine to control the record empty spectrum transaction.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_MyStateMachineStatus As MyStateMachine

    ''' <summary>
    ''' Private variable for a counter to count the steps needed as the function on device is started or close.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer

    ''' <summary>
    ''' The wait counter starts at -1 and is increased once per wait. After the sixth wait it
    ''' reaches 5, which is more than 4, so the sequence gives up instead of reading again.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
    ''' <summary>
    ''' Boolean to enable/disable private dialogs. This has to be set to false in automation systems.
    ''' </summary>
    Private m_privateDialogsAllowed As Boolean

    ''' <summary>
    ''' Translated texts are cached here by SetLanguage, so the question boxes show the texts in the
    ''' language last set.
    ''' </summary>
    Private m_StillRunningFunctionWarningText As String
    Private m_StillRunningEmptySpectrumWarningText As String
    Private m_UserQuestionLoadEmptySpectrum As String = ""
    Private m_AcceptRecordingUserQuestion As String

    Private Enum UserDecision
        RecordEmptySpectrum
        NoRecordEmptySpectrum
    End Enum

    ''' <summary>
    ''' Set by the accept question and used by ComAbortionEndedCorrect to show either the success
    ''' label or the rejected label.
    ''' </summary>
    Private m_UserDecision As UserDecision = UserDecision.RecordEmptySpectrum
    Private m_EmptySpectrumDisplay As CEmptySpectrumDisplayRecordEmptySpectrum
    ''' <summary>
    ''' Read from the device with the preview parameters and multiplied into every spectrum line
    ''' before drawing.
    ''' </summary>
    Private m_EmptySpectrumAmplitudeScalingFactor As Double

    Private m_args() As IFunctionArgument
    ''' <summary>
    ''' Filled by NewSequenceAvailable and read when the preview parameters arrive, so the block
    ''' transfer must finish before LoadPreviewParameter starts.
    ''' </summary>
    Private m_SpectrumLines() As Long


    ''' <summary>
    ''' Constructor to bottom up create a new instance of this form with WinForms-Designer
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor to programatically create a new instance of this form
    ''' </summary>
    ''' <param name="a_args">Array that holds the function arguments</param>
    ''' <param name="a_env">Class that hold the Environment for function execution</param>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        ' The base class receives the arguments and environment first; FunctionArguments,
        ' Translator and AppEnvironment, used below, come from it.
        MyBase.New(a_args, a_env)

        m_args = a_args
        'This call if required by the Windows Form Designer.
        InitializeComponent()
        ' Hides the progress controls before any texts are set; SetLanguage then fills the labels
        ' from the argument list.
        InitializeParameter()
        'Add every file to the translator that contains texts needed by this functions GUI.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        SetLanguage(Me.AppEnvironment.Language)

        'Check for Private dialog handling
        m_privateDialogsAllowed = False
        ' Copies the environment's PrivateDialogEnabled flag. When it is False, every question box
        ' is skipped and the code takes the accepting or aborting branch without asking.
        SetPrivateDialogBehaviour()
        m_BlockTransfer = New CBlockTransfer(a_env.Communication)
        ' Segment length for the block transfer; the preview progress bar counts the steps it
        ' reports.
        m_BlockTransfer.SegmentLength = 64
        m_EmptySpectrumDisplay = New CEmptySpectrumDisplayRecordEmptySpectrum
        m_EmptySpectrumDisplay.Dock = DockStyle.Fill
        Me.PanelEmptySpectrum.Controls.Add(m_EmptySpectrumDisplay)
        m_EmptySpectrumDisplay.SetLanguage(Me.Translator)
        m_EmptySpectrumDisplay.SetVisible(True) 'empty spectrum page within tab page
        m_SpectrumInformation = New CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum.TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum()

        ' Default unit text, kept until the preview parameters supply the device's length unit.
        m_SpectrumInformation.UnitText = "m"
        'check the communication for reading
        If ICommunication Is Nothing Then
            Me.Enabled = False
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Default to enable and disable progress bars and labels
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeParameter()
        ActivateOverallProgressBar(False)
        ' The bar counts in overall steps of 0 to 4, unlike the waiting bar, which counts in
        ' milliseconds.
        ProgressBarOverallProgress.Maximum = OVERALL_UPDATE_MAX_STEPS
        ActivateWaitingForDeviceProgressBar(False)
        LabelComDone.Visible = False
        LabelComDoneRejected.Visible = False

    End Sub

    ''' <summary>
    ''' Shows or hides the overall label and bar together, and clears the value only when showing
    ''' them, so a run that is hidden keeps its last value.
    ''' </summary>
    Private Sub ActivateOverallProgressBar(ByVal status As Boolean)
        LabelOverallProgress.Visible = status
        ProgressBarOverallProgress.Visible = status
        If status = True Then
            ProgressBarOverallProgress.Value = 0
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for the waiting label and bar; Wait_Until_Recording_Is_Done resets its Maximum
    ''' for each wait.
    ''' </summary>
    Private Sub ActivateWaitingForDeviceProgressBar(ByVal status As Boolean)
        LabelWaitingForDeviceRecording.Visible = status
        ProgressBarRequestingEmptySpectrum.Visible = status
        If status = True Then
            ProgressBarRequestingEmptySpectrum.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Method to get the information about the private dialog enabling of the environment
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetPrivateDialogBehaviour()
        ' The constructor sets the flag to False first, so this is the only place it can become
        ' True.
        If AppEnvironment.PrivateDialogEnabled = True Then
            m_privateDialogsAllowed = True
        Else
            m_privateDialogsAllowed = False
        End If
    End Sub

    ''' <summary>
    ''' Altering the SetLanguage method.
    ''' In addition calls to the language setting of the following tab pages will be performed.
    ''' </summary>
    ''' <param name="a_strLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        'set the language for myself
        MyBase.SetLanguage(a_strLanguage)

        ' Each text is found at KEY_TEXT_COMMON_START plus a fixed offset, and its Value is
        ' translated. This must run after the dictionary files are added, or the lookups miss.
        Dim argStartIndex As Integer = ArgIndex(Me.FunctionArguments, KEY_TEXT_COMMON_START)
        m_StillRunningFunctionWarningText = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_USER_INTERACTION_ABORT_FUNCTION_INDEX).Value)
        Button_StartRecording.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_PERFORM_RECORDING_INDEX).Value)
        LabelComDone.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_RECORDING_SUCCESS_INDEX).Value)
        m_AcceptRecordingUserQuestion = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_ACCEPT_EMPTY_SPECTRUM_INDEX).Value)
        LabelOverallProgress.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_OVERALL_PROGRESS_INDEX).Value)
        LabelWaitingForDeviceRecording.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_WAITING_FOR_THE_DEVICE_INDEX).Value)
        LabelHeadline.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_HEADLINE).Value)
        LabelComDoneRejected.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_RECORDING_ENDED_INDEX).Value)
        m_UserQuestionLoadEmptySpectrum = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_LOAD_PREVIEW_QUESTION_INDEX).Value)
        LabelReadingEmptySpectrumPreview.Text = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_EMPTY_SPETRUM_PREVIEW_INDEX).Value)
        m_StillRunningEmptySpectrumWarningText = Translator.GetEntry(FunctionArguments(argStartIndex + TXT_EMPTY_SPECTRUM_FUNCTION_STILL_RUNNING_INDEX).Value)

    End Sub

    ''' <summary>
    ''' Set the state machine to the do nothing start of a new transaction
    ''' </summary>
    ''' <remarks>Can be run from any status of the state machine to force a new activation of the function.</remarks>
    Private Sub ResetStateMashine()
        m_MyStateMachineStatus = MyStateMachine.DoNothing
    End Sub


    ''' <summary>
    ''' First step in Device Calibration communication.
    ''' </summary>
    ''' <remarks>Set the state machine status.</remarks>
    Private Sub CreateDeviceControlCommunication()
        ' Only starts from DoNothing, so a second click while a sequence runs does nothing. The
        ' wait counter is reset to -1 here so that the termination wait allows its full number of
        ' retries.
        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            m_StepsWaitedForFunctionTermination = -1
            Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
            ' Six arguments are read in this order. CreateCommunication_CheckIfFunctionRunning
            ' then reads their values back through FunctionArguments, because these array slots
            ' refer to the same argument objects.
            Dim DeviceFunctionArguments(5) As IFunctionArgument
            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX)
            DeviceFunctionArguments(5) = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX)
            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning
            ReadFromDevice(DeviceFunctionArguments)
        End If
    End Sub

    ''' <summary>
    ''' Method to activate the empty spectrum record in advance if proper answer is given.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ComCreationEndedCorrect()
        ' A clean start always goes straight on to function step 1.
        PerformCommunicationItself_FunctionStep1_WaitForParameters()
    End Sub

    Private Sub ComCreationEndedIncorrect()
        'reset state machine status
        ResetStateMashine()
    End Sub
    ''' <summary>
    ''' Perform checking if the device is busy by executing different function
    ''' </summary>
    ''' <remarks>Valid if the communication function returns without error or OTHER for code rename (indicating that no function is running on the device).
    ''' The state MyStateMachine status will set to appropriate value in the next step.</remarks>
    Private Sub CreateCommunication_CheckIfFunctionRunning()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' The read-back values are compared with the values
        ' CreateCommunication_AbortRunningFunction writes (&HFB is 251, &HFA is 250) and a state
        ' of 0. When all five match, step 1 starts at once; any other combination leads to the
        ' abort path.
        If FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = &HFB _
          And FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = &HFB _
          And FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = &HFB _
          And FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA _
          And FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = 0 Then
            'Other function is not running reset status start function steps 
            ResetStateMashine()
            ComCreationEndedCorrect()
        Else
            'Other function ask for abort of recording empty spectrum only if private dialogs allowed
            If m_privateDialogsAllowed = True Then
                Dim m_ReturnFromAbortMsgBox As DialogResult
                m_ReturnFromAbortMsgBox = AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If m_ReturnFromAbortMsgBox = DialogResult.Yes Then
                    'Abort function with communication
                    CreateCommunication_AbortRunningFunction()
                End If
                If m_ReturnFromAbortMsgBox = DialogResult.No Then
                    ResetStateMashine()
                    ComCreationEndedIncorrect()
                End If
            Else 'if no private dialogs allowed then do what told
                'Abort function with communication
                CreateCommunication_AbortRunningFunction()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initiate the stop of a running function with the GW-function
    ''' </summary>
    ''' <remarks>Set the state machine status to "terminating a running function".</remarks>
    Private Sub CreateCommunication_AbortRunningFunction()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Writes the four values that the check in CreateCommunication_CheckIfFunctionRunning
        ' compares against. The status is set before WriteToDevice so that the finished event goes
        ' on to CreateCommunication_CheckIfFunctionTerminatingRunning.
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            Dim DeviceFunctionArguments(3) As IFunctionArgument

            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction
            WriteToDevice(DeviceFunctionArguments)
        End If
    End Sub

    ''' <summary>
    ''' Perform checking if the device is busy by executing different function again
    ''' </summary>
    ''' <remarks>Valid if the communication function returns without error or OTHER for code rename (indicating that no function is running on the device).
    ''' The state MyStateMachine status will set to appropriate value in the next step.</remarks>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            Dim DeviceFunctionArguments(5) As IFunctionArgument

            ' Reads the six values again, this time in scope, channel, code, step, state, time
            ' order, so that CreateCommunication_WaitForFunctionTerminating can judge the state
            ' and time.
            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX)
            DeviceFunctionArguments(5) = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX)
            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
            ReadFromDevice(DeviceFunctionArguments)
        End If
    End Sub


    Private Sub CreateCommunication_WaitForFunctionTerminating()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' State 3 together with a positive time means the device is still working. The UI thread
        ' sleeps for that time and then reads again; any state other than 3 or 0 ends the
        ' sequence.
        If FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 And CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            ' Example: a time of 2.5 gives CInt(2501) = 2501 ms. Three 1000 ms sleeps bring it to
            ' -499, so the wait lasts 3000 ms. Application.DoEvents keeps the form painting while
            ' it waits.
            Dim lookupabortdelay As Integer = CInt(CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            Do While lookupabortdelay > 0
                System.Threading.Thread.Sleep(MILLISECONDS_FACTOR)
                lookupabortdelay -= MILLISECONDS_FACTOR
                ' Added for update Screen immediately
                Application.DoEvents()
            Loop
            'increment wait status counter
            m_StepsWaitedForFunctionTermination += 1
            'check if a timeout has occured while waiting for abortion
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                'abort as timeout
                ResetStateMashine()
                ComCreationEndedIncorrect()
                Exit Sub
            End If
            ' check the code rename state again
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = 0 Then
            'ready flag or not defined state detected
            ResetStateMashine()
            ' State 0 counts as ready, so function step 1 starts without another check.
            ComCreationEndedCorrect()
        Else
            'execution flag or aborted flag is detected -> device is busy or in an undefined state
            'init finishing softly
            'reset state machine status
            ResetStateMashine()
            ComCreationEndedIncorrect()
        End If
    End Sub

    Public Sub PerformCommunicationItself_FunctionStep1_WaitForParameters()
        ' Overall progress step 1 marks the start of the recording function.
        ProgressBarOverallProgress.Value = 1
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(3) As IFunctionArgument

        ' Sets scope 0, channel 250, code 7 and step 1, then writes them. When the write finishes,
        ' the dispatcher sees FunctionStep1_StartingFunction and moves on to
        ' Write_Recording_Parameters.
        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 0
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 7
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 1

        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
        DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction
        WriteToDevice(DeviceFunctionArguments)

    End Sub
    ''' <summary>
    ''' Writes the same four values as PerformCommunicationItself_FunctionStep1_WaitForParameters
    ''' and sets the same status, but without touching the overall progress bar.
    ''' </summary>
    Public Sub WriteDeviceFunctionParameters()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(3) As IFunctionArgument

        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 0
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 7
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 1

        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
        DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction
        WriteToDevice(DeviceFunctionArguments)
    End Sub

    Public Sub Write_Recording_Parameters()
        ' The status is set before the tree write. OnParameterTreeCommunicationFinished checks it
        ' and goes on to PerformMeasurementAveraging.
        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_A_WriteRecordingParameters
        Dim lengthmeasureArgStartIndex As Integer = ArgIndex(FunctionArguments, KEY_LENGTH_UNIT_START)
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Copies the length unit at KEY_LENGTH_UNIT_START + 1 into the unit class code. The
        ' preview later uses that code in CSpectrumUnitConversion.ConvertValue.
        FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX).IntValue = _
            FunctionArguments(lengthmeasureArgStartIndex + LENGTH_UNIT_INDEX).IntValue

        Dim DeviceFunctionArguments(2) As IFunctionArgument
        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE)

        ' Writes unit code, partial distance and recording type as one parameter-tree transaction.
        ' Success is handled by OnParameterTreeCommunicationFinished and failure by
        ' OnParameterTreeCommunicationFinishedWithError, which resets the state machine.
        MyBase.ParameterTreeCommunication_WithFinishEvent(FunctionArguments(argStartIndex + TREE_NODE_OF_SPECIAL_FOLDER_TO_WRITE_WITH_TREE_FOLDER_2), IKS.DTM.PrivateFunctions.ReadWriteRequestedEventArgs.ReadWriteModes.Write, DeviceFunctionArguments)

    End Sub
    ''' <summary>
    ''' Function step 2, written with the same scope, channel and code as step 1 plus the
    ''' empty-spectrum enabled parameter.
    ''' </summary>
    Public Sub PerformMeasurementAveraging()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(4) As IFunctionArgument
        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 0
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 7
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 2

        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
        DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
        DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep2_PerformMeasurementAveraging
        WriteToDevice(DeviceFunctionArguments)

    End Sub
    Public Sub Check_If_Function_Running()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Without communication the sequence ends here. Otherwise the six status values are read,
        ' and Wait_Until_Recording_Is_Done inspects them.
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            Dim DeviceFunctionArguments(5) As IFunctionArgument

            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX)
            DeviceFunctionArguments(5) = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX)
            m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function
            ReadFromDevice(DeviceFunctionArguments)
        End If
    End Sub

    Public Sub Wait_Until_Recording_Is_Done()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)

        Dim function_state As Integer = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue
        Dim function_time As Double = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).DoubleValue
        ' State 3 with a positive time means the recording is still running. The timer handler
        ' polls again when the bar is full, so this method may run several times for one
        ' recording.
        If function_state = 3 And function_time > 0 Then

            ActivateWaitingForDeviceProgressBar(True)
            TimerProgressbarProgress.Enabled = True
            TimerProgressbarProgress.Interval = PROGRESS_BAR_UPDATE_SPEED
            ' The bar counts milliseconds; for example, a time of 1.5 gives a Maximum of 1500,
            ' which the timer fills in steps of 100 ms.
            ProgressBarRequestingEmptySpectrum.Maximum = CInt(function_time * MILLISECONDS_FACTOR)
            ProgressBarRequestingEmptySpectrum.Value = 0
            TimerProgressbarProgress.Start()

        Else
            'Ask user if he agrees to read the empty spectrum

            If m_privateDialogsAllowed = True Then
                Dim m_ReturnFromLoadPreviewQuestion As System.Windows.Forms.DialogResult
                Dim m_ReturnFromQuestionAcceptRecordedEmptySpectrum As System.Windows.Forms.DialogResult

                ' Yes loads the spectrum for a preview, and the accept question follows once it is
                ' drawn. No asks about accepting at once, without a preview.
                m_ReturnFromLoadPreviewQuestion = AppEnvironment.ShowMessage(m_UserQuestionLoadEmptySpectrum, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                If m_ReturnFromLoadPreviewQuestion = Windows.Forms.DialogResult.Yes Then

                    LabelReadingEmptySpectrumPreview.Visible = True
                    ProgressBarReadingPreview.Visible = True
                    ' The preview bar is sized in bytes and is driven by the block transfer's
                    ' TransmissionStep event.
                    ProgressBarReadingPreview.Maximum = MAX_BYTES_OF_SPECTRUM_LINES
                    ProgressBarReadingPreview.Step = 1
                    ProgressBarReadingPreview.Value = 0
                    LoadPreviewSpectrum()

                Else
                    'Question to the user: Do you accept the recorded empty spectrum?
                    m_ReturnFromQuestionAcceptRecordedEmptySpectrum = AppEnvironment.ShowMessage(m_AcceptRecordingUserQuestion, "", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button1)
                    If m_ReturnFromQuestionAcceptRecordedEmptySpectrum = Windows.Forms.DialogResult.Yes Then
                        m_UserDecision = UserDecision.RecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 2
                        ' Accept path: the enabled parameter is set and written, then step 3 is
                        ' sent.
                        EnableEmptySpectrumEnabledParameter()

                    Else
                        m_UserDecision = UserDecision.NoRecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 3
                        ' Reject path: the status is still FunctionStep2_A_Waiting_For_Function
                        ' here, which is one of the three states AbortDeviceControlCommunication
                        ' acts on.
                        AbortDeviceControlCommunication()
                    End If
                End If
            Else
                EnableEmptySpectrumEnabledParameter()
            End If
        End If
    End Sub

    Public Sub LoadPreviewParameter()
        ' The status is set before the read, so the finished event runs the preview-building
        ' branch of the dispatcher, which needs m_SpectrumLines to be filled already.
        m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(9) As IFunctionArgument
        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + PREVIEW_SENSOR_CALIBRATION_OFFSET)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + PREVIEW_SENSOR_CALIBRATION_FACTOR)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + PREVIEW_ANTENNA_EXTENSION)
        DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + PREVIEW_DISTANCE_PIECE)
        DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + PREVIEW_REFERENCE_OFFSET)
        DeviceFunctionArguments(5) = FunctionArguments(argStartIndex + PREVIEW_TANK_HEIGHT)
        DeviceFunctionArguments(6) = FunctionArguments(argStartIndex + PREVIEW_LENGTH_UNIT)
        DeviceFunctionArguments(7) = FunctionArguments(argStartIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR)
        DeviceFunctionArguments(8) = FunctionArguments(argStartIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET)
        DeviceFunctionArguments(9) = FunctionArguments(argStartIndex + PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR)
        ReadFromDevice(DeviceFunctionArguments)

    End Sub

    Public Sub LoadPreviewSpectrum()
        m_MyStateMachineStatus = MyStateMachine.ReadingBlockTransferForSpectrumPreview
        ' Starts the block transfer. The data arrives in NewSequenceAvailable, which calls
        ' LoadPreviewParameter; errors and a closed connection reset the state machine.
        m_BlockTransfer.ReadSequence(PORT_FOR_BLOCK_TRANSFER, Globals.ALL_POSSIBLE_PORTS)
    End Sub

    Public Sub EnableEmptySpectrumEnabledParameter()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' If the value is not already 1, it is set in the argument list and an update event is
        ' raised. UpdateDataFromExternalControlFinished then calls
        ' WritingEmptySpectrumEnabledParameter; if it is already 1, the write happens at once.
        If FunctionArguments(argStartIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue <> 1 Then
            'write enabled
            m_MyStateMachineStatus = MyStateMachine.UpdatingEmptySpectrumEnabledParameter
            FunctionArguments(argStartIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue = 1
            MyBase.RaiseUpdateDataEvent()
        Else
            'write to device because already written to control
            WritingEmptySpectrumEnabledParameter()
        End If
    End Sub
    Public Sub WritingEmptySpectrumEnabledParameter()
        ' The status tells OnParameterTreeCommunicationFinished to call AcceptNewEmptySpectrum
        ' when this single-value tree write succeeds.
        m_MyStateMachineStatus = MyStateMachine.WritingEmptySpectrumEnabledParameter
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(0) As IFunctionArgument
        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED)
        MyBase.ParameterTreeCommunication_WithFinishEvent(FunctionArguments(argStartIndex + TREE_NODE_OF_SPECIAL_FOLDER_TO_WRITE_WITH_TREE_FOLDER_1), IKS.DTM.PrivateFunctions.ReadWriteRequestedEventArgs.ReadWriteModes.Write, DeviceFunctionArguments)
    End Sub
    ''' <summary>
    ''' Method to activate the acceptance of the new empty spectrum.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AcceptNewEmptySpectrum()

        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        Dim DeviceFunctionArguments(3) As IFunctionArgument

        ' Function step 3, with the same scope, channel and code as steps 1 and 2. When it
        ' finishes, the dispatcher moves the overall bar to 3 and starts the reset sequence.
        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 0
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 7
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 3

        DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
        DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
        DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
        DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum
        WriteToDevice(DeviceFunctionArguments)
    End Sub

    Private Sub AbortDeviceControlCommunication()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Acts only in these three states, which are the three states the accept, reject and
        ' step-3 paths can be in when they call it; in any other state it does nothing.
        If m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum _
        Or m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function _
        Or m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview Then
            'init a new start
            'reset the step counter of waited steps
            m_StepsWaitedForFunctionTermination = -1
            ' The counter is already reset to -1 above, so the two waits of the reset sequence
            ' share the same retry allowance.
            If ICommunication Is Nothing Then
                'reset state machine status
                ResetStateMashine()
                ' connection failed abort this function
            Else
                AbortCommunication_CheckIfFunctionIsRunning()
            End If
        End If
    End Sub

    Private Sub ComAbortionEndedCorrect()
        ' OVERALL_UPDATE_MAX_STEPS shows the overall bar full on every ending, whether
        ' successful or not.
        ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
        ' The label shown depends on the last answer to the accept question, which starts as
        ' RecordEmptySpectrum, so runs without private dialogs show the success label.
        If m_UserDecision = UserDecision.RecordEmptySpectrum Then
            LabelComDone.Visible = True
        End If
        If m_UserDecision = UserDecision.NoRecordEmptySpectrum Then
            LabelComDoneRejected.Visible = True
        End If
        ResetStateMashine()
    End Sub

    Private Sub ComAbortionEndedIncorrect()
        ' A failed or timed-out reset still fills the overall bar but shows neither result label.
        ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
        ResetStateMashine()
    End Sub

    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            Dim DeviceFunctionArguments(5) As IFunctionArgument

            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX)
            DeviceFunctionArguments(5) = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX)
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
            ReadFromDevice(DeviceFunctionArguments)
        End If
    End Sub


    Private Sub AbortCommunication_WaitingForFunctionTermination()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Same busy test as the creation phase, but it sleeps in 50 ms steps. Example: a time of
        ' 2.5 gives 2501 ms, which takes 51 sleeps, or 2550 ms, before the loop ends.
        If FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 And CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            Dim lookupabortdelay As Integer = CInt(CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            Do While lookupabortdelay > 0
                System.Threading.Thread.Sleep(50)
                lookupabortdelay -= 50
                ' Added for update Screen immediately
                Application.DoEvents()
            Loop
            'increment wait status counter
            m_StepsWaitedForFunctionTermination += 1
            'check if a timeout has occured while waiting for abortion
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                'abort as timeout
                ResetStateMashine()
                ComAbortionEndedIncorrect()
                Exit Sub
            End If
            ' check the code rename state again
            AbortCommunication_CheckIfFunctionIsRunning()
        Else
            ' Any state other than busy moves on to writing the reset values 251, 251, 251, 250.
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep

            AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    Private Sub AbortCommunication_ResetFunctionStep()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Writes the same four values as CreateCommunication_AbortRunningFunction. The status is
        ' set to PerformingResetFunctionStep so that the finished event reads the state back.
        FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX).IntValue = 251
        FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX).IntValue = 250
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            Dim DeviceFunctionArguments(3) As IFunctionArgument
            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_STEP_INDEX)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
            WriteToDevice(DeviceFunctionArguments)
        End If

    End Sub

    Private Sub AbortCommunication_CheckFunctionResetState()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        If ICommunication Is Nothing Then
            'reset state machine status
            ResetStateMashine()
            ' connection failed abort this function
        Else
            ' Reads only five values, with time before state;
            ' AbortCommunication_WaitingForResetFunctionStep uses just the state and time.
            Dim DeviceFunctionArguments(4) As IFunctionArgument

            DeviceFunctionArguments(0) = FunctionArguments(argStartIndex + FUNCTION_SCOPE_INDEX)
            DeviceFunctionArguments(1) = FunctionArguments(argStartIndex + FUNCTION_CHANNEL_INDEX)
            DeviceFunctionArguments(2) = FunctionArguments(argStartIndex + FUNCTION_CODE_RENAME)
            DeviceFunctionArguments(3) = FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX)
            DeviceFunctionArguments(4) = FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX)

            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
            ReadFromDevice(DeviceFunctionArguments)
        End If
    End Sub

    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
        ' Still busy: it waits as above and reads the state again. Anything else counts as a
        ' successful reset, and ComAbortionEndedCorrect finishes the run.
        If FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = 3 And CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            Dim lookupabortdelay As Integer = CInt(CDbl(FunctionArguments(argStartIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            Do While lookupabortdelay > 0
                System.Threading.Thread.Sleep(50)
                lookupabortdelay -= 50
                ' Added for update Screen immediately
                Application.DoEvents()
            Loop
            'increment wait status counter
            m_StepsWaitedForFunctionTermination += 1
            'check if a timeout has occured while waiting for abortion
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                'abort as timeout
                ResetStateMashine()
                ComAbortionEndedIncorrect()
                Exit Sub
            End If
            ' check the code rename state again
            AbortCommunication_CheckFunctionResetState()
        Else
            ResetStateMashine()
            ComAbortionEndedCorrect()
        End If
    End Sub
    ''' <summary>
    ''' A method needed to implement the communication transaction within one Merlin transblock in the Private dialogs of Merlin
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UserControlLoop_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        'just in case that this was triggered by other functions e.g. the reset function over the DevelopmentMode
        ' we do check for our update status.
        If Not m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            'first check if the function state is FF
            Dim argStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COM_START)
            ' A state value of &HFF is handled before the normal dispatch only in these two
            ' statuses; in every other status the normal dispatch below runs.
            If FunctionArguments(argStartIndex + FUNCTION_STATE_INDEX).IntValue = &HFF Then
                'only in case of FF
                If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                    CreateCommunication_CheckIfFunctionRunning()
                    Exit Sub
                ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                    ' In the abort wait, &HFF shows the translated failure text, fills the overall
                    ' bar and ends the run without the reset write.
                    Dim argtextstartindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_COMMON_START)
                    AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(argtextstartindex + TEXT_DEVICE_FUNCTION_FAILED_INDEX).Value), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    ResetStateMashine()
                    ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
                    Exit Sub
                End If
            End If


            'IF the function was reset then we could call the diverse check functions by
            'checking as the diverse recall parameters.
            If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                ' Each finished device read or write sends the current status to its next step.
                ' Statuses not listed here, such as the tree-write and update-data statuses, move
                ' on through their own events instead.
                CreateCommunication_CheckIfFunctionRunning()
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
                CreateCommunication_CheckIfFunctionTerminatingRunning()
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                CreateCommunication_WaitForFunctionTerminating()
            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction Then
                'Write Parameters
                Write_Recording_Parameters()
            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep2_PerformMeasurementAveraging Then
                'Wait for DSP task
                Check_If_Function_Running()
            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function Then
                'Wait for DSP task
                Wait_Until_Recording_Is_Done()
            ElseIf m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview Then
                ' Copies the preview parameters just read into m_SpectrumInformation, reading the
                ' recording type and partial distance from the values written earlier.
                m_SpectrumInformation.formSensorCalibrationOffset = FunctionArguments(argStartIndex + PREVIEW_SENSOR_CALIBRATION_OFFSET).DoubleValue
                m_SpectrumInformation.formSensorCalibrationFactor = FunctionArguments(argStartIndex + PREVIEW_SENSOR_CALIBRATION_FACTOR).DoubleValue
                m_SpectrumInformation.formAntennaExtension = FunctionArguments(argStartIndex + PREVIEW_ANTENNA_EXTENSION).DoubleValue
                m_SpectrumInformation.formDistancePiece = FunctionArguments(argStartIndex + PREVIEW_DISTANCE_PIECE).DoubleValue
                m_SpectrumInformation.formReferenceOffset = FunctionArguments(argStartIndex + PREVIEW_REFERENCE_OFFSET).DoubleValue
                m_SpectrumInformation.EmptySpectrumType = FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE).IntValue
                ' The maximum displayed height is the partial distance converted with the unit
                ' code written in Write_Recording_Parameters and the device's preview length unit.
                Dim SpectrumHeight As Double = CSpectrumUnitConversion.ConvertValue(FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue, FunctionArguments(argStartIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX).IntValue, FunctionArguments(argStartIndex + PREVIEW_LENGTH_UNIT).IntValue)
                m_SpectrumInformation.MaxDisplayedHeight = SpectrumHeight
                m_SpectrumInformation.LengthUnit = FunctionArguments(argStartIndex + PREVIEW_LENGTH_UNIT).IntValue
                m_SpectrumInformation.formDeviceCalculatedConversionFactor = FunctionArguments(argStartIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR).DoubleValue
                m_SpectrumInformation.formDeviceCalculatedConversionOffset = FunctionArguments(argStartIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET).DoubleValue


                m_SpectrumInformation.UnitText = CSpectrumUnitConversion.GetUnitName(FunctionArguments(argStartIndex + PREVIEW_LENGTH_UNIT).IntValue)
                m_EmptySpectrumDisplay.XAxisText = CSpectrumUnitConversion.GetUnitName(FunctionArguments(argStartIndex + PREVIEW_LENGTH_UNIT).IntValue)
                m_EmptySpectrumAmplitudeScalingFactor = FunctionArguments(argStartIndex + PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR).DoubleValue
                ' Each line becomes the square root of its count times the scaling factor; for
                ' example, a count of 400 with a factor of 0.5 gives 20 × 0.5 = 10.
                Dim EmptySpectrumMV(m_SpectrumLines.Length - 1) As Double
                For index As Integer = 0 To m_SpectrumLines.Length - 1
                    EmptySpectrumMV(index) = Math.Sqrt(m_SpectrumLines(index)) * m_EmptySpectrumAmplitudeScalingFactor

                Next
                m_SpectrumInformation.sigField = EmptySpectrumMV
                m_EmptySpectrumDisplay.DrawSpectrum(m_SpectrumInformation)


                ' After drawing, the user decides as in the no-preview branch of
                ' Wait_Until_Recording_Is_Done. Here the status is
                ' ReadingParameterForSpectrumPreview, which AbortDeviceControlCommunication also
                ' accepts.
                If m_privateDialogsAllowed = True Then


                    Dim m_ReturnFromQuestionAcceptRecordedEmptySpectrum As System.Windows.Forms.DialogResult

                    'Question to the user: Do you accept the recorded empty spectrum
                    m_ReturnFromQuestionAcceptRecordedEmptySpectrum = AppEnvironment.ShowMessage(m_AcceptRecordingUserQuestion, "", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button1)
                    If m_ReturnFromQuestionAcceptRecordedEmptySpectrum = Windows.Forms.DialogResult.Yes Then
                        m_UserDecision = UserDecision.RecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 2
                        EnableEmptySpectrumEnabledParameter()

                    Else
                        m_UserDecision = UserDecision.NoRecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 3
                        AbortDeviceControlCommunication()
                    End If

                Else
                    EnableEmptySpectrumEnabledParameter()
                End If

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum Then
                ' Step 3 has been sent, so overall step 3 is shown and the reset sequence starts.
                ProgressBarOverallProgress.Value = 3
                AbortDeviceControlCommunication()

            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                AbortCommunication_WaitingForFunctionTermination()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                AbortCommunication_WaitingForResetFunctionStep()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
                AbortCommunication_CheckFunctionResetState()
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                AbortCommunication_CheckFunctionResetState()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A event method, to react as the user request responce from the device was finished with error.
    ''' We will check which was the status and which corrective measures must be taken
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        ' The creation, function step and abort phases are ended here. Tree write errors are
        ' ended by OnParameterTreeCommunicationFinishedWithError.
        If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning _
            Or m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction _
            Or m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
            ComCreationEndedIncorrect()
        End If
        ' The three groups are checked one after another. After the first group
        ' ComCreationEndedIncorrect has already reset the status, so a status matches at most one
        ' group.
        If m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction _
        Or m_MyStateMachineStatus = MyStateMachine.FunctionStep2_PerformMeasurementAveraging _
        Or m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function _
        Or m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview _
        Or m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum Then
            ResetStateMashine()
        End If
        ' A failure during the reset sequence fills the overall bar and returns to DoNothing.
        If m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep _
        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep _
        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination _
        Or m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            ComAbortionEndedIncorrect()
        End If
    End Sub


    ''' <summary>
    ''' Here we do start the read and write communication
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button_StartRecording_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_StartRecording.Click
        ' The message appears when there is no communication, but the following block still runs,
        ' because the status is still DoNothing.
        If m_MyStateMachineStatus = MyStateMachine.DoNothing And ICommunication Is Nothing Then
            'No further actions to be started (like communicate with device)
            'But the enable will not be used  because of the label!!

            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", _
                                      MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End If
        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            ' Clears the chart and the result labels from a previous run before the new sequence
            ' starts.
            m_EmptySpectrumDisplay.ClearChart(True)
            LabelReadingEmptySpectrumPreview.Visible = False
            ProgressBarReadingPreview.Visible = False
            LabelComDone.Visible = False
            LabelComDoneRejected.Visible = False
            ActivateOverallProgressBar(True)
            ActivateWaitingForDeviceProgressBar(True)

            CreateDeviceControlCommunication()
        End If
    End Sub

    Private Sub CRecordEmptySpectrum_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        'check the communication for reading
        If AppEnvironment.Communication Is Nothing Then
            ' Follows the presence of a communication object each time data has been sent to
            ' external controls.
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub

    Private Sub CRecordEmptySpectrum_UpdateDataFromExternalControlFinished() Handles MyBase.UpdateDataFromExternalControlFinished
        ' Only the update raised by EnableEmptySpectrumEnabledParameter continues the sequence;
        ' updates at any other time are ignored here.
        If m_MyStateMachineStatus = MyStateMachine.UpdatingEmptySpectrumEnabledParameter Then
            WritingEmptySpectrumEnabledParameter()
        End If
    End Sub

    Private Delegate Sub TimerEventProgressbarProgress(ByVal myObject As Object, ByVal myEventArgs As EventArgs)

    Private Sub TimerEventProgressbarProgressDone(ByVal myObject As Object, ByVal myEventArgs As EventArgs) Handles TimerProgressbarProgress.Tick
        ' Called again on the UI thread when the tick arrives on another thread; exceptions from
        ' Invoke are caught and dropped.
        If InvokeRequired Then

            Try
                Invoke(New TimerEventProgressbarProgress(AddressOf TimerEventProgressbarProgressDone), New Object() {myObject, myEventArgs})
            Catch ex As Exception

            End Try
        Else
            ' The bar advances by 100 each 100 ms tick while that fits. Example: with a Maximum of
            ' 1500, the 16th tick finds 1500 + 100 > 1500, stops the timer and reads the device
            ' state again.
            If ProgressBarRequestingEmptySpectrum.Value + PROGRESS_BAR_UPDATE_SPEED <= ProgressBarRequestingEmptySpectrum.Maximum Then
                ProgressBarRequestingEmptySpectrum.Value += PROGRESS_BAR_UPDATE_SPEED
            Else
                TimerProgressbarProgress.Stop()
                TimerProgressbarProgress.Enabled = False
                Check_If_Function_Running()

            End If
        End If
    End Sub


    Private Sub m_BlockTransfer_CommErrorOccured(ByVal a_MessageKey As String) Handles m_BlockTransfer.CommErrorOccured
        ' Shows the message key with an error prefix and returns to DoNothing, so the start button
        ' works again.
        AppEnvironment.ShowMessage("Error: " & a_MessageKey, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        'Raises the error that a_MessageKey (e.g. msg_Timeout or msg_ChecksumError) occurred.
        'communication aborts automatically
        ResetStateMashine()

    End Sub

    Private Sub BlockTransferReadCommunicationClosed() Handles m_BlockTransfer.ConnectionClosed
        ' When the connection closes, all pending communication is cancelled and the state machine
        ' is reset.
        AppEnvironment.Communication.abortAllAsync()
        ResetStateMashine()
    End Sub

    ''' <summary>
    ''' Be notified when a sequence has been transfered successfully from the device and ask the IPSBlocktransfer to perform the next one
    ''' </summary>
    ''' <param name="a_BlockTransferData"></param>
    ''' <remarks>An event is always fired if a BlockTransfer is finished.</remarks>
    Private Sub NewSequenceAvailable(ByVal a_BlockTransferData() As Byte) Handles m_BlockTransfer.NewSequenceAvailable
        Dim EmptySpectrumCounts() As Long
        ' Converts the whole received byte array from index 0, with the True flag, into Long
        ' spectrum counts. These are kept for the preview, and the preview parameters are then
        ' read.
        EmptySpectrumCounts = SimpleHelpFunctions.FullByteArrayToUsignedIntegerAsLongArray(a_BlockTransferData, BLOCK_TRANSFER_BYTE_ARRAY_START_INDEX, True)
        m_SpectrumLines = EmptySpectrumCounts
        LoadPreviewParameter()

    End Sub

    ''' <summary>
    ''' Show progress of transfer
    ''' </summary>
    ''' <param name="a_TransmissionStep"></param>
    ''' <remarks></remarks>
    Private Sub m_BlockTransfer_TransmissionStep(ByVal a_TransmissionStep As Integer) Handles m_BlockTransfer.TransmissionStep
        ' Steps beyond the byte-sized Maximum are skipped, so the bar never gets a value above its
        ' limit.
        If a_TransmissionStep <= ProgressBarReadingPreview.Maximum Then
            ProgressBarReadingPreview.Value = a_TransmissionStep
        End If
    End Sub


    Public Overrides Function Close() As Boolean
        ' When idle, pending communication is cancelled before the base close runs. While a
        ' sequence runs, private dialogs let the user keep the form open; without them it closes
        ' at once.
        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            'abort all comm connections to the device
            If Not AppEnvironment.Communication Is Nothing Then
                AppEnvironment.Communication.abortAllAsync()
            End If

            Return MyBase.Close()
        ElseIf m_privateDialogsAllowed = True Then
            ' Yes closes and returns True; No returns False and leaves the sequence running.
            If AppEnvironment.ShowMessage(m_StillRunningEmptySpectrumWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                MyBase.Close()
                Return True
            Else : Return False
            End If
        Else
            MyBase.Close()
            Return True
        End If
    End Function

    ''' <summary>
    ''' One value for each asynchronous step. Each caller sets the value before starting its device
    ''' or tree transaction, so that the finished events can send control to the next step.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing
        CreateCommunication_CheckFunctionRunning
        CreateCommunication_TerminatingRunningFunction
        CreateCommunication_WaitingForFunctionTermination
        FunctionStep1_StartingFunction
        FunctionStep1_A_WriteRecordingParameters
        FunctionStep2_PerformMeasurementAveraging
        FunctionStep2_A_Waiting_For_Function
        ReadingParameterForSpectrumPreview
        ReadingBlockTransferForSpectrumPreview
        FunctionStep3_AcceptNewEmptySpectrum
        UpdatingEmptySpectrumEnabledParameter
        WritingEmptySpectrumEnabledParameter

        AbortCommunication_WaitingForFunctionTermination
        AbortCommunication_ResettingFunctionStep
        AbortCommunication_PerformingResetFunctionStep
        AbortCommunication_WaitingForResetFunctionStep
    End Enum


    Private Sub OnParameterTreeCommunicationFinished(ByVal a_Token As String, ByVal a_TreeID As String, ByVal a_ReadWriteOption As ReadWriteRequestedEventArgs.ReadWriteModes) Handles Me.ParameterTreeCommunicationFinished
        ' Parameter-tree writes finish here. The enabled-flag write leads to step 3, and the
        ' recording-parameter write leads to step 2.
        If (m_MyStateMachineStatus = MyStateMachine.WritingEmptySpectrumEnabledParameter) Then
            AcceptNewEmptySpectrum()
        ElseIf (m_MyStateMachineStatus = MyStateMachine.FunctionStep1_A_WriteRecordingParameters) Then
            PerformMeasurementAveraging()
        End If
    End Sub
    Private Sub OnParameterTreeCommunicationFinishedWithError(ByVal a_Token As String, ByVal a_TreeID As String, ByVal a_ReadWriteOption As ReadWriteRequestedEventArgs.ReadWriteModes, ByVal a_WasStarted As Boolean) Handles Me.ParameterTreeCommunicationFinishedWithError
        ' Any failed tree write returns the state machine to DoNothing without changing the
        ' progress bars or labels.
        ResetStateMashine()
    End Sub

End Class
