' The access, locking and protection screens through their entry points, as the host
' stand-in shows them, against the device stand-in's access behaviour (DeviceAccess): the access
' code is 0x1A2B, the unlock codes have no key.
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class AccessTests

    Private Const ACCESS_LEVEL_SET As String = "The new access level has been set."
    Private Const FULL_UPLOAD_QUESTION As String = "Do you want to read all parameters from the device now?"
    Private Const NOT_CONNECTED As String = "The device is not connected."

#Region "Helpers"

    ''' <summary>Starts a job as the host does and shows its control in the host's form.</summary>
    Private Shared Function Show(ByVal a_Host As Host, ByVal a_Job As String) As Form
        Dim l_Control As DTMLib.Interfaces.IExternGUIControl = CType(a_Host.Start(a_Job), DTMLib.Interfaces.IExternGUIControl)
        Assert.NotNull(l_Control)
        Dim l_Form As Form = a_Host.CreateForm(l_Control, a_Job)
        l_Form.Show()
        Return l_Form
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Form As Form, ByVal a_Name As String) As T
        Return CType(a_Form.Controls.Find(a_Name, True).Single(), T)
    End Function

    ''' <summary>Waits until the button is enabled and the screen has finished its sequence.</summary>
    Private Shared Sub WaitReady(ByVal a_Button As Button)
        Assert.True(WaitFor(Function() a_Button.Enabled))
        WaitFor(Function() False, 100)
    End Sub

    Private Shared Sub CloseForm(ByVal a_Form As Form)
        a_Form.Close()
        a_Form.Dispose()
    End Sub

    Private Shared Function Shown(ByVal a_Host As Host, ByVal a_Text As String) As Boolean
        Return a_Host.Environment.Messages.Any(Function(a_Message) a_Message.Contains(a_Text))
    End Function

    Private Shared Function ItemTexts(ByVal a_Combo As ComboBox) As String()
        Return a_Combo.Items.Cast(Of Object)().Select(Function(a_Item) a_Item.ToString()).ToArray()
    End Function

    ''' <summary>Logs in: chooses the new level, types the code, clicks and waits for the full-upload question.</summary>
    Private Shared Sub Login(ByVal a_Host As Host, ByVal a_Form As Form, ByVal a_Level As Integer, ByVal a_Code As String)
        Dim l_Button As Button = Find(Of Button)(a_Form, "ButtonSetNewUserLevel")
        WaitReady(l_Button)
        a_Host.Environment.Messages.Clear()
        Find(Of ComboBox)(a_Form, "ComboBoxNewUserLevel").SelectedIndex = a_Level
        Find(Of TextBox)(a_Form, "TextBoxPassword1").Text = a_Code
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() Shown(a_Host, FULL_UPLOAD_QUESTION)))
    End Sub

#End Region

    <Fact>
    Public Sub UserLevelLoginFunction_TheAccessCodeSetsTheLevel_YesReadsTheWholeDevice()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "UserLevelLoginFunction")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonSetNewUserLevel")
        ' Slower answers, so that the full upload is seen running.
        l_Host.Device.ResponseDelay = 150
        Login(l_Host, l_Form, 2, "1A2B")
        ' Yes (the default) starts the full upload: the button waits for its end.
        Assert.False(l_Button.Enabled)
        Assert.True(WaitFor(Function() l_Button.Enabled))
        Assert.Contains("UserLevelNew=2", l_Host.Device.WriteLog)
        Assert.Contains("UserLevelCode=6699", l_Host.Device.WriteLog)
        Assert.Equal("2", l_Host.Device.Item("UserLevel"))
        Assert.Equal(2, Find(Of ComboBox)(l_Form, "ComboBoxCurrentUserLevel").SelectedIndex)
        Assert.Equal(2, l_Host.Environment.Messages.Count)
        Assert.Contains(ACCESS_LEVEL_SET, l_Host.Environment.Messages(0))
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UserLevelLoginFunction_ShowsTheSuccessTextOnlyWhenTheLevelReadBackDiffersFromTheFirst()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("UserLevel") = "1"
        Dim l_Form As Form = Show(l_Host, "UserLevelLoginFunction")
        ' A wrong code: the level stays, no success text, the question still comes.
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Login(l_Host, l_Form, 3, "1234")
        Assert.Equal("1", l_Host.Device.Item("UserLevel"))
        Assert.Equal(1, Find(Of ComboBox)(l_Form, "ComboBoxCurrentUserLevel").SelectedIndex)
        Assert.False(Shown(l_Host, ACCESS_LEVEL_SET))
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UserLevelChangePassword_TheDeviceTakesTheNewCodeAndTheSuccessTextFollows()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("UserLevel") = "2"
        Dim l_Form As Form = Show(l_Host, "UserLevelChangePassword")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonChangePassword")
        WaitReady(l_Button)
        Assert.Equal(2, Find(Of ComboBox)(l_Form, "ComboBoxCurrentUserLevel").SelectedIndex)
        Find(Of TextBox)(l_Form, "TextBoxOldPassword1").Text = "1A2B"
        Find(Of TextBox)(l_Form, "TextBoxNewPassword1").Text = "4711"
        Find(Of TextBox)(l_Form, "TextBoxConfirmationPassword1").Text = "4711"
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() Shown(l_Host, "The access code has been changed.")))
        Assert.Equal({"AccessCodeOld=6699", "AccessCodeNew=18193", "AccessCodeConfirmation=18193"}, l_Host.Device.WriteLog)
        Assert.Equal("18193", l_Host.Device.Item("AccessCode"))
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UserLevelChangePassword_ARefusedChangeShowsNoSuccessText()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "UserLevelChangePassword")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonChangePassword")
        WaitReady(l_Button)
        ' A wrong old code: the device refuses the write.
        Find(Of TextBox)(l_Form, "TextBoxOldPassword1").Text = "1A2C"
        Find(Of TextBox)(l_Form, "TextBoxNewPassword1").Text = "4711"
        Find(Of TextBox)(l_Form, "TextBoxConfirmationPassword1").Text = "4711"
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() l_Host.Environment.Messages.Count > 0))
        WaitReady(l_Button)
        Assert.Contains("Response code 16", l_Host.Environment.Messages.Single())
        Assert.Equal("0x1A2B", l_Host.Device.Item("AccessCode"))
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UserLevelResetPassword_EveryResetCodeIsRefused_NoSuccessText()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "UserLevelResetPassword")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonResetPassword")
        WaitReady(l_Button)
        Assert.True(Find(Of ComboBox)(l_Form, "ComboBoxCurrentUserLevel").Visible)
        Find(Of TextBox)(l_Form, "TextBoxResetPassword1").Text = "ABCD"
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() l_Host.Environment.Messages.Count > 0))
        WaitReady(l_Button)
        Assert.Contains("PasswordResetCode=43981", l_Host.Device.WriteLog)
        Assert.Contains("Response code 16", l_Host.Environment.Messages.Single())
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub LockDevice_WritesTheChosenLockAndShowsTheFlagsReadBack()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "LockDevice")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonPerformLock")
        Dim l_Combo As ComboBox = Find(Of ComboBox)(l_Form, "ComboBoxLockDevice")
        WaitReady(l_Button)
        Assert.Equal({"Unlock", "Lock", "Lock permanently", "Lock all"}, ItemTexts(l_Combo))
        l_Combo.SelectedIndex = 2
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() Find(Of CheckBox)(l_Form, "CheckBox1").Checked))
        WaitReady(l_Button)
        Assert.Equal({"LockDeviceCode=2"}, l_Host.Device.WriteLog)
        Assert.Equal({True, True, False, False, False}, Enumerable.Range(1, 5).Select(Function(i) Find(Of CheckBox)(l_Form, "CheckBox" & i).Checked).ToArray())
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub LockDevice_WhileAnyFlagIsSetOnlyTheFirstOptionIsOffered()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("LockStatus") = "16"
        Dim l_Form As Form = Show(l_Host, "LockDevice")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonPerformLock")
        Dim l_Combo As ComboBox = Find(Of ComboBox)(l_Form, "ComboBoxLockDevice")
        WaitReady(l_Button)
        Assert.True(Find(Of CheckBox)(l_Form, "CheckBox5").Checked)
        Assert.Equal({"Unlock"}, ItemTexts(l_Combo))
        ' Unlocking clears the flags: all four options again.
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() l_Combo.Items.Count = 4))
        Assert.Equal({"LockDeviceCode=0"}, l_Host.Device.WriteLog)
        Assert.False(Find(Of CheckBox)(l_Form, "CheckBox5").Checked)
        Assert.Equal(0, l_Combo.SelectedIndex)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UnlockExtendedRange_WritesTheCodeAndTheStatusStaysLocked()
        Dim l_Host As Host = NewHost()
        ' Neither a start value nor a setting passes the unlock code.
        l_Host.Device.Item("ExtendedRangeUnlockStatus") = "1"
        l_Host.Parameter("5040").Value = "1"
        Dim l_Form As Form = Show(l_Host, "UnlockExtendedRange")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonPerformUnlock")
        Dim l_Combo As ComboBox = Find(Of ComboBox)(l_Form, "ComboBoxCurrentExtendedRange")
        WaitReady(l_Button)
        ' The maxima are shown in the general length unit: 30 m in cm.
        Assert.Equal(3000, l_Host.Parameter("5041").DoubleValue, 6)
        Find(Of TextBox)(l_Form, "TextBoxPassword1").Text = "1234"
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() l_Host.Device.WriteLog.Count > 0))
        WaitReady(l_Button)
        Assert.Equal({"ExtendedRangeUnlockCode=4660"}, l_Host.Device.WriteLog)
        Assert.Equal("Locked", l_Combo.Text)
        Assert.Equal(0, l_Host.Parameter("5040").IntValue)
        Assert.Empty(l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub UnlockSIL_WritesTheCodeAndTheStatusStaysLocked()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("SILUnlockStatus") = "1"
        Dim l_Form As Form = Show(l_Host, "UnlockSIL")
        Dim l_Button As Button = Find(Of Button)(l_Form, "ButtonPerformUnlock")
        WaitReady(l_Button)
        Find(Of TextBox)(l_Form, "TextBoxPassword1").Text = "0xC0DE"
        l_Button.PerformClick()
        Assert.True(WaitFor(Function() l_Host.Device.WriteLog.Count > 0))
        WaitReady(l_Button)
        Assert.Equal({"SILUnlockCode=49374"}, l_Host.Device.WriteLog)
        Assert.Equal("Locked", Find(Of ComboBox)(l_Form, "ComboBoxCurrentSIL").Text)
        Assert.Empty(l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ClusterChecks_ShowsThePendingClusterAndItsParameters_RefreshReadsAgain()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ClusterChecks")
        Dim l_List As ListBox = Find(Of ListBox)(l_Form, "ListBoxParametersToCheck")
        Dim l_Present As TextBox = Find(Of TextBox)(l_Form, "TextBoxClusterFailurePresent")
        Assert.True(WaitFor(Function() l_List.Items.Count > 0))
        Assert.Equal("Yes", l_Present.Text)
        Assert.Equal("2", Find(Of TextBox)(l_Form, "TextBoxClusterNumber").Text)
        Assert.Equal({"5063  Damping", "5064  Lower range value"}, l_List.Items.Cast(Of String)().ToArray())
        l_Host.Device.Item("ClusterInformation") = "0"
        Find(Of Button)(l_Form, "ButtonRefresh").PerformClick()
        Assert.True(WaitFor(Function() l_Present.Text = "No"))
        Assert.Empty(l_List.Items)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub CodeBox_TakesHexDigitsOnly()
        ' Every screen's code boxes are the same TextBoxHex: one screen's box stands for all.
        Dim l_Form As Form = Show(NewHost(), "UserLevelLoginFunction")
        Dim l_Box As TextBoxHex = Find(Of TextBoxHex)(l_Form, "TextBoxPassword1")
        l_Box.Text = "1aF"
        l_Box.Text = "1aFx"
        Assert.Equal("1aF", l_Box.Text)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub EachScreen_OfflineSaysTheDeviceIsNotConnected()
        For Each l_Job As String In {"UserLevelLoginFunction", "UserLevelChangePassword", "UserLevelResetPassword", "LockDevice", "UnlockExtendedRange", "UnlockSIL", "ClusterChecks"}
            Dim l_Host As Host = NewHost(False)
            Dim l_Control As Control = CType(l_Host.Start(l_Job), Control)
            Assert.True(Shown(l_Host, NOT_CONNECTED), l_Job)
            l_Control.Dispose()
        Next
    End Sub

End Class
