Imports IKS.DTM.PrivateFunctions
Imports IKS.DTM.PrivateDataModel
Imports JALDETO.GUI

''' <summary>
''' User control driven by m_MyState. Device access is asynchronous, so each step ends in
''' CommTransactionsFinished, which decides the next step from the current state.
''' </summary>
Public Class CUnlockSIL

    '******************************************************************************
    ' State Machine
    '******************************************************************************
    Private Enum MyState
        NotConnected
        InitialReadingSIL
        Initial
        UnlockingSIL
        ReReadingSIL
    End Enum

    '******************************************************************************
    ' Key for mark areas in the a_args - Text
    '******************************************************************************
    Private Const KEY_START_MARK_TEXTS As String = "START_MARK_TEXTS"
    ''' <summary>
    ''' Text indices are offsets from the position of KEY_START_MARK_TEXTS in the arguments, so the
    ''' argument list must keep this order.
    ''' </summary>
    Private Const TEXT_HEADLINE_INDEX As Integer = 1
    Private Const TEXT_SIL_INDEX As Integer = 2
    Private Const TEXT_PASSWORD_ENTRY_INDEX As Integer = 3
    Private Const TEXT_PERFORM_UNLOCK_INDEX As Integer = 4
    Private Const TEXT_RESULT_INDEX As Integer = 5
    Private Const KEY_END_MARKS_TEXTS As String = "END_MARKS_TEXTS"

    '******************************************************************************
    ' Key for mark areas in the a_args - Options
    '******************************************************************************
    Private Const KEY_START_MARK_OPTIONS As String = "START_MARK_OPTIONS"
    ''' <summary>
    ''' The combo box items follow the argument order between the option marks, and
    ''' UpdateStatusCombobox assumes locked at position 0 and unlocked at position 1.
    ''' </summary>
    Private Const TEXT_LOCKED_INDEX As Integer = 1
    Private Const TEXT_UNLOCKED_INDEX As Integer = 2
    Private Const KEY_END_MARK_OPTIONS As String = "END_MARK_OPTIONS"

    '******************************************************************************
    ' Key for mark areas in the a_args - Communication
    '******************************************************************************
    Private Const KEY_START_MARK_COMMUNICATION As String = "START_MARK_COMMUNICATION"
    ''' <summary>
    ''' Offsets from KEY_START_MARK_COMMUNICATION. The status and the password are separate
    ''' arguments, so writing the code never changes the status value itself.
    ''' </summary>
    Private Const PARAMETER_SIL_UNLOCK_STATUS_INDEX As Integer = 1
    Private Const PARAMETER_SIL_PASSWORD_INDEX As Integer = 2
    Private Const KEY_END_MARK_COMMUNICATION As String = "END_MARK_COMMUNICATION"

#Region "Initialization"

    ' Communication events available
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        'load dictionaries
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        'initially set the language
        SetLanguage(AppEnvironment.Language)

        'initial values of Parameters
        InitializeParameter()

        ' This needs at least one option from SetLanguage, otherwise it throws. It shows locked
        ' until the first status read completes.
        ComboBoxCurrentSIL.SelectedIndex = 0

        'state initialisation
        m_MyState = MyState.InitialReadingSIL

        'check for communication
        If ICommunication Is Nothing Then
            'set to not connected state
            Enabled = False
            ' NotConnected is the only state from which the external update handler starts the
            ' initial read again.
            m_MyState = MyState.NotConnected
            a_env.ShowMessage( _
                Translator.GetEntry("msg_DeviceIsNotConnected"), _
                "", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation, _
                MessageBoxDefaultButton.Button1)
        Else
            Enabled = True
            m_MyState = MyState.InitialReadingSIL
            'read the initial values
            ReadInitialValues(a_args)
        End If


    End Sub

    ''' <summary>
    ''' The button stays disabled until the initial read, or an error, resets the state machine.
    ''' </summary>
    Private Sub InitializeParameter()

        '***************************
        'set background color
        Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        '***************************
        'initial settings of the buttons
        ButtonPerformUnlock.Enabled = False

    End Sub

    ''' <summary>
    ''' Passing False returns to Initial but leaves the button as it is.
    ''' </summary>
    Public Sub ResetStateMashine(ByVal a_EnableButton As Boolean)

        'set to initial state
        m_MyState = MyState.Initial
        'enable button
        If a_EnableButton = True Then
            ButtonPerformUnlock.Enabled = True
        End If

    End Sub


