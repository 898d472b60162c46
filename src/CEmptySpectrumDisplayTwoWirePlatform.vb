' Draws a spectrum amplitude series in a C1 chart and lets the user zoom and scroll both axes.
' DrawSpectrum is the central path: it keeps the last data object in m_SpectrumData, rebuilds the
' single line series of chart group 0 through ClearChart and CreateNewSeries, maps each sample
' index either to itself or to a distance through GetDistanceScale, then rescales the axes.
' Property setters and the ChartChanged handler redraw by calling DrawSpectrum(Nothing), which
' reuses the stored data. The hidden Y2 axis is kept in step with the Y axis scroll bar.
Imports System
Imports System.Globalization
Imports System.Drawing

Partial Public Class CEmptySpectrumDisplayTwoWirePlatform

#Region "Fields"

    Private Precision As String = "F3"
    Private DEFAULT_BACKCOLOR As Color = Color.White
    Private CHART_COLOR As Color = Color.Blue

    Private Const INITIAL_NO_OF_ITEMS As Integer = 1024
    Private Const PEAK_TRIANGLE_SIZE As Integer = 9
    Private Const DEFAULT_LENGTH_UNIT As Integer = 17709

    Private m_SpectrumSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
    Private m_ThresholdSeries As C1.Win.C1Chart.ChartDataSeries = Nothing

    Private m_XAxisOption As SpectrumXAxisOptions = SpectrumXAxisOptions.LengthInMeters
    Private m_XAxisShowAll As Boolean = False
    Private m_SpectrumData As TEmptySpectrumDataTwoWirePlatform = Nothing
    ''' <summary>
    ''' While True, Chart1_ChartChanged skips its redraw, so chart changes made inside DrawSpectrum
    ''' do not start DrawSpectrum again.
    ''' </summary>
    Private m_DrawSpectrumRunning As Boolean = False  ' At the first creation of the chart, avoid the crash

    Private m_Threshold As System.Windows.Forms.Label
    Private m_MaximumPeak As System.Windows.Forms.Label
    Private m_CorrectedPeak As System.Windows.Forms.Label


    Private m_TooltipIndex As String = "Index"
    Private m_TooltipAmplitude As String = "Amplitude"
    Private m_TooltipDistance As String = "Distance"

