' The device functions, the two-point calibrations and the wizard pages, each through its
' entry point as the host stand-in calls it, against the device stand-in's function protocol; and
' the rules of the translator and the communication base these jobs rest on, through the screens.
Imports System.Reflection
Imports JALDETO.GUI

Public Class DeviceFunctionTests

#Region "Helpers"

    ''' <summary>A member of a control by name (a designer's Friend WithEvents field, a private field or property).</summary>
    Private Shared Function Member(Of T)(ByVal a_Object As Object, ByVal a_Name As String) As T
        Dim l_Type As Type = a_Object.GetType()
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        While l_Type IsNot Nothing
            Dim l_Property As PropertyInfo = l_Type.GetProperty(a_Name, FLAGS Or BindingFlags.DeclaredOnly)
            If l_Property IsNot Nothing Then
                Return CType(l_Property.GetValue(a_Object, Nothing), T)
            End If
            Dim l_Field As FieldInfo = If(l_Type.GetField(a_Name, FLAGS Or BindingFlags.DeclaredOnly), l_Type.GetField("_" & a_Name, FLAGS Or BindingFlags.DeclaredOnly))
            If l_Field IsNot Nothing Then
                Return CType(l_Field.GetValue(a_Object), T)
            End If
            l_Type = l_Type.BaseType
        End While
        Throw New MissingMemberException(a_Object.GetType().Name, a_Name)
    End Function

    ''' <summary>Starts a GUI entry point and shows its control as the host does.</summary>
    Private Shared Function Show(ByVal a_Host As Host, ByVal a_Job As String) As Form
        Dim l_Control As DTMLib.Interfaces.IExternGUIControl = CType(a_Host.Start(a_Job), DTMLib.Interfaces.IExternGUIControl)
        Assert.NotNull(l_Control)
        Dim l_Form As Form = a_Host.CreateForm(l_Control, a_Job)
        l_Form.Show()
        Application.DoEvents()
        Return l_Form
    End Function

    Private Shared Function Page(ByVal a_Form As Form) As Control
        Return a_Form.Controls(0)
    End Function

    Private Shared Function Functions(ByVal a_Host As Host) As DeviceFunctions
        Return a_Host.Device.Behaviours.OfType(Of DeviceFunctions)().Single()
    End Function

    Private Shared Sub CloseForm(ByVal a_Form As Form)
        a_Form.Close()
        a_Form.Dispose()
    End Sub

    ''' <summary>The device reads as a running function: calibration step 1, busy.</summary>
    Private Shared Sub SetRunningFunction(ByVal a_Host As Host)
        a_Host.Device.Item(DeviceFunctions.ITEM_SCOPE) = "3"
        a_Host.Device.Item(DeviceFunctions.ITEM_CHANNEL) = "0"
        a_Host.Device.Item(DeviceFunctions.ITEM_CODE) = "31"
        a_Host.Device.Item(DeviceFunctions.ITEM_STEP) = "1"
        a_Host.Device.Item(DeviceFunctions.ITEM_STATE) = "3"
        a_Host.Device.Item(DeviceFunctions.ITEM_TIME) = "0.1"
    End Sub

    ''' <summary>Clicks a reset page's button (Yes to its question) and waits until it is ready again.</summary>
    Private Shared Function RunReset(ByVal a_Form As Form, ByVal a_Button As String) As Boolean
        Dim l_Button As Button = Member(Of Button)(Page(a_Form), a_Button)
        l_Button.PerformClick()
        Return WaitFor(Function() l_Button.Enabled, 10000)
    End Function

#End Region

