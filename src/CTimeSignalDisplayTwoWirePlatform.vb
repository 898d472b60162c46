' Draws one block of 16-bit samples as a line on a C1 chart, with the sample index on X and the
' value on Y. DrawTimeSignal stores the last block in m_TimeSignalData, rebuilds the series and
' rescales the axes. ChartChanged calls it again with Nothing to redraw the stored block, guarded
' by m_DrawSpectrumRunning. ClearChart and ResetScale return to 2048 zero points and an unzoomed
' view.
Option Strict Off

Imports C1.Win.C1Chart

Public Class CTimeSignalDisplayTwoWirePlatform

    'We need to inherit from UserControl, because if not, the WinForm Designer Ultraedit box is not working correctly together with the Trendcontrol!!

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Call MyInitialize()
    End Sub

#End Region

   
    ''' <summary>
    ''' Sets up a borderless white chart whose X scrollbar spans the 2048 points ClearChart creates,
    ''' then fills it through ClearChart.
    ''' </summary>
    Private Sub MyInitialize()
        'Setup Axes
        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1
        Chart1.ChartArea.AxisX.ScrollBar.Step = 1
        Chart1.BackColor = DEFAULT_BACKCOLOR
        Chart1.ChartArea.Style.BackColor = DEFAULT_BACKCOLOR
        Chart1.BorderStyle = BorderStyle.None
        Chart1.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
        Chart1.ChartArea.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
        Chart1.ChartArea.Style.Border.Rounding.LeftTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightTop = 0
        Chart1.ChartArea.Style.Border.Rounding.RightBottom = 0
        Chart1.ChartArea.Style.Border.Rounding.LeftBottom = 0

        Chart1.ToolTip.Enabled = False
        Chart1.ToolTip.AutoPopDelay = 20000

        Chart1.ChartArea.AxisX.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisX.Min = 0
        Chart1.ChartArea.AxisX.ScrollBar.Visible = True
        Chart1.ChartArea.AxisX.ScrollBar.Max = 2047
        Chart1.ChartArea.AxisX.ScrollBar.Alignment = StringAlignment.Near

        Chart1.ChartArea.AxisY.VerticalText = True
        Chart1.ChartArea.AxisY.Alignment = StringAlignment.Far
        Chart1.ChartArea.AxisY.Text = ""
        Chart1.ChartArea.AxisY.Min = Y_AXIS_MIN_DEFAULT
        Chart1.ChartArea.AxisY.Max = Y_AXIS_MAX_DEFAULT

        ClearChart()
    End Sub

    ''' <summary>
    ''' Replaces every series of group 0 with one new series held in m_SpectrumSeries; because the
    ''' list was just cleared, SeriesList(0) below is that same series.
    ''' </summary>
    Public Sub CreateNewSeries()
        Chart1.ChartGroups(0).ChartData.SeriesList.Clear()
        'Add new Curve with simulated values
        m_SpectrumSeries = Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries
        With m_SpectrumSeries
            .FillStyle.Color1 = CHART_COLOR
            .FillStyle.Color2 = CHART_COLOR
            .LineStyle.Color = CHART_COLOR
        End With
        Chart1.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
        ' Set after the With block, so the line is drawn black while the fill keeps CHART_COLOR.
        Chart1.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = Color.Black
    End Sub


#Region "  Public Chart Functions"
    ''' <summary>
    ''' Passing True also forgets the stored block, so a later redraw with Nothing shows the empty
    ''' chart again.
    ''' </summary>
    Public Sub ClearChart(Optional ByVal a_ResetAllCpectrumData As Boolean = False)
        If a_ResetAllCpectrumData Then
            m_TimeSignalData = Nothing
        End If

        Chart1.ChartArea.PlotArea.AlarmZones.Clear()
        Chart1.ChartLabels.LabelsCollection.Clear()
        Chart1.ChartArea.AxisX.ValueLabels.Clear()
        Chart1.ChartArea.AxisY.ValueLabels.Clear()
        Chart1.ChartGroups(1).ChartData.SeriesList.Clear()

        CreateNewSeries()

        ' Fills the new series with 2048 zero points, X 0 to 2047, matching the X scrollbar
        ' maximum set in MyInitialize.
        For i As Integer = 0 To 2047
            m_SpectrumSeries.X.Add(i)
            m_SpectrumSeries.Y.Add(0)
        Next

    End Sub

