' Stand-in for the C1.Win.C1Chart.C1Chart control (outside code that can't be had here).
' A 2D chart drawn with GDI+: two chart groups (group 0 on AxisY, group 1 on AxisY2), line, XY
' and bar series with symbols, alarm zones, value labels and markers, a legend, axis scroll bars,
' mouse zoom and pan, and per-point tooltips. The data and style types are in C1ChartTypes.vb.

Imports System.Drawing.Drawing2D

Namespace Global.C1.Win.C1Chart

    Public Class C1Chart
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Private Const CHART_MARGIN As Integer = 8
        Private Const SCROLLBAR_SIZE As Integer = 12
        Private Const LABEL_WIDTH As Integer = 48
        Private Const HIT_DISTANCE As Integer = 5
        Private Const SYMBOL_SIZE As Integer = 7

        Private m_PropBag As String = ""
        Private ReadOnly m_Interaction As New ChartInteraction()
        Private ReadOnly m_ChartGroups As ChartGroupsCollection
        Private ReadOnly m_ChartArea As ChartArea
        Private ReadOnly m_Style As ChartStyle
        Private m_BorderStyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None
        Private ReadOnly m_ToolTip As New ChartToolTip()
        Private ReadOnly m_Legend As ChartLegend
        Private ReadOnly m_ChartLabels As New ChartLabels()

        ' Mouse state: the scroll bar being dragged, a zoom rectangle, or a pan.
        Private m_DragAxis As Axis = Nothing
        Private m_ZoomStart As Point = Point.Empty
        Private m_ZoomRect As Rectangle = Rectangle.Empty
        Private m_Zooming As Boolean = False
        Private m_ZoomAxes As String = ""
        Private m_Panning As Boolean = False
        Private m_PanAxes As String = ""
        Private m_PanStart As Point = Point.Empty
        Private m_PanX As ValueRange
        Private m_PanY As ValueRange
        Private m_PanY2 As ValueRange

        ' Tooltip state: the point last shown.
        Private m_TipWindow As System.Windows.Forms.ToolTip = Nothing
        Private m_TipSeries As ChartDataSeries = Nothing
        Private m_TipIndex As Integer = -1

        ''' <summary>Raised while the mouse rests on a data point; sender is the ChartDataSeries.</summary>
        Public Event ShowTooltip(ByVal sender As Object, ByVal e As ShowTooltipEventArgs)
        ''' <summary>Raised, synchronously, after the user zoomed, panned or scrolled.</summary>
        Public Event ChartChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>Raised after the user moved an axis scroll bar.</summary>
        Public Event AxisScroll(ByVal sender As Object, ByVal e As AxisScrollEventArgs)

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            m_ChartArea = New ChartArea(Me)
            m_Style = New ChartStyle(Me)
            m_Legend = New ChartLegend(Me)
            m_ChartGroups = New ChartGroupsCollection(Me)
            ' Group 0 starts with one empty series, ready for data.
            m_ChartGroups(0).ChartData.SeriesList.AddNewSeries()
            BackColor = Color.White
        End Sub

#Region "Properties"
        ''' <summary>The saved designer layout. Accepted and kept; the defaults above are the layout.</summary>
        Public Property PropBag() As String
            Get
                Return m_PropBag
            End Get
            Set(ByVal value As String)
                m_PropBag = value
            End Set
        End Property

        Public ReadOnly Property Interaction() As ChartInteraction
            Get
                Return m_Interaction
            End Get
        End Property

        Public ReadOnly Property ChartGroups() As ChartGroupsCollection
            Get
                Return m_ChartGroups
            End Get
        End Property

        Public ReadOnly Property ChartArea() As ChartArea
            Get
                Return m_ChartArea
            End Get
        End Property

        Public ReadOnly Property Style() As ChartStyle
            Get
                Return m_Style
            End Get
        End Property

        Public Property BorderStyle() As System.Windows.Forms.BorderStyle
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As System.Windows.Forms.BorderStyle)
                m_BorderStyle = value
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property ToolTip() As ChartToolTip
            Get
                Return m_ToolTip
            End Get
        End Property

        Public ReadOnly Property Legend() As ChartLegend
            Get
                Return m_Legend
            End Get
        End Property

        Public ReadOnly Property ChartLabels() As ChartLabels
            Get
                Return m_ChartLabels
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub
#End Region

#Region "Ranges and coordinates"
        ''' <summary>The extent of the data plotted against a_Axis (shown series only).</summary>
        Friend Function DataRange(ByVal a_Axis As Axis) As ValueRange
            Dim l_Min As Double = Double.PositiveInfinity
            Dim l_Max As Double = Double.NegativeInfinity
            For Each l_Group As ChartGroup In m_ChartGroups.Groups
                If a_Axis.m_Kind <> Axis.AxisKind.X AndAlso l_Group.YAxis IsNot a_Axis Then Continue For
                For Each l_Series As ChartDataSeries In l_Group.ChartData.SeriesList.Items
                    If l_Series.Display = SeriesDisplayEnum.Exclude Then Continue For
                    Dim l_Values As ChartDataArray = CType(IIf(a_Axis.m_Kind = Axis.AxisKind.X, l_Series.X, l_Series.Y), ChartDataArray)
                    For i As Integer = 0 To l_Series.Length - 1
                        Dim l_V As Double = l_Values.Value(i)
                        If Double.IsNaN(l_V) OrElse Double.IsInfinity(l_V) Then Continue For
                        l_Min = Math.Min(l_Min, l_V)
                        l_Max = Math.Max(l_Max, l_V)
                    Next
                    ' Bars stand on 0.
                    If a_Axis.m_Kind <> Axis.AxisKind.X AndAlso l_Group.ChartType = Chart2DTypeEnum.Bar AndAlso l_Series.Length > 0 Then
                        l_Min = Math.Min(l_Min, 0)
                        l_Max = Math.Max(l_Max, 0)
                    End If
                Next
            Next
            If Double.IsInfinity(l_Min) Then Return New ValueRange(0, 1)
            Return New ValueRange(l_Min, l_Max)
        End Function

        ''' <summary>The full range of a_Axis: the scroll bar range when it has one, else Min..Max.</summary>
        Friend Function FullRange(ByVal a_Axis As Axis) As ValueRange
            Dim l_Bar As AxisScrollBar = a_Axis.ScrollBar
            If l_Bar.Visible AndAlso l_Bar.Max > l_Bar.Min Then Return New ValueRange(l_Bar.Min, l_Bar.Max)
            Return a_Axis.BaseRange()
        End Function

        ''' <summary>The shown part of the full range: Scale of it, placed by Value.</summary>
        Friend Function VisibleRange(ByVal a_Axis As Axis) As ValueRange
            Dim l_Full As ValueRange = FullRange(a_Axis)
            Dim l_Span As Double = l_Full.Max - l_Full.Min
            Dim l_Width As Double = l_Span * a_Axis.ScrollBar.Scale
            Dim l_Start As Double = l_Full.Min + (l_Span - l_Width) * a_Axis.ScrollBar.Value
            Return New ValueRange(l_Start, l_Start + l_Width)
        End Function

        Friend Function ValueToPixel(ByVal a_Axis As Axis, ByVal a_Plot As Rectangle, ByVal a_Value As Double) As Single
            Dim l_Range As ValueRange = VisibleRange(a_Axis)
            Dim l_Span As Double = l_Range.Max - l_Range.Min
            If l_Span = 0 OrElse Double.IsNaN(l_Span) Then l_Span = 1
            Dim l_Fraction As Double = (a_Value - l_Range.Min) / l_Span
            ' Far-off values are held at a few plot sizes, so GDI+ can still draw towards them.
            l_Fraction = Math.Max(-10, Math.Min(11, l_Fraction))
            If a_Axis.m_Kind = Axis.AxisKind.X Then Return CSng(a_Plot.Left + l_Fraction * a_Plot.Width)
            Return CSng(a_Plot.Bottom - l_Fraction * a_Plot.Height)
        End Function

        Friend Function PixelToValue(ByVal a_Axis As Axis, ByVal a_Plot As Rectangle, ByVal a_Pixel As Double) As Double
            Dim l_Range As ValueRange = VisibleRange(a_Axis)
            Dim l_Fraction As Double
            If a_Axis.m_Kind = Axis.AxisKind.X Then
                l_Fraction = (a_Pixel - a_Plot.Left) / Math.Max(1, a_Plot.Width)
            Else
                l_Fraction = (a_Plot.Bottom - a_Pixel) / Math.Max(1, a_Plot.Height)
            End If
            Return l_Range.Min + l_Fraction * (l_Range.Max - l_Range.Min)
        End Function
