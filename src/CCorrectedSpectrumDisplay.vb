' A trend control that draws the corrected spectrum of one stored record and otherwise shows a red
' not-available label in place of the chart. The host hands it a data manager through
' SetStorageManager, and every update reads from that manager, so it must come first. Recording
' and navigation updates all go through SetSpectrumData, which picks the record at the current
' index, while UpdateAllDataEnd draws the latest record after a bulk load. GetSpectrum turns a
' record's analysis data and configuration into the base class's spectrum structure, choosing
' plain or TBF fields by measuring mode and scaling amplitudes as square roots. The paired config
' control is told when the length unit changes and gets the translator along with this control.
Imports JALDETO.GUI
Imports JALDETO.Component
Imports PvcProject.AnalysisFunctions
Imports System.Windows.Forms
Imports ProcessValueContainer
Imports ProcessValueContainer.Component
Imports ProcessValueContainer.Interfaces

Public Class CCorrectedSpectrumDisplay
    Inherits CSpectrumDisplayTwoWirePlatform
    Implements ITrendControl

    ''' <summary>
    ''' Red, bordered message label built in InitializeLabel; SetValidState shows it exactly when
    ''' Chart1 is hidden.
    ''' </summary>
    Protected lbl_ValueNotValid As System.Windows.Forms.Label

