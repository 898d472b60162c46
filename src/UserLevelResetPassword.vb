' A user control that shows the device's current user level and lets the user write a numeric
' password value to the device. The constructor maps the fourteen function arguments by position,
' translates the texts and, if communication is available, reads the user level argument. The
' shared field m_MyState records which transaction is pending, so the completion and error event
' handlers know whether a level read or a password write just finished. A click starts a write
' only in the Initial state. After the external data update finishes, the control starts the
' initial read again if it was previously not connected.
Option Strict Off
Option Explicit On


Imports IKS.DTM.PrivateFunctions


''' <summary>
''' Class serving level and password in GUI
''' </summary>
<System.CLSCompliant(False)> _
Public Class UserLevelResetPassword : Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' The shared X coordinate places the combo box and the reset button in one column.
    ''' </summary>
    Const PARAMETER_INPUT_PISITION_X As Integer = 227
    ''' <summary>
    ''' The vertical shift in pixels applied when the level row is hidden. For example, a label at Y
    ''' 100 moves up to Y 60.
    ''' </summary>
    Const LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y As Integer = 40

    ' State
    Private Enum MyState As Integer
        ''' <summary>
        ''' There is no communication, so the control is disabled and nothing is read until
        ''' UpdateDataToExternalControlFinished finds a connection.
        ''' </summary>
        NotConnected
        ''' <summary>
        ''' The level read is pending, and its successful completion selects the matching combo
        ''' entry.
        ''' </summary>
        InitialReadingUserLevel
        ''' <summary>
        ''' The control is idle and the reset button is enabled, so a click may start a write.
        ''' </summary>
        Initial
        ''' <summary>
        ''' The password write is pending, and its successful completion shows the success message.
        ''' </summary>
        ResettingPassword
    End Enum
    ''' <summary>
    ''' The event handlers read this state to tell which transaction a finished or failed event
    ''' belongs to.
    ''' </summary>
    Private m_MyState As MyState

    'data structure for arguments
    Private Structure ArgData
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelCurrentUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelResetPassword As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ButtonText As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' This is read from the device, and its IntValue is used directly as the combo box index.
        ''' </summary>
        Public m_CurrentUserLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' This receives the integer from the password text box before it is written to the device.
        ''' </summary>
        Public m_ResetPassword As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_TextPasswordResetWithSuccess As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' An IntValue of 0 hides the level label and combo box and moves the rows below them up.
        ''' </summary>
        Public m_FlagShowAccessLevel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Help_Text As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure
    Private m_Arguments As ArgData

    'data structure for additional arguments- combobox texts
    Private Structure UserLevelComboboxTextsArgs
        Public m_User As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Operator As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Expert As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Service As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_Factory As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure
    ''' <summary>
    ''' The Value of each argument is a dictionary key for the text of one user level item.
    ''' </summary>
    Private m_ComboboxTexts As UserLevelComboboxTextsArgs
   
    Private m_Tooltip As ToolTip

    ''' <summary>
    ''' Basic constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Extended constructor
    ''' </summary>
    ''' <param name="a_args">List of function arguments</param>
    ''' <param name="a_env">Application environment</param>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Translator.AddDictionaryFile("DTMFunctions")
        ' The dictionaries must be added before SetLanguage looks up any entries.
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' internalization
        Me.InitializeParameter()
        ' This must follow InitializeParameter, because SetLanguage reads m_Arguments and calls
        ' RemoveAll on m_Tooltip, and both are set there.
        Me.SetLanguage(Me.AppEnvironment.Language)

        ' Operational state machine
        m_MyState = MyState.InitialReadingUserLevel

        ' The button stays disabled until the initial read succeeds or fails, and either handler
        ' re-enables it.
        Me.ButtonResetPassword.Enabled = False

        ' Without communication the whole control is disabled, a warning is shown, and no read is
        ' issued.
        If Me.ICommunication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingUserLevel
            ' The result arrives through the CommTransactionsFinished or
            ' CommTransactionsFinishedWithError handler.
            ReadInitialValues(a_args)
        End If
    End Sub

    Private Sub InitializeParameter()

        Me.Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        ' The argument order is fixed: 0 is the headline, 1 the level label, 2 to 6 the combo
        ' texts, 7 the reset label, 8 the button text, 9 the success text, 10 the level value, 11
        ' the password value, 12 the show flag and 13 the help text. The caller must supply at
        ' least fourteen arguments.
        m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        m_Arguments.m_LabelCurrentUserLevel = Me.FunctionArguments(1)
        m_ComboboxTexts.m_User = Me.FunctionArguments(2)
        m_ComboboxTexts.m_Operator = Me.FunctionArguments(3)
        m_ComboboxTexts.m_Expert = Me.FunctionArguments(4)
        m_ComboboxTexts.m_Service = Me.FunctionArguments(5)
        m_ComboboxTexts.m_Factory = Me.FunctionArguments(6)
        m_Arguments.m_LabelResetPassword = Me.FunctionArguments(7)
        m_Arguments.m_ButtonText = Me.FunctionArguments(8)
        m_Arguments.m_TextPasswordResetWithSuccess = Me.FunctionArguments(9)
        m_Arguments.m_CurrentUserLevel = Me.FunctionArguments(10)
        m_Arguments.m_ResetPassword = Me.FunctionArguments(11)
        m_Arguments.m_FlagShowAccessLevel = Me.FunctionArguments(12)
        m_Arguments.m_Help_Text = Me.FunctionArguments(13)

        Me.ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, ComboBoxCurrentUserLevel.Location.Y)
        Me.ButtonResetPassword.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, ButtonResetPassword.Location.Y)

        ' The typed password is masked on screen.
        Me.TextBoxResetPassword1.PasswordChar = "*"

        If m_Arguments.m_FlagShowAccessLevel.IntValue = 0 Then
            Me.LabelCurrentUserLevel.Visible = False
            Me.ComboBoxCurrentUserLevel.Visible = False
            Me.LabelResetPassword.Location = New System.Drawing.Point(Me.LabelResetPassword.Location.X, Me.LabelResetPassword.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
            Me.TextBoxResetPassword1.Location = New System.Drawing.Point(Me.TextBoxResetPassword1.Location.X, Me.TextBoxResetPassword1.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
            ' The button's X was already set to the column position above, so only its Y changes
            ' here.
            Me.ButtonResetPassword.Location = New System.Drawing.Point(Me.ButtonResetPassword.Location.X, Me.ButtonResetPassword.Location.Y - LABEL_DRIFT_WHEN_NO_ACCESS_LEVEL_IS_VISIBLE_Y)
        End If

        'create tooltip
        Me.m_Tooltip = New ToolTip

    End Sub

    ''' <summary>
    ''' Overwrites the SetLanguage method of the CJaldetoAuxPrivateGUI class.
    ''' </summary>
    ''' <param name="a_strLanguage">Information about the current language.</param>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        ' Each argument's Value is a dictionary key, not display text.
        Me.LabelHeadline.Text = Me.Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        Me.LabelCurrentUserLevel.Text = Me.Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)
        Me.LabelResetPassword.Text = Me.Translator.GetEntry(m_Arguments.m_LabelResetPassword.Value)
        Me.ButtonResetPassword.Text = Me.Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        ' Clearing the items resets the selection, so the index is saved and restored after the
        ' items are rebuilt. On the first call it is -1, and no entry is selected.
        Dim l_iSelectedIndex As Integer = Me.ComboBoxCurrentUserLevel.SelectedIndex
        Me.ComboBoxCurrentUserLevel.Items.Clear()

        Dim l_User As New ComboBoxItem
        l_User.arg = m_ComboboxTexts.m_User
        ' Each item's value equals its position in the list, from 0 to 4, which lets the device's
        ' level be used directly as SelectedIndex.
        l_User.value = 0
        l_User.text = Me.Translator.GetEntry(m_ComboboxTexts.m_User.Value)

        Dim l_Operator As New ComboBoxItem
        l_Operator.arg = m_ComboboxTexts.m_Operator
        l_Operator.value = 1
        l_Operator.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)

        Dim l_Expert As New ComboBoxItem
        l_Expert.arg = m_ComboboxTexts.m_Expert
        l_Expert.value = 2
        l_Expert.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)

        Dim l_Service As New ComboBoxItem
        l_Service.arg = m_ComboboxTexts.m_Service
        l_Service.value = 3
        l_Service.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Service.Value)

        Dim l_Factory As New ComboBoxItem
        l_Factory.arg = m_ComboboxTexts.m_Factory
        l_Factory.value = 4
        l_Factory.text = Me.Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)


        Me.ComboBoxCurrentUserLevel.Items.Add(l_User)
        Me.ComboBoxCurrentUserLevel.Items.Add(l_Operator)
        Me.ComboBoxCurrentUserLevel.Items.Add(l_Expert)
        Me.ComboBoxCurrentUserLevel.Items.Add(l_Service)
        Me.ComboBoxCurrentUserLevel.Items.Add(l_Factory)
        Me.ComboBoxCurrentUserLevel.SelectedIndex = l_iSelectedIndex

        ' Previous tooltips are cleared before the translated help text is assigned again.
        ' AutoPopDelay 15000 keeps each tooltip visible for 15 seconds.
        m_Tooltip.RemoveAll()
        m_Tooltip.AutoPopDelay = 15000
        ' The same help text is attached to both the level row and the password row.
        m_Tooltip.SetToolTip(Me.LabelCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.ComboBoxCurrentUserLevel, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.LabelResetPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.TextBoxResetPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub

    ''' <summary>
    ''' This returns the control to idle and re-enables the button after any transaction ends.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonResetPassword.Enabled = True
    End Sub

    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        ' Only argument 10, the current user level, is requested from the device.
        ReadFromDevice(New IFunctionArgument() {a_args(10)})
    End Sub


    ''' <summary>
    ''' Click event handler of the ButtonResetPassword.
    ''' </summary>
    ''' <param name="sender">Control which raised the event.</param>
    ''' <param name="e">Arguments about the event.</param>
    Private Sub ButtonChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonResetPassword.Click
        ' The state check, together with disabling the button, ignores clicks while a read or
        ' write is pending.
        If m_MyState = MyState.Initial Then
            ButtonResetPassword.Enabled = False
            m_MyState = MyState.ResettingPassword

            ' The text box's integer value is stored in argument 11, which is then the only
            ' argument written.
            m_Arguments.m_ResetPassword.IntValue = TextBoxResetPassword1.GetIntValue

            WriteToDevice(New IFunctionArgument() {m_Arguments.m_ResetPassword})
        End If
    End Sub

    ''' <summary>
    ''' Sets the state depending from the result of the communication, and prepares further communication steps.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_MyState = MyState.InitialReadingUserLevel Then
            ' The device level is expected to be 0 to 4, matching the order of the combo items,
            ' because it becomes the selected index directly.
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            SetStateToInitial()

            ButtonResetPassword.Enabled = True
        ElseIf m_MyState = MyState.ResettingPassword Then
            Dim l_strText As String

            l_strText = Me.Translator.GetEntry(m_Arguments.m_TextPasswordResetWithSuccess.Value)
            Me.AppEnvironment.ShowMessage(l_strText, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            SetStateToInitial()
        End If
    End Sub


    ''' <summary>
    ''' Reacts on the errors in the communication process.
    ''' </summary>
    ''' <param name="a_args">Communication item event arguments</param>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        ' Only a failed initial read shows the connection message. A failed write returns to idle
        ' without a message.
        If m_MyState = MyState.InitialReadingUserLevel Then
            Dim l_Text As String
            Dim l_Caption As String

            l_Text = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            l_Caption = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")

            Me.AppEnvironment.ShowMessage(l_Text, l_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        ' Even after a failed read the state becomes Initial, which enables the button, so a write
        ' can still be attempted.
        SetStateToInitial()
    End Sub

    Private Sub UserLevelResetPassword_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Communication is checked again here, so a connection lost or gained after construction
        ' disables or re-enables the control.
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
        Else
            Me.Enabled = True

            ' A new read starts only on the transition out of NotConnected. In any other state the
            ' current level is not read again.
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingUserLevel
                ReadInitialValues(Me.FunctionArguments)
            End If
        End If
    End Sub


End Class
