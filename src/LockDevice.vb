''' <summary>
''' A user control that reads a device's lock status, shows it as five check boxes, and writes a
''' lock choice picked from a combo box back to the device. Control flows through m_MyState. The
''' constructor reads the current-status argument. Each CommTransactionsFinished event then acts on
''' the state it finds. A finished first read fills the check boxes and returns to Initial. A
''' finished write starts a re-read. A finished re-read refreshes the boxes and returns to Initial.
''' Errors also return to Initial, and losing or regaining communication disables the control or
''' restarts the first read.
''' </summary>
<System.CLSCompliant(False)> _
Public Class LockDevice
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region " Enums "
    ''' <summary>
    ''' The comm-finished handlers use this state to choose their next step. The button only starts
    ''' a write in Initial, and NotConnected is the only state from which
    ''' UpdateDataToExternalControlFinished restarts the read.
    ''' </summary>
    Private Enum MyState As Integer
        NotConnected = 0
        InitialReadingLockStatus = 1
        Initial = 2
        SettingNewLockStatus = 3
        ReReadingLockStatus = 4
    End Enum

#End Region

#Region " Structures "
    ''' <summary>
    ''' Holds the 16 function arguments by position, filled from FunctionArguments indices 0 to 15
    ''' in InitializeParameter; texts are dictionary keys and indices 13 and 14 carry the read and
    ''' written status values.
    ''' </summary>
    Private Structure ArgData
        Dim m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_LabelStatus As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_LabelLockDevice As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_TextBitnumeratedFlag1 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_TextBitnumeratedFlag2 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_TextBitnumeratedFlag3 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_TextBitnumeratedFlag4 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_TextBitnumeratedFlag5 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_ComboboxTextNr1 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_ComboboxTextNr2 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_ComboboxTextNr3 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_ComboboxTextNr4 As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_ButtonTextPerformLock As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_CurrentLockStatus As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_SetLockStatus As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim m_Help_Text As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure
#End Region

#Region " Member Variables "
    Private m_MyState As MyState
    Private m_Arguments As ArgData
    ''' <summary>
    ''' Created in InitializeParameter, so it exists before SetLanguage calls RemoveAll on it.
    ''' </summary>
    Private m_Tooltip As ToolTip
#End Region

#Region " Constructor "

    ''' <summary>
    ''' Leaves m_Arguments and m_Tooltip unset, so the translation and device paths need the other
    ''' constructor.
    ''' </summary>
    Public Sub New()
        '
        ' When user is using the control in the user control test container.
        '
        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        ' The dictionaries are added before SetLanguage, whose lookups need them.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        ' Must come before SetLanguage, which reads m_Arguments and m_Tooltip.
        Call InitializeParameter()
        Call SetLanguage(AppEnvironment.Language)

        ' Without communication the control stays disabled in NotConnected;
        ' LockDevice_UpdateDataToExternalControlFinished starts the read later once communication
        ' appears.
        If (ICommunication Is Nothing) Then
            m_MyState = MyState.NotConnected
            Me.Enabled = False
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return
        Else
            Me.Enabled = True
        End If
        ' The state is set before the read so that the finished event knows to fill the check
        ' boxes.
        m_MyState = MyState.InitialReadingLockStatus
        Call ReadInitialValues(a_args)
    End Sub

#End Region

