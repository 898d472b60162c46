' A user control that reads a device's current user level and lets the user send old, new and
' confirmation password values to it. The argument-based constructor maps fixed positions of the
' function argument array into two structures, localizes the labels and fills the level combo box.
' If a communication object exists, it then starts a read of the level. The shared completion
' handlers use m_MyState to tell whether a finished transaction was that initial read or a
' password write. When communication appears later, the control restarts the read from
' NotConnected.
Imports JALDETO.GUI
Imports JALDETO.GUI.Templates.ComboBoxHandling
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha1EB40

<System.CLSCompliant(false)> _
Public Class UserLevelChangePassword
    Inherits CJaldetoAuxPrivateGUIComm

#Region "Constants"
    'WE need this to position the textboxfields right
    Private Const PARAMETER_INPUT_PISITION_X As Integer = 227
#End Region

#Region "Private members"
    ''' <summary>
    ''' References into the base FunctionArguments array, assigned by index in InitializeParameter;
    ''' the label and message fields hold translation keys in Value, while the current level and the
    ''' three password fields carry the values read from or written to the device.
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelCurrentUserLevel As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelOldPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelNewPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelConformationPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_ButtonText As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_CurrentUserLevel As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_OldPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_NewPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_ConfirmationPassword As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_PasswordChangeWithSuccess As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_Help_Text As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    Private Enum MyState
        ' NotConnected: No transactions are running and no connection is present.
        NotConnected = 0
        ' InitialReadingUserLevel: After connection, read required values.
        InitialReadingUserLevel = 1
        ' Initial: Checked everything is fine, await transactions.
        Initial = 2
        ''' <summary>
        ''' SettingNewPassword: the three password arguments are being written, and a successful
        ''' finish shows the success message.
        ''' </summary>
        SettingNewPassword = 3
    End Enum

    ''' <summary>
    ''' The Value of each of the five arguments is a translation key for one user level, and their
    ''' order gives the combo box values 0 to 4.
    ''' </summary>
    Private Structure UserLevelComboboxTextsArgs
        Public m_User As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_Operator As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_Expert As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_Service As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Public m_Factory As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    ''' <summary>
    ''' Chooses which branch the CommTransactionsFinished and CommTransactionsFinishedWithError
    ''' handlers run.
    ''' </summary>
    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_ComboboxTexts As UserLevelComboboxTextsArgs
    Private m_Tooltip As System.Windows.Forms.ToolTip

#End Region