#End Region

    Private Sub ScaleXAxis()
        ' Sets the X scrollbar maximum to the number of samples last drawn; Count is 0 before any
        ' block with samples.
        Chart1.ChartArea.AxisX.ScrollBar.Max = Count
    End Sub
    Private Function GetMaxY() As Double
        ' Starts at 0.01 so an all-zero or empty series still yields a positive axis maximum.
        GetMaxY = 0.01
        For Index As Integer = 0 To m_SpectrumSeries.Y.Length - 1
            If CDbl(m_SpectrumSeries.Y(Index)) > GetMaxY Then
                GetMaxY = CDbl(m_SpectrumSeries.Y(Index))
            End If
        Next
    End Function
    Private Sub ScaleYAxis()
        Dim l_MaxSpectrumY As Double

        l_MaxSpectrumY = GetMaxY()

        'Rescale YAxis
        Chart1.ChartArea.AxisY.Max = l_MaxSpectrumY
        Chart1.ChartArea.AxisY2.Max = l_MaxSpectrumY
        ' The scrollbar range runs 5 percent above the largest value, so 200 gives 210; both Y
        ' axes get the same values so they stay aligned.
        Chart1.ChartArea.AxisY.ScrollBar.Max = l_MaxSpectrumY + (l_MaxSpectrumY * 0.05) 'In addition to that scale factor also add some % to limit of bar
        Chart1.ChartArea.AxisY2.ScrollBar.Max = l_MaxSpectrumY + (l_MaxSpectrumY * 0.05) 'In addition to that scale factor also add some % to limit of bar
    End Sub
    Public Sub DrawTimeSignal(ByVal a_TimeSignalData As TTimeSignalDataTwoWirePlatform)
        Try
            m_DrawSpectrumRunning = True
            ' With neither a new nor a stored block there is nothing to draw, so only the
            ' zero-filled chart is shown.
            If (a_TimeSignalData Is Nothing And m_TimeSignalData Is Nothing) Then
                Me.ClearChart()
                Exit Sub
            End If

            ' A new block replaces the stored one, while Nothing keeps the stored block, which is
            ' how ChartChanged redraws.
            If (a_TimeSignalData Is Nothing And Not m_TimeSignalData Is Nothing) = False Then
                m_TimeSignalData = a_TimeSignalData
            End If


            ClearChart()
            ' ClearChart already made a zero-filled series; this replaces it with an empty one, so
            ' only real samples are plotted.
            CreateNewSeries()

            If Not m_TimeSignalData.sigField Is Nothing Then
                m_MaxTrendValueNo = m_TimeSignalData.sigField.Length - 1
                For j As Integer = 0 To m_TimeSignalData.sigField.Length - 1
                    m_SpectrumSeries.X.Add((j))
                    m_SpectrumSeries.Y.Add(CInt(m_TimeSignalData.sigField(j)))
                Next
            End If

            ' A Y scale of 1 means the view is unzoomed, as after ResetScale, so both axes are
            ' fitted; otherwise the zoom is kept unless new values exceed the scrollbar range.
            If Chart1.ChartArea.AxisY.ScrollBar.Scale = 1 Then
                'First Call, adjust scale to fit spectrum
                ScaleXAxis()
                ScaleYAxis()
            ElseIf GetMaxY() > Chart1.ChartArea.AxisY.ScrollBar.Max Then
                'New Y values are greater than displayed max
                Dim LastYScaleVisible As Double
                Dim LastYValueVisible As Double

                ' Saves the visible window in absolute units: span = range times scale, start =
                ' free range times position; range 105, scale 0.5 and position 0.4 give span 52.5
                ' and start 21.
                LastYScaleVisible = Chart1.ChartArea.AxisY.ScrollBar.Max * Chart1.ChartArea.AxisY.ScrollBar.Scale
                LastYValueVisible = (Chart1.ChartArea.AxisY.ScrollBar.Max - LastYScaleVisible) * Chart1.ChartArea.AxisY.ScrollBar.Value

                'adjust scale to fit better to spectrum
                ScaleYAxis()

                'calculate new Scrollbar start position and new scale 
                Dim newYScale As Double = LastYScaleVisible / Chart1.ChartArea.AxisY.ScrollBar.Max
                ' Re-expresses the same window against the new range; with a new range of 210 the
                ' example gives scale 0.25 and position 21 / 157.5, about 0.133.
                Dim newYValue As Double = LastYValueVisible / (Chart1.ChartArea.AxisY.ScrollBar.Max - LastYScaleVisible)
                Chart1.ChartArea.AxisY.ScrollBar.Scale = newYScale
                Chart1.ChartArea.AxisY.ScrollBar.Value = newYValue
            End If
            ScaleXAxis()
            m_DrawSpectrumRunning = False
        Catch ex As Exception
            ' Errors are only written to the trace, and Finally clears the flag either way so
            ' later ChartChanged events can redraw again.
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        Finally
            m_DrawSpectrumRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns all three axes to position 0 and scale 1, which makes the next DrawTimeSignal fit
    ''' the axes to its data.
    ''' </summary>
    Public Sub ResetScale()
        Chart1.ChartArea.AxisX.ScrollBar.Value = 0
        Chart1.ChartArea.AxisX.ScrollBar.Scale = 1

        Chart1.ChartArea.AxisY.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY.ScrollBar.Scale = 1

        Chart1.ChartArea.AxisY2.ScrollBar.Value = 0
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = 1
    End Sub


    ReadOnly Property Count() As Integer
        Get
            Return m_MaxTrendValueNo + 1
        End Get
    End Property
    Property XAxisText() As String
        Get
            XAxisText = Chart1.ChartArea.AxisX.Text
        End Get
        Set(ByVal Value As String)
            Chart1.ChartArea.AxisX.Text = Value
        End Set
    End Property

    Property YAxisText() As String
        Get
            YAxisText = Chart1.ChartArea.AxisY.Text
        End Get
        Set(ByVal Value As String)
            Chart1.ChartArea.AxisY.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Carries one block of samples plus a unit text defaulting to "m"; DrawTimeSignal reads only
    ''' sigField.
    ''' </summary>
    Public Class TTimeSignalDataTwoWirePlatform
        Dim _sigField() As UInt16
        Dim _UnitText As String
        Public Property sigField() As UInt16()
            Get
                Return _sigField
            End Get
            Set(ByVal value As UInt16())
                _sigField = value
            End Set
        End Property
        Public Property UnitText() As String
            Get
                Return _UnitText
            End Get
            Set(ByVal value As String)
                _UnitText = value
            End Set
        End Property
        Public Sub New()
            _UnitText = "m"
        End Sub
    End Class

    Private Sub Chart1_AxisScroll(ByVal sender As Object, ByVal e As C1.Win.C1Chart.AxisScrollEventArgs) Handles Chart1.AxisScroll
        Chart1.Update()
    End Sub

    Private Sub Chart1_ChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Chart1.ChartChanged
        'Because of an unknown bug in C1chart, it is neccessary to sync both scales “manually”
        Chart1.ChartArea.AxisY2.ScrollBar.Value = Chart1.ChartArea.AxisY.ScrollBar.Value
        Chart1.ChartArea.AxisY2.ScrollBar.Scale = Chart1.ChartArea.AxisY.ScrollBar.Scale

        ' Skipped while DrawTimeSignal runs, so its own chart changes cannot start a nested
        ' redraw; otherwise the stored block is redrawn against the new view.
        If m_DrawSpectrumRunning = False Then
            DrawTimeSignal(Nothing)
        End If
    End Sub

    Private Sub Chart1_ShowTooltip(ByVal sender As System.Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles Chart1.ShowTooltip
    End Sub

#Region "  Privat Members"
    Private DEFAULT_BACKCOLOR As Color = Color.White
    Private CHART_COLOR As Color = Color.Blue

    Private Const INITIAL_NO_OF_ITEMS As Integer = 2048
    Private Const Y_AXIS_MIN_DEFAULT As Double = 0.0
    Private Const Y_AXIS_MAX_DEFAULT As Double = 18.0
    Private m_SpectrumSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
    Private m_ThresholdSeries As C1.Win.C1Chart.ChartDataSeries = Nothing
    Private m_MaxTrendValueNo As Integer = -1
    Private m_TimeSignalData As TTimeSignalDataTwoWirePlatform = Nothing
    Private m_DrawSpectrumRunning As Boolean = False
    Private m_Threshold As System.Windows.Forms.Label
    Private m_MaximumPeak As System.Windows.Forms.Label
    Private m_CorrectedPeak As System.Windows.Forms.Label
    Private m_TooltipIndex As String = "Index"
    Private m_TooltipAmplitude As String = "Amplitude"
    Private m_TooltipDistance As String = "Distance"

#End Region

End Class
