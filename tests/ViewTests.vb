' The live tank views, the measurement page, the installation and quick setup pages, the current
' output chart and the device type selection, each started through its entry point as the host
' calls it and shown in the host's form.
Imports System.Reflection
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900
Imports JALDETO.GUI

Public Class ViewTests

    ''' <summary>Counts the items the device answers and answers an error for those in Failing.</summary>
    Private Class ReadWatch
        Implements IDeviceBehaviour

        Public ReadOnly Failing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private m_Reads As Integer

        Public ReadOnly Property Reads As Integer
            Get
                Return Threading.Volatile.Read(m_Reads)
            End Get
        End Property

        Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items As String(), ByVal a_Values As String()) Implements IDeviceBehaviour.AfterWrite
        End Sub

        Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
            Threading.Interlocked.Increment(m_Reads)
            SyncLock Failing
                Return If(Failing.Contains(a_Item), CByte(16), CByte(0))
            End SyncLock
        End Function
    End Class

    Private Shared ReadOnly LIQUID As Integer = Color.FromArgb(0, 92, 169).ToArgb()

    ''' <summary>A field of an object by name, also a private one of a base class.</summary>
    Private Shared Function Field(ByVal a_Object As Object, ByVal a_Name As String) As Object
        Dim l_Type As Type = a_Object.GetType()
        While l_Type IsNot Nothing
            Dim l_Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
            ' A WithEvents field is kept as "_" & its name.
            Dim l_Field As FieldInfo = If(l_Type.GetField(a_Name, l_Flags), l_Type.GetField("_" & a_Name, l_Flags))
            If l_Field IsNot Nothing Then
                Return l_Field.GetValue(a_Object)
            End If
            l_Type = l_Type.BaseType
        End While
        Throw New MissingFieldException(a_Object.GetType().Name, a_Name)
    End Function

    ''' <summary>Starts a job, shows its control in the host's form and returns both.</summary>
    Private Shared Function Show(ByVal a_Host As Host, ByVal a_Job As String, ByRef a_Form As Form) As CJaldetoAuxPrivateGUI
        Dim l_View As CJaldetoAuxPrivateGUI = CType(a_Host.Start(a_Job), CJaldetoAuxPrivateGUI)
        Assert.NotNull(l_View)
        a_Form = a_Host.CreateForm(l_View, a_Job)
        a_Form.Show()
        Return l_View
    End Function

    Private Shared Function Table(ByVal a_Host As Host) As DeviceConversionTable
        Return a_Host.Device.Behaviours.OfType(Of DeviceConversionTable)().Single()
    End Function

    Private Shared Function Watch(ByVal a_Host As Host) As ReadWatch
        Dim l_Watch As New ReadWatch()
        a_Host.Device.Behaviours.Add(l_Watch)
        Return l_Watch
    End Function

    ''' <summary>
    ''' The fill share the tank picture shows, in percent: the top of the liquid (2.6 pixels a
    ''' percent below y 146), counted down from the top for a distance view, up from the bottom for
    ''' a level view; -1 when nothing is filled.
    ''' </summary>
    Private Shared Function DrawnShare(ByVal a_View As Object, ByVal a_Level As Boolean) As Double
        Dim l_Picture As Bitmap = CType(CType(Field(Field(a_View, "m_TankVisualization"), "TankPictureBox"), PictureBox).Image, Bitmap)
        For y As Integer = 0 To l_Picture.Height - 1
            If l_Picture.GetPixel(100, y).ToArgb() = LIQUID Then
                Dim l_Share As Double = (y - 146) / 2.6
                Return If(a_Level, 100 - l_Share, l_Share)
            End If
        Next
        Return -1
    End Function

    Private Shared Function TankText(ByVal a_View As Object, ByVal a_Label As String) As String
        Return CType(Field(Field(a_View, "m_TankVisualization"), a_Label), Label).Text
    End Function

    ''' <summary>Waits until the view has drawn the share (within half a percent).</summary>
    Private Shared Function ShowsShare(ByVal a_View As Object, ByVal a_Level As Boolean, ByVal a_Share As Double) As Boolean
        Return WaitFor(Function() Math.Abs(DrawnShare(a_View, a_Level) - a_Share) < 0.5)
    End Function

    ''' <summary>Types a text into a host parameter control and leaves it.</summary>
    Private Shared Sub EditParameter(ByVal a_Control As Control, ByVal a_Text As String)
        Dim l_Box As TextBox = a_Control.Controls.OfType(Of TextBox)().Single()
        l_Box.Text = a_Text
        GetType(Control).GetMethod("OnValidated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l_Box, New Object() {EventArgs.Empty})
    End Sub

#Region "Tank views"

    <Fact>
    Public Sub TankViewDistance_DrawsTheDistanceBelowTheOffsetAsShareOfTheHeight()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("Distance") = "4"
        l_Host.Device.Item("ReferenceOffset") = "1"
        l_Host.Device.Item("TankHeight") = "6"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "TankViewDistance", l_Form)
        Assert.True(ShowsShare(l_View, False, 50))
        Assert.Equal("4.000 m", TankText(l_View, "LabelLevelOrDistance"))
        Assert.Equal("Good", TankText(l_View, "LabelStatus"))
        Assert.Equal(1, l_Host.Arguments(0).IntValue)
        l_Form.Close()
        Assert.Equal(0, l_Host.Arguments(0).IntValue)
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub TankViewLevel_DrawsTheLevelAboveTheBottomOffsetAsShareOfTheHeight()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("Level") = "3"
        l_Host.Device.Item("TankBottomOffset") = "0.5"
        l_Host.Device.Item("TankHeight") = "5"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "TankViewLevel", l_Form)
        Assert.True(ShowsShare(l_View, True, 50))
        Assert.Equal("3.000 m", TankText(l_View, "LabelLevelOrDistance"))
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub TankViewSensorValue_DrawsTheSensorValueAsShareOfTheHeight()
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("SensorValue") = "2.5"
        l_Host.Device.Item("TankHeight") = "10"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "TankViewSensorValue", l_Form)
        Assert.True(ShowsShare(l_View, False, 25))
        Assert.Equal("2.500 m", TankText(l_View, "LabelLevelOrDistance"))
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub TankViewVolumeMassLinLevel_DrawsTheValueAsShareOfTheTablesLastPair()
        Dim l_Host As Host = NewHost()
        ' The device's table (pairs 0, 20, 50); the host data's volume is 12.5.
        Table(l_Host).SetTable(5, 45, 43, 0, 0, 2, 20, 5, 50)
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "TankViewVolumeMassLinLevel", l_Form)
        Assert.True(ShowsShare(l_View, True, 25))
        Assert.Equal("12.50 m³", TankText(l_View, "LabelLevelOrDistance"))
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub TankViewUllageVolumeMassLinDistance_DrawsTheValueAsShareOfThePairCountsLastPair()
        Dim l_Host As Host = NewHost()
        ' Two pairs in use of the 50 the view is given: the second one (20) is the maximum.
        Table(l_Host).SetTable(5, 45, 43, 0, 0, 2, 20)
        l_Host.Device.Item("UllageVolume") = "5"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "TankViewUllageVolumeMassLinDistance", l_Form)
        Assert.True(ShowsShare(l_View, False, 25))
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Theory>
    <InlineData("TankViewDistance", False)>
    <InlineData("TankViewLevel", True)>
    <InlineData("TankViewSensorValue", False)>
    Public Sub TankViews_ATankHeightOf0DrawsAShareOf0(ByVal a_Job As String, ByVal a_Level As Boolean)
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("TankHeight") = "0"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, a_Job, l_Form)
        Assert.True(ShowsShare(l_View, a_Level, 0))
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Theory>
    <InlineData("TankViewVolumeMassLinLevel", True)>
    <InlineData("TankViewUllageVolumeMassLinDistance", False)>
    Public Sub TableViews_WithoutAValidTableTheMaximumIs0AndTheShare0(ByVal a_Job As String, ByVal a_Level As Boolean)
        Dim l_Host As Host = NewHost()
        Dim l_Watch As ReadWatch = Watch(l_Host)
        ' Two pairs whose conversion values don't rise: the device calls the table not valid.
        Table(l_Host).SetTable(5, 45, 43, 0, 0, 5, 0)
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, a_Job, l_Form)
        ' Step 1 and step 2 read, then the view waits for its retry: the last pair is never read.
        Assert.True(WaitFor(Function() l_Watch.Reads >= 8 AndAlso DrawnShare(l_View, a_Level) >= 0))
        Assert.Equal(0, DrawnShare(l_View, a_Level), 1)
        Assert.True(CType(Field(l_View, "m_CommErrorRetryTimer"), Timers.Timer).Enabled)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Theory>
    <InlineData("TankViewDistance")>
    <InlineData("TankViewLevel")>
    <InlineData("TankViewSensorValue")>
    <InlineData("TankViewVolumeMassLinLevel")>
    <InlineData("TankViewUllageVolumeMassLinDistance")>
    Public Sub TankViews_AFailedReadShowsDashes_ClosingStopsTheReadsAndTheRetry(ByVal a_Job As String)
        Dim l_Host As Host = NewHost()
        Dim l_Watch As ReadWatch = Watch(l_Host)
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, a_Job, l_Form)
        Assert.True(WaitFor(Function() l_Watch.Reads > 30 AndAlso TankText(l_View, "LabelStatus") = "Good"))
        SyncLock l_Watch.Failing
            l_Watch.Failing.Add("DeviceTypeIndex")
        End SyncLock
        Assert.True(WaitFor(Function() TankText(l_View, "LabelStatus") = "---"))
        Dim l_Timer As Timers.Timer = CType(Field(l_View, "m_CommErrorRetryTimer"), Timers.Timer)
        Assert.True(l_Timer.Enabled)
        l_Form.Close()
        Dim l_ReadsAtClose As Integer = l_Watch.Reads
        Assert.False(l_Timer.Enabled)
        WaitFor(Function() False, 300)
        Assert.Equal(l_ReadsAtClose, l_Watch.Reads)
        Assert.Equal(0, l_Host.Arguments(0).IntValue)
        l_Form.Dispose()
    End Sub

    <Theory>
    <InlineData("TankViewDistance")>
    <InlineData("TankViewLevel")>
    <InlineData("TankViewSensorValue")>
    <InlineData("TankViewVolumeMassLinLevel")>
    <InlineData("TankViewUllageVolumeMassLinDistance")>
    Public Sub TankViews_ClosingOfflineStopsTheRetryAndEndsTheSuppression(ByVal a_Job As String)
        Dim l_Host As Host = NewHost(False)
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, a_Job, l_Form)
        Assert.Equal(1, l_Host.Arguments(0).IntValue)
        l_Form.Close()
        Assert.False(CType(Field(l_View, "m_CommErrorRetryTimer"), Timers.Timer).Enabled)
        Assert.Equal(0, l_Host.Arguments(0).IntValue)
        l_Form.Dispose()
    End Sub

