' Displays the empty spectrum of one recorded trend sample as a chart, acting as an ITrendControl
' inside a trend host. The host passes in an IDataManager through SetStorageManager and then calls
' the Update methods. Each navigation call goes through SetSpectrumData, which takes the current
' record and turns its raw empty-spectrum samples, configuration and analysis values into a
' TEmptySpectrumDataTwoWirePlatform for DrawSpectrum. A record with no empty spectrum hides the
' chart behind a red "value not available" label. The CEmptySpectrumDisplayConfig created in the
' constructor is given the length unit name whenever the unit code of the shown data changes.
Imports JALDETO.GUI
Imports C1.Win.C1Chart
Imports ProcessValueContainer.Interfaces

Public Class CEmptySpectrumDisplay
	Implements ITrendControl
	''' <summary>
	''' Created in code by InitializeLabel rather than placed by the designer. SetValidState always
	''' shows this label or Chart1, never both.
	''' </summary>
	Protected lbl_ValueNotValid As Label
	Private m_DataManager As IDataManager
	Private m_ConfigControl As CEmptySpectrumDisplayConfig
	Private m_ControlName As String = NAME_SPECTRUM
	Private m_GroupName As String = "Spectra"
	''' <summary>
	''' Holds the unit code last pushed to the config control. It starts at -1, so the first drawn
	''' record with any other code calls SetUnit.
	''' </summary>
	Private m_PreviousUnitCode As Integer = -1

	Private Const NAME_TOOLTIP_DISTANCE As String = "Trend.Spectrum.Tooltip.Distance"
	Private Const NAME_TOOLTIP_AMPLITUDE As String = "Trend.Spectrum.Tooltip.Amplitude"
	Private Const NAME_TOOLTIP_IDX As String = "Trend.Spectrum.Tooltip.Index"
	Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
	Private Const NAME_GROUP As String = "Trend.GroupNameSpectrum"
	Private Const NAME_SPECTRUM As String = "Trend.Spectrum.EmptySpectrum"

	Private Const ADDITIONAL_DISTANCE_VALUE As Double = 0.3

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' The config control keeps a reference back to this display so its combo box and check box
		' can change the axis settings here.
		m_ConfigControl = New CEmptySpectrumDisplayConfig(Me)

		' Must follow InitializeComponent, because CenterLabel reads the size the designer has
		' given the control.
		InitializeLabel()
	End Sub

	Protected Sub CenterLabel()
		' Places the label's top-left corner so that its centre sits on the control's centre. For
		' example, a 600x300 control and the 150x40 label give (300 - 75, 150 - 20) = (225, 130).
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
	''' Draws the record at the data manager's current index. An index of -1 (no current record) or
	''' a Nothing record clears the chart, and a record without EmptySpectrumData shows the
	''' not-available label instead. SetStorageManager must be called first, because m_DataManager
	''' is dereferenced straight away.
	''' </summary>
	Public Sub SetSpectrumData()
		If (m_DataManager.GetCurrentIndex = -1) Then
			ClearChart(False)
			Exit Sub
		End If
		If Not (m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex) Is Nothing) Then
			Dim myData As CTrendData = CType(m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex), CTrendData)
			If Not (myData.EmptySpectrumData Is Nothing) Then
				SetValidState(True)
				lbl_TimeStamp.Text = myData.TimeStamp.ToString
				DrawSpectrum(GetSpectrum(myData.EmptySpectrumData, myData.AnalysisData, myData.FullConfiguration))
				' SetUnit rebuilds the config combo box, so it is called only when the unit code
				' differs from the last one drawn.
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
	''' Builds the drawing input from one record. Each raw sample becomes sqrt(sample) ×
	''' AmplitudeScalingFactor, so a raw 400 with a factor of 0.5 plots as 20 × 0.5 = 10, and an
	''' empty raw array gives an empty value array. The calibration, antenna, offset, tank height
	''' and search range fields are copied unchanged from the configuration and analysis data.
	''' </summary>
	Private Function GetSpectrum(ByVal a_SpectrumData As CEmptySpectrumData, ByVal a_AnalysisData As CAnalysisData, ByVal a_FullConfiguration As CFullConfiguration) As TEmptySpectrumDataTwoWirePlatform
		Dim myEmptySpectrum As TEmptySpectrumDataTwoWirePlatform = New TEmptySpectrumDataTwoWirePlatform

		Dim myValues(a_SpectrumData.EmptySpectrumLong.Length - 1) As Double
		For i As Integer = 0 To a_SpectrumData.EmptySpectrumLong.Length - 1
			myValues(i) = Math.Sqrt(CDbl(a_SpectrumData.EmptySpectrumLong(i))) * CDbl(a_FullConfiguration.AmplitudeScalingFactor)
		Next
		myEmptySpectrum.sigField = myValues
		myEmptySpectrum.formSensorCalibrationOffset = a_FullConfiguration.CorrectionOffset
		myEmptySpectrum.formSensorCalibrationFactor = a_FullConfiguration.CorrectionFactor
		myEmptySpectrum.formAntennaExtension = a_FullConfiguration.AntennaExtension
		myEmptySpectrum.formDistancePiece = a_FullConfiguration.DistancePiece
		myEmptySpectrum.formReferenceOffset = a_FullConfiguration.ReferenceOffset
		myEmptySpectrum.LengthUnitText = CSpectrumUnitConversion.GetUnitName(a_FullConfiguration.LengthUnitCodeAndClass)
		myEmptySpectrum.LengthUnit = a_FullConfiguration.LengthUnitCodeAndClass
		myEmptySpectrum.TankHeight = a_FullConfiguration.TankHeight
		myEmptySpectrum.deviceCalculatedConversionFactor = a_AnalysisData.DeviceCalculatedConversionFactor
		myEmptySpectrum.deviceCalculatedConversionOffset = a_AnalysisData.DeviceCalculatedConversionOffset
		myEmptySpectrum.spcSearchRangeStartIndex = a_AnalysisData.SearchRangeStartIndex
		myEmptySpectrum.spcSearchRangeEndIndex = a_AnalysisData.SearchRangeEndIndex

		Return (myEmptySpectrum)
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
	''' The reported minimum equals the size the control has at the moment of the call.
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
	''' Replaces the default strings. Until this runs, ControlName returns the key text itself and
	''' GroupName returns "Spectra".
	''' </summary>
	Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
		lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
		m_ControlName = a_Translator.GetEntry(NAME_SPECTRUM)
		TooltipIndex = a_Translator.GetEntry(NAME_TOOLTIP_IDX)
		TooltipAmplitude = a_Translator.GetEntry(NAME_TOOLTIP_AMPLITUDE)
		TooltipDistance = a_Translator.GetEntry(NAME_TOOLTIP_DISTANCE)
		m_GroupName = a_Translator.GetEntry(NAME_GROUP)
		' Also relabels the config control, which rebuilds its combo box with the translated
		' entries.
		m_ConfigControl.SetLanguage(a_Translator)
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
	''' Does nothing per record. A bulk reload is bracketed by UpdateAllDataBegin, which clears the
	''' chart, and UpdateAllDataEnd, which draws once.
	''' </summary>
	Public Sub UpdateAllData(ByVal index As Integer) Implements ITrendControl.UpdateAllData
	End Sub

	Public Sub UpdateAllDataBegin() Implements ITrendControl.UpdateAllDataBegin
		ClearChart(True)
	End Sub

	''' <summary>
	''' Unlike SetSpectrumData, this draws the record at the latest index rather than the current
	''' one, with the same valid and not-available handling.
	''' </summary>
	Public Sub UpdateAllDataEnd() Implements ITrendControl.UpdateAllDataEnd
		Dim myLatestObject As Object = m_DataManager.GetDataByIndex(m_DataManager.GetLatestDataIndex)
		If Not (myLatestObject Is Nothing) Then
			Dim myData As CTrendData = CType(myLatestObject, CTrendData)
			If Not (myData.EmptySpectrumData Is Nothing) Then
				SetValidState(True)
				lbl_TimeStamp.Text = myData.TimeStamp.ToString
				DrawSpectrum(GetSpectrum(myData.EmptySpectrumData, myData.AnalysisData, myData.FullConfiguration))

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
	''' DoEvents lets queued window messages, such as the chart's repaint, be processed before
	''' control returns to the caller.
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
