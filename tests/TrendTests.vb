' The trend recorder's jobs as the trend host stand-in (TrendHost) joins the project's
' classes: CPVCCommunicator reads data sets from the device stand-in, the trend controls made by class
' name show them, CPVCLoadSave saves and loads them.
Imports System.IO
Imports System.Reflection
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class TrendTests

    ''' <summary>A trend host on a scripted host stand-in, its window shown (a_Setup runs on the host before).</summary>
    Private Shared Function NewTrend(Optional ByVal a_Setup As Action(Of Host) = Nothing, Optional ByVal a_Online As Boolean = True) As TrendHost
        Dim l_Host As Host = NewHost(a_Online)
        If a_Setup IsNot Nothing Then
            a_Setup(l_Host)
        End If
        Dim l_Trend As New TrendHost(l_Host) With {.Interval = 20}
        l_Trend.Window.Show()
        Return l_Trend
    End Function

    ''' <summary>
    ''' Makes the device's one conversion table (the table screens' DeviceConversionTable) a table of
    ''' the type covering the tank: level 0, 3, 6, 9, 12 m -> 0, 2000, 6000, 10000, 12000 (length unit
    ''' m, the value in a_Unit, a plain HART code as the table screens write it).
    ''' </summary>
    Private Shared Sub SetTable(ByVal a_Host As Host, ByVal a_Type As Integer, ByVal a_Unit As Integer)
        a_Host.Device.Behaviours.OfType(Of DeviceConversionTable)().Single().SetTable(a_Type, 45, a_Unit, 0, 0, 3, 2000, 6, 6000, 9, 10000, 12, 12000)
    End Sub

    ''' <summary>Records until a_Count data sets are there.</summary>
    Private Shared Sub Record(ByVal a_Trend As TrendHost, ByVal a_Count As Integer)
        a_Trend.StartRecording()
        Assert.True(WaitFor(Function() a_Trend.DataSets.Count >= a_Count, 10000), "data sets: " & a_Trend.DataSets.Count & " " & String.Join(",", a_Trend.CommErrors))
        a_Trend.StopRecording()
    End Sub

    Private Shared Function Sets(ByVal a_Trend As TrendHost) As CTrendData()
        Return a_Trend.DataSets.Cast(Of CTrendData)().ToArray()
    End Function

    ''' <summary>A field or property of an object by name, from its class or a base class (public or not).</summary>
    Private Shared Function Member(ByVal a_Object As Object, ByVal a_Name As String) As Object
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim l_Type As Type = a_Object.GetType()
        While l_Type IsNot Nothing
            Dim l_Field As FieldInfo = l_Type.GetField(a_Name, FLAGS Or BindingFlags.DeclaredOnly)
            If l_Field IsNot Nothing Then
                Return l_Field.GetValue(a_Object)
            End If
            Dim l_Property As PropertyInfo = l_Type.GetProperty(a_Name, FLAGS Or BindingFlags.DeclaredOnly)
            If l_Property IsNot Nothing Then
                Return l_Property.GetValue(a_Object, Nothing)
            End If
            l_Type = l_Type.BaseType
        End While
        Throw New MissingMemberException(a_Object.GetType().Name, a_Name)
    End Function

    Private Shared Function Values(ByVal a_Array As C1.Win.C1Chart.ChartDataArray) As Double()
        Return Enumerable.Range(0, a_Array.Length).Select(Function(i) CDbl(a_Array(i))).ToArray()
    End Function

    ''' <summary>A series of a trend control's chart (CTrendCurve / CTrendCurveTwoYAxis in m_TrendCtrl).</summary>
    Private Shared Function Series(ByVal a_Trend As TrendHost, ByVal a_Class As String, Optional ByVal a_Group As Integer = 0, Optional ByVal a_Series As Integer = 0) As C1.Win.C1Chart.ChartDataSeries
        Dim l_Chart As C1.Win.C1Chart.C1Chart = CType(Member(Member(a_Trend.TrendControls(a_Class), "m_TrendCtrl"), "Chart"), C1.Win.C1Chart.C1Chart)
        Return l_Chart.ChartGroups(a_Group).ChartData.SeriesList(a_Series)
    End Function

    ''' <summary>The values of a series of a trend control's chart.</summary>
    Private Shared Function Trend(ByVal a_Trend As TrendHost, ByVal a_Class As String, Optional ByVal a_Group As Integer = 0, Optional ByVal a_Series As Integer = 0) As Double()
        Return Values(Series(a_Trend, a_Class, a_Group, a_Series).Y)
    End Function

    ''' <summary>Picks a colour on the config page of a trend control (its ConfigControl), as a user does.</summary>
    Private Shared Sub PickColor(ByVal a_Trend As TrendHost, ByVal a_Class As String, ByVal a_Picker As String, ByVal a_Color As Color)
        CType(a_Trend.TrendControls(a_Class).ConfigControl.Controls.Find(a_Picker, True)(0), CColorPicker).SelectedColor = a_Color
    End Sub

    ''' <summary>The drawn values of a spectrum or time signal display.</summary>
    Private Shared Function Drawn(ByVal a_Trend As TrendHost, ByVal a_Class As String) As Double()
        Return Values(CType(Member(Member(a_Trend.TrendControls(a_Class), "m_SpectrumSeries"), "Y"), C1.Win.C1Chart.ChartDataArray))
    End Function

    Private Shared Function Last(ByVal a_Values As Double(), ByVal a_Count As Integer) As Double()
        Return a_Values.Skip(a_Values.Length - a_Count).ToArray()
    End Function

    Private Shared Sub AssertClose(ByVal a_Expected As IEnumerable(Of Double), ByVal a_Actual As IEnumerable(Of Double), Optional ByVal a_What As String = "")
        Dim l_Expected As Double() = a_Expected.ToArray()
        Dim l_Actual As Double() = a_Actual.ToArray()
        Assert.True(l_Expected.Length = l_Actual.Length AndAlso l_Expected.Zip(l_Actual, Function(e, a) Math.Abs(e - a) <= 0.000001 * Math.Max(1, Math.Abs(e))).All(Function(b) b),
                    a_What & ": expected " & String.Join(" ", l_Expected) & ", shown " & String.Join(" ", l_Actual))
    End Sub

    ''' <summary>Job "record process values": every data set holds the device's values of that moment.</summary>
    <Fact>
    Public Sub Record_ReadsDataSetsWhoseValuesFollowTheMovingDistance_ConfigurationAgainOnlyWhenItsCounterChanged()
        Using l_Trend As TrendHost = NewTrend(Sub(h) SetTable(h, 5, 41))
            Record(l_Trend, 3)
            Dim l_Sets As CTrendData() = Sets(l_Trend)
            For Each l_Set As CTrendData In l_Sets
                Dim l_Values As CMeasurementData = l_Set.MeasurementValues
                Assert.InRange(l_Values.DistanceValue, 4.5, 5.5)
                Assert.Equal(12 - l_Values.DistanceValue, l_Values.LevelValue, 9)
                ' Conversion to volume through the table (level 6 m -> 6000 L, 9 m -> 10000 L, 12 m -> 12000 L),
                ' in the table's unit (HART 41, L) as class and code (68 * 256 + 41), also the unit setting.
                Assert.Equal(6000 + (l_Values.LevelValue - 6) * 4000 / 3, l_Values.VolumeValue, 6)
                Assert.Equal(17449, l_Values.VolumeUnitCode)
                Assert.Equal(17449, l_Set.FullConfiguration.ConversionClassAndUnitCode)
                Assert.Equal(12000 - l_Values.VolumeValue, l_Values.UllageVolumeValue, 6)
                Assert.Equal(5, l_Set.FullConfiguration.ConversionType)
                Assert.Equal(4 + 16 * l_Values.LevelValue / 12, l_Values.Current, 6)
                Assert.Equal(CInt(l_Values.DistanceValue / 0.02), l_Set.AnalysisData.MaximumPeakIndex)
                Assert.Equal(1024, l_Set.EmptySpectrumData.EmptySpectrumLong.Length)
                Assert.Equal(6000.0F, l_Set.ConversionTableData.LinearizedDistance(2))
            Next
            Assert.True(l_Sets(1).TimeStamp > l_Sets(0).TimeStamp)
            Assert.True(l_Sets.Select(Function(s) s.MeasurementValues.DistanceValue).Distinct().Count() > 1)
            Assert.Same(l_Sets(0).FullConfiguration, l_Sets(2).FullConfiguration)
            Assert.Equal(12.0, l_Sets(2).FullConfiguration.TankHeight)

            l_Trend.Host.Device.Item("TankHeight") = "10"
            Record(l_Trend, 4)
            Assert.Equal(12.0, Sets(l_Trend)(3).FullConfiguration.TankHeight)
            l_Trend.Host.Device.Item("ConfigChangeCounter") = "2"
            Record(l_Trend, 5)
            Assert.Equal(10.0, Sets(l_Trend)(4).FullConfiguration.TankHeight)
        End Using
    End Sub

    <Fact>
    Public Sub Record_SilModeOn_IsRefusedWithSilLock_AndNoDataSet()
        Using l_Trend As TrendHost = NewTrend(Sub(h) h.Device.Item("SIL_Mode") = "1")
            Assert.True(l_Trend.ReadDataSet())
            Assert.True(WaitFor(Function() l_Trend.CommErrors.Count > 0))
            Assert.Equal({"SIL_LOCK"}, l_Trend.CommErrors)
            Assert.Empty(l_Trend.DataSets)
            Assert.False(l_Trend.Host.Device.IsConnected)
        End Using
    End Sub

    ''' <summary>
    ''' Job "trend of a process value": CSensorTrend and each member of its family show their own value
    ''' of each data set; the linearized ones only for their conversion type (4 level, 5 volume, 6 mass,
    ''' 10 volume flow), else the notice and no curve. A colour picked on the family's config page
    ''' recolours the sensor value trend.
    ''' </summary>
    <Theory>
    <InlineData(4, 45, "CLevelLinValue,CDistanceLinValue")>
    <InlineData(5, 43, "CVolumeValue,CUllageVolumeValue")>
    <InlineData(6, 61, "CMassValue,CUllageMassValue")>
    <InlineData(10, 28, "CVolumeFlowValue")>
    Public Sub SensorTrends_EachShowsItsOwnProcessValue_TheConvertedOnesOnlyForTheirConversion(ByVal a_ConversionType As Integer, ByVal a_Unit As Integer, ByVal a_Converted As String)
        Using l_Trend As TrendHost = NewTrend(Sub(h) SetTable(h, a_ConversionType, a_Unit))
            Record(l_Trend, 2)
            Dim l_Values As CMeasurementData() = Sets(l_Trend).Select(Function(s) s.MeasurementValues).ToArray()
            Dim l_Expected As New Dictionary(Of String, Func(Of CMeasurementData, Double)) From {
                {"CSensorTrend", Function(v) v.SensorValue}, {"CDistanceValue", Function(v) v.DistanceValue}, {"CLevel", Function(v) v.LevelValue}, {"CReflectionValue", Function(v) v.ReflectionValue},
                {"CLevelLinValue", Function(v) v.LevelLinValue}, {"CDistanceLinValue", Function(v) v.DistanceLinValue},
                {"CVolumeValue", Function(v) v.VolumeValue}, {"CUllageVolumeValue", Function(v) v.UllageVolumeValue},
                {"CMassValue", Function(v) v.MassValue}, {"CUllageMassValue", Function(v) v.UllageMassValue},
                {"CVolumeFlowValue", Function(v) v.VolumeFlow}}
            Dim l_Shown As String() = {"CSensorTrend", "CDistanceValue", "CLevel", "CReflectionValue"}.Concat(a_Converted.Split(","c)).ToArray()
            ' The device converts the level through its table (6 m -> 6000, 9 m -> 10000), whose type
            ' the trend reads as the conversion.
            Assert.Equal(a_ConversionType, Sets(l_Trend)(1).FullConfiguration.ConversionType)
            Assert.Equal(6000 + (l_Values(1).LevelValue - 6) * 4000 / 3, l_Expected(l_Shown(4))(l_Values(1)), 6)
            For Each l_Pair As KeyValuePair(Of String, Func(Of CMeasurementData, Double)) In l_Expected
                If l_Shown.Contains(l_Pair.Key) Then
                    AssertClose(l_Values.Select(l_Pair.Value), Last(Trend(l_Trend, l_Pair.Key), 2), l_Pair.Key)
                Else
                    Assert.Equal(0, CInt(Member(Member(l_Trend.TrendControls(l_Pair.Key), "m_TrendCtrl"), "Count")))
                End If
            Next
            PickColor(l_Trend, "CSensorTrend", "CColorPickerSensorValue", Color.Blue)
            Assert.Equal(Color.Blue, Series(l_Trend, "CSensorTrend").LineStyle.Color)
        End Using
    End Sub

    ''' <summary>
    ''' Job "trend of a process value" while browsing: after a record of another length unit was
    ''' selected, the curve stays in one unit when recording goes on in that unit.
    ''' </summary>
    <Fact>
    Public Sub SensorTrends_SelectingARecordOfAnotherLengthUnit_KeepsTheCurveInOneUnit()
        Using l_Trend As TrendHost = NewTrend(Sub(h) SetTable(h, 4, 45))
            Record(l_Trend, 2)
            l_Trend.Host.Device.Item("LengthUnitCode") = "17712"
            Record(l_Trend, Sets(l_Trend).Length + 1)
            l_Trend.MoveTo(0)
            l_Trend.Host.Device.Item("LengthUnitCode") = "17709"
            Record(l_Trend, Sets(l_Trend).Length + 1)
            Dim l_Values As CMeasurementData() = Sets(l_Trend).Select(Function(s) s.MeasurementValues).ToArray()
            Dim l_InM = Function(v As CMeasurementData, a_Value As Double) UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(v.DistanceUnitCode, 17709, a_Value)
            AssertClose(l_Values.Select(Function(v) l_InM(v, v.SensorValue)), Trend(l_Trend, "CSensorTrend"), "sensor value")
            AssertClose(l_Values.Select(Function(v) l_InM(v, v.DistanceValue)), Trend(l_Trend, "CDistanceValue"), "distance")
            AssertClose(l_Values.Select(Function(v) l_InM(v, v.LevelValue)), Trend(l_Trend, "CLevel"), "level")
            AssertClose(l_Values.Select(Function(v) l_InM(v, v.LevelLinValue)), Trend(l_Trend, "CLevelLinValue"), "linearized level")
        End Using
    End Sub

    ''' <summary>
    ''' Job "trend of a process value" and "save and load a recording": recording goes on after a
    ''' recording in another mass unit (t) was loaded; every point is then shown in the newest unit (kg).
    ''' </summary>
    <Fact>
    Public Sub UllageMassTrend_RecordingAfterLoadingARecordingInAnotherUnit_ShowsEveryPointInTheNewestUnit()
        Dim l_File As String = Path.Combine(Path.GetTempPath(), "TrendTests_" & Guid.NewGuid().ToString("N") & ".dat")
        Try
            Using l_Trend As TrendHost = NewTrend(Sub(h) SetTable(h, 6, 62))
                Record(l_Trend, 2)
                l_Trend.Save(l_File)
                SetTable(l_Trend.Host, 6, 61)
                Record(l_Trend, 4)
                l_Trend.Load(l_File)
                Record(l_Trend, 3)
                Dim l_Values As CMeasurementData() = Sets(l_Trend).Select(Function(s) s.MeasurementValues).ToArray()
                Dim l_Kg As Integer = l_Values(2).UllageMassUnitCode
                Assert.NotEqual(l_Values(0).UllageMassUnitCode, l_Kg)
                AssertClose(l_Values.Select(Function(v) UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(v.UllageMassUnitCode, l_Kg, v.UllageMassValue)), Trend(l_Trend, "CUllageMassValue"), "ullage mass")
            End Using
        Finally
            File.Delete(l_File)
        End Try
    End Sub

    ''' <summary>Job "loop current, peak amplitude and temperature trends".</summary>
    <Fact>
    Public Sub LoopCurrentPeakAmplitudeTemperature_ShowTheCurrentTheEchoAmplitudeAndBothTemperatures()
        Using l_Trend As TrendHost = NewTrend()
            Record(l_Trend, 3)
            Dim l_Sets As CTrendData() = Sets(l_Trend)
            AssertClose(l_Sets.Select(Function(s) s.MeasurementValues.Current), Last(Trend(l_Trend, "CLoopCurrent"), 3), "loop current")
            AssertClose(l_Sets.Select(Function(s) Math.Sqrt(s.AnalysisData.MaximumPeakAmplitude)), Last(Trend(l_Trend, "CMaxPeakAmplitude"), 3), "peak amplitude")
            AssertClose(l_Sets.Select(Function(s) s.MeasurementValues.ConverterTemperature), Last(Trend(l_Trend, "CTemperature", 0, 0), 3), "converter temperature")
            AssertClose(l_Sets.Select(Function(s) s.MeasurementValues.SensorTemperature), Last(Trend(l_Trend, "CTemperature", 0, 1), 3), "sensor temperature")
        End Using
    End Sub

    ''' <summary>Job "recording time interval": the seconds between a data set and the one before (0 for the first).</summary>
    <Fact>
    Public Sub RecordingTimeInterval_ShowsTheSecondsBetweenConsecutiveDataSets()
        Using l_Trend As TrendHost = NewTrend()
            l_Trend.Interval = 150
            Record(l_Trend, 3)
            Dim l_Sets As CTrendData() = Sets(l_Trend)
            Dim l_Expected As Double() = {0, (l_Sets(1).TimeStamp - l_Sets(0).TimeStamp).TotalSeconds, (l_Sets(2).TimeStamp - l_Sets(1).TimeStamp).TotalSeconds}
            AssertClose(l_Expected, Last(Trend(l_Trend, "RecordingTimeInterval"), 3), "interval")
            Assert.InRange(l_Expected(2), 0.1, 5)
        End Using
    End Sub

    ''' <summary>
    ''' Job "tracking": the peak indices, and the plausibility window and search range in the length
    ''' unit; each peak index in the colour of its picker (on the loop current's config page, shared).
    ''' </summary>
    <Fact>
    Public Sub Tracking_ShowsThePeakIndicesAndThePlausibilityWindowInMeters()
        Using l_Trend As TrendHost = NewTrend()
            Record(l_Trend, 2)
            Dim l_Sets As CTrendData() = Sets(l_Trend)
            AssertClose(l_Sets.Select(Function(s) CDbl(s.AnalysisData.MaximumPeakIndex)), Last(Trend(l_Trend, "CTracking", 0, 0), 2), "maximum peak")
            AssertClose(l_Sets.Select(Function(s) CDbl(s.AnalysisData.LastEvaluatedPeakIndex)), Last(Trend(l_Trend, "CTracking", 0, 1), 2), "last evaluated peak")
            Dim l_Meters = Function(s As CTrendData, i As Integer) CDbl(s.AnalysisData.DeviceCalculatedConversionFactor) * i + s.AnalysisData.DeviceCalculatedConversionOffset
            AssertClose(l_Sets.Select(Function(s) l_Meters(s, s.AnalysisData.PlausibilityRangeStartIndex)), Last(Trend(l_Trend, "CTracking", 1, 0), 2), "plausibility window start")
            AssertClose(l_Sets.Select(Function(s) l_Meters(s, s.AnalysisData.PlausibilityRangeEndIndex)), Last(Trend(l_Trend, "CTracking", 1, 1), 2), "plausibility window end")
            PickColor(l_Trend, "CLoopCurrent", "CColorPickerMaxPeakIndex", Color.Blue)
            PickColor(l_Trend, "CLoopCurrent", "CColorPickerLastEvaluatedPeakIndex", Color.Purple)
            Assert.Equal({Color.Blue, Color.Purple}, {Series(l_Trend, "CTracking", 0, 0).LineStyle.Color, Series(l_Trend, "CTracking", 0, 1).LineStyle.Color})
        End Using
    End Sub

    ''' <summary>Job "error tracking": an event whose bit is set in its group's detailed status is marked, the others not.</summary>
    <Fact>
    Public Sub ErrorTracking_MarksTheNE107EventsActiveOnTheDevice()
        ' Event group 1, event 1: "Level outside the measuring range" (Data/NE107Info.xml); the
        ' status word's first (most significant) byte holds the events 0 to 7.
        Using l_Trend As TrendHost = NewTrend(Sub(h) h.Device.Item("NE107_DetailedStatus1") = "33554432")
            Record(l_Trend, 1)
            Assert.Equal(&H2000000, Sets(l_Trend)(0).ErrorData.DetailedStatus(1))
            Dim l_Names As String() = CType(Member(Member(l_Trend.TrendControls("ErrorTracking"), "m_TrendControl"), "m_Labels"), String())
            Dim l_Flags As Boolean() = CType(Member(Member(l_Trend.TrendControls("ErrorTracking"), "m_TrendControl"), "m_Flags"), List(Of Boolean())).Last()
            Assert.Equal({"Level outside the measuring range"}, l_Names.Where(Function(n, i) l_Flags(i)).ToArray())
        End Using
    End Sub

    ''' <summary>Job "error tracking": a data set missing in the recorder's storage adds no point, and a later jump adds none twice.</summary>
    <Fact>
    Public Sub ErrorTracking_AMissingDataSetAddsNoPoint_AndAJumpAddsNoneTwice()
        Using l_Trend As TrendHost = NewTrend()
            Record(l_Trend, 2)
            l_Trend.DataSets.Insert(1, Nothing)
            Dim l_Control As ProcessValueContainer.Interfaces.ITrendControl = l_Trend.TrendControls("ErrorTracking")
            l_Control.UpdateAllDataBegin()
            For i As Integer = 0 To l_Trend.DataSets.Count - 1
                l_Control.UpdateAllData(i)
            Next
            l_Control.UpdateAllDataEnd()
            l_Control.UpdateToSpecialData()
            Assert.Equal(l_Trend.DataSets.Count - 1, CType(Member(Member(l_Control, "m_TrendControl"), "m_Flags"), List(Of Boolean())).Count)
        End Using
    End Sub

    ''' <summary>Job "spectrum displays": the measured, the empty and the corrected spectrum, each with its echo.</summary>
    <Fact>
    Public Sub SpectrumDisplays_DrawTheMeasuredTheEmptyAndTheCorrectedSpectrum()
        ' The empty spectrum was recorded with the tank empty (echo at 11 m); now the echo is at 5 m.
        Using l_Trend As TrendHost = NewTrend(Sub(h)
                                                  h.Device.Item("Distance") = "11"
                                                  h.Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single().RecordEmptySpectrum(0, 20)
                                                  h.Device.Item("Distance") = "5"
                                                  h.Device.Behaviours.OfType(Of DeviceProcessValues)().Single().Amplitude = 0
                                              End Sub)
            Record(l_Trend, 1)
            Dim l_Measured As Double() = Drawn(l_Trend, "CSpectrumDisplay")
            Dim l_Empty As Double() = Drawn(l_Trend, "CEmptySpectrumDisplay")
            Dim l_Corrected As Double() = Drawn(l_Trend, "CCorrectedSpectrumDisplay")
            Assert.Equal(1024, l_Measured.Length)
            Assert.Equal(250, Array.IndexOf(l_Measured, l_Measured.Max()))
            Assert.Equal(550, Array.IndexOf(l_Empty, l_Empty.Max()))
            Assert.Equal(250, Array.IndexOf(l_Corrected, l_Corrected.Max()))
            ' Empty spectrum correction on: the empty tank's echo is taken out.
            Assert.True(l_Corrected(550) < l_Corrected(250) / 100, "corrected at the empty echo: " & l_Corrected(550))
        End Using
    End Sub

    ''' <summary>Before any data set, the mouse over a spectrum display's empty chart raises no exception.</summary>
    <Fact>
    Public Sub SpectrumDisplays_MouseOverTheEmptyChartBeforeAnyData()
        Using l_Trend As TrendHost = NewTrend()
            For Each l_Class As String In {"CSpectrumDisplay", "CEmptySpectrumDisplay", "CCorrectedSpectrumDisplay"}
                l_Trend.ShowControl(l_Class)
                Dim l_Chart As C1.Win.C1Chart.C1Chart = CType(Member(l_Trend.TrendControls(l_Class), "Chart1"), C1.Win.C1Chart.C1Chart)
                Dim l_Plot As Rectangle = CType(l_Chart.GetType().GetMethod("PlotRectangle", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l_Chart, Nothing), Rectangle)
                ' On a placeholder point of the spectrum series (value 0, at the bottom of the plot).
                GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l_Chart, {New MouseEventArgs(MouseButtons.None, 0, l_Plot.Left + l_Plot.Width \ 2, l_Plot.Bottom - 2, 0)})
            Next
        End Using
    End Sub

    ''' <summary>Job "time signal displays": read when the communicator's config asks for it, drawn sample by sample.</summary>
    <Fact>
    Public Sub TimeSignalDisplay_DrawsTheTimeSignalReadWhenTheConfigAsksForIt()
        Using l_Trend As TrendHost = NewTrend()
            CType(l_Trend.Communicator.ConfigControl.Controls.Find("CheckBoxReadTimeSignal", True)(0), CheckBox).Checked = True
            Record(l_Trend, 1)
            Dim l_Signal As UShort() = Sets(l_Trend)(0).AnalysisData.getTimeSignalAsUInt16()
            Assert.Equal(2048, l_Signal.Length)
            AssertClose(l_Signal.Select(Function(v) CDbl(v)), Drawn(l_Trend, "CTimeSignalDisplay").Take(2048), "time signal")
        End Using
    End Sub

    ''' <summary>
    ''' Job "save and load a recording": the .dat file brings the data sets back into every display,
    ''' the recorded time signal too.
    ''' </summary>
    <Fact>
    Public Sub SaveAndLoad_TheRecordingComesBackFromTheDatFileIntoTheDisplays()
        Dim l_Folder As String = Path.Combine(Path.GetTempPath(), "TrendTests_" & Guid.NewGuid().ToString("N"))
        Try
            Dim l_File As String = Path.Combine(l_Folder, "Recording.dat")
            Directory.CreateDirectory(l_Folder)
            Dim l_Saved As CTrendData()
            Using l_Trend As TrendHost = NewTrend()
                CType(l_Trend.Communicator.ConfigControl.Controls.Find("CheckBoxReadTimeSignal", True)(0), CheckBox).Checked = True
                Record(l_Trend, 3)
                l_Saved = Sets(l_Trend)
                l_Trend.Save(l_File)
            End Using
            Assert.True(File.Exists(l_File))
            Using l_Trend As TrendHost = NewTrend(a_Online:=False)
                l_Trend.Load(l_File)
                Dim l_Loaded As CTrendData() = Sets(l_Trend)
                Assert.Equal(3, l_Loaded.Length)
                AssertClose(l_Saved.Select(Function(s) s.MeasurementValues.LevelValue), l_Loaded.Select(Function(s) s.MeasurementValues.LevelValue), "level")
                AssertClose(l_Saved.Select(Function(s) s.MeasurementValues.VolumeValue), l_Loaded.Select(Function(s) s.MeasurementValues.VolumeValue), "volume")
                Assert.Equal(l_Saved.Select(Function(s) s.AnalysisData.MaximumPeakIndex), l_Loaded.Select(Function(s) s.AnalysisData.MaximumPeakIndex))
                Assert.Equal(12.0, l_Loaded(2).FullConfiguration.TankHeight)
                AssertClose(l_Loaded.Select(Function(s) s.MeasurementValues.LevelValue), Trend(l_Trend, "CLevel"), "level trend")
                Assert.Equal(1024, Drawn(l_Trend, "CSpectrumDisplay").Length)
                Dim l_Signal As UShort() = l_Saved(2).AnalysisData.getTimeSignalAsUInt16()
                Assert.Equal(l_Signal, l_Loaded(2).AnalysisData.getTimeSignalAsUInt16())
                AssertClose(l_Signal.Select(Function(v) CDbl(v)), Drawn(l_Trend, "CTimeSignalDisplay"), "loaded time signal")
            End Using
        Finally
            Directory.Delete(l_Folder, True)
        End Try
    End Sub

End Class
