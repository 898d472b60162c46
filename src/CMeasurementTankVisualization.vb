' Draws a tank picture that shows a measured level or distance, and updates the labels beside it.
' UpdateTankGraphicLevelOrDistance is the entry point. It clears the picture box bitmap and fills
' the tank contents for the control type. It places and fills the result label, draws a direction
' arrow, and then UpdateTankGraphic lays the tank, sensor and floor images and the offset
' dimension lines over that fill. Two values set the drawing. m_ControlType is fixed in the
' constructor and picks level (1, 3) or distance (2, 4) and which offset is shown. m_DeviceType
' picks a blue liquid fill or a grey solid fill.
Imports IXRIRIO.CommonTools2

<CLSCompliant(False)> _
Partial Public Class CMeasurementTankVisualization

    ''' <summary>
    ''' Device codes compared against m_DeviceType. Codes 0, 1, 4 and 5 get the blue liquid fill and
    ''' codes 2 and 3 get the grey solid fill. Any other value draws no fill at all.
    ''' </summary>
    Private Const OPTIWAVE_7400_24_GHZ_LIQUIDS = 0
    Private Const OPTIWAVE_7500_80_GHZ_LIQUIDS = 1
    Private Const OPTIWAVE_6400_24_GHZ_SOLID = 2
    Private Const OPTIWAVE_6500_80_GHZ_SOLID = 3
    Private Const OPTIWAVE_3500_80_GHz_LIQUIDS = 4
    Private Const OPTIWAVE_5400_24_GHz_LIQUIDS = 5

    ''' <summary>
    ''' Added to the draw positions of the tank, mask and sensor images in UpdateTankGraphic, so the
    ''' tank is placed at (75,145) and the sensor at (88,79).
    ''' </summary>
    Private Const TANK_PICTURE_OFFSET_VERTICAL As Integer = 45
    Private Const TANK_PICTURE_OFFSET_HORIZONTAL As Integer = 45

    ''' <summary>
    ''' Pixel coordinates inside the picture bitmap. The fill, the label clamps and the dimension
    ''' lines all rely on them lining up with the tank images drawn in UpdateTankGraphic.
    ''' </summary>
    Private Const LEFT_SIDE_OF_HORIZONTAL_LINES As Integer = 28
    Private Const RIGHT_SIDE_OF_HORIZONTAL_LINES As Integer = 230
    Private Const BOTTOM_OF_FLANGE As Integer = 117
    Private Const REFERENCE_OFFSET As Integer = 120
    Private Const TANK_BOTTOM_OFFSET As Integer = 149
    Private Const TANK_BOTTOM As Integer = 406
    Private Const VIRTUAL_TOP As Integer = 22
    Private Const VIRTUAL_BOTTOM As Integer = 454
    ''' <summary>
    ''' Extra clearance below the flange that the result label must keep, so it does not overlap the
    ''' sensor connection.
    ''' </summary>
    Private Const CONNECTION_PEACE_REPLACEMENT_HEIGHT = 29

    Private m_DeviceType As Integer
    Private m_ControlType As Integer

    ''' <summary>
    ''' Control type given to the constructor: 3 draws a level without offsets.
    ''' </summary>
    Public Enum eMeasurementValueType
        Level = 3
    End Enum

    Private myColorLiquidBlue As Drawing.Color = Color.FromArgb(0, 92, 169)
    Private myColorSolidGrey As Drawing.Color = Color.FromArgb(178, 176, 161)

    Private SolidBrushColorLiquidBlue As New SolidBrush(myColorLiquidBlue)
    Private SolidBrushColorSolidGrey As New SolidBrush(myColorSolidGrey)

    ''' <summary>
    ''' The fields must be set before InitializeComponent and MyInitialize, because MyInitialize
    ''' reads m_ControlType to show or hide the offset labels that the designer created.
    ''' </summary>
    Public Sub New(ByVal a_ControlType As Integer, ByVal a_DefaultDeviceType As Integer)

        Me.m_ControlType = a_ControlType
        Me.m_DeviceType = a_DefaultDeviceType
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        MyInitialize()
    End Sub

    ''' <summary>
    ''' The bitmap in TankPictureBox.Image is cleared and redrawn in place. The fill and arrow go on
    ''' first so that the tank images drawn by UpdateTankGraphic end up on top of them. A control
    ''' type outside 1 to 4 draws only the tank images.
    ''' </summary>
    Public Sub UpdateTankGraphicLevelOrDistance(ByVal a_LevelOrDistanceInPercent As Double, ByVal a_LevelOrDistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        Dim myTargetPicture As System.Drawing.Bitmap = CType(TankPictureBox.Image, System.Drawing.Bitmap)

        Using g = Graphics.FromImage(myTargetPicture)
            g.Clear(Color.Empty)
        End Using

        Using g = Graphics.FromImage(myTargetPicture)
            If m_ControlType = 1 Or m_ControlType = 3 Then
                UpdateLevelInPercent(g, a_LevelOrDistanceInPercent, a_LevelOrDistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
            End If

            If m_ControlType = 2 Or m_ControlType = 4 Then
                UpdateDistanceInPercent(g, a_LevelOrDistanceInPercent, a_LevelOrDistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
            End If
        End Using

        UpdateTankGraphic(myTargetPicture)
        ' Only this label adds the tank offset to the value. For example, 2.5 with an offset of
        ' 0.3 shows "2.8 m", while LabelResult shows the raw 2.5.
        LabelLevelOrDistance.Text = CAnsiCFormatter.formatString(a_Precision, a_LevelOrDistanceInLengthUnit + a_TankOffset) + " " + a_UnitText


    End Sub

    ''' <summary>
    ''' Sets the caption text; the measured value itself goes to LabelLevelOrDistance.
    ''' </summary>
    Public Sub SetLevelOrDistanceLabelText(ByVal a_DistanceOrLabelText As String)

        LabelLevelOrDistanceText.Text = a_DistanceOrLabelText

    End Sub

    Public Sub SetStatus(ByVal a_Status As String)

        LabelStatus.Text = a_Status

    End Sub


    Public Sub SetStatusText(ByVal A_StatusText As String)

        LabelStatusText.Text = A_StatusText

    End Sub

    ''' <summary>
    ''' Control type 1 shows only the tank bottom offset label, and 2 shows only the reference
    ''' offset label. Types 3 and 4 hide both, and any other value leaves the designer settings.
    ''' </summary>
    Private Sub MyInitialize()
        If m_ControlType = 1 Then
            LabelTankBottomOffset.Visible = True
            LabelReferenceOffset.Visible = False
        End If

        If m_ControlType = 2 Then
            LabelTankBottomOffset.Visible = False
            LabelReferenceOffset.Visible = True
        End If

        If m_ControlType = 3 Or m_ControlType = 4 Then
            LabelTankBottomOffset.Visible = False
            LabelReferenceOffset.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Draws the vertical hint line at x=28 from the flange line (y=146) down to the fill top. The
    ''' down arrow is drawn with its lower edge at the fill top, so it points at the surface.
    ''' </summary>
    Private Sub DrawDirectionHintDistance(ByRef a_graphics As System.Drawing.Graphics, ByVal a_MaxPosition As Double)
        a_graphics.DrawLine(Pens.Black, LEFT_SIDE_OF_HORIZONTAL_LINES, CInt(a_MaxPosition), LEFT_SIDE_OF_HORIZONTAL_LINES, 146)
        Using _Arrow As System.Drawing.Image = My.Resources.Arrow_Down
            a_graphics.DrawImageUnscaled(_Arrow, LEFT_SIDE_OF_HORIZONTAL_LINES - _Arrow.Width \ 2, CInt(a_MaxPosition) - _Arrow.Height)
        End Using
    End Sub

    ''' <summary>
    ''' Draws the vertical hint line at x=28 up from the tank bottom to the fill top. The up arrow
    ''' has its upper edge at the fill top.
    ''' </summary>
    Private Sub DrawDirectionHintLevel(ByRef a_graphics As System.Drawing.Graphics, ByVal a_MinPosition As Double)
        a_graphics.DrawLine(Pens.Black, LEFT_SIDE_OF_HORIZONTAL_LINES, TANK_BOTTOM, LEFT_SIDE_OF_HORIZONTAL_LINES, CInt(a_MinPosition))

        Using _Arrow As System.Drawing.Image = My.Resources.Arrow_Up
            a_graphics.DrawImageUnscaled(_Arrow, LEFT_SIDE_OF_HORIZONTAL_LINES - _Arrow.Width \ 2, CInt(a_MinPosition))
        End Using
    End Sub

    ''' <summary>
    ''' The percent argument is not part of the text. Both the value and the offset use the same
    ''' precision format and unit.
    ''' </summary>
    Private Sub UpdateDistanceLabelText(ByVal a_DistanceInPercent As Double, ByVal a_DistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)
        Dim _ResultText As String
        Dim _OffsetText As String
        _ResultText = CAnsiCFormatter.formatString(a_Precision, a_DistanceInLengthUnit) + " " + a_UnitText
        _OffsetText = CAnsiCFormatter.formatString(a_Precision, a_TankOffset) + " " + a_UnitText

        LabelResult.Text = _ResultText
        LabelReferenceOffset.Text = _OffsetText
    End Sub


    Private Sub UpdateLevelLabelText(ByVal a_LevelInPercent As Double, ByVal a_LevelInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)
        Dim _ResultText As String
        Dim _OffsetText As String
        _ResultText = CAnsiCFormatter.formatString(a_Precision, a_LevelInLengthUnit) + " " + a_UnitText
        _OffsetText = CAnsiCFormatter.formatString(a_Precision, a_TankOffset) + " " + a_UnitText

        LabelResult.Text = _ResultText
        LabelTankBottomOffset.Text = _OffsetText
    End Sub

    ''' <summary>
    ''' Moves only the Y of LabelResult. The label is kept at least 8 px above its lower edge bound
    ''' and at least 150 (117+29+4) from the top. When the two bounds conflict, the lower bound is
    ''' checked last and wins.
    ''' </summary>
    Private Sub UpdateDistanceLabelLocation(ByVal a_MaxPosition As Integer, ByVal a_MinPosition As Integer, ByVal a_PositionY As Integer)
        If a_PositionY > a_MaxPosition - LabelResult.Height - 8 Then
            a_PositionY = a_MaxPosition - LabelResult.Height - 8

        End If
        If a_PositionY < a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 4 Then
            a_PositionY = a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 4

        End If

        LabelResult.Location = New System.Drawing.Point(LabelResult.Location.X, a_PositionY)
    End Sub

    ''' <summary>
    ''' Same clamping as for distance, but the top bound is 158 (117+29+8+4). For example, level 100
    ''' gives 406-260=146, which is raised to 158.
    ''' </summary>
    Private Sub UpdateLevelLabelLocation(ByVal a_MaxPosition As Integer, ByVal a_MinPosition As Integer, ByVal a_PositionY As Integer)
        If a_PositionY > a_MaxPosition - LabelResult.Height - 8 Then
            a_PositionY = a_MaxPosition - LabelResult.Height - 8

        End If
        If a_PositionY < a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 1 * 8 + 4 Then
            a_PositionY = a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 1 * 8 + 4

        End If

        LabelResult.Location = New System.Drawing.Point(LabelResult.Location.X, a_PositionY)
    End Sub

    ''' <summary>
    ''' Distance grows downwards from the flange line at y=146, at 2.6 px per percent over the 260
    ''' px tank. The input is clamped to 0 to 100 first. For example, 50 % gives a fill top of
    ''' 146+130=276 and a height of 272-130=142. The fill bottom always stays at y=418.
    ''' </summary>
    Private Sub UpdateDistanceInPercent(ByRef a_graphics As System.Drawing.Graphics, ByVal a_DistanceInPercent As Double, ByVal a_DistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)
        If a_DistanceInPercent < 0 Then a_DistanceInPercent = 0
        If a_DistanceInPercent > 100 Then a_DistanceInPercent = 100

        Dim _Level As Double = a_DistanceInPercent
        Dim _TankHeight As Integer = 260
        Dim _100PercentValue As Double = _TankHeight * 0.01
        Dim _FluidWidth As Integer
        ' Only the width of the Fluessigkeit image is used, as the width of the filled rectangle
        ' starting at x=74.
        Using _Fluid As System.Drawing.Image = My.Resources.Fluessigkeit
            _FluidWidth = _Fluid.Width
        End Using
        If m_DeviceType = OPTIWAVE_7400_24_GHZ_LIQUIDS Or m_DeviceType = OPTIWAVE_7500_80_GHZ_LIQUIDS Or _
        m_DeviceType = OPTIWAVE_3500_80_GHz_LIQUIDS Or m_DeviceType = OPTIWAVE_5400_24_GHz_LIQUIDS Then
            a_graphics.FillRectangle(SolidBrushColorLiquidBlue, 74, CInt(146 + _100PercentValue * _Level), _FluidWidth, _TankHeight + 12 - CInt(_100PercentValue * _Level))

        End If
        If m_DeviceType = OPTIWAVE_6400_24_GHZ_SOLID Or m_DeviceType = OPTIWAVE_6500_80_GHZ_SOLID Then
            a_graphics.FillRectangle(SolidBrushColorSolidGrey, 74, CInt(146 + _100PercentValue * _Level), _FluidWidth, _TankHeight + 12 - CInt(_100PercentValue * _Level))
        End If

        UpdateDistanceLabelLocation(TANK_BOTTOM, BOTTOM_OF_FLANGE, BOTTOM_OF_FLANGE + CInt(_100PercentValue * a_DistanceInPercent))
        UpdateDistanceLabelText(a_DistanceInPercent, a_DistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
        DrawDirectionHintDistance(a_graphics, 146 + CInt(_100PercentValue * a_DistanceInPercent))
    End Sub

    ''' <summary>
    ''' Level is turned into distance from the top as 100 minus level, so the same fill formula
    ''' applies. For example, level 25 gives 75, a top of 146+195=341 and a height of 77. The label
    ''' and arrow still use the level itself, measured up from TANK_BOTTOM.
    ''' </summary>
    Private Sub UpdateLevelInPercent(ByRef a_graphics As System.Drawing.Graphics, ByVal a_LevelInPercent As Double, ByVal a_LevelInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)
        If a_LevelInPercent < 0 Then a_LevelInPercent = 0
        If a_LevelInPercent > 100 Then a_LevelInPercent = 100

        Dim _Level As Double = 100 - a_LevelInPercent
        Dim _TankHeight As Integer = 260
        Dim _100PercentValue As Double = _TankHeight * 0.01
        Dim _FluidWidth As Integer
        Using _Fluid As System.Drawing.Image = My.Resources.Fluessigkeit
            _FluidWidth = _Fluid.Width
        End Using
        If m_DeviceType = OPTIWAVE_7400_24_GHZ_LIQUIDS Or m_DeviceType = OPTIWAVE_7500_80_GHZ_LIQUIDS Or _
        m_DeviceType = OPTIWAVE_3500_80_GHz_LIQUIDS Or m_DeviceType = OPTIWAVE_5400_24_GHz_LIQUIDS Then
            a_graphics.FillRectangle(SolidBrushColorLiquidBlue, 74, CInt(146 + _100PercentValue * _Level), _FluidWidth, _TankHeight + 12 - CInt(_100PercentValue * _Level))

        End If
        If m_DeviceType = OPTIWAVE_6400_24_GHZ_SOLID Or m_DeviceType = OPTIWAVE_6500_80_GHZ_SOLID Then
            a_graphics.FillRectangle(SolidBrushColorSolidGrey, 74, CInt(146 + _100PercentValue * _Level), _FluidWidth, _TankHeight + 12 - CInt(_100PercentValue * _Level))
        End If

        UpdateLevelLabelLocation(TANK_BOTTOM, BOTTOM_OF_FLANGE, TANK_BOTTOM - CInt(_100PercentValue * a_LevelInPercent))
        ' The first argument fills the percent parameter, which the text does not use.
        UpdateLevelLabelText(a_LevelInLengthUnit, a_LevelInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
        DrawDirectionHintLevel(a_graphics, TANK_BOTTOM - CInt(_100PercentValue * a_LevelInPercent))
    End Sub

    ''' <summary>
    ''' Draws the reference offset dimension at x=225 from VIRTUAL_TOP down to y=146, with arrows at
    ''' both ends. It then draws a horizontal line from x=120 to 230 along the flange line.
    ''' </summary>
    Private Sub DrawOffsetTop(ByRef a_g As System.Drawing.Graphics)

        a_g.DrawLine(Pens.Black, 225, VIRTUAL_TOP, 225, 146)
        Using _Up As System.Drawing.Image = My.Resources.Arrow_Up, _Down As System.Drawing.Image = My.Resources.Arrow_Down
            a_g.DrawImageUnscaled(_Up, 225 - _Up.Width \ 2, 23)
            a_g.DrawImageUnscaled(_Down, 225 - _Down.Width \ 2, 146 - _Down.Height)
        End Using

        a_g.DrawLine(Pens.Black, REFERENCE_OFFSET, 146, RIGHT_SIDE_OF_HORIZONTAL_LINES, 146)

    End Sub

    ''' <summary>
    ''' Draws the tank bottom offset dimension at x=225 from TANK_BOTTOM down to VIRTUAL_BOTTOM,
    ''' with arrows at both ends. It then draws a horizontal line from x=149 to 230 along the tank
    ''' bottom.
    ''' </summary>
    Private Sub DrawOffsetBottom(ByRef a_g As System.Drawing.Graphics)
        a_g.DrawLine(Pens.Black, 225, TANK_BOTTOM, 225, VIRTUAL_BOTTOM)

        Using _Up As System.Drawing.Image = My.Resources.Arrow_Up, _Down As System.Drawing.Image = My.Resources.Arrow_Down
            a_g.DrawImageUnscaled(_Up, 225 - _Up.Width \ 2, TANK_BOTTOM)
            a_g.DrawImageUnscaled(_Down, 225 - _Down.Width \ 2, VIRTUAL_BOTTOM - _Down.Height)
        End Using

        a_g.DrawLine(Pens.Black, TANK_BOTTOM_OFFSET, TANK_BOTTOM, RIGHT_SIDE_OF_HORIZONTAL_LINES, TANK_BOTTOM)
    End Sub

    ''' <summary>
    ''' Images are drawn in order: mask, tank, sensor, then the Boden image at the top (y=1) and at
    ''' the bottom (y=455). Each later image paints over the earlier ones and over the fill. Only
    ''' control types 1 and 2 add an offset dimension.
    ''' </summary>
    Private Sub UpdateTankGraphic(ByRef a_TankPicture As System.Drawing.Bitmap)

        Using g = Graphics.FromImage(a_TankPicture), _Image As System.Drawing.Image = My.Resources.Tank_Maske
            g.DrawImageUnscaled(_Image, TANK_PICTURE_OFFSET_HORIZONTAL + 18, TANK_PICTURE_OFFSET_VERTICAL + 97)

        End Using

        Using g = Graphics.FromImage(a_TankPicture), _Image As System.Drawing.Image = My.Resources.Tank
            g.DrawImageUnscaled(_Image, TANK_PICTURE_OFFSET_HORIZONTAL + 30, TANK_PICTURE_OFFSET_VERTICAL + 100)

        End Using

        Using g = Graphics.FromImage(a_TankPicture), _Image As System.Drawing.Image = My.Resources.Sensor
            g.DrawImageUnscaled(_Image, TANK_PICTURE_OFFSET_HORIZONTAL + 43, TANK_PICTURE_OFFSET_VERTICAL + 34)

        End Using

        Using g = Graphics.FromImage(a_TankPicture), _Image As System.Drawing.Image = My.Resources.Boden
            g.DrawImageUnscaled(_Image, 7, 1)

        End Using

        Using g = Graphics.FromImage(a_TankPicture), _Image As System.Drawing.Image = My.Resources.Boden
            g.DrawImageUnscaled(_Image, 7, 455)

        End Using

        Using g = Graphics.FromImage(a_TankPicture)
            If m_ControlType = 1 Then
                DrawOffsetBottom(g)
            End If

            If m_ControlType = 2 Then
                DrawOffsetTop(g)
            End If

        End Using


        ' The bitmap was changed in place, so it is assigned back and Refresh repaints the control
        ' with the new content.
        TankPictureBox.Image = a_TankPicture
        Refresh()

    End Sub

    ''' <summary>
    ''' Changing the device type does not redraw the picture. The new fill color appears on the next
    ''' UpdateTankGraphicLevelOrDistance call.
    ''' </summary>
    Public Property DeviceType() As Integer
        Get

            Return m_DeviceType
        End Get
        Set(ByVal Value As Integer)

            m_DeviceType = Value
        End Set
    End Property

End Class
