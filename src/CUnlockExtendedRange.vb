''' <summary>
''' Drives a device dialog that reads whether the extended measuring range is unlocked, lets the
''' user send an unlock password, re-reads the status and can then trigger a device reset. All
''' texts, combo options and device parameters live in the shared FunctionArguments list. Each one
''' is found by searching for a marker argument and adding a fixed offset. Every device access is
''' asynchronous: a read or write is started in one state, and the base class's transaction-finished
''' event advances m_MyState and starts the next step. Clicks are acted on only in the Initial
''' state, and every completion or error path returns there with the button enabled.
''' </summary>
Public Class CUnlockExtendedRange
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm
    ' ***********************************************
    ' Constant declarations
    ' ***********************************************
    Private Const KEY_START_MARK_TEXTS As String = "START_MARK_TEXTS"
    ''' <summary>
    ''' Offsets are counted from the START_MARK_TEXTS argument, so the headline is the argument
    ''' directly after it; the result text (5) is looked up only when an unlock succeeds.
    ''' </summary>
    Private Const TEXT_HEADLINE_INDEX As Integer = 1
    Private Const TEXT_EXTENDED_RANGE_INDEX As Integer = 2
    Private Const TEXT_PASSWORD_ENTRY_INDEX As Integer = 3
    Private Const TEXT_PERFORM_UNLOCK_INDEX As Integer = 4
    Private Const TEXT_RESULT_INDEX As Integer = 5
    Private Const TEXT_DEVICE_RESET_USER_QUESTION_INDEX As Integer = 6
    Private Const KEY_END_MARKS_TEXTS As String = "END_MARKS_TEXTS"

    ''' <summary>
    ''' The combo options are all arguments strictly between these two marks, in order;
    ''' UpdateStatusCombobox maps status 0 to the first of them and status 1 to the second.
    ''' </summary>
    Private Const KEY_START_MARK_OPTIONS As String = "START_MARK_OPTIONS"
    Private Const TEXT_LOCKED_INDEX As Integer = 1
    Private Const TEXT_UNLOCKED_INDEX As Integer = 2
    Private Const KEY_END_MARK_OPTIONS As String = "END_MARK_OPTIONS"


    ''' <summary>
    ''' Offsets from START_MARK_COMMUNICATION; the arguments at +1 to +4 are read together, the
    ''' password (+6) and reset (+7) are written alone, and the general length unit (+5) is never
    ''' read here, only used as the conversion target.
    ''' </summary>
    Private Const KEY_START_MARK_COMMUNICATION As String = "START_MARK_COMMUNICATION"
    Private Const PARAMETER_EXTENDED_RANGE_UNLOCK_STATUS_INDEX As Integer = 1
    Private Const PARAMETER_TANK_HEIGHT_RANGE_MAX_INDEX As Integer = 2
    Private Const PARAMETER_STILL_WELL_HEIGHT_MAX_INDEX As Integer = 3
    Private Const PARAMETER_TANK_HEIGHT_RANGE_MAX_UNIT_INDEX As Integer = 4
    Private Const PARAMETER_GENERAL_LENGTH_UNIT As Integer = 5
    Private Const PARAMETER_EXTENDED_RANGE_PASSWORD_INDEX As Integer = 6
    Private Const PARAMETER_DEVICE_RESET_INDEX As Integer = 7
    Private Const KEY_END_MARK_COMMUNICATION As String = "END_MARK_COMMUNICATION"

    ''' <summary>
    ''' Current step of the read/unlock/reset sequence; each device routine checks it before
    ''' starting, and the completion handler uses it to choose the next step.
    ''' </summary>
    Private m_MyState As MyState
    ''' <summary>
    ''' Filled by SetLanguage so the reset question is shown in the current language without another
    ''' lookup at the moment it is asked.
    ''' </summary>
    Private m_DeviceResetQuestionText As String = ""

    ''' <summary>
    ''' NotConnected is the first member, so a field left at its default, as after the parameterless
    ''' constructor, holds NotConnected.
    ''' </summary>
    Private Enum MyState
        NotConnected
        InitialReadingExtendedRange
        Initial
        UnlockingExtendedRange
        ReReadingExtendedRange
        ResettingDevice
    End Enum