#Region "Constants"
    ''' <summary>
    ''' These names are translator keys looked up in SetLanguage; the texts shown come from the
    ''' translator's entries, not from these strings.
    ''' </summary>
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
    'DALNOTEC_BEHAVIORS_TOOLTIPS
    Private Const NAME_SPECTRUM As String = "Trend.CorrectedSpectrum.Spectrum"
    'DALNOTEC_BEHAVIORS_TOOLTIPS
    Private Const NAME_TOOLTIP_AMPLITUDE As String = "Trend.Spectrum.Tooltip.Amplitude"
    Private Const NAME_TOOLTIP_CORR_DISTANCE As String = "Trend.Spectrum.Tooltip.CorrDistance"
    Private Const NAME_TOOLTIP_CORR_LEVEL_IDX As String = "Trend.Spectrum.Tooltip.CorrLevelIdx"
    Private Const NAME_TOOLTIP_LAST_EVALU_PEAK As String = "Trend.Spectrum.Tooltip.LastEvaluPeak"
    Private Const NAME_TOOLTIP_DISTANCE As String = "Trend.Spectrum.Tooltip.Distance"
    Private Const NAME_TOOLTIP_IDX As String = "Trend.Spectrum.Tooltip.Index"
    Private Const NAME_TOOLTIP_MAXIMUM_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.MaximumPeakIndex"
    Private Const NAME_TOOLTIP_MAXIMUM_PEAK_AMPLITUDE As String = "Trend.Spectrum.Tooltip.MaximumPeakAmplitude"
    Private Const NAME_TOOLTIP_PLAUSIBLE_WINDOW As String = "Trend.Spectrum.Tooltip.PlausibilWindow"
    Private Const NAME_GROUP As String = "Trend.GroupNameSpectrum"
    ''' <summary>
    ''' Measuring Mode 1.Direct
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MEASURING_MODE_DIRECT As Integer = 0

    ''' <summary>
    ''' Measuring Mode 2.TBF Auto
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MEASURING_MODE_TBF_AUTO As Integer = 1

    ''' <summary>
    ''' Measuring Mode 3.TBF Full
    ''' </summary>
    ''' <remarks></remarks>
    Private Const MEASURING_MODE_TBF_FULL As Integer = 2

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Assigned by SetStorageManager; every update path reads it, so it must be set before the
    ''' first update call.
    ''' </summary>
    Private m_DataManager As IDataManager
    ''' <summary>
    ''' Created in the constructor with a reference back to this control, so its combo box and check
    ''' box can change this control's x-axis settings.
    ''' </summary>
    Private m_ConfigControl As CCorrectedSpectrumDisplayConfig
    ''' <summary>
    ''' Replaced by the translated name in SetLanguage; until then ControlName returns the key
    ''' string itself.
    ''' </summary>
    Private m_ControlName As String = NAME_SPECTRUM
    Private m_GroupName As String = "Spectra"
    ''' <summary>
    ''' Length unit code last passed to the config control; the start value -1 makes the first drawn
    ''' record push its unit name unless its own code is -1.
    ''' </summary>
    Private m_PreviousUnitCode As Integer = -1

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The config control is created before InitializeLabel, and the label is added after the
    ''' designer controls and placed using the size the control has at this moment.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        'create config ctrl
        m_ConfigControl = New CCorrectedSpectrumDisplayConfig(Me)
        InitializeLabel()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Example: a 400 by 300 control and the 150 by 40 label give location (125, 130); CInt rounds
    ''' half to even when the halves are fractional.
    ''' </summary>
    Protected Sub CenterLabel()
        'center
        lbl_ValueNotValid.Location = New Drawing.Point(CInt(Width / 2 - lbl_ValueNotValid.Width / 2), CInt(Height / 2 - lbl_ValueNotValid.Height / 2))
    End Sub

    ''' <summary>
    ''' True shows the chart and hides the label, False does the reverse, so exactly one of the two
    ''' is visible.
    ''' </summary>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        Chart1.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    ''' <summary>
    ''' With AutoSize off the label keeps its 150 by 40 size whatever text SetLanguage gives it, and
    ''' that size is what CenterLabel centres.
    ''' </summary>
    Protected Sub InitializeLabel()
        lbl_ValueNotValid = New Label
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        lbl_ValueNotValid.Size = New Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        CenterLabel()
        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    ''' <summary>
    ''' A current index of -1 or a missing record clears the chart; a record without analysis data
    ''' hides the chart behind the label without redrawing it.
    ''' </summary>
    Public Sub SetSpectrumData()
        If m_DataManager.GetCurrentIndex() = -1 Then
            ClearChart(False)
            Exit Sub
        End If
        Dim aTrendData As CTrendData
        If Not m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex()) Is Nothing Then
            ' CType throws an InvalidCastException if the stored object is not a CTrendData.
            aTrendData = CType(m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex()), CTrendData)
            If Not aTrendData.AnalysisData Is Nothing Then
                SetValidState(True)    'SetValueState operations
                lbl_TimeStamp.Text = aTrendData.TimeStamp.ToString
                ' FullConfiguration is used without a test, so a record that has analysis data
                ' must also carry a configuration; CorrectedSpectrum may be Nothing.
                DrawSpectrum(GetSpectrum(aTrendData.AnalysisData, aTrendData.FullConfiguration, aTrendData.CorrectedSpectrum))
                ' Only a change of unit code rebuilds the config control's combo box: records with
                ' unit codes A, A, B call SetUnit twice, for the first record and at the switch to
                ' B.
                If m_PreviousUnitCode <> aTrendData.FullConfiguration.LengthUnitCodeAndClass Then
                    m_ConfigControl.SetUnit(CSpectrumUnitConversion.GetUnitName(aTrendData.FullConfiguration.LengthUnitCodeAndClass))
                    m_PreviousUnitCode = aTrendData.FullConfiguration.LengthUnitCodeAndClass
                End If
            Else
                SetValidState(False)   'SetInValueState operations
            End If
        Else
            ClearChart(False)
        End If
    End Sub

    ''' <summary>
    ''' Copies the analysis ranges into a new TSpectrumDataTwoWirePlatform and picks mode-dependent
    ''' fields: mode 0 uses the plain plausibility and peak fields, modes 1 and 2 the TBF_ ones.
    ''' </summary>
    Private Function GetSpectrum(ByVal a_AnalysisData As CAnalysisData, ByVal a_FullConfiguration As CFullConfiguration, ByVal a_CorrectedSpectrum As CCorrectedSpectrum) As TSpectrumDataTwoWirePlatform

        Dim ldata As New TSpectrumDataTwoWirePlatform
        ldata.spcSearchRangeStartIndex = a_AnalysisData.SearchRangeStartIndex
        ldata.spcSearchRangeEndIndex = a_AnalysisData.SearchRangeEndIndex
        ldata.MinPeakRequired = a_FullConfiguration.MinimumPeakRequired

        'Plausibility Window (Measuring mode Direct)
        If (a_FullConfiguration.MeasuringMode = MEASURING_MODE_DIRECT) Then
            ldata.spcPlausibilityRangeStartIndex = a_AnalysisData.PlausibilityRangeStartIndex
            ldata.spcPlausibilityRangeEndIndex = a_AnalysisData.PlausibilityRangeEndIndex
            'End of Plausibility Window
        End If

        'Plausibility Window (Measuring Mode TBF Auto, TBF Full)
        If (a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_AUTO Or _
           a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_FULL) Then
            ldata.spcPlausibilityRangeStartIndex = a_AnalysisData.TBF_PlausibilityRangeStartIndex
            ldata.spcPlausibilityRangeEndIndex = a_AnalysisData.TBF_PlausibilityRangeEndIndex
        End If
        ldata.spcTankBottomRangeStartIndex = a_AnalysisData.TankBottomRangeStartIndex
        ldata.spcTankBottomRangeEndIndex = a_AnalysisData.TankBottomRangeEndIndex
        ldata.spcBlockDistanceIndex = a_AnalysisData.BlockDistanceIndex

        'Last Evaluated Peak Index
        If (a_FullConfiguration.MeasuringMode = MEASURING_MODE_DIRECT) Then
            ldata.spcMaximumPeakIndex = a_AnalysisData.MaximumPeakIndex
            ldata.spcMaximumPeakAmplitude = a_AnalysisData.MaximumPeakAmplitude
            ldata.spcLastEvaluatedPeakIndex = a_AnalysisData.LastEvaluatedPeakIndex
            'End of Last Evaluated peak index
        End If
        'Tracking backup and manual mode (TBF Auto and TBF Full)
        If (a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_AUTO Or _
           a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_FULL) Then
            ldata.spcMaximumPeakIndex = a_AnalysisData.TBF_MaximumPeakIndex
            ldata.spcMaximumPeakAmplitude = a_AnalysisData.TBF_MaximumPeakAmplitude
            ldata.spcLastEvaluatedPeakIndex = a_AnalysisData.TBF_LastEvaluatedPeakIndex
        End If
        ' Covers every mode other than 1 and 2, mode 0 and unknown values alike, with the plain
        ' peak fields.
        If Not (a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_AUTO Or _
           a_FullConfiguration.MeasuringMode = MEASURING_MODE_TBF_FULL) Then
            ldata.spcMaximumPeakIndex = a_AnalysisData.MaximumPeakIndex
            ldata.spcLastEvaluatedPeakIndex = a_AnalysisData.LastEvaluatedPeakIndex
            ldata.spcMaximumPeakAmplitude = a_AnalysisData.MaximumPeakAmplitude
        End If
        ' Runs after the mode choice, so it scales whichever raw amplitude was picked: raw 400
        ' with factor 0.5 gives sqrt(400) * 0.5 = 10; a negative raw value gives NaN.
        ldata.spcMaximumPeakAmplitude = Math.Sqrt(ldata.spcMaximumPeakAmplitude) * a_FullConfiguration.AmplitudeScalingFactor
        ldata.spcThresholdUpperRange = Math.Sqrt(CDbl(a_AnalysisData.ThresholdUpperRange)) * a_FullConfiguration.AmplitudeScalingFactor
        ldata.spcThresholdBottomRange = Math.Sqrt(CDbl(a_AnalysisData.ThresholdBottomRange)) * a_FullConfiguration.AmplitudeScalingFactor
        ' Without a corrected spectrum SpectrumData is left unset while ranges, peaks and
        ' thresholds are still filled.
        If Not a_CorrectedSpectrum Is Nothing Then
            ' The array takes the corrected spectrum's length while the loop runs over
            ' SpectrumLong's length, so SpectrumLong must not be longer; any extra entries stay
            ' 0.0.
            Dim MyArray(a_CorrectedSpectrum.getSpectrumLines().Length - 1) As Double

            For MyIndex As Integer = 0 To a_AnalysisData.SpectrumLong.Length - 1
                MyArray(MyIndex) = Math.Sqrt(CDbl(a_CorrectedSpectrum.getSpectrumLines()(MyIndex))) * a_FullConfiguration.AmplitudeScalingFactor
            Next
            ldata.SpectrumData = MyArray
        End If
        ldata.formSensorCalibrationOffset = a_FullConfiguration.CorrectionOffset
        ldata.formSensorCalibrationFactor = a_FullConfiguration.CorrectionFactor
        ldata.formAntennaExtension = a_FullConfiguration.AntennaExtension
        ldata.formDistancePiece = a_FullConfiguration.DistancePiece
        ldata.formReferenceOffset = a_FullConfiguration.ReferenceOffset
        ' LengthUnitText is mapped from the same unit code that SetSpectrumData passes to the
        ' config control.
        ldata.LengthUnitText = CSpectrumUnitConversion.GetUnitName(a_FullConfiguration.LengthUnitCodeAndClass)
        ldata.LengthUnit = a_FullConfiguration.LengthUnitCodeAndClass
        ldata.TankHeight = a_FullConfiguration.TankHeight
        ldata.deviceCalculatedConversionFactor = a_AnalysisData.DeviceCalculatedConversionFactor
        ldata.deviceCalculatedConversionOffset = a_AnalysisData.DeviceCalculatedConversionOffset

        Return ldata
    End Function

#End Region

#Region " Implement ITrendControl "

    ''' <summary>
    ''' Must be called before any update method, since all of them read from this manager.
    ''' </summary>
    Public Sub SetStorageManager(ByVal mySorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements ProcessValueContainer.Interfaces.ITrendControl.SetStorageManager
        m_DataManager = mySorageManager
    End Sub

    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControl
        Get
            Return m_ConfigControl
        End Get
    End Property

    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ControlName
        Get
            Return m_ControlName
        End Get
    End Property

    ''' <summary>
    ''' Reports the current size, so the minimum follows whatever size the control has when it is
    ''' asked.
    ''' </summary>
    Public Function getMinSize() As System.Drawing.Size Implements ProcessValueContainer.Interfaces.ITrendControl.getMinSize
        Return Me.Size
    End Function

    Public ReadOnly Property GroupName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' Forwarding the translator makes the config control rebuild its combo box; ControlName and
    ''' GroupName return the translated texts afterwards.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ProcessValueContainer.Interfaces.ITrendControl.SetLanguage

        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
        m_ControlName = a_Translator.GetEntry(NAME_SPECTRUM)
        m_ConfigControl.SetLanguage(a_Translator)
        TooltipAmplitude = a_Translator.GetEntry(NAME_TOOLTIP_AMPLITUDE)
        TooltipLastEvaluatedPeak = a_Translator.GetEntry(NAME_TOOLTIP_LAST_EVALU_PEAK)
        TooltipDistance = a_Translator.GetEntry(NAME_TOOLTIP_DISTANCE)
        TooltipIndex = a_Translator.GetEntry(NAME_TOOLTIP_IDX)
        TooltipMaximumPeakIndex = a_Translator.GetEntry(NAME_TOOLTIP_MAXIMUM_PEAK_INDEX)
        TooltipMaximumPeakAmplitude = a_Translator.GetEntry(NAME_TOOLTIP_MAXIMUM_PEAK_AMPLITUDE)

        m_GroupName = a_Translator.GetEntry(NAME_GROUP)

        TooltipPlausibleWindow = a_Translator.GetEntry(NAME_TOOLTIP_PLAUSIBLE_WINDOW)

    End Sub

    ''' <summary>
    ''' Recording, next and previous updates all redraw the record at the current index; the control
    ''' shows one spectrum, not a series.
    ''' </summary>
    Public Sub UpdateRecordingData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateRecordingData
        SetSpectrumData()
    End Sub

    Public Sub UpdateToNextData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToNextData
        SetSpectrumData()
    End Sub

    Public Sub UpdateToPreviousData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToPreviousData
        SetSpectrumData()
    End Sub

    ''' <summary>
    ''' Per-record bulk loading adds nothing; the spectrum is drawn once, in UpdateAllDataEnd.
    ''' </summary>
    Public Sub UpdateAllData(ByVal index As Integer) Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllData
        'nothing to do
    End Sub

    Public Sub UpdateAllDataBegin() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataBegin
        ClearChart(True)
    End Sub

    ''' <summary>
    ''' Same drawing steps as SetSpectrumData, but for the latest index instead of the current one
    ''' and with no -1 test before the lookup.
    ''' </summary>
    Public Sub UpdateAllDataEnd() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataEnd
        Dim aTrendData As CTrendData
        Dim aObject As Object = (m_DataManager.GetDataByIndex(m_DataManager.GetLatestDataIndex()))

        If Not aObject Is Nothing Then

            aTrendData = CType(aObject, CTrendData)

            If Not aTrendData.AnalysisData Is Nothing Then
                SetValidState(True)    'SetValueState operations
                lbl_TimeStamp.Text = aTrendData.TimeStamp.ToString
                DrawSpectrum(GetSpectrum(aTrendData.AnalysisData, aTrendData.FullConfiguration, aTrendData.CorrectedSpectrum))
                If m_PreviousUnitCode <> aTrendData.FullConfiguration.LengthUnitCodeAndClass Then
                    m_ConfigControl.SetUnit(CSpectrumUnitConversion.GetUnitName(aTrendData.FullConfiguration.LengthUnitCodeAndClass))
                    m_PreviousUnitCode = aTrendData.FullConfiguration.LengthUnitCodeAndClass
                End If
            Else
                SetValidState(False)   'SetInValueState operations
            End If
        Else
            ClearChart(False)
        End If
    End Sub

    ''' <summary>
    ''' Clears with True where SetSpectrumData's own -1 branch uses False; Application.DoEvents then
    ''' handles pending window messages so the redraw shows before the caller goes on.
    ''' </summary>
    Public Sub UpdateToSpecialData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToSpecialData
        If m_DataManager.GetCurrentIndex() = -1 Then
            ClearChart(True)
            Exit Sub
        End If
        SetSpectrumData()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The control itself is shown at start, its config control is not.
    ''' </summary>
    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowConfigControlAtBeginning
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowYourselfAtBeginning
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ConfigControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControlName
        Get
            Return Nothing
        End Get
    End Property

#End Region

End Class
