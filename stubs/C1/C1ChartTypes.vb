' Stand-in for the C1.Win.C1Chart chart component (outside code that can't be had here):
' the data, axis, style and event types a C1Chart exposes, as the project uses them.
' The control itself (layout, drawing, mouse) is in C1Chart.vb.

Namespace Global.C1.Win.C1Chart

#Region "Enums"
    Public Enum AlarmZoneShapeEnum
        Rectangle
    End Enum

    Public Enum AnnotationMethodEnum
        Values
        ValueLabels
    End Enum

    <Flags()> _
    Public Enum AxisScrollBarButtonFlags
        NoButtons = 0
        FirstPoint = 1
        FullLowerButtons = 3
    End Enum

    Public Enum BorderStyleEnum
        None
        Empty
        Solid
    End Enum

    Public Enum Chart2DTypeEnum
        XYPlot
        Line
        Bar
    End Enum

    Public Enum RotationEnum
        Rotate0
        Rotate270
    End Enum

    Public Enum SeriesDisplayEnum
        Show
        Exclude
    End Enum

    ''' <summary>
    ''' Symbol shapes. The project also casts the numbers 6, 10, 11, 13, 14 and 15 to this type,
    ''' so every number up to 15 is a shape that is drawn.
    ''' </summary>
    Public Enum SymbolShapeEnum
        None = 0
        Box = 1
        Dot = 2
        Tri = 3
        Diamond = 4
        Star = 5
        VerticalLine = 6
        HorizontalLine = 7
        Cross = 8
        Circle = 9
        Square = 10
        InvertedTri = 11
        DiagCross = 12
        OpenTri = 13
        OpenDiamond = 14
        OpenInvertedTri = 15
    End Enum

    Public Enum TickMarksEnum
        None
        Outside
    End Enum

    Public Enum ValueLabelAppearanceEnum
        Standard
        TriangleMarker
        ArrowMarker
    End Enum
#End Region

#Region "Event arguments"
    ''' <summary>Raised by C1Chart.ShowTooltip; the sender is the ChartDataSeries under the mouse.</summary>
    Public Class ShowTooltipEventArgs
        Inherits EventArgs

        Private m_PointIndex As Integer
        Private m_TooltipText As String

        Public Sub New(ByVal a_PointIndex As Integer, ByVal a_TooltipText As String)
            m_PointIndex = a_PointIndex
            m_TooltipText = a_TooltipText
        End Sub

        Public ReadOnly Property PointIndex() As Integer
            Get
                Return m_PointIndex
            End Get
        End Property

        Public Property TooltipText() As String
            Get
                Return m_TooltipText
            End Get
            Set(ByVal value As String)
                m_TooltipText = value
            End Set
        End Property
    End Class

    ''' <summary>Raised by C1Chart.AxisScroll after the user moved an axis scroll bar.</summary>
    Public Class AxisScrollEventArgs
        Inherits EventArgs
    End Class
#End Region