#End Region

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyInitialize()
    End Sub

    ''' <summary>
    ''' Applies a flat white frameless look, fixes the X axis start at 0 and the Y axis to 0..100,
    ''' and hides Y2 with limits that later ScaleYAxis calls overwrite. The closing ClearChart gives
    ''' the chart a flat series of INITIAL_NO_OF_ITEMS zero points, which matches the X scroll bar
    ''' maximum of 1023.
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
        Chart1.ChartArea.AxisX.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.ScrollBar.Max = 1023
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near
        Chart1.ToolTip.Enabled = True
        Chart1.ToolTip.AutoPopDelay = 20000

        Chart1.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Line
        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisY.Text = "[%]"
        Chart1.ChartArea.AxisY.Min = 0
        Chart1.ChartArea.AxisY.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY.ScrollBar.Max = 100
        Chart1.ChartArea.AxisY.ScrollBar.Alignment = StringAlignment.Far

        Chart1.ChartArea.AxisY2.Visible = False
        Chart1.ChartArea.AxisY2.Min = 0
        Chart1.ChartArea.AxisY2.Max = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Visible = True
        Chart1.ChartArea.AxisY2.ScrollBar.Max = 100


        ClearChart()
    End Sub

    ''' <summary>
    ''' Empties chart group 0 and adds one new series styled in CHART_COLOR, so m_SpectrumSeries is
    ''' afterwards the only, still empty, series of that group; callers fill it by adding to X and
    ''' Y.
    ''' </summary>
    Public Sub CreateNewSeries()
        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        m_SpectrumSeries = Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries

        With m_SpectrumSeries
            .FillStyle.Color1 = CHART_COLOR
            .FillStyle.Color2 = CHART_COLOR
            .LineStyle.Color = CHART_COLOR
        End With

    End Sub


    ''' <summary>
    ''' Removes alarm zones, chart labels, X and Y value labels and every series of chart group 1,
    ''' then rebuilds the spectrum series as a flat line with X = 0..1023 and Y = 0. With
    ''' a_ResetAllCpectrumData True the stored data is dropped too, so a later DrawSpectrum(Nothing)
    ''' only clears the chart instead of redrawing old data.
    ''' </summary>
    Public Sub ClearChart(Optional ByVal a_ResetAllCpectrumData As Boolean = False)


        If a_ResetAllCpectrumData Then
            m_SpectrumData = Nothing
        End If

        Chart1.ChartArea.PlotArea.AlarmZones.Clear()
        Chart1.ChartLabels.LabelsCollection.Clear()

        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Chart1.ChartArea.AxisY.ValueLabels.Clear()
        Chart1.ChartGroups(1).ChartData.SeriesList.Clear()

        CreateNewSeries()

        For i = 0 To INITIAL_NO_OF_ITEMS - 1
            m_SpectrumSeries.X.Add(i)
            m_SpectrumSeries.Y.Add(0)
        Next
    End Sub

    ''' <summary>
    ''' Sets the X scroll bar range. In SpectrumLines mode it runs from 0 to the search end index
    ''' plus 10 % of the search span, e.g. start 100 and end 600 give 600 + 500 * 0.1 = 650. In
    ''' distance mode the maximum is either the largest plotted distance (show all) or the same 10 %
    ''' rule applied to the distances of the two search indices, and the minimum is the smallest
    ''' plotted distance. Requires m_SpectrumData to be set.
    ''' </summary>
    Private Sub ScaleXAxis(ByVal a_MinXAxis As Double, ByVal a_MaxXAxis As Double)

        ' Infinite limits are the untouched start values from DrawSpectrum, left when no distance
        ' was computed; 0 and 100 are used instead.
        If Double.IsInfinity(a_MinXAxis) Then
            a_MinXAxis = 0
        End If
        If Double.IsInfinity(a_MaxXAxis) Then
            a_MaxXAxis = 100
        End If

        If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
            Chart1.ChartArea.AxisX.ScrollBar.Max = CDbl(m_SpectrumData.spcSearchRangeEndIndex) + CDbl(m_SpectrumData.spcSearchRangeEndIndex - m_SpectrumData.spcSearchRangeStartIndex) * 0.1
            Chart1.ChartArea.AxisX.ScrollBar.Min = 0
        Else
            If m_XAxisShowAll Then
                Chart1.ChartArea.AxisX.ScrollBar.Max = a_MaxXAxis
            Else
                Chart1.ChartArea.AxisX.ScrollBar.Max = GetDistanceScale(m_SpectrumData, CDbl(m_SpectrumData.spcSearchRangeEndIndex)) + (GetDistanceScale(m_SpectrumData, CDbl(m_SpectrumData.spcSearchRangeEndIndex)) - GetDistanceScale(m_SpectrumData, CDbl(m_SpectrumData.spcSearchRangeStartIndex))) * 0.1
            End If

            Chart1.ChartArea.AxisX.ScrollBar.Min = a_MinXAxis
        End If



    End Sub

    ''' <summary>
    ''' Scans every Y value of the spectrum series for the largest one. The start value 1E-15 is
    ''' returned for an empty series or one with no positive value, so the Y axis maximum set from
    ''' it stays above its minimum of 0.
    ''' </summary>
    Private Function GetMaxY() As Double
        Dim retValue As Double = 0.000000000000001
        For i = 0 To m_SpectrumSeries.Y.Length() - 1
            If CDbl(m_SpectrumSeries.Y(i)) > retValue Then
                retValue = CDbl(m_SpectrumSeries.Y(i))
            End If
        Next i

        Return retValue
    End Function


    ''' <summary>
    ''' Sets both Y axes to the current peak and gives their scroll bars 5 % headroom: a peak of 80
    ''' yields an axis maximum of 80 and a scroll bar maximum of 84.
    ''' </summary>
    Private Sub ScaleYAxis()

        Dim maxYValue As Double
        maxYValue = GetMaxY()
        Chart1.ChartArea.AxisY.Max = maxYValue
        Chart1.ChartArea.AxisY2.Max = maxYValue
        Chart1.ChartArea.AxisY.ScrollBar.Max = maxYValue + maxYValue * 0.05
        Chart1.ChartArea.AxisY2.ScrollBar.Max = maxYValue + maxYValue * 0.05
    End Sub

    ''' <summary>
    ''' Plots a_SpectrumData, or with Nothing redraws the data stored by an earlier call; when
    ''' neither exists the chart is only cleared. Any exception is traced and not rethrown, and the
    ''' catch resets the running flag so ChartChanged redraws resume.
    ''' </summary>
    Public Sub DrawSpectrum(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatform)
        Try

            m_DrawSpectrumRunning = True

            ' Start at opposite infinities so the first distance replaces both; they stay infinite
            ' when no distance is computed, which ScaleXAxis handles.
            Dim minX As Double = Double.PositiveInfinity
            Dim maxX As Double = Double.NegativeInfinity

            ' (a_SpectrumData is Nothing) AndAlso (m_SpectrumData is Nothing)
            If (a_SpectrumData Is Nothing And m_SpectrumData Is Nothing) Then
                ClearChart()
                Return
            End If

            ' (a_SpectrumData is Nothing) AndAlso NOT (m_SpectrumData is Nothing)
            If (a_SpectrumData Is Nothing And Not (m_SpectrumData Is Nothing)) Then
            Else
                ' not(a_SpectrumData is Nothing) AndAlso  (m_SpectrumData is Nothing) 
                ' or NOT (a_SpectrumData Is Nothing) AndAlso NOT (m_SpectrumData Is Nothing)
                m_SpectrumData = a_SpectrumData
            End If


            ' ClearChart keeps m_SpectrumData because it is called without the reset flag;
            ' CreateNewSeries then throws away its zero placeholder points, leaving an empty
            ' series for the samples.
            ClearChart()
            CreateNewSeries()

            If m_SpectrumData.sigField IsNot Nothing Then
                For i = 0 To m_SpectrumData.sigField.Length() - 1
                    ' In SpectrumLines mode the X value is the sample index itself; otherwise it
                    ' is the converted distance, and the smallest and largest distances are
                    ' tracked for ScaleXAxis.
                    If m_XAxisOption = SpectrumXAxisOptions.SpectrumLines Then
                        m_SpectrumSeries.X.Add(i)
                        Chart1.ChartArea.AxisX.ScrollBar.Min = 0
                    Else
                        Dim value As Double = GetDistanceScale(m_SpectrumData, CDbl(i))

                        m_SpectrumSeries.X.Add(value)
                        If value < minX Then
                            minX = value
                        End If

                        If value > maxX Then
                            maxX = value
                        End If
                    End If


                    m_SpectrumSeries.Y.Add(m_SpectrumData.sigField(i))
                Next i
            End If

            ' A Y scroll bar scale of 1 means the Y axis is not zoomed, so both axes are rescaled
            ' to the new data. While zoomed, the X axis is left alone and Y is only rescaled when
            ' the new peak outruns the scroll bar range.
            If Chart1.ChartArea.AxisY.ScrollBar.Scale = 1 Then
                ScaleXAxis(minX, maxX)
                ScaleYAxis()
            Else
                If GetMaxY() > Chart1.ChartArea.AxisY.ScrollBar.Max Then
                    ' Keeps the zoomed view fixed in absolute units: the visible span and its
                    ' start offset are measured before ScaleYAxis and turned back into fractions
                    ' of the new range. Example: Max 105, Scale 0.5, Value 0.4 give span 52.5 and
                    ' offset 21; a new peak of 200 makes Max 210, so Scale becomes 52.5 / 210 =
                    ' 0.25 and Value 21 / 157.5 ≈ 0.133.
                    Dim currentScaleSize As Double = Chart1.ChartArea.AxisY.ScrollBar.Max * Chart1.ChartArea.AxisY.ScrollBar.Scale
                    Dim currentOffsetSize As Double = (Chart1.ChartArea.AxisY.ScrollBar.Max - currentScaleSize) * Chart1.ChartArea.AxisY.ScrollBar.Value

                    ScaleYAxis()

                    Dim newScaleValue As Double = currentScaleSize / Chart1.ChartArea.AxisY.ScrollBar.Max
                    Dim NewOffsetValue As Double = currentOffsetSize / (Chart1.ChartArea.AxisY.ScrollBar.Max - currentScaleSize)

                    Chart1.ChartArea.AxisY.ScrollBar.Scale = newScaleValue
                    Chart1.ChartArea.AxisY.ScrollBar.Value = NewOffsetValue
                End If
            End If

            m_DrawSpectrumRunning = False

        Catch ex As Exception
            m_DrawSpectrumRunning = False
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Returns an a_size square bitmap holding a filled downward-pointing triangle in a_color.
    ''' a_size / 2 is a Double that becomes an Integer Point coordinate by rounding half to even, so
    ''' size 9 puts the tip at (4, 8).
    ''' </summary>
    Private Function GetTriangleSouth(ByVal a_color As Color, ByVal a_size As Integer) As Image
        Dim bmp As New Bitmap(a_size, a_size)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim b As SolidBrush = New SolidBrush(a_color)
        Dim p As Point() = {New Point(0, 0), New Point(a_size - 1, 0), New Point(a_size / 2, a_size - 1)}
        g.FillPolygon(b, p)
        Return bmp
    End Function
    ''' <summary>
    ''' Same as GetTriangleSouth but the triangle points right, with its tip at (a_size - 1, a_size
    ''' / 2), e.g. (8, 4) for size 9.
    ''' </summary>
    Private Function GetTriangleEast(ByVal a_color As Color, ByVal a_size As Integer) As Image
        Dim bmp As New Bitmap(a_size, a_size)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim b As SolidBrush = New SolidBrush(a_color)
        Dim p As Point() = {New Point(0, 0), New Point(a_size - 1, a_size / 2), New Point(0, a_size - 1)}
        g.FillPolygon(b, p)
        Return bmp
    End Function

    ''' <summary>
    ''' Turns a sample index into a distance with the linear formula factor * index + offset, then
    ''' hands it to CSpectrumUnitConversion with DEFAULT_LENGTH_UNIT as the first and the data's
    ''' LengthUnit as the second unit code. Example before conversion: factor 0.01, offset 0.5 and
    ''' index 200 give 2.5.
    ''' </summary>
    Private Function GetDistanceScale(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatform, ByVal a_Idx As Double) As Double
        Return CSpectrumUnitConversion.ConvertValue(a_SpectrumData.deviceCalculatedConversionFactor * a_Idx + a_SpectrumData.deviceCalculatedConversionOffset, DEFAULT_LENGTH_UNIT, a_SpectrumData.LengthUnit)
    End Function

    ''' <summary>
    ''' Inverse of GetDistanceScale: passes the two unit codes in the opposite order, then subtracts
    ''' the offset and divides by the factor, so 2.5 with factor 0.01 and offset 0.5 gives index
    ''' 200. A factor of 0 gives an infinite or NaN result rather than an exception, since this is
    ''' Double division.
    ''' </summary>
    Private Function GetIndexByDistance(ByVal a_SpectrumData As TEmptySpectrumDataTwoWirePlatform, ByVal a_DistanceValue As Double) As Double
        Dim myDistValue As Double = CSpectrumUnitConversion.ConvertValue(a_DistanceValue, a_SpectrumData.LengthUnit, DEFAULT_LENGTH_UNIT)
        Return (myDistValue - a_SpectrumData.deviceCalculatedConversionOffset) / a_SpectrumData.deviceCalculatedConversionFactor
    End Function

    ''' <summary>
    ''' Returns all three scroll bars to full range; the next DrawSpectrum then sees a Y scale of 1
    ''' and rescales both axes to its data.
    ''' </summary>
    Public Sub ResetScale()
        Chart1.ChartArea.AxisX.ScrollBar.Value = 0
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1


        Chart1.ChartArea.AxisY.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY.ScrollBar.Scale = 1


        Chart1.ChartArea.AxisY2.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = 1

    End Sub

    ''' <summary>
    ''' Matters only in distance mode, where ScaleXAxis then uses the largest plotted distance
    ''' instead of the search range end; the setter redraws from the stored data.
    ''' </summary>
    Public Property XAxisShowAllIndices() As Boolean
        Get
            Return m_XAxisShowAll
        End Get
        Set(ByVal Value As Boolean)
            m_XAxisShowAll = Value
            DrawSpectrum(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Switching between index and distance X values takes effect through the immediate redraw from
    ''' stored data.
    ''' </summary>
    Public Property XAxisOption() As SpectrumXAxisOptions
        Get
            Return m_XAxisOption
        End Get
        Set(ByVal Value As SpectrumXAxisOptions)
            m_XAxisOption = Value
            DrawSpectrum(Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, changing the axis title does not trigger a redraw.
    ''' </summary>
    Public Property XAxisText() As String
        Get
            Return Chart1.ChartArea.AxisX.Text
        End Get
        Set(ByVal Value As String)
            Chart1.ChartArea.AxisX.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects what DrawSpectrum puts on X: LengthInMeters plots converted distances, SpectrumLines
    ''' plots the raw sample index.
    ''' </summary>
    Public Enum SpectrumXAxisOptions
        LengthInMeters = 0
        SpectrumLines = 1
    End Enum


    ''' <summary>
    ''' The tooltip captions are read only when a tooltip is shown; the setters still redraw the
    ''' spectrum.
    ''' </summary>
    Public Property TooltipIndex() As String
        Get
            Return m_TooltipIndex
        End Get
        Set(ByVal Value As String)
            m_TooltipIndex = Value
            DrawSpectrum(Nothing)
        End Set
    End Property
    Public Property TooltipAmplitude() As String
        Get
            Return m_TooltipAmplitude
        End Get
        Set(ByVal Value As String)
            m_TooltipAmplitude = Value
            DrawSpectrum(Nothing)
        End Set
    End Property
    Public Property TooltipDistance() As String
        Get
            Return m_TooltipDistance
        End Get
        Set(ByVal Value As String)
            m_TooltipDistance = Value
            DrawSpectrum(Nothing)
        End Set
    End Property

#Region "Events"

    ''' <summary>
    ''' Repaints the chart right away while an axis is scrolled.
    ''' </summary>
    Private Sub Chart1_AxisScroll(ByVal sender As Object, ByVal e As C1.Win.C1Chart.AxisScrollEventArgs) Handles Chart1.AxisScroll
        Me.Chart1.Update()
    End Sub

    Private Sub Chart1_ChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Chart1.ChartChanged
        ' Maintain the Y2 axis scroll parameters  to be consistent with the Y axis scroll parameters
        Chart1.ChartArea.AxisY2.ScrollBar.Value = Chart1.ChartArea.AxisY.ScrollBar.Value

        Chart1.ChartArea.AxisY2.ScrollBar.Scale = Chart1.ChartArea.AxisY.ScrollBar.Scale

        ' Any other chart change, such as a user zoom, redraws from the stored data.
        If Not m_DrawSpectrumRunning Then
            DrawSpectrum(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds the tooltip only for points of the spectrum series: an index line, an amplitude line
    ''' in percent with Precision decimals, and a distance line in the data's LengthUnitText when
    ''' data is stored. Numbers use the invariant culture, so the decimal separator is always a dot.
    ''' </summary>
    Private Sub Chart1_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles Chart1.ShowTooltip
        If sender Is m_SpectrumSeries Then
            Dim idx As Integer
            Dim amplitude As Double
            Dim dist As Double


            idx = e.PointIndex

            ' Amplitude stays 0 when the index check below fails.
            amplitude = 0
            If m_SpectrumSeries.Length >= idx - 1 And idx >= 0 Then
                amplitude = m_SpectrumSeries.Y(idx)
            End If

            If m_SpectrumData IsNot Nothing Then
                dist = GetDistanceScale(m_SpectrumData, idx)
            End If
            ' The computation is performed inside the module and is not related with this module's responsibilies. If the computation 
            ' changes also the Toolktip will change and no modification is necessary in this module.
            ' We only represent data from values received after the computation.


            Dim str As String = vbCrLf + m_TooltipIndex + " = " + idx.ToString() + vbCrLf _
                          + m_TooltipAmplitude + " = " + amplitude.ToString(Precision, CultureInfo.InvariantCulture) + " %" + vbCrLf
            Dim strDistance As String = ""
            If m_SpectrumData IsNot Nothing Then
                strDistance = m_TooltipDistance + " = " + dist.ToString("F3", CultureInfo.InvariantCulture) + " " + m_SpectrumData.LengthUnitText + vbCrLf
            End If

            e.TooltipText = ""
            e.TooltipText += str
            e.TooltipText += strDistance


            ' Cuts the final line break so the tooltip ends on its last line.
            e.TooltipText = e.TooltipText.Remove(e.TooltipText.LastIndexOf(vbCrLf))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Holder of one spectrum reading: sigField holds the amplitude per sample index, the search
    ''' range indices bound the X scroll range, and the conversion factor and offset map indices to
    ''' distances. Defaults are unit text "m", unit code 0 and tank height 100.
    ''' </summary>
    Public Class TEmptySpectrumDataTwoWirePlatform
        ''' <summary>
        ''' Each element becomes one Y point at its index; Nothing leaves the series empty.
        ''' </summary>
        Public Property sigField() As Double()
            Get
                Return m_sigField
            End Get
            Set(ByVal value As Double())
                m_sigField = value
            End Set
        End Property
        Private m_sigField As Double()
        Public Property formSensorCalibrationOffset() As Double
            Get
                Return m_formSensorCalibrationOffset
            End Get
            Set(ByVal value As Double)
                m_formSensorCalibrationOffset = value
            End Set
        End Property
        Private m_formSensorCalibrationOffset As Double
        Public Property formSensorCalibrationFactor() As Double
            Get
                Return m_formSensorCalibrationFactor
            End Get
            Set(ByVal value As Double)
                m_formSensorCalibrationFactor = value
            End Set
        End Property
        Private m_formSensorCalibrationFactor As Double
        Public Property formAntennaExtension() As Double
            Get
                Return m_formAntennaExtension
            End Get
            Set(ByVal value As Double)
                m_formAntennaExtension = value
            End Set
        End Property
        Private m_formAntennaExtension As Double
        Public Property formDistancePiece() As Double
            Get
                Return m_formDistancePiece
            End Get
            Set(ByVal value As Double)
                m_formDistancePiece = value
            End Set
        End Property
        Private m_formDistancePiece As Double
        Public Property formReferenceOffset() As Double
            Get
                Return m_formReferenceOffset
            End Get
            Set(ByVal value As Double)
                m_formReferenceOffset = value
            End Set
        End Property
        Private m_formReferenceOffset As Double
        Public Property LengthUnitText() As String
            Get
                Return m_LengthUnitText
            End Get
            Set(ByVal value As String)
                m_LengthUnitText = value
            End Set
        End Property
        Private m_LengthUnitText As String = "m"
        Public Property LengthUnit() As Integer
            Get
                Return m_LengthUnit
            End Get
            Set(ByVal value As Integer)
                m_LengthUnit = value
            End Set
        End Property
        Private m_LengthUnit As Integer = 0
        Public Property TankHeight() As Double
            Get
                Return m_TankHeight
            End Get
            Set(ByVal value As Double)
                m_TankHeight = value
            End Set
        End Property
        Private m_TankHeight As Double = 100.0

        ''' <summary>
        ''' Gets/sets the spectrum searching end index.
        ''' </summary>
        Public Property spcSearchRangeEndIndex() As Integer
            Get
                Return m_spcSearchRangeEndIndex
            End Get
            Set(ByVal value As Integer)
                m_spcSearchRangeEndIndex = value
            End Set
        End Property
        Private m_spcSearchRangeEndIndex As Integer

        ''' <summary>
        ''' Gets/sets the spectrum searching start index.
        ''' </summary>
        Public Property spcSearchRangeStartIndex() As Integer
            Get
                Return m_spcSearchRangeStartIndex
            End Get
            Set(ByVal value As Integer)
                m_spcSearchRangeStartIndex = value
            End Set
        End Property
        Private m_spcSearchRangeStartIndex As Integer

        ''' <summary>
        ''' Gets/sets the device calculated conversion factor.
        ''' </summary>
        Public Property deviceCalculatedConversionFactor() As Double
            Get
                Return m_deviceCalculatedConversionFactor
            End Get
            Set(ByVal value As Double)
                m_deviceCalculatedConversionFactor = value
            End Set
        End Property
        Private m_deviceCalculatedConversionFactor As Double

        ''' <summary>
        ''' Gets/sets the device calculated conversion offset.
        ''' </summary>
        Public Property deviceCalculatedConversionOffset() As Double
            Get
                Return m_deviceCalculatedConversionOffset
            End Get
            Set(ByVal value As Double)
                m_deviceCalculatedConversionOffset = value
            End Set
        End Property
        Private m_deviceCalculatedConversionOffset As Double
    End Class
End Class
