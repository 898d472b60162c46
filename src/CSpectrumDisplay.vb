' Displays the measured spectrum of one trend record, acting as an ITrendControl for a trend host.
' It follows the same flow as the empty-spectrum display: the host supplies an IDataManager, and
' navigation calls end in SetSpectrumData. There the record's AnalysisData.SpectrumLong is
' converted into a CEmptySpectrumDisplayTwoWirePlatform.TEmptySpectrumDataTwoWirePlatform and
' drawn. A record without AnalysisData hides the chart behind the red not-available label.
' CSpectrumDisplayConfig is told the unit name whenever the drawn unit code changes.
Imports JALDETO.GUI
Imports C1.Win.C1Chart
Imports ProcessValueContainer.Interfaces
Public Class CSpectrumDisplay
	Implements ITrendControl

	''' <summary>
	''' Built by InitializeLabel. SetValidState shows either this label or Chart1, never both at
	''' once.
	''' </summary>
	Protected lbl_ValueNotValid As Label
	Private m_DataManager As IDataManager
	Private m_ConfigControl As CSpectrumDisplayConfig
	Private m_ControlName As String = NAME_SPECTRUM
	Private m_GroupName As String = "Spectra"
	''' <summary>
	''' Stays at -1 until a record is drawn, so the first record whose unit code differs from -1
	''' triggers SetUnit.
	''' </summary>
	Private m_PreviousUnitCode As Integer = -1

	Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
	Private Const NAME_SPECTRUM As String = "Trend.Spectrum.Spectrum"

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

	Private Const MEASURING_MODE_DIRECT As Integer = 0
	Private Const MEASURING_MODE_TBF_AUTO As Integer = 1
	Private Const MEASURING_MODE_TBF_FULL As Integer = 2

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' Gives the config control this display so that its selections can reach the chart.
		m_ConfigControl = New CSpectrumDisplayConfig(Me)

		' Runs after InitializeComponent so that CenterLabel centres on the designer size. For
		' example, a 400x200 control puts the 150x40 label at (125, 80).
		InitializeLabel()
	End Sub

	Protected Sub CenterLabel()
		lbl_ValueNotValid.Location = New Point(CInt(Me.Width / 2 - lbl_ValueNotValid.Width / 2), CInt(Me.Height / 2 - lbl_ValueNotValid.Height / 2))
	End Sub

	Protected Sub SetValidState(ByVal a_Valid As Boolean)
		Chart1.Visible = a_Valid
		lbl_ValueNotValid.Visible = Not a_Valid
	End Sub


	Protected Sub InitializeLabel()
		lbl_ValueNotValid = New Label

		lbl_ValueNotValid.ForeColor = Color.Red
		lbl_ValueNotValid.BackColor = Color.White
		lbl_ValueNotValid.AutoSize = False
		lbl_ValueNotValid.Size = New System.Drawing.Size(150, 40)
		lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
		lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
		CenterLabel()

		Me.Controls.Add(lbl_ValueNotValid)
	End Sub

	''' <summary>
	''' Shows the record at the current index. An index of -1 or a Nothing record clears the chart,
	''' while a record with no AnalysisData keeps the chart hidden behind the label. m_DataManager
	''' must already be set through SetStorageManager.
	''' </summary>
	Public Sub SetSpectrumData()
		If (m_DataManager.GetCurrentIndex = -1) Then
			ClearChart(False)
			Exit Sub
		End If
		If Not (m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex) Is Nothing) Then
			Dim myData As CTrendData = CType(m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex), CTrendData)
			If Not (myData.AnalysisData Is Nothing) Then
				SetValidState(True)
				lbl_TimeStamp.Text = myData.TimeStamp.ToString
				DrawSpectrum(GetSpectrum(myData.AnalysisData, myData.FullConfiguration))
				' Only a changed unit code triggers the config combo box rebuild.
				If Not (m_PreviousUnitCode = myData.FullConfiguration.LengthUnitCodeAndClass) Then
					m_ConfigControl.SetUnit(CSpectrumUnitConversion.GetUnitName(myData.FullConfiguration.LengthUnitCodeAndClass))
					m_PreviousUnitCode = myData.FullConfiguration.LengthUnitCodeAndClass
				End If
			Else
				SetValidState(False)
			End If
		Else
			ClearChart(False)
		End If
	End Sub

	''' <summary>
	''' Turns each raw spectrum value into its square root times AmplitudeScalingFactor, so 9 with a
	''' factor of 2 gives 3 × 2 = 6. It then copies the correction, antenna, distance piece,
	''' reference offset, tank height and unit settings from the configuration, and the conversion
	''' factor, conversion offset and search range from the analysis data.
	''' </summary>
	Private Function GetSpectrum(ByVal a_AnalysisData As CAnalysisData, ByVal a_FullConfiguration As CFullConfiguration) As TEmptySpectrumDataTwoWirePlatform

		Dim mySpectrum As CEmptySpectrumDisplayTwoWirePlatform.TEmptySpectrumDataTwoWirePlatform

		mySpectrum = New CEmptySpectrumDisplayTwoWirePlatform.TEmptySpectrumDataTwoWirePlatform

		Dim myValues(a_AnalysisData.SpectrumLong.Length - 1) As Double
		For i As Integer = 0 To a_AnalysisData.SpectrumLong.Length - 1
			myValues(i) = Math.Sqrt(CDbl(a_AnalysisData.SpectrumLong(i))) * CDbl(a_FullConfiguration.AmplitudeScalingFactor)
		Next
		mySpectrum.sigField = myValues
		mySpectrum.formSensorCalibrationOffset = a_FullConfiguration.CorrectionOffset
		mySpectrum.formSensorCalibrationFactor = a_FullConfiguration.CorrectionFactor
		mySpectrum.formAntennaExtension = a_FullConfiguration.AntennaExtension
		mySpectrum.formDistancePiece = a_FullConfiguration.DistancePiece
		mySpectrum.formReferenceOffset = a_FullConfiguration.ReferenceOffset
		mySpectrum.LengthUnitText = CSpectrumUnitConversion.GetUnitName(a_FullConfiguration.LengthUnitCodeAndClass)
		mySpectrum.LengthUnit = a_FullConfiguration.LengthUnitCodeAndClass
		mySpectrum.TankHeight = a_FullConfiguration.TankHeight
		mySpectrum.deviceCalculatedConversionFactor = a_AnalysisData.DeviceCalculatedConversionFactor
		mySpectrum.deviceCalculatedConversionOffset = a_AnalysisData.DeviceCalculatedConversionOffset
		mySpectrum.spcSearchRangeStartIndex = a_AnalysisData.SearchRangeStartIndex
		mySpectrum.spcSearchRangeEndIndex = a_AnalysisData.SearchRangeEndIndex

		Return (mySpectrum)
	End Function

	Public Sub SetStorageManager(ByVal mySorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements ITrendControl.SetStorageManager
		m_DataManager = mySorageManager
	End Sub

	Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControl
		Get
			Return m_ConfigControl
		End Get
	End Property

	Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigMenu
		Get
			Return (Nothing)
		End Get
	End Property

	Public ReadOnly Property ControlName() As String Implements ITrendControl.ControlName
		Get
			Return m_ControlName
		End Get
	End Property

	''' <summary>
	''' The minimum it reports is whatever size the control has when asked.
	''' </summary>
	Public Function getMinSize() As System.Drawing.Size Implements ProcessValueContainer.Interfaces.ITrendControl.GetMinSize
		Return (Me.Size)
	End Function

	Public ReadOnly Property GroupName() As String Implements ITrendControl.GroupName
		Get
			Return m_GroupName
		End Get
	End Property

	''' <summary>
	''' Before this runs, ControlName and GroupName return their defaults. The config control is
	''' relabelled before the tooltip texts are set, and its combo box is rebuilt at that point.
	''' </summary>
	Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
		lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
		m_ControlName = a_Translator.GetEntry(NAME_SPECTRUM)
		m_GroupName = a_Translator.GetEntry(NAME_GROUP)
		m_ConfigControl.SetLanguage(a_Translator)
		TooltipAmplitude = a_Translator.GetEntry(NAME_TOOLTIP_AMPLITUDE)
		TooltipDistance = a_Translator.GetEntry(NAME_TOOLTIP_DISTANCE)
		TooltipIndex = a_Translator.GetEntry(NAME_TOOLTIP_IDX)
	End Sub

	Public Sub UpdateRecordingData() Implements ITrendControl.UpdateRecordingData
		SetSpectrumData()
	End Sub

	Public Sub UpdateToNextData() Implements ITrendControl.UpdateToNextData
		SetSpectrumData()
	End Sub

	Public Sub UpdateToPreviousData() Implements ITrendControl.UpdateToPreviousData
		SetSpectrumData()
	End Sub

	''' <summary>
	''' Does nothing for each record. The surrounding UpdateAllDataBegin clears the chart and
	''' UpdateAllDataEnd draws once at the end.
	''' </summary>
	Public Sub UpdateAllData(ByVal index As Integer) Implements ITrendControl.UpdateAllData
	End Sub

	Public Sub UpdateAllDataBegin() Implements ITrendControl.UpdateAllDataBegin
		ClearChart(True)
	End Sub

	''' <summary>
	''' Draws the latest record instead of the current one, with the same checks as SetSpectrumData,
	''' so the newest sample is shown after a bulk reload.
	''' </summary>
	Public Sub UpdateAllDataEnd() Implements ITrendControl.UpdateAllDataEnd
		If Not (m_DataManager.GetDataByIndex(m_DataManager.GetLatestDataIndex)) Is Nothing Then
			Dim myData As CTrendData = CType(m_DataManager.GetDataByIndex(m_DataManager.GetLatestDataIndex), CTrendData)
			If Not (myData.AnalysisData Is Nothing) Then
				SetValidState(True)
				lbl_TimeStamp.Text = myData.TimeStamp.ToString
				DrawSpectrum(GetSpectrum(myData.AnalysisData, myData.FullConfiguration))
				If Not (m_PreviousUnitCode = myData.FullConfiguration.LengthUnitCodeAndClass) Then
					m_ConfigControl.SetUnit(CSpectrumUnitConversion.GetUnitName(myData.FullConfiguration.LengthUnitCodeAndClass))
					m_PreviousUnitCode = myData.FullConfiguration.LengthUnitCodeAndClass
				End If
			Else
				SetValidState(False)
			End If
		Else
			ClearChart(False)
		End If
	End Sub

	''' <summary>
	''' With no current record the chart is cleared. Otherwise the record is drawn, and DoEvents
	''' processes pending window messages so the update is painted before returning.
	''' </summary>
	Public Sub UpdateToSpecialData() Implements ITrendControl.UpdateToSpecialData
		If (m_DataManager.GetCurrentIndex = -1) Then
			ClearChart(True)
		Else
			SetSpectrumData()
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub

	Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ITrendControl.ShowConfigControlAtBeginning
		Get
			Return (False)
		End Get
	End Property

	Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ITrendControl.ShowYourselfAtBeginning
		Get
			Return (True)
		End Get
	End Property

	Public ReadOnly Property ConfigControlName() As String Implements ITrendControl.ConfigControlName
		Get
			Return Nothing
		End Get
	End Property
End Class
