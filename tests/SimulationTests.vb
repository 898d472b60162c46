' The simulation screens (ReflectionSimulation ... SimulationOverview) as the host opens them,
' driven through their controls against the device stand-in's simulation (DeviceSimulation).
Imports System.Reflection

Public Class SimulationTests

    ''' <summary>An open simulation screen: the host, its form and the returned control.</summary>
    Private Class Screen
        Implements IDisposable

        Public ReadOnly Host As Host
        Public ReadOnly Control As Control
        Public ReadOnly Form As Form

        Public Sub New(ByVal a_Job As String, Optional ByVal a_Prepare As Action(Of Host) = Nothing)
            Host = NewHost()
            If a_Prepare IsNot Nothing Then
                a_Prepare(Host)
            End If
            Control = CType(Host.Start(a_Job), Control)
            Form = Host.CreateForm(CType(Control, DTMLib.Interfaces.IExternGUIControl), a_Job)
            Form.Show()
        End Sub

        ''' <summary>A control of the screen by its name.</summary>
        Public Function Find(Of T As Control)(ByVal a_Name As String) As T
            Return CType(Control.Controls.Find(a_Name, True).First(), T)
        End Function

        ''' <summary>Waits until the screen has read the device and accepts input.</summary>
        Public Sub WaitReady()
            Assert.True(WaitFor(Function() Control.Enabled AndAlso Find(Of Label)("lbl_SimStatus").Text <> ""), "the screen did not become ready")
        End Sub

        ''' <summary>Types a value into the value box and presses Enter.</summary>
        Public Sub Enter(ByVal a_Text As String)
            Dim l_Box As TextBox = Find(Of TextBox)("tbx_SimulationValue")
            l_Box.Text = a_Text
            CallProtected(l_Box, "OnKeyDown", New KeyEventArgs(Keys.Return))
        End Sub

        ''' <summary>Types a value into the value box and clicks Set.</summary>
        Public Sub SetValue(ByVal a_Text As String)
            Find(Of TextBox)("tbx_SimulationValue").Text = a_Text
            Find(Of Button)("ButtonSet").PerformClick()
        End Sub

        Public ReadOnly Property ValueText As String
            Get
                Return Find(Of TextBox)("tbx_SimulationValue").Text
            End Get
        End Property

        ''' <summary>Clicks the Start/Stop button (its picture raises the click).</summary>
        Public Sub ClickStartStop()
            CallProtected(Find(Of Control)("CSimulationButton1").Controls(0), "OnClick", EventArgs.Empty)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Form.IsDisposed Then
                Form.Close()
                Form.Dispose()
            End If
        End Sub

    End Class

    Private Shared Sub CallProtected(ByVal a_Control As Control, ByVal a_Method As String, ByVal a_Args As EventArgs)
        Dim l_Method As MethodInfo = a_Control.GetType().GetMethod(a_Method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {a_Args.GetType()}, Nothing)
        l_Method.Invoke(a_Control, {a_Args})
    End Sub

    ''' <summary>The values the device received for an item, in order.</summary>
    Private Shared Function Written(ByVal a_Host As Host, ByVal a_Item As String) As String()
        Return a_Host.Device.WriteLog.Where(Function(l) l.StartsWith(a_Item & "=")).Select(Function(l) l.Substring(a_Item.Length + 1)).ToArray()
    End Function

    Private Shared Function IsSimulated(ByVal a_Host As Host, ByVal a_Code As Integer) As Boolean
        Return DeviceSimulation.IsSimulated(a_Host.Device, a_Code)
    End Function

    <Fact>
    Public Sub ReflectionSimulation_StartSimulatesTheTypedValue()
        Using l_Screen As New Screen("ReflectionSimulation")
            l_Screen.WaitReady()
            Assert.Equal("100", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
            Assert.Equal("%", l_Screen.Find(Of Label)("lbl_Unit1").Text)
            l_Screen.Enter("42,5")
            l_Screen.Host.Environment.Answers.Enqueue(DialogResult.No)
            l_Screen.ClickStartStop()
            Assert.Empty(Written(l_Screen.Host, "SimCommand"))
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 4)))
            Assert.Equal("42.5", l_Screen.Host.Device.Item("SimVariableValue_4"))
            Assert.True(WaitFor(Function() l_Screen.Find(Of Label)("lbl_SimStatus").Text = "Simulation active"))
        End Using
    End Sub

    <Fact>
    Public Sub VolumeFlowSimulation_StopEndsTheRunningSimulation()
        Using l_Screen As New Screen("VolumeFlowSimulation", Sub(h) h.Device.Item("SimVariableStatus_6") = "128")
            l_Screen.WaitReady()
            Assert.Equal("Simulation active", l_Screen.Find(Of Label)("lbl_SimStatus").Text)
            Assert.Equal("200", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
            Assert.Equal("m³/h", l_Screen.Find(Of Label)("lbl_Unit1").Text)
            ' The slider sends its value when it is let go: position 25 of 0..200.
            Dim l_Slider As TrackBar = l_Screen.Find(Of TrackBar)("tbr_SimulationValue")
            l_Slider.Value = 25
            CallProtected(l_Slider, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.True(WaitFor(Function() l_Screen.Host.Device.Item("SimVariableValue_6") = "50" AndAlso l_Screen.Control.Enabled))
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() Not IsSimulated(l_Screen.Host, 6)))
            Assert.Equal({"1", "0"}, Written(l_Screen.Host, "SimCommand"))
            Assert.True(WaitFor(Function() l_Screen.Find(Of Label)("lbl_SimStatus").Text = "Simulation inactive"))
            Assert.False(l_Screen.Host.Device.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub SensorValueSimulation_TypedValueMovesTheInvertedSliderAndStarts()
        Using l_Screen As New Screen("SensorValueSimulation")
            l_Screen.WaitReady()
            l_Screen.Enter("3")
            Assert.Equal(75, l_Screen.Find(Of TrackBar)("tbr_SimulationValue").Value)
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 5)))
            Assert.Equal("3", l_Screen.Host.Device.Item("SimVariableValue_5"))
        End Using
    End Sub

    <Fact>
    Public Sub DistanceSimulation_SetWhileRunningSendsTheNewValue()
        Using l_Screen As New Screen("DistanceSimulation")
            l_Screen.WaitReady()
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 1) AndAlso l_Screen.Control.Enabled))
            l_Screen.SetValue("3")
            Assert.True(WaitFor(Function() l_Screen.Host.Device.Item("SimVariableValue_1") = "3"))
            Assert.Equal(2, Written(l_Screen.Host, "SimCommand").Count(Function(c) c = "1"))
        End Using
    End Sub

    <Fact>
    Public Sub LevelSimulation_TextThatDoesNotParseRevertsAndSendsNothing()
        Using l_Screen As New Screen("LevelSimulation")
            l_Screen.WaitReady()
            l_Screen.Enter("2,5")
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 0) AndAlso l_Screen.Control.Enabled))
            l_Screen.Enter("2,5,1")
            Assert.Equal("2,5", l_Screen.ValueText)
            WaitFor(Function() False, 200)
            Assert.Equal({"2.5"}, Written(l_Screen.Host, "SimValue"))
        End Using
    End Sub

    <Fact>
    Public Sub VolumeMassLengthSimulation_LimitsComeFromTheTablesLastPair()
        Using l_Screen As New Screen("VolumeMassLengthSimulation")
            l_Screen.WaitReady()
            Assert.Equal("Volume simulation", l_Screen.Find(Of Label)("lbl_Headline").Text)
            Assert.Equal("0", l_Screen.Find(Of TextBox)("tbx_LowerTransducerLimit").Text)
            Assert.Equal("500", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
            Assert.Equal("m³", l_Screen.Find(Of Label)("lbl_Unit1").Text)
            l_Screen.Enter("25")
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 2)))
            Assert.Equal("25", l_Screen.Host.Device.Item("SimVariableValue_2"))
        End Using
    End Sub

    <Fact>
    Public Sub UllageVolumeMassLengthSimulation_TypedValueMovesTheInvertedSliderAndStarts()
        Using l_Screen As New Screen("UllageVolumeMassLengthSimulation")
            l_Screen.WaitReady()
            l_Screen.Enter("100")
            Assert.Equal(80, l_Screen.Find(Of TrackBar)("tbr_SimulationValue").Value)
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 3)))
            Assert.Equal("100", l_Screen.Host.Device.Item("SimVariableValue_3"))
        End Using
    End Sub

    <Fact>
    Public Sub SimulationOverview_StopEndsEveryActiveSimulation()
        Using l_Screen As New Screen("SimulationOverview", Sub(h)
                                                                h.Device.Item("SimVariableStatus_0") = "128"
                                                                h.Device.Item("SimVariableStatus_4") = "128"
                                                            End Sub)
            Dim l_Stop As Button = l_Screen.Find(Of Button)("ButtonStop")
            Dim l_States As Label() = l_Screen.Control.Controls.OfType(Of Label)().Where(Function(l) l.BorderStyle = BorderStyle.FixedSingle).ToArray()
            Assert.True(WaitFor(Function() l_Stop.Enabled))
            Assert.Equal({"Simulation active", "Simulation inactive", "Simulation inactive", "Simulation inactive", "Simulation active", "Simulation inactive", "Simulation inactive"}, l_States.Select(Function(l) l.Text))
            l_Stop.PerformClick()
            Assert.False(l_Stop.Enabled)
            Assert.True(WaitFor(Function() l_Stop.Enabled))
            Assert.True(l_States.All(Function(l) l.Text = "Simulation inactive"))
            Assert.False(IsSimulated(l_Screen.Host, 0) OrElse IsSimulated(l_Screen.Host, 4))
            Assert.Equal({"4", "0"}, l_Screen.Host.Device.WriteLog.Where(Function(l) l.StartsWith("SimDeviceVariable=")).Select(Function(l) l.Substring(18)).Distinct())
            Assert.False(l_Screen.Host.Device.IsConnected)
        End Using
    End Sub

    ''' <summary>The host's language change while idle leaves Stop usable.</summary>
    <Fact>
    Public Sub SimulationOverview_LanguageChangeLeavesStopUsable()
        Using l_Screen As New Screen("SimulationOverview", Sub(h) h.Device.Item("SimVariableStatus_0") = "128")
            Dim l_Stop As Button = l_Screen.Find(Of Button)("ButtonStop")
            Assert.True(WaitFor(Function() l_Stop.Enabled))
            CType(l_Screen.Control, DTMLib.Interfaces.IExternGUIControl).SetLanguage(l_Screen.Host.Environment.Language)
            l_Stop.PerformClick()
            Assert.True(WaitFor(Function() Not IsSimulated(l_Screen.Host, 0)))
        End Using
    End Sub

    ''' <summary>A value that Set rejects leaves the slider working: its next move shows its value.</summary>
    <Fact>
    Public Sub RejectedValueLeavesTheSliderWorking()
        For Each l_Job As String In {"ReflectionSimulation", "VolumeFlowSimulation", "DistanceSimulation", "LevelSimulation", "SensorValueSimulation", "VolumeMassLengthSimulation", "UllageVolumeMassLengthSimulation"}
            Using l_Screen As New Screen(l_Job)
                l_Screen.WaitReady()
                Dim l_Before As String = l_Screen.ValueText
                l_Screen.SetValue("x")
                Assert.Equal(l_Before, l_Screen.ValueText)
                l_Screen.Find(Of TrackBar)("tbr_SimulationValue").Value = 50
                Assert.NotEqual(l_Before, l_Screen.ValueText)
            End Using
        Next
    End Sub

    ''' <summary>Distance and Level add the virtual offset to both limits; a value outside reverts.</summary>
    <Fact>
    Public Sub SimulatedValueLimits_DistanceAndLevelAddTheVirtualOffset()
        For Each l_Job As String In {"DistanceSimulation", "LevelSimulation"}
            Using l_Screen As New Screen(l_Job, Sub(h) h.Device.Item("ReferenceOffset") = "0.5")
                l_Screen.WaitReady()
                Assert.Equal("0.5", l_Screen.Find(Of TextBox)("tbx_LowerTransducerLimit").Text)
                Assert.Equal("12.5", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
                l_Screen.Enter("12.5")
                Assert.Equal("12.5", l_Screen.ValueText)
                ' The tank picture shows the value without the offset, and the offset beside it.
                Assert.Equal("12.000 m", l_Screen.Find(Of Label)("LabelResult").Text)
                l_Screen.Enter("12.6")
                Assert.Equal("12.5", l_Screen.ValueText)
                l_Screen.Enter("0.4")
                Assert.Equal("12.5", l_Screen.ValueText)
                l_Screen.Enter("0.5")
                Assert.Equal("0.5", l_Screen.ValueText)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Without the offset the device's limits hold as read, the offset on the device notwithstanding;
    ''' a value outside them is not sent while the simulation runs.
    ''' </summary>
    <Fact>
    Public Sub SimulatedValueLimits_WithoutOffsetTheDeviceLimitsHold()
        Using l_Screen As New Screen("ReflectionSimulation", Sub(h) h.Device.Item("ReferenceOffset") = "0.5")
            l_Screen.WaitReady()
            Assert.Equal("0", l_Screen.Find(Of TextBox)("tbx_LowerTransducerLimit").Text)
            l_Screen.Enter("100")
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 4) AndAlso l_Screen.Control.Enabled))
            l_Screen.SetValue("150")
            Assert.Equal("100", l_Screen.ValueText)
            l_Screen.SetValue("-0.1")
            Assert.Equal("100", l_Screen.ValueText)
            WaitFor(Function() False, 200)
            Assert.Equal({"100"}, Written(l_Screen.Host, "SimValue"))
        End Using
        Using l_Screen As New Screen("SensorValueSimulation", Sub(h) h.Device.Item("ReferenceOffset") = "0.5")
            l_Screen.WaitReady()
            Assert.Equal("0", l_Screen.Find(Of TextBox)("tbx_LowerTransducerLimit").Text)
            Assert.Equal("12", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
        End Using
    End Sub

    ''' <summary>
    ''' The converted value's limits need a valid table of the screen's conversion type with two
    ''' pairs at least; else the screen stays disabled without a message.
    ''' </summary>
    <Fact>
    Public Sub SimulatedValueLimits_ConversionTableOfAnotherTypeLeavesTheScreenDisabled()
        ' The device's table: a mass table, a volume table that is not valid, a volume table of one pair.
        Dim l_Tables As Action(Of DeviceConversionTable)() = {Sub(t) t.SetTable(6, 45, 61, 0, 0, 5, 500),
                                                              Sub(t) t.SetTable(5, 45, 43, 0, 0, 5, 0),
                                                              Sub(t) t.SetTable(5, 45, 43, 0, 0)}
        For Each l_Table As Action(Of DeviceConversionTable) In l_Tables
            Using l_Screen As New Screen("VolumeMassLengthSimulation", Sub(h) l_Table(h.Device.Behaviours.OfType(Of DeviceConversionTable)().Single()))
                WaitFor(Function() False, 300)
                Assert.False(l_Screen.Control.Enabled)
                Assert.Empty(l_Screen.Host.Environment.Messages)
            End Using
        Next
    End Sub

    ''' <summary>Closing a running simulation asks first: No keeps the screen, Yes stops the simulation.</summary>
    <Fact>
    Public Sub ClosingARunningSimulationAsksAndYesStopsIt()
        Using l_Screen As New Screen("SensorValueSimulation", Sub(h) h.Device.Item("SimVariableStatus_5") = "128")
            l_Screen.WaitReady()
            l_Screen.Host.Environment.Answers.Enqueue(DialogResult.No)
            l_Screen.Form.Close()
            Assert.True(l_Screen.Form.Visible)
            Assert.True(IsSimulated(l_Screen.Host, 5))
            l_Screen.Host.Environment.Answers.Enqueue(DialogResult.Yes)
            l_Screen.Form.Close()
            Assert.False(l_Screen.Form.Visible)
            l_Screen.Host.HandleQueuedAnswers()
            Assert.False(IsSimulated(l_Screen.Host, 5))
            Assert.Equal(0, l_Screen.Host.Arguments(0).IntValue)
            Assert.Equal(2, l_Screen.Host.Environment.Messages.Count)
        End Using
    End Sub

    ''' <summary>Yes to the closing question right after a Set: the Set is answered, then the stop is sent.</summary>
    <Theory>
    <InlineData("DistanceSimulation", 1)>
    <InlineData("SensorValueSimulation", 5)>
    <InlineData("VolumeMassLengthSimulation", 2)>
    Public Sub ClosingRightAfterASetStillStopsTheSimulation(ByVal a_Job As String, ByVal a_Code As Integer)
        Using l_Screen As New Screen(a_Job)
            l_Screen.WaitReady()
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, a_Code) AndAlso l_Screen.Control.Enabled))
            l_Screen.SetValue("3")
            l_Screen.Host.Environment.Answers.Enqueue(DialogResult.Yes)
            l_Screen.Form.Close()
            Assert.False(l_Screen.Form.Visible)
            l_Screen.Host.HandleQueuedAnswers()
            Assert.False(IsSimulated(l_Screen.Host, a_Code))
            Assert.False(l_Screen.Host.Device.IsConnected)
        End Using
    End Sub

    ''' <summary>
    ''' A failed read at the start leaves the screen disabled with the start-failed message; a failed
    ''' simulation write shows the communication message and leaves the screen usable, not active.
    ''' </summary>
    <Fact>
    Public Sub DeviceErrorsAreReportedAndLeaveTheSimulationInactive()
        Dim l_Failing As New FailingItem With {.Item = "SimProperties"}
        Using l_Screen As New Screen("LevelSimulation", Sub(h) h.Device.Behaviours.Add(l_Failing))
            Assert.True(WaitFor(Function() l_Screen.Host.Environment.Messages.Count = 1))
            Assert.StartsWith("Simulation: start failed: ", l_Screen.Host.Environment.Messages(0))
            Assert.False(l_Screen.Control.Enabled)
        End Using
        l_Failing.Item = "SimCommand"
        Using l_Screen As New Screen("LevelSimulation", Sub(h) h.Device.Behaviours.Add(l_Failing))
            l_Screen.WaitReady()
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() l_Screen.Host.Environment.Messages.Count = 2))
            Assert.StartsWith("Simulation: communication error: ", l_Screen.Host.Environment.Messages(1))
            Assert.True(WaitFor(Function() l_Screen.Control.Enabled))
            Assert.Equal("Simulation inactive", l_Screen.Find(Of Label)("lbl_SimStatus").Text)
        End Using
    End Sub

End Class