#Region " Component Designer generated code "

    ''' <summary>
    ''' Designer path: no translation, no device read, and m_MyState stays at its default
    ''' NotConnected.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both dictionaries must be loaded before SetLanguage, which translates every label and
        ' option through Translator.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        SetLanguage(AppEnvironment.Language)

        InitializeParameter()

        ' Shows the first option until the device answers; this needs at least one option
        ' argument, since SetLanguage just refilled the list and an empty list rejects index 0.
        ComboBoxCurrentExtendedRange.SelectedIndex = 0

        m_MyState = MyState.InitialReadingExtendedRange

        ' Without communication the whole control is disabled and stays NotConnected until the
        ' UpdateDataToExternalControlFinished handler sees a connection.
        If (ICommunication Is Nothing) Then
            'Disable Control
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingExtendedRange
            ' Only starts the asynchronous read; the combo and range values are updated later in
            ' UserControl_CommTransactionsFinished.
            ReadInitialValues(a_args)
        End If

    End Sub

#End Region
#Region "Private methods"

    Private Sub InitializeParameter()
        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION


        ' Kept disabled until the initial read finishes or fails, both of which call
        ' ResetStateMashine(True).
        ButtonPerformUnlock.Enabled = False
    End Sub


    ''' <summary>
    ''' Passing False sets the Initial state but leaves the button as it was; it does not disable
    ''' it.
    ''' </summary>
    Public Sub ResetStateMashine(ByVal a_EnableButton As Boolean)
        m_MyState = MyState.Initial
        If a_EnableButton = True Then
            ButtonPerformUnlock.Enabled = True
        End If
    End Sub


    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        Dim l_index_start_mark_options As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_OPTIONS)
        Dim l_index_end_mark_options As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_END_MARK_OPTIONS)

        ' Clearing the items drops the current selection, so after a language change the combo
        ' shows nothing until the next status read sets an index again.
        ComboBoxCurrentExtendedRange.Items.Clear()

        Dim l_int As Integer = 0
        ' Each item keeps the untranslated argument value in arg and its 0-based position in
        ' value; for example, marks at positions 10 and 13 yield items for arguments 11 and 12
        ' with values 0 and 1.
        For l_index As Integer = l_index_start_mark_options + 1 To l_index_end_mark_options - 1

            Dim l_item As ComboBoxItem
            l_item = New ComboBoxItem
            l_item.arg = FunctionArguments(l_index).Value
            l_item.value = l_int
            l_item.text = Translator.GetEntry(FunctionArguments(l_index).Value)

            ComboBoxCurrentExtendedRange.Items.Add(l_item)
            l_int = l_int + 1
        Next l_index

        'translate remaining texts
        Dim l_index_start_mark_texts As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_TEXTS)
        LabelHeadline.Text = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_HEADLINE_INDEX).Value)
        LabelExtendedRange.Text = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_EXTENDED_RANGE_INDEX).Value)
        LabelUnlockCode.Text = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_PASSWORD_ENTRY_INDEX).Value)
        ButtonPerformUnlock.Text = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_PERFORM_UNLOCK_INDEX).Value)

        m_DeviceResetQuestionText = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_DEVICE_RESET_USER_QUESTION_INDEX).Value)
    End Sub

    Private Sub UpdateStatusCombobox()
        Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

        'update combobox 

        Dim l_parameter As IKS.DTM.PrivateFunctions.IFunctionArgument
        l_parameter = FunctionArguments(l_index_start_mark_communication + PARAMETER_EXTENDED_RANGE_UNLOCK_STATUS_INDEX)

        ' Only 0 and 1 change the selection; any other status leaves the combo showing whatever it
        ' showed before.
        Select Case (l_parameter.IntValue)


            Case 0
                ComboBoxCurrentExtendedRange.SelectedIndex = 0
            Case 1
                ComboBoxCurrentExtendedRange.SelectedIndex = 1
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' The state guard makes a call in any other state do nothing, so the caller must set
    ''' InitialReadingExtendedRange first.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        If m_MyState = MyState.InitialReadingExtendedRange Then
            Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)
            ' l_params(3) gives four elements, 0 to 3: status, tank range maximum, still well
            ' maximum and their unit.
            Dim l_params(3) As IKS.DTM.PrivateFunctions.IFunctionArgument 'Parameter array for reading

            l_params(0) = FunctionArguments(l_index_start_mark_communication + PARAMETER_EXTENDED_RANGE_UNLOCK_STATUS_INDEX) 'Status extended range 
            l_params(1) = FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_INDEX) 'Max Tank Range
            l_params(2) = FunctionArguments(l_index_start_mark_communication + PARAMETER_STILL_WELL_HEIGHT_MAX_INDEX) 'Max Stillwell range
            l_params(3) = FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_UNIT_INDEX) 'Tank Measurement range unit

            ReadFromDevice(l_params)

        End If
    End Sub

    Private Sub UnlockExtendedRange()
        If m_MyState = MyState.UnlockingExtendedRange Then
            Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            ' write password entry into DTM and send a write
            Dim l_params(0) As IKS.DTM.PrivateFunctions.IFunctionArgument 'Parameter array for writing
            l_params(0) = FunctionArguments(l_index_start_mark_communication + PARAMETER_EXTENDED_RANGE_PASSWORD_INDEX) 'extended range password
            ' The password is taken from the text box at send time and stored in the shared
            ' argument before the write; ButtonPerformUnlockClick has already refused a value of
            ' -1.
            l_params(0).IntValue = TextBoxPassword1.GetIntValue()

            WriteToDevice(l_params)
        End If
    End Sub

    ''' <summary>
    ''' Same four reads as ReadInitialValues, but guarded by ReReadingExtendedRange so the
    ''' completion handler can tell this status check apart from the first read.
    ''' </summary>
    Private Sub ReReadExtendedRange()
        If m_MyState = MyState.ReReadingExtendedRange Then
            Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)


            Dim l_params(3) As IKS.DTM.PrivateFunctions.IFunctionArgument 'Parameter array for reading

            l_params(0) = FunctionArguments(l_index_start_mark_communication + PARAMETER_EXTENDED_RANGE_UNLOCK_STATUS_INDEX) 'Status extended range 
            l_params(1) = FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_INDEX) 'Max Tank Range
            l_params(2) = FunctionArguments(l_index_start_mark_communication + PARAMETER_STILL_WELL_HEIGHT_MAX_INDEX) 'Max Stillwell range
            l_params(3) = FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_UNIT_INDEX) 'Tank Measurement range unit

            ReadFromDevice(l_params)
        End If

    End Sub

    Private Sub DeviceReset()
        If m_MyState = MyState.ResettingDevice Then
            Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            Dim l_params(0) As IKS.DTM.PrivateFunctions.IFunctionArgument 'Parameter array for writing
            ' The reset argument is written with whatever value it already holds; nothing in this
            ' class sets it.
            l_params(0) = FunctionArguments(l_index_start_mark_communication + PARAMETER_DEVICE_RESET_INDEX)
            WriteToDevice(l_params)
        End If

    End Sub


    ''' <summary>
    ''' Converts both maxima in place from the device's range unit (+4) to the general length unit
    ''' (+5); since it reads the same arguments it overwrites, both callers run it right after a
    ''' read that refreshed them.
    ''' </summary>
    Private Sub UpdateTankHeightMaximum()
        Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)
        FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_INDEX).DoubleValue = _
                            UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit( _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_UNIT_INDEX).IntValue, _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_GENERAL_LENGTH_UNIT).IntValue, _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_INDEX).DoubleValue)
        FunctionArguments(l_index_start_mark_communication + PARAMETER_STILL_WELL_HEIGHT_MAX_INDEX).DoubleValue = _
                            UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit( _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_TANK_HEIGHT_RANGE_MAX_UNIT_INDEX).IntValue, _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_GENERAL_LENGTH_UNIT).IntValue, _
                            FunctionArguments(l_index_start_mark_communication + PARAMETER_STILL_WELL_HEIGHT_MAX_INDEX).DoubleValue)
    End Sub

    ''' <summary>
    ''' Raised by the base class when a batch of reads or writes completes; each branch handles the
    ''' step named by m_MyState and either starts the next transaction or returns to Initial.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        If m_MyState = MyState.InitialReadingExtendedRange Then
            UpdateStatusCombobox()
            UpdateTankHeightMaximum()

            RaiseUpdateDataEvent()
            ResetStateMashine(True)
        ElseIf (m_MyState = MyState.UnlockingExtendedRange) Then
            ' The write's outcome is judged from the status read back here, in the next branch,
            ' not from the write itself.
            m_MyState = MyState.ReReadingExtendedRange
            ReReadExtendedRange()

        ElseIf (m_MyState = MyState.ReReadingExtendedRange) Then
            UpdateStatusCombobox()
            UpdateTankHeightMaximum()

            Dim l_index_start_mark_communication As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            ' Offset 1 is the unlock status; 1 means unlocked, and anything else counts as
            ' failure, which returns to Initial without a message.
            If FunctionArguments(l_index_start_mark_communication + 1).IntValue = 1 Then
                'INFORM USER THAT SUCCES AND GIVE HIM THE POSSIBILITY TO DO A DEVICE RESET

                Dim l_index_start_mark_texts As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_TEXTS)
                Dim l_Result As String = Translator.GetEntry(FunctionArguments(l_index_start_mark_texts + TEXT_RESULT_INDEX).Value)

                AppEnvironment.ShowMessage(l_Result, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                ' Raised after the message so external views get the re-read, converted values;
                ' the failure branch does not raise it.
                RaiseUpdateDataEvent()

                ' Yes starts one more write and the button stays disabled until that write
                ' finishes; No re-enables it at once.
                If AppEnvironment.ShowMessage(m_DeviceResetQuestionText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    m_MyState = MyState.ResettingDevice
                    DeviceReset()
                Else
                    'SET MYSTATE INITIAL for next unlock
                    ResetStateMashine(True)
                End If
            Else
                'UNLOCKING NOT SUCCESFULL
                'SET MYSTATE INITIAL for next unlock
                ResetStateMashine(True)
            End If
        ElseIf (m_MyState = MyState.ResettingDevice) Then
            ' This runs when the reset write itself has finished, so the state returns to
            ' Initial and the button is enabled only after the reset completes.
            ResetStateMashine(True)
        End If

    End Sub


    ''' <summary>
    ''' Any failed transaction, in any state, returns to Initial with the button enabled so the user
    ''' can retry; after a failed initial read the combo keeps its earlier selection.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        ResetStateMashine(True)

    End Sub

    Private Sub ButtonPerformUnlockClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPerformUnlock.Click
        ' VB's And evaluates every operand, so GetIntValue is called in both checks; a password
        ' value of -1 makes both tests false and the click does nothing. The two tests differ only
        ' in whether ICommunication is present.
        If m_MyState = MyState.Initial And ICommunication Is Nothing And Not TextBoxPassword1.GetIntValue = -1 Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

        If m_MyState = MyState.Initial And Not ICommunication Is Nothing And Not TextBoxPassword1.GetIntValue = -1 Then
            m_MyState = MyState.UnlockingExtendedRange
            ' Stays disabled until a completion or error event calls ResetStateMashine(True); the
            ' state guard also blocks a second unlock meanwhile.
            ButtonPerformUnlock.Enabled = False
            UnlockExtendedRange()
        End If
    End Sub

    ''' <summary>
    ''' Checks AppEnvironment.Communication rather than ICommunication; losing it disables the
    ''' control and forces NotConnected even mid-sequence, and regaining it from NotConnected starts
    ''' a fresh initial read.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
        Else
            Me.Enabled = True
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingExtendedRange
                ReadInitialValues(FunctionArguments)
            End If
        End If

    End Sub

#End Region

End Class
