' Runs an empty-spectrum recording on the device from this user control. It reads the initial
' values, checks for and clears any device function already running, walks the device function
' through its steps, can preview the recorded spectrum, and finally resets the function step. Each
' device read or write first sets m_MyStateMachineStatus and then returns. The
' CommTransactionsFinished handler reads that state and calls the next step, so the sequence moves
' forward one transaction at a time. All device values pass through MyBase.FunctionArguments,
' found as a key index from SimpleHelpFunctions.ArgIndex plus a constant offset, and every step
' overwrites the same function-control slots. The interlock manager must grant access before step
' 1; the abort-completion, error and close paths release it again.
Imports System.ComponentModel
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.DTM.Translation
Imports JALDETO.DTM.Enums
Imports TurboDataSet
Imports InterlockBlockDataTransfer

''' <summary>
''' Uses members that are not declared in this class: FunctionArguments, Translator, AppEnvironment,
''' ICommunication, ReadFromDevice, WriteToDevice and the
''' CommTransactionsFinished/CommTransactionsFinishedWithError events handled below.
''' </summary>
<System.CLSCompliant(False)> Public Class CRecordEmptySpectrumV2
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds only the designer controls. No arguments, dictionaries, interlock manager or block
    ''' transfer are set up, so the communication paths below depend on the other constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Main constructor, and its order matters. Controls must exist before InitializeParameter and
    ''' SetLanguage touch them, and the dictionaries must be loaded before SetLanguage looks up
    ''' texts. The initial device read starts last and only when a communication object exists;
    ''' otherwise the control waits in NotConnected until UpdateDataToExternalControlFinished sees a
    ''' connection.
    ''' </summary>
    Public Sub New(ByVal a_args As MIDETRA.DTM.PrivateFunctions.IFunctionArgument(), _
                   ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' Stored next to the base copy of the arguments; the code in this class reads them through
        ' MyBase.FunctionArguments.
        m_args = a_args

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Hides the progress bars and result labels before any text or state is set.
        InitializeParameter()

        ' The interlock manager receives its own argument from the COM_START block at offset
        ' INTERLOCK_GV, and this control as owner. Its OnInterlockDoneEvent later decides whether
        ' step 1 may start.
        interlockBDTManager = InterlockManagerFactory.CreateIntsance(InterlockBusType.HART, a_env, Me, Me.Translator, MyBase.FunctionArguments(SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START) + INTERLOCK_GV))
        ' Both dictionaries must be loaded before SetLanguage below, because every label and
        ' message text is resolved through Translator.GetEntry.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        'Language setzen
        SetLanguage(AppEnvironment.Language)

        'Initialize global variables
        m_privateDialogsAllowed = False
        ' Copies the environment flag once. When it is False, every Yes/No question in the run is
        ' skipped and the default is taken: abort a running function, accept the recording, allow
        ' the close.
        SetPrivateDialogBehaviour()

        'Spectrum Display
        m_BlockTransfer = New CBlockTransfer(a_env.Communication)
        ' Set once, before any ReadSequence in LoadPreviewSpectrum. Transfer progress then arrives
        ' through the TransmissionStep event.
        m_BlockTransfer.SegmentLength = 64
        ' The chart fills PanelEmptySpectrum and gets the translator directly; the SetLanguage
        ' override of this class does not refresh it.
        m_EmptySpectrumDisplay = New CEmptySpectrumDisplayRecordEmptySpectrum
        m_EmptySpectrumDisplay.Dock = DockStyle.Fill
        Me.PanelEmptySpectrum.Controls.Add(m_EmptySpectrumDisplay)
        m_EmptySpectrumDisplay.SetLanguage(Me.Translator)
        m_EmptySpectrumDisplay.SetVisible(True)

        'Initialize Empty spectrum
        m_SpectrumInformation = New CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum.TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum
        ' Placeholder unit text until the preview branch of the dispatcher sets the name of the
        ' device's length unit.
        m_SpectrumInformation.UnitText = "m"


        ' Without a communication object nothing can be read, so the control is disabled and
        ' parked in NotConnected.
        If ICommunication Is Nothing Then
            'DTM is not connected
            Me.Enabled = False
            Me.Button_StartRecording.Enabled = False
            ' NotConnected is the state that
            ' CRecordEmptySpectrum_UpdateDataToExternalControlFinished checks before it starts the
            ' initial read later.
            Me.m_MyStateMachineStatus = MyStateMachine.NotConnected

            'Ok-Dialog
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)

        Else
            'DTM is connected
            Me.Enabled = True
            ' The start button stays off until the initial read ends. ResetStateMashine, reached
            ' from the dispatcher's InitialReading branch or from the error handler, enables it.
            Me.Button_StartRecording.Enabled = False
            ' Queues the asynchronous initial read; the dispatcher processes its result.
            Me.ReadInitialValues(a_args)
        End If

    End Sub

    ''' <summary>
    ''' Puts the progress and result UI into its idle look. Only the overall bar gets its range
    ''' here; the other bars get theirs when they start.
    ''' </summary>
    Private Sub InitializeParameter()
        ActivateOverallProgressBar(False)
        ' The overall bar runs 0..4: 1 after step 1 is written, 2 when the recording is accepted,
        ' 3 when it is declined or step 3 has completed, 4 when the closing sequence ends.
        ProgressBarOverallProgress.Maximum = OVERALL_UPDATE_MAX_STEPS

        ActivateWaitingForDeviceProgressBar(False)
        LabelComDone.Visible = False
        LabelComDoneRejected.Visible = False

    End Sub

    ''' <summary>
    ''' Shows or hides the overall label and bar together. Showing also rewinds the bar to 0 for a
    ''' new run; hiding keeps its value.
    ''' </summary>
    Private Sub ActivateOverallProgressBar(ByVal status As Boolean)
        LabelOverallProgress.Visible = status
        ProgressBarOverallProgress.Visible = status
        If status = True Then
            ProgressBarOverallProgress.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the waiting-for-device bar. Wait_Until_Recording_Is_Done sets its maximum
    ''' later, when the device reports the function in progress.
    ''' </summary>
    Private Sub ActivateWaitingForDeviceProgressBar(ByVal status As Boolean)
        LabelWaitingForDeviceRecording.Visible = status
        ProgressBarRequestingEmptySpectrum.Visible = status
        If status = True Then
            ProgressBarRequestingEmptySpectrum.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Only the constructor calls this, so later changes of AppEnvironment.PrivateDialogEnabled are
    ''' not picked up.
    ''' </summary>
    Private Sub SetPrivateDialogBehaviour()
        If AppEnvironment.PrivateDialogEnabled Then
            m_privateDialogsAllowed = True
        Else
            m_privateDialogsAllowed = False
        End If
    End Sub

    ''' <summary>
    ''' Finds the display text of the current length unit. RawDisplayList holds entries of the form
    ''' value:text, and the text of the entry whose value part equals the argument's Value goes to
    ''' LabelPartialDIstanceUnit. If several entries match, the last one wins; if none matches, the
    ''' label keeps its old text.
    ''' </summary>
    Public Sub SetLanguagePartialDistanceUnit()
        Dim LengthUnitArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_LENGTH_UNIT_START)
        Dim LengthUnitDisplayList() As String = MyBase.FunctionArguments(LengthUnitArrayIndex + LENGTH_UNIT_INDEX).RawDisplayList
        Dim LengthUnitValue As String = MyBase.FunctionArguments(LengthUnitArrayIndex + LENGTH_UNIT_INDEX).Value

        Dim i As Integer
        For i = 0 To LengthUnitDisplayList.Length - 1
            Dim line As String = LengthUnitDisplayList(i)
            ' Splits on every colon. An entry 'a:b:c' gives three parts and only 'b' is shown;
            ' entries without a colon fail the length check and are skipped.
            Dim LineSplit() As String = line.Split(":"c)
            If (LineSplit.Length >= 2) Then
                If (LineSplit(0) = LengthUnitValue) Then
                    LabelPartialDIstanceUnit.Text = LineSplit(1)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Rebuilds the two-entry disabled/enabled combo in the current language and keeps the current
    ''' selection. With nothing selected yet (index -1), the argument's DefaultValue is used, so
    ''' before the first read the combo shows the configured default.
    ''' </summary>
    Public Sub SetSpectrumEnabledLanguage(ByVal a_strLanguage As String)
        Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START)
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        Dim localValue As Integer
        'local variable with selected configuration parameter from ComboBox
        localValue = ComboBoxSpectrumEnabled.SelectedIndex
        ' SelectedIndex doubles as the parameter value: item 0 has value 0 and item 1 has value 1.
        ' This lets EnableEmptySpectrumEnabledParameter write the index directly.
        If localValue = -1 Then
            localValue = CInt(MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).DefaultValue)
        End If

        'Delete all entries from combobox
        ComboBoxSpectrumEnabled.Items.Clear()
        ' arg and text of each item receive the same translated string.
        Dim objListItem1 As New ComboBoxItem
        objListItem1.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_ENABLED_DISABLED_INDEX).Value)
        objListItem1.value = 0
        objListItem1.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_ENABLED_DISABLED_INDEX).Value)
        Dim objListItem2 As New ComboBoxItem
        objListItem2.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_ENABLED_ENABLED_INDEX).Value)
        objListItem2.value = 1
        objListItem2.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_ENABLED_ENABLED_INDEX).Value)

        'Add items to combobox
        ComboBoxSpectrumEnabled.Items.Add(objListItem1)
        ComboBoxSpectrumEnabled.Items.Add(objListItem2)
        ' Clear dropped the selection, so it is restored here. The value must be 0 or 1, the only
        ' positions the two items provide.
        ComboBoxSpectrumEnabled.SelectedIndex = localValue
    End Sub

    ''' <summary>
    ''' Rebuilds the four recording-type entries in the current language and keeps the selection.
    ''' Positions 0 to 3 equal FULL_MAX, FULL_AVERAGE, MAX_PARTIAL and PARTIAL_AVERAGE.
    ''' Write_Recording_Parameters sends SelectedIndex itself as the recording type, so reordering
    ''' the items changes what the device records.
    ''' </summary>
    Public Sub SetSpectrumTypeLanguage(ByVal a_strLanguage As String)
        Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START)
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        Dim localValue As Integer
        'local variable with selected configuration parameter from ComboBox
        localValue = ComboBoxEmptySpectrumType.SelectedIndex
        ' With no selection yet, the combo starts on MAX_PARTIAL (index 2), so the partial
        ' distance fields are visible on first display.
        If localValue = -1 Then
            localValue = MAX_PARTIAL
        End If

        'Delete all entries from combobox
        ComboBoxEmptySpectrumType.Items.Clear()
        ' Item values 0 to 3 match their positions, the same numbers as the type constants.
        Dim objListItem1 As New ComboBoxItem
        objListItem1.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_FULL_MAX_INDEX).Value)
        objListItem1.value = 0
        objListItem1.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_FULL_MAX_INDEX).Value)
        Dim objListItem2 As New ComboBoxItem
        objListItem2.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_FULL_AVERAGE_INDEX).Value)
        objListItem2.value = 1
        objListItem2.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_FULL_AVERAGE_INDEX).Value)
        Dim objListItem3 As New ComboBoxItem
        objListItem3.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_MAX_INDEX).Value)
        objListItem3.value = 2
        objListItem3.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_MAX_INDEX).Value)
        Dim objListItem4 As New ComboBoxItem
        objListItem4.arg = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_AVERAGE_INDEX).Value)
        objListItem4.value = 3
        objListItem4.text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_AVERAGE_INDEX).Value)

        'Add items to combobox
        ComboBoxEmptySpectrumType.Items.Add(objListItem1)
        ComboBoxEmptySpectrumType.Items.Add(objListItem2)
        ComboBoxEmptySpectrumType.Items.Add(objListItem3)
        ComboBoxEmptySpectrumType.Items.Add(objListItem4)
        ' Setting the index raises ComboBoxEmptySpectrumType_SelectedIndexChanged, which shows or
        ' hides the partial distance controls to match.
        ComboBoxEmptySpectrumType.SelectedIndex = localValue
    End Sub


    ''' <summary>
    ''' Translates every static text from two argument blocks: common texts after TEXT_COMMON_START
    ''' and combo texts after TEXT_START_EMPTY_SPECTRUM_TYPE. Each argument's Value is a dictionary
    ''' key for Translator.GetEntry. Question texts for later dialogs are stored in fields, so a
    ''' language change also affects questions asked afterwards.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        'The texts of the info control should be passed to the function in form of display list.
        Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TEXT_COMMON_START)
        Dim TextDropDownIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START)

        'Warning: another function is still running
        m_StillRunningFunctionWarningText = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_USER_INTERACTION_ABORT_FUNCTION_INDEX).Value)
        'button start recording which initiate the full function
        Me.Button_StartRecording.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_PERFORM_RECORDING_INDEX).Value)
        'LabelComDone
        Me.LabelComDone.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_RECORDING_SUCCESS_INDEX).Value)
        'UserQuestion: Take empty spectrum or not?
        m_AcceptRecordingUserQuestion = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_ACCEPT_EMPTY_SPECTRUM_INDEX).Value)
        'ProgressBar
        Me.LabelOverallProgress.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_OVERALL_PROGRESS_INDEX).Value)
        'ProgressBarRequestingEmptySpectrum
        Me.LabelWaitingForDeviceRecording.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_WAITING_FOR_THE_DEVICE_INDEX).Value)
        'LabelHeadline
        Me.LabelHeadline.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_HEADLINE).Value)
        'LabelComDoneRejected
        Me.LabelComDoneRejected.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_RECORDING_ENDED_INDEX).Value)
        'UserQuestion: Load the Empty Spectrum for preview?
        m_UserQuestionLoadEmptySpectrum = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_LOAD_PREVIEW_QUESTION_INDEX).Value)
        'LabelReadingPreview
        Me.LabelReadingEmptySpectrumPreview.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_EMPTY_SPETRUM_PREVIEW_INDEX).Value)
        'UserWarning: Another device function is in progress. Do you want to continue?
        m_StillRunningEmptySpectrumWarningText = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_EMPTY_SPECTRUM_FUNCTION_STILL_RUNNING_INDEX).Value)


        'EMPTY SPECTRUM CONFIGURATION
        Me.LabelSpectrumEnabled.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextDropDownIndex + TXT_EMPTY_SPECTRUM_ENABLED_LABEL_INDEX).Value)
        ' The type and partial distance labels come from the combo block, not the common text
        ' block.
        Me.LabelSpectrumType.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextDropDownIndex + TXT_EMPTY_SPECTRUM_TYPE_LABEL_INDEX).Value)
        Me.LabelPartialDistance.Text = Me.Translator.GetEntry(MyBase.FunctionArguments(TextDropDownIndex + TXT_EMPTY_SPECTRUM_PARTIAL_DISTANCE_LABEL_INDEX).Value)

        ' Unit label and combos are refreshed last. The combo rebuilds keep their selections, so
        ' switching language during a run does not change the chosen recording type or enabled
        ' value.
        Me.SetLanguagePartialDistanceUnit()
        Me.SetSpectrumEnabledLanguage(a_strLanguage)
        Me.SetSpectrumTypeLanguage(a_strLanguage)
    End Sub


    ''' <summary>
    ''' Returns to idle and re-enables the start button. Several finishing paths call it before
    ''' their follow-up, which can set a new state right after.
    ''' </summary>
    Private Sub ResetStateMashine()
        m_MyStateMachineStatus = MyStateMachine.DoNothing
        Me.Button_StartRecording.Enabled = True
    End Sub

    ''' <summary>
    ''' Queues one read of five values: enabled flag, length unit, measured distance, reference
    ''' offset and tank height. The state is set first because the dispatcher runs on completion and
    ''' must find InitialReading.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)
        m_MyStateMachineStatus = MyStateMachine.InitialReading
        Dim LengthUnitArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_LENGTH_UNIT_START)
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        ' The InitialReading branch of the dispatcher reads the results from these slots.
        Dim arg(4) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED)
        arg(1) = MyBase.FunctionArguments(LengthUnitArrayIndex + LENGTH_UNIT_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + MEASURED_DISTANCE)
        arg(3) = MyBase.FunctionArguments(ComIndex + PREVIEW_REFERENCE_OFFSET)
        arg(4) = MyBase.FunctionArguments(ComIndex + PREVIEW_TANK_HEIGHT)
        ' On success the dispatcher fills the controls and returns to idle. A failed read goes to
        ' the error handler, which also returns to idle.
        Me.ReadFromDevice(arg)
    End Sub

    ''' <summary>
    ''' Entry point of the recording sequence. The DoNothing guard makes calls during an active run
    ''' do nothing. It reads the whole function-control block (code, scope, step, channel, state,
    ''' time) to learn whether a device function is already running.
    ''' </summary>
    Private Sub CreateDeviceControlCommunication()
        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            ' Arms the wait counter for the creation path. Each wait adds one, so the first wait
            ' gives 0 and the path gives up once the counter exceeds
            ' MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION.
            m_StepsWaitedForFunctionTermination = -1

            Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

            ' CreateCommunication_AbortRunningFunction keeps this order of code, scope, step and
            ' channel for its write.
            Dim arg(5) As IFunctionArgument
            arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
            arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
            arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
            arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
            arg(4) = MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX)
            arg(5) = MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX)

            ' Must be set before ReadFromDevice; the dispatcher uses it to route the completion to
            ' CreateCommunication_CheckIfFunctionRunning.
            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning
            Me.ReadFromDevice(arg)
        End If
    End Sub

    ''' <summary>
    ''' A successful creation writes nothing itself. It asks the interlock manager for access, and
    ''' the answer arrives in interlockBDTManager_OnInterlockDone, which starts step 1 or restores
    ''' the idle UI.
    ''' </summary>
    Private Sub ComCreationEndedCorrect()
        interlockBDTManager.StartOperation(INTERLOCK_BDT_CONTROL_NAME)
    End Sub

    ''' <summary>
    ''' No interlock has been requested yet on the creation path. The error handler releases the
    ''' interlock itself before it calls this.
    ''' </summary>
    Private Sub ComCreationEndedIncorrect()
        'Return to state machine
        ResetStateMashine()
    End Sub

    ''' <summary>
    ''' Evaluates the function-control block just read. Only the exact pattern code, scope and step
    ''' &amp;HFB, channel &amp;HFA and state 0 counts as nothing running. Any other combination,
    ''' including a state of &amp;HFF routed here by the dispatcher, takes the running-function
    ''' branch.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionRunning()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        ' These are the same four values that CreateCommunication_AbortRunningFunction and
        ' AbortCommunication_ResetFunctionStep write, plus a state of 0.
        If MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &HFB And _
           MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &HFB And _
           MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &HFB And _
           MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA And _
           MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX).IntValue = 0 Then

            'NO FUNCTION IS RUNNING 
            ResetStateMashine()
            ' ResetStateMashine runs first, so while the interlock request is pending the state is
            ' DoNothing and the start button is enabled, until step 1 sets a new state.
            ComCreationEndedCorrect()

        Else
            'SOME FUNCTION IS RUNNING

            If m_privateDialogsAllowed = True Then
                Dim res As DialogResult
                ' Yes aborts the running device function and then continues toward recording. No
                ' returns to idle without touching the device.
                res = AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                If res = DialogResult.Yes Then
                    'OK: FUNCTION IS TERMINATING RUNNING FUNCTION
                    CreateCommunication_AbortRunningFunction()
                End If

                If res = DialogResult.No Then
                    'NO: FUNCTION IS RETURNING TO THE STATE MACHINE
                    ResetStateMashine()
                    ComCreationEndedIncorrect()
                End If

            Else
                'Dialogs are not allowed, so the running function is aborted without asking
                CreateCommunication_AbortRunningFunction()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the four-value pattern that CreateCommunication_CheckIfFunctionRunning tests for, to
    ''' make the device leave its current function. The shared arguments are changed before the
    ''' connection check, so they stay changed even when the method returns early.
    ''' </summary>
    Private Sub CreateCommunication_AbortRunningFunction()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        'adjust FunctionArguments for address cmd_00071b and write them to device 
        MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA

        ' Without a connection no write can be queued, so the control simply returns to idle.
        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim arg(3) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)

        ' On completion the dispatcher calls
        ' CreateCommunication_CheckIfFunctionTerminatingRunning, which reads again to see whether
        ' the function has stopped.
        m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction
        Me.WriteToDevice(arg)

    End Sub

    ''' <summary>
    ''' Re-reads scope, channel, code, step, state and time after the abort write. The dispatcher
    ''' passes the result to CreateCommunication_WaitForFunctionTerminating.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        If ICommunication Is Nothing Then
            'DTM is not connected
            ResetStateMashine()
            Return
        End If

        Dim arg(5) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
        arg(4) = MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX)
        arg(5) = MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX)

        ' This state sends the completion to the wait-and-retry evaluation, not back to the first
        ' check.
        m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(arg)
    End Sub


    ''' <summary>
    ''' Evaluates the re-read after an abort write. While the state is in progress with a positive
    ''' time, it blocks for that time and reads again. A state of 0 ends creation successfully; any
    ''' other state, or in progress with a time of 0, ends it unsuccessfully.
    ''' </summary>
    Private Sub CreateCommunication_WaitForFunctionTerminating()
        ' The function reads the funtionstate and the function time of the function passed through commparam
        ' First the function state is checked, when it is != 0 (other function is running) the function waits
        ' for function time*1000 miliseconds and then tries again. This is done for 4 times and the gives up
        ' if the function is still running.

        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        If MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX).IntValue = FUNCTION_STATE_IN_PROGRESS And Convert.ToDouble(MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            'Waiting for the device to complete the function
            Dim TimeForWaitCounter As Integer
            ' The time times 1000, plus one. A time of 2.5 gives 2501; the loop below takes 1000
            ' per pass (2501, 1501, 501, -499), so it sleeps three times, about 3 s.
            TimeForWaitCounter = Convert.ToInt32(Convert.ToDouble(MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            While TimeForWaitCounter > 0
                ' In this path each pass sleeps a full MILLISECONDS_FACTOR; the abort paths below
                ' sleep 50 ms per pass.
                System.Threading.Thread.Sleep(MILLISECONDS_FACTOR)
                TimeForWaitCounter = TimeForWaitCounter - MILLISECONDS_FACTOR
                ' DoEvents keeps the form painting during the blocking sleep. It also lets other
                ' queued UI events, such as clicks, run inside this wait.
                System.Windows.Forms.Application.DoEvents()
            End While

            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1

            ' The counter starts at -1, so this check fires on the sixth wait (counter 5). At most
            ' five re-reads follow a wait before creation is abandoned.
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                'Return to state machine
                ResetStateMashine()
                ComCreationEndedIncorrect()
                Return
            End If

            'After waiting for the time, we check again if some (other) function is running
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        Else
            'The function says function state is 0 or time is 0
            If MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX).IntValue = 0 Then

                'Function was terminated correctly (or was not present) - so we are ready to start
                ResetStateMashine()
                ' The function has stopped, so creation continues exactly like the idle case, by
                ' requesting the interlock.
                ComCreationEndedCorrect()

            Else

                'some strange state, this should not happen - we return anyhow
                ResetStateMashine()
                ' Neither in progress with time nor state 0: creation ends and the control returns
                ' to idle without requesting the interlock.
                ComCreationEndedIncorrect()

            End If


        End If


    End Sub

    ''' <summary>
    ''' Step 1 is written to FUNCTION_STEP_INDEX here, step 2 by PerformMeasurementAveraging and
    ''' step 3 by AcceptNewEmptySpectrum; the other three slots get the same values in each.
    ''' </summary>
    Public Sub PerformCommunicationItself_FunctionStep1_WaitForParameters()
        '==========================================================================
        'FunctionStep1_WaitForParameters
        '==========================================================================
        ProgressBarOverallProgress.Value = 1

        ' Step 1 of the device function writes four values: scope 0, channel &HFA, code 7, step 1.
        ' State FunctionStep1_StartingFunction makes the dispatcher continue with
        ' Write_Recording_Parameters.
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim arg(3) As IFunctionArgument

        MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &H0
        MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA
        MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &H7
        MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &H1

        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction
        Me.WriteToDevice(arg)

    End Sub

    ''' <summary>
    ''' Writes the same four step-1 values and sets the same state as
    ''' PerformCommunicationItself_FunctionStep1_WaitForParameters, but leaves the overall progress
    ''' bar alone.
    ''' </summary>
    Public Sub WriteDeviceFunctionParameters()
        '==========================================================================
        'FunctionStep1_WaitForParameters
        '==========================================================================

        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim arg(3) As IFunctionArgument

        MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &H0
        MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA
        MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &H7
        MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &H1

        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction
        Me.WriteToDevice(arg)

    End Sub

    ''' <summary>
    ''' Sends the recording parameters after step 1: the unit code from the initial read, the
    ''' partial distance and the recording type. Its state makes the dispatcher continue with
    ''' PerformMeasurementAveraging.
    ''' </summary>
    Public Sub Write_Recording_Parameters()
        ' Every MyStateMachine sub check, if the recieved parameters are correct 
        ' The basic scheme for the structure of the sub is: statemachine = newstate, request data/write data 
        m_MyStateMachineStatus = MyStateMachine.FunctionStep1_A_WriteRecordingParameters

        Dim LengthUnitArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_LENGTH_UNIT_START)
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)


        ' The unit class code slot receives the length unit read with the initial values, the
        ' same unit the partial distance text box and its range are expressed in.
        MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX).IntValue = MyBase.FunctionArguments(LengthUnitArrayIndex + LENGTH_UNIT_INDEX).IntValue
        'ComboBox.SelectedIndex(0) = EMPTY_SPECTRUM_TYPE_FULL_MAX
        MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE).IntValue = ComboBoxEmptySpectrumType.SelectedIndex
        ' Full types send a computed distance: reference offset 0.2 and tank height 4.0 give 0.2 +
        ' 4.0 / 2 = 2.2, and the text box is ignored.
        Select Case ComboBoxEmptySpectrumType.SelectedIndex
            Case FULL_MAX, FULL_AVERAGE
                'Set partial distance = ReferenceOffset + TankHeight/2
                MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = m_ReferenceOffset + m_TankHeight / 2
            ' Partial types send the text box value, which Button_StartRecording_Click has already
            ' checked against reference offset and reference offset plus tank height.
            Case MAX_PARTIAL, PARTIAL_AVERAGE
                MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = TextBoxDoublePartialDistance.getDoubleValue()
            ' Any other index, including -1 with nothing selected, is handled like the partial
            ' types.
            Case Else
                MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = TextBoxDoublePartialDistance.getDoubleValue()
        End Select

        ' All three values go out in one write, in the order unit, distance, type.
        Dim arg(2) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE)
        arg(2) = MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE)
        Me.WriteToDevice(arg)
    End Sub

    ''' <summary>
    ''' Step 2 writes the same scope, channel and code with step 2, plus the enabled parameter in
    ''' the same transaction. The dispatcher then calls Check_If_Function_Running to read the state
    ''' the device reports for the recording.
    ''' </summary>
    Public Sub PerformMeasurementAveraging()
        '==========================================================================
        'FunctionStep2
        '==========================================================================

        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim arg(4) As IFunctionArgument

        MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &H0
        MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA
        MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &H7
        MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &H2

        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
        ' The enabled parameter is sent as last read or set. After acceptance,
        ' WritingEmptySpectrumEnabledParameter writes it again.
        arg(4) = MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep2_PerformMeasurementAveraging
        Me.WriteToDevice(arg)

    End Sub

    ''' <summary>
    ''' Reads the function-control block; its state routes the result to
    ''' Wait_Until_Recording_Is_Done. It runs right after step 2 and again whenever the progress
    ''' timer runs out, so the recording is polled until it is no longer in progress.
    ''' </summary>
    Public Sub Check_If_Function_Running()
        ' The function reads the funtionstate and the function time of the function passed through commparam

        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        If ICommunication Is Nothing Then
            'DTM is not connected
            ResetStateMashine()
            Return
        End If

        Dim arg(5) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
        arg(4) = MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX)
        arg(5) = MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX)

        m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function
        Me.ReadFromDevice(arg)
    End Sub

    ''' <summary>
    ''' Decides what follows a status read during recording. If the function is in progress, it
    ''' starts a timer-driven bar sized to 1.4 times the reported time and returns; the timer reads
    ''' again when the bar is full. Any other state counts as finished and leads to preview,
    ''' acceptance or rejection, with questions only when private dialogs are allowed.
    ''' </summary>
    Public Sub Wait_Until_Recording_Is_Done()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim currentState As Integer = MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX).IntValue
        ' WAITING_FACTOR enlarges the reported time, so the poll comes somewhat after the time the
        ' device announced.
        Dim functionTime As Double = MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX).DoubleValue * WAITING_FACTOR

        If currentState = FUNCTION_STATE_IN_PROGRESS Then
            'cmd_00071B returns function state "Operation in progress" 
            ActivateWaitingForDeviceProgressBar(True)
            TimerProgressbarProgress.Enabled = True
            TimerProgressbarProgress.Interval = PROGRESS_BAR_UPDATE_SPEED
            ' Maximum is in milliseconds. A reported time of 10 gives 10 * 1.4 = 14, so 14000. The
            ' timer adds 100 every 100 ms and reaches 14000 after 140 ticks; the next tick stops
            ' it and reads, about 14.1 s after the start.
            ProgressBarRequestingEmptySpectrum.Maximum = CInt(functionTime * MILLISECONDS_FACTOR)
            ProgressBarRequestingEmptySpectrum.Value = 0
            TimerProgressbarProgress.Start()

        Else
            'cmd_00071B returns function state "function finished" 
            If m_privateDialogsAllowed = True Then
                Dim res As DialogResult
                res = AppEnvironment.ShowMessage(m_UserQuestionLoadEmptySpectrum, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                ' Yes starts the block transfer of the spectrum. The acceptance question comes
                ' later, in the dispatcher's preview branch, once the chart is drawn.
                If res = DialogResult.Yes Then
                    'OK: The Empty Spectrum for preview will be loaded
                    LabelReadingEmptySpectrumPreview.Visible = True
                    ProgressBarReadingPreview.Visible = True
                    ' The preview bar counts transmission steps up to 246.
                    ' m_BlockTransfer_TransmissionStep moves it, and NewSequenceAvailable fills
                    ' any remainder.
                    ProgressBarReadingPreview.Maximum = MAX_BYTES_OF_SPECTRUM_LINES
                    ProgressBarReadingPreview.Step = 1
                    ProgressBarReadingPreview.Value = 0
                    LoadPreviewSpectrum()
                Else
                    'NO
                    res = AppEnvironment.ShowMessage(m_AcceptRecordingUserQuestion, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    If res = DialogResult.Yes Then
                        'USER CHOOSES TO RECORD A NEW EMPTY SPECTRUM
                        m_UserDecision = UserDecision.RecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 2
                        ' Acceptance continues by writing the enabled parameter, whose completion
                        ' leads to step 3.
                        EnableEmptySpectrumEnabledParameter()
                    Else
                        'USER CHOOSES NOT TO RECORD A NEW EMPTY SPECTRUM
                        m_UserDecision = UserDecision.NoRecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 3
                        ' The state is still FunctionStep2_A_Waiting_For_Function here, one of the
                        ' three states in which AbortDeviceControlCommunication runs the closing
                        ' sequence.
                        AbortDeviceControlCommunication()
                    End If
                End If
            Else
                'Dialogs are not allowed, so the recording is accepted without asking
                m_UserDecision = UserDecision.RecordEmptySpectrum
                ' Without dialogs the preview is never loaded; the run goes straight on to
                ' acceptance.
                ProgressBarOverallProgress.Value = 2
                EnableEmptySpectrumEnabledParameter()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the eleven values the chart and the unit text need: calibration offset and factor,
    ''' antenna extension, distance piece, reference offset, tank height, length unit, conversion
    ''' factor and offset, amplitude scaling factor, and unit class code. The dispatcher's preview
    ''' branch draws the chart and asks for acceptance once the read completes.
    ''' </summary>
    Public Sub LoadPreviewParameter()
        m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview

        Dim iIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim arg(10) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(iIndex + PREVIEW_SENSOR_CALIBRATION_OFFSET)
        arg(1) = MyBase.FunctionArguments(iIndex + PREVIEW_SENSOR_CALIBRATION_FACTOR)
        arg(2) = MyBase.FunctionArguments(iIndex + PREVIEW_ANTENNA_EXTENSION)
        arg(3) = MyBase.FunctionArguments(iIndex + PREVIEW_DISTANCE_PIECE)
        arg(4) = MyBase.FunctionArguments(iIndex + PREVIEW_REFERENCE_OFFSET)
        arg(5) = MyBase.FunctionArguments(iIndex + PREVIEW_TANK_HEIGHT)
        arg(6) = MyBase.FunctionArguments(iIndex + PREVIEW_LENGTH_UNIT)
        arg(7) = MyBase.FunctionArguments(iIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR)
        arg(8) = MyBase.FunctionArguments(iIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET)
        arg(9) = MyBase.FunctionArguments(iIndex + PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR)
        arg(10) = MyBase.FunctionArguments(iIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX)
        Me.ReadFromDevice(arg)
    End Sub

    ''' <summary>
    ''' Starts the block transfer of the recorded spectrum. The dispatcher does not handle the
    ''' result: NewSequenceAvailable, CommErrorOccured and ConnectionClosed do.
    ''' </summary>
    Public Sub LoadPreviewSpectrum()
        m_MyStateMachineStatus = MyStateMachine.ReadingBlockTransferForSpectrumPreview
        m_BlockTransfer.ReadSequence(PORT_FOR_BLOCK_TRANSFER, Globals.ALL_POSSIBLE_PORTS)
    End Sub

    ''' <summary>
    ''' Makes sure the enabled parameter is 1 before step 3. If the value read is not 1, the combo
    ''' is forced to index 1, that index is copied into the argument and the combo is rebuilt.
    ''' Otherwise the combo's current index is written back. Both paths end in
    ''' WritingEmptySpectrumEnabledParameter.
    ''' </summary>
    Public Sub EnableEmptySpectrumEnabledParameter()
        ' EMPTY_SPECTRUM_ENABLED is not equal to one then write one to the device
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        If MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue <> 1 Then
            'ComboBox.SelectedIndex(1) = Choose new empty spectrum (this cant be chosen by the user and will be set here)
            ComboBoxSpectrumEnabled.SelectedIndex = 1
            MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue = ComboBoxSpectrumEnabled.SelectedIndex
            ' Rebuilding keeps the index 1 just selected, since SetSpectrumEnabledLanguage
            ' restores the selection.
            SetSpectrumEnabledLanguage(AppEnvironment.Language)
            Me.WritingEmptySpectrumEnabledParameter()
        Else
            ' Here the read value is already 1, but the combo index is what gets sent. A selection
            ' changed to 0 after the initial read is therefore written as 0.
            MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue = ComboBoxSpectrumEnabled.SelectedIndex
            Me.WritingEmptySpectrumEnabledParameter()
        End If
    End Sub

    ''' <summary>
    ''' Writes only the enabled parameter. Its state makes the dispatcher continue with
    ''' AcceptNewEmptySpectrum.
    ''' </summary>
    Public Sub WritingEmptySpectrumEnabledParameter()
        m_MyStateMachineStatus = MyStateMachine.WritingEmptySpectrumEnabledParameter
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        Dim arg(0) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + PARAMETER_EMPTY_SPECTRUM_ENABLED)
        Me.WriteToDevice(arg)
    End Sub

    ''' <summary>
    ''' Step 3 writes scope 0, channel &amp;HFA, code 7, step 3. When it completes, the dispatcher
    ''' sets the overall bar to 3 and starts the closing sequence through
    ''' AbortDeviceControlCommunication.
    ''' </summary>
    Public Sub AcceptNewEmptySpectrum()
        '==========================================================================
        'FunctionStep3
        '==========================================================================
        Dim iIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        Dim iaAdress(3) As IFunctionArgument

        MyBase.FunctionArguments(iIndex + FUNCTION_SCOPE_INDEX).IntValue = &H0
        MyBase.FunctionArguments(iIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA
        MyBase.FunctionArguments(iIndex + FUNCTION_CODE_RENAME).IntValue = &H7
        MyBase.FunctionArguments(iIndex + FUNCTION_STEP_INDEX).IntValue = &H3
        iaAdress(0) = MyBase.FunctionArguments(iIndex + FUNCTION_SCOPE_INDEX)
        iaAdress(1) = MyBase.FunctionArguments(iIndex + FUNCTION_CHANNEL_INDEX)
        iaAdress(2) = MyBase.FunctionArguments(iIndex + FUNCTION_CODE_RENAME)
        iaAdress(3) = MyBase.FunctionArguments(iIndex + FUNCTION_STEP_INDEX)
        m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum
        Me.WriteToDevice(iaAdress)
    End Sub


    ''' <summary>
    ''' Starts the closing sequence that returns the device function to the reset pattern. It acts
    ''' only in the three states reached at the run's exit points: after step 3, after the status
    ''' read during recording, and after the preview parameter read. In any other state the call
    ''' does nothing.
    ''' </summary>
    Private Sub AbortDeviceControlCommunication()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        ' Or here is the non-short-circuit operator, so all three comparisons are evaluated; the
        ' result is the same as with OrElse.
        If m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum Or m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function Or m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview Then

            'Function Abort needed 
            m_StepsWaitedForFunctionTermination = -1

            If ICommunication Is Nothing Then
                'DTM is not connected
                ResetStateMashine()
                Return
            End If

            ' The closing sequence first waits until the device stops reporting in progress, then
            ' writes the reset pattern, then waits again before it ends.
            AbortCommunication_CheckIfFunctionIsRunning()
        End If
    End Sub

    ''' <summary>
    ''' Normal end of the closing sequence: the overall bar is full, the result label follows the
    ''' user's last decision, the interlock is released and the control returns to idle.
    ''' </summary>
    Private Sub ComAbortionEndedCorrect()
        ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
        If Me.m_UserDecision = UserDecision.RecordEmptySpectrum Then
            Me.LabelComDone.Visible = True
        ElseIf m_UserDecision = UserDecision.NoRecordEmptySpectrum Then
            Me.LabelComDoneRejected.Visible = True
        End If

        ' Released with the same operation name that ComCreationEndedCorrect used to start it.
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)

        ResetStateMashine()
    End Sub

    ''' <summary>
    ''' The closing sequence gave up waiting. The bar is filled and the interlock released, but no
    ''' result label is shown.
    ''' </summary>
    Private Sub ComAbortionEndedIncorrect()
        ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
        ResetStateMashine()
    End Sub

    ''' <summary>
    ''' Reads the function-control block for AbortCommunication_WaitingForFunctionTermination. If
    ''' this read returns a state of &amp;HFF, the dispatcher shows the timeout message and ends the
    ''' run instead.
    ''' </summary>
    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        Dim iIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        If ICommunication Is Nothing Then
            'DTM is not connected
            ResetStateMashine()
            Return
        End If

        Dim arg(5) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(iIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(iIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(iIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(iIndex + FUNCTION_STEP_INDEX)
        arg(4) = MyBase.FunctionArguments(iIndex + FUNCTION_STATE_INDEX)
        arg(5) = MyBase.FunctionArguments(iIndex + FUNCTION_TIME_INDEX)
        ' The dispatcher checks this state both in its &HFF branch and in its normal routing.
        m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(arg)
    End Sub

    ''' <summary>
    ''' While the device reports in progress with a positive time, waits for that time and reads
    ''' again. Otherwise it moves on to writing the reset pattern.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForFunctionTermination()
        Dim iIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        If MyBase.FunctionArguments(iIndex + FUNCTION_STATE_INDEX).IntValue = FUNCTION_STATE_IN_PROGRESS And Convert.ToDouble(MyBase.FunctionArguments(iIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            'Wait for the function time read from the device, converted to milliseconds
            Dim TimeForWaitCounter As Integer
            ' The same millisecond count as the creation path, counted down in 50 ms sleeps. A
            ' time of 2.5 gives 2501, which needs 51 sleeps (2550 ms) to drop below zero.
            TimeForWaitCounter = Convert.ToInt32(Convert.ToDouble(MyBase.FunctionArguments(iIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            While TimeForWaitCounter > 0
                System.Threading.Thread.Sleep(50)
                TimeForWaitCounter = TimeForWaitCounter - 50
                System.Windows.Forms.Application.DoEvents()
            End While

            ' The counter was set to -1 in AbortDeviceControlCommunication and is shared with
            ' AbortCommunication_WaitingForResetFunctionStep, so waits in both phases count toward
            ' one limit.
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1

            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                ResetStateMashine()
                ComAbortionEndedIncorrect()
                Return
            End If
            AbortCommunication_CheckIfFunctionIsRunning()
        Else
            'The function says function state is 0 or time is 0
            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep
            ' Anything other than in progress with a positive time counts as finished here,
            ' including states other than 0.
            AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same four-value pattern as CreateCommunication_AbortRunningFunction, to reset the
    ''' function step. The dispatcher then continues with
    ''' AbortCommunication_CheckFunctionResetState.
    ''' </summary>
    Private Sub AbortCommunication_ResetFunctionStep()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        'adjust FunctionArguments for address cmd_00071b and write them to device 
        MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX).IntValue = &HFB
        MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX).IntValue = &HFA

        ' As in the creation abort, the shared arguments already hold the pattern when this early
        ' return is taken.
        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        Dim arg(3) As IFunctionArgument
        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_STEP_INDEX)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)

        ' AbortCommunication_ResettingFunctionStep, set just before this call, is replaced here
        ' before the write is queued.
        m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
        Me.WriteToDevice(arg)
    End Sub

    ''' <summary>
    ''' Reads state and time again after the reset write. The dispatcher passes the result to
    ''' AbortCommunication_WaitingForResetFunctionStep.
    ''' </summary>
    Private Sub AbortCommunication_CheckFunctionResetState()
        Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

        If ICommunication Is Nothing Then
            'DTM is not connected
            ResetStateMashine()
            Return
        End If

        'Read function state and function time
        Dim arg(4) As IFunctionArgument
        ' Time comes before state in this read, unlike the other status reads; each value still
        ' fills its own argument.
        arg(0) = MyBase.FunctionArguments(ComIndex + FUNCTION_SCOPE_INDEX)
        arg(1) = MyBase.FunctionArguments(ComIndex + FUNCTION_CHANNEL_INDEX)
        arg(2) = MyBase.FunctionArguments(ComIndex + FUNCTION_CODE_RENAME)
        arg(3) = MyBase.FunctionArguments(ComIndex + FUNCTION_TIME_INDEX)
        arg(4) = MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX)

        m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
        Me.ReadFromDevice(arg)
    End Sub

    ''' <summary>
    ''' Last wait of the closing sequence. It repeats AbortCommunication_CheckFunctionResetState
    ''' while the device reports in progress with a positive time, and ends normally as soon as it
    ''' does not.
    ''' </summary>
    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        Dim iIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
        If MyBase.FunctionArguments(iIndex + FUNCTION_STATE_INDEX).IntValue = FUNCTION_STATE_IN_PROGRESS And Convert.ToDouble(MyBase.FunctionArguments(iIndex + FUNCTION_TIME_INDEX).Value) > 0 Then
            'Wait for the function time read from the device, converted to milliseconds
            Dim TimeForWaitCounter As Integer
            TimeForWaitCounter = Convert.ToInt32(Convert.ToDouble(MyBase.FunctionArguments(iIndex + FUNCTION_TIME_INDEX).Value) * MILLISECONDS_FACTOR + 1)
            While TimeForWaitCounter > 0
                System.Threading.Thread.Sleep(50)
                TimeForWaitCounter = TimeForWaitCounter - 50
                System.Windows.Forms.Application.DoEvents()
            End While

            ' Exceeding the shared limit here ends the run as a failure: the bar is full but no
            ' result label is shown.
            m_StepsWaitedForFunctionTermination = m_StepsWaitedForFunctionTermination + 1

            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                ResetStateMashine()
                ComAbortionEndedIncorrect()
                Return
            End If
            AbortCommunication_CheckFunctionResetState()

        Else
            ' ResetStateMashine runs here and again at the end of ComAbortionEndedCorrect.
            ResetStateMashine()
            ComAbortionEndedCorrect()
        End If

    End Sub

    ''' <summary>
    ''' Central dispatcher, run whenever a queued read or write completes. The state set by the step
    ''' that queued the transaction picks the next step, and most branches return right after
    ''' starting it. In DoNothing, completions are ignored.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_MyStateMachineStatus <> MyStateMachine.DoNothing Then

            ' This branch has no Return. After it the state is DoNothing, so none of the branches
            ' below match.
            If m_MyStateMachineStatus = MyStateMachine.InitialReading Then
                'Read Initial Values
                Dim CommParams As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
                Dim LengthUnitArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_LENGTH_UNIT_START)
                'Lesen der EMPTY_SPECTRUM_ENABLED
                Me.ComboBoxSpectrumEnabled.SelectedIndex = MyBase.FunctionArguments(CommParams + PARAMETER_EMPTY_SPECTRUM_ENABLED).IntValue
                'REFERENCE_OFFSET and TANK_HEIGHT limit the partial distance
                Me.m_ReferenceOffset = MyBase.FunctionArguments(CommParams + PREVIEW_REFERENCE_OFFSET).DoubleValue
                Me.m_TankHeight = MyBase.FunctionArguments(CommParams + PREVIEW_TANK_HEIGHT).DoubleValue
                ' Initial partial distance: measured distance minus half a meter, converted to the length unit
                Dim dblInitialAvailablePartialDistance As Double = MyBase.FunctionArguments(CommParams + MEASURED_DISTANCE).DoubleValue - CSpectrumUnitConversion.ConvertValue(0.5, BASIC_LENGTH_UNIT, MyBase.FunctionArguments(LengthUnitArrayIndex + LENGTH_UNIT_INDEX).IntValue)
                ' Start value for the partial distance: the measured distance minus half a meter
                ' in the current unit, clamped between the reference offset and the offset plus
                ' the tank height. With distance 5.0, a converted half-meter of 0.5, offset 0.2
                ' and height 4.0, 4.5 exceeds 4.2, so 4.2 is used.
                If dblInitialAvailablePartialDistance < m_ReferenceOffset Then
                    dblInitialAvailablePartialDistance = m_ReferenceOffset
                End If
                If dblInitialAvailablePartialDistance > m_ReferenceOffset + m_TankHeight Then
                    dblInitialAvailablePartialDistance = m_ReferenceOffset + m_TankHeight
                End If
                ' Rounded to three decimals before it is shown in the text box.
                Me.TextBoxDoublePartialDistance.setDoubleValue(Math.Round(dblInitialAvailablePartialDistance, 3))
                SetLanguagePartialDistanceUnit()
                ResetStateMashine()
                ' The update event is raised once the read values are in the controls and the
                ' state is idle again.
                RaiseUpdateDataEvent()
            End If

            ' The normal routing below reads the function state from the shared slot that the last
            ' read or write left there.
            Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)

            ' A function state of &HFF gets special handling in two states only. In every other
            ' state, routing continues below as usual.
            If MyBase.FunctionArguments(ComIndex + FUNCTION_STATE_INDEX).IntValue = &HFF Then
                'Reading the function state, function time errorcode raise error messagebox.

                If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                    'FUNCTION FAILED WHILE READING FUNCTION STATE AND FUNCTION TIME 
                    CreateCommunication_CheckIfFunctionRunning()
                    Return

                ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                    'Abort processing
                    Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TEXT_COMMON_START)
                    ' The abort status read returned that state. A timeout message is shown, the
                    ' interlock is released and the run ends without the reset write.
                    Dim timeoutText As String = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TEXT_EMPTY_SPECTRUM_TIMEOUT).Value)
                    AppEnvironment.ShowMessage(timeoutText, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    'Reset into state machine
                    interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
                    ResetStateMashine()
                    ProgressBarOverallProgress.Value = OVERALL_UPDATE_MAX_STEPS
                    Return
                End If
            End If

            'Device Function CMD 00071b
            If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                'CHECK IF ANOTHER FUNCTION IS RUNNING
                CreateCommunication_CheckIfFunctionRunning()
                ' Each routed branch returns right away, so only one follow-up step starts per
                ' completion.
                Return
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
                'SHALL/CAN A GIVEN FUNCTION BE ABORTED?
                CreateCommunication_CheckIfFunctionTerminatingRunning()
                Return
            ElseIf m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                'WAITING FOR THE TERMINATION OF CURRENTLY EXISTING DEVICE FUNCTIONS  
                CreateCommunication_WaitForFunctionTerminating()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep1_StartingFunction Then
                'FUNCTION STATE IS In Progress 
                Write_Recording_Parameters()
                ' After step 1 comes the parameter write; its completion,
                ' FunctionStep1_A_WriteRecordingParameters, then starts step 2. The states are not
                ' handled in numeric order.
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep2_PerformMeasurementAveraging Then
                ' Step 2 written: next is the status read that decides whether the recording is
                ' still running.
                Check_If_Function_Running()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep1_A_WriteRecordingParameters Then
                ' Recording parameters written: next is step 2.
                PerformMeasurementAveraging()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep2_A_Waiting_For_Function Then
                ' Status read during recording: wait, preview, accept or reject.
                Wait_Until_Recording_Is_Done()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.ReadingParameterForSpectrumPreview Then

                ' Preview branch. The parameters just read go into m_SpectrumInformation, the
                ' spectrum from the block transfer is scaled and drawn, and then the user accepts
                ' or rejects the recording.
                m_SpectrumInformation.formSensorCalibrationOffset = MyBase.FunctionArguments(ComIndex + PREVIEW_SENSOR_CALIBRATION_OFFSET).DoubleValue
                m_SpectrumInformation.formSensorCalibrationFactor = MyBase.FunctionArguments(ComIndex + PREVIEW_SENSOR_CALIBRATION_FACTOR).DoubleValue
                m_SpectrumInformation.formAntennaExtension = MyBase.FunctionArguments(ComIndex + PREVIEW_ANTENNA_EXTENSION).DoubleValue
                m_SpectrumInformation.formDistancePiece = MyBase.FunctionArguments(ComIndex + PREVIEW_DISTANCE_PIECE).DoubleValue
                m_SpectrumInformation.formReferenceOffset = MyBase.FunctionArguments(ComIndex + PREVIEW_REFERENCE_OFFSET).DoubleValue
                m_SpectrumInformation.EmptySpectrumType = Me.ComboBoxEmptySpectrumType.SelectedIndex
                ' The chart height defaults to the tank height. For partial types it becomes 1.1
                ' times the partial distance (3.0 gives 3.3); a negative distance is used
                ' unchanged.
                Dim dblMaxDisplayHight As Double = MyBase.FunctionArguments(ComIndex + PREVIEW_TANK_HEIGHT).DoubleValue
                If Me.ComboBoxEmptySpectrumType.SelectedIndex = MAX_PARTIAL Or Me.ComboBoxEmptySpectrumType.SelectedIndex = PARTIAL_AVERAGE Then
                    If Me.TextBoxDoublePartialDistance.getDoubleValue() >= 0 Then
                        dblMaxDisplayHight = Me.TextBoxDoublePartialDistance.getDoubleValue() * 1.1
                    Else
                        dblMaxDisplayHight = Me.TextBoxDoublePartialDistance.getDoubleValue()
                    End If
                End If
                m_SpectrumInformation.MaxDisplayedHeight = dblMaxDisplayHight
                m_SpectrumInformation.LengthUnit = MyBase.FunctionArguments(ComIndex + PREVIEW_LENGTH_UNIT).IntValue
                m_SpectrumInformation.formDeviceCalculatedConversionFactor = MyBase.FunctionArguments(ComIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR).DoubleValue
                m_SpectrumInformation.formDeviceCalculatedConversionOffset = MyBase.FunctionArguments(ComIndex + PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET).DoubleValue
                ' The unit text for the chart data and its x-axis both come from the length unit
                ' just read, replacing the placeholder set in the constructor.
                m_SpectrumInformation.UnitText = CSpectrumUnitConversion.GetUnitName(MyBase.FunctionArguments(ComIndex + PREVIEW_LENGTH_UNIT).IntValue)
                m_EmptySpectrumDisplay.XAxisText = CSpectrumUnitConversion.GetUnitName(MyBase.FunctionArguments(ComIndex + PREVIEW_LENGTH_UNIT).IntValue)
                m_EmptySpectrumAmplitudeScalingFactor = MyBase.FunctionArguments(ComIndex + PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR).DoubleValue
                ' copy array from long array to dobule array
                Dim arrSigField(m_SpectrumLines.Length - 1) As Double
                Dim iIndex As Integer
                For iIndex = 0 To m_SpectrumLines.Length - 1
                    ' Each line becomes sqrt(line) times the amplitude scaling factor: 400 with
                    ' factor 0.5 gives 20 * 0.5 = 10. An empty m_SpectrumLines gives an empty
                    ' field.
                    arrSigField(iIndex) = Math.Sqrt(m_SpectrumLines(iIndex)) * m_EmptySpectrumAmplitudeScalingFactor
                Next iIndex
                m_SpectrumInformation.sigField = arrSigField
                m_EmptySpectrumDisplay.DrawSpectrum(m_SpectrumInformation)

                ' Yes continues to the enabled parameter and step 3. No goes to the closing
                ' sequence from state ReadingParameterForSpectrumPreview, one of the states
                ' AbortDeviceControlCommunication acts on.
                If m_privateDialogsAllowed = True Then
                    Dim res As DialogResult
                    res = AppEnvironment.ShowMessage(m_AcceptRecordingUserQuestion, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                    If res = DialogResult.Yes Then
                        'USER CHOOSES TO RECORD A NEW EMPTY SPECTRUM
                        m_UserDecision = UserDecision.RecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 2
                        EnableEmptySpectrumEnabledParameter()
                    Else
                        'USER CHOOSES A HARD RESET OF ALL FUNCTION STEPS
                        m_UserDecision = UserDecision.NoRecordEmptySpectrum
                        ProgressBarOverallProgress.Value = 3
                        AbortDeviceControlCommunication()
                    End If
                    Return
                Else
                    EnableEmptySpectrumEnabledParameter()

                End If

            ElseIf m_MyStateMachineStatus = MyStateMachine.WritingEmptySpectrumEnabledParameter Then
                ' Enabled parameter written: next is step 3.
                AcceptNewEmptySpectrum()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.FunctionStep3_AcceptNewEmptySpectrum Then
                ' Step 3 completed. The bar moves to 3 and the closing sequence starts; the state
                ' FunctionStep3_AcceptNewEmptySpectrum is one that AbortDeviceControlCommunication
                ' accepts.
                ProgressBarOverallProgress.Value = 3
                AbortDeviceControlCommunication()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                ' Status read of the closing sequence's first phase.
                AbortCommunication_WaitingForFunctionTermination()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                AbortCommunication_WaitingForResetFunctionStep()
                Return

            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
                ' Reset write completed: state and time are read again.
                AbortCommunication_CheckFunctionResetState()
                Return
            ElseIf m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                AbortCommunication_CheckFunctionResetState()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any failed transaction during an active state releases the interlock and returns to idle. No
    ''' further device call is made on this path, and the progress UI keeps its current look.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        If m_MyStateMachineStatus <> MyStateMachine.DoNothing Then

            interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
            ComCreationEndedIncorrect()

        End If

    End Sub


    ''' <summary>
    ''' Start handler. When idle it checks the partial distance for partial types, clears the
    ''' previous chart and result labels, shows the progress bars and starts the sequence with
    ''' CreateDeviceControlCommunication. Clicks during a run do nothing.
    ''' </summary>
    Private Sub Button_StartRecording_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_StartRecording.Click

        ' Without a connection a message is shown, but the handler does not return; the idle
        ' branch below still runs.
        If (m_MyStateMachineStatus = MyStateMachine.DoNothing) And (ICommunication Is Nothing) Then
            'MessageBox anzeigen
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End If


        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then

            Dim ComIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COM_START)
            'ComboBox.SelectedIndex(0) = EMPTY_SPECTRUM_TYPE_FULL_MAX
            Select Case ComboBoxEmptySpectrumType.SelectedIndex
                ' The same distance choice as Write_Recording_Parameters, made here so an invalid
                ' partial distance is rejected before any device traffic.
                ' Write_Recording_Parameters computes and writes the value again.
                Case FULL_MAX, FULL_AVERAGE
                    'Set partial distance = ReferenceOffset + TankHeight/2
                    MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = m_ReferenceOffset + m_TankHeight / 2
                Case MAX_PARTIAL, PARTIAL_AVERAGE
                    'Partial distance must be within the valid range
                    Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TEXT_COMMON_START)
                    ' The valid range runs from the reference offset to the offset plus the tank
                    ' height, both from the initial read. With offset 0.2 and height 4.0, 0.1 is
                    ' rejected as too small and 4.5 as too big; each message appends the limit and
                    ' the unit label text.
                    If Me.TextBoxDoublePartialDistance.getDoubleValue() < Me.m_ReferenceOffset Then
                        AppEnvironment.ShowMessage(Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_PARTIAL_DISTANCE_TOO_SMALL).Value) & Me.m_ReferenceOffset.ToString & " " & Me.LabelPartialDIstanceUnit.Text, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                        Return
                    ElseIf Me.TextBoxDoublePartialDistance.getDoubleValue() > Me.m_ReferenceOffset + Me.m_TankHeight Then
                        ' Computed only for the too-big message; the check above uses the same
                        ' sum.
                        Dim tankTopDistance As Double = Me.m_ReferenceOffset + Me.m_TankHeight
                        AppEnvironment.ShowMessage(Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TXT_PARTIAL_DISTANCE_TOO_BIG).Value) & tankTopDistance.ToString & " " & Me.LabelPartialDIstanceUnit.Text, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                        Return
                    Else
                        MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = Me.TextBoxDoublePartialDistance.getDoubleValue()
                    End If
                Case Else
                    MyBase.FunctionArguments(ComIndex + DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE).DoubleValue = TextBoxDoublePartialDistance.getDoubleValue()
            End Select

            ' Removes the previous preview before a new run starts.
            m_EmptySpectrumDisplay.ClearChart(True)

            LabelReadingEmptySpectrumPreview.Visible = False
            ProgressBarReadingPreview.Visible = False
            LabelComDone.Visible = False
            LabelComDoneRejected.Visible = False

            ActivateOverallProgressBar(True)
            ' The waiting bar shows at 0 from the start; Wait_Until_Recording_Is_Done sets its
            ' maximum later.
            ActivateWaitingForDeviceProgressBar(True)

            ' Starts the device sequence; its guard matches the DoNothing check above.
            Me.CreateDeviceControlCommunication()
        End If
    End Sub


    ''' <summary>
    ''' Runs after data is passed to external controls. The control follows the connection: disabled
    ''' without one, and a control that started unconnected does its initial read now.
    ''' </summary>
    Private Sub CRecordEmptySpectrum_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
            ' Only NotConnected triggers the read, and ReadInitialValues leaves that state, so the
            ' read happens once per start without a connection.
            If Me.m_MyStateMachineStatus = MyStateMachine.NotConnected Then
                Me.m_MyStateMachineStatus = MyStateMachine.InitialReading
                ReadInitialValues(MyBase.FunctionArguments)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Delegate with the Tick handler's signature, used to call it again on the UI thread through
    ''' Invoke.
    ''' </summary>
    Private Delegate Sub TimerEventProgressbarProgress(ByVal myObject As Object, _
                                                            ByVal myEventArgs As EventArgs)

    ''' <summary>
    ''' Moves the waiting bar forward by 100 per tick. When the next step would pass the maximum, it
    ''' stops the timer and polls the device again through Check_If_Function_Running.
    ''' </summary>
    Private Sub TimerEventProgressbarProgressDone(ByVal myObject As Object, _
                                                       ByVal myEventArgs As EventArgs) Handles TimerProgressbarProgress.Tick
        ' See cross thread communication and threading with VB.NET in Windows Forms on http://msdn.microsoft.com/en-us/library/ms171728(VS.80).aspx
        If Me.InvokeRequired Then
            Try
                ' Synchronized execution on main thread 
                Me.Invoke(New TimerEventProgressbarProgress(AddressOf TimerEventProgressbarProgressDone), New Object() {myObject, myEventArgs})
            Catch ex As Exception
            End Try

        Else
            ' The bar never goes past Maximum, which a ProgressBar would reject with an exception.
            ' The last partial step is skipped and triggers the poll instead.
            If ProgressBarRequestingEmptySpectrum.Value + PROGRESS_BAR_UPDATE_SPEED <= ProgressBarRequestingEmptySpectrum.Maximum Then
                ProgressBarRequestingEmptySpectrum.Value = ProgressBarRequestingEmptySpectrum.Value + PROGRESS_BAR_UPDATE_SPEED
            Else
                TimerProgressbarProgress.Stop()
                TimerProgressbarProgress.Enabled = False
                ' The timer is stopped before the read, so no further ticks queue more reads while
                ' the device answers.
                Check_If_Function_Running()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles block transfer errors during the preview. An open-port failure first shows the
    ''' translated timeout text; every error then shows the raw message key, releases the interlock
    ''' and returns to idle.
    ''' </summary>
    Private Sub m_BlockTransfer_CommErrorOccured(ByVal a_MessageKey As String) Handles m_BlockTransfer.CommErrorOccured
        If a_MessageKey = "BT_ErrorOpenPort" Then
            Dim TextArrayIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_TEXT_COMMON_START)
            Dim timeoutText As String = Me.Translator.GetEntry(MyBase.FunctionArguments(TextArrayIndex + TEXT_EMPTY_SPECTRUM_TIMEOUT).Value)
            AppEnvironment.ShowMessage(timeoutText, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End If
        ' The raw key is appended to a fixed English prefix, not translated.
        AppEnvironment.ShowMessage("Error: " + a_MessageKey, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
        ResetStateMashine()

    End Sub

    ''' <summary>
    ''' When the block transfer connection closes, all pending asynchronous communication is
    ''' aborted, the interlock released and the control returned to idle.
    ''' </summary>
    Private Sub BlockTransferReadCommunicationClosed() Handles m_BlockTransfer.ConnectionClosed
        AppEnvironment.Communication.abortAllAsync()
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
        ResetStateMashine()
    End Sub

    ''' <summary>
    ''' Receives the transferred spectrum. Non-empty data is decompressed into 1024 unsigned lines
    ''' and copied to m_SpectrumLines; null or empty data leaves the previous lines in place. In
    ''' both cases the preview parameter read follows, and its completion draws the chart.
    ''' </summary>
    Private Sub NewSequenceAvailable(ByVal a_BlockTransferData() As Byte) Handles m_BlockTransfer.NewSequenceAvailable

        If Not a_BlockTransferData Is Nothing Then
            If a_BlockTransferData.Length > 0 Then
                ' ReDim without Preserve creates a fresh 1024-entry array and drops the previous
                ' spectrum.
                ReDim m_SpectrumLines(1023)
                Dim Lines(1023) As UInt32
                ' Decompression fills the fixed 1024-entry buffer, which is then widened entry by
                ' entry into the Long array.
                SimpleHelpFunctions.DecompressSpectrumLines(Lines, a_BlockTransferData)
                SimpleHelpFunctions.ConvertUInt32ArrayToLongArray(Lines, m_SpectrumLines)
            End If
        End If

        ' Starts the parameter read whose state makes the dispatcher draw the preview.
        LoadPreviewParameter()

        'Damit der ProgressBarReadingPreview voll ist, falls er das nicht schon sein sollte
        If ProgressBarReadingPreview.Value < MAX_BYTES_OF_SPECTRUM_LINES Then
            ' Adding the remainder brings the bar exactly to its maximum of 246.
            ProgressBarReadingPreview.Increment(MAX_BYTES_OF_SPECTRUM_LINES - ProgressBarReadingPreview.Value)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors transfer progress on the preview bar.
    ''' </summary>
    Private Sub m_BlockTransfer_TransmissionStep(ByVal a_TransmissionStep As Integer) Handles m_BlockTransfer.TransmissionStep
        ' Steps above the bar's maximum are ignored, not clamped, so the bar stays at its last
        ' value until NewSequenceAvailable fills it.
        If a_TransmissionStep <= ProgressBarReadingPreview.Maximum Then
            ProgressBarReadingPreview.Value = a_TransmissionStep
        End If
    End Sub

    ''' <summary>
    ''' Close request from the host. When idle it aborts pending communication, releases the
    ''' interlock and closes. During a run with private dialogs, closing is refused outside the
    ''' close-allowed states and otherwise needs a Yes; without dialogs it always goes ahead. The
    ''' return value tells the caller whether the close was accepted.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        Dim retVal As Boolean = True
        ' In DoNothing the result of the base Close is returned; in the busy branch the return
        ' value comes from the decision alone.
        If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            If AppEnvironment.Communication IsNot Nothing Then
                AppEnvironment.Communication.abortAllAsync()
            End If
            interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
            retVal = MyBase.Close()
        Else
            If m_privateDialogsAllowed = True Then
                'Warning dialogs are allowed
                If IsCloseAllowed() = False Then
                    ' The interlock manager supplies the message; the run goes on untouched.
                    interlockBDTManager.ShowCanNotCloseMessage()
                    retVal = False
                Else
                    Dim res As DialogResult
                    res = AppEnvironment.ShowMessage(m_StillRunningEmptySpectrumWarningText, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                    If res = DialogResult.Yes Then
                        'Close chooses YES-> Close form
                        retVal = True
                    Else
                        'Close chooses NO-> Do not close form
                        retVal = False
                    End If
                End If
            Else
                'Warning dialogs are not allowed
                retVal = True
            End If

            ' On an accepted close during a run, the interlock is released before the base close.
            If retVal Then
                interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
                MyBase.Close()
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' The partial distance controls are visible only for the two partial types; the full types
    ''' compute the distance themselves.
    ''' </summary>
    Private Sub ComboBoxEmptySpectrumType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxEmptySpectrumType.SelectedIndexChanged
        If ComboBoxEmptySpectrumType.SelectedIndex = MAX_PARTIAL Or ComboBoxEmptySpectrumType.SelectedIndex = PARTIAL_AVERAGE Then
            'Partial Distance is only allowed and visible if ComboBoxSpectrumType.Selectedindex= 2 or 3
            LabelPartialDistance.Visible = True
            TextBoxDoublePartialDistance.Visible = True
            LabelPartialDIstanceUnit.Visible = True
        Else
            LabelPartialDistance.Visible = False
            TextBoxDoublePartialDistance.Visible = False
            LabelPartialDIstanceUnit.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Answer to the interlock request from ComCreationEndedCorrect. True starts step 1; False
    ''' hides all progress and result UI and returns to idle without touching the device.
    ''' </summary>
    Private Sub interlockBDTManager_OnInterlockDone(ByVal canContinue As Boolean) Handles interlockBDTManager.OnInterlockDoneEvent

        If canContinue Then
            Me.PerformCommunicationItself_FunctionStep1_WaitForParameters()

        Else
            ' The state is set directly; the start button is already enabled from the
            ' ResetStateMashine before the interlock request.
            Me.m_MyStateMachineStatus = MyStateMachine.DoNothing
            LabelWaitingForDeviceRecording.Visible = False
            ProgressBarRequestingEmptySpectrum.Visible = False
            LabelReadingEmptySpectrumPreview.Visible = False
            ProgressBarReadingPreview.Visible = False
            LabelComDone.Visible = False
            LabelComDoneRejected.Visible = False
            LabelOverallProgress.Visible = False
            ProgressBarOverallProgress.Visible = False
        End If



    End Sub

    ''' <summary>
    ''' Lists the states in which Close may offer the close question during a busy close: idle,
    ''' unconnected and initial reading. During any device-function step Close refuses.
    ''' </summary>
    Private Function IsCloseAllowed() As Boolean
        'Close is allowed within the following states

        'If close is allowed return true else return false
        Dim result As Boolean = False

        Select Case m_MyStateMachineStatus

            ' Close only reaches this check when the state is not DoNothing, so here only
            ' NotConnected and InitialReading make a difference.
            Case MyStateMachine.DoNothing, MyStateMachine.NotConnected, MyStateMachine.InitialReading
                result = True

            Case Else
                result = False

        End Select

        Return result
    End Function


#End Region

#Region "Global Constants"


    ''' <summary>
    ''' The same name is passed to StartOperation and to every EndOperation call.
    ''' </summary>
    Private Const INTERLOCK_BDT_CONTROL_NAME As String = "InterlockBDTRecordESRName"

    ''' <summary>
    ''' Multiplier on the reported function time when the waiting bar is sized: a time of 10 gives
    ''' 14.
    ''' </summary>
    Private Const WAITING_FACTOR As Double = 1.4

    Private Const BLOCK_TRANSFER_BYTE_ARRAY_START_INDEX As Integer = 0
    ''' <summary>
    ''' Port argument of the block transfer read in LoadPreviewSpectrum.
    ''' </summary>
    Private Const PORT_FOR_BLOCK_TRANSFER As Integer = 132

    'Max lines of a spectrum weighted for showing progress
    Const MAX_BYTES_OF_SPECTRUM_LINES As Integer = 246

#Region "COMMUNICATION SEQUENCE 'COM_Start'"

    ''' <summary>
    ''' Key of the communication argument block. The offsets below are added to the index
    ''' SimpleHelpFunctions.ArgIndex returns for it, so an argument list with a different layout
    ''' changes which values every step reads and writes.
    ''' </summary>
    Private Const KEY_COM_START As String = "COM_START"
    ''' <summary>
    ''' Slots 1-6 are the function-control block that every step shares: each write overwrites them
    ''' and each read refreshes them.
    ''' </summary>
    Private Const FUNCTION_SCOPE_INDEX As Integer = 1
    Private Const FUNCTION_CHANNEL_INDEX As Integer = 2
    Private Const FUNCTION_CODE_RENAME As Integer = 3
    Private Const FUNCTION_STEP_INDEX As Integer = 4
    Private Const FUNCTION_STATE_INDEX As Integer = 5
    Private Const FUNCTION_TIME_INDEX As Integer = 6
    'per function:
    'Attention: A lot of these devices use this function for setting and reading empty spectra. Beware that these devices use different indices 
    'for the same command parameters or just have different command parameters
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_UNIT_CLASS_CODE_INDEX As Integer = 7
    ''' <summary>
    ''' Slots 7-9 hold the recording parameters that Write_Recording_Parameters writes after step 1.
    ''' </summary>
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_PARTIAL_DISTANCE As Integer = 8
    Private Const DEVICE_FUNCTION_EMPTY_SPECTRUM_RECORDING_TYPE As Integer = 9
    'Preview parameters
    Private Const PREVIEW_SENSOR_CALIBRATION_OFFSET As Integer = 10
    ''' <summary>
    ''' Slots 10-18 are read for the preview. The reference offset and tank height are also part of
    ''' the initial read.
    ''' </summary>
    Private Const PREVIEW_SENSOR_CALIBRATION_FACTOR As Integer = 11
    Private Const PREVIEW_ANTENNA_EXTENSION As Integer = 12
    Private Const PREVIEW_DISTANCE_PIECE As Integer = 13
    Private Const PREVIEW_REFERENCE_OFFSET As Integer = 14
    Private Const PREVIEW_TANK_HEIGHT As Integer = 15
    Private Const PREVIEW_LENGTH_UNIT As Integer = 16
    'PreviewParamater 
    Private Const PREVIEW_DEVICE_CALCULATED_CONVERSION_FACTOR As Integer = 17
    Private Const PREVIEW_DEVICE_CALCULATED_CONVERSION_OFFSET As Integer = 18
    'parameterindizies
    Private Const PARAMETER_EMPTY_SPECTRUM_ENABLED As Integer = 19
    'PreviewParameter Amplitude Scaling Factor
    Private Const PREVIEW_PARAMETER_AMPLITUDE_SCALING_FACTOR As Integer = 20
    'measured distance
    Private Const MEASURED_DISTANCE As Integer = 21
    'Interlock 
    Private Const INTERLOCK_GV As Integer = 22

    'Beginning for language index from TEXT_COMMON_START
    Private Const KEY_TEXT_COMMON_START As String = "TEXT_COMMON_START"
    ''' <summary>
    ''' Text offsets after TEXT_COMMON_START; each argument's Value is a dictionary key for
    ''' Translator.GetEntry.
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
    Private Const TEXT_EMPTY_SPECTRUM_TIMEOUT As Integer = 13
    Private Const TXT_PARTIAL_DISTANCE_TOO_SMALL As Integer = 14
    Private Const TXT_PARTIAL_DISTANCE_TOO_BIG As Integer = 15

    'Beginning for language index from TEXT_START_EMPTY_SPECTRUM_TYPE
    Private Const KEY_TXT_COMBOBOX_EMPTY_SPECTRUM_START As String = "TEXT_START_EMPTY_SPECTRUM_TYPE"
    ''' <summary>
    ''' Positions 1-4 hold the four recording-type entries in combo order, 7-8 the disabled/enabled
    ''' entries, and 9-11 the labels.
    ''' </summary>
    Private Const TXT_EMPTY_SPECTRUM_TYPE_FULL_MAX_INDEX As Integer = 1
    Private Const TXT_EMPTY_SPECTRUM_TYPE_FULL_AVERAGE_INDEX As Integer = 2
    Private Const TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_MAX_INDEX As Integer = 3
    Private Const TXT_EMPTY_SPECTRUM_TYPE_PARTIAL_AVERAGE_INDEX As Integer = 4
    Private Const TXT_EMPTY_SPECTRUM_TYPE_ADAPTIVE_MAX_INDEX As Integer = 5
    Private Const TXT_EMPTY_SPECTRUM_TYPE_ADAPTIVE_AVERAGE_INDEX As Integer = 6
    Private Const TXT_EMPTY_SPECTRUM_ENABLED_DISABLED_INDEX As Integer = 7
    Private Const TXT_EMPTY_SPECTRUM_ENABLED_ENABLED_INDEX As Integer = 8
    'Label for Combobox 
    'Labels assigned to device function 00071b
    Private Const TXT_EMPTY_SPECTRUM_ENABLED_LABEL_INDEX As Integer = 9
    Private Const TXT_EMPTY_SPECTRUM_TYPE_LABEL_INDEX As Integer = 10
    Private Const TXT_EMPTY_SPECTRUM_PARTIAL_DISTANCE_LABEL_INDEX As Integer = 11

    'Beginning for language index from LENGTH_UNIT_START
    Private Const KEY_LENGTH_UNIT_START As String = "UNIT_START"
    ''' <summary>
    ''' Offset of the length unit argument after UNIT_START; its Value, IntValue and RawDisplayList
    ''' are all used.
    ''' </summary>
    Private Const LENGTH_UNIT_INDEX As Integer = 1
    Private Const USER_DEFINED_LENGTH_UNIT_TEXT_INDEX As Integer = 2

#End Region

#Region "Global CommunicationParameters"

    ''' <summary>
    ''' Turns the function time into milliseconds; in the creation wait it is also the sleep length
    ''' per pass.
    ''' </summary>
    Private Const MILLISECONDS_FACTOR As Integer = 1000
    ''' <summary>
    ''' Serves as the timer interval in milliseconds and as the bar increment, so the waiting bar's
    ''' value tracks elapsed milliseconds.
    ''' </summary>
    Private Const PROGRESS_BAR_UPDATE_SPEED As Integer = 100
    ''' <summary>
    ''' Maximum of the overall progress bar, set on the final steps of each run.
    ''' </summary>
    Const OVERALL_UPDATE_MAX_STEPS As Integer = 4

    'Length unit m 
    Const BASIC_LENGTH_UNIT As Integer = 17709

    ''' <summary>
    ''' Indices of ComboBoxEmptySpectrumType, which are also the recording type values sent to the
    ''' device.
    ''' </summary>
    Private Const FULL_MAX As Integer = 0
    Private Const FULL_AVERAGE As Integer = 1
    Private Const MAX_PARTIAL As Integer = 2
    Private Const PARTIAL_AVERAGE As Integer = 3
    'Function state "in progress"
    Private Const FUNCTION_STATE_IN_PROGRESS As Integer = 3

#End Region


#End Region

#Region " Instance variables"

    ''' <summary>
    ''' Declared WithEvents so its events reach the Handles clauses above.
    ''' </summary>
    Private WithEvents m_BlockTransfer As CBlockTransfer
    ''' <summary>
    ''' One instance, filled in the dispatcher's preview branch and handed to the chart, reused for
    ''' every preview.
    ''' </summary>
    Private m_SpectrumInformation As CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum.TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum

    ''' <summary>
    ''' Grants access before step 1 through OnInterlockDoneEvent and is released through
    ''' EndOperation.
    ''' </summary>
    Private WithEvents interlockBDTManager As InterlockBlockDataTransfer.InterlockBDTManager

#Region "State machine status"
    ''' <summary>
    ''' Idecates the device communication state.
    ''' </summary>
    Private Enum MyStateMachine
        ''' <summary>
        ''' Idle: the start button is active and the dispatcher ignores completions.
        ''' </summary>
        DoNothing = 0
        NotConnected = 1
        InitialReading = 2
        ''' <summary>
        ''' States 3-5 form the creation path, which checks for and clears a function already
        ''' running on the device.
        ''' </summary>
        CreateCommunication_CheckFunctionRunning = 3
        CreateCommunication_TerminatingRunningFunction = 4
        CreateCommunication_WaitingForFunctionTermination = 5
        ''' <summary>
        ''' States 6-9 cover recording steps 1 and 2; the step-1 parameter write (7) completes into
        ''' step 2 (8).
        ''' </summary>
        FunctionStep1_StartingFunction = 6
        FunctionStep1_A_WriteRecordingParameters = 7
        FunctionStep2_PerformMeasurementAveraging = 8
        FunctionStep2_A_Waiting_For_Function = 9
        ''' <summary>
        ''' States 10-13 cover preview and acceptance. State 11 is set during the block transfer,
        ''' which reports through its own events, not the dispatcher.
        ''' </summary>
        ReadingParameterForSpectrumPreview = 10
        ReadingBlockTransferForSpectrumPreview = 11
        FunctionStep3_AcceptNewEmptySpectrum = 12
        WritingEmptySpectrumEnabledParameter = 13
        ''' <summary>
        ''' States 14-17 form the closing sequence. State 15 is set just before the reset write
        ''' replaces it with 16.
        ''' </summary>
        AbortCommunication_WaitingForFunctionTermination = 14
        AbortCommunication_ResettingFunctionStep = 15
        AbortCommunication_PerformingResetFunctionStep = 16
        AbortCommunication_WaitingForResetFunctionStep = 17
    End Enum
    ''' <summary>
    ''' Current step. Each device call sets it before queuing, and the completion handlers branch on
    ''' it.
    ''' </summary>
    Private m_MyStateMachineStatus As MyStateMachine

    ''' <summary>
    ''' Wait counter for both the creation and closing sequences, set to -1 when either begins.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer
    ''' <summary>
    ''' Number of waits tolerated; starting from -1, the sixth wait exceeds it.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4

#End Region

    ''' <summary>
    ''' Copy of AppEnvironment.PrivateDialogEnabled, taken in the constructor.
    ''' </summary>
    Private m_privateDialogsAllowed As Boolean
    ''' <summary>
    ''' Translated in SetLanguage; asked when another device function is already running at start.
    ''' </summary>
    Private m_StillRunningFunctionWarningText As String
    ''' <summary>
    ''' Asked when the host closes the control during a run.
    ''' </summary>
    Private m_StillRunningEmptySpectrumWarningText As String

#Region "UserQuestionsDuringFunctionStep2_A"
    ''' <summary>
    ''' Asked after recording finishes, to decide whether the preview is loaded.
    ''' </summary>
    Private m_UserQuestionLoadEmptySpectrum As String = ""
    ''' <summary>
    ''' Asked with or without a preview, to decide whether the recording is accepted.
    ''' </summary>
    Private m_AcceptRecordingUserQuestion As String
    'Represent the last desicion of the user during the recording 
    Private m_UserDecision As UserDecision = UserDecision.RecordEmptySpectrum
    ''' <summary>
    ''' Last user decision. ComAbortionEndedCorrect picks the result label from it, and it keeps its
    ''' value from one run to the next.
    ''' </summary>
    Private Enum UserDecision
        RecordEmptySpectrum = 0
        NoRecordEmptySpectrum = 1
    End Enum
#End Region

    ''' <summary>
    ''' Chart control added to PanelEmptySpectrum in the constructor; cleared on each start and
    ''' drawn in the preview branch.
    ''' </summary>
    Private m_EmptySpectrumDisplay As CEmptySpectrumDisplayRecordEmptySpectrum

    ' are neccessary for empty spectrum value calculus from device pov using function 00071B
    Private m_ReferenceOffset As Double
    ''' <summary>
    ''' Reference offset and tank height from the initial read. They bound the partial distance and
    ''' give the full-type distance, offset + height / 2. The preview read does not update them.
    ''' </summary>
    Private m_TankHeight As Double

    ''' <summary>
    ''' Amplitude multiplier from the preview read, applied after the square root of each line.
    ''' </summary>
    Private m_EmptySpectrumAmplitudeScalingFactor As Double


#End Region
    'Damit die Funktionsparameter abgefragt werden können
    Private m_args As MIDETRA.DTM.PrivateFunctions.IFunctionArgument()

    'Container for spectrum lines read via blocktransfer
    Private m_SpectrumLines() As Long = {}

End Class
