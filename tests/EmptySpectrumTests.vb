' The empty spectrum recording (RecordEmptySpectrum, RecordEmptySpectrumV2) through its entry points,
' against the device stand-in's recording function and block transfer.
Imports System.Reflection
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class EmptySpectrumTests

    Private Const ID_INTERLOCK As String = "7021"
    Private Const SCALING As Double = 0.05

    ''' <summary>A scripted host whose device records for a short while; the messages are answered in this order.</summary>
    Private Shared Function NewRecordingHost(ByVal ParamArray a_Answers As DialogResult()) As Host
        Dim l_Host As Host = NewHost()
        l_Host.Device.Behaviours.OfType(Of DeviceRecording)().Single().RecordingTime = 0.2
        For Each l_Answer As DialogResult In a_Answers
            l_Host.Environment.Answers.Enqueue(l_Answer)
        Next
        Return l_Host
    End Function

    ''' <summary>A control's Friend WithEvents field (a property of its class or a base class).</summary>
    Private Shared Function Field(Of T)(ByVal a_Control As Object, ByVal a_Name As String) As T
        Dim l_Type As Type = a_Control.GetType()
        While l_Type IsNot Nothing
            Dim l_Property As PropertyInfo = l_Type.GetProperty(a_Name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If l_Property IsNot Nothing Then
                Return CType(l_Property.GetValue(a_Control, Nothing), T)
            End If
            l_Type = l_Type.BaseType
        End While
        Throw New MissingMemberException(a_Control.GetType().Name, a_Name)
    End Function

    ''' <summary>The screen's empty spectrum chart (its X scroll maximum is the chart's maximum height).</summary>
    Private Shared Function Chart(ByVal a_Screen As Control) As C1.Win.C1Chart.C1Chart
        Dim l_Panel As Panel = Field(Of Panel)(a_Screen, "PanelEmptySpectrum")
        Return Field(Of C1.Win.C1Chart.C1Chart)(l_Panel.Controls(0), "Chart1")
    End Function

    Private Shared Function Amplitudes(ByVal a_Chart As C1.Win.C1Chart.C1Chart) As Double()
        Dim l_Series As C1.Win.C1Chart.ChartDataSeries = a_Chart.ChartGroups(0).ChartData.SeriesList(0)
        Return Enumerable.Range(0, l_Series.Y.Length).Select(Function(i) CDbl(l_Series.Y(i))).ToArray()
    End Function

    ''' <summary>The function writes in order: "code/step" of each write of the function items.</summary>
    Private Shared Function FunctionSteps(ByVal a_Device As DeviceStandIn) As String()
        Dim l_Steps As New List(Of String)
        Dim l_Code As String = ""
        For Each l_Line As String In a_Device.WriteLog
            If l_Line.StartsWith(DeviceRecording.ITEM_CODE & "=") Then
                l_Code = l_Line.Substring(DeviceRecording.ITEM_CODE.Length + 1)
            ElseIf l_Line.StartsWith(DeviceRecording.ITEM_STEP & "=") Then
                l_Steps.Add(l_Code & "/" & l_Line.Substring(DeviceRecording.ITEM_STEP.Length + 1))
            End If
        Next
        Return l_Steps.ToArray()
    End Function

    <Fact>
    Public Sub RecordEmptySpectrum_RecordsPreviewsOnPort127AndAccepts()
        Dim h As Host = NewRecordingHost(DialogResult.Yes, DialogResult.Yes)
        Dim l_Screen As Control = CType(h.Start("RecordEmptySpectrum"), Control)
        Using f As Form = h.CreateForm(CType(l_Screen, DTMLib.Interfaces.IExternGUIControl), "RecordEmptySpectrum")
            f.Show()
            Field(Of Button)(l_Screen, "Button_StartRecording").PerformClick()
            Dim l_Done As Label = Field(Of Label)(l_Screen, "LabelComDone")
            Assert.True(WaitFor(Function() l_Done.Visible, 10000), String.Join(" | ", h.Environment.Messages))

            Assert.Equal({"7/1", "7/2", "7/3", "251/251"}, FunctionSteps(h.Device))
            Dim l_Log As List(Of String) = h.Device.WriteLog
            Assert.True(l_Log.IndexOf("ESR_RecordingType=3") > l_Log.IndexOf("ESR_FunctionStep=1"))
            Assert.True(l_Log.IndexOf("ESR_RecordingType=3") < l_Log.IndexOf("ESR_FunctionStep=2"))
            Assert.Contains("ESR_PartialDistance=6", l_Log)
            Assert.True(l_Log.LastIndexOf("ESR_EmptySpectrumEnabled=1") < l_Log.IndexOf("ESR_FunctionStep=3"))
            Assert.Equal("1", h.Device.Item("ESR_EmptySpectrumEnabled"))
            Assert.Equal("1", Field(Of Control)(l_Screen, "ParameterControl2").Controls.OfType(Of TextBox)().Single().Text)
            Assert.False(Field(Of Label)(l_Screen, "LabelComDoneRejected").Visible)

            ' The preview: the device's 1024 counts (type 3: partial, average; the echo at 5 m) as √count · scaling.
            Dim l_Counts As UInteger() = h.Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single().EmptySpectrum()
            Dim l_Chart As C1.Win.C1Chart.C1Chart = Chart(l_Screen)
            Assert.Equal(6.0, l_Chart.ChartArea.AxisX.ScrollBar.Max, 6)
            Dim l_Drawn As Double() = Amplitudes(l_Chart)
            Assert.Equal(1024, l_Drawn.Length)
            Assert.Equal(250, Array.IndexOf(l_Drawn, l_Drawn.Max()))
            Assert.Equal(Math.Sqrt(l_Counts(250)) * SCALING, l_Drawn(250), 6)
            Assert.Equal(0.0, l_Drawn(350))
            f.Close()
        End Using
        Assert.Equal("1", h.Parameter("1664").Value)
    End Sub

    ''' <summary>The screen's fields (the fixed IDs 1933 and 1929) edit the values the recording writes.</summary>
    <Fact>
    Public Sub RecordEmptySpectrum_TheScreensFieldsEditTheValuesTheRecordingWrites()
        Dim h As Host = NewRecordingHost(DialogResult.Yes, DialogResult.Yes)
        Dim l_Screen As Control = CType(h.Start("RecordEmptySpectrum"), Control)
        Using f As Form = h.CreateForm(CType(l_Screen, DTMLib.Interfaces.IExternGUIControl), "RecordEmptySpectrum")
            f.Show()
            For Each l_Edit As String() In {New String() {"ParameterControl1", "4"}, New String() {"ParameterControlEmptySpectrumType", "2"}}
                Dim l_Box As TextBox = Field(Of Control)(l_Screen, l_Edit(0)).Controls.OfType(Of TextBox)().Single()
                l_Box.Text = l_Edit(1)
                GetType(Control).GetMethod("OnValidated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l_Box, New Object() {EventArgs.Empty})
            Next
            Field(Of Button)(l_Screen, "Button_StartRecording").PerformClick()
            Assert.True(WaitFor(Function() Field(Of Label)(l_Screen, "LabelComDone").Visible, 10000), String.Join(" | ", h.Environment.Messages))
            Assert.Contains("ESR_PartialDistance=4", h.Device.WriteLog)
            Assert.Contains("ESR_RecordingType=2", h.Device.WriteLog)
            f.Close()
        End Using
    End Sub

    ''' <summary>Shows V2 with reference offset 0.2 and tank height 12 and waits for its initial read.</summary>
    Private Shared Function ShowV2(ByVal h As Host, ByRef a_Form As Form) As Control
        h.Device.Item("ReferenceOffset") = "0.2"
        h.Device.Item("TankHeight") = "12"
        Dim l_Screen As Control = CType(h.Start("RecordEmptySpectrumV2"), Control)
        a_Form = h.CreateForm(CType(l_Screen, DTMLib.Interfaces.IExternGUIControl), "RecordEmptySpectrumV2")
        a_Form.Show()
        Dim l_Start As Button = Field(Of Button)(l_Screen, "Button_StartRecording")
        Assert.True(WaitFor(Function() l_Start.Enabled))
        Return l_Screen
    End Function

    ''' <summary>Without private dialogs the recording is accepted without asking, the function ends and the interlock is free.</summary>
    <Theory>
    <InlineData("RecordEmptySpectrum")>
    <InlineData("RecordEmptySpectrumV2")>
    Public Sub WithoutPrivateDialogs_TheRecordingIsAcceptedAndEnds(ByVal a_Job As String)
        Dim h As Host = NewRecordingHost()
        h.Environment.DialogsEnabled = False
        Dim f As Form = Nothing
        Dim l_Screen As Control
        If a_Job = "RecordEmptySpectrumV2" Then
            l_Screen = ShowV2(h, f)
        Else
            l_Screen = CType(h.Start(a_Job), Control)
            f = h.CreateForm(CType(l_Screen, DTMLib.Interfaces.IExternGUIControl), a_Job)
            f.Show()
        End If
        Using f
            Field(Of Button)(l_Screen, "Button_StartRecording").PerformClick()
            Assert.True(WaitFor(Function() Field(Of Label)(l_Screen, "LabelComDone").Visible, 10000), String.Join(" | ", h.Device.WriteLog))
            Assert.Equal({"7/1", "7/2", "7/3", "251/251"}, FunctionSteps(h.Device))
            Assert.Equal("1", h.Device.Item("ESR_EmptySpectrumEnabled"))
            Assert.Equal("0", h.Parameter(ID_INTERLOCK).Value)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RecordEmptySpectrumV2_Type2_PreviewsOnPort132AndRejects()
        Dim h As Host = NewRecordingHost(DialogResult.Yes, DialogResult.No)
        ' The echo at 3 m lies within the partial distance.
        h.Device.Item("Distance") = "3"
        Dim f As Form = Nothing
        Dim l_Screen As Control = ShowV2(h, f)
        Using f
            Field(Of ComboBox)(l_Screen, "ComboBoxEmptySpectrumType").SelectedIndex = 2
            Field(Of TextBox)(l_Screen, "TextBoxDoublePartialDistance").Text = "4.0"
            Field(Of Button)(l_Screen, "Button_StartRecording").PerformClick()
            Assert.True(WaitFor(Function() h.Parameter(ID_INTERLOCK).Value = "1"))
            Dim l_Rejected As Label = Field(Of Label)(l_Screen, "LabelComDoneRejected")
            Assert.True(WaitFor(Function() l_Rejected.Visible, 10000), String.Join(" | ", h.Environment.Messages))

            Dim l_Log As List(Of String) = h.Device.WriteLog
            Assert.Equal({"7/1", "7/2", "251/251"}, FunctionSteps(h.Device))
            Assert.Equal({"ESR_RecordingUnit=17709", "ESR_PartialDistance=4", "ESR_RecordingType=2"}, l_Log.Where(Function(a_Line) a_Line.StartsWith("ESR_Recording") OrElse a_Line.StartsWith("ESR_Partial")))
            Assert.DoesNotContain("ESR_EmptySpectrumEnabled=1", l_Log)
            Assert.False(Field(Of Label)(l_Screen, "LabelComDone").Visible)
            Assert.Equal("0", h.Parameter(ID_INTERLOCK).Value)

            ' The preview: the packets unpacked into 1024 lines, the echo at 3 m (line 150), nothing beyond 4 m.
            Dim l_Chart As C1.Win.C1Chart.C1Chart = Chart(l_Screen)
            Assert.Equal(4.4, l_Chart.ChartArea.AxisX.ScrollBar.Max, 6)
            Dim l_Drawn As Double() = Amplitudes(l_Chart)
            Assert.Equal(1024, l_Drawn.Length)
            Assert.Equal(150, Array.IndexOf(l_Drawn, l_Drawn.Max()))
            Dim l_Counts As UInteger() = h.Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single().EmptySpectrum()
            Assert.Equal(Math.Sqrt(l_Counts(150)) * SCALING, l_Drawn(150), 6)
            Assert.Equal(0.0, l_Drawn(10))
            Assert.True(l_Drawn.Skip(201).All(Function(a_Value) a_Value = 0))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub BlockTransferErrorResponse_EndsThePreview_V2ReleasesTheInterlock()
        ' A device without the block transfer answers its items with response code 2 (invalid selection).
        Dim h As Host = NewRecordingHost(DialogResult.Yes)
        h.Device.Behaviours.RemoveAll(Function(a_Behaviour) TypeOf a_Behaviour Is DeviceBlockTransfer)
        Dim l_Screen As Control = CType(h.Start("RecordEmptySpectrum"), Control)
        Using f As Form = h.CreateForm(CType(l_Screen, DTMLib.Interfaces.IExternGUIControl), "RecordEmptySpectrum")
            f.Show()
            Field(Of Button)(l_Screen, "Button_StartRecording").PerformClick()
            Assert.True(WaitFor(Function() h.Environment.Messages.Contains(": Error: BT_ErrorOpenPort"), 10000), String.Join(" | ", h.Environment.Messages))
            Assert.DoesNotContain("ESR_FunctionStep=3", h.Device.WriteLog)
            f.Close()
        End Using

        h = NewRecordingHost(DialogResult.Yes)
        h.Device.Behaviours.RemoveAll(Function(a_Behaviour) TypeOf a_Behaviour Is DeviceBlockTransfer)
        Dim f2 As Form = Nothing
        l_Screen = ShowV2(h, f2)
        Using f2
            Dim l_Start As Button = Field(Of Button)(l_Screen, "Button_StartRecording")
            l_Start.PerformClick()
            Assert.True(WaitFor(Function() h.Environment.Messages.Count = 3 AndAlso l_Start.Enabled, 10000), String.Join(" | ", h.Environment.Messages))
            Assert.Equal(": The device did not answer in time.", h.Environment.Messages(1))
            Assert.Equal(": Error: BT_ErrorOpenPort", h.Environment.Messages(2))
            Assert.Equal("0", h.Parameter(ID_INTERLOCK).Value)
            Assert.DoesNotContain("ESR_FunctionStep=3", h.Device.WriteLog)
            f2.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RecordEmptySpectrumV2_InterlockHeldByAnother_StartsNothing()
        Dim h1 As Host = NewRecordingHost(DialogResult.No, DialogResult.No)
        h1.Device.Behaviours.OfType(Of DeviceRecording)().Single().RecordingTime = 0.5
        Dim h2 As Host = NewRecordingHost()
        Dim f1 As Form = Nothing
        Dim f2 As Form = Nothing
        Dim l_Screen1 As Control = ShowV2(h1, f1)
        Dim l_Screen2 As Control = ShowV2(h2, f2)
        Using f1
            Using f2
                Field(Of Button)(l_Screen1, "Button_StartRecording").PerformClick()
                Assert.True(WaitFor(Function() h1.Parameter(ID_INTERLOCK).Value = "1"))
                Field(Of Button)(l_Screen2, "Button_StartRecording").PerformClick()
                Dim l_Overall As ProgressBar = Field(Of ProgressBar)(l_Screen2, "ProgressBarOverallProgress")
                Assert.True(WaitFor(Function() Not l_Overall.Visible))
                Assert.Empty(h2.Device.WriteLog)
                Assert.Equal("0", h2.Parameter(ID_INTERLOCK).Value)

                Dim l_Rejected As Label = Field(Of Label)(l_Screen1, "LabelComDoneRejected")
                Assert.True(WaitFor(Function() l_Rejected.Visible, 10000), String.Join(" | ", h1.Environment.Messages))
                Assert.Equal("0", h1.Parameter(ID_INTERLOCK).Value)
                f2.Close()
                f1.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RecordEmptySpectrumV2_PartialDistanceOutsideTheTank_IsRefusedAndNothingIsSent()
        Dim h As Host = NewRecordingHost()
        Dim f As Form = Nothing
        Dim l_Screen As Control = ShowV2(h, f)
        Using f
            Field(Of ComboBox)(l_Screen, "ComboBoxEmptySpectrumType").SelectedIndex = 2
            Dim l_Distance As TextBox = Field(Of TextBox)(l_Screen, "TextBoxDoublePartialDistance")
            Dim l_Start As Button = Field(Of Button)(l_Screen, "Button_StartRecording")
            l_Distance.Text = "-1"
            l_Start.PerformClick()
            l_Distance.Text = "12.5"
            l_Start.PerformClick()
            WaitFor(Function() False, 300)
            Assert.Equal({": The partial distance must be at least 0.2 m", ": The partial distance must be at most 12.2 m"}, h.Environment.Messages)
            Assert.Empty(h.Device.WriteLog)
            Assert.Equal("0", h.Parameter(ID_INTERLOCK).Value)
            f.Close()
        End Using
    End Sub

End Class