#End Region

#Region "Measurement page"

    <Theory>
    <InlineData("MeasurementDefault", True)>
    <InlineData("MeasurementDefault#NoBar", False)>
    Public Sub MeasurementDefault_ShowsTheLiveValueRangeAndQuality_TheBarWhenAsked(ByVal a_Job As String, ByVal a_Bar As Boolean)
        Dim l_Host As Host = NewHost()
        l_Host.Device.Item("Level") = "4.25"
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, a_Job, l_Form)
        Dim l_ValueBox As TextBox = CType(Field(Field(l_View, "CParameterControl1"), "m_ValueBox"), TextBox)
        Assert.True(WaitFor(Function() l_ValueBox.Text = "4.250" AndAlso l_Host.Arguments(0).IntValue > 2))
        l_Host.Device.Item("Level") = "5.5"
        Assert.True(WaitFor(Function() l_ValueBox.Text = "5.500"))
        Assert.Equal("10.000", CType(Field(Field(l_View, "CParameterControl3"), "m_ValueBox"), TextBox).Text)
        Assert.Equal("85", CType(Field(Field(l_View, "CParameterControl4"), "m_ValueBox"), TextBox).Text)
        Dim l_Bar As JALDETO.GUI.Controls.CJaldetoValueBar = CType(Field(l_View, "ValueBar"), JALDETO.GUI.Controls.CJaldetoValueBar)
        Assert.Equal(a_Bar, l_Bar.Visible)
        Assert.Equal(5.5, l_Bar.Value)
        Assert.Equal(10.0, l_Bar.ScaleMax)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub MeasurementDefault_AReadErrorStopsTheLoop()
        Dim l_Host As Host = NewHost()
        Dim l_Watch As ReadWatch = Watch(l_Host)
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "MeasurementDefault", l_Form)
        Assert.True(WaitFor(Function() l_Host.Arguments(0).IntValue > 2))
        SyncLock l_Watch.Failing
            l_Watch.Failing.Add("SignalQuality")
        End SyncLock
        Assert.True(WaitFor(Function() l_Host.Environment.Messages.Count > 0))
        Dim l_Reads As Integer = l_Watch.Reads
        Dim l_Counter As Integer = l_Host.Arguments(0).IntValue
        WaitFor(Function() False, 300)
        Assert.Equal(l_Reads, l_Watch.Reads)
        Assert.Equal(l_Counter, l_Host.Arguments(0).IntValue)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

