' Hosts a control that reads a device's current user level, lets the operator choose a new level
' and enter a password, writes both to the device, and reads the level back to confirm the change.
' Each step is started by a read or write call and finished in a communication event handler, and
' m_MyState decides which handler branch runs next. After the read-back it raises a data-model
' update, then offers a complete device read. Any communication error returns the control to the
' Initial state, where the button is enabled again.
Option Strict On

Imports IKS.DTM.DATALINK
Imports IKS.DTM.COMMUNICATION
Imports IKS.DTM.PrivateFunctions

Imports JALDETO.GUI
Imports TurboDataPackage
Imports System.threading

''' <summary>
''' Holds no communication logic of its own beyond building argument arrays; the base class carries
''' out reads and writes and reports back through the CommTransactionsFinished, error and
''' update-data events handled below.
''' </summary>
<System.CLSCompliant(False)> _
Public Class UserLevelLoginFunction
    Inherits CJaldetoAuxPrivateGUIComm

#Region "Private Member"
    ''' <summary>
    ''' Current step of the read/write/read-back sequence. The click handler acts only in Initial,
    ''' and the event handlers branch on this value.
    ''' </summary>
    Private m_MyState As MyState
    ''' <summary>
    ''' Arguments picked by position out of FunctionArguments in InitializeParameter; they include
    ''' label texts and the three values exchanged with the device.
    ''' </summary>
    Private m_Arguments As ArgData
    ''' <summary>
    ''' Translation keys for the five level names shown in both combo boxes.
    ''' </summary>
    Private m_ComboboxTexts As UserLevelComboboxTextsArgs
    ''' <summary>
    ''' Level read before the write, compared with the read-back level to decide whether the
    ''' level-changed message is shown.
    ''' </summary>
    Private m_UserLevelBefore As Integer
    ''' <summary>
    ''' Translated question shown before a complete device read, cached in SetLanguage so it follows
    ''' the current language.
    ''' </summary>
    Private m_requestFullDownloadText As String
    Private m_Tooltip As ToolTip
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Parameterless constructor for the designer; it skips InitializeParameter, so m_Arguments and
    ''' m_Tooltip stay unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Alle Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen.

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, _
                    ByVal a_env As IAppEnvironment)

        ' The order below matters: the dictionaries must be loaded and m_Arguments and m_Tooltip
        ' filled by InitializeParameter before SetLanguage reads them.
        MyBase.New(a_args, a_env)

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Alle Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        InitializeParameter()

        SetLanguage(AppEnvironment.Language)

        ' SetLanguage has just filled both lists and restored the prior index, which is -1 on a
        ' new control, so index 0 is chosen here explicitly.
        ComboBoxCurrentUserLevel.SelectedIndex = 0

        ComboBoxNewUserLevel.SelectedIndex = 0

        ' Without a communication object, the control is disabled and waits in NotConnected until
        ' UpdateDataToExternalControlFinished sees a connection.
        If ICommunication Is Nothing Then
            Me.Enabled = False

            m_MyState = MyState.NotConnected

            'Gerät ist nicht angeschlossen
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), _
                               "", _
                               Windows.Forms.MessageBoxButtons.OK, _
                               Windows.Forms.MessageBoxIcon.Exclamation, _
                               Windows.Forms.MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True

            m_MyState = MyState.InitialReadingUserLevel

            ' Starts the first read; its result arrives in UserControl_CommTransactionsFinished
            ' under the InitialReadingUserLevel branch.
            ReadInitialValues(a_args)

        End If

    End Sub

#End Region

#Region "Private Functions/Methods"

    ''' <summary>
    ''' Expects at least 14 function arguments in a fixed order: positions 0-4 are label and button
    ''' texts, 5-9 are the level names from User to Factory, 10-12 are device values and 13 is the
    ''' help text.
    ''' </summary>
    Private Sub InitializeParameter()

        'set back color in controls to SG color
        Me.Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        LabelUserLevelChangeResult.Visible = False

        TextBoxPassword1.PasswordChar = "*"c

        m_Arguments.m_LabelHeadline = FunctionArguments(0)

        m_Arguments.m_LabelCurrentUserLevel = FunctionArguments(1)

        m_Arguments.m_LabelNewUserLevel = FunctionArguments(2)

        m_Arguments.m_LabelPassword = FunctionArguments(3)

        m_Arguments.m_ButtonText = FunctionArguments(4)

        m_ComboboxTexts.m_User = FunctionArguments(5)

        m_ComboboxTexts.m_Operator = FunctionArguments(6)

        m_ComboboxTexts.m_Expert = FunctionArguments(7)

        m_ComboboxTexts.m_Service = FunctionArguments(8)

        m_ComboboxTexts.m_Factory = FunctionArguments(9)

        ' Positions 10, 11 and 12 are the values actually read from or written to the device.
        m_Arguments.m_CurrentUserLevel = FunctionArguments(10)

        m_Arguments.m_NewUserLevel = FunctionArguments(11)

        m_Arguments.m_Password = FunctionArguments(12)

        m_Arguments.m_Help_Text = FunctionArguments(13)

        ' Stays disabled until the initial read completes or an error resets the state.
        ButtonSetNewUserLevel.Enabled = False

        m_Tooltip = New ToolTip()

    End Sub

