' Shows one spectrum as a bar chart, with range zones, threshold lines and triangle markers drawn
' over it, and tooltips for bars and markers. DrawSpectrum stores the data in m_SpectrumData and
' rebuilds the chart from it. It fills the bar series, scales both axes, adds two threshold line
' series and four alarm zones. The X axis shows either raw spectrum indices or distances from
' GetDistanceScale, depending on m_XAxisOption. The Paint handler draws the markers and records
' their pixel rectangles, which MouseMove then hit-tests to show tooltips. Property setters and
' ChartChanged call DrawSpectrum(Nothing) to redraw the stored data, and m_DrawSpectrumRunning
' keeps ChartChanged from re-entering a draw already in progress.
Option Explicit On
Imports System.Windows.Forms
Imports C1.Win.C1Chart

Public Class CSpectrumDisplayTwoWirePlatform

#Region "Spectrum display class TSpectrumData definition"
    ''' <summary>
    ''' Carries one spectrum and its evaluation results to DrawSpectrum. Every position is a
    ''' spectrum index. Indices become X values directly in SpectrumLines mode, or go through
    ''' GetDistanceScale in LengthInMeters mode.
    ''' </summary>
    Public Class TSpectrumDataTwoWirePlatform
        ''' <summary>
        ''' Amplitudes, one bar per element, with the element position as the index. When Nothing,
        ''' DrawSpectrum adds no bars but still builds the zones and threshold lines.
        ''' </summary>
        Public Property SpectrumData() As Double()

        ''' <summary>
        ''' The search range is drawn as a blue outlined zone, and ScaleXAxis extends the axis 10%
        ''' of its span past the end. The tooltip adds a distance line only for indices strictly
        ''' between start and end.
        ''' </summary>
        Public Property spcSearchRangeStartIndex() As Integer
        Public Property spcSearchRangeEndIndex() As Integer
        ''' <summary>
        ''' The plausibility range is drawn as an orange patterned zone. Bar tooltips strictly
        ''' inside it get the header and the peak details.
        ''' </summary>
        Public Property spcPlausibilityRangeStartIndex() As Integer
        Public Property spcPlausibilityRangeEndIndex() As Integer
        ''' <summary>
        ''' Only the start index is read here. It is the X value where the left threshold line
        ''' series ends and the right one begins.
        ''' </summary>
        Public Property spcTankBottomRangeStartIndex() As Integer
        Public Property spcTankBottomRangeEndIndex() As Integer
        ''' <summary>
        ''' Far edge of the hatched idle zone, which starts at the smallest X value of the drawn
        ''' spectrum.
        ''' </summary>
        Public Property spcBlockDistanceIndex() As Integer
        ''' <summary>
        ''' Index of the blue triangle marker drawn at the top of the plot. It is also listed in the
        ''' marker and bar tooltips.
        ''' </summary>
        Public Property spcMaximumPeakIndex() As Integer
        Public Property spcMaximumPeakAmplitude() As Double
        ''' <summary>
        ''' Declared as Double, so it can be fractional. It is converted like the other indices for
        ''' the orange marker, and tooltips show it with three decimals.
        ''' </summary>
        Public Property spcLastEvaluatedPeakIndex() As Double
        ''' <summary>
        ''' Amplitude, in percent, of both horizontal threshold line series and of the two edge
        ''' triangles.
        ''' </summary>
        Public Property MinPeakRequired() As Double
        ''' <summary>
        ''' ScaleYAxis raises the Y range to this value plus 5% whenever the spectrum peak would
        ''' leave it off-scale.
        ''' </summary>
        Public Property spcThresholdUpperRange() As Double
        Public Property spcThresholdBottomRange() As Double
        Public Property formSensorCalibrationOffset() As Double
        Public Property formSensorCalibrationFactor() As Double
        Public Property formAntennaExtension() As Double
        Public Property formDistancePiece() As Double
        Public Property formReferenceOffset() As Double
        ''' <summary>
        ''' Appended after every distance shown in tooltips.
        ''' </summary>
        Public Property LengthUnitText() As String = "m"
        ''' <summary>
        ''' Unit code that GetDistanceScale converts into from DEFAULT_LENGTH_UNIT.
        ''' </summary>
        Public Property LengthUnit() As Integer = 0
        Public Property TankHeight() As Double = 100.0

        ''' <summary>
        ''' Linear mapping from index to distance in DEFAULT_LENGTH_UNIT: factor * index + offset.
        ''' For example, factor 0.01, offset 0.5 and index 200 give 2.5 before unit conversion.
        ''' </summary>
        Public Property deviceCalculatedConversionFactor As Double
        Public Property deviceCalculatedConversionOffset As Double
    End Class
#End Region

