' Draws a tank diagram into the wizard's picture box and places three small text labels over it to
' tag the drawn dimensions. What is drawn depends on two integer entries of FunctionArguments:
' entry 1 sets the tank type and entry 2 sets the device type. The argument constructor stores its
' inputs and then calls MyInitialize, which adds the labels to the picture box before the first
' drawing pass. InitTankGraphic then sets the position and visibility of each label. The drawing
' is repeated whenever UpdateDataToExternalControlFinished is raised, and each pass clears and
' redraws the bitmap the picture box already holds.
Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

<System.CLSCompliant(False)> _
Public Class CQuickSetup
    Inherits CJaldetoAuxPrivateGUICommWizardQuickSetup
    ''' <summary>
    ''' Set only by the argument constructor, so both stay Nothing when the parameterless
    ''' constructor is used.
    ''' </summary>
    Private m_args() As IFunctionArgument
    Private m_env As IAppEnvironment
    ''' <summary>
    ''' Indexes into FunctionArguments. The tank type picks the liquid surface, the fill and the
    ''' fittings, and the device type picks the tank body outline.
    ''' </summary>
    Const PARAM_TANK_TYPE As Integer = 1
    Const PARAM_DEVICE_TYPE As Integer = 2
    ''' <summary>
    ''' Tank type codes 0 to 3 use the Fluessigkeit fill image and codes 4 to 6 use the FlatSurface
    ''' fill image.
    ''' </summary>
    Const C_STORAGE As Integer = 0
    Const C_PROCESS As Integer = 1
    Const C_AGITATOR As Integer = 2
    Const C_STILLWELL As Integer = 3
    Const C_FLAT_SURFACE As Integer = 4
    Const C_MEDIUM_CLOPE As Integer = 5
    Const C_STEEP_SLOPE As Integer = 6
    ''' <summary>
    ''' Device type codes 2 and 3 draw the conical tank body, and codes 0, 1, 4, 5 and 6 draw the
    ''' straight one.
    ''' </summary>
    Const C_OW7400_24 As Integer = 0
    Const C_OW7500_80 As Integer = 1
    Const C_OW6400_24 As Integer = 2
    Const C_OW6500_80 As Integer = 3
    Const C_OW3500_80 As Integer = 4
    Const C_OW5400_24 As Integer = 5
    Const C_OW1400 As Integer = 6
    ''' <summary>
    ''' Only C1.2, C1.3 and C1.4 appear as label text in this class.
    ''' </summary>
    Const C_MENU_INDEX_TANK_HEIGHT As String = "C1.2"
    Const C_MENU_INDEX_STILLWELL_HEIGHT As String = "C1.3"
    Const C_MENU_INDEX_BLOCKING_DISTANCE As String = "C1.5"
    Const C_MENU_INDEX_ANTENNA_EXTENSION As String = "C1.8"
    Const C_MENU_INDEX_DISTANCE_PIECE As String = "C1.9"
    Const C_MENU_INDEX_REFERENCE_OFFSET As String = "C1.10"
    Const C_MENU_INDEX_TANK_BOTTOM_OFFSET As String = "C1.11"
    Const C_MENU_INDEX_STILLWELL_DIAMETER As String = "C1.4"

    ''' <summary>
    ''' Label size in pixels. It is also used for centring, for example 261 - 16 \ 2 = 253 as a
    ''' label's top edge.
    ''' </summary>
    Const LABEL_WIDTH As Integer = 38
    Const LABEL_HEIGHT As Integer = 16
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' MyInitialize runs last because it works on TankPictureBox and FunctionArguments. The
    ''' parameterless constructor never calls it, so no labels are added and nothing is drawn.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        m_args = a_args
        m_env = a_env

        MyInitialize()


    End Sub
    ''' <summary>
    ''' These labels are created once and added to the picture box once, then moved and shown or
    ''' hidden on every redraw.
    ''' </summary>
    Private m_Label_C1_2 As New Label
    Private m_Label_C1_3 As New Label
    Private m_Label_C1_4 As New Label
    ''' <summary>
    ''' The labels must be in the picture box before InitTankGraphic sets their Location and
    ''' Visible.
    ''' </summary>
    Private Sub MyInitialize()

        CreateControls()
        InitTankGraphic()

    End Sub

    ''' <summary>
    ''' Each label starts hidden with a transparent background, so only the labels that
    ''' InitTankGraphic turns on appear over the drawing.
    ''' </summary>
    Private Sub CreateControls()
        TankPictureBox.Controls.Add(m_Label_C1_2)
        m_Label_C1_2.Width = LABEL_WIDTH
        m_Label_C1_2.Height = LABEL_HEIGHT
        m_Label_C1_2.BackColor = Color.Transparent
        m_Label_C1_2.Text = C_MENU_INDEX_TANK_HEIGHT
        m_Label_C1_2.Visible = False

        TankPictureBox.Controls.Add(m_Label_C1_3)
        m_Label_C1_3.Width = LABEL_WIDTH
        m_Label_C1_3.Height = LABEL_HEIGHT
        m_Label_C1_3.BackColor = Color.Transparent
        m_Label_C1_3.Text = C_MENU_INDEX_STILLWELL_HEIGHT
        m_Label_C1_3.Visible = False


        TankPictureBox.Controls.Add(m_Label_C1_4)
        m_Label_C1_4.Width = LABEL_WIDTH
        m_Label_C1_4.Height = LABEL_HEIGHT
        m_Label_C1_4.BackColor = Color.Transparent
        m_Label_C1_4.Text = C_MENU_INDEX_STILLWELL_DIAMETER
        m_Label_C1_4.Visible = False


    End Sub

    ''' <summary>
    ''' Layers are drawn back to front onto the existing bitmap, so each later image covers the
    ''' earlier ones. TankPictureBox.Image must already hold a Bitmap.
    ''' </summary>
    Private Sub InitTankGraphic()
        Dim bmp As Bitmap = CType(TankPictureBox.Image, Bitmap)
        Dim g As Graphics

        Dim i As Integer

        ' Bild löschen
        g = Graphics.FromImage(bmp)
        ' Clearing to Color.Empty (all ARGB components zero) removes the previous pass, so
        ' switching the tank type leaves no old layers behind.
        g.Clear(Color.Empty)
        g.Dispose()

        ' Draws the liquid surface image. The agitator surface sits at y 286 and the others at y
        ' 296. A tank type outside 0 to 6 draws no surface.
        Select Case Me.FunctionArguments(PARAM_TANK_TYPE).IntValue
            Case C_AGITATOR
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Flüssigkeit_gerührt, 75, 295 - 9)
                g.Dispose()


            Case C_PROCESS, C_STILLWELL
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Flüssigkeit_wellig, 75, 295 + 1)
                g.Dispose()

            Case C_STORAGE
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Fluessigkeit, 75, 295 + 1)
                g.Dispose()

            Case C_FLAT_SURFACE
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.FlatSurface, 75, 295 + 1)
                g.Dispose()

            Case C_MEDIUM_CLOPE
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.MediumSlope, 75, 277)
                g.Dispose()

            Case C_STEEP_SLOPE
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.SteepSlope, 95, 239)
                g.Dispose()
        End Select


        Select Case Me.FunctionArguments(PARAM_TANK_TYPE).IntValue

            Case C_STORAGE, C_PROCESS, C_AGITATOR, C_STILLWELL
                ' Draws the fill 11 times at y 406, 396 and so on up to 306, stacking the image up
                ' from the bottom toward the surface.
                For i = 0 To 100 Step 10
                    g = Graphics.FromImage(bmp)
                    g.DrawImageUnscaled(My.Resources.Fluessigkeit, 75, 406 - i)
                    g.Dispose()
                Next

            Case C_FLAT_SURFACE, C_MEDIUM_CLOPE, C_STEEP_SLOPE
                For i = 0 To 100 Step 10
                    g = Graphics.FromImage(bmp)
                    g.DrawImageUnscaled(My.Resources.FlatSurface, 75, 406 - i)
                    g.Dispose()
                Next

        End Select

        ' The body and its mask are drawn after the liquid so the outline covers the edges of the
        ' fill. An unlisted device value draws no body.
        Select Case Me.FunctionArguments(PARAM_DEVICE_TYPE).IntValue

            Case C_OW7400_24, C_OW7500_80, C_OW3500_80, C_OW5400_24, C_OW1400
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Tank_Maske, 63, 142)
                g.Dispose()
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Tank, 75, 145)
                g.Dispose()

            Case C_OW6400_24, C_OW6500_80
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.TankKonisch_Maske, 62, 152)
                g.Dispose()
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.TankKonisch, 75, 145)
                g.Dispose()

        End Select


        ' The nozzle and then the sensor are drawn for every tank type, on top of the body.
        g = Graphics.FromImage(bmp)
        g.DrawImageUnscaled(My.Resources.Stutzen, 90, 117)
        g.Dispose()

        g = Graphics.FromImage(bmp)
        g.DrawImageUnscaled(My.Resources.Sensor, 88, 50)
        g.Dispose()

        ' Only the agitator and stillwell types add an internal fitting.
        Select Case Me.FunctionArguments(PARAM_TANK_TYPE).IntValue

            Case C_AGITATOR
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Ruehrwerk, 120, 115)
                g.Dispose()

            Case C_STILLWELL
                g = Graphics.FromImage(bmp)
                g.DrawImageUnscaled(My.Resources.Stillwerk, 93, 148)
                g.Dispose()

        End Select

        ' The Boden image is drawn at the top (y 1) and the bottom (y 455) whatever the type.
        g = Graphics.FromImage(bmp)
        g.DrawImageUnscaled(My.Resources.Boden, 7, 1)
        g.Dispose()
        g = Graphics.FromImage(bmp)
        g.DrawImageUnscaled(My.Resources.Boden, 7, 454 + 1)
        g.Dispose()

        'Die Bemaßungslinien
        g = Graphics.FromImage(bmp)

        ' Both points start at (0,0). Only the Y of the label used by the chosen case is set, and
        ' both X values are set after the Select.
        Dim positionLabel1 As Point = New Point
        Dim positionLabel2 As Point = New Point
        ' The top reference line at y 117 is shared by every type. The vertical dimension runs at
        ' x 240.
        g.DrawLine(Pens.Black, 120, 117, 245, 117)
        Select Case Me.FunctionArguments(PARAM_TANK_TYPE).IntValue
            ' The height runs from 117 down to the fill bottom at 406. Label C1.2 is centred on y
            ' 261, about midway ((117 + 406) / 2 = 261.5), giving a top edge of 253.
            Case C_STORAGE, C_PROCESS, C_AGITATOR, C_FLAT_SURFACE, C_MEDIUM_CLOPE, C_STEEP_SLOPE
                g.DrawLine(Pens.Black, 149, 406, 245, 406)
                g.DrawLine(Pens.Black, 240, 117, 240, 406)

                positionLabel1.Y = 261 - m_Label_C1_2.Height \ 2
                m_Label_C1_2.Visible = True
                m_Label_C1_3.Visible = False
                m_Label_C1_4.Visible = False

                g.DrawImageUnscaled(My.Resources.Arrow_Up, 240 - My.Resources.Arrow_Up.Width \ 2, 118)
                g.DrawImageUnscaled(My.Resources.Arrow_Down, 240 - My.Resources.Arrow_Down.Width \ 2, 406 - My.Resources.Arrow_Down.Height)
            Case C_STILLWELL
                ' The stillwell height ends at 397. A diameter mark spans x 93 to 113 at y 442,
                ' with ticks from 435 to 447 and arrows drawn outside pointing inward.
                g.DrawLine(Pens.Black, 113, 397, 245, 397)
                g.DrawLine(Pens.Black, 240, 117, 240, 397)
                g.DrawLine(Pens.Black, 113, 435, 113, 447)
                g.DrawLine(Pens.Black, 93, 435, 93, 447)
                g.DrawLine(Pens.Black, 113, 442, 163, 442)
                g.DrawLine(Pens.Black, 93, 442, 43, 442)

                m_Label_C1_2.Visible = False


                ' 257 is the midpoint of 117 and 397, giving a top edge of 249.
                positionLabel2.Y = 257 - m_Label_C1_2.Height \ 2
                m_Label_C1_3.Visible = True


                ' Puts C1.4 left of the left tick: x = 93 - 38 - 5 = 50 and y = 442 - 16 = 426, so
                ' its bottom lies on the diameter line.
                Dim PositionLabel4 As Point = New Point(93 - m_Label_C1_4.Width - 5, 442 - m_Label_C1_4.Height)
                m_Label_C1_4.Location = PositionLabel4
                m_Label_C1_4.Visible = True

                g.DrawImageUnscaled(My.Resources.Arrow_Up, 240 - My.Resources.Arrow_Up.Width \ 2, 118)
                g.DrawImageUnscaled(My.Resources.Arrow_Down, 240 - My.Resources.Arrow_Down.Width \ 2, 397 - My.Resources.Arrow_Down.Height)
                g.DrawImageUnscaled(My.Resources.Arrow_Right, 93 - My.Resources.Arrow_Right.Width, 442 - My.Resources.Arrow_Right.Height \ 2)
                g.DrawImageUnscaled(My.Resources.Arrow_Left, 113, 442 - My.Resources.Arrow_Right.Height \ 2)
        End Select
        ' An X of 245 places both labels just right of the vertical dimension line at 240.
        positionLabel1.X = 245
        m_Label_C1_2.Location = positionLabel1
        positionLabel2.X = 245
        m_Label_C1_3.Location = positionLabel2
        g.Dispose()

        ' Assigning the drawn bitmap back to Image lets the picture box show the new drawing.
        TankPictureBox.Image = bmp


    End Sub


    ''' <summary>
    ''' Redraws after the update so that changed tank or device values appear. The existing labels
    ''' are reused, not created again.
    ''' </summary>
    Private Sub CInstallParameters_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        InitTankGraphic()
    End Sub


End Class
