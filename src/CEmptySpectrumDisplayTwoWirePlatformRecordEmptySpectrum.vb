' Displays a one-dimensional empty-spectrum record as a bar chart whose x values are distances
' computed from each sample index. DrawSpectrum stores the latest record, rebuilds the single bar
' series and then rescales the axes. Passing Nothing redraws the stored record, which is how
' resizing, chart changes and tooltip text changes refresh the view. ClearChart fills a 1024-point
' zero placeholder, and ChartChanged keeps the hidden second Y axis scrollbar in step with the
' first. m_DrawSpectrumRunning keeps chart edits made during a draw from starting another draw,
' and the tooltip handler reads the stored record to label the hovered bar.
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B800

''' <summary>
''' This control is used to display the empty spectrum of two-wire platform devices.
''' Technically it puts together different standard GUI elements.
''' The DTM-author does not need to know the details. 
''' The only thing he has to care about is to fill the member sigField with data. This must be a 1-dimensional array containing all the data to be displayed.
''' Each value represents the next spectrum line.
'''  SpectrumDisplay.DrawSpectrum(TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum data)
'''  SpectrumDisplay.ClearChart()
''' </summary>
Partial Public Class CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum
    Inherits UserControl

    Public Enum SpectrumXAxisOptions
        LengthInMeters
        SpectrumLines
    End Enum

    ''' <summary>
    ''' Input record for DrawSpectrum. This class reads only sigField, the two device-calculated
    ''' conversion values, LengthUnit, UnitText, EmptySpectrumType and MaxDisplayedHeight.
    ''' </summary>
    Public Class TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum
        ''' <summary>
        ''' Holds the amplitudes, one bar per element; each element's index becomes its x position
        ''' through GetDistanceScale. When this is Nothing, no bars are added.
        ''' </summary>
        Public Property sigField As Double()
        Public Property formSensorCalibrationOffset As Double
        Public Property formSensorCalibrationFactor As Double
        Public Property formAntennaExtension As Double
        Public Property formDistancePiece As Double
        Public Property formReferenceOffset As Double
        Public Property LengthUnit As Integer
        Public Property UnitText As String = "m"
        ''' <summary>
        ''' ScaleXAxis compares this with SPECTRUM_TYPE_FULL_MAX and SPECTRUM_TYPE_FULL_AVERAGE; any
        ''' other value makes MaxDisplayedHeight the x scrollbar maximum.
        ''' </summary>
        Public Property EmptySpectrumType As Integer = 0
        Public Property MaxDisplayedHeight As Double = 100
        Public Property formDeviceCalculatedConversionFactor As Double
        Public Property formDeviceCalculatedConversionOffset As Double
        Public Property AmplitudeScalingFactor As Double = 0.0
    End Class

    Private Const SPECTRUM_TYPE_FULL_MAX As Integer = 0
    Private Const SPECTRUM_TYPE_FULL_AVERAGE As Integer = 1

    Private Precision As String = "F3"
    ''' <summary>
    ''' Unit code of the device-calculated distances; GetDistanceScale converts from it to the
    ''' record's LengthUnit, and GetIndexByDistance converts back.
    ''' </summary>
    Private Const DEFAULT_LENGTH_UNIT As Integer = 17709

    Private DEFAULT_BACKCOLOR As Color = Color.White
    Private CHART_COLOR As Color = Color.Blue
    ''' <summary>
    ''' Point count of the placeholder series written by ClearChart; it matches the x scrollbar
    ''' maximum of 1023 set in MyInitialize.
    ''' </summary>
    Private Const INITIAL_NO_OF_ITEMS As Integer = 1024
    Private Const PEAK_TRIANGLE_SIZE As Integer = 9

    Private m_SpectrumSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
    Private m_ThresholdSeries As C1.Win.C1Chart.ChartDataSeries = Nothing

    ''' <summary>
    ''' Last record passed to DrawSpectrum, kept so that DrawSpectrum(Nothing) and the tooltip
    ''' handler can reuse it. Only ClearChart(True) clears it.
    ''' </summary>
    Private m_SpectrumData As TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum = Nothing
    ''' <summary>
    ''' True while DrawSpectrum rebuilds the chart; Chart1_ChartChanged checks it so that it does
    ''' not start a nested redraw.
    ''' </summary>
    Private m_DrawSpectrumRunning As Boolean = False

    Private m_Threshold As System.Windows.Forms.Label
    Private m_MaximumPeak As System.Windows.Forms.Label
    Private m_CorrectedPeak As System.Windows.Forms.Label

    Private m_TooltipIndex As String = "Index"
    Private m_TooltipAmplitude As String = "Amplitude"
    Private m_TooltipDistance As String = "Distance"

    Public Sub New()
        InitializeComponent()
        '
        ' Add any initialization after the InitializeComponent() call.
        '
        MyInitialize()
    End Sub

    ''' <summary>
    ''' Sets a fixed 0 to 100 Y axis labelled [%], which stays until the first ScaleYAxis call. The
    ''' second Y axis is set up hidden, and Chart1_ChartChanged later mirrors the primary scrollbar
    ''' onto it.
    ''' </summary>
    Private Sub MyInitialize()

        Chart1.BackColor = DEFAULT_BACKCOLOR
        Chart1.ChartArea.Style.BackColor = DEFAULT_BACKCOLOR
        Chart1.BorderStyle = BorderStyle.None

        Chart1.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
        Chart1.ChartArea.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
        Chart1.ChartArea.Style.Border.Rounding.LeftTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightBottom = 0
        Chart1.ChartArea.Style.Border.Rounding.LeftBottom = 0

        Chart1.ChartArea.AxisX.Min = 0
        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.ScrollBar.Max = 1023
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near
        Chart1.ToolTip.Enabled = True
        Chart1.ToolTip.AutoPopDelay = 20000
        Chart1.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar

        Chart1.ChartArea.AxisX.Alignment = StringAlignment.Far

        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisY.Text = "[%]"
        Chart1.ChartArea.AxisY.Min = 0
        Chart1.ChartArea.AxisY.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY.ScrollBar.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Alignment = StringAlignment.Far

        ' The second Y axis stays invisible; only its scrollbar maximum and position are kept in
        ' step with the primary axis.
        Chart1.ChartArea.AxisY2.Visible = False
        Chart1.ChartArea.AxisY2.Min = 0
        Chart1.ChartArea.AxisY2.Max = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY2.ScrollBar.Max = 100

        ' Leaves a zero-filled placeholder series so the chart has content before any data
        ' arrives.
        ClearChart()
    End Sub

    ''' <summary>
    ''' Replaces every series in group 0 with one empty blue series and points m_SpectrumSeries at
    ''' it, so any earlier points are gone.
    ''' </summary>
    Public Sub CreateNewSeries()
        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        m_SpectrumSeries = Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
        With m_SpectrumSeries
            .FillStyle.Color1 = CHART_COLOR
            .FillStyle.Color2 = CHART_COLOR
            .LineStyle.Color = CHART_COLOR
        End With
    End Sub

    ''' <summary>
    ''' With True, the stored record is dropped, so later DrawSpectrum(Nothing) calls only clear the
    ''' chart. Otherwise the record is kept and only the chart content is reset.
    ''' </summary>
    Public Sub ClearChart(Optional ByVal a_ResetAllCpectrumData As Boolean = False)
        If a_ResetAllCpectrumData Then
            m_SpectrumData = Nothing
        End If

        Chart1.ChartArea.PlotArea.AlarmZones.Clear()
        Chart1.ChartLabels.LabelsCollection.Clear()

        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Chart1.ChartArea.AxisY.ValueLabels.Clear()

        ' Series in the second chart group are removed too; only group 0 is refilled below.
        Chart1.ChartGroups(1).ChartData.SeriesList.Clear()

        CreateNewSeries()
        ' Fills X = 0 to 1023 with Y = 0 so an empty chart still spans the full default index
        ' range.
        For i As Integer = 0 To INITIAL_NO_OF_ITEMS - 1
            m_SpectrumSeries.X.Add(i)
            m_SpectrumSeries.Y.Add(0)
        Next

    End Sub

    ''' <summary>
    ''' Sets only the x scrollbar range, not the axis limits. Infinite bounds mean DrawSpectrum saw
    ''' no samples (the minimum stays +Infinity and the maximum -Infinity), so they fall back to 0
    ''' and 100. m_SpectrumData must be set before this is called.
    ''' </summary>
    Private Sub ScaleXAxis(ByVal a_MinXAxis As Double, ByVal a_MaxXAxis As Double)
        If (Double.IsInfinity(a_MinXAxis)) Then
            a_MinXAxis = 0
        End If

        If (Double.IsInfinity(a_MaxXAxis)) Then
            a_MaxXAxis = 100
        End If

        ' For types 0 and 1, the range ends at the largest computed distance; for any other type,
        ' it ends at MaxDisplayedHeight whatever the data.
        If m_SpectrumData.EmptySpectrumType = SPECTRUM_TYPE_FULL_MAX Or m_SpectrumData.EmptySpectrumType = SPECTRUM_TYPE_FULL_AVERAGE Then
            Chart1.ChartArea.AxisX.ScrollBar.Max = a_MaxXAxis
        Else
            Chart1.ChartArea.AxisX.ScrollBar.Max = m_SpectrumData.MaxDisplayedHeight
        End If

        Chart1.ChartArea.AxisX.ScrollBar.Min = a_MinXAxis
    End Sub

    ''' <summary>
    ''' Starts at 0.01 rather than 0, so an all-zero or empty series still gives a positive axis
    ''' maximum; for example, the values {0, 3.2, 1.5} give 3.2.
    ''' </summary>
    Private Function GetMaxY() As Double
        Dim current_max As Double = 0.01
        For i As Integer = 0 To m_SpectrumSeries.Y.Length - 1
            If CDbl(m_SpectrumSeries.Y(i)) > current_max Then
                current_max = CDbl(m_SpectrumSeries.Y(i))
            End If
        Next
        Return current_max
    End Function

    ''' <summary>
    ''' Fits both Y axes to the highest bar and gives their scrollbars 5 % headroom; a peak of 80
    ''' sets the axis maximum to 80 and the scrollbar maximum to 84.
    ''' </summary>
    Private Sub ScaleYAxis()
        Dim max_Y As Double = GetMaxY()

        Chart1.ChartArea.AxisY.Max = max_Y
        Chart1.ChartArea.AxisY2.Max = max_Y
        Chart1.ChartArea.AxisY.ScrollBar.Max = max_Y + max_Y * 0.05
        Chart1.ChartArea.AxisY2.ScrollBar.Max = max_Y + max_Y * 0.05
    End Sub

    ''' <summary>
    ''' Passing Nothing redraws the stored record, and passing a record replaces it. The series is
    ''' rebuilt from sigField and then rescaled: fully when the Y scrollbar is unzoomed (Scale 1),
    ''' otherwise only when the new peak exceeds the current scrollbar maximum, keeping the zoom
    ''' window.
    ''' </summary>
    Public Sub DrawSpectrum(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum)
        m_DrawSpectrumRunning = True

        Dim minXAxis As Double = Double.PositiveInfinity
        Dim maxXAxis As Double = Double.NegativeInfinity

        ' With no new record and none stored there is nothing to draw, so only the placeholder is
        ' shown.
        If a_SpectrumData Is Nothing And m_SpectrumData Is Nothing Then
            ClearChart()
            Exit Sub
        End If

        ' Once past the check above, this stores a_SpectrumData whenever it is not Nothing;
        ' Nothing keeps the previous record.
        If a_SpectrumData IsNot Nothing Or m_SpectrumData Is Nothing Then
            m_SpectrumData = a_SpectrumData
        End If

        ' ClearChart refills the placeholder, and CreateNewSeries then discards it, so only the
        ' real samples remain.
        ClearChart()
        CreateNewSeries()

        If m_SpectrumData.sigField Is Nothing = False Then
            For i As Integer = 0 To m_SpectrumData.sigField.Length - 1
                ' X holds converted distances rather than indices, so the bars sit along a length
                ' axis; the minimum and maximum are tracked for ScaleXAxis.
                Dim distance As Double = GetDistanceScale(m_SpectrumData, i)
                m_SpectrumSeries.X.Add(distance)

                If (distance < minXAxis) Then
                    minXAxis = distance
                End If

                If (distance > maxXAxis) Then
                    maxXAxis = distance
                End If

                m_SpectrumSeries.Y.Add(m_SpectrumData.sigField(i))
            Next
        End If

        ' Scale 1 means the Y axis is not zoomed, so both axes are refitted to the new data.
        If Chart1.ChartArea.AxisY.ScrollBar.Scale = 1 Then
            ScaleXAxis(minXAxis, maxXAxis)
            ScaleYAxis()
        Else
            ' When zoomed in, the visible span and offset are turned into absolute units, the axis
            ' is refitted, and Scale and Value are recomputed to keep the same window. For
            ' example, Max 100, Scale 0.5 and Value 0.4 give a window 50 high starting 20 up. A
            ' new peak of 200 then makes Max 210, Scale 50/210 ≈ 0.238 and Value 20/160 = 0.125.
            If GetMaxY() > Chart1.ChartArea.AxisY.ScrollBar.Max Then
                Dim oldVisiblePartOfScrollbar As Double = Chart1.ChartArea.AxisY.ScrollBar.Max * Chart1.ChartArea.AxisY.ScrollBar.Scale
                Dim oldHiddenPartOfScrollbar As Double = (Chart1.ChartArea.AxisY.ScrollBar.Max - oldVisiblePartOfScrollbar) * Chart1.ChartArea.AxisY.ScrollBar.Value

                ScaleYAxis()
                Dim newScrollbarScale As Double = oldVisiblePartOfScrollbar / Chart1.ChartArea.AxisY.ScrollBar.Max
                Dim newScrollbarValue As Double = oldHiddenPartOfScrollbar / (Chart1.ChartArea.AxisY.ScrollBar.Max - oldVisiblePartOfScrollbar)

                Chart1.ChartArea.AxisY.ScrollBar.Scale = newScrollbarScale
                Chart1.ChartArea.AxisY.ScrollBar.Value = newScrollbarValue
            End If


        End If

        m_DrawSpectrumRunning = False
    End Sub

    ''' <summary>
    ''' Draws a filled downward-pointing triangle in an a_size by a_size bitmap, with its top edge
    ''' across the full width and its tip at the bottom centre.
    ''' </summary>
    Private Function GetTriangleSouth(ByVal a_color As Color, ByVal a_size As Integer) As Image
        Dim bm As New Bitmap(a_size, a_size)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim MyBrush As New SolidBrush(a_color)

        Dim localPoints() As Point = New Point(2) {New Point(0, 0), New Point(a_size - 1, 0), New Point(CInt(a_size / 2), a_size - 1)}
        g.FillPolygon(MyBrush, localPoints)

        Return bm
    End Function

    ''' <summary>
    ''' Works like GetTriangleSouth but points right: the left edge runs the full height and the tip
    ''' sits at the middle of the right edge.
    ''' </summary>
    Private Function GetTriangleEast(ByVal a_color As Color, ByVal a_size As Integer) As Image
        Dim bm As New Bitmap(a_size, a_size)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim MyBrush As New SolidBrush(a_color)

        Dim localPoints() As Point = New Point(2) {New Point(0, 0), New Point(a_size - 1, CInt(a_size / 2)), New Point(0, a_size - 1)}
        g.FillPolygon(MyBrush, localPoints)

        Return bm
    End Function

    ''' <summary>
    ''' Maps a sample index to a distance as factor * index + offset in the base unit, then converts
    ''' that to the record's LengthUnit. For example, factor 0.01, offset 0.5 and index 100 give 1.5
    ''' before conversion.
    ''' </summary>
    Private Function GetDistanceScale(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum, ByVal a_Idx As Double) As Double
        Return CSpectrumUnitConversion.ConvertValue((a_SpectrumData.formDeviceCalculatedConversionFactor * a_Idx) + a_SpectrumData.formDeviceCalculatedConversionOffset, DEFAULT_LENGTH_UNIT, a_SpectrumData.LengthUnit)
    End Function

    ''' <summary>
    ''' Reverses GetDistanceScale by converting back to the base unit and solving for the index, so
    ''' 1.5 with factor 0.01 and offset 0.5 gives 100. A factor of 0 yields Infinity or NaN rather
    ''' than an exception.
    ''' </summary>
    Private Function GetIndexByDistance(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatformRecordEmptySpectrum, ByVal a_DistanceValue As Double) As Double
        Dim baseDistance As Double = CSpectrumUnitConversion.ConvertValue(a_DistanceValue, a_SpectrumData.LengthUnit, DEFAULT_LENGTH_UNIT)
        Return (baseDistance - a_SpectrumData.formDeviceCalculatedConversionOffset) / (a_SpectrumData.formDeviceCalculatedConversionFactor)
    End Function

    ''' <summary>
    ''' Returns all three axes to unzoomed (Scale 1, position 0), so the next DrawSpectrum takes the
    ''' full-rescale branch.
    ''' </summary>
    Public Sub ResetScale()
        Chart1.ChartArea.AxisX.ScrollBar.Value = 0
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
        Chart1.ChartArea.AxisY.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY.ScrollBar.Scale = 1
        Chart1.ChartArea.AxisY2.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = 1
    End Sub

    Public Property XAxisText() As String
        Get
            Return Chart1.ChartArea.AxisX.Text
        End Get
        Set(ByVal value As String)
            Chart1.ChartArea.AxisX.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Each tooltip label setter calls DrawSpectrum(Nothing), so the stored record is replotted;
    ''' with no stored record the chart is just cleared.
    ''' </summary>
    Public Property TooltipIndex() As String
        Get
            Return m_TooltipIndex
        End Get
        Set(ByVal value As String)
            m_TooltipIndex = value
            DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipAmplitude() As String
        Get
            Return m_TooltipAmplitude
        End Get
        Set(ByVal value As String)
            m_TooltipAmplitude = value
            DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipDistance() As String
        Get
            Return m_TooltipDistance
        End Get
        Set(ByVal value As String)
            m_TooltipDistance = value
            DrawSpectrum(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Resizing replots the stored record.
    ''' </summary>
    Private Sub CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        DrawSpectrum(Nothing)
    End Sub

    ''' <summary>
    ''' Copies the Y scrollbar position and scale to Y2 on every change, even during a draw. The
    ''' redraw after that is skipped while DrawSpectrum runs, so its own chart edits do not recurse.
    ''' </summary>
    Private Sub Chart1_ChartChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chart1.ChartChanged

        Chart1.ChartArea.AxisY2.ScrollBar.Value = Chart1.ChartArea.AxisY.ScrollBar.Value
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = Chart1.ChartArea.AxisY.ScrollBar.Scale

        If m_DrawSpectrumRunning Then
            Exit Sub
        End If

        DrawSpectrum(Nothing)
    End Sub

    ''' <summary>
    ''' Reacts only to the spectrum series and only once a record is stored. The distance is
    ''' recomputed from the point index rather than read from the series.
    ''' </summary>
    Private Sub Chart1_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles Chart1.ShowTooltip
        If (sender Is m_SpectrumSeries) AndAlso m_SpectrumData IsNot Nothing Then
            Dim index As Integer = e.PointIndex

            Dim amplitudeValue As Double = 0
            If m_SpectrumSeries.Length >= index - 1 And index >= 0 Then
                amplitudeValue = CDbl(m_SpectrumSeries.Y(index))
            End If

            Dim distanceValue As Double = GetDistanceScale(m_SpectrumData, index)

            Dim strIdx As String = Environment.NewLine & TooltipIndex & " = " & index.ToString & Environment.NewLine
            ' Uses the invariant culture with three decimals, so the decimal separator is a dot
            ' whatever the system locale.
            Dim strAmplitude As String = TooltipAmplitude & " = " & amplitudeValue.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) & Environment.NewLine
            Dim strDistance As String = TooltipDistance & " = " & distanceValue.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) & " " & m_SpectrumData.UnitText & Environment.NewLine

            e.TooltipText = ""
            e.TooltipText += strIdx & strAmplitude & strDistance
            ' Removes the trailing newline after the distance line; the leading newline before the
            ' index line stays.
            e.TooltipText = e.TooltipText.Remove(e.TooltipText.LastIndexOf(Environment.NewLine))
        End If
    End Sub
End Class