#Region "Spectrum display members"
    ''' <summary>
    ''' Numeric format for tooltip values: fixed point with three decimals. It is mostly applied
    ''' with the invariant culture.
    ''' </summary>
    Private Precision As String = "F3"

    Dim DEFAULT_BACKCOLOR As System.Drawing.Color = Color.White
    Dim CHART_COLOR As Drawing.Color = Drawing.Color.Blue
    ''' <summary>
    ''' Number of zero-valued placeholder points ClearChart puts on the empty chart. It matches the
    ''' initial X scrollbar maximum of 1023 set in MyInitialize.
    ''' </summary>
    Private Const INITIAL_NO_OF_ITEMS As Integer = 1024

    ''' <summary>
    ''' Pixel size used both for each triangle's edge and for its square hit rectangle. Integer
    ''' division gives half size 9 \ 2 = 4.
    ''' </summary>
    Private Const PEAK_TRIANGLE_SIZE As Integer = 9
    ''' <summary>
    ''' Unit code of the raw factor * index + offset distance. It is the source unit in
    ''' GetDistanceScale and the target unit in GetIndexByDistance.
    ''' </summary>
    Private Const DEFAULT_LENGTH_UNIT As Integer = &H452D
    ''' <summary>
    ''' Pixel rectangles of the four markers, written while painting and tested in MouseMove. They
    ''' stay empty until a marker is painted, so Contains is false before then.
    ''' </summary>
    Private LeftMinPeakTriangleTooltipArea As New RectangleF(0, 0, 0, 0)
    Private RighMinPeakTriangleTooltipArea As New RectangleF(0, 0, 0, 0)
    Private MaximumPeakMarkerTriangleTooltipArea As New RectangleF(0, 0, 0, 0)
    Private LastEvaluatedPeakMarkerTriangleTooltipArea As New RectangleF(0, 0, 0, 0)
    ''' <summary>
    ''' One ToolTip per marker, so each can be shown or hidden independently of the others.
    ''' </summary>
    Private LeftMinPeakTriangleTooltip As New ToolTip()
    Private RightMinPeakTriangleTooltip As New ToolTip()
    Private MaximumPeakMarkerTriangleTooltip As New ToolTip()
    Private LastEvaluatedPeakMarkerTriangleTooltip As New ToolTip()
    ''' <summary>
    ''' Remember the position and text last passed to Show for each marker. MouseMove re-shows a
    ''' tooltip only when one of these changes, instead of on every mouse event.
    ''' </summary>
    Private PreviousLeftMinPeakTriangleTooltip As New TTip
    Private PreviuosRightMinPeakTriangleTooltip As New TTip
    Private PreviousMaximumPeakMarkerTriangleTooltip As New TTip
    Private PreviousLastEvaluatedPeakMarkerTriangleTooltip As New TTip
    Private m_ThresholdUp As System.Windows.Forms.Label
    Private m_ThresholdDown As System.Windows.Forms.Label
    Private m_MaximumPeak As System.Windows.Forms.Label
    Private m_CorrectedPeak As System.Windows.Forms.Label
    ''' <summary>
    ''' Bar series in chart group 0, replaced by each CreateNewSeries call. The two threshold line
    ''' series live in group 1, an XY plot, and supply the colors of the edge triangles.
    ''' </summary>
    Private m_SpectrumSeries As ChartDataSeries = Nothing
    Private m_MinPeakRightSeries As ChartDataSeries = Nothing
    Private m_MinPeakLeftSeries As ChartDataSeries = Nothing
    Private m_ThresholdConnectorSeries As ChartDataSeries = Nothing
    ''' <summary>
    ''' Chooses between raw indices and converted distances for every X value, zone edge and marker
    ''' computed in this class.
    ''' </summary>
    Private m_XAxisOption As SpectrumXAxisOptions = SpectrumXAxisOptions.LengthInMeters
    ''' <summary>
    ''' Used only in LengthInMeters mode: when True, the X scrollbar reaches the largest distance
    ''' instead of the search range end plus 10%.
    ''' </summary>
    Private m_XAxisShowAll As Boolean = False
    ''' <summary>
    ''' Last spectrum passed in. DrawSpectrum(Nothing) redraws from it, and ClearChart(True) sets it
    ''' back to Nothing.
    ''' </summary>
    Private m_SpectrumData As TSpectrumDataTwoWirePlatform = Nothing
    ''' <summary>
    ''' Label texts used to build tooltips. The matching public properties replace them and trigger
    ''' a redraw.
    ''' </summary>
    Private m_TooltipMaximumPeakIndex As String = "Maximum peak index"
    Private m_TooltipMaximumPeakAmplitude As String = "Maximum peak amplitude"
    Private m_TooltipLastEvaluatedPeak As String = "Last evaluated peak"
    Private m_TooltipPlausibleWindow As String = "Plausible window"
    Private m_TooltipIndex As String = "Index"
    Private m_TooltipAmplitude As String = "Amplitude"
    Private m_TooltipDistance As String = "Distance"
    ''' <summary>
    ''' Has no public property in this class; MouseMove uses it for both edge triangles.
    ''' </summary>
    Private m_TooltipMinPeak As String = "Minimum peak"
    ''' <summary>
    ''' True while DrawSpectrum runs. ChartChanged checks it so that chart changes made during
    ''' drawing do not start a nested DrawSpectrum.
    ''' </summary>
    Private m_DrawSpectrumRunning As Boolean = False