#End Region

#Region "UI Values manipulation"

    ''' <summary>
    ''' This is called from the constructor after MyBase.New, so FunctionArguments must already be
    ''' set by the base class.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        'declaration local variables
        Dim l_cbItem As ComboBoxItem
        Dim l_nIndexOptionsArea As Integer
        Dim l_nEndIndexOptionsArea As Integer
        Dim l_nCount As Integer
        Dim l_nIndexTexstArea As Integer
        Dim l_nIndex As Integer

        '*********************
        'get indices
        l_nIndexOptionsArea = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_OPTIONS)
        l_nEndIndexOptionsArea = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_END_MARK_OPTIONS)

        '*********************
        'set values of the Option areas
        ComboBoxCurrentSIL.Items.Clear()
        l_nCount = 0
        ' When the two option marks are adjacent, the loop adds no items. value holds the
        ' zero-based position.
        For l_nIndex = l_nIndexOptionsArea + 1 To l_nEndIndexOptionsArea - 1
            l_cbItem = New ComboBoxItem
            l_cbItem.arg = FunctionArguments(l_nIndex).Value
            l_cbItem.value = l_nCount
            l_cbItem.text = Translator.GetEntry(FunctionArguments(l_nIndex).Value)
            ComboBoxCurrentSIL.Items.Add(l_cbItem)
            l_nCount = l_nCount + 1
        Next l_nIndex


        '*********************
        'get index start of the Text area
        l_nIndexTexstArea = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_TEXTS)

        '*********************
        'set values of the Text area
        LabelHeadline.Text = Me.Translator.GetEntry(FunctionArguments(l_nIndexTexstArea + TEXT_HEADLINE_INDEX).Value)
        LabelSIL.Text = Me.Translator.GetEntry(FunctionArguments(l_nIndexTexstArea + TEXT_SIL_INDEX).Value)
        LabelUnlockCode.Text = Me.Translator.GetEntry(FunctionArguments(l_nIndexTexstArea + TEXT_PASSWORD_ENTRY_INDEX).Value)
        ButtonPerformUnlock.Text = Me.Translator.GetEntry(FunctionArguments(l_nIndexTexstArea + TEXT_PERFORM_UNLOCK_INDEX).Value)

    End Sub

    Private Sub UpdateStatusCombobox()

        'local variables declaration
        Dim l_iIndex As Integer

        'get index start of the Communication area
        l_iIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

        'set the values
        'in arg type unsigned short is set -> packed value - could be 
        'read directly with the function ReadFromDevice
        Select Case FunctionArguments(l_iIndex + PARAMETER_SIL_UNLOCK_STATUS_INDEX).IntValue
            ' Any status other than 0 or 1 leaves the current selection unchanged.
            Case 0  'locked
                ComboBoxCurrentSIL.SelectedIndex = 0
            Case 1  'unlocked
                ComboBoxCurrentSIL.SelectedIndex = 1
        End Select

    End Sub

#End Region

#Region "Initial reading"

    ''' <summary>
    ''' This reads only in InitialReadingSIL. The combo box is updated once CommTransactionsFinished
    ''' fires.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)

        'declaration of local variables
        Dim l_iIndex As Integer

        If m_MyState = MyState.InitialReadingSIL Then

            'get index start of the Communication area
            l_iIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            'read the initial value
            Dim larg(0) As IFunctionArgument
            larg(0) = FunctionArguments(l_iIndex + PARAMETER_SIL_UNLOCK_STATUS_INDEX)

            ReadFromDevice(larg)

        End If

    End Sub

#End Region

#Region "Prepare Writing"

    Private Sub UnlockSIL()
        ' The click handler sets UnlockingSIL first. Without it, this does nothing and no
        ' transaction finishes.
        If m_MyState = MyState.UnlockingSIL Then

            'declaration local variables
            Dim l_iIndex As Int32

            'get index start of the Communication area
            l_iIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            'set the value(s)
            'in arg type unsigned short is set -> packed value - could be 
            'read directly with the function ReadFromDevice
            Dim larg(0) As IFunctionArgument
            larg(0) = FunctionArguments(l_iIndex + PARAMETER_SIL_PASSWORD_INDEX)
            ' The click handler only gets here when GetIntValue is not -1, so -1 is never written
            ' from here.
            larg(0).IntValue = TextBoxPassword1.GetIntValue()
            WriteToDevice(larg)


        End If
    End Sub

