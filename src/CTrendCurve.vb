' Plots several named trends in the chart control Chart1, against an X axis of point indices
' labelled with timestamps. InitializeChart builds one series per TrendInfo and seeds each with a
' placeholder point at x 0, plus a timestamp label at x 0. AddValues overwrites that placeholder
' on its first call and appends one point per trend after that. m_MaxTrendValueNo holds the last
' point index and drives Count, which SetScale, SetPositionCursor and AutoScale use to size the
' scrollbar and axes. Clear reruns InitializeChart, which drops all points and the cursor, while
' unit and label text are kept in fields and reapplied.
Imports C1.Win.C1Chart

Partial Public Class CTrendCurve
    Private DEFAULT_BACKCOLOR As Color = Color.White

    Private Const Y_AXIS_MIN_DEFAULT As Double = 0
    Private Const Y_AXIS_MAX_DEFAULT As Double = 18
    Private Const NO_OF_VISIBLE_VALUES_DEFAULT As Integer = 20
    ''' <summary>
    ''' Placeholder inside m_YAxisText that the YAxisText setter replaces with UnitText.
    ''' </summary>
    Private Const UNIT_REPLACE_STRING As String = "UNIT"

    ''' <summary>
    ''' One entry per trend: Name and Unit form the series label "Name [Unit]", and Color sets both
    ''' the line colour and the symbol colour.
    ''' </summary>
    Structure TrendInfo
        Dim Name As String
        Dim Color As Color
        Dim Unit As String
    End Structure

    ''' <summary>
    ''' Empty by default, so the parameterless constructor builds a chart with no series.
    ''' </summary>
    Private m_Trends As TrendInfo() = New TrendInfo() {}
    Private m_ChartSeries(-1) As ChartDataSeries
    ''' <summary>
    ''' Index of the last real point; -1 means only the placeholder exists, so Count is 0.
    ''' </summary>
    Private m_MaxTrendValueNo As Integer = -1
    ''' <summary>
    ''' Extra X-axis value label that acts as a position marker; SetPositionCursor creates it on
    ''' demand, and ResetPositionCursor or Clear drop it.
    ''' </summary>
    Private m_Cursor As ValueLabel = Nothing
    ''' <summary>
    ''' Number of points fitted into the visible window; a negative value makes SetScale show the
    ''' whole range at once.
    ''' </summary>
    Private m_NoOfValuesVisible As Integer = NO_OF_VISIBLE_VALUES_DEFAULT
    Private m_ValueLabels(-1) As String
    Private m_ToolTipTimestampLabel As String = "Timestamp"
    Private m_ToolTipValueLabel As String = "Value"
    Private m_UnitText As String = "m"
    ''' <summary>
    ''' Must contain "[UNIT]" for the setter's substitution or removal to take effect.
    ''' </summary>
    Private m_YAxisText As String = "Values in [UNIT]"
    Private m_ShowDots As Boolean = False


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyInitialize()
    End Sub

    Public Sub New(ByVal a_Trends As TrendInfo())
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.m_Trends = a_Trends

        ' m_Trends is assigned before this call because InitializeChart sizes m_ChartSeries from
        ' it.
        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        InitializeChart()

        For i As Integer = 0 To Me.m_Trends.Length - 1
            ' ReDim Preserve grows the array by one each pass, so it ends with one name per trend.
            ReDim Preserve Me.m_ValueLabels(i)
            Me.m_ValueLabels(i) = Me.m_Trends(i).Name
        Next
    End Sub


    Private Sub InitializeChart()

        ' Series, labels, point counter and cursor are all reset here, so Clear leaves the chart
        ' as it was right after construction.
        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Me.m_MaxTrendValueNo = -1
        Me.m_Cursor = Nothing


        ' Scale 1 and step 1 show the full range; SetScale narrows them once enough points exist.
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
        Chart1.ChartArea.AxisX.ScrollBar.Step = 1

        Chart1.BackColor = Me.DEFAULT_BACKCOLOR

        Chart1.ChartArea.Style.BackColor = Me.DEFAULT_BACKCOLOR

        Chart1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Chart1.Style.Border.BorderStyle = BorderStyleEnum.None
        Chart1.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.None

        Chart1.ChartArea.Style.Border.Rounding.LeftTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightBottom = 0
        Chart1.ChartArea.Style.Border.Rounding.LeftBottom = 0

        Chart1.ToolTip.Enabled = True
        Chart1.ToolTip.AutoPopDelay = 20000

        Chart1.ChartArea.AxisX.Text = ""
        Chart1.ChartArea.AxisX.AnnoMethod = AnnotationMethodEnum.ValueLabels

        ' Count is 0 at this point because m_MaxTrendValueNo was just reset, so this label sits at
        ' x 0 and shows the current time until the first AddValues replaces its text.
        Chart1.ChartArea.AxisX.ValueLabels.Add(Me.Count, DateTime.Now.ToString("HH:mm:ss"))
        Chart1.ChartArea.AxisX.NoAnnoOverlap = True

        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near
        Chart1.ChartArea.AxisX.ScrollBar.Buttons = AxisScrollBarButtonFlags.FullLowerButtons

        Chart1.ChartArea.AxisX.TickMinor = TickMarksEnum.None

        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        ' Assigning the property to itself runs its setter, which writes the unit-substituted text
        ' to the axis.
        Me.YAxisText = Me.m_YAxisText

        Chart1.ChartArea.AxisY.Min = Y_AXIS_MIN_DEFAULT
        Chart1.ChartArea.AxisY.Max = Y_AXIS_MAX_DEFAULT

        ' One series per trend; with no trends, ReDim to -1 gives an empty array.
        ReDim Me.m_ChartSeries(Me.m_Trends.Length - 1)
        For i As Integer = 0 To Me.m_Trends.Length - 1
            Me.m_ChartSeries(i) = Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
            Me.m_ChartSeries(i).Label = Me.m_Trends(i).Name & " [" & Me.m_Trends(i).Unit & "]"
            Me.m_ChartSeries(i).LineStyle.Color = Me.m_Trends(i).Color

            If Me.m_ShowDots Then
                Me.m_ChartSeries(i).SymbolStyle.Shape = SymbolShapeEnum.Box
            Else
                Me.m_ChartSeries(i).SymbolStyle.Shape = SymbolShapeEnum.None
            End If

            Me.m_ChartSeries(i).SymbolStyle.Color = Me.m_Trends(i).Color
            ' Every series starts with one point at x 0 and y -1000000, far below the default Y
            ' range of 0 to 18; the first AddValues overwrites that y value instead of adding a
            ' point.
            Me.m_ChartSeries(i).X.Add(Me.Count)
            Me.m_ChartSeries(i).Y.Add(-1000000)
        Next

    End Sub

    ''' <summary>
    ''' a_Values(i) goes to series i; passing more values than series throws an index error, and
    ''' passing fewer leaves the remaining series with fewer points than Count.
    ''' </summary>
    Public Sub AddValues(ByVal a_TimeStamp As Date, ByVal ParamArray a_Values As Double())

        ' Add a new set of values. 

        If m_MaxTrendValueNo = -1 Then
            ' First call: the counter goes from -1 to 0, and the placeholder label and point at x
            ' 0 are reused.
            m_MaxTrendValueNo += 1
            'The chart was empty, so the x axe label is already added, but not set accordingly.
            Chart1.ChartArea.AxisX.ValueLabels(m_MaxTrendValueNo).Text = a_TimeStamp.ToString("HH:mm:ss")

            For iTrend As Integer = 0 To a_Values.Length - 1
                m_ChartSeries(iTrend).Y(m_MaxTrendValueNo) = a_Values(iTrend)
            Next
        Else
            ' Example: on the third call the counter goes from 1 to 2, a label is added at x 2,
            ' each series gains the point (2, value), and Count becomes 3.
            m_MaxTrendValueNo += 1
            Chart1.ChartArea.AxisX.ValueLabels.Add(Me.m_MaxTrendValueNo, a_TimeStamp.ToString("HH:mm:ss"))
            For iTrend As Integer = 0 To a_Values.Length - 1
                m_ChartSeries(iTrend).X.Add(Me.m_MaxTrendValueNo)
                m_ChartSeries(iTrend).Y.Add(a_Values(iTrend))
            Next
        End If


    End Sub

    Public Sub SetScrollbarToLastValue()
        Chart1.ChartArea.AxisX.ScrollBar.Value = 1
    End Sub

    ''' <summary>
    ''' Example: with Count 41 and 20 visible, Scale = 1/40*20 = 0.5 and Step = 1/(41-20-1) = 0.05;
    ''' with Count 21 the step denominator is 0, so Step falls back to 1; with Count of 20 or less,
    ''' Scale and Step keep their previous values.
    ''' </summary>
    Public Sub SetScale()
        If Me.m_NoOfValuesVisible > -1 Then
            If Me.Count > Me.m_NoOfValuesVisible Then
                Chart1.ChartArea.AxisX.ScrollBar.Scale = 1 / (Me.Count - 1) * Me.m_NoOfValuesVisible
                If ((Me.Count - Me.m_NoOfValuesVisible) - 1) <> 0 Then
                    Chart1.ChartArea.AxisX.ScrollBar.Step = 1 / ((Me.Count - Me.m_NoOfValuesVisible) - 1)
                Else
                    Chart1.ChartArea.AxisX.ScrollBar.Step = 1
                End If
            End If
        Else
            Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
            Chart1.ChartArea.AxisX.ScrollBar.Step = 1
        End If

        Chart1.ChartArea.AxisX.ScrollBar.Min = 0
        ' Runs on every branch; with Count 0, Max becomes -1.
        Chart1.ChartArea.AxisX.ScrollBar.Max = Me.Count - 1

    End Sub


    ''' <summary>
    ''' The cursor lives in the same ValueLabels collection as the timestamp labels and is drawn as
    ''' a black triangle with a grid line.
    ''' </summary>
    Private Sub InitializeCursor()
        Me.m_Cursor = Chart1.ChartArea.AxisX.ValueLabels.AddNewLabel()
        Me.m_Cursor.Appearance = ValueLabelAppearanceEnum.TriangleMarker
        Me.m_Cursor.Color = Color.Black
        Me.m_Cursor.GridLine = True
        Me.m_Cursor.MarkerSize = 6
    End Sub

    Public Sub SetPositionCursor(ByVal a_Position As Integer)
        If Me.m_Cursor Is Nothing Then
            InitializeCursor()
        End If

        Me.m_Cursor.NumericValue = a_Position

        If Me.m_NoOfValuesVisible > -1 Then

            ' Example with 20 visible and Step 0.05: positions below 10 keep the scrollbar at 0,
            ' and position 30 gives 0.05*30 - 0.05*10 = 1.0; the halving is floating-point, so 21
            ' visible gives a threshold of 10.5.
            If a_Position < (Me.m_NoOfValuesVisible / 2) Then
                Chart1.ChartArea.AxisX.ScrollBar.Value = 0
            Else
                Chart1.ChartArea.AxisX.ScrollBar.Value = Chart1.ChartArea.AxisX.ScrollBar.Step * a_Position - (Chart1.ChartArea.AxisX.ScrollBar.Step * (Me.m_NoOfValuesVisible / 2))
            End If

        End If
    End Sub

    Public Sub ResetPositionCursor()
        If Me.m_Cursor IsNot Nothing Then
            ' The cursor is found by reference rather than by a stored index; Exit For stops the
            ' loop right after RemoveAt shrinks the collection.
            For i As Integer = 0 To Chart1.ChartArea.AxisX.ValueLabels.Count - 1
                If Chart1.ChartArea.AxisX.ValueLabels(i) Is Me.m_Cursor Then
                    Chart1.ChartArea.AxisX.ValueLabels.RemoveAt(i)
                    Me.m_Cursor = Nothing
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Sub SetTrendNames(ByVal a_Names As String())
        ' The series labels keep each TrendInfo.Unit, not UnitText.
        If a_Names.Length <> Me.m_ChartSeries.Length Then
            Throw New System.ArgumentException("Invalid number of texts passed to SetTrendNames.")
        End If

        For i As Integer = 0 To a_Names.Length - 1
            Me.m_ChartSeries(i).Label = a_Names(i) & " [" & Me.m_Trends(i).Unit & "]"
        Next
    End Sub

    Public Sub Clear()
        ' Rebuilds from m_Trends, so the Y range returns to 0 to 18, every series is shown again
        ' with its TrendInfo.Unit label, and m_ShowDots is reapplied.
        InitializeChart()
    End Sub

    Public Sub AutoScale()
        ' Both bounds start at 0, so the resulting range always includes 0.
        Dim dblMin As Double = 0
        Dim dblMax As Double = 0

        If Me.Count = 0 Then Return

        For Each series As ChartDataSeries In Me.m_ChartSeries
            For j As Integer = 0 To series.Y.Length - 1
                If CType(series.Y(j), Double) > dblMax Then
                    dblMax = CType(series.Y(j), Double)
                ElseIf CType(series.Y(j), Double) < dblMin Then
                    dblMin = CType(series.Y(j), Double)
                End If
            Next
        Next

        'Set a little offset
        Chart1.ChartArea.AxisY.Min = dblMin
        ' Example: a maximum of 50 gives an axis maximum of 55; if every value is 0 or below, the
        ' maximum stays 0, and the minimum never gets an offset.
        Chart1.ChartArea.AxisY.Max = dblMax + (dblMax * 0.1)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.m_MaxTrendValueNo + 1
        End Get
    End Property

    ''' <summary>
    ''' Lets pending window messages run, as an append loop does between points. Returns False
    ''' when an update that ran meanwhile changed the number of points, so the loop stops and
    ''' leaves the curve as that update set it.
    ''' </summary>
    Public Function DoEventsKeepsPoints() As Boolean
        ' If a handler runs Clear while messages are pumped, Count drops to 0 and the comparison
        ' returns False.
        Dim plottedCount As Integer = Count
        Application.DoEvents()
        Return Count = plottedCount
    End Function

    Public Property YMin() As Double
        Get
            Return Chart1.ChartArea.AxisY.Min
        End Get
        Set(ByVal Value As Double)
            Chart1.ChartArea.AxisY.Min = Value
        End Set
    End Property

    Public Property YMax() As Double
        Get
            Return Chart1.ChartArea.AxisY.Max
        End Get
        Set(ByVal Value As Double)
            Chart1.ChartArea.AxisY.Max = Value

        End Set
    End Property

    Public Property NoOfVisibleValues() As Integer
        Get
            Return Me.m_NoOfValuesVisible
        End Get
        Set(ByVal Value As Integer)

            Me.m_NoOfValuesVisible = Value
            ' Rescales at once, so the new window size applies without waiting for another
            ' AddValues.
            SetScale()

        End Set
    End Property

    Public Property ShowDot() As Boolean
        Get
            Return Me.m_ShowDots
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowDots = Value

            ' Updates the existing series; InitializeChart also reads m_ShowDots, so the choice
            ' survives Clear.
            If Value Then
                For i As Integer = 0 To Me.m_Trends.Length - 1
                    Me.m_ChartSeries(i).SymbolStyle.Shape = SymbolShapeEnum.Box
                Next
            Else
                For i As Integer = 0 To Me.m_Trends.Length - 1
                    Me.m_ChartSeries(i).SymbolStyle.Shape = SymbolShapeEnum.None
                Next
            End If
        End Set
    End Property

    Public Property LegendVisible() As Boolean
        Get
            Return Chart1.Legend.Visible
        End Get
        Set(ByVal Value As Boolean)
            Chart1.Legend.Visible = Value
        End Set
    End Property

    Public Property YAxisText() As String
        Get
            Return Me.m_YAxisText
        End Get
        Set(ByVal Value As String)
            Me.m_YAxisText = Value
            ' Example: with UnitText "m", "Values in [UNIT]" becomes "Values in [m]"; with an
            ' empty UnitText, the whole "[UNIT]" including its brackets is removed. IIf evaluates
            ' both Replace calls every time.
            Chart1.ChartArea.AxisY.Text = CStr(IIf(String.IsNullOrEmpty(UnitText), Me.m_YAxisText.Replace("[UNIT]", ""), Me.m_YAxisText.Replace(UNIT_REPLACE_STRING, UnitText)))
        End Set
    End Property

    Public Property YAxisTExtAlignment() As StringAlignment
        Get
            Return Chart1.ChartArea.AxisY.Alignment
        End Get
        Set(ByVal Value As StringAlignment)
            Chart1.ChartArea.AxisY.Alignment = Value
        End Set
    End Property

    Public Property YAxisTextHorizontal() As Boolean
        Get
            ' Only Rotate270 reads back as vertical; any other rotation reports True.
            If Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate270 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate0
            Else
                Chart1.ChartArea.AxisY.Rotation = RotationEnum.Rotate270
            End If
        End Set
    End Property

    Public Property ToolTipTimestampLabel() As String
        Get
            Return Me.m_ToolTipTimestampLabel
        End Get
        Set(ByVal Value As String)
            Me.m_ToolTipTimestampLabel = Value
        End Set
    End Property

    Public Property ToolTipValueLabel() As String
        Get
            Return Me.m_ToolTipValueLabel
        End Get
        Set(ByVal Value As String)
            Me.m_ToolTipValueLabel = Value
        End Set
    End Property

    Public Property UnitText() As String
        Get
            Return Me.m_UnitText
        End Get
        Set(ByVal Value As String)
            Me.m_UnitText = Value
            Me.YAxisText = Me.m_YAxisText
            For i As Integer = 0 To Me.m_Trends.Length - 1
                ' Every trend label now uses UnitText in place of its own TrendInfo.Unit, until
                ' SetTrendNames or Clear rebuild the labels from TrendInfo.Unit.
                Me.m_ChartSeries(i).Label = Me.m_Trends(i).Name & " [" & UnitText & "]"
            Next
        End Set
    End Property

    ''' <summary>
    ''' Default property, so curve(i) = False hides trend i; any display state other than Exclude
    ''' reads back as visible.
    ''' </summary>
    Default Public Property SingleTrendVisible(ByVal a_Idx As Integer) As Boolean
        Get
            If Me.m_ChartSeries(a_Idx).Display = SeriesDisplayEnum.Exclude Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.m_ChartSeries(a_Idx).Display = SeriesDisplayEnum.Show
            Else
                Me.m_ChartSeries(a_Idx).Display = SeriesDisplayEnum.Exclude
            End If
        End Set
    End Property

    Public ReadOnly Property Chart() As C1Chart
        Get
            Return Chart1
        End Get
    End Property

    ''' <summary>
    ''' Maps the mouse position to data coordinates, rounds X with CInt (which rounds halves to
    ''' even) to a point index, and reads that point's timestamp label and value. Series are matched
    ''' by label, so when two trends share a label the later one sets the text.
    ''' </summary>
    Private Sub Chart1_ShowTooltip(ByVal sender As Object, ByVal e As ShowTooltipEventArgs) Handles Chart1.ShowTooltip
        If TypeOf sender Is ChartDataSeries Then
            Dim ser As ChartDataSeries = CType(sender, ChartDataSeries)

            Dim p As Point = Control.MousePosition
            p = Chart1.PointToClient(p)

            Dim X, Y As Double
            Dim ok As Boolean
            ok = ser.Group.CoordToDataCoord(p.X, p.Y, X, Y)
            If (ok) Then
                Dim iX As Integer = CInt(X)
                For i As Integer = 0 To (Me.m_ChartSeries.Length - 1)
                    If (Me.m_ChartSeries(i).Label = ser.Label) Then
                        ' The value is shown with three decimals and UnitText, not the trend's own
                        ' Unit.
                        e.TooltipText = ser.Label & vbCrLf & Me.ToolTipTimestampLabel & ": " & vbTab & Chart1.ChartArea.AxisX.ValueLabels(CDbl(iX)).Text & vbCrLf & Me.ToolTipValueLabel & ": " & vbTab & vbTab & CType(Me.m_ChartSeries(i).Y(iX), Double).ToString("0.000") & " " & Me.UnitText
                    End If
                Next
            Else
                e.TooltipText = ""
            End If
        End If

    End Sub
End Class