#Region "Constructor/Destructor"

    ''' <summary>
    ''' Only builds the designer controls; m_Arguments and m_Tooltip stay Nothing, so SetLanguage
    ''' and the device calls need the argument-based constructor.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        Me.InitializeComponent()
        Me.Translator.AddDictionaryFile("DTMFunctions")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' Must run before SetLanguage, which reads the argument fields and the tooltip created
        ' there.
        Me.InitializeParameter()
        Me.SetLanguage(MyBase.AppEnvironment.Language)
        ' SetLanguage has just rebuilt the five items, so index 0 is valid; the device read later
        ' replaces this selection.
        Me.ComboBoxCurrentUserLevel.SelectedIndex = 0
        m_MyState = MyState.InitialReadingUserLevel
        Me.ButtonChangePassword.Enabled = False

        ' Without communication the whole control is disabled and no read starts;
        ' UpdateDataToExternalControlFinished starts it once communication is available.
        If Me.ICommunication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), _
                                "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingUserLevel
            ' The read finishes in one of the two completion handlers, which enable the button.
            Me.ReadInitialValues(a_args)
        End If
    End Sub


    Private Sub InitializeParameter()
        Me.Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION


        ' Positions are fixed: 0 to 1 are labels, 2 to 6 level texts, 7 to 10 labels and button
        ' text, 11 to 14 device values, 15 the success text and 16 the help text, so the array
        ' needs at least 17 entries.
        m_Arguments.m_LabelHeadline = MyBase.FunctionArguments(0)
        m_Arguments.m_LabelCurrentUserLevel = MyBase.FunctionArguments(1)

        m_ComboboxTexts.m_User = MyBase.FunctionArguments(2)
        m_ComboboxTexts.m_Operator = MyBase.FunctionArguments(3)
        m_ComboboxTexts.m_Expert = MyBase.FunctionArguments(4)
        m_ComboboxTexts.m_Service = MyBase.FunctionArguments(5)
        m_ComboboxTexts.m_Factory = MyBase.FunctionArguments(6)

        m_Arguments.m_LabelOldPassword = MyBase.FunctionArguments(7)
        m_Arguments.m_LabelNewPassword = MyBase.FunctionArguments(8)
        m_Arguments.m_LabelConformationPassword = MyBase.FunctionArguments(9)
        m_Arguments.m_ButtonText = MyBase.FunctionArguments(10)
        m_Arguments.m_CurrentUserLevel = MyBase.FunctionArguments(11)
        m_Arguments.m_OldPassword = MyBase.FunctionArguments(12)
        m_Arguments.m_NewPassword = MyBase.FunctionArguments(13)
        m_Arguments.m_ConfirmationPassword = MyBase.FunctionArguments(14)
        m_Arguments.m_PasswordChangeWithSuccess = MyBase.FunctionArguments(15)
        m_Arguments.m_Help_Text = MyBase.FunctionArguments(16)


        ' Only the X position is changed to line the input column up; Y keeps the designer value.
        Me.ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, Me.ComboBoxCurrentUserLevel.Location.Y)
        Me.ButtonChangePassword.Location = New System.Drawing.Point(PARAMETER_INPUT_PISITION_X, Me.ButtonChangePassword.Location.Y)

        'Make it look like a password field
        Me.TextBoxOldPassword1.PasswordChar = "*"c
        Me.TextBoxNewPassword1.PasswordChar = "*"c
        Me.TextBoxConfirmationPassword1.PasswordChar = "*"c


        ' Created once here; SetLanguage clears and refills it on each call.
        m_Tooltip = New System.Windows.Forms.ToolTip()
    End Sub

#End Region

#Region "IFunctionControl Interface"

    ' SetLanguage triggers the localization
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' Each label shows the translation of the key held in its argument's Value.
        Me.LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        Me.LabelCurrentUserLevel.Text = Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)
        Me.LabelOldPassword.Text = Translator.GetEntry(m_Arguments.m_LabelOldPassword.Value)
        Me.LabelNewPassword.Text = Translator.GetEntry(m_Arguments.m_LabelNewPassword.Value)
        Me.LabelPasswordConfirmation.Text = Translator.GetEntry(m_Arguments.m_LabelConformationPassword.Value)
        Me.ButtonChangePassword.Text = Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        'The function get's no initialvalues, because everything of the combobox comes from the DD-FILE
        'so we here fill each item manualy to the combobox
        Me.ComboBoxCurrentUserLevel.Items.Clear()

        ' Each item's value equals its index in Items, so the device's integer level can be used
        ' as SelectedIndex directly; for example, a read value of 3 selects the Service text.
        Dim item As ComboBoxItem

        item = New ComboBoxItem()
        item.arg = m_ComboboxTexts.m_User
        item.value = 0
        item.text = Translator.GetEntry(m_ComboboxTexts.m_User.Value)

        Dim item2 As ComboBoxItem

        item2 = New ComboBoxItem()
        item2.arg = m_ComboboxTexts.m_Operator
        item2.value = 1
        item2.text = Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)

        Dim item3 As ComboBoxItem

        item3 = New ComboBoxItem()
        item3.arg = m_ComboboxTexts.m_Expert
        item3.value = 2
        item3.text = Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)

        Dim item4 As ComboBoxItem

        item4 = New ComboBoxItem()
        item4.arg = m_ComboboxTexts.m_Service
        item4.value = 3
        item4.text = Translator.GetEntry(m_ComboboxTexts.m_Service.Value)

        Dim item5 As ComboBoxItem

        item5 = New ComboBoxItem()
        item5.arg = m_ComboboxTexts.m_Factory
        item5.value = 4
        item5.text = Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)

        Me.ComboBoxCurrentUserLevel.Items.Add(item)
        Me.ComboBoxCurrentUserLevel.Items.Add(item2)
        Me.ComboBoxCurrentUserLevel.Items.Add(item3)
        Me.ComboBoxCurrentUserLevel.Items.Add(item4)
        Me.ComboBoxCurrentUserLevel.Items.Add(item5)

        ' RemoveAll keeps repeated language changes from stacking old texts; AutoPopDelay is in
        ' milliseconds, so the tip stays 15 seconds.
        m_Tooltip.RemoveAll()
        m_Tooltip.AutoPopDelay = 15000

        ' The same help text is attached to the three password labels and their three text boxes.
        m_Tooltip.SetToolTip(Me.LabelOldPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.LabelNewPassword, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.LabelPasswordConfirmation, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))

        m_Tooltip.SetToolTip(Me.TextBoxOldPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.TextBoxNewPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(Me.TextBoxConfirmationPassword1, Me.Translator.GetEntry(m_Arguments.m_Help_Text.Value))
    End Sub

#End Region

#Region "Read functions"

    ''' <summary>
    ''' Enables the button whatever the previous transaction's outcome was.
    ''' </summary>
    Private Sub SetStateToInitial()
        Me.m_MyState = MyState.Initial
        Me.ButtonChangePassword.Enabled = True
    End Sub

    Private Sub ReadInitialValues(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)
        ' A one-element array so only the current user level (position 11) is read.
        Dim args(0) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        args(0) = a_args(11)

        MyBase.ReadFromDevice(args)
    End Sub

    Private Sub ButtonChangePassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChangePassword.Click

        ' Both conditions are evaluated; in any state other than Initial a click does nothing.
        If (m_MyState = MyState.Initial And Me.ICommunication Is Nothing) Then
            MyBase.AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        If (m_MyState = MyState.Initial And Not Me.ICommunication Is Nothing) Then
            ' The button is disabled and the state is switched before writing, so a second click
            ' cannot start another write and the completion handler recognizes the write.
            Me.ButtonChangePassword.Enabled = False
            Me.m_MyState = MyState.SettingNewPassword

            ' The text boxes' contents are sent as integers through IntValue.
            m_Arguments.m_OldPassword.IntValue = TextBoxOldPassword1.GetIntValue()
            m_Arguments.m_NewPassword.IntValue = TextBoxNewPassword1.GetIntValue()
            m_Arguments.m_ConfirmationPassword.IntValue = TextBoxConfirmationPassword1.GetIntValue()

            ' Three elements, written in the order old, new, confirmation.
            Dim args(2) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.m_OldPassword
            args(1) = m_Arguments.m_NewPassword
            args(2) = m_Arguments.m_ConfirmationPassword
            Me.WriteToDevice(args)
        End If
    End Sub

    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If (m_MyState = MyState.InitialReadingUserLevel) Then
            ' The device value is used as an index, so it must lie in 0 to 4 or the combo box
            ' rejects it.
            Me.ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue
            Me.SetStateToInitial()
            Me.ButtonChangePassword.Enabled = True
        ElseIf (m_MyState = MyState.SettingNewPassword) Then
            Dim textpasswordchangewithsuccess As String
            ' Reached only when the write finished without error; a failed write goes to the error
            ' handler instead.
            textpasswordchangewithsuccess = Translator.GetEntry(m_Arguments.m_PasswordChangeWithSuccess.Value)
            MyBase.AppEnvironment.ShowMessage(textpasswordchangewithsuccess, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Me.SetStateToInitial()
        End If
    End Sub

    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError

        ' Only a failed initial read shows the connection message; a failed password write shows
        ' nothing and just returns to Initial.
        If (m_MyState = MyState.InitialReadingUserLevel) Then
            Dim a_message As String
            Dim a_header As String
            a_message = Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            a_header = Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            MyBase.AppEnvironment.ShowMessage(a_message, a_header, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        End If
        ' Runs for every state, so the button is enabled again after any failed transaction.
        Me.SetStateToInitial()

    End Sub

    Private Sub UserLevelChangePassword_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Checks the environment's Communication rather than ICommunication, which the constructor
        ' and click handler use.
        If (MyBase.AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
            Me.m_MyState = MyState.NotConnected
        Else
            Me.Enabled = True
            ' A new read starts only from NotConnected, so a read or write already running is not
            ' restarted.
            If (Me.m_MyState = MyState.NotConnected) Then
                Me.m_MyState = MyState.InitialReadingUserLevel
                Me.ReadInitialValues(MyBase.FunctionArguments)
            End If
        End If
    End Sub

#End Region
End Class
