' Draws a tank picture whose fill band shows a level or a distance percentage, and places a result
' label beside the fill surface. A caller passes a percentage, a length value, an offset, a unit
' text and a format string to UpdateTankGraphicLevelOrDistance. That method clears the picture box
' bitmap and lets the level or distance routine paint the fill, the arrow hint and the labels.
' UpdateTankGraphic then overlays the tank artwork and puts the bitmap back. m_Type, set at
' construction or through setType, picks the fill routine, the offset marker and the offset label,
' and m_DeviceType picks the fill colour.
Imports System.Drawing


<CLSCompliant(False)> _
Public Class CSimulationTankVisualization


#Region " Instance Constants "

    ''' <summary>
    ''' Values of m_DeviceType, which the fill code compares against.
    ''' </summary>
    Const OPTIWAVE_7400_24_GHZ_LIQUIDS As Integer = 0 'for a_Type = 0
    Const OPTIWAVE_7500_80_GHZ_LIQUIDS As Integer = 1 'for a_Type = 0
    Const OPTIWAVE_6400_24_GHZ_SOLID As Integer = 2 'for a_Type = 1
    Const OPTIWAVE_6500_80_GHZ_SOLID As Integer = 3 'for a_Type = 1
    Const OPTIWAVE_3500_80_GHz_LIQUIDS As Integer = 4
    Const OPTIWAVE_5400_24_GHz_LIQUIDS As Integer = 5

    Const TANK_PICTURE_OFFSET_VERTICAL As Integer = 45
    Const TANK_PICTURE_OFFSET_HORIZONTAL As Integer = 45
    ''' <summary>
    ''' X of the vertical direction-hint line; both hint arrows are centred on it.
    ''' </summary>
    Const LEFT_SIDE_OF_HORIZONTAL_LINES As Integer = 28
    ''' <summary>
    ''' Right end of the horizontal baselines drawn by DrawOffsetTop and DrawOffsetBottom.
    ''' </summary>
    Const RIGHT_SIDE_OF_HORIZONTAL_LINES As Integer = 230
    ''' <summary>
    ''' The result label is never placed above BOTTOM_OF_FLANGE plus
    ''' CONNECTION_PEACE_REPLACEMENT_HEIGHT plus a small margin.
    ''' </summary>
    Const BOTTOM_OF_FLANGE As Integer = 117
    ''' <summary>
    ''' REFERENCE_OFFSET and TANK_BOTTOM_OFFSET are the left ends of the top and bottom offset
    ''' baselines.
    ''' </summary>
    Const REFERENCE_OFFSET As Integer = 120
    Const TANK_BOTTOM_OFFSET As Integer = 149
    ''' <summary>
    ''' Y of the tank floor in the bitmap; the level hint starts here and the bottom-offset marker
    ''' runs from here down to VIRTUAL_BOTTOM.
    ''' </summary>
    Const TANK_BOTTOM As Integer = 406
    ''' <summary>
    ''' Upper end of the reference-offset marker; VIRTUAL_BOTTOM is the lower end of the
    ''' bottom-offset marker.
    ''' </summary>
    Const VIRTUAL_TOP As Integer = 22
    Const VIRTUAL_BOTTOM As Integer = 454
    Const CONNECTION_PEACE_REPLACEMENT_HEIGHT As Integer = 29

#End Region

#Region " Instance Variables "

    ''' <summary>
    ''' Values 1 and 3 use the level fill and 2 and 4 the distance fill; only 1 and 2 draw an offset
    ''' marker and show an offset label, and any other value draws just the tank artwork.
    ''' </summary>
    Private m_Type As Integer                 'Instance variable containing the setting for the go/tank picture
    Private m_DeviceType As Integer                       'Instance variable for the device type

    Dim myColorLiquidBlue As Color = Color.FromArgb(0, 92, 169)
    Dim myColorSolidGrey As Color = Color.FromArgb(178, 176, 161)
    ''' <summary>
    ''' Both brushes are built once per instance and reused for every redraw.
    ''' </summary>
    Dim SolidBrushColorLiquidBlue As New SolidBrush(myColorLiquidBlue)
    Dim SolidBrushColorSolidGrey As New SolidBrush(myColorSolidGrey)