#Region "OneCommandReset"

    <Fact>
    Public Sub OneCommandReset_ShowsItsDictionaryTextsAndWritesItsArgumentOnlyAfterYes()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "OneCommandReset")
        Dim l_Page As Control = Page(l_Form)
        Assert.Equal("Device reset", Member(Of Label)(l_Page, "LabelHeadline").Text)
        Assert.Equal("Perform", Member(Of Button)(l_Page, "Button1PerformReset").Text)

        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Dim l_Button As Button = Member(Of Button)(l_Page, "Button1PerformReset")
        l_Button.PerformClick()
        Assert.True(l_Button.Enabled)

        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        l_Button.PerformClick()
        Assert.False(l_Button.Enabled)
        Assert.True(WaitFor(Function() l_Button.Enabled))
        Assert.Equal({"DeviceReset=1"}, l_Host.Device.WriteLog)
        Assert.Equal({": Do you really want to restart the device?", ": Do you really want to restart the device?"}, l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "Rules of the translator and the communication base"

    <Fact>
    Public Sub Translator_AKeyWithoutEntryComesBackAsTheKey()
        Dim l_Host As Host = NewHost()
        l_Host.Data.Jobs("OneCommandReset")(1) = "Func_KeyWithoutEntry"
        Dim l_Form As Form = Show(l_Host, "OneCommandReset")
        Assert.Equal("Func_KeyWithoutEntry", Member(Of Label)(Page(l_Form), "Label1RestFunctionName").Text)
        Assert.Equal("Device reset", Member(Of Label)(Page(l_Form), "LabelHeadline").Text)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub CommunicationBase_EachCallEndsInOneEventAndItsValuesGoIntoTheSameArguments()
        ' One write: one finished event.
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "OneCommandReset")
        Dim l_Finished As Integer = 0
        AddHandler CType(Page(l_Form), CJaldetoAuxPrivateGUIComm).CommTransactionsFinished, Sub() l_Finished += 1
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        WaitFor(Function() False, 100)
        Assert.Equal(1, l_Finished)
        CloseForm(l_Form)

        ' The reset function's reads put the device's state into the host's own argument objects.
        l_Host = NewHost()
        l_Host.Parameter("6011").IntValue = 0
        l_Host.Parameter("6010").IntValue = 7
        l_Form = Show(l_Host, "ResetFunction")
        Dim l_Page As CJaldetoAuxPrivateGUIComm = CType(Page(l_Form), CJaldetoAuxPrivateGUIComm)
        Dim l_States As New List(Of String)
        Dim l_Errors As Integer = 0
        AddHandler l_Page.CommTransactionsFinished, Sub() l_States.Add(l_Host.Parameter("6004").Value)
        AddHandler l_Page.CommTransactionsFinishedWithError, Sub(a) l_Errors += 1
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        Assert.Same(l_Host.Parameter("6004"), l_Host.Arguments(5))
        Assert.Contains("3", l_States)
        Assert.Equal("0", l_States.Last())
        Assert.Equal(0, l_Errors)

        ' A read whose six items all answer an error ends in one error event; the run ends there,
        ' nothing is written.
        l_States.Clear()
        Dim l_Written As Integer = l_Host.Device.WriteLog.Count
        Functions(l_Host).ResponseCode = 16
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        WaitFor(Function() False, 100)
        Assert.Empty(l_States)
        Assert.Equal(1, l_Errors)
        Assert.Equal(l_Written, l_Host.Device.WriteLog.Count)
        Assert.Equal(0, Member(Of ProgressBar)(Page(l_Form), "m_Progressbar").Value)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "ResetFunction, ResetDisplayNVRAM"

    <Fact>
    Public Sub ResetFunction_Code3WaitsTheGivenTimeThenResetsTheFunctionAndFillsTheBar()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("6011").IntValue = 500
        Dim l_Form As Form = Show(l_Host, "ResetFunction")
        Dim l_Bar As ProgressBar = Member(Of ProgressBar)(Page(l_Form), "m_Progressbar")
        Dim l_Highest As Integer = 0
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Dim l_Watch As Stopwatch = Stopwatch.StartNew()
        Member(Of Button)(Page(l_Form), "Button1PerformReset").PerformClick()
        Assert.True(WaitFor(Function()
                                l_Highest = Math.Max(l_Highest, l_Bar.Value)
                                Return l_Highest = 400
                            End Function))
        Assert.True(l_Watch.ElapsedMilliseconds >= 500)
        Assert.Equal({"0/250/3/1", "reset"}, Functions(l_Host).History)
        Assert.Equal({"FunctionScope=0", "FunctionChannel=250", "FunctionCode=3", "FunctionStep=1"}, l_Host.Device.WriteLog.Take(4))
        Assert.True(WaitFor(Function() l_Bar.Value = 0 AndAlso Member(Of Button)(Page(l_Form), "Button1PerformReset").Enabled))
        Assert.True(Functions(l_Host).IsIdle(l_Host.Device))
        Assert.Equal({": Do you really want to perform the reset?"}, l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ResetDisplayNVRAM_Code15WaitsThenResetsTheFunction()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("6013").IntValue = 400
        Dim l_Form As Form = Show(l_Host, "ResetDisplayNVRAM")
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Dim l_Watch As Stopwatch = Stopwatch.StartNew()
        Assert.True(RunReset(l_Form, "PerformResetNVRAMButton"))
        Assert.True(l_Watch.ElapsedMilliseconds >= 400)
        Assert.Equal({"0/250/15/1", "reset"}, Functions(l_Host).History)
        Assert.Equal({": Do you really want to reset the display memory?"}, l_Host.Environment.Messages)
        ' No: nothing more is sent.
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Assert.True(RunReset(l_Form, "PerformResetNVRAMButton"))
        Assert.Equal(2, Functions(l_Host).History.Count)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "The function protocol's branches"

    <Fact>
    Public Sub FunctionProtocol_WaitsWhileTheDeviceReadsBusyBeforeTheReset()
        ' Code 7 has no fixed wait: the reset waits as long as the device says it is busy.
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("6012").IntValue = 7
        Functions(l_Host).BusyTime = 400
        Dim l_Form As Form = Show(l_Host, "ResetDisplayNVRAM")
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Dim l_Watch As Stopwatch = Stopwatch.StartNew()
        Assert.True(RunReset(l_Form, "PerformResetNVRAMButton"))
        Assert.True(l_Watch.ElapsedMilliseconds >= 400)
        Assert.Equal({"0/250/7/1", "reset"}, Functions(l_Host).History)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub FunctionProtocol_AFunctionThatStaysBusyIsGivenUpAfterTheSixthWait()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("6011").IntValue = 0
        Functions(l_Host).Hangs = True
        Functions(l_Host).BusyTime = 50
        Dim l_Form As Form = Show(l_Host, "ResetFunction")
        Dim l_BusyReads As Integer = 0
        AddHandler CType(Page(l_Form), CJaldetoAuxPrivateGUIComm).CommTransactionsFinished, Sub() If l_Host.Parameter("6004").IntValue = 3 Then l_BusyReads += 1
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        Assert.Equal(6, l_BusyReads)
        Assert.Equal(0, Member(Of ProgressBar)(Page(l_Form), "m_Progressbar").Value)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub FunctionProtocol_ARunningFunctionIsAbortedOnlyWhenTheUserAgrees()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("6011").IntValue = 0
        SetRunningFunction(l_Host)
        Dim l_Form As Form = Show(l_Host, "ResetFunction")
        ' No to the abort question: the running function stays, nothing is written.
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        Assert.Empty(l_Host.Device.WriteLog)
        Assert.Contains(": A device function is still running." & vbCrLf & "Do you want to abort it and continue?", l_Host.Environment.Messages)
        ' Yes: the running function is reset first, then the reset function runs and is reset.
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        Assert.True(RunReset(l_Form, "Button1PerformReset"))
        Assert.Equal({"reset", "0/250/3/1", "reset"}, Functions(l_Host).History)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "Two-point calibration"

    ''' <summary>Takes a calibration wizard through its five steps with the two values the user measured.</summary>
    Private Shared Sub Calibrate(ByVal a_Host As Host, ByVal a_Form As Form, ByVal a_Low As String, ByVal a_High As String)
        Dim l_Page As CWizardCtrl = CType(Page(a_Form), CWizardCtrl)
        Dim l_Next As Button = Member(Of Button)(l_Page.ProgressBar, "m_ButtonNext")
        l_Next.PerformClick()
        l_Next.PerformClick()
        Assert.Equal(3, l_Page.CurrentStep)
        Dim l_SetLow As Button = Member(Of Button)(l_Page, "Button1ForPanel3")
        Assert.True(WaitFor(Function() l_SetLow.Enabled))
        Member(Of TextBox)(l_Page, "m_CurrentValueTextBoxForPanel3").Text = a_Low
        ' The second click comes while the value is being sent: it is ignored.
        l_SetLow.PerformClick()
        l_SetLow.PerformClick()
        Assert.True(WaitFor(Function() l_Page.NextButtonEnabled))
        l_Next.PerformClick()
        Dim l_SetHigh As Button = Member(Of Button)(l_Page, "Button1ForPanel4")
        Assert.True(WaitFor(Function() l_SetHigh.Enabled))
        Member(Of TextBox)(l_Page, "m_CurrentValueTextBoxForPanel4").Text = a_High
        l_SetHigh.PerformClick()
        Assert.True(WaitFor(Function() l_Page.NextButtonEnabled))
        l_Next.PerformClick()
        Assert.Equal(5, l_Page.CurrentStep)
        Assert.False(l_Page.NextButtonEnabled)
        Assert.True(WaitFor(Function() l_Page.NextButtonEnabled))
    End Sub

    <Fact>
    Public Sub TwoPointCalibrateCurrentOutForService_SetsLowAndHighPointOnCode31AndResetsTheFunction()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForService")
        Assert.Equal("Current output 1: two-point calibration", CType(Page(l_Form), CWizardCtrl).Caption)
        Calibrate(l_Host, l_Form, "3.98", "20.02")
        Assert.Equal({"3/0/31/1", "3/0/31/2", "reset"}, Functions(l_Host).History)
        Assert.Equal({"31/1: CurrentOutputCalibrationValue=3.98", "31/2: CurrentOutputCalibrationValue=20.02"}, Functions(l_Host).ValuesWritten)
        Assert.True(Functions(l_Host).IsIdle(l_Host.Device))
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub TwoPointCalibrateCurrentOutForServiceSecondOut_SetsLowAndHighPointOnCode33()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForServiceSecondOut")
        Calibrate(l_Host, l_Form, "3.98", "20.02")
        Assert.Equal({"3/0/33/1", "3/0/33/2", "reset"}, Functions(l_Host).History)
        Assert.Equal({"33/1: CurrentOutput2CalibrationValue=3.98", "33/2: CurrentOutput2CalibrationValue=20.02"}, Functions(l_Host).ValuesWritten)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub TwoPointCalibration_AFailedFunctionIsReportedAndStillReset()
        Dim l_Host As Host = NewHost()
        Functions(l_Host).Fails = True
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForService")
        Calibrate(l_Host, l_Form, "4.01", "19.99")
        Assert.Contains(": The device function failed.", l_Host.Environment.Messages)
        Assert.Equal("reset", Functions(l_Host).History.Last())
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub TwoPointCalibration_NoToTheAbortQuestionLeavesTheRunningFunctionAlone()
        Dim l_Host As Host = NewHost()
        Functions(l_Host).BusyTime = 100
        l_Host.Device.Write({DeviceFunctions.ITEM_SCOPE, DeviceFunctions.ITEM_CHANNEL, DeviceFunctions.ITEM_CODE, DeviceFunctions.ITEM_STEP}, {"3", "0", "31", "1"})
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForService")
        Dim l_Page As CWizardCtrl = CType(Page(l_Form), CWizardCtrl)
        Dim l_Next As Button = Member(Of Button)(l_Page.ProgressBar, "m_ButtonNext")
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        l_Next.PerformClick()
        l_Next.PerformClick()
        Assert.True(WaitFor(Function() l_Host.Environment.Messages.Count = 1))
        WaitFor(Function() False, 1000)
        Assert.Equal(1, l_Page.CurrentStep)
        Assert.Equal({"3/0/31/1"}, Functions(l_Host).History)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub TwoPointCalibration_ClosingWhileTheFunctionRunsAsksFirst()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForService")
        Dim l_Page As CWizardCtrl = CType(Page(l_Form), CWizardCtrl)
        Dim l_Next As Button = Member(Of Button)(l_Page.ProgressBar, "m_ButtonNext")
        l_Next.PerformClick()
        l_Next.PerformClick()
        Assert.True(WaitFor(Function() Member(Of Button)(l_Page, "Button1ForPanel3").Enabled))
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        l_Form.Close()
        Assert.True(l_Form.Visible)
        Assert.Equal({": The method is still running." & vbCrLf & "Do you really want to close it?"}, l_Host.Environment.Messages)
        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        l_Form.Close()
        Assert.False(l_Form.Visible)
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub TwoPointCalibration_AFailedFirstReadSaysThereIsNoConnection()
        Dim l_Host As Host = NewHost()
        Functions(l_Host).ResponseCode = 16
        Dim l_Form As Form = Show(l_Host, "TwoPointCalibrateCurrentOutForServiceSecondOut")
        Dim l_Page As CWizardCtrl = CType(Page(l_Form), CWizardCtrl)
        Dim l_Next As Button = Member(Of Button)(l_Page.ProgressBar, "m_ButtonNext")
        l_Next.PerformClick()
        l_Next.PerformClick()
        ' The failed start sends the wizard on to its final step, whose read fails too: back to step 1.
        Assert.True(WaitFor(Function() l_Host.Environment.Messages.Count = 3 AndAlso l_Page.CurrentStep = 1))
        Assert.Contains("Connection not established: No connection to the device could be established.", l_Host.Environment.Messages)
        Assert.Empty(l_Host.Device.WriteLog)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "Wizard pages"

    <Fact>
    Public Sub WizardParameterViewWithCommunication_ShowsTheParametersAndRunsItsFunctionWhenClosed()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "WizardParameterViewWithCommunication")
        Dim l_Page As CWizardParameterView = CType(Page(l_Form), CWizardParameterView)
        Dim l_Rows = l_Page.Controls.OfType(Of IKS.DTM.GUI.ParameterControl.ParameterControl)().ToList()
        Assert.Equal({"6040", "6041", "6042"}, l_Rows.Select(Function(c) c.ParameterId))
        ' The hidden reference offset shares its row with the next parameter.
        Assert.Equal(2, l_Rows.Select(Function(c) c.Top).Distinct().Count())
        Dim l_Ready As Boolean = False
        AddHandler l_Page.ReadyToBeClosed, Sub(s, e) l_Ready = True
        l_Form.Close()
        Assert.True(l_Ready)
        Assert.Equal({"4/1/9/1", "reset"}, Functions(l_Host).History)
        Assert.True(Functions(l_Host).IsIdle(l_Host.Device))
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub WizardParameterViewWithCommunication_StopsPollingAFunctionThatStaysBusyAfterTheSixthWait()
        Dim l_Host As Host = NewHost()
        Functions(l_Host).Hangs = True
        Functions(l_Host).BusyTime = 50
        l_Host.PrepareTimeout = 800
        Dim l_Form As Form = Show(l_Host, "WizardParameterViewWithCommunication")
        Dim l_Answers As Integer = 0
        AddHandler CType(Page(l_Form), CJaldetoAuxPrivateGUIComm).CommTransactionsFinished, Sub() l_Answers += 1
        Dim l_Ready As Boolean = False
        AddHandler CType(Page(l_Form), CWizardParameterView).ReadyToBeClosed, Sub(s, e) l_Ready = True
        l_Form.Close()
        ' The state read, the start write, then six busy reads with a wait after each.
        Assert.Equal(8, l_Answers)
        Assert.True(l_Ready)
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub WizardParameterViewWithCommunication_OfflineReportsReadyToBeClosed()
        Dim l_Host As Host = NewHost(False)
        l_Host.PrepareTimeout = 800
        Dim l_Form As Form = Show(l_Host, "WizardParameterViewWithCommunication")
        Dim l_Ready As Boolean = False
        AddHandler CType(Page(l_Form), CWizardParameterView).ReadyToBeClosed, Sub(s, e) l_Ready = True
        l_Form.Close()
        Assert.True(l_Ready)
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub FinishPage_ShowsItsTextsAndFinishesTheWizard()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "FinishPage")
        Dim l_Page As CWizardCtrl = CType(Page(l_Form), CWizardCtrl)
        Assert.Equal("Setup finished", l_Page.Caption)
        Assert.Equal("All settings have been written to the device." & vbCrLf & "Press Finish to close the wizard.", Member(Of Label)(l_Page, "LabelFinishInfo").Text)
        Dim l_Next As Button = Member(Of Button)(l_Page.ProgressBar, "m_ButtonNext")
        Assert.Equal("Finish", l_Next.Text)
        Dim l_Finished As Boolean = False
        AddHandler l_Page.ProgressBar.FinishPressed, Sub(s, e) l_Finished = True
        l_Next.PerformClick()
        Assert.True(l_Finished)
        Assert.False(l_Page.BackButtonEnabled)
        Assert.True(l_Page.NextButtonEnabled)
        Assert.Empty(l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "Offline"

    <Fact>
    Public Sub Offline_EachScreenSaysTheDeviceIsNotConnected()
        Dim l_Host As Host = NewHost(False)
        Dim l_Form As Form = Show(l_Host, "OneCommandReset")
        Assert.False(Page(l_Form).Enabled)
        CloseForm(l_Form)
        For Each l_Job As String In {"ResetFunction", "ResetDisplayNVRAM"}
            l_Form = Show(l_Host, l_Job)
            Member(Of Button)(Page(l_Form), If(l_Job = "ResetFunction", "Button1PerformReset", "PerformResetNVRAMButton")).PerformClick()
            CloseForm(l_Form)
        Next
        For Each l_Job As String In {"TwoPointCalibrateCurrentOutForService", "TwoPointCalibrateCurrentOutForServiceSecondOut"}
            l_Form = Show(l_Host, l_Job)
            Assert.False(CType(Page(l_Form), CWizardCtrl).NextButtonEnabled)
            CloseForm(l_Form)
        Next
        Const NOT_CONNECTED As String = ": The device is not connected. This function needs a connection to the device."
        Assert.Equal({": The device is not connected.", NOT_CONNECTED, NOT_CONNECTED, NOT_CONNECTED, NOT_CONNECTED}, l_Host.Environment.Messages)
    End Sub

#End Region

End Class
