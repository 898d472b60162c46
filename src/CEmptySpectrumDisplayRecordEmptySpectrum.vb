' Adds translated texts and a chart visibility switch to the inherited two-wire empty-spectrum
' display. SetLanguage looks up each text key through the translator and passes the results to the
' base class tooltip properties, and each of those properties redraws the stored spectrum.
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B800

Partial Public Class CEmptySpectrumDisplayRecordEmptySpectrum
    Inherits CEmptySpectrumDisplayTwoWirePlatformRecordEmptySpectrum

    'Mapping of tooltip text
    Private m_ControlName As String = NAME_SPECTRUM
    ''' <summary>
    ''' These keys are looked up through the translator; until SetLanguage runs, the base class
    ''' keeps its own default tooltip labels.
    ''' </summary>
    Private Const NAME_TOOLTIP_DISTANCE As String = "Trend.Spectrum.Tooltip.Distance"
    Private Const NAME_TOOLTIP_AMPLITUDE As String = "Trend.Spectrum.Tooltip.Amplitude"
    Private Const NAME_TOOLTIP_IDX As String = "Trend.Spectrum.Tooltip.Index"
    ' Status msg
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
    Private Const NAME_SPECTRUM As String = "Trend.Spectrum.EmptySpectrum"

    Private Const ADDITIONAL_DISTANCE_VALUE As Double = 0.3

    Private m_PreviousUnitCode As Integer = -1

    ''' <summary>
    ''' Constructor method
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' This method will set the language
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' Each of the three tooltip assignments below triggers its own redraw of the stored
        ' spectrum, or a cleared chart when no spectrum is stored.
        m_ControlName = a_Translator.GetEntry(NAME_SPECTRUM)
        TooltipIndex = a_Translator.GetEntry(NAME_TOOLTIP_IDX)
        TooltipAmplitude = a_Translator.GetEntry(NAME_TOOLTIP_AMPLITUDE)
        TooltipDistance = a_Translator.GetEntry(NAME_TOOLTIP_DISTANCE)
    End Sub

    ''' <summary>
    ''' Hides or shows only the chart; the stored spectrum data and the labels stay unchanged.
    ''' </summary>
    Public Sub SetVisible(ByVal a_Valid As Boolean)
        Me.Chart1.Visible = a_Valid
    End Sub
End Class