#Region "Styles and small settings"
    Public Class BorderRounding
        Public LeftTop As Integer
        Public RightTop As Integer
        Public RightBottom As Integer
        Public LeftBottom As Integer
    End Class

    Public Class ChartBorder
        Private m_Owner As C1Chart
        Private m_BorderStyle As BorderStyleEnum = BorderStyleEnum.None
        Private ReadOnly m_Rounding As New BorderRounding()

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Property BorderStyle() As BorderStyleEnum
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As BorderStyleEnum)
                m_BorderStyle = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Rounding() As BorderRounding
            Get
                Return m_Rounding
            End Get
        End Property
    End Class

    Public Class ChartStyle
        Private m_Owner As C1Chart
        Private m_BackColor As Color = Color.Empty
        Private ReadOnly m_Border As ChartBorder

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
            m_Border = New ChartBorder(a_Owner)
        End Sub

        ''' <summary>Empty means: the chart's own BackColor.</summary>
        Public Property BackColor() As Color
            Get
                Return m_BackColor
            End Get
            Set(ByVal value As Color)
                m_BackColor = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Border() As ChartBorder
            Get
                Return m_Border
            End Get
        End Property
    End Class

    ''' <summary>Mouse interaction. Each *Data string is "Axes;Modifier;Button", e.g. "AxesXY;None;Right".</summary>
    Public Class ChartInteraction
        Public Enabled As Boolean = True
        Public RotateData As String = "AxesXY;None;None"
        Public ScaleData As String = "AxesXY;None;None"
        Public TranslationData As String = "AxesXY;None;None"
        Public ZoomData As String = "AxesXY;None;None"

        ''' <summary>True when a_Data names a_Button with exactly the modifier keys a_Keys.</summary>
        Friend Shared Function Matches(ByVal a_Data As String, ByVal a_Button As MouseButtons, ByVal a_Keys As Keys) As Boolean
            If String.IsNullOrEmpty(a_Data) Then Return False
            Dim l_Parts As String() = a_Data.Split(";"c)
            If l_Parts.Length < 3 Then Return False
            Dim l_Button As MouseButtons
            Select Case l_Parts(2).Trim()
                Case "Left" : l_Button = MouseButtons.Left
                Case "Right" : l_Button = MouseButtons.Right
                Case "Middle" : l_Button = MouseButtons.Middle
                Case Else : Return False
            End Select
            Dim l_Keys As Keys = Keys.None
            For Each l_Key As String In l_Parts(1).Split(","c)
                Select Case l_Key.Trim()
                    Case "Control" : l_Keys = l_Keys Or Keys.Control
                    Case "Shift" : l_Keys = l_Keys Or Keys.Shift
                    Case "Alt" : l_Keys = l_Keys Or Keys.Alt
                End Select
            Next
            Return l_Button = a_Button AndAlso l_Keys = a_Keys
        End Function

        ''' <summary>Which axes the action moves: "AxisX", "AxisY" or "AxesXY".</summary>
        Friend Shared Function AxesOf(ByVal a_Data As String) As String
            Return a_Data.Split(";"c)(0).Trim()
        End Function
    End Class

    Public Class ChartToolTip
        Public Enabled As Boolean = False
        Public AutoPopDelay As Integer = 5000
    End Class

    Public Class ChartLegend
        Private m_Owner As C1Chart
        Private m_Visible As Boolean = False

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>Free chart labels. The project only clears them; none is ever added.</summary>
    Public Class ChartLabels
        Private ReadOnly m_LabelsCollection As New ChartLabelsCollection()

        Public ReadOnly Property LabelsCollection() As ChartLabelsCollection
            Get
                Return m_LabelsCollection
            End Get
        End Property
    End Class

    Public Class ChartLabelsCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)
    End Class
#End Region