#End Region

#Region "Public Functions/Methods"

    ''' <summary>
    ''' Rebuilds both level lists in the new language, because list items keep their translated text
    ''' from when they were built.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)

        LabelCurrentUserLevel.Text = Translator.GetEntry(m_Arguments.m_LabelCurrentUserLevel.Value)

        LabelNewUserLevel.Text = Translator.GetEntry(m_Arguments.m_LabelNewUserLevel.Value)

        LabelPassword.Text = Translator.GetEntry(m_Arguments.m_LabelPassword.Value)

        ButtonSetNewUserLevel.Text = Translator.GetEntry(m_Arguments.m_ButtonText.Value)

        ' Clearing the lists resets the selection, so both indices are saved first and restored
        ' after the items are added again.
        Dim l_CurrentIndex As Integer = ComboBoxCurrentUserLevel.SelectedIndex
        Dim l_NewIndex As Integer = ComboBoxNewUserLevel.SelectedIndex
        ComboBoxCurrentUserLevel.Items.Clear()
        ComboBoxNewUserLevel.Items.Clear()

        ' Each item's value equals its position in the list (User 0 up to Factory 4). The handlers
        ' depend on this when they put a device level straight into SelectedIndex.
        Dim l_UserComboboxItems As New ComboboxItem

        l_UserComboboxItems.arg = m_ComboboxTexts.m_User
        l_UserComboboxItems.value = 0
        l_UserComboboxItems.text = Translator.GetEntry(m_ComboboxTexts.m_User.Value)

        Dim l_OperatorComboboxItems As New ComboboxItem

        l_OperatorComboboxItems.arg = m_ComboboxTexts.m_Operator
        l_OperatorComboboxItems.value = 1
        l_OperatorComboboxItems.text = Translator.GetEntry(m_ComboboxTexts.m_Operator.Value)

        Dim l_ExpertComboboxItems As New ComboboxItem

        l_ExpertComboboxItems.arg = m_ComboboxTexts.m_Expert
        l_ExpertComboboxItems.value = 2
        l_ExpertComboboxItems.text = Translator.GetEntry(m_ComboboxTexts.m_Expert.Value)

        Dim l_ServiceComboboxItems As New ComboboxItem

        l_ServiceComboboxItems.arg = m_ComboboxTexts.m_Service
        l_ServiceComboboxItems.value = 3
        l_ServiceComboboxItems.text = Translator.GetEntry(m_ComboboxTexts.m_Service.Value)

        Dim l_FactoryComboboxItems As New ComboboxItem

        l_FactoryComboboxItems.arg = m_ComboboxTexts.m_Factory
        l_FactoryComboboxItems.value = 4
        l_FactoryComboboxItems.text = Translator.GetEntry(m_ComboboxTexts.m_Factory.Value)


        ComboBoxCurrentUserLevel.Items.Add(l_UserComboboxItems)
        ComboBoxCurrentUserLevel.Items.Add(l_OperatorComboboxItems)
        ComboBoxCurrentUserLevel.Items.Add(l_ExpertComboboxItems)
        ComboBoxCurrentUserLevel.Items.Add(l_ServiceComboboxItems)
        ComboBoxCurrentUserLevel.Items.Add(l_FactoryComboboxItems)

        ' The same five item objects are added to both combo boxes.
        ComboBoxNewUserLevel.Items.Add(l_UserComboboxItems)
        ComboBoxNewUserLevel.Items.Add(l_OperatorComboboxItems)
        ComboBoxNewUserLevel.Items.Add(l_ExpertComboboxItems)
        ComboBoxNewUserLevel.Items.Add(l_ServiceComboboxItems)
        ComboBoxNewUserLevel.Items.Add(l_FactoryComboboxItems)

        ComboBoxCurrentUserLevel.SelectedIndex = l_CurrentIndex
        ComboBoxNewUserLevel.SelectedIndex = l_NewIndex

        m_requestFullDownloadText = Translator.GetEntry("TXT_USER_QUESTION_FULL_DOWNLOAD")

        'add help entry to control tooltips
        m_Tooltip.RemoveAll()
        ' Tooltips stay visible for 15000 ms, that is 15 seconds, so the longer help text can be
        ' read.
        m_Tooltip.AutoPopDelay = 15000
        m_Tooltip.SetToolTip(LabelCurrentUserLevel, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxCurrentUserLevel, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelNewUserLevel, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxNewUserLevel, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(LabelPassword, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(TextBoxPassword1, Translator.GetEntry(m_Arguments.m_Help_Text.Value))

    End Sub

    ''' <summary>
    ''' Returns to the idle state in which the button click is accepted; it is used after errors and
    ''' at the end of each sequence.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonSetNewUserLevel.Enabled = True
    End Sub
