' Builds and redraws an annotated tank drawing inside TankPictureBox. Resource images and
' dimension lines are painted into the box's existing bitmap, and overlaid Label controls show
' menu indexes such as C1.2 or C1.11 next to the matching dimension. The constructors first call
' CreateControls to attach the labels to the picture box, then InitTankGraphic to draw;
' InitTankGraphic runs again whenever UpdateDataToExternalControlFinished is raised. On every call
' InitTankGraphic reads the tank, antenna and device type arguments, picks an open-channel layout
' when IsOpenChannelDevice is true and a tank layout otherwise, and moves, shows or hides the
' shared label fields to match. Drawing order matters, because each image or line is painted over
' whatever came before it.
Option Explicit On

<CLSCompliant(False)> _
Public Class CInstallParameters
    ' These are the indexes of the function arguments which are given by the
    ' DTM framework
    Private Const PARAM_TANK_TYPE As Integer = 0
    Private Const PARAM_ANTENNA_TYPE As Integer = 1
    ''' <summary>
    ''' PARAM_DEVICE_TYPE is read more than once per redraw: by IsOpenChannelDevice to pick the
    ''' layout, and again to choose the tank outline.
    ''' </summary>
    Private Const PARAM_DEVICE_TYPE As Integer = 2

    ' Different tank types
    Private Const C_STORAGE As Integer = 0
    ''' <summary>
    ''' These values are compared with FunctionArguments(PARAM_TANK_TYPE).IntValue. A tank type
    ''' outside 0 to 6 matches no Select Case branch, so no surface, no fill and no right-hand
    ''' dimensions are drawn for it.
    ''' </summary>
    Private Const C_PROCESS As Integer = 1
    Private Const C_AGITATOR As Integer = 2
    Private Const C_STILLWELL As Integer = 3
    Private Const C_FLAT_SURFACE As Integer = 4
    Private Const C_MEDIUM_CLOPE As Integer = 5
    Private Const C_STEEP_SLOPE As Integer = 6

    ' Devices
    Private Const C_OW7400_24 As Integer = 0
    ''' <summary>
    ''' Device codes are compared with FunctionArguments(PARAM_DEVICE_TYPE).IntValue. C_OW6400_24
    ''' and C_OW6500_80 get the conical tank outline and the other listed codes the cylindrical one.
    ''' C_OW1400 switches InitTankGraphic to the open-channel layout instead.
    ''' </summary>
    Private Const C_OW7500_80 As Integer = 1
    Private Const C_OW6400_24 As Integer = 2
    Private Const C_OW6500_80 As Integer = 3
    Private Const C_OW3500_80 As Integer = 4
    Private Const C_OW5400_24 As Integer = 5
    Private Const C_OW1400 As Integer = 6

    'Menu Indexes
    Private Const C_MENU_INDEX_TANK_HEIGHT As String = "C1.2"
    ''' <summary>
    ''' Replaces the C1.2 label text in the open-channel layout. The tank layout sets the text back
    ''' to C_MENU_INDEX_TANK_HEIGHT, so one label switches between both texts across redraws.
    ''' </summary>
    Private Const C_MENU_INDEX_TANK_HEIGHT_FOR_VOL_FLOW As String = "C1.2 (hmax)"
    Private Const C_MENU_INDEX_STILLWELL_HEIGHT As String = "C1.3"
    Private Const C_MENU_INDEX_BLOCKING_DISTANCE As String = "C1.5"
    Private Const C_MENU_INDEX_ANTENNA_EXTENSION As String = "C1.8"
    Private Const C_MENU_INDEX_DISTANCE_PIECE As String = "C1.9"
    Private Const C_MENU_INDEX_REFERENCE_OFFSET As String = "C1.10"
    Private Const C_MENU_INDEX_TANK_BOTTOM_OFFSET As String = "C1.11"
    Private Const C_MENU_INDEX_STILLWELL_DIAMETER As String = "C1.4"
    ''' <summary>
    ''' Text of the sign labels placed above and below the C1.10 and C1.11 reference lines.
    ''' </summary>
    Private Const C_TEXT_PLUS As String = "+"
    Private Const C_TEXT_MINUS As String = "-"
    ''' <summary>
    ''' Text of the label that only DrawD212LinesAndLabel positions and shows.
    ''' </summary>
    Private Const D_MENU_INDEX_TANK_BOTTOM_ENLARGEMENT As String = "D2.1.2"

    'Constants for the Tank-Picture labels
    Private Const LABEL_WIDTH As Integer = 38
    ''' <summary>
    ''' Many placements subtract Height \ 2, which is 8 while a label keeps this height, from a
    ''' line's Y to centre the 16-pixel label on that line. For example, C1.10 on the 117 line gets
    ''' 117 - 8 = 109.
    ''' </summary>
    Private Const LABEL_HEIGHT As Integer = 16
    ''' <summary>
    ''' Y at which the bottom Boden image is painted in the tank layout. DrawD212LinesAndLabel also
    ''' derives its lower line from this value, so changing it moves both together.
    ''' </summary>
    Private Const BOTTOM_BODEN_Y_POSITION As Integer = 450

    'Tank-Picture-Texts
    Dim m_Label_C1_9, m_Label_C1_8, m_Label_C1_5, m_Label_C1_10, m_Label_C1_2 As New Label
    Dim m_Label_C1_3, m_Label_C1_11, m_Label_C1_4 As New Label
    Dim m_Label_C1_10_Plus, m_Label_C1_10_Minus As New Label
    Dim m_Label_C1_11_Plus, m_Label_C1_11_Minus As New Label
    Dim m_Label_D2_12 As New Label

    ''' <summary>
    ''' Stored by the argument-taking constructor; the parameterless constructor leaves both as
    ''' Nothing.
    ''' </summary>
    Dim m_args() As IKS.DTM.PrivateFunctions.IFunctionArgument
    Dim m_env As IKS.DTM.PrivateFunctions.IAppEnvironment

    ''' <summary>
    ''' Set only in the open-channel layout. SensorLeftOffset is the device image's left X and the
    ''' base for its two dimension lines; PictureBoxBottom is the last pixel row of TankPictureBox.
    ''' </summary>
    Dim SensorLeftOffset As Integer
    Dim PictureBoxBottom As Integer

    ''' <summary>
    ''' Builds the designer controls, then runs the same label creation and first drawing as the
    ''' argument-taking constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen
        MyInitialize()
    End Sub

    ''' <summary>
    ''' Passes the framework's arguments and environment to the base class and also keeps its own
    ''' references. InitializeComponent has to run before MyInitialize, because both helpers work on
    ''' TankPictureBox.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Funktionsargumente übergeben
        m_args = a_args
        m_env = a_env

        'Initialisierungen
        MyInitialize()
    End Sub

    ''' <summary>
    ''' CreateControls runs first because it makes the labels children of TankPictureBox.
    ''' InitTankGraphic then only sets their Location, Text and Visible.
    ''' </summary>
    Private Sub MyInitialize()
        CreateControls()
        InitTankGraphic()
    End Sub

    ' Creates the input and output controls dynamically
    Private Sub CreateControls()
        'Tank-Picture-Texts
        TankPictureBox.Controls.Add(m_Label_C1_9)
        ' Each label becomes a child of TankPictureBox with a transparent background, so the drawn
        ' picture shows around its text. The visibility set here is only a starting state;
        ' InitTankGraphic changes most of these flags on each redraw.
        m_Label_C1_9.Width = LABEL_WIDTH
        m_Label_C1_9.Height = LABEL_HEIGHT
        m_Label_C1_9.BackColor = Color.Transparent
        m_Label_C1_9.Text = C_MENU_INDEX_DISTANCE_PIECE
        m_Label_C1_9.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_8)
        m_Label_C1_8.Width = LABEL_WIDTH
        m_Label_C1_8.Height = LABEL_HEIGHT
        m_Label_C1_8.BackColor = Color.Transparent
        m_Label_C1_8.Text = C_MENU_INDEX_ANTENNA_EXTENSION
        ' Starts hidden. The tank layout shows it only for antenna types with an extension (10-16,
        ' 21-26, 30-32).
        m_Label_C1_8.Visible = False

        TankPictureBox.Controls.Add(m_Label_C1_5)
        m_Label_C1_5.Width = LABEL_WIDTH
        m_Label_C1_5.Height = LABEL_HEIGHT
        m_Label_C1_5.BackColor = Color.Transparent
        m_Label_C1_5.Text = C_MENU_INDEX_BLOCKING_DISTANCE
        m_Label_C1_5.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_10)
        m_Label_C1_10.Width = LABEL_WIDTH
        m_Label_C1_10.Height = LABEL_HEIGHT
        m_Label_C1_10.BackColor = Color.Transparent
        m_Label_C1_10.Text = C_MENU_INDEX_REFERENCE_OFFSET
        m_Label_C1_10.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_2)
        ' 88 pixels wide instead of LABEL_WIDTH, which leaves room for the longer
        ' C_MENU_INDEX_TANK_HEIGHT_FOR_VOL_FLOW text this label takes in the open-channel layout.
        m_Label_C1_2.Width = 88
        m_Label_C1_2.Height = LABEL_HEIGHT
        m_Label_C1_2.BackColor = Color.Transparent
        m_Label_C1_2.Text = C_MENU_INDEX_TANK_HEIGHT
        m_Label_C1_2.Visible = False

        TankPictureBox.Controls.Add(m_Label_C1_3)
        m_Label_C1_3.Width = LABEL_WIDTH
        m_Label_C1_3.Height = LABEL_HEIGHT
        m_Label_C1_3.BackColor = Color.Transparent
        m_Label_C1_3.Text = C_MENU_INDEX_STILLWELL_HEIGHT
        ' C1.3 and C1.4 are made visible only for the stillwell tank type.
        m_Label_C1_3.Visible = False

        TankPictureBox.Controls.Add(m_Label_C1_11)
        m_Label_C1_11.Width = LABEL_WIDTH
        m_Label_C1_11.Height = LABEL_HEIGHT
        m_Label_C1_11.BackColor = Color.Transparent
        m_Label_C1_11.Text = C_MENU_INDEX_TANK_BOTTOM_OFFSET
        m_Label_C1_11.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_4)
        m_Label_C1_4.Width = LABEL_WIDTH
        m_Label_C1_4.Height = LABEL_HEIGHT
        m_Label_C1_4.BackColor = Color.Transparent
        m_Label_C1_4.Text = C_MENU_INDEX_STILLWELL_DIAMETER
        m_Label_C1_4.Visible = False

        TankPictureBox.Controls.Add(m_Label_C1_10_Plus)
        m_Label_C1_10_Plus.Width = LABEL_WIDTH
        m_Label_C1_10_Plus.Height = LABEL_HEIGHT
        m_Label_C1_10_Plus.BackColor = Color.Transparent
        m_Label_C1_10_Plus.Text = C_TEXT_PLUS
        m_Label_C1_10_Plus.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_10_Minus)
        m_Label_C1_10_Minus.Width = LABEL_WIDTH
        m_Label_C1_10_Minus.Height = LABEL_HEIGHT
        m_Label_C1_10_Minus.BackColor = Color.Transparent
        m_Label_C1_10_Minus.Text = C_TEXT_MINUS
        m_Label_C1_10_Minus.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_11_Plus)
        m_Label_C1_11_Plus.Width = LABEL_WIDTH
        m_Label_C1_11_Plus.Height = LABEL_HEIGHT
        m_Label_C1_11_Plus.BackColor = Color.Transparent
        m_Label_C1_11_Plus.Text = C_TEXT_PLUS
        m_Label_C1_11_Plus.Visible = True

        TankPictureBox.Controls.Add(m_Label_C1_11_Minus)
        m_Label_C1_11_Minus.Width = LABEL_WIDTH
        m_Label_C1_11_Minus.Height = LABEL_HEIGHT
        m_Label_C1_11_Minus.BackColor = Color.Transparent
        m_Label_C1_11_Minus.Text = C_TEXT_MINUS
        m_Label_C1_11_Minus.Visible = True

        TankPictureBox.Controls.Add(m_Label_D2_12)
        ' Wider than LABEL_WIDTH to fit the longer D2.1.2 text. It stays hidden until
        ' DrawD212LinesAndLabel places it.
        m_Label_D2_12.Width = 48
        m_Label_D2_12.Height = LABEL_HEIGHT
        m_Label_D2_12.BackColor = Color.Transparent
        m_Label_D2_12.Text = D_MENU_INDEX_TANK_BOTTOM_ENLARGEMENT
        m_Label_D2_12.Visible = False

    End Sub

    ''' <summary>
    ''' Draws a dimension line at x from topY to bottomY, with an up arrow whose top touches topY
    ''' and a down arrow whose bottom touches bottomY. Width / 2 is floating-point division whose
    ''' result is converted to an integer coordinate for the call, so each arrow is centred on x to
    ''' within a pixel.
    ''' </summary>
    Private Sub DrawVerticalLineWithArrows(ByRef g As System.Drawing.Graphics, _
                                           ByVal x As Integer, _
                                           ByVal topY As Integer, _
                                           ByVal bottomY As Integer) 'what graphic and which coordinates
        g.DrawLine(Pens.Black, x, topY, x, bottomY)
        g.DrawImageUnscaled(My.Resources.Arrow_Up, x - My.Resources.Arrow_Up.Width / 2, topY)
        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                            x - My.Resources.Arrow_Down.Width / 2, _
                            bottomY - My.Resources.Arrow_Down.Height)
    End Sub

    Private Sub DrawD212LinesAndLabel(ByVal tankPicture As Bitmap, ByVal xRight As Integer, ByVal yTop As Integer)
        Using gr As Graphics = Graphics.FromImage(tankPicture)
            Dim bottom As Integer
            Dim xLeft As Integer

            ' Lower end of the dimension. With a Boden image 20 px high this is 20 + 450 + 5 =
            ' 475, which is 5 px below the bottom image painted at BOTTOM_BODEN_Y_POSITION.
            bottom = My.Resources.Boden.Height + BOTTOM_BODEN_Y_POSITION + 5
            xLeft = 5

            DrawVerticalLineWithArrows(gr, xRight - 5, yTop, bottom)

            ' The lower extension line reaches xRight + 50 and the upper one xRight + 80, which is
            ' 90 and 120 for xRight 40. The upper one lies on yTop, which InitTankGraphic passes
            ' as 406, the Y of the C1.11 line.
            gr.DrawLine(Pens.Black, xLeft + 20, bottom, xRight + 50, bottom)
            gr.DrawLine(Pens.Black, xLeft + 20, yTop, xRight + 80, yTop)

            ' The label sits 10 px right of xRight with its bottom edge 5 px above the lower line.
            ' For a bottom of 475 and a height of 16, that gives Y 454.
            m_Label_D2_12.Location = New Point(xRight + 10, bottom - m_Label_D2_12.Height - 5)
            m_Label_D2_12.Visible = True
        End Using
    End Sub

    ' Displays the tank picture depending on the selected options
    Private Sub InitTankGraphic()
        ' All painting goes into the bitmap already held by TankPictureBox: it is cleared, redrawn
        ' layer by layer and then assigned back to Image. Offset holds the flow arrow's Y in the
        ' open-channel layout and serves as the fill loop counter in the tank layout.
        Dim dimensionLineX As Integer
        Dim Offset, YOffset As Integer

        ' TankPictureBox.Image must already hold a Bitmap or the DirectCast fails. No new bitmap
        ' is created, so its size fixes the drawing area.
        Dim tankPicture As Bitmap = DirectCast(TankPictureBox.Image, Bitmap)

        ' Clearing first stops a redraw from stacking onto the previous picture, because images
        ' and lines are only ever added on top.
        Using g As Graphics = Graphics.FromImage(tankPicture)
            ' Delete old picture
            g.Clear(Color.Empty)
        End Using

        ' Device C_OW1400 gets a separate open-channel drawing; every other device value gets the
        ' tank drawing in the Else branch.
        If IsOpenChannelDevice() Then

            'C1
            m_Label_C1_2.Visible = True
            m_Label_C1_5.Visible = True
            m_Label_C1_9.Visible = False
            m_Label_C1_2.Text = C_MENU_INDEX_TANK_HEIGHT_FOR_VOL_FLOW
            'C2
            m_Label_C1_8.Visible = False
            m_Label_C1_10.Visible = False
            m_Label_C1_3.Visible = False
            m_Label_C1_11.Visible = False
            m_Label_C1_4.Visible = False
            'D
            m_Label_C1_10_Plus.Visible = False
            m_Label_C1_10_Minus.Visible = False
            m_Label_C1_11_Plus.Visible = False
            m_Label_C1_11_Minus.Visible = False
            m_Label_D2_12.Visible = False

            ' Positions here come from the picture-box height rather than fixed coordinates. With
            ' a height of 480 and a flow arrow 40 px high, PictureBoxBottom is 479 and Offset is
            ' 479 - 40 + 5 = 444.
            PictureBoxBottom = TankPictureBox.Height - 1
            Offset = PictureBoxBottom - My.Resources.flow_chart_left_arrow.Height + 5
            Using g As Graphics = Graphics.FromImage(tankPicture)
                ' Boden images mark the top and bottom; the second one is placed so its lower edge
                ' sits on the last pixel row.
                g.DrawImageUnscaled(My.Resources.Boden, 7, 1)
                g.DrawImageUnscaled(My.Resources.flow_chart_left_arrow, 19, Offset)
                g.DrawImageUnscaled(My.Resources.Boden, 7, PictureBoxBottom - My.Resources.Boden.Height)

                ' The device image's left X is 7 plus a quarter of the arrow width. For a width of
                ' 90 that is 29.5, which CInt rounds half-to-even to 30.
                SensorLeftOffset = CInt(7 + My.Resources.flow_chart_left_arrow.Width / 4)
                ' The reference line lies 265 px above Offset, the top of the flow arrow. With the
                ' numbers above, YOffset is 479 - 40 - 260 = 179.
                YOffset = PictureBoxBottom - My.Resources.flow_chart_left_arrow.Height - 260

                ' Horizontal reference line at YOffset; the device image is drawn with its top 28
                ' px above it.
                g.DrawLine(Pens.Black, 39, YOffset, 239, YOffset)
                g.DrawImageUnscaled(My.Resources.ow1400_device, SensorLeftOffset, YOffset - 28)

                'D2.1 (D134)
                dimensionLineX = SensorLeftOffset + 135
                DrawVerticalLineWithArrows(g, dimensionLineX, YOffset, PictureBoxBottom - My.Resources.Boden.Height)

                'C1.5 (D45)
                DrawVerticalLineWithArrows(g, SensorLeftOffset - 10, YOffset, Offset)

                ' Both labels sit 80 px below the reference line. C1.5 is shifted left by its
                ' width plus 5 so its right edge stays 5 px clear of its dimension line.
                m_Label_C1_2.Location = New Point(dimensionLineX + 1, YOffset + 80)
                m_Label_C1_5.Location = New Point(SensorLeftOffset - 10 - (m_Label_C1_5.Width) - 5, YOffset + 80)

            End Using

            ' Assigns the same, now redrawn bitmap back to Image for display.
            TankPictureBox.Image = tankPicture

        Else

            ' Tank layout: the tank type argument selects the liquid surface here, and later the
            ' fill, the accessory and the right-hand dimension layout.
            Dim tanktyp As Integer = FunctionArguments(PARAM_TANK_TYPE).IntValue

            ' Undoes the open-channel settings, which changed this text and hid C1.9, C1.10 and
            ' C1.11.
            m_Label_C1_2.Text = C_MENU_INDEX_TANK_HEIGHT
            m_Label_C1_9.Visible = True
            m_Label_C1_10.Visible = True
            m_Label_C1_11.Visible = True

            ' The liquid surface is drawn first so the tank, nozzle and sensor images paint over
            ' it. Each type uses its own image and position.
            Select Case tanktyp

                Case C_AGITATOR

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Flüssigkeit_gerührt, 75, 286)  'Rührwerk
                    End Using

                Case C_PROCESS, C_STILLWELL

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Flüssigkeit_wellig, 75, 296)
                    End Using

                Case C_STORAGE

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Fluessigkeit, 75, 296)
                    End Using

                Case C_FLAT_SURFACE

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.FlatSurface, 75, 296)
                    End Using

                Case C_MEDIUM_CLOPE

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.MediumSlope, 75, 277)
                    End Using

                Case C_STEEP_SLOPE

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.SteepSlope, 95, 239)
                    End Using

            End Select   'Select Case tanktyp


            ''Behälter-unten
            Dim tanktyp2 As Integer = FunctionArguments(PARAM_TANK_TYPE).IntValue

            ' Tank types 0-3 fill with the standard liquid image and types 4-6 with the
            ' flat-surface image.
            Select Case tanktyp2

                Case C_STORAGE, C_PROCESS, C_AGITATOR, C_STILLWELL

                    'füllung für tanktyp 0,1, 2 und 3
                    For Offset = 0 To 100 Step 10
                        Using g As Graphics = Graphics.FromImage(tankPicture)
                            g.DrawImageUnscaled(My.Resources.Fluessigkeit, 75, 406 - Offset)
                        End Using
                    Next Offset

                Case C_FLAT_SURFACE, C_MEDIUM_CLOPE, C_STEEP_SLOPE

                    'füllung für tanktyp 4, 5 und 6
                    For Offset = 0 To 100 Step 10
                        Using g As Graphics = Graphics.FromImage(tankPicture)
                            g.DrawImageUnscaled(My.Resources.FlatSurface, 75, 406 - Offset)
                        End Using
                    Next Offset

            End Select

            ''zylindrisch/konisch

            Dim Geraetetyp As Integer = FunctionArguments(PARAM_DEVICE_TYPE).IntValue
            ' The device type chooses the tank body. Each body is drawn as a mask image followed
            ' by its outline, both after the liquid so they paint over it.
            Select Case Geraetetyp
                Case C_OW7400_24, C_OW7500_80, C_OW3500_80, C_OW5400_24, C_OW1400
                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Tank_Maske, 63, 142)  'zylindrisch
                    End Using

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Tank, 75, 136 + 9)
                    End Using

                Case C_OW6400_24, C_OW6500_80
                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.TankKonisch_Maske, 62, (136 + 16))  ' konisch
                    End Using

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.TankKonisch, 75, 136 + 9)
                    End Using

            End Select

            ''stutzen
            Using g As Graphics = Graphics.FromImage(tankPicture)
                ' The nozzle and then the sensor are drawn after the tank body, so they lie on top
                ' of its outline.
                g.DrawImageUnscaled(My.Resources.Stutzen, 90, 117)
            End Using

            ''Sensor
            Using g As Graphics = Graphics.FromImage(tankPicture)
                g.DrawImageUnscaled(My.Resources.Sensor, 88, 50)
            End Using

            ''Zubehörteile
            Dim ZubehörAntenne As Integer = FunctionArguments(PARAM_ANTENNA_TYPE).IntValue
            ' Antenna accessory under the nozzle: 10-16 draw an extension with a horn, and 21-26
            ' and 30-32 draw an extension with a drop shape. Type 4 and types 80-83 draw a single
            ' part at (88, 112); any other value draws no accessory.
            Select Case ZubehörAntenne

                Case 10, 11, 12, 13, 14, 15, 16

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Extension, 101, 117)
                    End Using

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Horn, 97, (117 + 42))
                    End Using

                Case 21, 22, 23, 24, 25, 26, _
                     30, 31, 32

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Extension, 101, 117)
                    End Using

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        ' Centres the drop image on x=104 using integer division; a 30 px wide
                        ' image goes to 104 - 15 = 89.
                        g.DrawImageUnscaled(My.Resources.Tropfen_ohne_Flansch, 104 - My.Resources.Tropfen_ohne_Flansch.Width \ 2, (117 + 42))
                    End Using

                Case 4 'hygienisch

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Hygienisch, 88, (112))
                    End Using

                Case 80, 81, 82, 83

                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Rund, 88, (112))
                    End Using


            End Select    'Select Case ZubehörAntenne

            ''Zubehörteile - Agitator / Rührwerk
            Dim ZubehörAgitator As Integer = FunctionArguments(PARAM_TANK_TYPE).IntValue
            ' A second accessory keyed on tank type, not antenna type: agitator tanks get the
            ' stirrer at (120, 115) and stillwell tanks the stillwell tube at (93, 148).
            Select Case ZubehörAgitator

                Case C_AGITATOR
                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Ruehrwerk, (88 + 32), (112 + 3))
                    End Using

                Case C_STILLWELL
                    Using g As Graphics = Graphics.FromImage(tankPicture)
                        g.DrawImageUnscaled(My.Resources.Stillwerk, (88 + 5), (112 + 36))
                    End Using

            End Select

            ' Boden
            Using g As Graphics = Graphics.FromImage(tankPicture)
                ' The Boden images at the top and at BOTTOM_BODEN_Y_POSITION are the last pictures
                ' painted, so they cover anything drawn there earlier.
                g.DrawImageUnscaled(My.Resources.Boden, 7, 1)
            End Using

            ' Boden Nr.3
            Using g As Graphics = Graphics.FromImage(tankPicture)
                g.DrawImageUnscaled(My.Resources.Boden, 7, BOTTOM_BODEN_Y_POSITION)
            End Using

            ' Draw all lines to illustrate menu positions
            Using g As Graphics = Graphics.FromImage(tankPicture)

                ' Positions for the C1.5, C1.2, C1.3 and C1.11 labels are collected here and
                ' applied only after the tank-type branch has filled them in.
                Dim p_GraphicMenu_C1_5, _
                    p_GraphicMenu_C1_2, _
                    p_GraphicMenu_C1_3, _
                    p_GraphicMenu_C1_11 As Point

                ' Starting at (0, 0) means any coordinate a later branch leaves unset stays 0. For
                ' an unlisted antenna or tank type, the label then lands at the picture's top or
                ' left edge.
                p_GraphicMenu_C1_5 = New Point()
                p_GraphicMenu_C1_2 = New Point()
                p_GraphicMenu_C1_3 = New Point()
                p_GraphicMenu_C1_11 = New Point()

                'C1.9
                g.DrawLine(Pens.Black, 20, 94, 95, 94)

                ' C1.9 spans from the line at 94 to the line at 117. 105 - 8 = 97 centres the
                ' label near the 105.5 midpoint.
                Dim p_GraphicMenu_C1_9 As New Point(30, 105 - m_Label_C1_9.Height \ 2)
                m_Label_C1_9.Location = p_GraphicMenu_C1_9

                ' Y 117 is shared: it ends the C1.9 span, starts the C1.8 and C1.5 spans on the
                ' left, and is where the right-hand C1.2, C1.3 and C1.10 dimensions begin.
                g.DrawLine(Pens.Black, 20, 117, 87, 117)

                ' The antenna type decides whether the C1.8 extension dimension is drawn and where
                ' the C1.5 label sits. An unlisted type leaves C1.8 visibility as the previous
                ' redraw set it.
                Select Case FunctionArguments(PARAM_ANTENNA_TYPE).IntValue
                    Case 10, 11, 12, 13, 14, 15, 16, _
                         21, 22, 23, 24, 25, 26, _
                         30, 31, 32

                        m_Label_C1_8.Visible = True

                        ' C1.8 is centred on the 117-159 extension span (midpoint 138). C1.5 is
                        ' centred on the span below it, from 159 to the line at 220 (midpoint
                        ' 189.5).
                        Dim p_GraphicMenu_C1_8 As New Point(50, 138 - m_Label_C1_8.Height \ 2)
                        m_Label_C1_8.Location = p_GraphicMenu_C1_8   'C1.8

                        p_GraphicMenu_C1_5.Y = 189 - m_Label_C1_5.Height \ 2   'C1.5 (D45)

                        'C1.8 (D66)
                        g.DrawLine(Pens.Black, 40, 159, 100, 159)
                        ' The extension dimension stands at x=45 and runs from 117 down to 159,
                        ' the line just drawn.
                        g.DrawLine(Pens.Black, 45, 117, 45, 159)

                        'C1.8
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            45 - My.Resources.Arrow_Up.Width \ 2, _
                                            118)

                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            45 - My.Resources.Arrow_Down.Width \ 2, _
                                            159 - My.Resources.Arrow_Down.Height)

                    ' Without an extension, C1.8 is hidden and C1.5 is centred on the whole
                    ' 117-220 span (midpoint 168.5). Types 80-83 use the same placement.
                    Case 4 ' hygienisch

                        m_Label_C1_8.Visible = False
                        p_GraphicMenu_C1_5.Y = 168 - m_Label_C1_5.Height \ 2                    'C1.5 (D45) 'Blocking distance

                    Case 80, 81, 82, 83

                        m_Label_C1_8.Visible = False
                        p_GraphicMenu_C1_5.Y = 168 - m_Label_C1_5.Height \ 2                    'C1.5 (D45) 'Blocking distance

                End Select

                p_GraphicMenu_C1_5.X = 30     'C1.5 (D45)

                m_Label_C1_5.Location = p_GraphicMenu_C1_5

                '' Draw left line lowest area
                g.DrawLine(Pens.Black, 20, 220, 75, 220)

                ' One vertical line at x=25, from 94 to 220, carries two dimensions, separated by
                ' the arrow pairs below: C1.9 from 95 to 117 and C1.5 from 118 to 220.
                g.DrawLine(Pens.Black, 25, 94, 25, 220)

                'C1.9
                g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                    25 - My.Resources.Arrow_Up.Width \ 2, _
                                    95)

                g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                    25 - My.Resources.Arrow_Down.Width \ 2, _
                                    117 - My.Resources.Arrow_Down.Height)

                'C1.5
                g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                    25 - My.Resources.Arrow_Up.Width \ 2, _
                                    118)

                g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                    25 - My.Resources.Arrow_Down.Width \ 2, _
                                    220 - My.Resources.Arrow_Down.Height)

                ' The tank type decides the right-hand dimensions. A type outside 0-6 matches
                ' neither case, so no right-hand lines are drawn, and the C1.2, C1.3 and C1.11
                ' labels keep their earlier visibility but move to the (0, 0) default.
                Select Case FunctionArguments(PARAM_TANK_TYPE).IntValue

                    ' All non-stillwell types share one layout: C1.2 on x=240, C1.10 and C1.11 on
                    ' x=275, and their labels at x=285.
                    Case C_STORAGE, C_PROCESS, C_AGITATOR, C_FLAT_SURFACE, C_MEDIUM_CLOPE, C_STEEP_SLOPE

                        'C1.2
                        m_Label_C1_2.Visible = True
                        'C2
                        m_Label_C1_3.Visible = False
                        m_Label_C1_4.Visible = False

                        'D
                        m_Label_C1_10_Plus.Visible = True
                        m_Label_C1_10_Minus.Visible = True
                        m_Label_C1_11_Plus.Visible = True
                        m_Label_C1_11_Minus.Visible = True

                        ' C1.2 (D134)
                        g.DrawLine(Pens.Black, 120, 117, 272, 117)

                        Dim p_GraphicMenu_C1_10Plus, _
                            p_GraphicMenu_C1_11Plus, _
                            p_GraphicMenu_C1_11Minus As Point

                        'C1.10
                        p_GraphicMenu_C1_10Plus = New Point(285, 117 - m_Label_C1_10.Height \ 2)
                        ' The C1.10 label sits on the 117 reference line, its + label 19 px above
                        ' (98) and its - label 19 px below (136), each centred with Height \ 2.
                        m_Label_C1_10.Location = p_GraphicMenu_C1_10Plus
                        p_GraphicMenu_C1_10Plus = New Point(285, 98 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_10_Plus.Location = p_GraphicMenu_C1_10Plus
                        p_GraphicMenu_C1_10Plus = New Point(285, 136 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_10_Minus.Location = p_GraphicMenu_C1_10Plus

                        ' Dunkler Balken unten links
                        g.DrawLine(Pens.Black, 149, 406, 272, 406)  'C1.11

                        ' Vertical line between C1.2 and C1.11
                        g.DrawLine(Pens.Black, 240, 117, 240, 406)

                        ' Obere senkrechte Maßlinie
                        g.DrawLine(Pens.Black, 275.0F, 146.0F, 275.0F, 88.0F)

                        ' Untere senkrechte Maßlinie
                        g.DrawLine(Pens.Black, 275.0F, 435.0F, 275.0F, 377.0F)

                        'C1.2
                        p_GraphicMenu_C1_2.Y = 261 - m_Label_C1_2.Height \ 2
                        'C1.11
                        p_GraphicMenu_C1_11.Y = 406 - m_Label_C1_11.Height \ 2

                        ' C1.2 (D134)
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            240 - My.Resources.Arrow_Up.Width \ 2, _
                                            118)

                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            240 - My.Resources.Arrow_Down.Width \ 2, _
                                            406 - My.Resources.Arrow_Down.Height)

                        ' C1.11
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            275 - My.Resources.Arrow_Up.Width \ 2, _
                                            378)

                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            275 - My.Resources.Arrow_Down.Width \ 2, _
                                            435 - My.Resources.Arrow_Down.Height)

                        ' The C1.2 label sits at (245, 253): 5 px right of its x=240 line, and 261
                        ' - 8 centres it on the 117-406 span (midpoint 261.5).
                        p_GraphicMenu_C1_2.X = 245
                        'D
                        '-----------------------
                        p_GraphicMenu_C1_11Minus = New Point(285, 387 - m_Label_C1_10.Height \ 2)
                        ' For C1.11 the sign order flips: - sits at 387, 19 px above the 406 line,
                        ' and + at 425, 19 px below. Both use the C1.10 label height, which equals
                        ' their own.
                        m_Label_C1_11_Minus.Location = p_GraphicMenu_C1_11Minus
                        p_GraphicMenu_C1_11Plus = New Point(285, 425 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_11_Plus.Location = p_GraphicMenu_C1_11Plus

                        p_GraphicMenu_C1_11.X = 285    'C1.11

                        ' C1.10
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            275 - My.Resources.Arrow_Up.Width \ 2, _
                                            89)

                        ' Arrows at x=275 from 89 to 146 mark the C1.10 span around the 117 line
                        ' and match the upper extension line from 88 to 146. The C1.11 span uses
                        ' 378-435 around 406.
                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            275 - My.Resources.Arrow_Down.Width \ 2, _
                                            146 - My.Resources.Arrow_Down.Height)

                        ' C1.3 is hidden for these types, so only its X is set and its Y stays 0.
                        p_GraphicMenu_C1_3.X = 245


                    ' The stillwell layout shifts the right-hand dimensions 35 px further right
                    ' (275 to 310, labels 285 to 320). This makes room for an extra C1.3 dimension
                    ' at x=240 while C1.2 moves to x=275.
                    Case C_STILLWELL
                        'C1.2
                        m_Label_C1_2.Visible = True
                        'C2
                        m_Label_C1_3.Visible = True
                        m_Label_C1_4.Visible = True
                        'D
                        m_Label_C1_10_Plus.Visible = True
                        m_Label_C1_10_Minus.Visible = True
                        m_Label_C1_11_Plus.Visible = True
                        m_Label_C1_11_Minus.Visible = True

                        ' C1.2 (D134)
                        g.DrawLine(Pens.Black, 120, 117, 307, 117)

                        Dim p_GraphicMenu_C1_10Plus, _
                            p_GraphicMenu_C1_11Plus, _
                            p_GraphicMenu_C1_11Minus As Point

                        ' C1.10+
                        p_GraphicMenu_C1_10Plus = New Point(320, 117 - m_Label_C1_10.Height \ 2)
                        ' Same + / - spacing around the 117 line as the other layout, now at
                        ' x=320.
                        m_Label_C1_10.Location = p_GraphicMenu_C1_10Plus
                        p_GraphicMenu_C1_10Plus = New Point(320, 98 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_10_Plus.Location = p_GraphicMenu_C1_10Plus
                        p_GraphicMenu_C1_10Plus = New Point(320, 136 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_10_Minus.Location = p_GraphicMenu_C1_10Plus

                        ' C1.3 (D245)
                        g.DrawLine(Pens.Black, 113, 397, 240, 397)

                        ' C1.11
                        g.DrawLine(Pens.Black, 113, 406, 307, 406)

                        ' Obere senkrechte Maßlinie
                        g.DrawLine(Pens.Black, 310.0F, 146.0F, 310.0F, 88.0F)

                        ' Untere senkrechte Maßlinie
                        g.DrawLine(Pens.Black, 310.0F, 435.0F, 310.0F, 377.0F)

                        ' Vertical line between C1.2 and C1.3
                        g.DrawLine(Pens.Black, 240, 117, 240, 397)

                        ' Durchmesser Trichter
                        g.DrawLine(Pens.Black, 113, 435, 113, 447)

                        ' Funnel diameter C1.4: extension lines at x=93 and x=113, 20 px apart,
                        ' hang from 435 to 447. Leaders at Y 442 run outward to 43 and 163 so the
                        ' arrows can point inward at them.
                        g.DrawLine(Pens.Black, 93, 435, 93, 447)

                        g.DrawLine(Pens.Black, 113, 442, 163, 442)

                        g.DrawLine(Pens.Black, 93, 442, 43, 442)

                        ' The C1.3 label shares C1.2's Y of 253. Its X of 243 puts it 3 px right
                        ' of its own line at 240, and C1.2's X of 278 puts that label 3 px right
                        ' of 275.
                        p_GraphicMenu_C1_3.Y = 261 - m_Label_C1_2.Height \ 2
                        p_GraphicMenu_C1_11.Y = 397 - m_Label_C1_11.Height \ 2

                        ' Vertical line between C1.2 and C1.11
                        g.DrawLine(Pens.Black, 275, 117, 275, 406)

                        ' C1.2
                        p_GraphicMenu_C1_2.Y = 261 - m_Label_C1_2.Height \ 2
                        ' C1.11
                        p_GraphicMenu_C1_11.Y = 406 - m_Label_C1_11.Height \ 2

                        ' C1.2 (D134)
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            275 - My.Resources.Arrow_Up.Width \ 2, _
                                            118)

                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            275 - My.Resources.Arrow_Down.Width \ 2, _
                                            406 - My.Resources.Arrow_Down.Height)

                        ' C1.4
                        Dim p_GraphicMenu_C1_4 As New Point(93 - m_Label_C1_4.Width - 5, 442 - m_Label_C1_4.Height)
                        ' The C1.4 label goes at (50, 426): its right edge is 5 px left of the
                        ' line at 93 and its bottom edge lies on the 442 leader.
                        m_Label_C1_4.Location = p_GraphicMenu_C1_4

                        ' C1.3 (D245)
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            240 - My.Resources.Arrow_Up.Width \ 2, _
                                            118)

                        ' The C1.3 arrows at x=240 stop at 397, the stillwell's own lower line,
                        ' while the C1.2 arrows at x=275 run to 406.
                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            240 - My.Resources.Arrow_Down.Width \ 2, _
                                            397 - My.Resources.Arrow_Down.Height)

                        ' C1.11
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            310 - My.Resources.Arrow_Up.Width \ 2, _
                                            378)

                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            310 - My.Resources.Arrow_Down.Width \ 2, _
                                            435 - My.Resources.Arrow_Down.Height)

                        ' C2.xx
                        p_GraphicMenu_C1_11Minus = New Point(320, 387 - m_Label_C1_10.Height \ 2)
                        ' C1.11 signs at x=320, 19 px above and below the 406 line, as in the
                        ' other layout.
                        m_Label_C1_11_Minus.Location = p_GraphicMenu_C1_11Minus

                        p_GraphicMenu_C1_11Plus = New Point(320, 425 - m_Label_C1_10.Height \ 2)
                        m_Label_C1_11_Plus.Location = p_GraphicMenu_C1_11Plus

                        ' Pfeile Durchmesser Trichter (C1.4)
                        g.DrawImageUnscaled(My.Resources.Arrow_Right, _
                                            93 - My.Resources.Arrow_Right.Width, _
                                            442 - My.Resources.Arrow_Right.Height \ 2)

                        ' Arrow_Right ends at x=93 and Arrow_Left starts at x=113, so both point
                        ' at the funnel's extension lines from outside. Both are centred on 442
                        ' using Arrow_Right's height.
                        g.DrawImageUnscaled(My.Resources.Arrow_Left, _
                                            113, _
                                            442 - My.Resources.Arrow_Right.Height \ 2)

                        p_GraphicMenu_C1_2.X = 278

                        ' Pfeil nach oben
                        g.DrawImageUnscaled(My.Resources.Arrow_Up, _
                                            310 - My.Resources.Arrow_Up.Width \ 2, _
                                            89)

                        ' Pfeil nach unten
                        g.DrawImageUnscaled(My.Resources.Arrow_Down, _
                                            310 - My.Resources.Arrow_Down.Width \ 2, _
                                            146 - My.Resources.Arrow_Down.Height)

                        p_GraphicMenu_C1_11.X = 320
                        p_GraphicMenu_C1_3.X = 243

                End Select

                ' Applied once for both cases; when no tank-type case matched, these positions are
                ' still (0, 0).
                m_Label_C1_2.Location = p_GraphicMenu_C1_2
                m_Label_C1_3.Location = p_GraphicMenu_C1_3
                m_Label_C1_11.Location = p_GraphicMenu_C1_11

            End Using

            ' The bitmap is assigned to Image before the D2.1.2 dimension is drawn into that same
            ' object.
            TankPictureBox.Image = tankPicture
            If Not IsOpenChannelDevice() Then
                ' xRight 40 and yTop 406 place the D2.1.2 dimension at x=35 on the left, running
                ' from the C1.11 line to below the bottom Boden image.
                DrawD212LinesAndLabel(tankPicture, 40, 406)
            End If

        End If


    End Sub

    ' Redraws the tank picture if something has changed
    Private Sub CInstallParameters_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Rebuilds the whole picture from the current arguments. Nothing of the previous drawing
        ' survives, because InitTankGraphic clears the bitmap first.
        InitTankGraphic()
    End Sub

    ''' <summary>
    ''' True only when the device type argument equals C_OW1400. The argument is read on each call,
    ''' so the result follows its current value.
    ''' </summary>
    Private Function IsOpenChannelDevice() As Boolean
        If (FunctionArguments(PARAM_DEVICE_TYPE).IntValue = C_OW1400) Then
            Return True
        End If

        Return False
    End Function
End Class