#Region "Chart area, axes, value labels, alarm zones"
    Public Class ChartArea
        Private ReadOnly m_Style As ChartStyle
        Private ReadOnly m_AxisX As Axis
        Private ReadOnly m_AxisY As Axis
        Private ReadOnly m_AxisY2 As Axis
        Private ReadOnly m_PlotArea As PlotArea

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Style = New ChartStyle(a_Owner)
            m_AxisX = New Axis(a_Owner, Axis.AxisKind.X)
            m_AxisY = New Axis(a_Owner, Axis.AxisKind.Y)
            m_AxisY2 = New Axis(a_Owner, Axis.AxisKind.Y2)
            m_PlotArea = New PlotArea(a_Owner)
        End Sub

        Public ReadOnly Property Style() As ChartStyle
            Get
                Return m_Style
            End Get
        End Property

        Public ReadOnly Property AxisX() As Axis
            Get
                Return m_AxisX
            End Get
        End Property

        Public ReadOnly Property AxisY() As Axis
            Get
                Return m_AxisY
            End Get
        End Property

        Public ReadOnly Property AxisY2() As Axis
            Get
                Return m_AxisY2
            End Get
        End Property

        Public ReadOnly Property PlotArea() As PlotArea
            Get
                Return m_PlotArea
            End Get
        End Property
    End Class

    Public Class PlotArea
        Private ReadOnly m_AlarmZones As AlarmZonesCollection

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_AlarmZones = New AlarmZonesCollection(a_Owner)
        End Sub

        Public ReadOnly Property AlarmZones() As AlarmZonesCollection
            Get
                Return m_AlarmZones
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A chart axis. Min/Max are taken from the data (auto scale) until they are set. When the
    ''' axis' scroll bar has a range (ScrollBar.Max > ScrollBar.Min) and is visible, that range is
    ''' the full range instead. The visible window is ScrollBar.Scale of the full range, placed by
    ''' ScrollBar.Value (0 = start, 1 = end). Reading Min/Max gives the visible ends.
    ''' </summary>
    Public Class Axis
        Friend Enum AxisKind
            X
            Y
            Y2
        End Enum

        Private ReadOnly m_Owner As C1Chart
        Friend ReadOnly m_Kind As AxisKind
        Private m_Min As Double = 0
        Private m_Max As Double = 0
        Friend m_AutoMin As Boolean = True
        Friend m_AutoMax As Boolean = True
        Private m_Text As String = ""
        Private m_Alignment As StringAlignment = StringAlignment.Center
        Private m_VerticalText As Boolean = False
        Private m_Rotation As RotationEnum
        Private m_Visible As Boolean
        Private m_AnnoMethod As AnnotationMethodEnum = AnnotationMethodEnum.Values
        Private m_NoAnnoOverlap As Boolean = False
        Private m_TickMinor As TickMarksEnum = TickMarksEnum.Outside
        Private ReadOnly m_ValueLabels As ValueLabelsCollection
        Private ReadOnly m_ScrollBar As AxisScrollBar

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Kind As AxisKind)
            m_Owner = a_Owner
            m_Kind = a_Kind
            ' The second Y axis is shown only when asked for.
            m_Visible = (a_Kind <> AxisKind.Y2)
            m_Rotation = CType(IIf(a_Kind = AxisKind.X, RotationEnum.Rotate0, RotationEnum.Rotate270), RotationEnum)
            m_ValueLabels = New ValueLabelsCollection(a_Owner)
            m_ScrollBar = New AxisScrollBar(a_Owner)
        End Sub

        Public Property Min() As Double
            Get
                Return m_Owner.VisibleRange(Me).Min
            End Get
            Set(ByVal value As Double)
                m_Min = value
                m_AutoMin = False
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Max() As Double
            Get
                Return m_Owner.VisibleRange(Me).Max
            End Get
            Set(ByVal value As Double)
                m_Max = value
                m_AutoMax = False
                m_Owner.Invalidate()
            End Set
        End Property

        ''' <summary>The set Min/Max, or the data range for an end that was never set.</summary>
        Friend Function BaseRange() As ValueRange
            Dim l_Data As ValueRange = m_Owner.DataRange(Me)
            Dim l_Min As Double = CDbl(IIf(m_AutoMin, l_Data.Min, m_Min))
            Dim l_Max As Double = CDbl(IIf(m_AutoMax, l_Data.Max, m_Max))
            If m_AutoMin AndAlso l_Min >= l_Max Then l_Min = l_Max - 1
            If m_AutoMax AndAlso l_Max <= l_Min Then l_Max = l_Min + 1
            Return New ValueRange(l_Min, l_Max)
        End Function

        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Alignment() As StringAlignment
            Get
                Return m_Alignment
            End Get
            Set(ByVal value As StringAlignment)
                m_Alignment = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property VerticalText() As Boolean
            Get
                Return m_VerticalText
            End Get
            Set(ByVal value As Boolean)
                m_VerticalText = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Rotation() As RotationEnum
            Get
                Return m_Rotation
            End Get
            Set(ByVal value As RotationEnum)
                m_Rotation = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property AnnoMethod() As AnnotationMethodEnum
            Get
                Return m_AnnoMethod
            End Get
            Set(ByVal value As AnnotationMethodEnum)
                m_AnnoMethod = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property NoAnnoOverlap() As Boolean
            Get
                Return m_NoAnnoOverlap
            End Get
            Set(ByVal value As Boolean)
                m_NoAnnoOverlap = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property TickMinor() As TickMarksEnum
            Get
                Return m_TickMinor
            End Get
            Set(ByVal value As TickMarksEnum)
                m_TickMinor = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property ValueLabels() As ValueLabelsCollection
            Get
                Return m_ValueLabels
            End Get
        End Property

        Public ReadOnly Property ScrollBar() As AxisScrollBar
            Get
                Return m_ScrollBar
            End Get
        End Property
    End Class

    ''' <summary>A closed range of axis values.</summary>
    Friend Structure ValueRange
        Public Min As Double
        Public Max As Double

        Public Sub New(ByVal a_Min As Double, ByVal a_Max As Double)
            Min = a_Min
            Max = a_Max
        End Sub
    End Structure

    ''' <summary>
    ''' The scroll window of an axis: Min/Max the scrollable range, Scale the visible fraction
    ''' (1 = all), Value the window position (0..1), Step the move of one button click.
    ''' </summary>
    Public Class AxisScrollBar
        Private ReadOnly m_Owner As C1Chart
        Private m_Visible As Boolean = False
        Private m_Alignment As StringAlignment = StringAlignment.Center
        Private m_Buttons As AxisScrollBarButtonFlags = AxisScrollBarButtonFlags.NoButtons
        Private m_Min As Double = 0
        Private m_Max As Double = 0
        Private m_Scale As Double = 1
        Private m_Step As Double = 0.1
        Private m_Value As Double = 0

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal value As Boolean)
                m_Visible = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Alignment() As StringAlignment
            Get
                Return m_Alignment
            End Get
            Set(ByVal value As StringAlignment)
                m_Alignment = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Buttons() As AxisScrollBarButtonFlags
            Get
                Return m_Buttons
            End Get
            Set(ByVal value As AxisScrollBarButtonFlags)
                m_Buttons = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Min() As Double
            Get
                Return m_Min
            End Get
            Set(ByVal value As Double)
                m_Min = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Max() As Double
            Get
                Return m_Max
            End Get
            Set(ByVal value As Double)
                m_Max = value
                m_Owner.Invalidate()
            End Set
        End Property

        ''' <summary>Visible fraction of the full range, kept within (0, 1].</summary>
        Public Property Scale() As Double
            Get
                Return m_Scale
            End Get
            Set(ByVal value As Double)
                If Double.IsNaN(value) OrElse value <= 0 OrElse value > 1 Then value = 1
                m_Scale = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property [Step]() As Double
            Get
                Return m_Step
            End Get
            Set(ByVal value As Double)
                m_Step = value
            End Set
        End Property

        ''' <summary>Window position, kept within 0..1.</summary>
        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal value As Double)
                If Double.IsNaN(value) Then value = 0
                m_Value = Math.Max(0, Math.Min(1, value))
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    Public Class ValueLabel
        Private ReadOnly m_Owner As C1Chart
        Private m_Text As String = ""
        Private m_NumericValue As Double = 0
        Private m_Appearance As ValueLabelAppearanceEnum = ValueLabelAppearanceEnum.Standard
        Private m_Color As Color = Color.Black
        Private m_GridLine As Boolean = False
        Private m_MarkerSize As Integer = 5

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property NumericValue() As Double
            Get
                Return m_NumericValue
            End Get
            Set(ByVal value As Double)
                m_NumericValue = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Appearance() As ValueLabelAppearanceEnum
            Get
                Return m_Appearance
            End Get
            Set(ByVal value As ValueLabelAppearanceEnum)
                m_Appearance = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property GridLine() As Boolean
            Get
                Return m_GridLine
            End Get
            Set(ByVal value As Boolean)
                m_GridLine = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property MarkerSize() As Integer
            Get
                Return m_MarkerSize
            End Get
            Set(ByVal value As Integer)
                m_MarkerSize = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>Value labels of an axis, reachable by position (Integer) and by value (Double).</summary>
    Public Class ValueLabelsCollection
        Private ReadOnly m_Owner As C1Chart
        Private ReadOnly m_Items As New List(Of ValueLabel)

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal a_Index As Integer) As ValueLabel
            Get
                Return m_Items(a_Index)
            End Get
        End Property

        ''' <summary>The first label whose NumericValue is a_Value, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal a_Value As Double) As ValueLabel
            Get
                For Each l_Label As ValueLabel In m_Items
                    If l_Label.NumericValue = a_Value Then Return l_Label
                Next
                Return Nothing
            End Get
        End Property

        Public Function Add(ByVal a_Value As Double, ByVal a_Text As String) As ValueLabel
            Dim l_Label As New ValueLabel(m_Owner)
            l_Label.NumericValue = a_Value
            l_Label.Text = a_Text
            m_Items.Add(l_Label)
            m_Owner.Invalidate()
            Return l_Label
        End Function

        Public Function AddNewLabel() As ValueLabel
            Dim l_Label As New ValueLabel(m_Owner)
            m_Items.Add(l_Label)
            m_Owner.Invalidate()
            Return l_Label
        End Function

        Public Sub RemoveAt(ByVal a_Index As Integer)
            m_Items.RemoveAt(a_Index)
            m_Owner.Invalidate()
        End Sub

        Public Sub Clear()
            m_Items.Clear()
            m_Owner.Invalidate()
        End Sub

        Friend ReadOnly Property Items() As List(Of ValueLabel)
            Get
                Return m_Items
            End Get
        End Property
    End Class

    ''' <summary>A rectangle in data coordinates drawn behind the data (X: Near..Far, Y: Lower..Upper).</summary>
    Public Class AlarmZone
        Public BackColor As Color = Color.Transparent
        Public ForeColor As Color = Color.Black
        Public Shape As AlarmZoneShapeEnum = AlarmZoneShapeEnum.Rectangle
        Public LowerExtent As Double
        Public UpperExtent As Double
        Public NearExtent As Double
        Public FarExtent As Double
        Public PatternStyle As System.Drawing.Drawing2D.HatchStyle = Drawing2D.HatchStyle.BackwardDiagonal
        Public PatternVisible As Boolean = False
        Public Visible As Boolean = True
    End Class

    Public Class AlarmZonesCollection
        Private ReadOnly m_Owner As C1Chart
        Private ReadOnly m_Items As New List(Of AlarmZone)

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Function AddNewZone() As AlarmZone
            Dim l_Zone As New AlarmZone()
            m_Items.Add(l_Zone)
            m_Owner.Invalidate()
            Return l_Zone
        End Function

        Public Sub Clear()
            m_Items.Clear()
            m_Owner.Invalidate()
        End Sub

        Friend ReadOnly Property Items() As List(Of AlarmZone)
            Get
                Return m_Items
            End Get
        End Property
    End Class