#End Region

#Region "Re-Reading"

    Private Sub ReReadSIL()
        If m_MyState = MyState.ReReadingSIL Then
            Dim l_iIndex As Int32

            'get index start of the Communication area
            l_iIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)

            'read the value
            Dim larg(0) As IFunctionArgument
            larg(0) = FunctionArguments(l_iIndex + PARAMETER_SIL_UNLOCK_STATUS_INDEX)
            ReadFromDevice(larg)
        End If
    End Sub


#End Region

#Region "Communication Events"

    ''' <summary>
    ''' Sequence: InitialReadingSIL -&gt; Initial. UnlockingSIL -&gt; ReReadingSIL -&gt; Initial.
    ''' Completions in other states are ignored.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        If m_MyState = MyState.InitialReadingSIL Then

            '*****************************
            'set the states of the ComboBoxes 
            UpdateStatusCombobox()

            'signal the BaseClass that data has changed
            Me.RaiseUpdateDataEvent()

            'reset State Machine
            Me.ResetStateMashine(True)

        Else
            If m_MyState = MyState.UnlockingSIL Then

                '*****************************
                'after unlocking initiate re-reading actual SIL status
                m_MyState = MyState.ReReadingSIL
                ' The button stays disabled through both the write and the read-back, until the
                ' state returns to Initial.
                ReReadSIL()
            Else

                '*****************************
                'after re-reading actual SIL status
                If m_MyState = MyState.ReReadingSIL Then


                    '*****************************
                    'set the states of the ComboBoxes 
                    UpdateStatusCombobox()

                    Dim l_iIndexCommArea As Integer
                    l_iIndexCommArea = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_COMMUNICATION)
                    '*****************************
                    'if unlocking was successful display message
                    If (FunctionArguments(l_iIndexCommArea + PARAMETER_SIL_UNLOCK_STATUS_INDEX).IntValue = 1) Then

                        Dim l_strMessage As String
                        Dim l_iIndex As Int32
                        'get index of the Texts area
                        l_iIndex = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_START_MARK_TEXTS)
                        l_strMessage = Translator.GetEntry(FunctionArguments(l_iIndex + TEXT_RESULT_INDEX).Value)
                        AppEnvironment.ShowMessage(l_strMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                        Me.RaiseUpdateDataEvent()

                        'reset State Machine
                        Me.ResetStateMashine(True)

                    Else
                        'reset State Machine
                        Me.ResetStateMashine(True)

                    End If

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' An error in any state returns to Initial with the button enabled. After a failed initial
    ''' read, the combo box keeps its default position.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError

        'reset state mashine
        Me.ResetStateMashine(True)

    End Sub

#End Region

#Region "Control Events"


    Private Sub ButtonPerformUnlockClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPerformUnlock.Click

        ' Both checks need Initial and a code other than -1. A click while busy, or with code -1,
        ' does nothing.
        If (m_MyState = MyState.Initial And ICommunication Is Nothing And TextBoxPassword1.GetIntValue <> -1) Then
            'check for communication
            'show message
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If

        'state initialisation
        If (m_MyState = MyState.Initial And ICommunication IsNot Nothing And TextBoxPassword1.GetIntValue <> -1) Then
            ' The state must change before UnlockSIL, which writes only in UnlockingSIL.
            m_MyState = MyState.UnlockingSIL
            'set state for button
            ButtonPerformUnlock.Enabled = False
            'write Unlock SIL parameter into the device
            UnlockSIL()
        End If

    End Sub

#End Region


#Region "Handle External ComboBox"

    ''' <summary>
    ''' Only NotConnected restarts the initial read. A reconnect during a read or write does not
    ''' interrupt it.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished


        'check for communication
        If AppEnvironment.Communication Is Nothing Then
            'set to not connected state
            Enabled = False
            m_MyState = MyState.NotConnected
        Else
            Enabled = True
            'initialize state mashine if not busy with reading or writing
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingSIL
                'read the initial values
                ReadInitialValues(FunctionArguments)
            End If
        End If

    End Sub

#End Region

#Region "Definitions Variables"

    'declaration of the state mashine variables
    Private m_MyState As MyState

#End Region

End Class
