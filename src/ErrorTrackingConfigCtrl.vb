' Settings panel for the error trend: a Show All checkbox and a numeric field decide how many
' values the chart shows. A change to either control raises ConfigDataChanged, and the owner then
' reads NoOfVisibleValues. SetLanguage fills the two captions from the translator.
Imports JALDETO.GUI



Public Class ErrorTrackingConfigCtrl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        gbx_AmountOfVisibleValues.Text = a_Translator.GetEntry(NAME_NO_OF_VISIBLE_VALUES)
        cbx_ShowAll.Text = a_Translator.GetEntry(NAME_SHOW_ALL)
    End Sub

    ''' <summary>
    ''' Returns -1 as the show-all marker when the checkbox is ticked, ignoring the numeric field;
    ''' otherwise it returns the field's Decimal value converted to Int32, so 50.0 gives 50.
    ''' </summary>
    Public ReadOnly Property NoOfVisibleValues() As Integer

        Get
            If cbx_ShowAll.Checked Then
                Return -1
            Else
                Return Convert.ToInt32(nud_NoOfVisibleValues.Value)
            End If
        End Get

    End Property

#Region "Events"
    ''' <summary>
    ''' Raised by both the checkbox and the numeric field; it carries no data, so handlers read
    ''' NoOfVisibleValues.
    ''' </summary>
    Public Event ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

    ''' <summary>
    ''' Fires on every change of the checkbox, both ticking and unticking Show All.
    ''' </summary>
    Private Sub cbx_Legend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_ShowAll.CheckedChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub nud_NoOfVisibleValues_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nud_NoOfVisibleValues.ValueChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

#Region "Private Constants (langauge)"


    ''' <summary>
    ''' Translation keys; SetLanguage reads the first two.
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

    'Spectrum
    Private Const NAME_LAST_EVALUATED_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.LastEvaluPeak"
    Private Const NAME_MAX_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.MaximumPeakIndex"
    Private Const NAME_PLAUSIBILITY_WINDOW As String = "Trend.Spectrum.Tooltip.PlausibilWindow"
    Private Const NAME_SEARCH_RANGE As String = "Trend.Spectrum.SearchRange"

#End Region


End Class
