' Wraps a C1Chart in a control that plots two sets of trend curves against a shared sample-index X
' axis, with group 0 on the left Y axis and group 1 on the right Y axis. The constructor stores
' the TrendInfo arrays, then InitializeChart creates one chart series per trend, each seeded with
' a placeholder point at X 0; Clear repeats that rebuild. Callers then push one timestamp plus one
' value per trend through AddValuesGroup0 and AddValuesGroup1, where the per-group last-index
' counters decide whether the placeholder is overwritten or a point is appended. SetScale and
' SetPositionCursor derive scrollbar settings from CountGroup0 and the visible-value count, and
' the auto-scale getters supply limits for ManuallyScaleY. The hover tooltip maps the mouse
' position back to a sample index to show that sample's timestamp label and value.
Imports C1.Win.C1Chart

Public Class CTrendCurveTwoYAxis

    ''' <summary>
    ''' Describes one curve. Name and Unit form the series label "Name [Unit]", Color sets both the
    ''' line and symbol colour, and Symbol is applied only while ShowDot is on.
    ''' </summary>
    Public Structure TrendInfo
        Dim Symbol As SymbolShapeEnum
        Dim Name As String
        Dim Color As Color
        Dim Unit As String
    End Structure

    'Constants
    Private DEFAULT_BACKCOLOR As Color = Color.White
    ''' <summary>
    ''' Both Y axes start on this 0 to 18 range until ManuallyScaleY or the YMin/YMax properties
    ''' change it.
    ''' </summary>
    Private Const Y_AXIS_MIN_DEFAULT As Double = 0.0
    Private Const Y_AXIS_MAX_DEFAULT As Double = 18.0
    Private Const NO_OF_VISIBLE_VALUES_DEFAULT As Integer = 20

    ''' <summary>
    ''' Replaced by the unit text in the Y axis captions. The brackets around it in the default
    ''' captions stay, so "Values in [UNIT]" with unit "m" becomes "Values in [m]".
    ''' </summary>
    Private Const UNIT_REPLACE_STRING As String = "UNIT"

    'Members
    Private m_TrendsGroup0() As TrendInfo = New TrendInfo() {}
    Private m_TrendsGroup1() As TrendInfo = New TrendInfo() {}

    ''' <summary>
    ''' Series i of each group belongs to trend i of the matching TrendInfo array. InitializeChart
    ''' rebuilds both arrays, and the (-1) bound declares them empty.
    ''' </summary>
    Private m_ChartSeriesForGroup0(-1) As ChartDataSeries
    Private m_ChartSeriesForGroup1(-1) As ChartDataSeries

    ''' <summary>
    ''' Index of the last real sample per group. -1 means nothing has been added yet, so CountGroup
    ''' is this value + 1, and the first AddValues call overwrites the placeholder instead of
    ''' appending.
    ''' </summary>
    Private m_MaxTrendValueNoGroup0 As Integer = -1
    Private m_MaxTrendValueNoGroup1 As Integer = -1

    ''' <summary>
    ''' Created on first use by SetPositionCursor and removed by ResetPositionCursor. It lives in
    ''' the same X axis ValueLabels collection as the timestamps.
    ''' </summary>
    Private m_Cursor As ValueLabel = Nothing
    ''' <summary>
    ''' A negative value makes SetScale show all samples and makes SetPositionCursor leave the
    ''' scrollbar alone.
    ''' </summary>
    Private m_NoOfValuesVisible As Integer = NO_OF_VISIBLE_VALUES_DEFAULT

    ''' <summary>
    ''' Filled with the trend names by MyInitialize.
    ''' </summary>
    Private m_ValueLabelsGroup0(-1) As String
    Private m_ValueLabelsGroup1(-1) As String

    ''' <summary>
    ''' Captions placed before the timestamp and value lines of the hover tooltip.
    ''' </summary>
    Private m_ToolTipTimestampLabel As String = "Timestamp"
    Private m_ToolTipValueLabel As String = "Value"

    ''' <summary>
    ''' Group-wide unit used by the Y axis captions, by the tooltip value and, once assigned, by
    ''' every series label of the group.
    ''' </summary>
    Private m_UnitTextGroup0 As String = "m"
    Private m_UnitTextGroup1 As String = "m"

    Private m_YAxisTextGroup0 As String = "Values in [UNIT]"
    Private m_YAxisTextGroup1 As String = "Values in [UNIT]"

    ''' <summary>
    ''' InitializeChart reads this flag, so the setting survives Clear.
    ''' </summary>
    Private m_ShowDots As Boolean = False

    ''' <summary>
    ''' Without trend arrays, both groups stay empty and the chart gets no series.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyInitialize()
    End Sub

    ''' <summary>
    ''' The arrays must be assigned before MyInitialize, because InitializeChart sizes the series
    ''' arrays from them.
    ''' </summary>
    Public Sub New(ByVal a_TrendsGroup0() As TrendInfo, ByVal a_TrendsGroup1() As TrendInfo)

        InitializeComponent()
        m_TrendsGroup0 = a_TrendsGroup0
        m_TrendsGroup1 = a_TrendsGroup1
        MyInitialize()

    End Sub

    ''' <summary>
    ''' Runs InitializeChart, then copies each trend name into the m_ValueLabels arrays, growing
    ''' them by one element per loop step. With no trends, they stay empty.
    ''' </summary>
    Private Sub MyInitialize()

        InitializeChart()

        For i As Integer = 0 To m_TrendsGroup0.Length - 1
            ReDim Preserve m_ValueLabelsGroup0(i)
            m_ValueLabelsGroup0(i) = m_TrendsGroup0(i).Name
        Next

        For i As Integer = 0 To m_TrendsGroup1.Length - 1
            ReDim Preserve m_ValueLabelsGroup1(i)
            m_ValueLabelsGroup1(i) = m_TrendsGroup1(i).Name
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the chart from the TrendInfo arrays and resets the counters and the cursor. Used at
    ''' construction and by Clear, so all earlier samples are discarded, while the unit, axis
    ''' caption, visible-count and ShowDot settings persist.
    ''' </summary>
    Private Sub InitializeChart()

        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        Chart1.ChartGroups(1).ChartData.SeriesList.Clear()
        Chart1.ChartArea.AxisX.ValueLabels.Clear()

        ' Resetting before the loops below makes CountGroup0 and CountGroup1 return 0, so each
        ' placeholder point and the first timestamp label sit at X 0.
        m_MaxTrendValueNoGroup0 = -1
        m_MaxTrendValueNoGroup1 = -1

        ' ValueLabels was cleared above, which removed the cursor label too, so only the reference
        ' is dropped here.
        m_Cursor = Nothing

        'init the scrollbar for the x axes (one value visible)
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
        ' Scale 1 and Step 1 are the same values SetScale uses for a negative NoOfVisibleValues,
        ' and they stay until SetScale is called.
        Chart1.ChartArea.AxisX.ScrollBar.Step = 1

        Chart1.BackColor = DEFAULT_BACKCOLOR
        Chart1.ChartArea.Style.BackColor = DEFAULT_BACKCOLOR
        Chart1.BorderStyle = BorderStyle.None
        Chart1.Style.Border.BorderStyle = BorderStyleEnum.Solid
        Chart1.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.Solid
        Chart1.ChartArea.Style.Border.Rounding.LeftTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightBottom = 0
        Chart1.ChartArea.Style.Border.Rounding.LeftBottom = 0

        Chart1.ToolTip.Enabled = True
        Chart1.ToolTip.AutoPopDelay = 20000

        Chart1.ChartArea.AxisX.Text = ""
        ' With value labels, the X axis shows the timestamp strings stored per sample index
        ' instead of numbers.
        Chart1.ChartArea.AxisX.AnnoMethod = AnnotationMethodEnum.ValueLabels

        ' Seeds the label for index 0 with the current time. The first AddValuesGroup0 call
        ' overwrites its text with the real timestamp.
        Chart1.ChartArea.AxisX.ValueLabels.Add(CountGroup0, Date.Now.ToString("HH:mm:ss"))

        Chart1.ChartArea.AxisX.NoAnnoOverlap = True

        'Scrollbar
        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near
        Chart1.ChartArea.AxisX.ScrollBar.Buttons = AxisScrollBarButtonFlags.FirstPoint

        Chart1.ChartArea.AxisX.TickMinor = TickMarksEnum.None

        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        ' Assigning through the property runs its setter, which builds AxisY.Text from the caption
        ' and UnitTextGroup0.
        YAxisTextGroup0 = m_YAxisTextGroup0
        Chart1.ChartArea.AxisY.Min = Y_AXIS_MIN_DEFAULT
        Chart1.ChartArea.AxisY.Max = Y_AXIS_MAX_DEFAULT

        Chart1.ChartArea.AxisY2.Visible = True
        Chart1.ChartArea.AxisY2.VerticalText = True
        Chart1.ChartArea.AxisY2.Alignment = StringAlignment.Far
        ' Same caption rule as the YAxisTextGroup1 setter. An empty unit deletes "[UNIT]";
        ' otherwise each "UNIT" is replaced, so "Values in [UNIT]" with unit "bar" gives "Values
        ' in [bar]". IIf evaluates both Replace calls either way.
        Chart1.ChartArea.AxisY2.Text = IIf(String.IsNullOrEmpty(UnitTextGroup1), m_YAxisTextGroup1.Replace("[UNIT]", ""), m_YAxisTextGroup1.Replace(UNIT_REPLACE_STRING, UnitTextGroup1))
        Chart1.ChartArea.AxisY2.Min = Y_AXIS_MIN_DEFAULT
        Chart1.ChartArea.AxisY2.Max = Y_AXIS_MAX_DEFAULT

        ' With zero trends, this is ReDim (-1), an empty array, and the loop below does not run.
        ReDim m_ChartSeriesForGroup0(m_TrendsGroup0.Length - 1)

        For i As Integer = 0 To m_TrendsGroup0.Length - 1

            m_ChartSeriesForGroup0(i) = Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries
            ' The label uses the per-trend Unit until the UnitTextGroup0 setter replaces it with
            ' the group unit. The tooltip handler matches series by this text.
            m_ChartSeriesForGroup0(i).Label = m_TrendsGroup0(i).Name & " [" & m_TrendsGroup0(i).Unit & "]"
            m_ChartSeriesForGroup0(i).LineStyle.Color = m_TrendsGroup0(i).Color

            If m_ShowDots = True Then
                m_ChartSeriesForGroup0(i).SymbolStyle.Shape = m_TrendsGroup0(i).Symbol
            Else
                m_ChartSeriesForGroup0(i).SymbolStyle.Shape = SymbolShapeEnum.None
            End If

            m_ChartSeriesForGroup0(i).SymbolStyle.Color = m_TrendsGroup0(i).Color
            ' CountGroup0 is 0 here, so the placeholder point sits at X 0.
            m_ChartSeriesForGroup0(i).X.Add(CountGroup0)
            ' The first AddValuesGroup0 call overwrites this Y at index 0 instead of appending, so
            ' every series starts with exactly one point at X 0. Until that call, the auto-scale
            ' minimum getters skip this value and return 0.
            m_ChartSeriesForGroup0(i).Y.Add(-1000000)

        Next

        ' Group 1 is built the same way, including the -1000000 placeholder at X 0, which
        ' AddValuesGroup1 overwrites on its first call.
        ReDim m_ChartSeriesForGroup1(m_TrendsGroup1.Length - 1)
        For i As Integer = 0 To m_TrendsGroup1.Length - 1

            m_ChartSeriesForGroup1(i) = Chart1.ChartGroups(1).ChartData.SeriesList.AddNewSeries
            m_ChartSeriesForGroup1(i).Label = m_TrendsGroup1(i).Name & " [" & m_TrendsGroup1(i).Unit & "]"
            m_ChartSeriesForGroup1(i).LineStyle.Color = m_TrendsGroup1(i).Color

            If m_ShowDots = True Then
                m_ChartSeriesForGroup1(i).SymbolStyle.Shape = m_TrendsGroup1(i).Symbol
            Else
                m_ChartSeriesForGroup1(i).SymbolStyle.Shape = SymbolShapeEnum.None
            End If

            m_ChartSeriesForGroup1(i).SymbolStyle.Color = m_TrendsGroup1(i).Color
            m_ChartSeriesForGroup1(i).X.Add(CountGroup1)
            m_ChartSeriesForGroup1(i).Y.Add(-1000000)

        Next

    End Sub

    ''' <summary>
    ''' a_Values(i) goes to series i, so it may hold at most as many values as group 0 has trends;
    ''' more values raise an index error. With fewer values, the later series get no point at this
    ''' index. Each call also provides one X axis label, and these calls are the only source of
    ''' timestamps on the shared axis.
    ''' </summary>
    Public Sub AddValuesGroup0(ByVal a_TimeStamp As DateTime, ByVal a_Values() As Double)

        'new time stamp or first time stamp?
        If m_MaxTrendValueNoGroup0 = -1 Then 'First time stamp added

            ' -1 becomes 0, the index of the placeholder point and of the label seeded in
            ' InitializeChart, so both are overwritten instead of appended.
            m_MaxTrendValueNoGroup0 += 1
            Chart1.ChartArea.AxisX.ValueLabels(m_MaxTrendValueNoGroup0).Text = a_TimeStamp.ToString("HH:mm:ss")

            'Add values to the existing series
            For i As Integer = 0 To a_Values.Length - 1
                ' Only Y is set, because X 0 was already added together with the placeholder.
                m_ChartSeriesForGroup0(i).Y(m_MaxTrendValueNoGroup0) = a_Values(i)
            Next

        Else 'new timestamp, now we have to take into account that we use the last values for curve drawing

            ' For example, after three calls the counter is 2, so the fourth call adds the label
            ' and X value 3, and CountGroup0 becomes 4.
            m_MaxTrendValueNoGroup0 += 1
            'Add new path to the time stamps array
            Chart1.ChartArea.AxisX.ValueLabels.Add(m_MaxTrendValueNoGroup0, a_TimeStamp.ToString("HH:mm:ss"))

            'Add path with the new values to the value array
            For i As Integer = 0 To a_Values.Length - 1
                'set the x-value for the new datapoint
                m_ChartSeriesForGroup0(i).X.Add(m_MaxTrendValueNoGroup0)

                'and add the new y value.
                m_ChartSeriesForGroup0(i).Y.Add(a_Values(i))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Mirrors AddValuesGroup0 for the right-axis series but adds no X axis label, so group-1 point
    ''' k is shown under the timestamp that group 0 gave index k.
    ''' </summary>
    Public Sub AddValuesGroup1(ByVal a_TimeStamp As DateTime, ByVal a_Values() As Double)

        'new time stamp or first time stamp?
        If m_MaxTrendValueNoGroup1 = -1 Then 'First time stamp added

            ' -1 becomes 0, so the loop below overwrites the placeholder Y at index 0.
            m_MaxTrendValueNoGroup1 += 1

            'Add values to the existing series
            For i As Integer = 0 To a_Values.Length - 1
                m_ChartSeriesForGroup1(i).Y(m_MaxTrendValueNoGroup1) = a_Values(i)
            Next

        Else 'new timestamp, now we have to take into account that we use the last values for curve drawing

            ' Later calls append at the next index, which becomes both the X value and the
            ' position in the series, keeping point k at X k.
            m_MaxTrendValueNoGroup1 += 1

            'Add path with the new values to the value array
            For i As Integer = 0 To a_Values.Length - 1
                'set the x-value for the new datapoint
                m_ChartSeriesForGroup1(i).X.Add(m_MaxTrendValueNoGroup1)

                'and add the new y value.
                m_ChartSeriesForGroup1(i).Y.Add(a_Values(i))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Writes a fixed scrollbar value of 1.
    ''' </summary>
    Public Sub SetScrollbarToLastValue()

        Chart1.ChartArea.AxisX.ScrollBar.Value = 1

    End Sub

    ''' <summary>
    ''' Derives the X scrollbar window from CountGroup0 and m_NoOfValuesVisible; group-1 counts play
    ''' no part. Scale is the visible share of the CountGroup0 - 1 intervals, and Step is the share
    ''' of one scroll position.
    ''' </summary>
    Public Sub SetScale()

        If m_NoOfValuesVisible > -1 Then

            If CountGroup0 > m_NoOfValuesVisible Then
                ' For example, 41 samples with 20 visible give Scale 20/40 = 0.5 and Step
                ' 1/(41-20-1) = 0.05. With at most 20 samples, Scale and Step keep their previous
                ' values.
                Chart1.ChartArea.AxisX.ScrollBar.Scale = (1 / (CountGroup0 - 1)) * m_NoOfValuesVisible
                ' With exactly 21 samples and 20 visible, the divisor would be 0, so Step falls
                ' back to 1.
                If (CountGroup0 - m_NoOfValuesVisible - 1) <> 0 Then
                    Chart1.ChartArea.AxisX.ScrollBar.Step = 1 / ((CountGroup0 - m_NoOfValuesVisible) - 1)
                Else
                    Chart1.ChartArea.AxisX.ScrollBar.Step = 1
                End If
            End If

        Else

            Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
            Chart1.ChartArea.AxisX.ScrollBar.Step = 1

        End If

        ' Min 0 and Max CountGroup0 - 1 give one scrollbar position per sample index. With no
        ' samples, Max is -1.
        Chart1.ChartArea.AxisX.ScrollBar.Min = 0
        Chart1.ChartArea.AxisX.ScrollBar.Max = CountGroup0 - 1

    End Sub

    ''' <summary>
    ''' Adds the cursor as an extra arrow marker with a grid line to the X axis ValueLabels
    ''' collection, after the timestamp labels already there.
    ''' </summary>
    Private Sub InitializeCursor()

        m_Cursor = Chart1.ChartArea.AxisX.ValueLabels.AddNewLabel
        m_Cursor.Appearance = ValueLabelAppearanceEnum.ArrowMarker
        m_Cursor.Color = Color.Black
        m_Cursor.GridLine = True
        m_Cursor.MarkerSize = 6


    End Sub

    ''' <summary>
    ''' Moves the marker to sample index a_Position. When a visible count is set, it also scrolls so
    ''' the marker sits about mid-window, using the Step that SetScale computed.
    ''' </summary>
    Public Sub SetPositionCursor(ByVal a_Position As Integer)

        If m_Cursor Is Nothing Then
            InitializeCursor()
        End If

        m_Cursor.NumericValue = a_Position

        If m_NoOfValuesVisible > -1 Then
            ' The / operator does floating division, so 21 visible values give 10.5, and position
            ' 10 still keeps the window at the start.
            If a_Position < m_NoOfValuesVisible / 2 Then
                Chart1.ChartArea.AxisX.ScrollBar.Value = 0
            Else
                ' For example, Step 0.05, 20 visible and position 30 give 0.05*30 - 0.05*10 = 1.0.
                Chart1.ChartArea.AxisX.ScrollBar.Value = Chart1.ChartArea.AxisX.ScrollBar.Step * a_Position - Chart1.ChartArea.AxisX.ScrollBar.Step * (m_NoOfValuesVisible / 2)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds the marker by reference rather than by position, since timestamp labels added after it
    ''' shift its index. If it is not found, the reference is kept.
    ''' </summary>
    Public Sub ResetPositionCursor()

        If Not m_Cursor Is Nothing Then
            For i As Integer = 0 To Chart1.ChartArea.AxisX.ValueLabels.Count - 1
                If Chart1.ChartArea.AxisX.ValueLabels(i) Is m_Cursor Then
                    Chart1.ChartArea.AxisX.ValueLabels.RemoveAt(i)
                    m_Cursor = Nothing
                    ' The For bound was fixed before RemoveAt shrank the collection, so leaving
                    ' here keeps the loop from indexing past the new end.
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Relabels the group-0 series, keeping each trend's own Unit in brackets. The TrendInfo names
    ''' stay unchanged, so a later UnitTextGroup0 assignment or Clear restores them. Throws if the
    ''' count differs from the number of series.
    ''' </summary>
    Public Sub SetTrendNamesGroup0(ByVal a_Names() As String)

        If a_Names.Length <> m_ChartSeriesForGroup0.Length Then
            Throw New ArgumentException("Invalid number of texts passed to SetTrendNames.")
        End If

        For i As Integer = 0 To a_Names.Length - 1
            m_ChartSeriesForGroup0(i).Label = a_Names(i) & " [" & m_TrendsGroup0(i).Unit & "]"
        Next

    End Sub

    ''' <summary>
    ''' Same rule for group 1: the count must equal the number of group-1 series, and the stored
    ''' TrendInfo names are left as they are.
    ''' </summary>
    Public Sub SetTrendNamesGroup1(ByVal a_Names() As String)

        If a_Names.Length <> m_ChartSeriesForGroup1.Length Then
            Throw New ArgumentException("Invalid number of texts passed to SetTrendNames.")
        End If

        For i As Integer = 0 To a_Names.Length - 1
            m_ChartSeriesForGroup1(i).Label = a_Names(i) & " [" & m_TrendsGroup1(i).Unit & "]"
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds through InitializeChart, so all samples, timestamp labels and the cursor are
    ''' dropped, the counters return to -1, and each series again holds only its placeholder.
    ''' </summary>
    Public Sub Clear()

        InitializeChart()

    End Sub

    ''' <summary>
    ''' Minimums are applied exactly as given; only the maximums get the headroom described below.
    ''' </summary>
    Public Sub ManuallyScaleY(ByVal a_MinYGroup0 As Double, ByVal a_MaxYGroup0 As Double, ByVal a_MinYGroup1 As Double, ByVal a_MaxYGroup1 As Double)

        Chart1.ChartArea.AxisY.Min = a_MinYGroup0
        ' Adds 10 percent of the maximum's size as headroom, so 50 gives 55. A maximum of 0 gets no
        ' headroom, and a negative one raises the top above it, with -10 giving -9.
        Chart1.ChartArea.AxisY.Max = a_MaxYGroup0 + Math.Abs(a_MaxYGroup0) * 0.1   'Avoid, that the highest point of the curves is exactly at the curve top (perhaps this point will not be shown)
        ' Same headroom for the right axis, so 20 gives 22.
        Chart1.ChartArea.AxisY2.Min = a_MinYGroup1
        Chart1.ChartArea.AxisY2.Max = a_MaxYGroup1 + Math.Abs(a_MaxYGroup1) * 0.1

    End Sub

    ''' <summary>
    ''' Returns the lowest Y over all group-0 series, but never more than 0, since the search starts
    ''' at 0. Values 5 to 10 give 0; values -3 to 10 give -3.
    ''' </summary>
    Public Function GetMinYGroup0ForAutoScaleY() As Double

        Dim MinYGroup0 As Double = 0
        If CountGroup0 = 0 Then Return MinYGroup0
        For Each SingleSeries As ChartDataSeries In m_ChartSeriesForGroup0
            For YValueCount As Integer = 0 To SingleSeries.Y.Length - 1
                If CDbl(SingleSeries.Y(YValueCount)) < MinYGroup0 Then
                    MinYGroup0 = CDbl(SingleSeries.Y(YValueCount))
                End If
            Next
        Next

        Return MinYGroup0

    End Function

    ''' <summary>
    ''' Returns the highest Y but never less than 0, so all-negative values give 0. No count check
    ''' is needed, because the -1000000 placeholder never exceeds the starting 0.
    ''' </summary>
    Public Function GetMaxYGroup0ForAutoScaleY() As Double

        Dim MaxYGroup0 As Double = 0
        For Each SingleSeries As ChartDataSeries In m_ChartSeriesForGroup0
            For YValueCount As Integer = 0 To SingleSeries.Y.Length - 1
                If CDbl(SingleSeries.Y(YValueCount)) > MaxYGroup0 Then
                    MaxYGroup0 = CDbl(SingleSeries.Y(YValueCount))
                End If
            Next
        Next

        Return MaxYGroup0

    End Function

    ''' <summary>
    ''' Same as the group-0 minimum: the result is capped at 0, and with no samples the placeholder
    ''' is skipped by returning 0 early.
    ''' </summary>
    Public Function GetMinYGroup1ForAutoScaleY() As Double

        Dim MinYGroup1 As Double = 0
        If CountGroup1 = 0 Then Return MinYGroup1
        For Each SingleSeries As ChartDataSeries In m_ChartSeriesForGroup1
            For YValueCount As Integer = 0 To SingleSeries.Y.Length - 1
                If CDbl(SingleSeries.Y(YValueCount)) < MinYGroup1 Then
                    MinYGroup1 = CDbl(SingleSeries.Y(YValueCount))
                End If
            Next
        Next

        Return MinYGroup1

    End Function

    ''' <summary>
    ''' Same as the group-0 maximum: the result is floored at 0, so the placeholder never affects
    ''' it.
    ''' </summary>
    Public Function GetMaxYGroup1ForAutoScaleY() As Double

        Dim MaxYGroup1 As Double = 0
        For Each SingleSeries As ChartDataSeries In m_ChartSeriesForGroup1
            For YValueCount As Integer = 0 To SingleSeries.Y.Length - 1
                If CDbl(SingleSeries.Y(YValueCount)) > MaxYGroup1 Then
                    MaxYGroup1 = CDbl(SingleSeries.Y(YValueCount))
                End If
            Next
        Next

        Return MaxYGroup1

    End Function

    ''' <summary>
    ''' Number of samples added to group 0: 0 before the first AddValuesGroup0, then one more per
    ''' call. SetScale relies on it.
    ''' </summary>
    Public ReadOnly Property CountGroup0() As Integer
        Get
            Return m_MaxTrendValueNoGroup0 + 1
        End Get
    End Property

    ''' <summary>
    ''' Number of samples added to group 1, counted the same way from m_MaxTrendValueNoGroup1.
    ''' </summary>
    Public ReadOnly Property CountGroup1() As Integer
        Get
            Return m_MaxTrendValueNoGroup1 + 1
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Reads and writes the left axis range directly, without the 10 percent headroom that
    ''' ManuallyScaleY adds.
    ''' </summary>
    Public Property YMinGroup0() As Double
        Get
            Return Chart1.ChartArea.AxisY.Min
        End Get
        Set(ByVal value As Double)
            Chart1.ChartArea.AxisY.Min = value
        End Set
    End Property

    Public Property YMaxGroup0() As Double
        Get
            Return Chart1.ChartArea.AxisY.Max
        End Get
        Set(ByVal value As Double)
            Chart1.ChartArea.AxisY.Max = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the right axis range directly, also without headroom.
    ''' </summary>
    Public Property YMinGroup1() As Double
        Get
            Return Chart1.ChartArea.AxisY2.Min
        End Get
        Set(ByVal value As Double)
            Chart1.ChartArea.AxisY2.Min = value
        End Set
    End Property

    Public Property YMaxGroup1() As Double
        Get
            Return Chart1.ChartArea.AxisY2.Max
        End Get
        Set(ByVal value As Double)
            Chart1.ChartArea.AxisY2.Max = value
        End Set
    End Property

    ''' <summary>
    ''' Setting it recomputes the scrollbar at once through SetScale; a negative value shows all
    ''' samples.
    ''' </summary>
    Public Property NoOfVisibleValues() As Integer
        Get
            Return m_NoOfValuesVisible
        End Get
        Set(ByVal value As Integer)
            m_NoOfValuesVisible = value
            SetScale()
        End Set
    End Property

    ''' <summary>
    ''' Applies to the existing series immediately and, through m_ShowDots, to the series rebuilt by
    ''' Clear.
    ''' </summary>
    Public Property ShowDot() As Boolean
        Get
            Return m_ShowDots
        End Get
        Set(ByVal value As Boolean)
            m_ShowDots = value
            If value = True Then
                For i As Integer = 0 To m_TrendsGroup0.Length - 1
                    m_ChartSeriesForGroup0(i).SymbolStyle.Shape = m_TrendsGroup0(i).Symbol
                Next
                For i As Integer = 0 To m_TrendsGroup1.Length - 1
                    m_ChartSeriesForGroup1(i).SymbolStyle.Shape = m_TrendsGroup1(i).Symbol
                Next
            Else
                For i As Integer = 0 To m_TrendsGroup0.Length - 1
                    m_ChartSeriesForGroup0(i).SymbolStyle.Shape = SymbolShapeEnum.None
                Next
                For i As Integer = 0 To m_TrendsGroup1.Length - 1
                    m_ChartSeriesForGroup1(i).SymbolStyle.Shape = SymbolShapeEnum.None
                Next
            End If
        End Set
    End Property

    Public Property LegendVisible() As Boolean
        Get
            Return Chart1.Legend.Visible
        End Get
        Set(ByVal value As Boolean)
            Chart1.Legend.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the caption template and rebuilds AxisY.Text from it. The caption is only rebuilt
    ''' here and in InitializeChart, so a later UnitTextGroup0 change leaves the shown text as it
    ''' was.
    ''' </summary>
    Public Property YAxisTextGroup0() As String
        Get
            Return m_YAxisTextGroup0
        End Get
        Set(ByVal value As String)
            m_YAxisTextGroup0 = value
            Chart1.ChartArea.AxisY.Text = IIf(String.IsNullOrEmpty(UnitTextGroup0), m_YAxisTextGroup0.Replace("[UNIT]", ""), m_YAxisTextGroup0.Replace(UNIT_REPLACE_STRING, UnitTextGroup0))
        End Set
    End Property

    ''' <summary>
    ''' Same caption rule for the right axis, using UnitTextGroup1.
    ''' </summary>
    Public Property YAxisTextGroup1() As String
        Get
            Return m_YAxisTextGroup1
        End Get
        Set(ByVal value As String)
            m_YAxisTextGroup1 = value
            Chart1.ChartArea.AxisY2.Text = IIf(String.IsNullOrEmpty(UnitTextGroup1), m_YAxisTextGroup1.Replace("[UNIT]", ""), m_YAxisTextGroup1.Replace(UNIT_REPLACE_STRING, UnitTextGroup1))
        End Set
    End Property

    Public Property YAxisTextAlignmentGroup0() As StringAlignment
        Get
            Return Chart1.ChartArea.AxisY.Alignment
        End Get
        Set(ByVal value As StringAlignment)
            Chart1.ChartArea.AxisY.Alignment = value
        End Set
    End Property

    Public Property YAxisTextAlignmentGroup1() As StringAlignment
        Get
            Return Chart1.ChartArea.AxisY2.Alignment
        End Get
        Set(ByVal value As StringAlignment)
            Chart1.ChartArea.AxisY2.Alignment = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns True for any rotation other than Rotate270; setting True selects Rotate0.
    ''' </summary>
    Public Property YAxisTextHorizontalGroup0() As Boolean
        Get
            If Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate270 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate0
            Else
                Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate270
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same mapping for the right axis: only Rotate270 counts as not horizontal.
    ''' </summary>
    Public Property YAxisTextHorizontalGroup1() As Boolean
        Get
            If Chart1.ChartArea.AxisY2.Rotation = RotationEnum.Rotate270 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Chart1.ChartArea.AxisY2.Rotation = RotationEnum.Rotate0
            Else
                Chart1.ChartArea.AxisY2.Rotation = RotationEnum.Rotate270
            End If
        End Set
    End Property

    Public Property ToolTipTimestampLabel() As String
        Get
            Return m_ToolTipTimestampLabel
        End Get
        Set(ByVal value As String)
            m_ToolTipTimestampLabel = value
        End Set
    End Property

    Public Property ToolTipValueLabel() As String
        Get
            Return m_ToolTipValueLabel
        End Get
        Set(ByVal value As String)
            m_ToolTipValueLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Overwrites every group-0 series label with the group unit, replacing the per-trend Unit.
    ''' Because the tooltip matches series by label, it follows the new text. Axis captions are not
    ''' rebuilt here.
    ''' </summary>
    Public Property UnitTextGroup0() As String
        Get
            Return m_UnitTextGroup0
        End Get
        Set(ByVal value As String)
            m_UnitTextGroup0 = value
            For i As Integer = 0 To m_TrendsGroup0.Length - 1
                m_ChartSeriesForGroup0(i).Label = m_TrendsGroup0(i).Name & " [" & UnitTextGroup0 & "]"
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same relabelling for group 1 with the group-1 unit.
    ''' </summary>
    Public Property UnitTextGroup1() As String
        Get
            Return m_UnitTextGroup1
        End Get
        Set(ByVal value As String)
            m_UnitTextGroup1 = value
            For i As Integer = 0 To m_TrendsGroup1.Length - 1
                m_ChartSeriesForGroup1(i).Label = m_TrendsGroup1(i).Name & " [" & UnitTextGroup1 & "]"
            Next
        End Set
    End Property

    ''' <summary>
    ''' Default property, so ctrl(i) reads or sets the visibility of group-0 series i. Hiding uses
    ''' Exclude, and the getter treats every other display mode as visible.
    ''' </summary>
    Default Public Property SingleTrendVisibleGroup0(ByVal a_Idx As Integer) As Boolean
        Get
            If m_ChartSeriesForGroup0(a_Idx).Display = SeriesDisplayEnum.Exclude Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                m_ChartSeriesForGroup0(a_Idx).Display = SeriesDisplayEnum.Show
            Else
                m_ChartSeriesForGroup0(a_Idx).Display = SeriesDisplayEnum.Exclude
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same visibility rule for group-1 series, but it is not the default property, so it must be
    ''' named.
    ''' </summary>
    Public Property SingleTrendVisibleGroup1(ByVal a_Idx As Integer) As Boolean
        Get
            If m_ChartSeriesForGroup1(a_Idx).Display = SeriesDisplayEnum.Exclude Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                m_ChartSeriesForGroup1(a_Idx).Display = SeriesDisplayEnum.Show
            Else
                m_ChartSeriesForGroup1(a_Idx).Display = SeriesDisplayEnum.Exclude
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner chart for settings not wrapped by this class.
    ''' </summary>
    Public ReadOnly Property Chart() As C1.Win.C1Chart.C1Chart
        Get
            Return Chart1
        End Get
    End Property

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Builds the tooltip for a hovered series. The mouse position is turned into client
    ''' coordinates, then into data coordinates of that series' group. CInt rounds X to a sample
    ''' index (3.6 gives 4, and 2.5 gives 2 because halves round to even), and the series is found
    ''' by its label text in both groups.
    ''' </summary>
    Private Sub Chart1_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles Chart1.ShowTooltip
        If TypeOf (sender) Is ChartDataSeries Then
            Dim series As ChartDataSeries = CType(sender, ChartDataSeries)
            Dim p As Point = Control.MousePosition
            p = Chart1.PointToClient(p)
            Dim x As Double, y As Double
            If series.Group.CoordToDataCoord(p.X, p.Y, x, y) Then
                Dim xi As Integer = CInt(x)
                For i As Integer = 0 To m_ChartSeriesForGroup0.Length - 1
                    If m_ChartSeriesForGroup0(i).Label = series.Label Then
                        ' xi indexes both the timestamp label and Y, which line up because point k
                        ' of each series has X value k.
                        e.TooltipText = series.Label & vbCrLf & ToolTipTimestampLabel & ": " & vbTab & Chart1.ChartArea.AxisX.ValueLabels(CDbl(xi)).Text & vbCrLf & ToolTipValueLabel & ": " & vbTab & vbTab & CDbl(m_ChartSeriesForGroup0(i).Y(xi)).ToString("0.000") & " " & UnitTextGroup0
                    End If
                Next
                ' Group 1 is searched after group 0, so if both groups hold a series with the same
                ' label, the group-1 value and unit end up in the text.
                For i As Integer = 0 To m_ChartSeriesForGroup1.Length - 1
                    If m_ChartSeriesForGroup1(i).Label = series.Label Then
                        e.TooltipText = series.Label & vbCrLf & ToolTipTimestampLabel & ": " & vbTab & Chart1.ChartArea.AxisX.ValueLabels(CDbl(xi)).Text & vbCrLf & ToolTipValueLabel & ": " & vbTab & vbTab & CDbl(m_ChartSeriesForGroup1(i).Y(xi)).ToString("0.000") & " " & UnitTextGroup1
                    End If
                Next
            Else
                e.TooltipText = ""
            End If
        End If
    End Sub

#End Region

End Class