#End Region

#Region "Layout"
        Private Function TitleSize(ByVal a_Axis As Axis) As Integer
            If String.IsNullOrEmpty(a_Axis.Text) Then Return 0
            Return Font.Height + 4
        End Function

        Private Function ShowsAxis(ByVal a_Axis As Axis) As Boolean
            Return a_Axis.Visible
        End Function

        Private Function ShowsScrollBar(ByVal a_Axis As Axis) As Boolean
            Return a_Axis.Visible AndAlso a_Axis.ScrollBar.Visible
        End Function

        Private Function LegendWidth() As Integer
            If Not m_Legend.Visible Then Return 0
            Dim l_Width As Integer = 0
            For Each l_Series As ChartDataSeries In ShownSeries()
                l_Width = Math.Max(l_Width, TextRenderer.MeasureText(l_Series.Label, Font).Width)
            Next
            If l_Width = 0 Then Return 0
            Return l_Width + 34
        End Function

        ''' <summary>The plot area in client pixels.</summary>
        Friend Function PlotRectangle() As Rectangle
            With m_ChartArea
                Dim l_Left As Integer = CHART_MARGIN
                If ShowsAxis(.AxisY) Then l_Left += LABEL_WIDTH + TitleSize(.AxisY)
                If ShowsScrollBar(.AxisY) Then l_Left += SCROLLBAR_SIZE
                Dim l_Right As Integer = CHART_MARGIN + LegendWidth()
                If ShowsAxis(.AxisY2) Then l_Right += LABEL_WIDTH + TitleSize(.AxisY2)
                If ShowsScrollBar(.AxisY2) Then l_Right += SCROLLBAR_SIZE
                Dim l_Top As Integer = CHART_MARGIN + Font.Height \ 2
                ' A horizontal Y title sits above the plot.
                If (ShowsAxis(.AxisY) AndAlso .AxisY.Rotation = RotationEnum.Rotate0 AndAlso Not .AxisY.VerticalText AndAlso TitleSize(.AxisY) > 0) OrElse _
                   (ShowsAxis(.AxisY2) AndAlso .AxisY2.Rotation = RotationEnum.Rotate0 AndAlso Not .AxisY2.VerticalText AndAlso TitleSize(.AxisY2) > 0) Then
                    l_Top += Font.Height + 4
                End If
                Dim l_Bottom As Integer = CHART_MARGIN
                If ShowsAxis(.AxisX) Then l_Bottom += Font.Height + 8 + TitleSize(.AxisX)
                If ShowsScrollBar(.AxisX) Then l_Bottom += SCROLLBAR_SIZE
                Return New Rectangle(l_Left, l_Top, Math.Max(1, ClientSize.Width - l_Left - l_Right), Math.Max(1, ClientSize.Height - l_Top - l_Bottom))
            End With
        End Function

        ''' <summary>The scroll bar strip of a_Axis, just outside the plot, or Empty.</summary>
        Private Function ScrollBarRectangle(ByVal a_Axis As Axis, ByVal a_Plot As Rectangle) As Rectangle
            If Not ShowsScrollBar(a_Axis) Then Return Rectangle.Empty
            Select Case a_Axis.m_Kind
                Case Axis.AxisKind.X
                    Return New Rectangle(a_Plot.Left, a_Plot.Bottom + 1, a_Plot.Width, SCROLLBAR_SIZE - 2)
                Case Axis.AxisKind.Y
                    Return New Rectangle(a_Plot.Left - SCROLLBAR_SIZE, a_Plot.Top, SCROLLBAR_SIZE - 2, a_Plot.Height)
                Case Else
                    Return New Rectangle(a_Plot.Right + 2, a_Plot.Top, SCROLLBAR_SIZE - 2, a_Plot.Height)
            End Select
        End Function

        ''' <summary>The thumb inside a scroll bar strip.</summary>
        Private Function ThumbRectangle(ByVal a_Axis As Axis, ByVal a_Strip As Rectangle) As Rectangle
            Dim l_Bar As AxisScrollBar = a_Axis.ScrollBar
            If a_Axis.m_Kind = Axis.AxisKind.X Then
                Dim l_Len As Integer = Math.Max(8, CInt(a_Strip.Width * l_Bar.Scale))
                Dim l_Pos As Integer = CInt((a_Strip.Width - l_Len) * l_Bar.Value)
                Return New Rectangle(a_Strip.Left + l_Pos, a_Strip.Top, l_Len, a_Strip.Height)
            End If
            Dim l_VLen As Integer = Math.Max(8, CInt(a_Strip.Height * l_Bar.Scale))
            Dim l_VPos As Integer = CInt((a_Strip.Height - l_VLen) * l_Bar.Value)
            Return New Rectangle(a_Strip.Left, a_Strip.Bottom - l_VPos - l_VLen, a_Strip.Width, l_VLen)
        End Function

        Private Iterator Function ShownSeries() As IEnumerable(Of ChartDataSeries)
            For Each l_Group As ChartGroup In m_ChartGroups.Groups
                For Each l_Series As ChartDataSeries In l_Group.ChartData.SeriesList.Items
                    If l_Series.Display <> SeriesDisplayEnum.Exclude Then Yield l_Series
                Next
            Next
        End Function
#End Region

#Region "Drawing"
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim l_Plot As Rectangle = PlotRectangle()

            Dim l_AreaBack As Color = m_ChartArea.Style.BackColor
            If l_AreaBack.IsEmpty Then l_AreaBack = BackColor
            Using l_Brush As New SolidBrush(l_AreaBack)
                g.FillRectangle(l_Brush, l_Plot)
            End Using

            Dim l_OldClip As Region = g.Clip
            g.SetClip(l_Plot)
            DrawAlarmZones(g, l_Plot)
            DrawGrid(g, l_Plot)
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each l_Group As ChartGroup In m_ChartGroups.Groups
                For Each l_Series As ChartDataSeries In l_Group.ChartData.SeriesList.Items
                    If l_Series.Display <> SeriesDisplayEnum.Exclude Then DrawSeries(g, l_Plot, l_Group, l_Series)
                Next
            Next
            g.SmoothingMode = SmoothingMode.Default
            g.Clip = l_OldClip

            DrawAxisX(g, l_Plot)
            DrawAxisY(g, l_Plot, m_ChartArea.AxisY)
            DrawAxisY(g, l_Plot, m_ChartArea.AxisY2)
            For Each l_Axis As Axis In New Axis() {m_ChartArea.AxisX, m_ChartArea.AxisY, m_ChartArea.AxisY2}
                DrawScrollBar(g, l_Plot, l_Axis)
            Next
            DrawValueLabelMarkers(g, l_Plot)
            DrawLegend(g, l_Plot)

            If m_ChartArea.Style.Border.BorderStyle = BorderStyleEnum.Solid Then g.DrawRectangle(Pens.Black, l_Plot)
            If m_Style.Border.BorderStyle = BorderStyleEnum.Solid OrElse m_BorderStyle <> System.Windows.Forms.BorderStyle.None Then
                g.DrawRectangle(Pens.Black, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End If
            If m_Zooming AndAlso Not m_ZoomRect.IsEmpty Then
                Using l_Pen As New Pen(Color.Black)
                    l_Pen.DashStyle = DashStyle.Dash
                    g.DrawRectangle(l_Pen, m_ZoomRect)
                End Using
            End If

            ' Paint handlers draw on top of the finished chart.
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawAlarmZones(ByVal g As Graphics, ByVal a_Plot As Rectangle)
            For Each l_Zone As AlarmZone In m_ChartArea.PlotArea.AlarmZones.Items
                If Not l_Zone.Visible Then Continue For
                Dim l_X1 As Single = ValueToPixel(m_ChartArea.AxisX, a_Plot, l_Zone.NearExtent)
                Dim l_X2 As Single = ValueToPixel(m_ChartArea.AxisX, a_Plot, l_Zone.FarExtent)
                Dim l_Y1 As Single = ValueToPixel(m_ChartArea.AxisY, a_Plot, l_Zone.UpperExtent)
                Dim l_Y2 As Single = ValueToPixel(m_ChartArea.AxisY, a_Plot, l_Zone.LowerExtent)
                Dim l_Rect As New RectangleF(Math.Min(l_X1, l_X2), Math.Min(l_Y1, l_Y2), Math.Abs(l_X2 - l_X1), Math.Abs(l_Y2 - l_Y1))
                If l_Zone.PatternVisible Then
                    Using l_Brush As New HatchBrush(l_Zone.PatternStyle, l_Zone.ForeColor, l_Zone.BackColor)
                        g.FillRectangle(l_Brush, l_Rect)
                    End Using
                Else
                    Using l_Brush As New SolidBrush(l_Zone.BackColor)
                        g.FillRectangle(l_Brush, l_Rect)
                    End Using
                End If
            Next
        End Sub

        Private Sub DrawGrid(ByVal g As Graphics, ByVal a_Plot As Rectangle)
            For Each l_Label As ValueLabel In m_ChartArea.AxisX.ValueLabels.Items
                If l_Label.GridLine Then
                    Dim l_X As Single = ValueToPixel(m_ChartArea.AxisX, a_Plot, l_Label.NumericValue)
                    Using l_Pen As New Pen(l_Label.Color)
                        g.DrawLine(l_Pen, l_X, a_Plot.Top, l_X, a_Plot.Bottom)
                    End Using
                End If
            Next
        End Sub

        Private Sub DrawSeries(ByVal g As Graphics, ByVal a_Plot As Rectangle, ByVal a_Group As ChartGroup, ByVal a_Series As ChartDataSeries)
            Dim l_Count As Integer = a_Series.Length
            If l_Count = 0 Then Return
            Dim l_YAxis As Axis = a_Group.YAxis
            Dim l_Points(l_Count - 1) As PointF
            Dim l_Valid(l_Count - 1) As Boolean
            For i As Integer = 0 To l_Count - 1
                Dim l_X As Double = a_Series.X.Value(i)
                Dim l_Y As Double = a_Series.Y.Value(i)
                l_Valid(i) = Not (Double.IsNaN(l_X) OrElse Double.IsNaN(l_Y))
                If l_Valid(i) Then l_Points(i) = New PointF(ValueToPixel(m_ChartArea.AxisX, a_Plot, l_X), ValueToPixel(l_YAxis, a_Plot, l_Y))
            Next

            If a_Group.ChartType = Chart2DTypeEnum.Bar Then
                DrawBars(g, a_Plot, l_YAxis, a_Series, l_Points, l_Valid)
                Return
            End If

            ' Lines join neighbouring points; a gap (NaN) breaks the line.
            Using l_Pen As New Pen(a_Series.LineStyle.Color, 1.5F)
                Dim l_Run As New List(Of PointF)
                For i As Integer = 0 To l_Count
                    If i < l_Count AndAlso l_Valid(i) Then
                        l_Run.Add(l_Points(i))
                    Else
                        If l_Run.Count > 1 Then g.DrawLines(l_Pen, l_Run.ToArray())
                        l_Run.Clear()
                    End If
                Next
            End Using
            If a_Series.SymbolStyle.Shape <> SymbolShapeEnum.None Then
                For i As Integer = 0 To l_Count - 1
                    If l_Valid(i) AndAlso a_Plot.Contains(Point.Round(l_Points(i))) Then DrawSymbol(g, a_Series.SymbolStyle, l_Points(i))
                Next
            End If
        End Sub

        Private Function BarWidth(ByVal a_Plot As Rectangle, ByVal a_Points As PointF(), ByVal a_Valid As Boolean()) As Single
            Dim l_Step As Single = Single.MaxValue
            For i As Integer = 1 To a_Points.Length - 1
                If a_Valid(i) AndAlso a_Valid(i - 1) Then
                    Dim l_D As Single = Math.Abs(a_Points(i).X - a_Points(i - 1).X)
                    If l_D > 0 Then l_Step = Math.Min(l_Step, l_D)
                End If
            Next
            If l_Step = Single.MaxValue Then l_Step = a_Plot.Width / 10.0F
            Return Math.Max(1.0F, l_Step * 0.8F)
        End Function

        Private Sub DrawBars(ByVal g As Graphics, ByVal a_Plot As Rectangle, ByVal a_YAxis As Axis, ByVal a_Series As ChartDataSeries, ByVal a_Points As PointF(), ByVal a_Valid As Boolean())
            Dim l_Width As Single = BarWidth(a_Plot, a_Points, a_Valid)
            Dim l_Base As Single = ValueToPixel(a_YAxis, a_Plot, 0)
            Dim l_Color1 As Color = a_Series.FillStyle.Color1
            If l_Color1.IsEmpty Then l_Color1 = a_Series.LineStyle.Color
            Dim l_Color2 As Color = a_Series.FillStyle.Color2
            If l_Color2.IsEmpty Then l_Color2 = l_Color1
            Using l_Brush As New LinearGradientBrush(New Rectangle(a_Plot.Left, a_Plot.Top - 1, a_Plot.Width, a_Plot.Height + 2), l_Color2, l_Color1, LinearGradientMode.Vertical)
                For i As Integer = 0 To a_Points.Length - 1
                    If Not a_Valid(i) Then Continue For
                    Dim l_Top As Single = Math.Min(a_Points(i).Y, l_Base)
                    Dim l_Height As Single = Math.Abs(l_Base - a_Points(i).Y)
                    If a_Points(i).X + l_Width < a_Plot.Left OrElse a_Points(i).X - l_Width > a_Plot.Right Then Continue For
                    g.FillRectangle(l_Brush, a_Points(i).X - l_Width / 2, l_Top, l_Width, Math.Max(1.0F, l_Height))
                Next
            End Using
        End Sub

        Private Sub DrawSymbol(ByVal g As Graphics, ByVal a_Style As SymbolStyle, ByVal a_P As PointF)
            Dim h As Single = SYMBOL_SIZE / 2.0F
            Dim l_Box As New RectangleF(a_P.X - h, a_P.Y - h, SYMBOL_SIZE, SYMBOL_SIZE)
            Dim l_Up As PointF() = {New PointF(a_P.X, a_P.Y - h), New PointF(a_P.X + h, a_P.Y + h), New PointF(a_P.X - h, a_P.Y + h)}
            Dim l_Down As PointF() = {New PointF(a_P.X, a_P.Y + h), New PointF(a_P.X + h, a_P.Y - h), New PointF(a_P.X - h, a_P.Y - h)}
            Dim l_Diamond As PointF() = {New PointF(a_P.X, a_P.Y - h), New PointF(a_P.X + h, a_P.Y), New PointF(a_P.X, a_P.Y + h), New PointF(a_P.X - h, a_P.Y)}
            Using l_Brush As New SolidBrush(a_Style.Color), l_Pen As New Pen(a_Style.Color, 1.5F)
                Select Case a_Style.Shape
                    Case SymbolShapeEnum.Box : g.FillRectangle(l_Brush, l_Box)
                    Case SymbolShapeEnum.Square : g.DrawRectangle(l_Pen, l_Box.X, l_Box.Y, l_Box.Width, l_Box.Height)
                    Case SymbolShapeEnum.Dot : g.FillEllipse(l_Brush, a_P.X - 2, a_P.Y - 2, 4, 4)
                    Case SymbolShapeEnum.Circle : g.DrawEllipse(l_Pen, l_Box)
                    Case SymbolShapeEnum.Tri : g.FillPolygon(l_Brush, l_Up)
                    Case SymbolShapeEnum.OpenTri : g.DrawPolygon(l_Pen, l_Up)
                    Case SymbolShapeEnum.InvertedTri : g.FillPolygon(l_Brush, l_Down)
                    Case SymbolShapeEnum.OpenInvertedTri : g.DrawPolygon(l_Pen, l_Down)
                    Case SymbolShapeEnum.Diamond : g.FillPolygon(l_Brush, l_Diamond)
                    Case SymbolShapeEnum.OpenDiamond : g.DrawPolygon(l_Pen, l_Diamond)
                    Case SymbolShapeEnum.VerticalLine : g.DrawLine(l_Pen, a_P.X, a_P.Y - h, a_P.X, a_P.Y + h)
                    Case SymbolShapeEnum.HorizontalLine : g.DrawLine(l_Pen, a_P.X - h, a_P.Y, a_P.X + h, a_P.Y)
                    Case SymbolShapeEnum.Cross
                        g.DrawLine(l_Pen, a_P.X, a_P.Y - h, a_P.X, a_P.Y + h)
                        g.DrawLine(l_Pen, a_P.X - h, a_P.Y, a_P.X + h, a_P.Y)
                    Case SymbolShapeEnum.DiagCross
                        g.DrawLine(l_Pen, a_P.X - h, a_P.Y - h, a_P.X + h, a_P.Y + h)
                        g.DrawLine(l_Pen, a_P.X - h, a_P.Y + h, a_P.X + h, a_P.Y - h)
                    Case SymbolShapeEnum.Star
                        g.DrawLine(l_Pen, a_P.X, a_P.Y - h, a_P.X, a_P.Y + h)
                        g.DrawLine(l_Pen, a_P.X - h, a_P.Y - h, a_P.X + h, a_P.Y + h)
                        g.DrawLine(l_Pen, a_P.X - h, a_P.Y + h, a_P.X + h, a_P.Y - h)
                End Select
            End Using
        End Sub

        ''' <summary>Tick values: about one per a_Pixels pixels, on a 1-2-5 step.</summary>
        Private Shared Function Ticks(ByVal a_Range As ValueRange, ByVal a_Length As Integer, ByVal a_Pixels As Integer, ByRef a_Step As Double) As List(Of Double)
            Dim l_Ticks As New List(Of Double)
            Dim l_Span As Double = a_Range.Max - a_Range.Min
            If l_Span <= 0 OrElse Double.IsNaN(l_Span) OrElse Double.IsInfinity(l_Span) Then Return l_Ticks
            Dim l_Raw As Double = l_Span / Math.Max(1, a_Length \ a_Pixels)
            Dim l_Pow As Double = Math.Pow(10, Math.Floor(Math.Log10(l_Raw)))
            a_Step = l_Pow * 10
            For Each l_F As Double In New Double() {1, 2, 5, 10}
                If l_Pow * l_F >= l_Raw Then
                    a_Step = l_Pow * l_F
                    Exit For
                End If
            Next
            Dim l_V As Double = Math.Ceiling(a_Range.Min / a_Step - 0.000001) * a_Step
            While l_V <= a_Range.Max + a_Step * 0.000001 AndAlso l_Ticks.Count < 200
                l_Ticks.Add(l_V)
                l_V += a_Step
            End While
            Return l_Ticks
        End Function

        Private Shared Function TickText(ByVal a_Value As Double, ByVal a_Step As Double) As String
            Dim l_Decimals As Integer = Math.Max(0, Math.Min(6, CInt(-Math.Floor(Math.Log10(a_Step)))))
            If Math.Abs(a_Value) < a_Step * 0.000001 Then a_Value = 0
            Return a_Value.ToString("F" & l_Decimals.ToString())
        End Function

        Private Sub DrawAxisX(ByVal g As Graphics, ByVal a_Plot As Rectangle)
            Dim l_Axis As Axis = m_ChartArea.AxisX
            If Not l_Axis.Visible Then Return
            Dim l_Y As Integer = a_Plot.Bottom
            g.DrawLine(Pens.Black, a_Plot.Left, l_Y, a_Plot.Right, l_Y)
            Dim l_TextTop As Integer = l_Y + 4
            If ShowsScrollBar(l_Axis) Then l_TextTop += SCROLLBAR_SIZE
            Dim l_Range As ValueRange = VisibleRange(l_Axis)

            If l_Axis.AnnoMethod = AnnotationMethodEnum.ValueLabels Then
                ' Standard labels as annotation; NoAnnoOverlap skips a label that would overlap the last one.
                Dim l_LastRight As Single = Single.MinValue
                For Each l_Label As ValueLabel In l_Axis.ValueLabels.Items
                    If l_Label.Appearance <> ValueLabelAppearanceEnum.Standard Then Continue For
                    If l_Label.NumericValue < l_Range.Min OrElse l_Label.NumericValue > l_Range.Max Then Continue For
                    Dim l_X As Single = ValueToPixel(l_Axis, a_Plot, l_Label.NumericValue)
                    Dim l_Size As Size = TextRenderer.MeasureText(l_Label.Text, Font)
                    Dim l_Left As Single = l_X - l_Size.Width / 2.0F
                    If l_Axis.NoAnnoOverlap AndAlso l_Left < l_LastRight + 4 Then Continue For
                    g.DrawLine(Pens.Black, l_X, l_Y, l_X, l_Y + 3)
                    g.DrawString(l_Label.Text, Font, Brushes.Black, l_Left, l_TextTop)
                    l_LastRight = l_Left + l_Size.Width
                Next
            Else
                Dim l_Step As Double = 1
                Dim l_Ticks As List(Of Double) = Ticks(l_Range, a_Plot.Width, 80, l_Step)
                For Each l_V As Double In l_Ticks
                    Dim l_X As Single = ValueToPixel(l_Axis, a_Plot, l_V)
                    g.DrawLine(Pens.Black, l_X, l_Y, l_X, l_Y + 4)
                    Dim l_Text As String = TickText(l_V, l_Step)
                    Dim l_Size As Size = TextRenderer.MeasureText(l_Text, Font)
                    g.DrawString(l_Text, Font, Brushes.Black, l_X - l_Size.Width / 2.0F, l_TextTop)
                    If l_Axis.TickMinor <> TickMarksEnum.None Then
                        Dim l_Xm As Single = ValueToPixel(l_Axis, a_Plot, l_V + l_Step / 2)
                        If l_Xm <= a_Plot.Right Then g.DrawLine(Pens.Black, l_Xm, l_Y, l_Xm, l_Y + 2)
                    End If
                Next
            End If

            If Not String.IsNullOrEmpty(l_Axis.Text) Then
                Dim l_Size As Size = TextRenderer.MeasureText(l_Axis.Text, Font)
                Dim l_X As Single = AlignedStart(l_Axis.Alignment, a_Plot.Left, a_Plot.Width, l_Size.Width)
                g.DrawString(l_Axis.Text, Font, Brushes.Black, l_X, l_TextTop + Font.Height + 4)
            End If
        End Sub

        Private Shared Function AlignedStart(ByVal a_Alignment As StringAlignment, ByVal a_Start As Integer, ByVal a_Length As Integer, ByVal a_Size As Integer) As Single
            Select Case a_Alignment
                Case StringAlignment.Near : Return a_Start
                Case StringAlignment.Far : Return a_Start + a_Length - a_Size
                Case Else : Return a_Start + (a_Length - a_Size) / 2.0F
            End Select
        End Function

        Private Sub DrawAxisY(ByVal g As Graphics, ByVal a_Plot As Rectangle, ByVal a_Axis As Axis)
            If Not a_Axis.Visible Then Return
            Dim l_Left As Boolean = (a_Axis.m_Kind = Axis.AxisKind.Y)
            Dim l_X As Integer = CInt(IIf(l_Left, a_Plot.Left, a_Plot.Right))
            Dim l_Dir As Integer = CInt(IIf(l_Left, -1, 1))
            g.DrawLine(Pens.Black, l_X, a_Plot.Top, l_X, a_Plot.Bottom)
            Dim l_Offset As Integer = 0
            If ShowsScrollBar(a_Axis) Then l_Offset = SCROLLBAR_SIZE

            Dim l_Step As Double = 1
            For Each l_V As Double In Ticks(VisibleRange(a_Axis), a_Plot.Height, 40, l_Step)
                Dim l_Y As Single = ValueToPixel(a_Axis, a_Plot, l_V)
                g.DrawLine(Pens.Black, l_X, l_Y, l_X + 4 * l_Dir, l_Y)
                Dim l_Text As String = TickText(l_V, l_Step)
                Dim l_Size As Size = TextRenderer.MeasureText(l_Text, Font)
                Dim l_TextX As Single = CSng(IIf(l_Left, l_X - l_Offset - 5 - l_Size.Width, l_X + l_Offset + 5))
                g.DrawString(l_Text, Font, Brushes.Black, l_TextX, l_Y - Font.Height / 2.0F)
                If a_Axis.TickMinor <> TickMarksEnum.None Then
                    Dim l_Ym As Single = ValueToPixel(a_Axis, a_Plot, l_V + l_Step / 2)
                    If l_Ym >= a_Plot.Top Then g.DrawLine(Pens.Black, l_X, l_Ym, l_X + 2 * l_Dir, l_Ym)
                End If
            Next

            If String.IsNullOrEmpty(a_Axis.Text) Then Return
            Dim l_TitleSize As Size = TextRenderer.MeasureText(a_Axis.Text, Font)
            Dim l_TitleX As Integer = CInt(IIf(l_Left, l_X - l_Offset - LABEL_WIDTH - Font.Height - 2, l_X + l_Offset + LABEL_WIDTH + 2))
            If a_Axis.Rotation = RotationEnum.Rotate270 Then
                ' Reads upwards; Near is the bottom end.
                Dim l_Along As Single = AlignedStart(a_Axis.Alignment, 0, a_Plot.Height, l_TitleSize.Width)
                Dim l_State As GraphicsState = g.Save()
                g.TranslateTransform(l_TitleX, a_Plot.Bottom - l_Along)
                g.RotateTransform(-90)
                g.DrawString(a_Axis.Text, Font, Brushes.Black, 0, 0)
                g.Restore(l_State)
            ElseIf a_Axis.VerticalText Then
                ' Letters stacked top to bottom.
                Dim l_Total As Integer = a_Axis.Text.Length * Font.Height
                Dim l_Top As Single = a_Plot.Bottom - AlignedStart(a_Axis.Alignment, 0, a_Plot.Height, l_Total) - l_Total
                For i As Integer = 0 To a_Axis.Text.Length - 1
                    g.DrawString(a_Axis.Text.Substring(i, 1), Font, Brushes.Black, l_TitleX, l_Top + i * Font.Height)
                Next
            Else
                Dim l_TextX As Single = CSng(IIf(l_Left, CHART_MARGIN, ClientSize.Width - CHART_MARGIN - l_TitleSize.Width))
                g.DrawString(a_Axis.Text, Font, Brushes.Black, l_TextX, a_Plot.Top - Font.Height - 4 - Font.Height \ 2)
            End If
        End Sub

        ''' <summary>Triangle and arrow markers of X value labels, just below the axis line.</summary>
        Private Sub DrawValueLabelMarkers(ByVal g As Graphics, ByVal a_Plot As Rectangle)
            Dim l_Range As ValueRange = VisibleRange(m_ChartArea.AxisX)
            For Each l_Label As ValueLabel In m_ChartArea.AxisX.ValueLabels.Items
                If l_Label.Appearance = ValueLabelAppearanceEnum.Standard Then Continue For
                If l_Label.NumericValue < l_Range.Min OrElse l_Label.NumericValue > l_Range.Max Then Continue For
                Dim l_X As Single = ValueToPixel(m_ChartArea.AxisX, a_Plot, l_Label.NumericValue)
                Dim s As Single = Math.Max(2, l_Label.MarkerSize)
                Dim l_Y As Single = a_Plot.Bottom
                Using l_Brush As New SolidBrush(l_Label.Color), l_Pen As New Pen(l_Label.Color, 2)
                    If l_Label.Appearance = ValueLabelAppearanceEnum.TriangleMarker Then
                        g.FillPolygon(l_Brush, New PointF() {New PointF(l_X, l_Y), New PointF(l_X - s, l_Y + s * 1.5F), New PointF(l_X + s, l_Y + s * 1.5F)})
                    Else
                        g.DrawLine(l_Pen, l_X, l_Y + 1, l_X, l_Y + s * 2)
                        g.FillPolygon(l_Brush, New PointF() {New PointF(l_X, l_Y), New PointF(l_X - s / 2, l_Y + s), New PointF(l_X + s / 2, l_Y + s)})
                    End If
                End Using
                If Not String.IsNullOrEmpty(l_Label.Text) Then
                    g.DrawString(l_Label.Text, Font, Brushes.Black, l_X + s + 2, l_Y + 2)
                End If
            Next
        End Sub

        Private Sub DrawScrollBar(ByVal g As Graphics, ByVal a_Plot As Rectangle, ByVal a_Axis As Axis)
            Dim l_Strip As Rectangle = ScrollBarRectangle(a_Axis, a_Plot)
            If l_Strip.IsEmpty Then Return
            g.FillRectangle(SystemBrushes.ControlLight, l_Strip)
            g.FillRectangle(SystemBrushes.ControlDark, ThumbRectangle(a_Axis, l_Strip))
        End Sub

        Private Sub DrawLegend(ByVal g As Graphics, ByVal a_Plot As Rectangle)
            Dim l_Width As Integer = LegendWidth()
            If l_Width = 0 Then Return
            Dim l_X As Integer = ClientSize.Width - CHART_MARGIN - l_Width + 4
            Dim l_Y As Integer = a_Plot.Top
            For Each l_Series As ChartDataSeries In ShownSeries()
                If String.IsNullOrEmpty(l_Series.Label) Then Continue For
                Dim l_Mid As Single = l_Y + Font.Height / 2.0F
                Using l_Pen As New Pen(l_Series.LineStyle.Color, 2)
                    g.DrawLine(l_Pen, l_X, l_Mid, l_X + 20, l_Mid)
                End Using
                If l_Series.SymbolStyle.Shape <> SymbolShapeEnum.None Then DrawSymbol(g, l_Series.SymbolStyle, New PointF(l_X + 10, l_Mid))
                g.DrawString(l_Series.Label, Font, Brushes.Black, l_X + 26, l_Y)
                l_Y += Font.Height + 4
            Next
        End Sub
#End Region

#Region "Mouse: scroll bars, zoom, pan, tooltips"
        Private Function ScrollBarAt(ByVal a_P As Point, ByVal a_Plot As Rectangle) As Axis
            For Each l_Axis As Axis In New Axis() {m_ChartArea.AxisX, m_ChartArea.AxisY, m_ChartArea.AxisY2}
                If ScrollBarRectangle(l_Axis, a_Plot).Contains(a_P) Then Return l_Axis
            Next
            Return Nothing
        End Function

        ''' <summary>Centres the scroll bar thumb of a_Axis on the mouse.</summary>
        Private Sub ScrollTo(ByVal a_Axis As Axis, ByVal a_P As Point, ByVal a_Plot As Rectangle)
            Dim l_Strip As Rectangle = ScrollBarRectangle(a_Axis, a_Plot)
            Dim l_Thumb As Rectangle = ThumbRectangle(a_Axis, l_Strip)
            Dim l_Value As Double
            If a_Axis.m_Kind = Axis.AxisKind.X Then
                l_Value = (a_P.X - l_Strip.Left - l_Thumb.Width / 2.0) / Math.Max(1, l_Strip.Width - l_Thumb.Width)
            Else
                l_Value = (l_Strip.Bottom - a_P.Y - l_Thumb.Height / 2.0) / Math.Max(1, l_Strip.Height - l_Thumb.Height)
            End If
            a_Axis.ScrollBar.Value = l_Value
        End Sub

        Private Function AxesFor(ByVal a_Names As String) As Axis()
            Select Case a_Names
                Case "AxisX" : Return New Axis() {m_ChartArea.AxisX}
                Case "AxisY" : Return New Axis() {m_ChartArea.AxisY}
                Case "AxisY2" : Return New Axis() {m_ChartArea.AxisY2}
                Case Else : Return New Axis() {m_ChartArea.AxisX, m_ChartArea.AxisY, m_ChartArea.AxisY2}
            End Select
        End Function

        ''' <summary>Sets Scale and Value of a_Axis so that a_From..a_To is shown.</summary>
        Private Sub ShowWindow(ByVal a_Axis As Axis, ByVal a_From As Double, ByVal a_To As Double)
            Dim l_Full As ValueRange = FullRange(a_Axis)
            Dim l_Span As Double = l_Full.Max - l_Full.Min
            If l_Span <= 0 Then Return
            Dim l_Width As Double = Math.Min(l_Span, Math.Abs(a_To - a_From))
            If l_Width <= 0 Then Return
            a_Axis.ScrollBar.Scale = l_Width / l_Span
            If l_Span - l_Width > l_Span * 0.000000001 Then
                a_Axis.ScrollBar.Value = (Math.Min(a_From, a_To) - l_Full.Min) / (l_Span - l_Width)
            Else
                a_Axis.ScrollBar.Value = 0
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            HideTip()
            Dim l_Plot As Rectangle = PlotRectangle()
            Dim l_Axis As Axis = ScrollBarAt(e.Location, l_Plot)
            If l_Axis IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                m_DragAxis = l_Axis
                ScrollTo(l_Axis, e.Location, l_Plot)
                Return
            End If
            If Not m_Interaction.Enabled OrElse Not l_Plot.Contains(e.Location) Then Return
            If ChartInteraction.Matches(m_Interaction.ZoomData, e.Button, ModifierKeys) Then
                m_Zooming = True
                m_ZoomAxes = ChartInteraction.AxesOf(m_Interaction.ZoomData)
                m_ZoomStart = e.Location
                m_ZoomRect = Rectangle.Empty
            ElseIf ChartInteraction.Matches(m_Interaction.TranslationData, e.Button, ModifierKeys) Then
                m_Panning = True
                m_PanAxes = ChartInteraction.AxesOf(m_Interaction.TranslationData)
                m_PanStart = e.Location
                m_PanX = VisibleRange(m_ChartArea.AxisX)
                m_PanY = VisibleRange(m_ChartArea.AxisY)
                m_PanY2 = VisibleRange(m_ChartArea.AxisY2)
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            Dim l_Plot As Rectangle = PlotRectangle()
            If m_DragAxis IsNot Nothing Then
                ScrollTo(m_DragAxis, e.Location, l_Plot)
            ElseIf m_Zooming Then
                Dim l_Rect As Rectangle = Rectangle.FromLTRB(Math.Min(m_ZoomStart.X, e.X), Math.Min(m_ZoomStart.Y, e.Y), Math.Max(m_ZoomStart.X, e.X), Math.Max(m_ZoomStart.Y, e.Y))
                l_Rect.Intersect(l_Plot)
                ' Zooming one axis only spans the whole plot on the other.
                If m_ZoomAxes = "AxisX" Then l_Rect = New Rectangle(l_Rect.X, l_Plot.Top, l_Rect.Width, l_Plot.Height)
                If m_ZoomAxes = "AxisY" OrElse m_ZoomAxes = "AxisY2" Then l_Rect = New Rectangle(l_Plot.Left, l_Rect.Y, l_Plot.Width, l_Rect.Height)
                m_ZoomRect = l_Rect
                Invalidate()
            ElseIf m_Panning Then
                For Each l_Axis As Axis In AxesFor(m_PanAxes)
                    Dim l_Range As ValueRange
                    Dim l_Delta As Double
                    If l_Axis.m_Kind = Axis.AxisKind.X Then
                        l_Range = m_PanX
                        l_Delta = (e.X - m_PanStart.X) / CDbl(Math.Max(1, l_Plot.Width)) * (l_Range.Max - l_Range.Min)
                    Else
                        l_Range = CType(IIf(l_Axis.m_Kind = Axis.AxisKind.Y, m_PanY, m_PanY2), ValueRange)
                        l_Delta = (m_PanStart.Y - e.Y) / CDbl(Math.Max(1, l_Plot.Height)) * (l_Range.Max - l_Range.Min)
                    End If
                    ShowWindow(l_Axis, l_Range.Min - l_Delta, l_Range.Max - l_Delta)
                Next
            ElseIf e.Button = MouseButtons.None Then
                UpdateTip(e.Location, l_Plot)
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If m_DragAxis IsNot Nothing Then
                m_DragAxis = Nothing
                RaiseEvent AxisScroll(Me, New AxisScrollEventArgs())
                RaiseEvent ChartChanged(Me, EventArgs.Empty)
            ElseIf m_Zooming Then
                m_Zooming = False
                Dim l_Rect As Rectangle = m_ZoomRect
                m_ZoomRect = Rectangle.Empty
                If l_Rect.Width > 3 AndAlso l_Rect.Height > 3 Then
                    Dim l_Plot As Rectangle = PlotRectangle()
                    For Each l_Axis As Axis In AxesFor(m_ZoomAxes)
                        If l_Axis.m_Kind = Axis.AxisKind.X Then
                            ShowWindow(l_Axis, PixelToValue(l_Axis, l_Plot, l_Rect.Left), PixelToValue(l_Axis, l_Plot, l_Rect.Right))
                        Else
                            ShowWindow(l_Axis, PixelToValue(l_Axis, l_Plot, l_Rect.Bottom), PixelToValue(l_Axis, l_Plot, l_Rect.Top))
                        End If
                    Next
                    RaiseEvent ChartChanged(Me, EventArgs.Empty)
                End If
                Invalidate()
            ElseIf m_Panning Then
                m_Panning = False
                If e.Location <> m_PanStart Then RaiseEvent ChartChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            HideTip()
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>The nearest shown data point within reach of a_P, as series and index.</summary>
        Private Function PointAt(ByVal a_P As Point, ByVal a_Plot As Rectangle, ByRef a_Index As Integer) As ChartDataSeries
            Dim l_Best As ChartDataSeries = Nothing
            Dim l_BestDist As Double = Double.MaxValue
            For Each l_Group As ChartGroup In m_ChartGroups.Groups
                For Each l_Series As ChartDataSeries In l_Group.ChartData.SeriesList.Items
                    If l_Series.Display = SeriesDisplayEnum.Exclude Then Continue For
                    Dim l_Bar As Boolean = (l_Group.ChartType = Chart2DTypeEnum.Bar)
                    Dim l_Base As Single = ValueToPixel(l_Group.YAxis, a_Plot, 0)
                    For i As Integer = 0 To l_Series.Length - 1
                        Dim l_X As Double = l_Series.X.Value(i)
                        Dim l_Y As Double = l_Series.Y.Value(i)
                        If Double.IsNaN(l_X) OrElse Double.IsNaN(l_Y) Then Continue For
                        Dim l_Px As Single = ValueToPixel(m_ChartArea.AxisX, a_Plot, l_X)
                        Dim l_Py As Single = ValueToPixel(l_Group.YAxis, a_Plot, l_Y)
                        Dim l_Dist As Double
                        If l_Bar Then
                            ' Anywhere on the bar's column, between its base and its top.
                            If a_P.Y < Math.Min(l_Py, l_Base) - HIT_DISTANCE OrElse a_P.Y > Math.Max(l_Py, l_Base) + HIT_DISTANCE Then Continue For
                            l_Dist = Math.Abs(a_P.X - l_Px)
                        Else
                            l_Dist = Math.Sqrt((a_P.X - l_Px) ^ 2 + (a_P.Y - l_Py) ^ 2)
                        End If
                        If l_Dist <= HIT_DISTANCE AndAlso l_Dist < l_BestDist Then
                            l_BestDist = l_Dist
                            l_Best = l_Series
                            a_Index = i
                        End If
                    Next
                Next
            Next
            Return l_Best
        End Function

        Private Sub UpdateTip(ByVal a_P As Point, ByVal a_Plot As Rectangle)
            If Not m_ToolTip.Enabled OrElse Not a_Plot.Contains(a_P) Then
                HideTip()
                Return
            End If
            Dim l_Index As Integer = -1
            Dim l_Series As ChartDataSeries = PointAt(a_P, a_Plot, l_Index)
            If l_Series Is Nothing Then
                HideTip()
                Return
            End If
            If l_Series Is m_TipSeries AndAlso l_Index = m_TipIndex Then Return
            m_TipSeries = l_Series
            m_TipIndex = l_Index
            Dim l_Args As New ShowTooltipEventArgs(l_Index, "")
            RaiseEvent ShowTooltip(l_Series, l_Args)
            If String.IsNullOrEmpty(l_Args.TooltipText) Then
                If m_TipWindow IsNot Nothing Then m_TipWindow.Hide(Me)
                Return
            End If
            If m_TipWindow Is Nothing Then m_TipWindow = New System.Windows.Forms.ToolTip()
            m_TipWindow.Show(l_Args.TooltipText, Me, a_P.X + 12, a_P.Y + 12, Math.Max(1, m_ToolTip.AutoPopDelay))
        End Sub

        Private Sub HideTip()
            m_TipSeries = Nothing
            m_TipIndex = -1
            If m_TipWindow IsNot Nothing Then m_TipWindow.Hide(Me)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_TipWindow IsNot Nothing Then
                m_TipWindow.Dispose()
                m_TipWindow = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
#End Region

    End Class

End Namespace