#End Region

#Region "Installation and quick setup"

    <Fact>
    Public Sub InstallParameters_ControlsEditTheHostsParametersByID_TheSketchFollowsTheTankAndDeviceType()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "InstallParameters", l_Form)
        Dim l_HeightBox As TextBox = CType(Field(l_View, "ParameterControlTanmkHeight"), Control).Controls.OfType(Of TextBox)().Single()
        Assert.Equal("12", l_HeightBox.Text)
        EditParameter(CType(Field(l_View, "ParameterControlTanmkHeight"), Control), "15.5")
        Assert.Equal("15.5", l_Host.Parameter("1711").Value)

        Dim l_Stillwell As Label = CType(Field(l_View, "m_Label_C1_3"), Label)
        Assert.False(l_Stillwell.Visible)
        EditParameter(CType(Field(l_View, "ParameterControl_TankType"), Control), "3")
        Assert.Equal(3, l_Host.Parameter("1858").IntValue)
        Assert.True(l_Stillwell.Visible)

        l_Host.Parameter("3008").IntValue = 6
        l_Host.DataModelChanged()
        Assert.Equal("C1.2 (hmax)", CType(Field(l_View, "m_Label_C1_2"), Label).Text)
        Assert.False(l_Stillwell.Visible)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub QuickSetup_ControlsEditTheHostsParametersByID_TheSketchFollowsTheTankType()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "QuickSetup", l_Form)
        Dim l_TankHeight As Label = CType(Field(l_View, "m_Label_C1_2"), Label)
        Dim l_StillwellHeight As Label = CType(Field(l_View, "m_Label_C1_3"), Label)
        Assert.True(l_TankHeight.Visible)
        Assert.False(l_StillwellHeight.Visible)
        EditParameter(CType(Field(l_View, "ParameterControlStilwellHeight"), Control), "9")
        Assert.Equal("9", l_Host.Parameter("1857").Value)
        EditParameter(CType(Field(l_View, "ParameterControl_TankType"), Control), "3")
        Assert.False(l_TankHeight.Visible)
        Assert.True(l_StillwellHeight.Visible)
        Assert.True(CType(Field(l_View, "m_Label_C1_4"), Label).Visible)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