#End Region

#Region "Chart groups and data"
    Public Class ChartGroupsCollection
        Private ReadOnly m_Groups As ChartGroup()

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Groups = New ChartGroup() {New ChartGroup(a_Owner, 0), New ChartGroup(a_Owner, 1)}
        End Sub

        Default Public ReadOnly Property Item(ByVal a_Index As Integer) As ChartGroup
            Get
                Return m_Groups(a_Index)
            End Get
        End Property

        Friend ReadOnly Property Groups() As ChartGroup()
            Get
                Return m_Groups
            End Get
        End Property
    End Class

    ''' <summary>A group of series of one chart type; group 0 plots on AxisY, group 1 on AxisY2.</summary>
    Public Class ChartGroup
        Private ReadOnly m_Owner As C1Chart
        Friend ReadOnly m_Index As Integer
        Private ReadOnly m_ChartData As ChartData
        Private m_ChartType As Chart2DTypeEnum = Chart2DTypeEnum.XYPlot

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Index As Integer)
            m_Owner = a_Owner
            m_Index = a_Index
            m_ChartData = New ChartData(a_Owner, Me)
        End Sub

        Public ReadOnly Property ChartData() As ChartData
            Get
                Return m_ChartData
            End Get
        End Property

        Public Property ChartType() As Chart2DTypeEnum
            Get
                Return m_ChartType
            End Get
            Set(ByVal value As Chart2DTypeEnum)
                m_ChartType = value
                m_Owner.Invalidate()
            End Set
        End Property

        ''' <summary>The Y axis this group plots on.</summary>
        Friend ReadOnly Property YAxis() As Axis
            Get
                If m_Index = 1 Then Return m_Owner.ChartArea.AxisY2
                Return m_Owner.ChartArea.AxisY
            End Get
        End Property

        ''' <summary>Client pixel to data value; False when the pixel lies outside the plot area.</summary>
        Public Function CoordToDataCoord(ByVal a_X As Integer, ByVal a_Y As Integer, ByRef a_DataX As Double, ByRef a_DataY As Double) As Boolean
            Dim l_Plot As Rectangle = m_Owner.PlotRectangle()
            a_DataX = m_Owner.PixelToValue(m_Owner.ChartArea.AxisX, l_Plot, a_X)
            a_DataY = m_Owner.PixelToValue(YAxis, l_Plot, a_Y)
            Return l_Plot.Contains(a_X, a_Y)
        End Function

        ''' <summary>Data value to client pixel; False when it lies outside the plot area.</summary>
        Public Function DataCoordToCoord(ByVal a_DataX As Double, ByVal a_DataY As Double, ByRef a_X As Single, ByRef a_Y As Single) As Boolean
            Dim l_Plot As Rectangle = m_Owner.PlotRectangle()
            a_X = m_Owner.ValueToPixel(m_Owner.ChartArea.AxisX, l_Plot, a_DataX)
            a_Y = m_Owner.ValueToPixel(YAxis, l_Plot, a_DataY)
            If Single.IsNaN(a_X) OrElse Single.IsNaN(a_Y) Then Return False
            ' Half a pixel of slack, so points on the edge (e.g. Axis.Max) count as inside.
            Return a_X >= l_Plot.Left - 0.5 AndAlso a_X <= l_Plot.Right + 0.5 AndAlso a_Y >= l_Plot.Top - 0.5 AndAlso a_Y <= l_Plot.Bottom + 0.5
        End Function
    End Class

    Public Class ChartData
        Private ReadOnly m_SeriesList As ChartDataSeriesCollection

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Group As ChartGroup)
            m_SeriesList = New ChartDataSeriesCollection(a_Owner, a_Group)
        End Sub

        Public ReadOnly Property SeriesList() As ChartDataSeriesCollection
            Get
                Return m_SeriesList
            End Get
        End Property
    End Class

    Public Class ChartDataSeriesCollection
        Private ReadOnly m_Owner As C1Chart
        Private ReadOnly m_Group As ChartGroup
        Private ReadOnly m_Items As New List(Of ChartDataSeries)

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Group As ChartGroup)
            m_Owner = a_Owner
            m_Group = a_Group
        End Sub

        Default Public ReadOnly Property Item(ByVal a_Index As Integer) As ChartDataSeries
            Get
                Return m_Items(a_Index)
            End Get
        End Property

        Public Function AddNewSeries() As ChartDataSeries
            Dim l_Series As New ChartDataSeries(m_Owner, m_Group, m_Items.Count)
            m_Items.Add(l_Series)
            m_Owner.Invalidate()
            Return l_Series
        End Function

        Public Sub Clear()
            m_Items.Clear()
            m_Owner.Invalidate()
        End Sub

        Friend ReadOnly Property Items() As List(Of ChartDataSeries)
            Get
                Return m_Items
            End Get
        End Property
    End Class

    Public Class LineStyle
        Private ReadOnly m_Owner As C1Chart
        Private m_Color As Color

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Color As Color)
            m_Owner = a_Owner
            m_Color = a_Color
        End Sub

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    Public Class SymbolStyle
        Private ReadOnly m_Owner As C1Chart
        Private m_Color As Color
        Private m_Shape As SymbolShapeEnum = SymbolShapeEnum.None

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Color As Color)
            m_Owner = a_Owner
            m_Color = a_Color
        End Sub

        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Shape() As SymbolShapeEnum
            Get
                Return m_Shape
            End Get
            Set(ByVal value As SymbolShapeEnum)
                m_Shape = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>Bar fill: a gradient from Color1 (bottom) to Color2 (top); Empty means the line colour.</summary>
    Public Class FillStyle
        Private ReadOnly m_Owner As C1Chart
        Private m_Color1 As Color = Color.Empty
        Private m_Color2 As Color = Color.Empty

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        Public Property Color1() As Color
            Get
                Return m_Color1
            End Get
            Set(ByVal value As Color)
                m_Color1 = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public Property Color2() As Color
            Get
                Return m_Color2
            End Get
            Set(ByVal value As Color)
                m_Color2 = value
                m_Owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>One data series: X and Y value arrays with their styles.</summary>
    Public Class ChartDataSeries
        ''' <summary>Default series colours, by position in the group.</summary>
        Private Shared ReadOnly s_Colors As Color() = {Color.DarkBlue, Color.DarkRed, Color.DarkGreen, Color.DarkOrange, Color.Purple, Color.Teal, Color.Olive, Color.Gray}

        Private ReadOnly m_Owner As C1Chart
        Private ReadOnly m_Group As ChartGroup
        Private m_Label As String = ""
        Private ReadOnly m_LineStyle As LineStyle
        Private ReadOnly m_SymbolStyle As SymbolStyle
        Private ReadOnly m_FillStyle As FillStyle
        Private m_Display As SeriesDisplayEnum = SeriesDisplayEnum.Show
        Private ReadOnly m_X As ChartDataArray
        Private ReadOnly m_Y As ChartDataArray

        Friend Sub New(ByVal a_Owner As C1Chart, ByVal a_Group As ChartGroup, ByVal a_Position As Integer)
            m_Owner = a_Owner
            m_Group = a_Group
            Dim l_Color As Color = s_Colors(a_Position Mod s_Colors.Length)
            m_LineStyle = New LineStyle(a_Owner, l_Color)
            m_SymbolStyle = New SymbolStyle(a_Owner, l_Color)
            m_FillStyle = New FillStyle(a_Owner)
            m_X = New ChartDataArray(a_Owner)
            m_Y = New ChartDataArray(a_Owner)
        End Sub

        Public Property Label() As String
            Get
                Return m_Label
            End Get
            Set(ByVal value As String)
                m_Label = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property LineStyle() As LineStyle
            Get
                Return m_LineStyle
            End Get
        End Property

        Public ReadOnly Property SymbolStyle() As SymbolStyle
            Get
                Return m_SymbolStyle
            End Get
        End Property

        Public ReadOnly Property FillStyle() As FillStyle
            Get
                Return m_FillStyle
            End Get
        End Property

        Public Property Display() As SeriesDisplayEnum
            Get
                Return m_Display
            End Get
            Set(ByVal value As SeriesDisplayEnum)
                m_Display = value
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Group() As ChartGroup
            Get
                Return m_Group
            End Get
        End Property

        ''' <summary>Number of points: the shorter of the X and Y arrays.</summary>
        Public ReadOnly Property Length() As Integer
            Get
                Return Math.Min(m_X.Length, m_Y.Length)
            End Get
        End Property

        Public ReadOnly Property X() As ChartDataArray
            Get
                Return m_X
            End Get
        End Property

        Public ReadOnly Property Y() As ChartDataArray
            Get
                Return m_Y
            End Get
        End Property
    End Class

    ''' <summary>The X or Y values of a series. NaN marks a gap that is not drawn.</summary>
    Public Class ChartDataArray
        Private ReadOnly m_Owner As C1Chart
        Private ReadOnly m_Values As New List(Of Double)

        Friend Sub New(ByVal a_Owner As C1Chart)
            m_Owner = a_Owner
        End Sub

        ''' <summary>Writing past the end extends the array with gaps.</summary>
        Default Public Property Item(ByVal a_Index As Integer) As Object
            Get
                Return m_Values(a_Index)
            End Get
            Set(ByVal value As Object)
                While m_Values.Count <= a_Index
                    m_Values.Add(Double.NaN)
                End While
                m_Values(a_Index) = ToDouble(value)
                m_Owner.Invalidate()
            End Set
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return m_Values.Count
            End Get
        End Property

        Public Sub Add(ByVal a_Value As Object)
            m_Values.Add(ToDouble(a_Value))
            m_Owner.Invalidate()
        End Sub

        ''' <summary>Replaces all values by a copy of a_Values.</summary>
        Public Sub CopyDataIn(ByVal a_Values As Double())
            m_Values.Clear()
            If a_Values IsNot Nothing Then m_Values.AddRange(a_Values)
            m_Owner.Invalidate()
        End Sub

        Friend Function Value(ByVal a_Index As Integer) As Double
            Return m_Values(a_Index)
        End Function

        Private Shared Function ToDouble(ByVal a_Value As Object) As Double
            If a_Value Is Nothing OrElse TypeOf a_Value Is DBNull Then Return Double.NaN
            Return Convert.ToDouble(a_Value, System.Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class
#End Region

End Namespace