#End Region

#Region "Comm"

    ''' <summary>
    ''' Reads only the current-level argument at position 10. The result is taken from
    ''' m_Arguments.m_CurrentUserLevel, which InitializeParameter took from position 10 of
    ''' FunctionArguments.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IFunctionArgument)

        Dim l_args(0) As IFunctionArgument

        l_args(0) = a_args(10)


        ReadFromDevice(l_args)

    End Sub

    ''' <summary>
    ''' Sets the state before the write so the completion event is routed to the read-back step.
    ''' </summary>
    Private Sub SetNewUserLevel()
        Try

            m_MyState = MyState.SettingNewUserLevelSelection

            ' SelectedItem holds a ComboboxItem, so its value (0 to 4) is the level number sent to
            ' the device.
            m_Arguments.m_NewUserLevel.IntValue = CType(ComboBoxNewUserLevel.SelectedItem, ComboboxItem).value
            m_Arguments.m_Password.IntValue = TextBoxPassword1.GetIntValue()


            Dim l_args(1) As IFunctionArgument

            l_args(0) = m_Arguments.m_NewUserLevel
            l_args(1) = m_Arguments.m_Password

            ' New level and password go out in one write, in this order.
            WriteToDevice(l_args)

        Catch ex As Exception
            ' If anything fails before the write, such as no selection, the state resets so the
            ' button is usable again.
            SetStateToInitial()
        End Try

    End Sub

#End Region

#Region "Form Control Events"

    'needed for manual communication
    Private Sub ButtonSetNewUserLevelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSetNewUserLevel.Click

        ' The two checks are exclusive on ICommunication. A password value of -1 blocks both, so
        ' nothing happens.
        If m_MyState = MyState.Initial And ICommunication Is Nothing = True And TextBoxPassword1.GetIntValue() <> -1 Then

            'Gerät ist nicht angeschlossen
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), _
                              "", _
                              Windows.Forms.MessageBoxButtons.OK, _
                              Windows.Forms.MessageBoxIcon.Exclamation, _
                              Windows.Forms.MessageBoxDefaultButton.Button1)

        End If

        If m_MyState = MyState.Initial And ICommunication Is Nothing = False And TextBoxPassword1.GetIntValue() <> -1 Then

            ' Disabled while the write and read-back run; SetStateToInitial enables it again.
            ButtonSetNewUserLevel.Enabled = False

            LabelUserLevelChangeResult.Visible = False
            LabelUserLevelChangeResult.Text = ""

            SetNewUserLevel()

        End If

    End Sub

    ''' <summary>
    ''' Reads the current level again after a write; the result is handled in the
    ''' ReReadingCurrentUserLevelSelection branch.
    ''' </summary>
    Public Sub ReReadUserLevel()
        m_MyState = MyState.ReReadingCurrentUserLevelSelection

        Dim l_args(0) As IFunctionArgument

        l_args(0) = m_Arguments.m_CurrentUserLevel

        ReadFromDevice(l_args)
    End Sub

#End Region

#Region "Comm Events"
    ''' <summary>
    ''' Carries the sequence forward: initial read, then idle with a model update; write, then
    ''' read-back; read-back, then message and model update.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        If m_MyState = MyState.InitialReadingUserLevel Then

            ' SelectedIndex accepts only -1 to 4 here, so a device level outside that range throws
            ' ArgumentOutOfRangeException.
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue

            ' This is the baseline for the change message. It is set here after the initial read
            ' and again after each read-back.
            m_UserLevelBefore = ComboBoxCurrentUserLevel.SelectedIndex

            ButtonSetNewUserLevel.Enabled = True

            'Raise Update Event: update data model
            RaiseUpdateDataEvent()

        ElseIf m_MyState = MyState.SettingNewUserLevelSelection Then

            'write is done, now read new value
            ReReadUserLevel()

        ElseIf m_MyState = MyState.ReReadingCurrentUserLevelSelection Then

            ' The read-back level replaces the display. Example: baseline 1 (Operator) and
            ' read-back 2 (Expert) differ, so the message is shown.
            ComboBoxCurrentUserLevel.SelectedIndex = m_Arguments.m_CurrentUserLevel.IntValue

            'send message after user level has been changed successfully
            If m_UserLevelBefore <> ComboBoxCurrentUserLevel.SelectedIndex Then

                'show new user level
                Dim l_counter As Integer

                ' Because item values equal their positions, exactly one item matches and the
                ' message appears once.
                For l_counter = 0 To ComboBoxCurrentUserLevel.Items.Count - 1

                    If CType(ComboBoxCurrentUserLevel.Items(l_counter), ComboBoxItem).value = ComboBoxCurrentUserLevel.SelectedIndex Then

                        Dim l_strmessage As String = Translator.GetEntry("TXT_ACCESS_LEVEL_SET")

                        AppEnvironment.ShowMessage(l_strmessage, _
                                                   "", _
                                                   Windows.Forms.MessageBoxButtons.OK, _
                                                   Windows.Forms.MessageBoxIcon.Information, _
                                                   Windows.Forms.MessageBoxDefaultButton.Button1)

                    End If

                Next

            End If

            ' The read-back level becomes the baseline for the next change.
            m_UserLevelBefore = ComboBoxCurrentUserLevel.SelectedIndex

            ' UpdateDataFromExternalControlFinished uses this state to offer the complete device
            ' read.
            m_MyState = MyState.UpdatingDataModel

            'Raise Update Event: update data model
            RaiseUpdateDataEvent()

        End If

    End Sub

    ''' <summary>
    ''' Any failed transaction, whether a read, write or read-back, ends the sequence and re-enables
    ''' the button.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError

        SetStateToInitial()

    End Sub

    ''' <summary>
    ''' Runs after the data-model update raised above. After the initial read it only goes idle;
    ''' after a level change it first asks about a complete device read.
    ''' </summary>
    Private Sub UserControl_UpdateDataFromExternalControlFinished() Handles Me.UpdateDataFromExternalControlFinished

        If m_MyState = MyState.InitialReadingUserLevel Then

            SetStateToInitial()

        ElseIf m_MyState = MyState.UpdatingDataModel Then

            Dim l_Result As DialogResult = AppEnvironment.ShowMessage(m_requestFullDownloadText, _
                                                             "", _
                                                             Windows.Forms.MessageBoxButtons.YesNo, _
                                                             Windows.Forms.MessageBoxIcon.Question, _
                                                             Windows.Forms.MessageBoxDefaultButton.Button1)

            If l_Result = Windows.Forms.DialogResult.Yes Then
                ' Progress for the complete read arrives in MyProgressDelegate, which returns to
                ' Initial at 100 percent.
                m_MyState = MyState.ReadingAllData
                'Read all data
                AppEnvironment.Communication.readCompleteDeviceAsync(AddressOf MyProgressDelegate)
            Else
                SetStateToInitial()
            End If

        End If
           
    End Sub

    ''' <summary>
    ''' Follows connection changes. Losing the connection disables the control; regaining it from
    ''' NotConnected starts the initial read again.
    ''' </summary>
    Private Sub UserLevelLoginFunction_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished

        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
        Else
            Me.Enabled = True

            ' Only a control that was disconnected restarts the read, so a sequence already
            ' running is not interrupted.
            If m_MyState = MyState.NotConnected Then
                m_MyState = MyState.InitialReadingUserLevel

                ReadInitialValues(Me.FunctionArguments)
            End If

        End If

    End Sub

#End Region

#Region "Protocol Interrogation Events"

    ''' <summary>
    ''' Acts only during ReadingAllData; progress reports at any other time leave the state
    ''' unchanged.
    ''' </summary>
    Public Sub MyProgressDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)

        If m_MyState = MyState.ReadingAllData Then

            ' Uses greater-or-equal, so any report of 100 percent or more ends the complete read.
            If a_nProgressPercent >= 100 Then

                SetStateToInitial()

            End If

        End If
    End Sub

#End Region

#Region "Private Classes"

    ''' <summary>
    ''' Normal path: NotConnected or InitialReadingUserLevel, then Initial, then
    ''' SettingNewUserLevelSelection, ReReadingCurrentUserLevelSelection and UpdatingDataModel, and
    ''' optionally ReadingAllData before Initial again.
    ''' </summary>
    Private Enum MyState
        NotConnected = 0
        InitialReadingUserLevel = 1
        Initial = 2
        SettingNewUserLevelSelection = 3
        ReReadingCurrentUserLevelSelection = 4
        UpdatingDataModel = 5
        ReadingAllData = 6
    End Enum

    ''' <summary>
    ''' A structure to hold the arguments 
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IFunctionArgument
        Public m_LabelCurrentUserLevel As IFunctionArgument
        Public m_LabelNewUserLevel As IFunctionArgument
        Public m_LabelPassword As IFunctionArgument
        Public m_ButtonText As IFunctionArgument

        ''' <summary>
        ''' Device values: the current level is read, and the new level is written together with the
        ''' password.
        ''' </summary>
        Public m_CurrentUserLevel As IFunctionArgument
        Public m_NewUserLevel As IFunctionArgument
        Public m_Password As IFunctionArgument
        Public m_Help_Text As IFunctionArgument
    End Structure

    ''' <summary>
    ''' Translation keys for the level names; the number of each level comes from its list position
    ''' in SetLanguage, not from this structure.
    ''' </summary>
    Private Structure UserLevelComboboxTextsArgs
        Public m_User As IFunctionArgument
        Public m_Operator As IFunctionArgument
        Public m_Expert As IFunctionArgument
        Public m_Service As IFunctionArgument
        Public m_Factory As IFunctionArgument
    End Structure

#End Region

End Class