#End Region

#Region "Current output and device type"

    <Theory>
    <InlineData(2, 1, 20.0, 4.0, 3.6)>
    <InlineData(0, 0, 4.0, 20.0, 22.0)>
    <InlineData(3, 251, 20.0, 4.0, -1.0)>
    Public Sub ViewCurrentOutputSettings_DrawsTheRampAndTheErrorCurrentOfItsCodes(ByVal a_Ramp As Integer, ByVal a_ErrorFunction As Integer, ByVal a_AtMin As Double, ByVal a_AtMax As Double, ByVal a_ErrorCurrent As Double)
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("3051").IntValue = a_Ramp
        l_Host.Parameter("3052").IntValue = a_ErrorFunction
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "ViewCurrentOutputSettings", l_Form)
        Dim l_Chart As CommonCtrls.Controls.CCurrentOutputSettings = CType(Field(l_View, "CCurrentOutputSettings1"), CommonCtrls.Controls.CCurrentOutputSettings)
        Assert.Equal(0.0, l_Chart.RangeMin)
        Assert.Equal(10.0, l_Chart.RangeMax)
        Assert.Equal("[m]", l_Chart.TextXAxis)
        Assert.Equal(a_AtMin, l_Chart.CurrentMin)
        Assert.Equal(a_AtMax, l_Chart.CurrentMax)
        Assert.Equal(a_ErrorCurrent >= 0, l_Chart.ErrorCurrentVisible)
        If a_ErrorCurrent >= 0 Then
            Assert.Equal(a_ErrorCurrent, l_Chart.ErrorCurrent)
        End If
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub ViewCurrentOutputSettings_TheRangeControlsEditTheRange_TheChartFollowsTheHostsUpdate()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "ViewCurrentOutputSettings", l_Form)
        Dim l_Panel As Control = CType(Field(l_View, "pnl_CurrentOutput"), Control)
        Dim l_Controls = l_Panel.Controls.OfType(Of IKS.DTM.GUI.ParameterControl.ParameterControl)().ToList()
        Assert.Equal({"3041", "3042"}, l_Controls.Select(Function(c) c.ParameterId).ToArray())
        EditParameter(l_Controls(1), "20")
        Assert.Equal("20", l_Host.Parameter("3042").Value)
        Assert.Equal(20.0, CType(Field(l_View, "CCurrentOutputSettings1"), CommonCtrls.Controls.CCurrentOutputSettings).RangeMax)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

    <Fact>
    Public Sub DeviceTypeSelection_ListsTheHostsTypes_YesWritesTheListPositionAndUpdates_NoChangesNothing()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Nothing
        Dim l_View = Show(l_Host, "DeviceTypeSelection", l_Form)
        Dim l_Updates As Integer = 0
        AddHandler l_View.UpdateDataFromExternalControl, Sub(s, e) l_Updates += 1
        Dim l_NewType As ComboBox = CType(Field(l_View, "ComboBoxNewDeviceType"), ComboBox)
        Dim l_Button As Button = CType(Field(l_View, "ButtonChangeDeviceType"), Button)
        Assert.Equal(7, l_NewType.Items.Count)
        Assert.Equal("24 GHz solids", CType(l_NewType.Items(2), ComboBoxItem).text)

        l_NewType.SelectedIndex = 2
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        l_Button.PerformClick()
        WaitFor(Function() False, 100)
        Assert.Equal(0, l_Host.Arguments(0).IntValue)
        Assert.Equal(0, l_Updates)
        Assert.True(l_Button.Enabled)

        l_Host.Environment.Answers.Enqueue(DialogResult.Yes)
        l_Button.PerformClick()
        Assert.Equal(2, l_Host.Arguments(0).IntValue)
        Assert.True(WaitFor(Function() l_Updates = 1 AndAlso l_Button.Enabled))
        Assert.Equal(2, CType(Field(l_View, "ComboBoxCurrentDeviceType"), ComboBox).SelectedIndex)
        Assert.Equal(2, l_Host.Environment.Messages.Count)
        l_Form.Close()
        l_Form.Dispose()
    End Sub

#End Region

End Class
