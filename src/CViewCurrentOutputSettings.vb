' A form view that fills a current-output chart from function arguments read at fixed indexes. It
' also adds two parameter controls for the range limits and keeps the chart panel centred
' horizontally. The chart is rebuilt at construction, on every language change and after each
' UpdateDataToExternalControlFinished event. SetLanguage itself calls SetCurrentOutputSettings, so
' callers that pair the two refresh the chart twice.
Imports JALDETO.GUI
Imports IXRIRIO.TurboDataSet

Public Class CViewCurrentOutputSettings

    Private Enum TableItem
        Unit
        FromBase
        ToBase
    End Enum

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        ' InitializeComponent must run before MyInitialize, because MyInitialize uses the designer
        ' controls lbl_Headline, pnl_CurrentOutput and CCurrentOutputSettings1.
        Me.InitializeComponent()
        Call Me.MyInitialize()
    End Sub

#Region "constants"
    ''' <summary>
    ''' Each constant is a position in the argument array passed to the constructor and read back
    ''' through FunctionArguments, so the array must be at least long enough to reach the highest
    ''' index used.
    ''' </summary>
    Private Const PARAM_FUNCTION_CURRENT_OUTPUT As Integer = 0
    Private Const PARAM_RANGE_MIN As Integer = 1
    Private Const PARAM_RANGE_MAX As Integer = 2
    Private Const PARAM_SCALE_MIN As Integer = 3
    Private Const PARAM_SCALE_MAX As Integer = 4

    Private Const PARAM_RANGE_CURRENT_OUTPUT As Integer = 5
    Private Const PARAM_SCALE_MIN_DISTANCE As Integer = 6
    Private Const PARAM_SCALE_MAX_DISTANCE As Integer = 7
    Private Const PARAM_SCALE_MIN_LEVEL As Integer = 8
    Private Const PARAM_SCALE_MAX_LEVEL As Integer = 19

    Private Const PARAM_TEXT_HEADLINE As Integer = 10


    Private Const PARAM_ERROR_FUNCTION As Integer = 11
    Private Const PARAM_LOW_ERROR_CURRENT As Integer = 12
    Private Const PARAM_HIGH_ERROR_CURRENT As Integer = 13

    Private Const DISTANCE As Integer = 0
    Private Const LEVEL As Integer = 1

#End Region

#Region "Fields"

    Private m_UnitTable As CTurboDataTable


    Private m_DeviceVariableSelection As IKS.DTM.GUI.ParameterControl.ParameterControl

    Private m_RangeCurrentOutput As IKS.DTM.GUI.ParameterControl.ParameterControl   ' User configurable
    Private m_ErrorDelay As IKS.DTM.GUI.ParameterControl.ParameterControl

    Private m_RangeMinDistance As IKS.DTM.GUI.ParameterControl.ParameterControl          'User not configurable
    Private m_RangeMaxDistance As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeMinLevel As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeMaxLevel As IKS.DTM.GUI.ParameterControl.ParameterControl

#End Region

#Region "Private Methods"

    Private Sub MyInitialize()

        Me.lbl_Headline.Text = MyBase.FunctionArguments(PARAM_TEXT_HEADLINE).Value
        Me.lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

        MyBase.Translator.AddDictionaryFile("DTMFunctions")
        ' The override of SetLanguage also runs SetCurrentOutputSettings, so the chart is filled
        ' here and then filled again three lines below.
        SetLanguage(MyBase.AppEnvironment.Language)


        CreateControls()
        CenterChartControl()
        SetCurrentOutputSettings()


        Me.BackColor = CStyleGuideColors.COLOR_BACKGROUND

    End Sub

    ''' <summary>
    ''' Only the two level controls are created here. Each is bound by ParameterId to the range-min
    ''' or range-max argument and placed side by side at y 350 inside the chart panel, so they move
    ''' with the panel when it is centred.
    ''' </summary>
    Private Sub CreateControls()

        Me.m_RangeMinLevel = New IKS.DTM.GUI.ParameterControl.ParameterControl
        Me.m_RangeMinLevel.ParameterId = Me.FunctionArguments(PARAM_RANGE_MIN).ID
        Me.m_RangeMinLevel.Location = New System.Drawing.Point(15, 350)
        Me.m_RangeMinLevel.Size = New System.Drawing.Size(260, 30)
        Me.m_RangeMinLevel.LabelWidth = 120
        Me.pnl_CurrentOutput.Controls.Add(Me.m_RangeMinLevel)

        Me.m_RangeMaxLevel = New IKS.DTM.GUI.ParameterControl.ParameterControl
        Me.m_RangeMaxLevel.ParameterId = Me.FunctionArguments(PARAM_RANGE_MAX).ID
        Me.m_RangeMaxLevel.Location = New System.Drawing.Point(305, 350)
        Me.m_RangeMaxLevel.Size = New System.Drawing.Size(260, 30)
        Me.m_RangeMaxLevel.LabelWidth = 120
        Me.pnl_CurrentOutput.Controls.Add(Me.m_RangeMaxLevel)

    End Sub
    Private Sub SetCurrentOutputSettings()

        ' Range takes the range arguments and scale takes the scale arguments.
        Me.CCurrentOutputSettings1.RangeMin = MyBase.FunctionArguments(PARAM_RANGE_MIN).DoubleValue
        Me.CCurrentOutputSettings1.RangeMax = MyBase.FunctionArguments(PARAM_RANGE_MAX).DoubleValue
        Me.CCurrentOutputSettings1.ScaleMin = MyBase.FunctionArguments(PARAM_SCALE_MIN).DoubleValue
        Me.CCurrentOutputSettings1.ScaleMax = MyBase.FunctionArguments(PARAM_SCALE_MAX).DoubleValue


        ' The error function value selects the marker: 1 shows the low error current and 0 shows
        ' the high one. The values 239 and 251 hide the marker, and any other value leaves the
        ' earlier ErrorCurrent and visibility untouched.
        Dim index As Integer = MyBase.FunctionArguments(PARAM_ERROR_FUNCTION).IntValue
        Select Case index
            Case 1  'Low Current
                Me.CCurrentOutputSettings1.ErrorCurrent = MyBase.FunctionArguments(PARAM_LOW_ERROR_CURRENT).DoubleValue
                Me.CCurrentOutputSettings1.ErrorCurrentVisible = True

            Case 0  'High Current
                Me.CCurrentOutputSettings1.ErrorCurrent = MyBase.FunctionArguments(PARAM_HIGH_ERROR_CURRENT).DoubleValue
                Me.CCurrentOutputSettings1.ErrorCurrentVisible = True

            Case 240 - 1, 252 - 1
                Me.CCurrentOutputSettings1.ErrorCurrentVisible = False

        End Select


        index = MyBase.FunctionArguments(PARAM_RANGE_CURRENT_OUTPUT).IntValue

        ' Modes 0 and 1 give a 4 to 20 mA span, and modes 2 and 3 swap it to 20 to 4. Any other
        ' value keeps whatever span was set before.
        Select Case index

            Case 0  'Current high ramp up
                Me.CCurrentOutputSettings1.CurrentMin = 4
                Me.CCurrentOutputSettings1.CurrentMax = 20

            Case 1  'Current high ramp down
                Me.CCurrentOutputSettings1.CurrentMin = 4
                Me.CCurrentOutputSettings1.CurrentMax = 20

            Case 2  'Current low ramp up
                Me.CCurrentOutputSettings1.CurrentMin = 20
                Me.CCurrentOutputSettings1.CurrentMax = 4


            Case 3  'Current low ramp down
                Me.CCurrentOutputSettings1.CurrentMin = 20
                Me.CCurrentOutputSettings1.CurrentMax = 4

        End Select

        ' The X axis label takes the unit of the scale-min argument in brackets, so a unit of m
        ' gives "[m]".
        Me.CCurrentOutputSettings1.TextXAxis = "[" & MyBase.FunctionArguments(PARAM_SCALE_MIN).Unit & "]"
        Me.CCurrentOutputSettings1.TextXAxisAlignment = StringAlignment.Far
        Me.CCurrentOutputSettings1.TextYAxis = "[mA]"
        Me.CCurrentOutputSettings1.TextYAxisAlignment = StringAlignment.Far
        Me.CCurrentOutputSettings1.TextYAxisHorizontal = True

    End Sub
    Private Sub CenterChartControl()

        ' Only X changes. For example, a width of 800 and a panel of 600 give x = 100. CInt rounds
        ' halves to even, so 801 and 600 give 100.5, which becomes 100.
        Dim x As Integer = CInt(Me.Width / 2 - Me.pnl_CurrentOutput.Width / 2)

        Me.pnl_CurrentOutput.Location = New System.Drawing.Point(x, Me.pnl_CurrentOutput.Location.Y)

    End Sub
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        ' The base call runs first, then the chart settings are reread from the arguments.
        MyBase.SetLanguage(a_strLanguage)
        SetCurrentOutputSettings()
    End Sub
#End Region

#Region "Event Handlers"

    Private Sub CViewCurrentOutputSettings_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        CenterChartControl()
    End Sub
#End Region


    Private Sub CViewCurrentOutputSettings_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' After the base class pushes data out, the chart, the language texts and the headline are
        ' reloaded from the current argument values.
        SetCurrentOutputSettings()
        SetLanguage(MyBase.AppEnvironment.Language)
        Me.lbl_Headline.Text = MyBase.FunctionArguments(PARAM_TEXT_HEADLINE).Value
    End Sub
End Class