#Region " Privates "

    ''' <summary>
    ''' Expects the arguments in this fixed order, at least 16 of them; the constructor may then
    ''' override the state set below with NotConnected.
    ''' </summary>
    Private Sub InitializeParameter()
        Me.Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        m_Arguments.m_LabelHeadline = FunctionArguments(0)
        m_Arguments.m_LabelStatus = FunctionArguments(1)
        m_Arguments.m_LabelLockDevice = FunctionArguments(2)
        m_Arguments.m_TextBitnumeratedFlag1 = FunctionArguments(3)
        m_Arguments.m_TextBitnumeratedFlag2 = FunctionArguments(4)
        m_Arguments.m_TextBitnumeratedFlag3 = FunctionArguments(5)
        m_Arguments.m_TextBitnumeratedFlag4 = FunctionArguments(6)
        m_Arguments.m_TextBitnumeratedFlag5 = FunctionArguments(7)
        m_Arguments.m_ComboboxTextNr1 = FunctionArguments(8)
        m_Arguments.m_ComboboxTextNr2 = FunctionArguments(9)
        m_Arguments.m_ComboboxTextNr3 = FunctionArguments(10)
        m_Arguments.m_ComboboxTextNr4 = FunctionArguments(11)
        m_Arguments.m_ButtonTextPerformLock = FunctionArguments(12)
        m_Arguments.m_CurrentLockStatus = FunctionArguments(13)
        m_Arguments.m_SetLockStatus = FunctionArguments(14)
        m_Arguments.m_Help_Text = FunctionArguments(15)

        m_MyState = MyState.InitialReadingLockStatus

        m_Tooltip = New ToolTip()
    End Sub

    ''' <summary>
    ''' Rebuilds the lock choices from the check boxes. If any of the five is ticked, only the first
    ''' choice (value 0) is offered; otherwise the values 0 to 3 are all offered. For example, if
    ''' the read status sets CheckBox2, the list holds just one entry.
    ''' </summary>
    Public Sub SetLanguageCombobox(ByVal a_strLanguage As String)

        Dim blnFullSet As Boolean = True
        If CheckBox1.Checked Or CheckBox2.Checked Or CheckBox3.Checked Or _
            CheckBox4.Checked Or CheckBox5.Checked Then
            blnFullSet = False
        End If

        ComboBoxLockDevice.Items.Clear()

        Dim item1 As New ComboBoxItem
        item1.arg = m_Arguments.m_ComboboxTextNr1
        item1.value = 0
        item1.text = Translator.GetEntry(m_Arguments.m_ComboboxTextNr1.Value)
        ComboBoxLockDevice.Items.Add(item1)

        If blnFullSet Then
            Dim item2 As New ComboBoxItem
            item2.arg = m_Arguments.m_ComboboxTextNr2
            item2.value = 1
            item2.text = Translator.GetEntry(m_Arguments.m_ComboboxTextNr2.Value)

            Dim item3 As New ComboBoxItem
            item3.arg = m_Arguments.m_ComboboxTextNr3
            item3.value = 2
            item3.text = Translator.GetEntry(m_Arguments.m_ComboboxTextNr3.Value)

            Dim item4 As New ComboBoxItem
            item4.arg = m_Arguments.m_ComboboxTextNr4
            item4.value = 3
            item4.text = Translator.GetEntry(m_Arguments.m_ComboboxTextNr4.Value)

            ComboBoxLockDevice.Items.Add(item2)
            ComboBoxLockDevice.Items.Add(item3)
            ComboBoxLockDevice.Items.Add(item4)
        End If

        ' item1 is always added first, so its value 0 is also its index, and the first choice is
        ' always selected after a rebuild.
        ComboBoxLockDevice.SelectedIndex = item1.value
    End Sub

#End Region

#Region " Public "

    ''' <summary>
    ''' Refreshes every caption from the dictionary keys held in m_Arguments. The combo is rebuilt
    ''' here as well, which resets its selection to the first choice.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        LabelLockStatus.Text = Translator.GetEntry(m_Arguments.m_LabelStatus.Value)
        LabelLockDevice.Text = Translator.GetEntry(m_Arguments.m_LabelLockDevice.Value)
        CheckBox1.Text = Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag1.Value)
        CheckBox2.Text = Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag2.Value)
        CheckBox3.Text = Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag3.Value)
        CheckBox4.Text = Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag4.Value)
        CheckBox5.Text = Translator.GetEntry(m_Arguments.m_TextBitnumeratedFlag5.Value)

        Call SetLanguageCombobox(a_strLanguage)

        ButtonPerformLock.Text = Translator.GetEntry(m_Arguments.m_ButtonTextPerformLock.Value)

        'set tool tips
        m_Tooltip.RemoveAll()
        ' 15000 ms keeps each tip visible for 15 seconds.
        m_Tooltip.AutoPopDelay = 15000
        ' The label and the combo box share the same help text.
        m_Tooltip.SetToolTip(LabelLockDevice, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
        m_Tooltip.SetToolTip(ComboBoxLockDevice, Translator.GetEntry(m_Arguments.m_Help_Text.Value))
    End Sub
#End Region

#Region " Read Initial Values "

    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        ' An upper bound of 0 gives a one-element array, so only the current-status argument is
        ' read.
        Dim argstoread(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        ' Index 13 is the same position InitializeParameter maps to m_CurrentLockStatus, whose
        ' IntValue SetLockStatusFlags later reads.
        argstoread(0) = a_args(13)
        Call ReadFromDevice(argstoread)
    End Sub

    ''' <summary>
    ''' After every finished or failed transaction, this re-enables the button that the click
    ''' handler disabled.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_MyState = MyState.Initial
        ButtonPerformLock.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies positions 1 to 5 of the last read status onto CheckBox1 to CheckBox5.
    ''' </summary>
    Private Sub SetLockStatusFlags()
        Dim value As Integer
        value = m_Arguments.m_CurrentLockStatus.IntValue

        If SimpleHelpFunctions.Is_Bit_Set(value, 1) Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If

        If SimpleHelpFunctions.Is_Bit_Set(value, 2) Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If

        If SimpleHelpFunctions.Is_Bit_Set(value, 3) Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If

        If SimpleHelpFunctions.Is_Bit_Set(value, 4) Then
            CheckBox4.Checked = True
        Else
            CheckBox4.Checked = False
        End If

        If SimpleHelpFunctions.Is_Bit_Set(value, 5) Then
            CheckBox5.Checked = True
        Else
            CheckBox5.Checked = False
        End If

        ' The combo choices depend on the check boxes, so they are rebuilt after the boxes change.
        SetLanguageCombobox(AppEnvironment.Language)
    End Sub

    ''' <summary>
    ''' Reads the status again after a write, so the check boxes show what the device now reports
    ''' rather than what was sent.
    ''' </summary>
    Private Sub ReReadLockStatus()
        m_MyState = MyState.ReReadingLockStatus
        Dim argstoread(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        argstoread(0) = m_Arguments.m_CurrentLockStatus
        Call ReadFromDevice(argstoread)
    End Sub

#End Region

#Region " Set New Device Lock Status "

    Private Sub SetNewDeviceLockStatus()
        Try
            m_MyState = MyState.SettingNewLockStatus

            ' The selected item's value, 0 to 3, becomes the status to write. If no item is
            ' selected, the cast fails, and the catch returns to Initial.
            m_Arguments.m_SetLockStatus.IntValue = CType(ComboBoxLockDevice.SelectedItem, ComboBoxItem).value
            Dim argstowrite(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
            argstowrite(0) = m_Arguments.m_SetLockStatus
            Call WriteToDevice(argstowrite)
        Catch ex As Exception
            ' Returns to Initial so the button is enabled again when the write never started.
            SetStateToInitial()
        End Try
    End Sub

#End Region

#Region " Communication Event Handlers "

    ''' <summary>
    ''' The events move the states in this chain: InitialReadingLockStatus to Initial,
    ''' SettingNewLockStatus to ReReadingLockStatus, and ReReadingLockStatus to Initial. In
    ''' NotConnected or Initial nothing happens.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        '
        ' If a transaction was completed with no error, these events are called.
        '

        If (m_MyState = MyState.InitialReadingLockStatus) Then
            Call SetLockStatusFlags()
            SetStateToInitial()
        ElseIf (m_MyState = MyState.SettingNewLockStatus) Then
            '
            ' Read the lock status again to update the user control
            '
            Call ReReadLockStatus()
        ElseIf (m_MyState = MyState.ReReadingLockStatus) Then
            Call SetLockStatusFlags()
            SetStateToInitial()
        End If
    End Sub

    ''' <summary>
    ''' Only a failed first read shows the no-connection message. Any failure returns to Initial,
    ''' which enables the button even if the check boxes were never filled.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        '
        ' This event will be called if an error is occured on transactions.
        '
        If (m_MyState = MyState.InitialReadingLockStatus) Then
            Dim strMsgNoConnection As String = Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            Dim strCaptionNoConnection As String = Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            AppEnvironment.ShowMessage(strMsgNoConnection, strCaptionNoConnection, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        '
        ' Set the states of the control to the initial state.
        '
        SetStateToInitial()
    End Sub

    Private Sub LockDevice_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' When communication is lost, the control is disabled and the state goes to NotConnected,
        ' so the next call with communication present restarts the first read.
        If (AppEnvironment.Communication Is Nothing) Then
            Me.Enabled = False
            m_MyState = MyState.NotConnected
            Return
        Else
            Me.Enabled = True
        End If

        If (m_MyState = MyState.NotConnected) Then
            m_MyState = MyState.InitialReadingLockStatus
            ' The base class's argument list is used here, where the constructor used its a_args
            ' parameter; index 13 is read in both cases.
            Call ReadInitialValues(MyBase.FunctionArguments)
        End If
    End Sub

#End Region

#Region " Button Private Set New Device Type selected "

    Private Sub ButtonSetNewmeterTypeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPerformLock.Click
        ' A click in Initial with no communication only shows the message; clicks in any other
        ' state do nothing.
        If ((m_MyState = MyState.Initial) And (ICommunication Is Nothing)) Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If

        If ((m_MyState = MyState.Initial) And Not (ICommunication Is Nothing)) Then
            ' The button is disabled so that a second write cannot start before the transaction
            ' ends; SetStateToInitial enables it again.
            ButtonPerformLock.Enabled = False
            Call SetNewDeviceLockStatus()
        End If
    End Sub

#End Region

End Class
