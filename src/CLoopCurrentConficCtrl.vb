' Provides a settings panel for a loop-current trend view. The user picks how many values to show,
' whether the legend and value marks appear, and a colour for each plotted series, and the owner
' reads these back through read-only properties. The constructor builds the designer controls,
' then applies default colours and switches the legend on. SetLanguage replaces the captions with
' translator entries looked up by key. A change to any checkbox, the numeric field or a wired
' colour picker raises ConfigDataChanged with no detail, so a listener re-reads the properties it
' needs.
Option Strict On
Option Explicit On

Imports JALDETO.GUI

Public Class CLoopCurrentConficCtrl

#Region "Localization"

    ''' <summary>
    ''' Translator keys, not display text; each is passed unchanged to GetEntry, so a key must match
    ''' an entry name in the translator exactly.
    ''' </summary>
    Private Const NAME_NO_OF_VISIBLE_VALUES As String = "Trend.NoOfVisibleValues"
    Private Const NAME_SHOW_ALL As String = "Trend.ShowAll"
    Private Const NAME_SETTINGS As String = "Trend.Settings"
    Private Const NAME_LEGEND As String = "Trend.Legend"
    Private Const NAME_VALUE_MARKS As String = "Trend.ValueMarks"
    Private Const NAME_CURRENT_OUT_1 As String = "Trend.LoopCurrent"
    Private Const NAME_MAX_PEAK_AMPLITUDE As String = "Trend.MaxPeakAmplitude"
    Private Const NAME_CONVERTER_TEMPERATURE As String = "Trends.ConverterTemperature"
    Private Const NAME_SENSOR_TEMPERATURE As String = "Trends.SensorTemperature"
    Private Const NAME_RECORDING_TIME_INTERVAL As String = "Trend.RecordingTimeInterval"
    Private Const NAME_LAST_EVALUATED_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.LastEvaluPeak"
    Private Const NAME_MAX_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.MaximumPeakIndex"
    Private Const NAME_PLAUSIBILITY_WINDOW As String = "Trend.Spectrum.Tooltip.PlausibilWindow"
    Private Const NAME_SEARCH_RANGE As String = "Trend.Spectrum.SearchRange"

    ''' <summary>
    ''' Can be called again at any time to switch language, since each caption is simply overwritten
    ''' with the current translator's entry.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
       
        Me.gbx_AmountOfVisibleValues.Text = a_Translator.GetEntry(NAME_NO_OF_VISIBLE_VALUES)
        Me.cbx_ShowAll.Text = a_Translator.GetEntry(NAME_SHOW_ALL)
        Me.gbx_Settings.Text = a_Translator.GetEntry(NAME_SETTINGS)
        Me.cbx_Legend.Text = a_Translator.GetEntry(NAME_LEGEND)
        Me.cbx_ValueMarks.Text = a_Translator.GetEntry(NAME_VALUE_MARKS)
        Me.LabelCurrentOut1.Text = a_Translator.GetEntry(NAME_CURRENT_OUT_1)
        Me.LabelMaxPeakAmplitude.Text = a_Translator.GetEntry(NAME_MAX_PEAK_AMPLITUDE)
        Me.LabelConverterTemperature.Text = a_Translator.GetEntry(NAME_CONVERTER_TEMPERATURE)
        Me.LabelSensorTemperature.Text = a_Translator.GetEntry(NAME_SENSOR_TEMPERATURE)
        Me.LabelRecordingTimeInterval.Text = a_Translator.GetEntry(NAME_RECORDING_TIME_INTERVAL)
        Me.LabelLastEvaluatedPeakIndex.Text = a_Translator.GetEntry(NAME_LAST_EVALUATED_PEAK_INDEX)
        Me.LabelMaxPeakIndex.Text = a_Translator.GetEntry(NAME_MAX_PEAK_INDEX)
        Me.LabelPlausibilityWindow.Text = a_Translator.GetEntry(NAME_PLAUSIBILITY_WINDOW)

    End Sub

#End Region

#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MyInitialize()
    End Sub

    ''' <summary>
    ''' Must run after InitializeComponent, because the pickers and checkbox it touches are created
    ''' there. Pickers not set here keep whatever the designer gave them.
    ''' </summary>
    Private Sub MyInitialize()
        Me.CColorPickerConverterTemperature.SelectedColor = Color.Orange
        Me.CColorPickerSensorTemperature.SelectedColor = Color.Red
        Me.CColorPickerLastEvaluatedPeakIndex.SelectedColor = Color.Green
        Me.CColorPickerMaxPeakIndex.SelectedColor = Color.Orange
        Me.CColorPickerPlausibilityRange.SelectedColor = Color.Red
        Me.CColorPickerSearchRange.SelectedColor = Color.Blue
        ' Checking the legend fires CheckedChanged and so ConfigDataChanged, but no outside
        ' handler can be attached yet because the constructor has not returned.
        Me.cbx_Legend.Checked = True
    End Sub

#End Region


    ' #### Properties ####
    Public ReadOnly Property NoOfVisibleValues() As Integer
        Get
            ' Show All takes priority over the numeric field. The -1 result tells the caller to
            ' show every value, so callers must test for it before using the value as a count.
            If Me.cbx_ShowAll.Checked = True Then
                ' Show All
                Return -1
            Else
                ' The up-down value is a Decimal; Convert.ToInt32 rounds it to the nearest integer
                ' with ties going to even, so 2.5 becomes 2 and 3.5 becomes 4.
                Return Convert.ToInt32(Me.nud_NoOfVisibleValues.Value)
            End If
        End Get
    End Property

    Public ReadOnly Property LegendVisible() As Boolean
        Get
            Return Me.cbx_Legend.Checked
        End Get
    End Property

    Public ReadOnly Property ValueMarksVisible() As Boolean
        Get
            Return Me.cbx_ValueMarks.Checked
        End Get
    End Property

    ''' <summary>
    ''' Each colour property returns the picker's current selection directly, so the result reflects
    ''' the latest user choice without any caching.
    ''' </summary>
    Public ReadOnly Property CurrentOut1Color() As Color
        Get
            Return CColorPickerCurrentOut1.SelectedColor
        End Get
    End Property

    Public ReadOnly Property MaxPeakAmplitudeColor() As Color
        Get
            Return CColorPickerMaxPeakAmplitude.SelectedColor
        End Get
    End Property

    Public ReadOnly Property ConverterTemperatureColor() As Color
        Get
            Return CColorPickerConverterTemperature.SelectedColor
        End Get
    End Property

    Public ReadOnly Property SensorTemperatureColor() As Color
        Get
            Return CColorPickerSensorTemperature.SelectedColor
        End Get
    End Property

    Public ReadOnly Property RecordingTimeIntervalColor() As Color
        Get
            Return CColorPickerRecordingTimeInterval.SelectedColor
        End Get
    End Property


    Public ReadOnly Property MaxPeakIndexColor() As Color
        Get
            Return CColorPickerMaxPeakIndex.SelectedColor
        End Get
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this property carries no Color suffix, but it returns the
    ''' plausibility-range picker's colour in the same way.
    ''' </summary>
    Public ReadOnly Property PlausibilityRange() As Color
        Get
            Return CColorPickerPlausibilityRange.SelectedColor
        End Get
    End Property

    ' #### Events ####
    Event ConfigDataChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' One handler serves all three checkboxes, so a listener cannot tell from the event which
    ''' option changed.
    ''' </summary>
    Private Sub cbx_Legend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
             cbx_Legend.CheckedChanged, cbx_ValueMarks.CheckedChanged, cbx_ShowAll.CheckedChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Fires on every step of the up-down control, so a listener may be called many times during
    ''' one edit.
    ''' </summary>
    Private Sub nud_NoOfVisibleValues_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            nud_NoOfVisibleValues.ValueChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPickerCurrentOut1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerCurrentOut1.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPicker2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerMaxPeakAmplitude.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPicker3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerConverterTemperature.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPicker4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerSensorTemperature.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPicker5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerRecordingTimeInterval.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    Private Sub CColorPicker6_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            CColorPickerLastEvaluatedPeakIndex.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Listens to the picker's SelectedColorChanged event rather than SelectedIndexChanged, despite
    ''' the method name.
    ''' </summary>
    Private Sub CColorPicker7_SelectedIndexChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles _
      CColorPickerMaxPeakIndex.SelectedColorChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Like the previous handler, this one subscribes to SelectedColorChanged, and it passes Me as
    ''' the sender rather than the picker.
    ''' </summary>
    Private Sub ColorPicker8_SelectedIndexChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles _
            CColorPickerPlausibilityRange.SelectedColorChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs)
    End Sub

End Class