#End Region

#Region " Class - Construction "

    ''' <summary>
    ''' Both values must be stored before MyInitialize runs, because it reads m_Type to choose which
    ''' offset label is visible.
    ''' </summary>
    Public Sub New(ByVal a_Type As Integer, ByVal a_DeviceType As Integer)

        MyBase.New()

        m_Type = a_Type
        m_DeviceType = a_DeviceType

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.MyInitialize()

    End Sub


#End Region

#Region " Method - setType "

    ''' <summary>
    ''' Affects only later drawing; the label visibility chosen in MyInitialize at construction is
    ''' not recomputed, so switching from 1 to 2 keeps the bottom-offset label shown and the
    ''' reference-offset label hidden.
    ''' </summary>
    Public Sub setType(ByVal a_Type As Integer)
        m_Type = a_Type
    End Sub

#End Region

#Region " Method - UpdateTankGraphicLevelOrDistance "

    ''' <summary>
    ''' The fill routines clamp the percentage to 0..100, while the length value and offset only
    ''' appear as label text formatted with a_Precision; every call redraws the whole picture from
    ''' scratch.
    ''' </summary>
    Public Sub UpdateTankGraphicLevelOrDistance(ByVal a_LevelOrDistanceInPercent As Double, ByVal a_LevelOrDistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        'get the tank image and remove all the changes in the ugraded picture
        Dim o_NewTankPicture As Bitmap = CType(Me.TankPictureBox.Image, Bitmap)
        ' Color.Empty has all channels zero, so every pixel becomes transparent and the previous
        ' fill, arrow and artwork are gone before the redraw.
        Using g As Graphics = Graphics.FromImage(o_NewTankPicture)
            g.Clear(Color.Empty)
        End Using

        'Update the tank image
        Using l_Gr As Graphics = Graphics.FromImage(o_NewTankPicture)
            If m_Type = 1 Or m_Type = 3 Then
                UpdateLevelInPercent(l_Gr, a_LevelOrDistanceInPercent, a_LevelOrDistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
            End If
            If m_Type = 2 Or m_Type = 4 Then
                UpdateDistanceInPercent(l_Gr, a_LevelOrDistanceInPercent, a_LevelOrDistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
            End If
        End Using

        'Update the object
        UpdateTankGraphic(o_NewTankPicture)

    End Sub

#End Region

#Region " Method - MyInitialize "

    ''' <summary>
    ''' A type outside 1 to 4 leaves both offset labels at their designer visibility.
    ''' </summary>
    Private Sub MyInitialize()

        If m_Type = 1 Then 'level
            LabelTankBottomOffset.Visible = True
            LabelReferenceOffset.Visible = False
        End If
        If m_Type = 2 Then 'distance
            LabelTankBottomOffset.Visible = False
            LabelReferenceOffset.Visible = True
        End If
        If m_Type = 3 Or m_Type = 4 Then 'new in 4 11 0 for Volume and Flow
            LabelTankBottomOffset.Visible = False
            LabelReferenceOffset.Visible = False
        End If


    End Sub

#End Region

#Region " Method - DrawDirectionHintDistance "

    ''' <summary>
    ''' a_MaxPosition is the surface y: the line runs from the fill top at 146 down to it, and the
    ''' down arrow's bottom edge sits on it. At 0 % the line has zero length and the arrow sits just
    ''' above 146.
    ''' </summary>
    Private Sub DrawDirectionHintDistance(ByRef a_graphics As System.Drawing.Graphics, ByVal a_MaxPosition As Double)

        a_graphics.DrawLine(System.Drawing.Pens.Black, LEFT_SIDE_OF_HORIZONTAL_LINES, CInt(a_MaxPosition), LEFT_SIDE_OF_HORIZONTAL_LINES, 146)
        Using l_Arrow As Image = My.Resources.Arrow_Down
            a_graphics.DrawImageUnscaled(l_Arrow, (LEFT_SIDE_OF_HORIZONTAL_LINES - (l_Arrow.Width \ 2)), CInt(a_MaxPosition) - l_Arrow.Height)
        End Using

    End Sub

#End Region

#Region " Method - DrawDirectionHintLevel "

    ''' <summary>
    ''' The line runs from the tank floor up to a_MinPosition, and the up arrow's top edge sits on
    ''' that y, pointing at the surface.
    ''' </summary>
    Private Sub DrawDirectionHintLevel(ByRef a_graphics As System.Drawing.Graphics, ByVal a_MinPosition As Double)

        a_graphics.DrawLine(System.Drawing.Pens.Black, LEFT_SIDE_OF_HORIZONTAL_LINES, TANK_BOTTOM, LEFT_SIDE_OF_HORIZONTAL_LINES, CInt(a_MinPosition))
        Using l_Arrow As Image = My.Resources.Arrow_Up
            a_graphics.DrawImageUnscaled(l_Arrow, (LEFT_SIDE_OF_HORIZONTAL_LINES - (l_Arrow.Width \ 2)), CInt(a_MinPosition))
        End Using

    End Sub

#End Region



#Region " Method - UpdateDistanceLabelText "

    ''' <summary>
    ''' The result label shows the length value and the reference-offset label shows the offset,
    ''' each formatted with a_Precision through CAnsiCFormatter and followed by a space and the unit
    ''' text.
    ''' </summary>
    Private Sub UpdateDistanceLabelText(ByVal a_DistanceInPercent As Double, ByVal a_DistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        Me.LabelResult.Text = IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(a_Precision, a_DistanceInLengthUnit) + " " + a_UnitText
        Me.LabelReferenceOffset.Text = IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(a_Precision, a_TankOffset) + " " + a_UnitText


    End Sub

#End Region

#Region " Method - UpdateLevelLabelText "

    Private Sub UpdateLevelLabelText(ByVal a_LevelInPercent As Double, ByVal a_LevelInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        Me.LabelResult.Text = IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(a_Precision, a_LevelInLengthUnit) + " " + a_UnitText
        Me.LabelTankBottomOffset.Text = IXRIRIO.CommonTools2.CAnsiCFormatter.formatString(a_Precision, a_TankOffset) + " " + a_UnitText

    End Sub

#End Region

#Region " Method - UpdateDistanceLabelLocation "

    ''' <summary>
    ''' Clamps the label's top y into the range a_MinPosition + 33 to a_MaxPosition − label height −
    ''' 8. The lower bound is applied last, so it wins if that range is empty. Example: distance 0 %
    ''' gives 117, which is raised to 150.
    ''' </summary>
    Private Sub UpdateDistanceLabelLocation(ByVal a_MaxPosition As Integer, ByVal a_MinPosition As Integer, ByVal a_PositionY As Integer)

        'Modifies the y-position of the label only
        If (a_PositionY > (a_MaxPosition - LabelResult.Height - 8)) Then 'in Anlehnung
            a_PositionY = (a_MaxPosition - LabelResult.Height - 8)
        End If

        If (a_PositionY < (a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 4)) Then 'in Anlehnung minimaler abstand vom Flansch zum Label
            a_PositionY = (a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 4)
        End If

        Me.LabelResult.Location = New Point(Me.LabelResult.Location.X, a_PositionY)
    End Sub

#End Region

#Region " Method - UpdateLevelLabelLocation "

    ''' <summary>
    ''' Uses the same clamp as the distance label but leaves a 12 px margin under the flange piece.
    ''' With the values from UpdateLevelInPercent the range is 158 to 398 minus the label height, so
    ''' level 100 % gives 146, which is raised to 158.
    ''' </summary>
    Private Sub UpdateLevelLabelLocation(ByVal a_MaxPosition As Integer, ByVal a_MinPosition As Integer, ByVal a_PositionY As Integer)

        'Modifies the y-position of the label only
        If (a_PositionY > (a_MaxPosition - LabelResult.Height - 8)) Then 'in Anlehnung Minimaler Abstand vom tankboden zum label
            a_PositionY = (a_MaxPosition - LabelResult.Height - 8)
        End If

        If (a_PositionY < (a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 8 + 4)) Then
            a_PositionY = (a_MinPosition + CONNECTION_PEACE_REPLACEMENT_HEIGHT + 8 + 4)
        End If

        Me.LabelResult.Location = New Point(Me.LabelResult.Location.X, a_PositionY)

    End Sub

#End Region

#Region " Method - UpdateDistanceInPercent "

    ''' <summary>
    ''' Distance grows downward from the fill top: y = 146 + 2.6 × percent and height = 272 minus
    ''' the same offset, so the band's bottom stays at 418. Example: 50 % gives y 276 and height
    ''' 142.
    ''' </summary>
    Private Sub UpdateDistanceInPercent(ByRef a_graphics As System.Drawing.Graphics, ByVal a_DistanceInPercent As Double, ByVal a_DistanceInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        If (a_DistanceInPercent < 0.0F) Then
            a_DistanceInPercent = 0.0F
        End If

        If (a_DistanceInPercent > 100.0F) Then
            a_DistanceInPercent = 100.0F
        End If

        Dim l_FillPercentage As Double = a_DistanceInPercent
        ' 260 px of fill travel, so 1 % equals 2.6 px.
        Dim l_TankHeightUnscaled As Integer = (350 - 74 - 16)
        Dim l_PercentageScaling As Double = (l_TankHeightUnscaled * 0.01)
        Dim l_FluidWidth As Integer
        Using l_Fluid As Image = My.Resources.Fluessigkeit
            l_FluidWidth = l_Fluid.Width
        End Using

        If ((m_DeviceType = OPTIWAVE_7400_24_GHZ_LIQUIDS) Or (m_DeviceType = OPTIWAVE_7500_80_GHZ_LIQUIDS) Or (m_DeviceType = OPTIWAVE_3500_80_GHz_LIQUIDS) Or (m_DeviceType = OPTIWAVE_5400_24_GHz_LIQUIDS)) Then
            a_graphics.FillRectangle(SolidBrushColorLiquidBlue, 74, CInt(146 + ((l_PercentageScaling * l_FillPercentage))), l_FluidWidth, _
                                        (l_TankHeightUnscaled + 12) - CInt((l_PercentageScaling * l_FillPercentage)))

        End If

        If ((m_DeviceType = OPTIWAVE_6400_24_GHZ_SOLID) Or (m_DeviceType = OPTIWAVE_6500_80_GHZ_SOLID)) Then
            a_graphics.FillRectangle(SolidBrushColorSolidGrey, 74, CInt(146 + ((l_PercentageScaling * l_FillPercentage))), l_FluidWidth, _
                                        (l_TankHeightUnscaled + 12) - CInt((l_PercentageScaling * l_FillPercentage)))
        End If

        ' The label y is measured from the flange bottom (117) while the arrow is measured from
        ' 146, so before clamping the label starts 29 px above the surface.
        UpdateDistanceLabelLocation(TANK_BOTTOM, BOTTOM_OF_FLANGE, BOTTOM_OF_FLANGE + CInt((l_PercentageScaling * a_DistanceInPercent)))
        UpdateDistanceLabelText(a_DistanceInPercent, a_DistanceInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
        ' 46 + 100 is the 146 fill top, so the arrow tip lands on the top edge of the distance
        ' band.
        DrawDirectionHintDistance(a_graphics, 46 + 100 + CInt((l_PercentageScaling * a_DistanceInPercent)))
    End Sub

#End Region

#Region " Method - UpdateLevelInPercent "

    ''' <summary>
    ''' The level is turned into an empty-space percentage (100 − level) and drawn with the distance
    ''' rectangle formula, so the band grows up from a fixed bottom at 418. Example: 25 % gives 75,
    ''' so y = 146 + 195 = 341 and height = 272 − 195 = 77.
    ''' </summary>
    Private Sub UpdateLevelInPercent(ByRef a_graphics As System.Drawing.Graphics, ByVal a_LevelInPercent As Double, ByVal a_LevelInLengthUnit As Double, ByVal a_TankOffset As Double, ByVal a_UnitText As String, ByVal a_Precision As String)

        If (a_LevelInPercent < 0.0F) Then
            a_LevelInPercent = 0.0F
        End If

        If (a_LevelInPercent > 100.0F) Then
            a_LevelInPercent = 100.0F
        End If

        Dim l_FillPercentage As Double = (100.0F - a_LevelInPercent)
        Dim l_TankHeightUnscaled As Integer = (350 - 74 - 16)
        Dim l_PercentageScaling As Double = (l_TankHeightUnscaled * 0.01)
        Dim l_FluidWidth As Integer
        Using l_Fluid As Image = My.Resources.Fluessigkeit
            l_FluidWidth = l_Fluid.Width
        End Using

        If ((m_DeviceType = OPTIWAVE_7400_24_GHZ_LIQUIDS) Or (m_DeviceType = OPTIWAVE_7500_80_GHZ_LIQUIDS) Or (m_DeviceType = OPTIWAVE_3500_80_GHz_LIQUIDS) Or (m_DeviceType = OPTIWAVE_5400_24_GHz_LIQUIDS)) Then
            a_graphics.FillRectangle(SolidBrushColorLiquidBlue, 74, CInt(146 + ((l_PercentageScaling * l_FillPercentage))), l_FluidWidth, _
                                        (l_TankHeightUnscaled + 12) - CInt((l_PercentageScaling * l_FillPercentage)))

        End If

        If ((m_DeviceType = OPTIWAVE_6400_24_GHZ_SOLID) Or (m_DeviceType = OPTIWAVE_6500_80_GHZ_SOLID)) Then
            a_graphics.FillRectangle(SolidBrushColorSolidGrey, 74, CInt(146 + ((l_PercentageScaling * l_FillPercentage))), l_FluidWidth, _
                                        (l_TankHeightUnscaled + 12) - CInt((l_PercentageScaling * l_FillPercentage)))
        End If

        ' Before clamping, the label y is the surface y (406 − 2.6 × level). At 0 % it is 406,
        ' which is pulled back to 398 minus the label height.
        UpdateLevelLabelLocation(TANK_BOTTOM, BOTTOM_OF_FLANGE, TANK_BOTTOM - CInt((l_PercentageScaling * a_LevelInPercent)))
        UpdateLevelLabelText(a_LevelInLengthUnit, a_LevelInLengthUnit, a_TankOffset, a_UnitText, a_Precision)
        ' Measured up from TANK_BOTTOM, so the arrow tip is at the level surface. At 100 % it
        ' reaches 146, the top of the fill.
        DrawDirectionHintLevel(a_graphics, TANK_BOTTOM - CInt((l_PercentageScaling * a_LevelInPercent)))
    End Sub


#End Region

#Region " Method - DrawOffsetTop "

    ''' <summary>
    ''' Marks the reference offset with a double-arrow dimension line at x 225, running from
    ''' VIRTUAL_TOP (22) to the fill top (146), plus a baseline at y 146 from x 120 to 230; it is
    ''' drawn only for m_Type 2.
    ''' </summary>
    Private Sub DrawOffsetTop(ByRef a_g As Graphics)
        a_g.DrawLine(Pens.Black, 270 - 45, VIRTUAL_TOP, 270 - 45, 146)
        Using l_Up As Image = My.Resources.Arrow_Up, l_Down As Image = My.Resources.Arrow_Down
            a_g.DrawImageUnscaled(l_Up, (270 - 45) - (l_Up.Width \ 2), 23)
            a_g.DrawImageUnscaled(l_Down, (270 - 45) - (l_Down.Width \ 2), (146 - l_Down.Height))
        End Using
        a_g.DrawLine(Pens.Black, REFERENCE_OFFSET, 146, RIGHT_SIDE_OF_HORIZONTAL_LINES, 146)
    End Sub
#End Region

#Region " Method - DrawOffsetBottom "

    ''' <summary>
    ''' Mirrors DrawOffsetTop below the tank: the dimension line runs from the floor at 406 to
    ''' VIRTUAL_BOTTOM (454), with the baseline on the floor, and it is drawn only for m_Type 1.
    ''' </summary>
    Private Sub DrawOffsetBottom(ByRef a_g As Graphics)
        a_g.DrawLine(Pens.Black, 270 - 45, TANK_BOTTOM, 270 - 45, VIRTUAL_BOTTOM)
        Using l_Up As Image = My.Resources.Arrow_Up, l_Down As Image = My.Resources.Arrow_Down
            a_g.DrawImageUnscaled(l_Up, (270 - 45) - (l_Up.Width \ 2), TANK_BOTTOM)
            a_g.DrawImageUnscaled(l_Down, (270 - 45) - (l_Down.Width \ 2), (VIRTUAL_BOTTOM - l_Down.Height))
        End Using
        a_g.DrawLine(Pens.Black, TANK_BOTTOM_OFFSET, TANK_BOTTOM, RIGHT_SIDE_OF_HORIZONTAL_LINES, TANK_BOTTOM)
    End Sub

#End Region

#Region " Method - UpdateTankGraphic "

    ''' <summary>
    ''' Overlays the artwork in this order: mask, tank, sensor, then the two Boden images at top and
    ''' bottom. Later images cover earlier ones and the fill already on the bitmap, and each image
    ''' gets its own Graphics, which is disposed together with its resource.
    ''' </summary>
    Private Sub UpdateTankGraphic(ByRef a_TankPicture As System.Drawing.Bitmap)

        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture), l_Image As Image = My.Resources.Tank_Maske
            l_Gr.DrawImageUnscaled(l_Image, 63, 145 - 3)
        End Using


        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture), l_Image As Image = My.Resources.Tank
            l_Gr.DrawImageUnscaled(l_Image, 75, 142 + 3)
        End Using

        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture), l_Image As Image = My.Resources.Sensor
            l_Gr.DrawImageUnscaled(l_Image, 133 - 45, 79)
        End Using

        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture), l_Image As Image = My.Resources.Boden
            l_Gr.DrawImageUnscaled(l_Image, 52 - 45, 46 - 45)
        End Using

        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture), l_Image As Image = My.Resources.Boden
            l_Gr.DrawImageUnscaled(l_Image, 52 - 45, 500 - 45)
        End Using

        ' Types 3 and 4 get no offset marker, matching MyInitialize, which hides both offset
        ' labels for them.
        Using l_Gr As Graphics = Graphics.FromImage(a_TankPicture)
            If m_Type = 1 Then
                DrawOffsetBottom(l_Gr)
            End If
            If m_Type = 2 Then
                DrawOffsetTop(l_Gr)
            End If
        End Using


        ' Assigning the bitmap back and calling Refresh makes the picture box repaint at once with
        ' the new content.
        Me.TankPictureBox.Image = a_TankPicture
        Me.Refresh()
    End Sub

#End Region

#Region " Properties - DeviceType "

    ''' <summary>
    ''' A new value changes only the fill colour, or removes the fill, on the next update; the
    ''' current picture is not redrawn.
    ''' </summary>
    Public Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
        Set(ByVal value As Integer)
            m_DeviceType = value
        End Set
    End Property

#End Region

End Class