#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because it creates Chart1, which MyInitialize
    ''' configures.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call MyInitialize()
    End Sub

    ''' <summary>
    ''' Sets borderless white styling, scrollbars on all axes, a 0..100 percent Y axis, and chart
    ''' types: bars for group 0, an XY plot for group 1. It ends with ClearChart so a placeholder
    ''' spectrum series exists before any data arrives.
    ''' </summary>
    Private Sub MyInitialize()
        ' Initialize chart.control
        Chart1.BackColor = DEFAULT_BACKCOLOR
        Chart1.ChartArea.Style.BackColor = DEFAULT_BACKCOLOR

        ' No border around chart.control
        Chart1.BorderStyle = System.Windows.Forms.BorderStyle.None

        ' Chart style definition
        Chart1.Style.Border.BorderStyle = BorderStyleEnum.Empty
        Chart1.ChartArea.Style.Border.BorderStyle = BorderStyleEnum.Empty
        Chart1.ChartArea.Style.Border.Rounding.LeftTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightBottom = 0
        Chart1.ChartArea.Style.Border.Rounding.LeftBottom = 0

        ' Init x axis
        Chart1.ChartArea.AxisX.Min = 0
        ' The scrollbar maximum of 1023 matches the INITIAL_NO_OF_ITEMS placeholders at X 0..1023.
        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisX.ScrollBar.Max = 1023
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near

        ' Tooltip
        Chart1.ToolTip.Enabled = True
        ' Bar tooltips stay up for 20000 ms, that is 20 seconds.
        Chart1.ToolTip.AutoPopDelay = 20000

        ' Set chart type
        Chart1.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
        ' An XY plot lets the threshold line series use arbitrary X values, such as distances or
        ' scrollbar limits.
        Chart1.ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot

        ' Init y axis
        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisY.Text = "[%]"
        Chart1.ChartArea.AxisY.Min = 0
        Chart1.ChartArea.AxisY.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY.ScrollBar.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Alignment = StringAlignment.Far

        ' Init right y axis
        Chart1.ChartArea.AxisY2.Visible = False
        Chart1.ChartArea.AxisY2.Min = 0
        Chart1.ChartArea.AxisY2.Max = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY2.ScrollBar.Max = 100

        ' Create chart series
        Call ClearChart(False)
    End Sub

    ''' <summary>
    ''' Drops every group 0 series and creates a new bar series in CHART_COLOR. It reassigns
    ''' m_SpectrumSeries, which ShowTooltip compares against its sender.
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
    ''' When the argument is True, it also forgets the stored spectrum and empties the marker hit
    ''' rectangles, so marker tooltips stop appearing. It always removes zones, labels and both
    ''' groups' series, then adds a bar series holding INITIAL_NO_OF_ITEMS zero points.
    ''' </summary>
    Public Sub ClearChart(Optional ByVal a_ResetAllCpectrumData As Boolean = False)
        Dim i As Integer = 0

        If a_ResetAllCpectrumData Then
            m_SpectrumData = Nothing
            LeftMinPeakTriangleTooltipArea = RectangleF.Empty
            RighMinPeakTriangleTooltipArea = RectangleF.Empty
            MaximumPeakMarkerTriangleTooltipArea = RectangleF.Empty
            LastEvaluatedPeakMarkerTriangleTooltipArea = RectangleF.Empty
        End If

        ' Required because DrawSpectrum adds four new zones per call. Without this clear, zones
        ' would pile up on every redraw.
        Chart1.ChartArea.PlotArea.AlarmZones.Clear()
        Chart1.ChartLabels.LabelsCollection.Clear()
        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Chart1.ChartArea.AxisY.ValueLabels.Clear()

        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        Chart1.ChartGroups(1).ChartData.SeriesList.Clear()

        CreateNewSeries()

        'Populate chart with all available data to so Tooltip functionality will be available at all times
        For i = 0 To INITIAL_NO_OF_ITEMS - 1
            ' Placeholder points at X = 0..1023 with amplitude 0.
            m_SpectrumSeries.X.Add(i)

            m_SpectrumSeries.Y.Add(0)
        Next i
    End Sub

    ''' <summary>
    ''' Sets the X scrollbar range. In SpectrumLines mode it uses the search range: start 100 and
    ''' end 600 give max 600 + 500 * 0.1 = 650 and min 0. In distance mode it does the same in
    ''' converted units, or uses a_MaxXAxis when m_XAxisShowAll is set. The minimum is a_MinXAxis.
    ''' Requires m_SpectrumData to be set.
    ''' </summary>
    Private Sub ScaleXAxis(ByVal a_MinXAxis As Double, ByVal a_MaxXAxis As Double)
        ' Values < -Infinity or > Infinity not possible!
        If Double.IsInfinity(a_MinXAxis) Then a_MinXAxis = 0
        ' Infinite bounds reach here when DrawSpectrum had no amplitudes, because its min and max
        ' start at +/-Infinity. They are replaced by 0 and 100.
        If Double.IsInfinity(a_MaxXAxis) Then a_MaxXAxis = 100

        ' In index mode both arguments are ignored.
        If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
            Chart1.ChartArea.AxisX.ScrollBar.Max = m_SpectrumData.spcSearchRangeEndIndex + ((m_SpectrumData.spcSearchRangeEndIndex - m_SpectrumData.spcSearchRangeStartIndex) * 0.1)
            Chart1.ChartArea.AxisX.ScrollBar.Min = 0
        Else 'LengthInMeters
            If m_XAxisShowAll Then
                Chart1.ChartArea.AxisX.ScrollBar.Max = a_MaxXAxis
            Else
                Chart1.ChartArea.AxisX.ScrollBar.Max = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeEndIndex) _
                + ((GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeEndIndex) - GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeStartIndex)) * 0.1)
            End If
            Chart1.ChartArea.AxisX.ScrollBar.Min = a_MinXAxis
        End If
    End Sub

    ''' <summary>
    ''' Largest amplitude in the current bar series. It starts at 1e-15, so an empty or all-zero
    ''' spectrum still yields a positive maximum rather than 0. CDbl is needed because series values
    ''' are Objects.
    ''' </summary>
    Private Function GetMaxY() As Double
        ' Init with minimum possible value
        GetMaxY = 1.0E-15

        For i As Integer = 0 To m_SpectrumSeries.Y.Length - 1
            If CDbl(m_SpectrumSeries.Y(i)) > GetMaxY Then GetMaxY = m_SpectrumSeries.Y(i)
        Next i
    End Function

    ''' <summary>
    ''' Sets both Y axes to the peak amplitude, with the scrollbars 5% higher. For example, peak 40
    ''' gives axis max 40 and scrollbar max 42. If that scrollbar max is below
    ''' spcThresholdUpperRange, for example 60, all four limits become 63 so the threshold stays in
    ''' view.
    ''' </summary>
    Private Sub ScaleYAxis()
        Dim MaxY As Double

        MaxY = GetMaxY()
        Chart1.ChartArea.AxisY.Max = MaxY
        Chart1.ChartArea.AxisY2.Max = MaxY
        Chart1.ChartArea.AxisY.ScrollBar.Max = MaxY + (MaxY * 0.05)
        Chart1.ChartArea.AxisY2.ScrollBar.Max = MaxY + (MaxY * 0.05)

        'Show threshold upper range also if signal is to low
        If Chart1.ChartArea.AxisY.ScrollBar.Max < m_SpectrumData.spcThresholdUpperRange Then
            Chart1.ChartArea.AxisY.Max = m_SpectrumData.spcThresholdUpperRange + (m_SpectrumData.spcThresholdUpperRange * 0.05)
            Chart1.ChartArea.AxisY2.Max = m_SpectrumData.spcThresholdUpperRange + (m_SpectrumData.spcThresholdUpperRange * 0.05)
            Chart1.ChartArea.AxisY.ScrollBar.Max = m_SpectrumData.spcThresholdUpperRange + (m_SpectrumData.spcThresholdUpperRange * 0.05)
            Chart1.ChartArea.AxisY2.ScrollBar.Max = m_SpectrumData.spcThresholdUpperRange + (m_SpectrumData.spcThresholdUpperRange * 0.05)
        End If
    End Sub

    ''' <summary>
    ''' Draws the east-pointing triangle at the left plot edge, at height MinPeakRequired, and
    ''' stores its hit rectangle. Nothing is drawn when DataCoordToCoord reports the point cannot be
    ''' mapped. It reads the line color from m_MinPeakLeftSeries, which DrawSpectrum creates.
    ''' </summary>
    Public Sub DrawBottomThresholdTriangle(ByVal a_Graphics As Graphics)
        Dim X As Single
        Dim Y As Single
        Dim IsDrawed As Boolean

        If m_SpectrumData IsNot Nothing Then
            IsDrawed = Chart1.ChartGroups(1).DataCoordToCoord(Chart1.ChartArea.AxisX.Min, m_SpectrumData.MinPeakRequired, X, Y)
            If IsDrawed Then
                ' Hit rectangle X-9..X by Y-4..Y+5, which covers the triangle whose tip touches X.
                LeftMinPeakTriangleTooltipArea.X = X - PEAK_TRIANGLE_SIZE
                LeftMinPeakTriangleTooltipArea.Y = Y - (PEAK_TRIANGLE_SIZE \ 2)
                LeftMinPeakTriangleTooltipArea.Width = PEAK_TRIANGLE_SIZE
                LeftMinPeakTriangleTooltipArea.Height = PEAK_TRIANGLE_SIZE
                GetTriangleEast(a_Graphics, m_MinPeakLeftSeries.LineStyle.Color, PEAK_TRIANGLE_SIZE, X, Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of DrawBottomThresholdTriangle: the triangle sits at AxisX.Max and points west. Its
    ''' hit rectangle lies to the right of the tip, and the color comes from m_MinPeakRightSeries.
    ''' </summary>
    Public Sub DrawUpperThresholdTriangle(ByVal a_Graphics As Graphics)
        Dim X As Single
        Dim Y As Single
        Dim IsDrawed As Boolean

        If m_SpectrumData IsNot Nothing Then
            IsDrawed = Chart1.ChartGroups(1).DataCoordToCoord(Chart1.ChartArea.AxisX.Max, m_SpectrumData.MinPeakRequired, X, Y)
            If IsDrawed Then
                RighMinPeakTriangleTooltipArea.X = X
                RighMinPeakTriangleTooltipArea.Y = Y - (PEAK_TRIANGLE_SIZE \ 2)
                RighMinPeakTriangleTooltipArea.Width = PEAK_TRIANGLE_SIZE
                RighMinPeakTriangleTooltipArea.Height = PEAK_TRIANGLE_SIZE
                GetTriangleWest(a_Graphics, m_MinPeakRightSeries.LineStyle.Color, PEAK_TRIANGLE_SIZE, X, Y)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a blue south-pointing triangle above the plot top at the maximum peak's X. The index
    ''' is used directly or converted to distance to match the current axis mode.
    ''' </summary>
    Public Sub DrawMaximumPeakMarkerTriangle(ByVal a_Graphics As Graphics)
        Dim X As Single
        Dim Y As Single
        Dim IsDrawed As Boolean

        If m_SpectrumData IsNot Nothing Then
            Dim XValue As Double

            If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                XValue = m_SpectrumData.spcMaximumPeakIndex
            Else
                XValue = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcMaximumPeakIndex)
            End If

            ' AxisY.Max maps to the top edge of the plot, so the triangle's tip rests on it.
            IsDrawed = Chart1.ChartGroups(1).DataCoordToCoord(XValue, Chart1.ChartArea.AxisY.Max, X, Y)

            If IsDrawed Then
                ' Hit rectangle X-4..X+5 by Y-9..Y, directly above the tip.
                MaximumPeakMarkerTriangleTooltipArea.X = X - (PEAK_TRIANGLE_SIZE \ 2)
                MaximumPeakMarkerTriangleTooltipArea.Y = Y - PEAK_TRIANGLE_SIZE
                MaximumPeakMarkerTriangleTooltipArea.Width = PEAK_TRIANGLE_SIZE
                MaximumPeakMarkerTriangleTooltipArea.Height = PEAK_TRIANGLE_SIZE
                GetTriangleSouth(a_Graphics, Color.Blue, PEAK_TRIANGLE_SIZE, X, Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as DrawMaximumPeakMarkerTriangle, but orange and raised by one triangle size. When the
    ''' two peaks share an X value, the markers stack instead of overlapping.
    ''' </summary>
    Public Sub DrawLastEvaluatedPeakMarkerTriangle(ByVal a_Graphics As Graphics)
        Dim X As Single
        Dim Y As Single
        Dim IsDrawed As Boolean

        If m_SpectrumData IsNot Nothing Then
            Dim XValue As Double

            If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                XValue = m_SpectrumData.spcLastEvaluatedPeakIndex
            Else
                XValue = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcLastEvaluatedPeakIndex)
            End If

            IsDrawed = Chart1.ChartGroups(1).DataCoordToCoord(XValue, Chart1.ChartArea.AxisY.Max, X, Y)
            If IsDrawed Then
                LastEvaluatedPeakMarkerTriangleTooltipArea.X = X - (PEAK_TRIANGLE_SIZE \ 2)
                ' The triangle occupies Y-18..Y-10 because it is drawn with base Y-9, so the hit
                ' rectangle starts two sizes (18 px) above the plot top.
                LastEvaluatedPeakMarkerTriangleTooltipArea.Y = Y - 18 'Set line below
                LastEvaluatedPeakMarkerTriangleTooltipArea.Width = PEAK_TRIANGLE_SIZE
                LastEvaluatedPeakMarkerTriangleTooltipArea.Height = PEAK_TRIANGLE_SIZE
                ' CInt rounds the Single pixel Y before subtracting the size to raise the
                ' triangle.
                GetTriangleSouth(a_Graphics, Color.Orange, PEAK_TRIANGLE_SIZE, X, CInt(Y) - (PEAK_TRIANGLE_SIZE))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing redraws the stored spectrum, for example after an axis mode change. If
    ''' nothing is stored either, the chart is cleared and left without zones. Otherwise it rebuilds
    ''' everything: bars, axis ranges, two threshold lines and four zones, in that order, because
    ''' zone heights read the scaled AxisY.Max. Exceptions are traced, not rethrown.
    ''' </summary>
    Public Sub DrawSpectrum(ByVal a_SpectrumData As TSpectrumDataTwoWirePlatform)
        Try
            ' Set first so that ChartChanged events raised by the chart updates below are ignored.
            m_DrawSpectrumRunning = True

            ' Start at opposite infinities so the first X value sets both bounds. With no
            ' amplitudes they stay infinite, which ScaleXAxis handles.
            Dim DEV_MinDistanceValue As Double = Double.PositiveInfinity    'Mechanism to limit display flicker
            Dim DEV_MaxDistanceValue As Double = Double.NegativeInfinity

            ' Check if we got new spectrum data or not
            If a_SpectrumData Is Nothing And m_SpectrumData Is Nothing Then
                ' Neither new nor stored data exists.
                ClearChart()
                Exit Sub
            ElseIf a_SpectrumData Is Nothing And m_SpectrumData IsNot Nothing Then
                ' No new data received, re-display old data (for selecteion change LengthInMeters, LengthInIndex)
            Else
                m_SpectrumData = a_SpectrumData
            End If

            ' Reset chart
            ClearChart()

            ' ClearChart filled the series with 1024 placeholders. A fresh series discards them,
            ' so only real amplitudes are plotted.
            CreateNewSeries()

            If m_SpectrumData.SpectrumData IsNot Nothing Then
                ' Each amplitude gets an X value of its index or its converted distance, and the
                ' running min and max X are tracked for ScaleXAxis and the idle zone.
                For i As Integer = 0 To m_SpectrumData.SpectrumData.Length - 1
                    If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then

                        m_SpectrumSeries.X.Add(i)

                        ' Lower limit of display range is always reference point
                        Chart1.ChartArea.AxisX.ScrollBar.Min = 0

                        ' Limit DEV_ values to currently displayed range for x-axis when changing between Meter/Feet and
                        ' Index representation. This prevents the strange jumping effect while changing views.
                        If i < DEV_MinDistanceValue Then DEV_MinDistanceValue = i
                        If i > DEV_MaxDistanceValue Then DEV_MaxDistanceValue = i
                    Else
                        'LengthInMeters

                        ' ************************************************************
                        ' * Convert the index value into distance in meters or feet *
                        ' ************************************************************
                        Dim DistanceValue As Double = GetDistanceScale(m_SpectrumData, i)

                        ' Distances replace indices as X values, so zone and marker positions must
                        ' use the same conversion.
                        m_SpectrumSeries.X.Add(DistanceValue)

                        ' Limit DEV_ values to currently displayed range for x-axis when changing between Meter/Feet and
                        ' Index representation. This prevents the strange jumping effect while changing views.
                        If DistanceValue < DEV_MinDistanceValue Then DEV_MinDistanceValue = DistanceValue
                        If DistanceValue > DEV_MaxDistanceValue Then DEV_MaxDistanceValue = DistanceValue
                    End If

                    ' Y values are the same in both axis modes.
                    m_SpectrumSeries.Y.Add(m_SpectrumData.SpectrumData(i))
                Next i
            End If

            ' A Y scale of 1.0 means the Y axis is not zoomed, so both axes are rescaled from
            ' scratch. When zoomed, the X axis is left alone and Y changes only if the new peak
            ' exceeds the scrollbar range.
            If Chart1.ChartArea.AxisY.ScrollBar.Scale = 1.0 Then
                ' Init value
                ScaleXAxis(DEV_MinDistanceValue, DEV_MaxDistanceValue)
                ScaleYAxis()
            Else
                If GetMaxY() > Chart1.ChartArea.AxisY.ScrollBar.Max Then
                    Dim MaxPixelValueCurrentScale As Double
                    Dim PixelValueChartArea As Double
                    Dim NewScale As Double
                    Dim NewValue As Double

                    ' Keeps the visible span and offset in data units. Example: Max 100, Scale
                    ' 0.5, Value 0.4 gives span 50 and offset (100 - 50) * 0.4 = 20. If ScaleYAxis
                    ' then sets Max 210, NewScale = 50 / 210 ≈ 0.238 and NewValue = 20 / 160 =
                    ' 0.125, which shows the same 50-unit window.
                    MaxPixelValueCurrentScale = Chart1.ChartArea.AxisY.ScrollBar.Max * Chart1.ChartArea.AxisY.ScrollBar.Scale
                    PixelValueChartArea = (Chart1.ChartArea.AxisY.ScrollBar.Max - (MaxPixelValueCurrentScale)) * Chart1.ChartArea.AxisY.ScrollBar.Value
                    ScaleYAxis()

                    NewScale = MaxPixelValueCurrentScale / Chart1.ChartArea.AxisY.ScrollBar.Max
                    NewValue = PixelValueChartArea / (Chart1.ChartArea.AxisY.ScrollBar.Max - MaxPixelValueCurrentScale)

                    Chart1.ChartArea.AxisY.ScrollBar.Scale = NewScale
                    Chart1.ChartArea.AxisY.ScrollBar.Value = NewValue
                End If
            End If

            ' Draw threshold check below
            ' m_MinPeakLeftSeries and m_MinPeakRightSeries are created with Chart1.ChartGroups(1)
            ' and not with Chart1.ChartGroups(0) like the spectrum series
            ' Alarm zone definitions -----------------------------------------------------------
            Dim TankBottomX As Double = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcTankBottomRangeStartIndex)
            ' Distance by default, replaced by the raw index in SpectrumLines mode.
            If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then TankBottomX = m_SpectrumData.spcTankBottomRangeStartIndex
            ' Threshold line from the X scrollbar minimum to the tank bottom start, at
            ' MinPeakRequired height. It is black, and the right edge triangle takes its color.
            m_MinPeakRightSeries = Chart1.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
            With m_MinPeakRightSeries
                .SymbolStyle.Shape = SymbolShapeEnum.None
                .LineStyle.Color = Color.Black

                .X.Add(Chart1.ChartArea.AxisX.ScrollBar.Min)
                .Y.Add(m_SpectrumData.MinPeakRequired)

                .X.Add(TankBottomX)
                .Y.Add(m_SpectrumData.MinPeakRequired)
            End With

            ' Continues the threshold line from the tank bottom start to the X scrollbar maximum.
            m_MinPeakLeftSeries = Chart1.ChartGroups(1).ChartData.SeriesList.AddNewSeries()
            With m_MinPeakLeftSeries
                .SymbolStyle.Shape = SymbolShapeEnum.None
                .LineStyle.Color = Color.Black

                .X.Add(TankBottomX)
                .Y.Add(m_SpectrumData.MinPeakRequired)

                .X.Add(Chart1.ChartArea.AxisX.ScrollBar.Max)
                .Y.Add(m_SpectrumData.MinPeakRequired)
            End With

            ' Search range zone
            With Chart1.ChartArea.PlotArea.AlarmZones.AddNewZone()
                ' Search range zone: blue outline, transparent fill and no pattern. It spans the
                ' full plot height.
                .BackColor = Color.Transparent
                .ForeColor = Color.Blue
                .Shape = AlarmZoneShapeEnum.Rectangle
                .LowerExtent = 0
                ' Set after axis scaling, so the zone reaches the current top of the Y axis.
                .UpperExtent = Chart1.ChartArea.AxisY.Max

                If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                    .NearExtent = m_SpectrumData.spcSearchRangeStartIndex
                    .FarExtent = m_SpectrumData.spcSearchRangeEndIndex
                Else ' LengthInMeters
                    .NearExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeStartIndex)
                    .FarExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeEndIndex)
                End If

                .Visible = True
            End With

            ' Idle zone
            With Chart1.ChartArea.PlotArea.AlarmZones.AddNewZone()
                ' Idle zone: light gray hatching from the smallest drawn X value up to the block
                ' distance.
                .BackColor = Color.Transparent
                .ForeColor = Color.LightGray
                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal
                .PatternVisible = True
                .Shape = AlarmZoneShapeEnum.Rectangle
                .LowerExtent = 0
                .UpperExtent = Chart1.ChartArea.AxisY.Max
                ' This is +Infinity when the spectrum had no amplitudes.
                .NearExtent = (DEV_MinDistanceValue)
                If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                    .FarExtent = (m_SpectrumData.spcBlockDistanceIndex)
                Else 'LengthInMeters
                    .FarExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcBlockDistanceIndex)
                End If
                .Visible = True
            End With

            ' Plausibility zone
            With Chart1.ChartArea.PlotArea.AlarmZones.AddNewZone()
                ' Plausibility zone: orange 20% pattern over the plausibility range.
                .BackColor = Color.Transparent
                .ForeColor = Color.Orange
                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent20
                .PatternVisible = True
                .Shape = AlarmZoneShapeEnum.Rectangle
                .LowerExtent = 0
                .UpperExtent = Chart1.ChartArea.AxisY.Max
                If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                    .NearExtent = m_SpectrumData.spcPlausibilityRangeStartIndex
                    .FarExtent = m_SpectrumData.spcPlausibilityRangeEndIndex
                Else ' LengthInMeters
                    .NearExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcPlausibilityRangeStartIndex)
                    .FarExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcPlausibilityRangeEndIndex)
                End If
                .Visible = True
            End With
            ' Zone beyond search range
            With Chart1.ChartArea.PlotArea.AlarmZones.AddNewZone()
                ' Hatched zone from the search range end to the X scrollbar maximum set by
                ' ScaleXAxis.
                .BackColor = Color.Transparent
                .ForeColor = Color.LightGray
                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal
                .PatternVisible = True
                .Shape = AlarmZoneShapeEnum.Rectangle
                .LowerExtent = 0
                .UpperExtent = Chart1.ChartArea.AxisY.Max
                If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                    .NearExtent = m_SpectrumData.spcSearchRangeEndIndex
                Else 'LengthInMeters
                    .NearExtent = GetDistanceScale(m_SpectrumData, m_SpectrumData.spcSearchRangeEndIndex)
                End If
                .FarExtent = Chart1.ChartArea.AxisX.ScrollBar.Max
                .Visible = True
            End With
            ' Cleared on the normal path, and also in the Catch, so later ChartChanged events
            ' redraw again.
            m_DrawSpectrumRunning = False

        Catch ex As Exception
            m_DrawSpectrumRunning = False
            ' The chart keeps whatever was built before the failure.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Fills a downward triangle whose tip is one pixel above (a_X, a_Y). Size 9 gives half-width
    ''' CInt(4.5) = 4 by round-half-to-even, so X=100, Y=50 gives points (96,41), (100,49),
    ''' (104,41). Single callers' coordinates are rounded to Integer on the call.
    ''' </summary>
    Private Sub GetTriangleSouth(ByVal a_Graphics As Graphics, ByVal a_color As Color, ByVal a_size As Integer, ByVal a_X As Integer, ByVal a_Y As Integer)
        'a_X = X Coord
        'a_Y = Y Coord

        'define desired color 
        Dim sb As SolidBrush = New SolidBrush(a_color)
        'create the 3 triangle points
        Dim myPoints() As Point = {New Point(a_X - CInt(a_size / 2), a_Y - (a_size)), New Point(a_X, a_Y - 1), New Point(a_X + CInt(a_size / 2), a_Y - (a_size))}
        'draw a polygon with the points mentioned above
        a_Graphics.FillPolygon(sb, myPoints)
        'clean object resource
        sb.Dispose()
    End Sub

    ''' <summary>
    ''' Fills a left-pointing triangle with its tip at (a_X, a_Y) and its base a_size pixels to the
    ''' right. With size 9 the base spans a_Y-4..a_Y+4.
    ''' </summary>
    Private Sub GetTriangleWest(ByVal a_Graphics As Graphics, ByVal a_color As Color, ByVal a_size As Integer, ByVal a_X As Integer, ByVal a_Y As Integer)
        'a_x = X Coord
        'a_y = Y Coord

        'define desired color 
        Dim sb As SolidBrush = New SolidBrush(a_color)
        'create the 3 triangle points
        Dim myPoints() As Point = {New Point(a_X + a_size, a_Y + CInt(a_size / 2)), New Point(a_X, a_Y), New Point(a_X + a_size, a_Y - CInt(a_size / 2))}
        'draw a polygon with the points mentioned above
        a_Graphics.FillPolygon(sb, myPoints)
        'clean object resource
        sb.Dispose()
    End Sub
    ''' <summary>
    ''' Fills a right-pointing triangle with its tip at (a_X, a_Y) and its base a_size pixels to the
    ''' left.
    ''' </summary>
    Private Sub GetTriangleEast(ByVal a_Graphics As Graphics, ByVal a_color As Color, ByVal a_size As Integer, ByVal a_X As Integer, ByVal a_Y As Integer)
        'a_x = X coord
        'a_y = Y coord

        'define desired color 
        Dim sb As SolidBrush = New SolidBrush(a_color)
        'create the 3 triangle points
        Dim myPoints() As Point = {New Point(a_X - a_size, a_Y + CInt(a_size / 2)), New Point(a_X, a_Y), New Point(a_X - a_size, a_Y - CInt(a_size / 2))}
        'draw a polygon with the points mentioned above
        a_Graphics.FillPolygon(sb, myPoints)
        'clean object resource
        sb.Dispose()
    End Sub
    ''' <summary>
    ''' Maps an index to factor * index + offset in DEFAULT_LENGTH_UNIT, then converts that value to
    ''' the unit in LengthUnit. It accepts fractional indices such as spcLastEvaluatedPeakIndex.
    ''' </summary>
    Private Function GetDistanceScale(ByVal a_SpectrumData As TSpectrumDataTwoWirePlatform, ByVal a_Idx As Double) As Double
        'These values (Factor & Offset) are computed inside the application logic!
        Return CSpectrumUnitConversion.ConvertValue((a_SpectrumData.deviceCalculatedConversionFactor * a_Idx) + a_SpectrumData.deviceCalculatedConversionOffset, DEFAULT_LENGTH_UNIT, a_SpectrumData.LengthUnit)
    End Function

    ''' <summary>
    ''' Inverse of GetDistanceScale: converts back to DEFAULT_LENGTH_UNIT, subtracts the offset and
    ''' divides by the factor. With factor 0.01 and offset 0.5, distance 2.5 gives (2.5 - 0.5) /
    ''' 0.01 = 200. A zero factor gives Infinity or NaN under Double division.
    ''' </summary>
    Private Function GetIndexByDistance(ByVal a_SpectrumData As TSpectrumDataTwoWirePlatform, ByVal a_DistanceValue As Double) As Double
        Return (CSpectrumUnitConversion.ConvertValue(a_DistanceValue, a_SpectrumData.LengthUnit, DEFAULT_LENGTH_UNIT) - a_SpectrumData.deviceCalculatedConversionOffset) / a_SpectrumData.deviceCalculatedConversionFactor
    End Function

    ''' <summary>
    ''' Returns all three axes to unzoomed, unscrolled state. The next DrawSpectrum then takes the
    ''' full rescale branch, because the Y scale equals 1.0. Nothing is redrawn here.
    ''' </summary>
    Public Sub ResetScale()
        Chart1.ChartArea.AxisX.ScrollBar.Value = 0
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1.0
        Chart1.ChartArea.AxisY.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY.ScrollBar.Scale = 1.0
        Chart1.ChartArea.AxisY2.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = 1.0
    End Sub

#Region "Members for XAxis"
    ''' <summary>
    ''' Setting this redraws the stored spectrum, which recomputes the X scrollbar range.
    ''' </summary>
    Public Property XAxisShowAllIndices() As Boolean
        Get
            Return m_XAxisShowAll
        End Get
        Set(ByVal Value As Boolean)
            m_XAxisShowAll = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Enum SpectrumXAxisOptions
        LengthInMeters
        SpectrumLines
    End Enum

    ''' <summary>
    ''' Switching modes redraws with every X value, zone edge and threshold line recomputed in the
    ''' new units. Scroll position and zoom are kept.
    ''' </summary>
    Public Property XAxisOption() As SpectrumXAxisOptions
        Get
            Return m_XAxisOption
        End Get
        Set(ByVal Value As SpectrumXAxisOptions)
            m_XAxisOption = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Passes through to the X axis title without redrawing.
    ''' </summary>
    Public Property XAxisText() As String
        Get
            Return Chart1.ChartArea.AxisX.Text
        End Get
        Set(ByVal Value As String)
            Chart1.ChartArea.AxisX.Text = Value
        End Set
    End Property
#End Region

#Region "Properties for Tooltip"
    ''' <summary>
    ''' This and the following tooltip text setters store the text and redraw the stored spectrum.
    ''' The texts are read when a tooltip is built.
    ''' </summary>
    Public Property TooltipMaximumPeakIndex() As String
        Get
            Return m_TooltipMaximumPeakIndex
        End Get
        Set(ByVal Value As String)
            m_TooltipMaximumPeakIndex = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipMaximumPeakAmplitude() As String
        Get
            Return m_TooltipMaximumPeakAmplitude
        End Get
        Set(ByVal Value As String)
            m_TooltipMaximumPeakAmplitude = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipLastEvaluatedPeak() As String
        Get
            Return m_TooltipLastEvaluatedPeak
        End Get
        Set(ByVal Value As String)
            m_TooltipLastEvaluatedPeak = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipPlausibleWindow() As String
        Get
            Return m_TooltipPlausibleWindow
        End Get
        Set(ByVal Value As String)
            m_TooltipPlausibleWindow = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipIndex() As String
        Get
            Return m_TooltipIndex
        End Get
        Set(ByVal Value As String)
            m_TooltipIndex = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipAmplitude() As String
        Get
            Return m_TooltipAmplitude
        End Get
        Set(ByVal Value As String)
            m_TooltipAmplitude = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property

    Public Property TooltipDistance() As String
        Get
            Return m_TooltipDistance
        End Get
        Set(ByVal Value As String)
            m_TooltipDistance = Value
            Call DrawSpectrum(Nothing)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Draws the four markers over the finished chart on every paint. This refreshes their hit
    ''' rectangles, so MouseMove always tests the last painted positions.
    ''' </summary>
    Private Sub C1Chart1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Chart1.Paint
        DrawBottomThresholdTriangle(e.Graphics)
        DrawUpperThresholdTriangle(e.Graphics)
        DrawMaximumPeakMarkerTriangle(e.Graphics)
        DrawLastEvaluatedPeakMarkerTriangle(e.Graphics)
    End Sub

    ''' <summary>
    ''' Forces a repaint after scrolling, which also redraws the markers at their new pixel
    ''' positions.
    ''' </summary>
    Private Sub Chart1_AxisScroll(ByVal sender As Object, ByVal e As C1.Win.C1Chart.AxisScrollEventArgs) Handles Chart1.AxisScroll
        ' Reenable chart update (always after scrolling!!)
        Chart1.Update()
    End Sub

    ''' <summary>
    ''' Copies the Y scrollbar state to the hidden Y2 axis. It then redraws from stored data, except
    ''' while DrawSpectrum is itself making changes.
    ''' </summary>
    Private Sub Chart1_ChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Chart1.ChartChanged
        Chart1.ChartArea.AxisY2.ScrollBar.Value = Chart1.ChartArea.AxisY.ScrollBar.Value
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = Chart1.ChartArea.AxisY.ScrollBar.Scale

        If Not m_DrawSpectrumRunning Then DrawSpectrum(Nothing)
    End Sub

    ''' <summary>
    ''' Builds the tooltip for a spectrum bar only. The point index is used as the spectrum index,
    ''' and its distance comes from that index in either axis mode. Text parts are added by range: a
    ''' header and peak details inside the plausibility range, and distance inside the search range,
    ''' with both checks strict.
    ''' </summary>
    Private Sub Chart1_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles Chart1.ShowTooltip
        If sender Is m_SpectrumSeries AndAlso m_SpectrumData IsNot Nothing Then
            Dim PtIdx As Integer = e.PointIndex
            Dim Y As Double = 0.0

            ' Y stays 0 when the point index fails this check.
            If m_SpectrumSeries.Length >= PtIdx - 1 And PtIdx >= 0 Then
                Y = m_SpectrumSeries.Y(PtIdx)
            End If
            Dim Distance As Double = GetDistanceScale(m_SpectrumData, PtIdx)

            ' **************************************************************************
            ' * Set Tooltip text 
            ' **************************************************************************

            'Build plausible window text
            Dim plausiblewindow_text As String = "----------" & TooltipPlausibleWindow & "----------" & vbCrLf

            'Build index/distance/amplitude text
            Dim IndexDistanceAmplitudeText As String = vbCrLf & _
                                                        TooltipIndex & " = " + PtIdx.ToString() & vbCrLf & _
                                                        TooltipAmplitude & " = " + Y.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) + " %" & vbCrLf

            Dim DistanceText As String = TooltipDistance & " = " + Distance.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) + " " & m_SpectrumData.LengthUnitText & vbCrLf

            'Build separation line text
            Dim separationline_text As String = ""
            ' Loops from 0 to Length inclusive, giving Length + 1 dashes. Header
            ' "----------Plausible window----------" plus CRLF has 38 characters, so the line gets
            ' 39 dashes.
            For i As Integer = 0 To plausiblewindow_text.Length
                separationline_text += "-"
            Next i
            separationline_text += vbCrLf

            'Build last evaluated peak text
            Dim lastevaluatedpeak_text As String = ""
            ' Both branches show the raw index with three decimals. String.Format here uses the
            ' current culture, unlike the invariant formatting elsewhere.
            If m_XAxisOption = SpectrumXAxisOptions.LengthInMeters Then ' LengthInMeters
                lastevaluatedpeak_text = m_TooltipLastEvaluatedPeak & " = " & String.Format("{0:" & Precision & "}", m_SpectrumData.spcLastEvaluatedPeakIndex)
            Else 'index
                lastevaluatedpeak_text = m_TooltipLastEvaluatedPeak & " = " & String.Format("{0:" & Precision & "}", m_SpectrumData.spcLastEvaluatedPeakIndex)
            End If
            lastevaluatedpeak_text += vbCrLf & separationline_text

            'Build maximum peak text
            If m_XAxisOption = SpectrumXAxisOptions.LengthInMeters Then  ' LengthInMeters
                ' Adds maximum peak index and amplitude below the separator. Only the index-mode
                ' form ends with CRLF.
                lastevaluatedpeak_text += m_TooltipMaximumPeakIndex & " = " & m_SpectrumData.spcMaximumPeakIndex.ToString() & vbCrLf & _
                                          m_TooltipMaximumPeakAmplitude & " = " + m_SpectrumData.spcMaximumPeakAmplitude.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) + " %"
            Else    'index
                lastevaluatedpeak_text += m_TooltipMaximumPeakIndex & " = " & m_SpectrumData.spcMaximumPeakIndex.ToString() & vbCrLf & _
                                          m_TooltipMaximumPeakAmplitude & " = " + m_SpectrumData.spcMaximumPeakAmplitude.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) & " %" & vbCrLf
            End If

            ' Starts from an empty string so each call builds the text from scratch.
            e.TooltipText = ""

            ' Check if index is within Plausibililty range
            If PtIdx > m_SpectrumData.spcPlausibilityRangeStartIndex And PtIdx < m_SpectrumData.spcPlausibilityRangeEndIndex Then e.TooltipText += plausiblewindow_text

            ' Index and amplitude are always present for a spectrum bar.
            e.TooltipText += IndexDistanceAmplitudeText
            ' Check if index is within Search range
            If PtIdx > m_SpectrumData.spcSearchRangeStartIndex And PtIdx < m_SpectrumData.spcSearchRangeEndIndex Then e.TooltipText += DistanceText

            ' Check if index is within Plausibililty range
            If PtIdx > m_SpectrumData.spcPlausibilityRangeStartIndex And PtIdx < m_SpectrumData.spcPlausibilityRangeEndIndex Then
                ' A second separator sits between the amplitude block and the peak details.
                e.TooltipText += separationline_text
                e.TooltipText += lastevaluatedpeak_text
            End If

            ' LastIndexOf finds the final CRLF, and Remove drops it and everything after it, so
            ' the tooltip has no trailing blank line.
            If e.TooltipText.EndsWith(vbCrLf) Then e.TooltipText = e.TooltipText.Remove(e.TooltipText.LastIndexOf(vbCrLf))
        End If
    End Sub
#Region "5 Cursors - Show tooltip (if mouse over cursor)"
    ''' <summary>
    ''' Handles each marker rectangle independently. Inside a rectangle, its tooltip is shown unless
    ''' position and text match the last Show. Outside, the tooltip is hidden and its remembered
    ''' state reset. Marker texts read m_SpectrumData, whose markers have been painted when a
    ''' rectangle is non-empty.
    ''' </summary>
    Private Sub CSpectrumDisplayTwoWirePlatform_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseMove
        If LeftMinPeakTriangleTooltipArea.Contains(e.X, e.Y) Then
            'Left-Top Min peak
            Dim LeftMinPeakTriangleTooltipText As String = m_TooltipMinPeak & " = " & m_SpectrumData.MinPeakRequired.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) & " %"
            ' The tooltip is skipped only when the pixel position and text are both unchanged,
            ' which avoids flicker from repeated Show calls.
            If Not (PreviousLeftMinPeakTriangleTooltip.x = e.X And PreviousLeftMinPeakTriangleTooltip.y = e.Y And _
               PreviousLeftMinPeakTriangleTooltip.Text = LeftMinPeakTriangleTooltipText) Then
                ' The tooltip is offset 10 px right and 20 px up from the cursor.
                LeftMinPeakTriangleTooltip.Show(LeftMinPeakTriangleTooltipText, Chart1, e.X + 10, e.Y - 20)
                'Remember current tooltip position (to check if new tooltip should be created via show method)
                PreviousLeftMinPeakTriangleTooltip.x = e.X
                PreviousLeftMinPeakTriangleTooltip.y = e.Y
                PreviousLeftMinPeakTriangleTooltip.Text = LeftMinPeakTriangleTooltipText
            End If
        Else
            ' Resetting the remembered state makes the next entry into the area show the tooltip
            ' again, even at the same pixel.
            LeftMinPeakTriangleTooltip.Hide(Chart1)
            PreviousLeftMinPeakTriangleTooltip.Reset()
        End If

        If RighMinPeakTriangleTooltipArea.Contains(e.X, e.Y) Then
            'Right-Top Min PEak
            Dim RightMinPeakTriangleTooltipText As String = m_TooltipMinPeak & " = " & m_SpectrumData.MinPeakRequired.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) & " %"
            If Not (PreviuosRightMinPeakTriangleTooltip.x = e.X And PreviuosRightMinPeakTriangleTooltip.y = e.Y And _
               PreviuosRightMinPeakTriangleTooltip.Text = RightMinPeakTriangleTooltipText) Then
                ' Offset 130 px left of the cursor, because this triangle sits at the right plot
                ' edge.
                RightMinPeakTriangleTooltip.Show(RightMinPeakTriangleTooltipText, Chart1, e.X - 130, e.Y - 20)
                'Remember current tooltip position (to check if new tooltip should be created via show method)
                PreviuosRightMinPeakTriangleTooltip.x = e.X
                PreviuosRightMinPeakTriangleTooltip.y = e.Y
                PreviuosRightMinPeakTriangleTooltip.Text = RightMinPeakTriangleTooltipText
            End If
        Else
            RightMinPeakTriangleTooltip.Hide(Chart1)
            PreviuosRightMinPeakTriangleTooltip.Reset()
        End If


        If MaximumPeakMarkerTriangleTooltipArea.Contains(e.X, e.Y) Then
            'Maximum peak
            Dim MaximunpPeakMarkerTriangleTooltipText As String = ""

            'Append maximum peak index and amplitude for all evaluated peaks
            MaximunpPeakMarkerTriangleTooltipText = m_TooltipMaximumPeakIndex & " = " & m_SpectrumData.spcMaximumPeakIndex.ToString() & vbCrLf & _
                                                    m_TooltipMaximumPeakAmplitude & " = " + m_SpectrumData.spcMaximumPeakAmplitude.ToString(Precision, System.Globalization.CultureInfo.InvariantCulture) + " %"
            ' Same change check as the min-peak tooltips, applied to the two-line maximum peak
            ' text.
            If Not (PreviousMaximumPeakMarkerTriangleTooltip.x = e.X And PreviousMaximumPeakMarkerTriangleTooltip.y = e.Y And _
               PreviousMaximumPeakMarkerTriangleTooltip.Text = MaximunpPeakMarkerTriangleTooltipText) Then
                MaximumPeakMarkerTriangleTooltip.Show(MaximunpPeakMarkerTriangleTooltipText, Chart1, e.X + 15, e.Y - 20)
                'Remember current tooltip position (to check if new tooltip should be created via show method)
                PreviousMaximumPeakMarkerTriangleTooltip.x = e.X
                PreviousMaximumPeakMarkerTriangleTooltip.y = e.Y
                PreviousMaximumPeakMarkerTriangleTooltip.Text = MaximunpPeakMarkerTriangleTooltipText
            End If
        Else
            MaximumPeakMarkerTriangleTooltip.Hide(Chart1)
            PreviousMaximumPeakMarkerTriangleTooltip.Reset()
        End If

        ' Shows the last evaluated peak index and its distance, both formatted with F3 through
        ' String.Format under the current culture, followed by the unit text.
        If LastEvaluatedPeakMarkerTriangleTooltipArea.Contains(e.X, e.Y) Then
            'Last evaluated peak
            Dim LastEvaluatedPeakMarkerTriangleTooltipText As String = ""

            'Append last evaluated peak index
            LastEvaluatedPeakMarkerTriangleTooltipText = m_TooltipLastEvaluatedPeak & " = " & String.Format("{0:F3}", m_SpectrumData.spcLastEvaluatedPeakIndex) & vbCrLf & _
                                                         m_TooltipDistance & " = " & String.Format("{0:F3}", GetDistanceScale(m_SpectrumData, m_SpectrumData.spcLastEvaluatedPeakIndex)) & _
                                                         " " & m_SpectrumData.LengthUnitText

            ' Shown 15 px right and 20 px above the cursor only when position or text changed.
            If Not (PreviousLastEvaluatedPeakMarkerTriangleTooltip.x = e.X And PreviousLastEvaluatedPeakMarkerTriangleTooltip.y = e.Y And _
               PreviousLastEvaluatedPeakMarkerTriangleTooltip.Text = LastEvaluatedPeakMarkerTriangleTooltipText) Then
                LastEvaluatedPeakMarkerTriangleTooltip.Show(LastEvaluatedPeakMarkerTriangleTooltipText, Chart1, e.X + 15, e.Y - 20)
                'Remember current tooltip position (to check if new tooltip should be created via show method)
                PreviousLastEvaluatedPeakMarkerTriangleTooltip.x = e.X
                PreviousLastEvaluatedPeakMarkerTriangleTooltip.y = e.Y
                PreviousLastEvaluatedPeakMarkerTriangleTooltip.Text = LastEvaluatedPeakMarkerTriangleTooltipText
            End If
        Else
            LastEvaluatedPeakMarkerTriangleTooltip.Hide(Chart1)
            PreviousLastEvaluatedPeakMarkerTriangleTooltip.Reset()
        End If
    End Sub
#End Region

End Class
