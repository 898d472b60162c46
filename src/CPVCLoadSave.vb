' Saves a data manager's trend records into one or more .dat recording files and loads them back,
' implementing ILoadSave for the host. Save splits the records into chunks of at most
' MAX_BLOCKS_EACH_FILE. For each chunk it fills a COW7400RecordingFileTrend with a header,
' per-record config, conversion table, empty spectrum, analysis and extended blocks plus one
' comment block, and chains the files through preceding and consecutive link blocks. Load follows
' those links from the chosen file, sorts the files found, converts each block kind into arrays
' through the Import functions, and joins the arrays by index into CTrendData records handed to
' AddNewData. Both operations show an optional progress dialog held in a shared field, call
' Application.DoEvents between steps, and recheck the disposed flag so that a Dispose reached
' during those DoEvents calls skips the remaining work.
Option Strict On
Option Explicit On

Imports ProcessValueContainer.Interfaces
Imports ProcessValueContainer
Imports MIDETRA.DTM.PrivateFunctions
Imports TurboDataSet
#Region "CPVCLoadSave"
Public Class CPVCLoadSave
    Implements ILoadSave
    Implements IDisposable


#Region "fields"
	''' <summary>
	''' Filter strings use the description|pattern form of file dialog filters; load and save offer
	''' the same single pattern.
	''' </summary>
	Private Const ANALYSIS_DATA_FILE_FILTER_LOAD As String = "measurement values record files (*.dat)|*.dat"
	Private Const ANALYSIS_DATA_FILE_FILTER_SAVE As String = "measurement values record files (*.dat)|*.dat"
	Private Const DEFAULT_FILE_TYPE As String = ".dat"
	Private Const DEFAULT_FILE_NAME As String = "Senator2480"
	''' <summary>
	''' Translation keys looked up in SetLanguage; the texts they return become the headline and
	''' operation text of the progress dialog.
	''' </summary>
	Private Const NAME_PERFORMING_LOAD As String = "Trend.PerformingLoad"
	Private Const NAME_PERFORMING_SAVE As String = "Trend.PerformingSave"
	Private Const NAME_PERFORMING_DISK_OPERATION As String = "Trend.PerformingDiskOperation"
	''' <summary>
	''' Records per output file: Save starts a new linked file after every 15000 records, so a file
	''' never holds more than this many blocks of each per-record kind.
	''' </summary>
	Private Const MAX_BLOCKS_EACH_FILE As Integer = 15000
	''' <summary>
	''' Progress dialog shared by Save, Load, ExitUserInformationControl and Dispose; it is created
	''' only when the data manager allows private dialogs and is set back to Nothing when closed.
	''' </summary>
	Dim UserInformationDialog As UserInformation

	''' <summary>
	''' Once True, Save, Load and ImportHeaderInfo skip their remaining steps; Dispose sets it and
	''' nothing resets it.
	''' </summary>
	Private m_disposedValue As Boolean		'To detect redundant calls

	Private m_TrendData As CTrendData

	''' <summary>
	''' Localized dialog texts; they stay empty strings until SetLanguage runs, in which case the
	''' dialog opens with blank texts.
	''' </summary>
	Private m_Performing_Load As String = ""
	Private m_Performing_Save As String = ""
	Private m_Performing_Disk_Operation As String = ""

	''' <summary>
	''' Only caches the three translated strings, so it must run before Save or Load for their
	''' dialog to show translated text; it has no effect on a dialog already open.
	''' </summary>
	Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
		m_Performing_Load = a_Translator.GetEntry(NAME_PERFORMING_LOAD)
		m_Performing_Save = a_Translator.GetEntry(NAME_PERFORMING_SAVE)
		m_Performing_Disk_Operation = a_Translator.GetEntry(NAME_PERFORMING_DISK_OPERATION)
	End Sub

#End Region

#Region "load save helpers"
	''' <summary>
	''' The four range tests are disjoint and together cover every Integer, so the result is always
	''' 10, 5, 4 or 6 and the initial 0 is never returned. Examples: 100 gives 10, 17500 gives 5,
	''' 17664 gives 4, 18176 gives 6. The result sets ConversionType on import and chooses which
	''' unit code ImportMeasurementBlock takes from the file.
	''' </summary>
	Private Function getConversionType(ByVal a_ConversionUnitClassUnitCode As Integer) As Integer
		Dim m_TempConversionType As Integer = 0
		If a_ConversionUnitClassUnitCode < 17408 Then
			m_TempConversionType = 10
		End If
		If a_ConversionUnitClassUnitCode >= 17408 And _
		 a_ConversionUnitClassUnitCode < 17664 Then
			m_TempConversionType = 5
		End If
		If a_ConversionUnitClassUnitCode >= 17664 And _
		   a_ConversionUnitClassUnitCode < 18176 Then
			m_TempConversionType = 4
		End If
		If a_ConversionUnitClassUnitCode >= 18176 Then
			m_TempConversionType = 6
		End If
		Return m_TempConversionType
	End Function

	''' <summary>
	''' Writes a link to another file of the same series by bare file name plus a direction text;
	''' Load later resolves the name against the directory of the first file it opened. The time
	''' stamp is the moment of export, not a record time.
	''' </summary>
	Private Sub ExportLinkData(ByRef a_Filename As String, ByRef a_Type As String, ByRef file As COW7400RecordingFileTrend)
		Dim m_TempLinkData As New CRecordingFileLinkData(a_Filename, a_Type)
		m_TempLinkData.TimeStamp = DateTime.Now
		file.AddLinkBlock(m_TempLinkData)
	End Sub

#Region "export functions"
	''' <summary>
	''' Writes one config block per record from StartIndex to EndIndex inclusive, so block k of the
	''' file belongs to record StartIndex+k, the same pairing the other per-record export functions
	''' use. Each data manager entry must be a CTrendData or the CType cast throws.
	''' </summary>
	Private Sub ExportFullConfigBlock(ByRef a_DataManager As IDataManagerLoadSave, ByVal StartIndex As Int32, ByVal EndIndex As Int32, ByRef file As COW7400RecordingFileTrend)
		Dim i As Integer

		For i = StartIndex To EndIndex
			Dim m_TempConfigData As New CRecordingFileConfigData
			Dim m_TempTrendData As CTrendData
			Dim m_TempFullConfiguration As CFullConfiguration

			m_TempTrendData = CType(a_DataManager.GetDataByIndex(i), CTrendData)
			m_TempFullConfiguration = m_TempTrendData.FullConfiguration

			m_TempConfigData.AmplitudeScalingFactor = m_TempFullConfiguration.AmplitudeScalingFactor
			m_TempConfigData.AntennaExtension = m_TempFullConfiguration.AntennaExtension
			' CByte and CUShort narrow the values; a value outside the Byte or UShort range raises
			' OverflowException, which Save's Catch reports as a failed save.
			m_TempConfigData.AntennaType = CByte(m_TempFullConfiguration.AntennaType)
			m_TempConfigData.BlockingDistance = m_TempFullConfiguration.BlockingDistance
			m_TempConfigData.ConversionUnitClassUnitCode = CUShort(m_TempFullConfiguration.ConversionClassAndUnitCode)
			m_TempConfigData.CorrectionFactor = m_TempFullConfiguration.CorrectionFactor
			m_TempConfigData.CorrectionOffset = m_TempFullConfiguration.CorrectionOffset
			m_TempConfigData.CorrectionFactorExt = m_TempFullConfiguration.CorrectionFactorExt
			m_TempConfigData.CorrectionOffsetExt = m_TempFullConfiguration.CorrectionOffsetExt
			m_TempConfigData.CorrectionFactorMid = m_TempFullConfiguration.CorrectionFactorMid
			m_TempConfigData.CorrectionOffsetMid = m_TempFullConfiguration.CorrectionOffsetMid
			m_TempConfigData.CorrectionFactorManual = m_TempFullConfiguration.CorrectionFactorManual
			m_TempConfigData.CorrectionOffsetManual = m_TempFullConfiguration.CorrectionOffsetManual
			m_TempConfigData.CurrentOut1Function = CByte(m_TempFullConfiguration.CurrentOut1Function)

			m_TempConfigData.CurrentOut1MaxScale = m_TempFullConfiguration.CurrentOut1MaxScale
			m_TempConfigData.CurrentOut1MinScale = m_TempFullConfiguration.CurrentOut1MinScale
			m_TempConfigData.CurrentOut1Error = CByte(m_TempFullConfiguration.CurrentOut1Error)
			m_TempConfigData.CurrentOut1ErrorDelay = CByte(m_TempFullConfiguration.CurrentOut1ErrorDelay)
			m_TempConfigData.CurrentOut1Range = CByte(m_TempFullConfiguration.CurrentOut1Range)
			m_TempConfigData.CurrentOut2Function = CByte(m_TempFullConfiguration.CurrentOut2Function)

			m_TempConfigData.CurrentOut2MaxScale = m_TempFullConfiguration.CurrentOut2MaxScale
			m_TempConfigData.CurrentOut2MinScale = m_TempFullConfiguration.CurrentOut2MinScale
			m_TempConfigData.CurrentOut2Error = CByte(m_TempFullConfiguration.CurrentOut2Error)
			m_TempConfigData.CurrentOut2ErrorDelay = CByte(m_TempFullConfiguration.CurrentOut2ErrorDelay)
			m_TempConfigData.CurrentOut2Range = CByte(m_TempFullConfiguration.CurrentOut2Range)

			m_TempConfigData.DistancePiece = m_TempFullConfiguration.DistancePiece

			m_TempConfigData.EmptySpectrumEnable = CByte(m_TempFullConfiguration.EmptySpectrumEnabled)

			m_TempConfigData.GasPhaseEpsilonR = m_TempFullConfiguration.GasPhaseEpsilonR

			m_TempConfigData.HMILanguage = CByte(m_TempFullConfiguration.HMI_Language)

			m_TempConfigData.LengthUnitClassUnitCode = CUShort(m_TempFullConfiguration.LengthUnitCodeAndClass)
			m_TempConfigData.LongTAG = m_TempFullConfiguration.LongTag

			m_TempConfigData.MeasuringMode = CByte(m_TempFullConfiguration.MeasuringMode)
			m_TempConfigData.MinimumPeakRequired = m_TempFullConfiguration.MinimumPeakRequired
			m_TempConfigData.MinimumPlausibilityWindow = m_TempFullConfiguration.MinimumPlausibilityWindow
			m_TempConfigData.MultipleReflectionEnable = CByte(m_TempFullConfiguration.MultipleReflectionEnabled)

			m_TempConfigData.OverfillDetectionEnable = CByte(m_TempFullConfiguration.OverfillDetectionEnabled)
			m_TempConfigData.OverfillDetectionThreshold = m_TempFullConfiguration.OverfillDetectionThreshold

			m_TempConfigData.ProductEpsilonR = m_TempFullConfiguration.ProductEpsilonR

			m_TempConfigData.ReferenceOffset = m_TempFullConfiguration.ReferenceOffset

			m_TempConfigData.SilEnabled = m_TempFullConfiguration.SilEnabled

			m_TempConfigData.StillwellDiameter = m_TempFullConfiguration.StillwellDiameter
			m_TempConfigData.StillwellHight = m_TempFullConfiguration.StillwellHeight

			m_TempConfigData.TAG = m_TempFullConfiguration.Tag
			m_TempConfigData.TankBottomOffset = m_TempFullConfiguration.TankBottomOffset
			m_TempConfigData.TankHeight = m_TempFullConfiguration.TankHeight
			m_TempConfigData.TankType = CByte(m_TempFullConfiguration.TankType)
			m_TempConfigData.TimeConstant = m_TempFullConfiguration.TimeConstant
			m_TempConfigData.TrackingVelocity = m_TempFullConfiguration.TrackingVelocity

			m_TempConfigData.WhgEnabled = m_TempFullConfiguration.WhgEnabled
			m_TempConfigData.NumberOfSubBands = m_TempFullConfiguration.NumberOfSubBAnds
			m_TempConfigData.NumberOfPoints = m_TempFullConfiguration.NumberOfPoints
			m_TempConfigData.HighPassFilterType = m_TempFullConfiguration.HighPassFilterType
			' Each block carries the time stamp of its record, not of the export.
			m_TempConfigData.TimeStamp = m_TempTrendData.TimeStamp

			file.AddConfigBlock(m_TempConfigData)
			' Lets the progress dialog and other UI messages run between records, since a chunk
			' can hold up to 15000 records.
			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Returns one CFullConfiguration per config block in file order; a file without config blocks
	''' gives bounds 0 To -1, which is an empty array.
	''' </summary>
	Public Function ImportFullConfigBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CFullConfiguration()
		Dim i As Integer
		Dim m_TempFullConfiguration(0 To a_ImportFile.ConfigurationBlocks.Length - 1) As CFullConfiguration

		For i = 0 To a_ImportFile.ConfigurationBlocks.Length - 1
			Dim m_TempConfigData As CRecordingFileConfigData

			m_TempConfigData = a_ImportFile.ConfigurationBlocks(i)

			Dim m_FullConfiguration As New CFullConfiguration

			m_FullConfiguration.AmplitudeScalingFactor = m_TempConfigData.AmplitudeScalingFactor
			m_FullConfiguration.AntennaExtension = m_TempConfigData.AntennaExtension
			m_FullConfiguration.AntennaType = m_TempConfigData.AntennaType
			m_FullConfiguration.BlockingDistance = m_TempConfigData.BlockingDistance
			m_FullConfiguration.ConversionClassAndUnitCode = m_TempConfigData.ConversionUnitClassUnitCode
			' ConversionType has no field in the config block, so it is rebuilt from the stored
			' class/unit code; for example a stored code of 17500 gives 5.
			m_FullConfiguration.ConversionType = getConversionType(m_TempConfigData.ConversionUnitClassUnitCode)
			m_FullConfiguration.CorrectionFactor = m_TempConfigData.CorrectionFactor
			m_FullConfiguration.CorrectionFactorExt = m_TempConfigData.CorrectionFactorExt
			m_FullConfiguration.CorrectionFactorMid = m_TempConfigData.CorrectionFactorMid
			m_FullConfiguration.CorrectionFactorManual = m_TempConfigData.CorrectionFactorManual
			m_FullConfiguration.CorrectionOffset = m_TempConfigData.CorrectionOffset
			m_FullConfiguration.CorrectionOffsetExt = m_TempConfigData.CorrectionOffsetExt
			m_FullConfiguration.CorrectionOffsetMid = m_TempConfigData.CorrectionOffsetMid
			m_FullConfiguration.CorrectionOffsetManual = m_TempConfigData.CorrectionOffsetManual
			m_FullConfiguration.CurrentOut1Error = m_TempConfigData.CurrentOut1Error
			m_FullConfiguration.CurrentOut1ErrorDelay = m_TempConfigData.CurrentOut1ErrorDelay
			m_FullConfiguration.CurrentOut1Function = m_TempConfigData.CurrentOut1Function
			m_FullConfiguration.CurrentOut1MaxScale = m_TempConfigData.CurrentOut1MaxScale
			m_FullConfiguration.CurrentOut1MinScale = m_TempConfigData.CurrentOut1MinScale
			m_FullConfiguration.CurrentOut1Range = m_TempConfigData.CurrentOut1Range
			m_FullConfiguration.CurrentOut2Error = m_TempConfigData.CurrentOut2Error
			m_FullConfiguration.CurrentOut2ErrorDelay = m_TempConfigData.CurrentOut2ErrorDelay
			m_FullConfiguration.CurrentOut2Function = m_TempConfigData.CurrentOut2Function
			m_FullConfiguration.CurrentOut2MaxScale = m_TempConfigData.CurrentOut2MaxScale
			m_FullConfiguration.CurrentOut2MinScale = m_TempConfigData.CurrentOut2MinScale
			m_FullConfiguration.CurrentOut2Range = m_TempConfigData.CurrentOut2Range
			m_FullConfiguration.DistancePiece = m_TempConfigData.DistancePiece
			m_FullConfiguration.EmptySpectrumEnabled = m_TempConfigData.EmptySpectrumEnable
			m_FullConfiguration.GasPhaseEpsilonR = m_TempConfigData.GasPhaseEpsilonR
			m_FullConfiguration.HMI_Language = m_TempConfigData.HMILanguage
			m_FullConfiguration.LengthUnitCodeAndClass = m_TempConfigData.LengthUnitClassUnitCode
			m_FullConfiguration.LongTag = m_TempConfigData.LongTAG
			m_FullConfiguration.MeasuringMode = m_TempConfigData.MeasuringMode
			m_FullConfiguration.MinimumPeakRequired = m_TempConfigData.MinimumPeakRequired
			m_FullConfiguration.MinimumPlausibilityWindow = m_TempConfigData.MinimumPlausibilityWindow
			m_FullConfiguration.MultipleReflectionEnabled = m_TempConfigData.MultipleReflectionEnable
			m_FullConfiguration.OverfillDetectionEnabled = m_TempConfigData.OverfillDetectionEnable
			m_FullConfiguration.OverfillDetectionThreshold = m_TempConfigData.OverfillDetectionThreshold
			m_FullConfiguration.ProductEpsilonR = m_TempConfigData.ProductEpsilonR
			m_FullConfiguration.ReferenceOffset = m_TempConfigData.ReferenceOffset
			m_FullConfiguration.SilEnabled = m_TempConfigData.SilEnabled
			m_FullConfiguration.StillwellDiameter = m_TempConfigData.StillwellDiameter
			m_FullConfiguration.StillwellHeight = m_TempConfigData.StillwellHight
			m_FullConfiguration.Tag = m_TempConfigData.TAG
			m_FullConfiguration.TankBottomOffset = m_TempConfigData.TankBottomOffset
			m_FullConfiguration.TankHeight = m_TempConfigData.TankHeight
			m_FullConfiguration.TankType = m_TempConfigData.TankType
			m_FullConfiguration.TimeConstant = m_TempConfigData.TimeConstant
			m_FullConfiguration.TrackingVelocity = m_TempConfigData.TrackingVelocity
			m_FullConfiguration.WhgEnabled = m_TempConfigData.WhgEnabled
			m_FullConfiguration.NumberOfSubBAnds = m_TempConfigData.NumberOfSubBands
			m_FullConfiguration.NumberOfPoints = m_TempConfigData.NumberOfPoints
			m_FullConfiguration.HighPassFilterType = m_TempConfigData.HighPassFilterType

			' The array index matches the block index in the file, which Load relies on to pair
			' configs with the other block kinds.
			m_TempFullConfiguration(i) = m_FullConfiguration
		Next
		Return m_TempFullConfiguration
	End Function

	''' <summary>
	''' Writes one empty-spectrum block per record in the range, wrapping the record's raw
	''' empty-spectrum bytes.
	''' </summary>
	Private Sub ExportEmptySpectrumBlock(ByRef a_DataManager As IDataManagerLoadSave, ByVal StartIndex As Int32, ByVal EndIndex As Int32, ByRef file As COW7400RecordingFileTrend)
		Dim i As Integer
		For i = StartIndex To EndIndex

			Dim m_TempTrendData As CTrendData
			Dim m_TempEmptySpectrumData As CEmptySpectrumData
			Dim m_TempEmptySpectrumBlock As CRecordingFileEmptySpectrumData

			m_TempTrendData = CType(a_DataManager.GetDataByIndex(i), CTrendData)
			m_TempEmptySpectrumData = m_TempTrendData.EmptySpectrumData
			' The raw data goes straight into the block; Import rebuilds a CEmptySpectrumData from
			' the block's byte array.
			m_TempEmptySpectrumBlock = New CRecordingFileEmptySpectrumData(m_TempEmptySpectrumData.EmptySpectrumRawData, True)
			m_TempEmptySpectrumBlock.TimeStamp = m_TempTrendData.TimeStamp
			file.AddEmptySpecDataBlock(m_TempEmptySpectrumBlock)
			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Converts every empty-spectrum block of the file in order; zero blocks give an empty array.
	''' </summary>
	Public Function ImportEmptySpectrumBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CEmptySpectrumData()
		Dim i As Integer
		Dim length As Integer = a_ImportFile.EmptySpectrumDataBlocks.Length
		Dim m_TempEmptySpectrumData(0 To length - 1) As CEmptySpectrumData

		For i = 0 To a_ImportFile.EmptySpectrumDataBlocks.Length - 1
			Dim m_TempEmptySpectrumBlock As CRecordingFileEmptySpectrumData
			Dim m_EmptySpectrumData As CEmptySpectrumData

			m_TempEmptySpectrumBlock = a_ImportFile.EmptySpectrumDataBlocks(i)

			m_EmptySpectrumData = New CEmptySpectrumData(m_TempEmptySpectrumBlock.GetByteArrayToWriteToDevice)
			m_TempEmptySpectrumData(i) = m_EmptySpectrumData
		Next
		Return m_TempEmptySpectrumData
	End Function

	''' <summary>
	''' Packs three parts of a record into one block: spectrum raw data and time signal from
	''' AnalysisData, fourteen process values from MeasurementValues, and the status bytes and
	''' detailed status from ErrorData. Unit codes are not written; on load they are derived from
	''' the config block. Volume flow is written separately by ExportExtendedData.
	''' </summary>
	Private Sub ExportAnalysisSpectrumBlock(ByRef a_DataManager As IDataManagerLoadSave, ByVal StartIndex As Int32, ByVal EndIndex As Int32, ByRef file As COW7400RecordingFileTrend)
		Dim i As Integer

		For i = StartIndex To EndIndex
			Dim m_TempTrendData As CTrendData
			Dim m_TempAnalysisData As CAnalysisData
			Dim m_TempAnalysisBlock As CRecordingFileAnalysisData
			Dim m_TempMeasurementData As CMeasurementData
			Dim m_TempErrorData As CErrorData
			Dim m_TempDetailedStatus() As Integer

			m_TempTrendData = CType(a_DataManager.GetDataByIndex(i), CTrendData)
			m_TempAnalysisData = m_TempTrendData.AnalysisData
			m_TempMeasurementData = m_TempTrendData.MeasurementValues

			m_TempErrorData = m_TempTrendData.ErrorData
			m_TempDetailedStatus = m_TempErrorData.DetailedStatus

			' Every process value is narrowed with CSng, so a save and reload keeps only Single
			' precision of the values.
			m_TempAnalysisBlock = New CRecordingFileAnalysisData( _
			 m_TempAnalysisData.SpectrumRawData, _
			 CSng(m_TempMeasurementData.SensorValue), _
			 CSng(m_TempMeasurementData.LevelValue), _
			 CSng(m_TempMeasurementData.DistanceValue), _
			 CSng(m_TempMeasurementData.ReflectionValue), _
			 CSng(m_TempMeasurementData.LevelLinValue), _
			 CSng(m_TempMeasurementData.VolumeValue), _
			 CSng(m_TempMeasurementData.MassValue), _
			 CSng(m_TempMeasurementData.DistanceLinValue), _
			 CSng(m_TempMeasurementData.UllageVolumeValue), _
			 CSng(m_TempMeasurementData.UllageMassValue), _
			 CSng(m_TempMeasurementData.Current), _
			 CSng(m_TempMeasurementData.PercentRange), _
			 CSng(m_TempMeasurementData.SensorTemperature), _
			 CSng(m_TempMeasurementData.ConverterTemperature), _
			m_TempErrorData.CMD_48_Bytes_0_to_5, _
			m_TempAnalysisData.getTimeSignalAsUInt16, _
			m_TempDetailedStatus)

			m_TempAnalysisBlock.TimeStamp = m_TempTrendData.TimeStamp
			file.AddAnalysisBlock(m_TempAnalysisBlock)
			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Builds one CMeasurementData per analysis block. Values come from the analysis block, while
	''' unit codes come from the config block with the same index. ConfigurationBlocks(0) is read
	''' before the loop, so a file with no config block raises IndexOutOfRangeException here even if
	''' it has no analysis blocks.
	''' </summary>
	Public Function ImportMeasurementBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CMeasurementData()
		Dim i As Integer
		Dim m_TempMeasurementData(0 To a_ImportFile.AnalysisDataBlocks.Length - 1) As CMeasurementData
		Dim m_TempConfigBlock As CRecordingFileConfigData

		m_TempConfigBlock = a_ImportFile.ConfigurationBlocks(0)

		For i = 0 To a_ImportFile.AnalysisDataBlocks.Length - 1
			Dim m_TempAnalysisBlock As CRecordingFileAnalysisData

			Dim m_MeasurementData As CMeasurementData
			Dim t_LevelResolution As Integer
			Dim m_VolumeResolution As Integer
			Dim m_MassResolution As Integer
			Dim m_VolumeFlowResolution As Integer
			Dim ResoConvType As Integer


			m_TempAnalysisBlock = a_ImportFile.AnalysisDataBlocks(i)
			' When there are fewer config blocks than analysis blocks, the last config block
			' reached keeps being used; with 2 config and 4 analysis blocks, analysis blocks 2 and
			' 3 both take config block 1.
			If (i < a_ImportFile.ConfigurationBlocks.Length) Then
				m_TempConfigBlock = a_ImportFile.ConfigurationBlocks(i)
			End If

			' The length class/unit code becomes the unit of every length-like value: sensor,
			' level, distance, linearized level and linearized distance.
			t_LevelResolution = m_TempConfigBlock.LengthUnitClassUnitCode
			ResoConvType = getConversionType(m_TempConfigBlock.ConversionUnitClassUnitCode)

			' Exactly one of volume, mass and volume-flow takes its unit from the stored
			' conversion code, and the other two take fixed codes; type 4 uses fixed codes for all
			' three. Since getConversionType only returns these four values, every path assigns
			' all three variables. Example: code 17500 gives type 5, so volume and ullage volume
			' get unit 17500.
			Select Case ResoConvType
				Case 4
					m_VolumeResolution = &H442B
					m_MassResolution = &H473D
					m_VolumeFlowResolution = &H421C

				Case 5
					m_VolumeResolution = m_TempConfigBlock.ConversionUnitClassUnitCode
					m_MassResolution = &H473D
					m_VolumeFlowResolution = &H421C

				Case 6
					m_MassResolution = m_TempConfigBlock.ConversionUnitClassUnitCode
					m_VolumeResolution = &H442B
					m_VolumeFlowResolution = &H421C

				Case 10
					m_VolumeFlowResolution = m_TempConfigBlock.ConversionUnitClassUnitCode
					m_MassResolution = &H473D
					m_VolumeResolution = &H442B
			End Select

			m_MeasurementData = New CMeasurementData

			' Each value is paired with the unit picked above; ullage volume and ullage mass share
			' the volume and mass units.
			m_MeasurementData.SensorValue = m_TempAnalysisBlock.DeviceSensorValue
			m_MeasurementData.SensorValueUnitCode = t_LevelResolution

			m_MeasurementData.LevelValue = m_TempAnalysisBlock.DeviceLevel
			m_MeasurementData.LevelUnitCode = t_LevelResolution

			m_MeasurementData.DistanceValue = m_TempAnalysisBlock.DeviceDistance
			m_MeasurementData.DistanceUnitCode = t_LevelResolution

			m_MeasurementData.ReflectionValue = m_TempAnalysisBlock.DeviceReflection
			' Reflection always gets the same fixed unit code, whatever the config says.
			m_MeasurementData.ReflectionUnitCode = &H39

			m_MeasurementData.LevelLinValue = m_TempAnalysisBlock.DeviceLinLevel
			m_MeasurementData.LevelLinUnitCode = t_LevelResolution
			m_MeasurementData.VolumeValue = m_TempAnalysisBlock.DeviceConvVolume
			m_MeasurementData.VolumeUnitCode = m_VolumeResolution
			m_MeasurementData.MassValue = m_TempAnalysisBlock.DeviceConvMass
			m_MeasurementData.MassUnitCode = m_MassResolution
			m_MeasurementData.DistanceLinValue = m_TempAnalysisBlock.DeviceLinDIstance
			m_MeasurementData.DistanceLinUnitCode = t_LevelResolution
			m_MeasurementData.UllageVolumeValue = m_TempAnalysisBlock.DeviceUllageVolume
			m_MeasurementData.UllageVolumeUnitCode = m_VolumeResolution
			m_MeasurementData.UllageMassValue = m_TempAnalysisBlock.DeviceUllageMass
			m_MeasurementData.UllageMassUnitCode = m_MassResolution
			m_MeasurementData.Current = m_TempAnalysisBlock.DeviceLoopCurrent
			m_MeasurementData.PercentRange = m_TempAnalysisBlock.DevicePercentRange
			m_MeasurementData.SensorTemperature = m_TempAnalysisBlock.DeviceSensorTemperature
			m_MeasurementData.ConverterTemperature = m_TempAnalysisBlock.DeviceConverterTemperature

			'if derived extended data blocks present
			If i < a_ImportFile.ExtendedDataBlocks.Length Then
				' Extended blocks are matched by index; for records without one, VolumeFlow and
				' VolumeFlowUnit are not assigned here.
				Dim m_TempExtendedDataBlock As CRecordingFileExtendedData = a_ImportFile.ExtendedDataBlocks(i)
				'process extended data
				m_MeasurementData.VolumeFlow = m_TempExtendedDataBlock.VolumeFlowValue
				m_MeasurementData.VolumeFlowUnit = m_VolumeFlowResolution
			End If

			m_TempMeasurementData(i) = m_MeasurementData

		Next

		Return m_TempMeasurementData

	End Function

	''' <summary>
	''' Rebuilds spectrum data from each analysis block's byte array, then sets the time signal from
	''' the block's separate TimeSignal field. ConfigurationBlocks(0) is read, so at least one
	''' config block must exist.
	''' </summary>
	Public Function ImportAnalysisSpectrumBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CAnalysisData()
		Dim i As Integer
		Dim m_TempAnalysisData(0 To a_ImportFile.AnalysisDataBlocks.Length - 1) As CAnalysisData
		Dim m_TempConfigBlock As CRecordingFileConfigData

		m_TempConfigBlock = a_ImportFile.ConfigurationBlocks(0)
		For i = 0 To a_ImportFile.AnalysisDataBlocks.Length - 1
			Dim m_TempAnalysisBlock As CRecordingFileAnalysisData

			Dim m_AnalysisData As CAnalysisData
			m_TempAnalysisBlock = a_ImportFile.AnalysisDataBlocks(i)
			m_AnalysisData = New CAnalysisData(m_TempAnalysisBlock.GetByteArrayToWriteToDevice)
			m_AnalysisData.setTimeSignalAsUInt16(m_TempAnalysisBlock.TimeSignal)
			m_TempAnalysisData(i) = m_AnalysisData
		Next
		Return m_TempAnalysisData
	End Function

	''' <summary>
	''' Status is restored from the analysis blocks, where ExportAnalysisSpectrumBlock stored it:
	''' DetailedStatus feeds the constructor and DeviceSpecificStatus restores the command 48 bytes.
	''' </summary>
	Public Function ImportErrorDataFromAnalysisBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CErrorData()
		Dim i As Integer
		Dim m_TempErrorData(0 To a_ImportFile.AnalysisDataBlocks.Length - 1) As CErrorData

		For i = 0 To a_ImportFile.AnalysisDataBlocks.Length - 1
			Dim m_TempAnalysisBlock As CRecordingFileAnalysisData

			Dim m_ErrorData As CErrorData
			m_TempAnalysisBlock = a_ImportFile.AnalysisDataBlocks(i)
			m_ErrorData = New CErrorData(m_TempAnalysisBlock.DetailedStatus)
			m_ErrorData.CMD_48_Bytes_0_to_5 = m_TempAnalysisBlock.DeviceSpecificStatus
			m_TempErrorData(i) = m_ErrorData
		Next
		Return m_TempErrorData
	End Function

	''' <summary>
	''' These analysis-block time stamps become the CTrendData time stamps in Load; the time stamps
	''' of the other block kinds are not read back.
	''' </summary>
	Public Function ImportTimeStampOfAnalysisData(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As DateTime()
		Dim i As Integer
		Dim m_TempTimeStampData(0 To a_ImportFile.AnalysisDataBlocks.Length - 1) As DateTime

		For i = 0 To a_ImportFile.AnalysisDataBlocks.Length - 1
			Dim m_TempAnalysisBlock As CRecordingFileAnalysisData

			m_TempAnalysisBlock = a_ImportFile.AnalysisDataBlocks(i)
			m_TempTimeStampData(i) = m_TempAnalysisBlock.TimeStamp
		Next
		Return m_TempTimeStampData
	End Function

	''' <summary>
	''' Writes one conversion table per record in the range, copying its type, point count and the
	''' measured and linearized distance arrays.
	''' </summary>
	Public Sub ExportConversionTableBlock(ByRef a_DataManager As IDataManagerLoadSave, ByVal StartIndex As Int32, ByVal EndIndex As Int32, ByRef file As COW7400RecordingFileTrend)
		Dim i As Integer
		For i = StartIndex To EndIndex
			Dim m_TempTrendData As CTrendData
			Dim m_ConvTablePointNormed As CConversionTable
			Dim m_conversionTable As CRecordingFileLinTable

			m_TempTrendData = CType(a_DataManager.GetDataByIndex(i), CTrendData)

			m_ConvTablePointNormed = m_TempTrendData.ConversionTableData

			m_conversionTable = New CRecordingFileLinTable(m_ConvTablePointNormed.ConvTableType, m_ConvTablePointNormed.NumberOfPoints, m_ConvTablePointNormed.MeasuredDistance, _
			   m_ConvTablePointNormed.LinearizedDistance)

			m_conversionTable.TimeStamp = m_TempTrendData.TimeStamp
			file.AddConvTable(m_conversionTable)

			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Converts every linearization table of the file in order into a CConversionTable with the
	''' same four fields.
	''' </summary>
	Public Function ImportConversionTableBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_ImportFile As COW7400RecordingFileTrend) As CConversionTable()
		Dim i As Integer
		Dim m_TempConversionTableData(0 To a_ImportFile.LinearizationTables.Length - 1) As CConversionTable

		For i = 0 To a_ImportFile.LinearizationTables.Length - 1
			Dim m_ConvTablePointNormed As CRecordingFileLinTable
			Dim m_conversionTable As CConversionTable

			m_ConvTablePointNormed = a_ImportFile.LinearizationTables(i)

			m_conversionTable = New CConversionTable
			m_conversionTable.ConvTableType = m_ConvTablePointNormed.ConvTableType
			m_conversionTable.NumberOfPoints = m_ConvTablePointNormed.NumberOfPoints
			m_conversionTable.MeasuredDistance = m_ConvTablePointNormed.MeasuredDistance
			m_conversionTable.LinearizedDistance = m_ConvTablePointNormed.LinearizedDistance

			m_TempConversionTableData(i) = m_conversionTable
		Next
		Return m_TempConversionTableData
	End Function

	''' <summary>
	''' Adds one comment block per file, not per record. Its text and time stamp come from record 0
	''' of the whole data manager, so every chunk file gets the same comment. Save only calls this
	''' while at least one record exists, so the current-time branch is not reached from Save.
	''' </summary>
	Private Sub ExportCommentBlock(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_File As COW7400RecordingFileTrend)
		If a_DataManager.GetLatestDataIndex >= 0 Then
			Dim m_TempConfigData As CRecordingFileConfigData = New CRecordingFileConfigData
			Dim m_TempTrendData As CTrendData = CType(a_DataManager.GetDataByIndex(0), CTrendData)

			Dim m_TempCommentData As CRecordingFileCommentData = New CRecordingFileCommentData("Export performed at: " & m_TempTrendData.TimeStamp.ToString) 'dummy to get timestamp of export
			m_TempCommentData.TimeStamp = m_TempTrendData.TimeStamp
			a_File.AddCommentBlock(m_TempCommentData)
		Else
			Dim m_TempCommentData As CRecordingFileCommentData = New CRecordingFileCommentData(System.DateTime.Now.ToString) 'dummy to get timestamp of export
			m_TempCommentData.TimeStamp = System.DateTime.Now
			a_File.AddCommentBlock(m_TempCommentData)
		End If
	End Sub

	''' <summary>
	''' Writes one extended block per record holding only the volume flow as Single; its unit is not
	''' stored and is derived from the config on load.
	''' </summary>
	Private Sub ExportExtendedData(ByRef a_DataManager As IDataManagerLoadSave, ByVal StartIndex As Int32, ByVal EndIndex As Int32, ByRef file As COW7400RecordingFileTrend)
		Dim i As Integer
		For i = StartIndex To EndIndex

			Dim m_TempExtendedData As CRecordingFileExtendedData = New CRecordingFileExtendedData
			Dim m_TempMeasurementData As CMeasurementData
			Dim m_TempTrendData As CTrendData

			m_TempTrendData = CType(a_DataManager.GetDataByIndex(i), CTrendData)
			m_TempMeasurementData = m_TempTrendData.MeasurementValues

			m_TempExtendedData.VolumeFlowValue = CSng(m_TempMeasurementData.VolumeFlow)

			file.AddExtendedDataBlock(m_TempExtendedData)

			Application.DoEvents()
		Next
	End Sub

	''' <summary>
	''' Fills the file header from record 0's header info, so every chunk file of one save gets the
	''' same header. Identification, Description and Comment are blanked first, so a DeviceType
	''' outside 0 to 6 leaves them empty.
	''' </summary>
	Private Sub ExportHeaderInfo(ByRef a_DataManager As IDataManagerLoadSave, ByRef a_File As COW7400RecordingFileTrend)
		Dim m_TempTrendData As CTrendData
		Dim m_HeaderInfo As CHeaderInfo
		a_File.HeaderBlock.Identification = ""
		a_File.HeaderBlock.Description = ""
		a_File.HeaderBlock.Comment = ""

		m_TempTrendData = CType(a_DataManager.GetDataByIndex(0), CTrendData)
		m_HeaderInfo = m_TempTrendData.HeaderInfo

		a_File.HeaderBlock.FirmwareVersion = m_HeaderInfo.FirmWareversion
		a_File.HeaderBlock.SerialNumber = m_HeaderInfo.SerialNumber
		a_File.HeaderBlock.DeviceType = m_HeaderInfo.DeviceType

		' Maps the device type to fixed identification and description texts; type 6 gets an
		' identification but an empty description.
		Select Case m_HeaderInfo.DeviceType
			Case 0
				a_File.HeaderBlock.Identification = "RAD 24G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 24C"
			Case 1
				a_File.HeaderBlock.Identification = "RAD 80G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 80L"
			Case 2
				a_File.HeaderBlock.Identification = "RAD 24G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 24S"

			Case 3
				a_File.HeaderBlock.Identification = "RAD 80G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 80P"

			Case 4
				a_File.HeaderBlock.Identification = "RAD 80G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 80H"

			Case 5
				a_File.HeaderBlock.Identification = "RAD 24G DAT2.00"
				a_File.HeaderBlock.Description = "Senator 24L"
			Case 6
				a_File.HeaderBlock.Identification = "RAD 24G DAT2.00"
				a_File.HeaderBlock.Description = ""
		End Select
	End Sub

	''' <summary>
	''' Copies firmware version, serial number and device type from the file header; after Dispose
	''' it returns a CHeaderInfo with none of these set.
	''' </summary>
	Private Function ImportHeaderInfo(ByRef a_ImportFile As COW7400RecordingFileTrend) As CHeaderInfo
		Dim m_tempHeaderInfo As New CHeaderInfo

		If Not m_disposedValue Then
			m_tempHeaderInfo.FirmWareversion = a_ImportFile.HeaderBlock.FirmwareVersion
			m_tempHeaderInfo.SerialNumber = a_ImportFile.HeaderBlock.SerialNumber
			m_tempHeaderInfo.DeviceType = a_ImportFile.HeaderBlock.DeviceType
		End If
		Return m_tempHeaderInfo
	End Function

	''' <summary>
	''' Does nothing when no dialog is open, so Save and Load can call it on every exit path,
	''' including after an earlier call already closed the dialog.
	''' </summary>
	Private Sub ExitUserInformationControl()
		'Close UserInformationDialog and set to nothing
		If UserInformationDialog IsNot Nothing Then
			UserInformationDialog.StopTimer()
			UserInformationDialog.Close()
			UserInformationDialog = Nothing
		End If
	End Sub

#End Region

#End Region

#Region "ILoadSave implementation"

	''' <summary>
	''' Writes the data manager's records as a series of linked files. With GetLatestDataIndex = -1
	''' the chunk loop does not run and no file is written. Each chunk has its own Try, so a failure
	''' shows a message and the loop moves on to the next chunk.
	''' </summary>
	Sub Save(ByVal a_DataManager As ProcessValueContainer.Interfaces.IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Int32) Implements ProcessValueContainer.Interfaces.ILoadSave.Save

		Dim m_Counter As Integer = 0
		Dim IsAdditionalFileNeeded As Boolean = False

		If Not m_disposedValue Then

			' The progress dialog is shown only when the data manager allows private dialogs;
			' otherwise UserInformationDialog stays Nothing.
			If a_DataManager.PrivateDialogsAllowed Then
				UserInformationDialog = New UserInformation()
				UserInformationDialog.SetHeadlineText(m_Performing_Disk_Operation)
				UserInformationDialog.SetOerationText(m_Performing_Save)
				UserInformationDialog.Show()
				Application.DoEvents()
			End If

			' Example with GetLatestDataIndex = 31000 (31001 records): chunks start at i = 0,
			' 15000 and 30000 and end at 14999, 29999 and 31000.
			For i As Integer = 0 To a_DataManager.GetLatestDataIndex Step MAX_BLOCKS_EACH_FILE
				Dim m_EndIndex As Integer = 0
				' A chunk ends early only when at least one record lies past it. With exactly
				' 15000 records (latest index 14999), 15000 <= 14999 is false, so a single file is
				' written with no consecutive link. With 15001 records, a second file holds only
				' record 15000.
				If ((i + MAX_BLOCKS_EACH_FILE) <= a_DataManager.GetLatestDataIndex) Then
					m_EndIndex = i + MAX_BLOCKS_EACH_FILE - 1
					IsAdditionalFileNeeded = True
				Else
					m_EndIndex = a_DataManager.GetLatestDataIndex
					IsAdditionalFileNeeded = False
				End If

				' Output names come from a_Filename: for run.dat the files are run.dat, run1.dat,
				' run2.dat, and so on in the same directory.
				Dim m_Path As String = System.IO.Path.GetDirectoryName(a_Filename)
				Dim m_FileNameWithoutExtension As String = System.IO.Path.GetFileNameWithoutExtension(a_Filename)
				Dim m_Extension As String = System.IO.Path.GetExtension(a_Filename)

				Dim file As COW7400RecordingFileTrend = Nothing

				Try
					If Not m_disposedValue Then
						' A fresh recording file per chunk; the block kinds are added in a fixed
						' order: header, config, preceding link, conversion tables, empty spectra,
						' analysis, comment, extended data, consecutive link.
						file = New COW7400RecordingFileTrend

						ExportHeaderInfo(a_DataManager, file)
					End If
					Application.DoEvents()

					If Not m_disposedValue Then ExportFullConfigBlock(a_DataManager, i, m_EndIndex, file)
					Application.DoEvents()

					' From the second file on, a preceding link names the file before it. File 1
					' points to the unnumbered first name, later files to the previous number,
					' e.g. run2.dat points to run1.dat.
					If Not m_disposedValue Then
						If m_Counter > 0 Then
							'Add Link
							If (m_Counter = 1) Then
								ExportLinkData(m_FileNameWithoutExtension & m_Extension, "preceding", file)
							Else
								ExportLinkData(m_FileNameWithoutExtension & (m_Counter - 1).ToString & m_Extension, "preceding", file)
							End If
						End If
					End If
					Application.DoEvents()

					If Not m_disposedValue Then ExportConversionTableBlock(a_DataManager, i, m_EndIndex, file)
					Application.DoEvents()

					If Not m_disposedValue Then ExportEmptySpectrumBlock(a_DataManager, i, m_EndIndex, file)
					Application.DoEvents()

					If Not m_disposedValue Then ExportAnalysisSpectrumBlock(a_DataManager, i, m_EndIndex, file)
					Application.DoEvents()

					If Not m_disposedValue Then ExportCommentBlock(a_DataManager, file)
					Application.DoEvents()

					If Not m_disposedValue Then ExportExtendedData(a_DataManager, i, m_EndIndex, file)
					Application.DoEvents()

					' A consecutive link is added only when another chunk follows, so in the
					' 31001-record example run.dat links to run1.dat and run1.dat links to
					' run2.dat.
					If Not m_disposedValue Then
						If (IsAdditionalFileNeeded = True) Then
							ExportLinkData(m_FileNameWithoutExtension & (m_Counter + 1).ToString & m_Extension, "consecutive", file)
						End If
					End If
					Application.DoEvents()

					' The first file goes to a_Filename exactly as given; later ones are rebuilt
					' from its directory, base name, counter and extension.
					If Not m_disposedValue AndAlso file IsNot Nothing Then
						'Save Data
						If (m_Counter = 0) Then
							'Save first file
							file.Save(a_Filename)
						Else
							'Save following files
							file.Save(System.IO.Path.Combine(m_Path, m_FileNameWithoutExtension & m_Counter.ToString & m_Extension))
						End If
					End If
					' Counts files written so far; it drives both the numbered file names and the
					' link targets.
					m_Counter += 1
				Catch ex As Exception
					'Close UserInformationDialog and set to nothing
					ExitUserInformationControl()

					' The message is a fixed English text, not translated through SetLanguage, and
					' the exception is not rethrown.
					MessageBox.Show("Saving analysis data failed.", _
						"Analysis data", _
						MessageBoxButtons.OK, _
						MessageBoxIcon.Error, _
						MessageBoxDefaultButton.Button1)

				End Try

			Next

			Application.DoEvents()

			' The dialog is closed here; the following ExitUserInformationControl call then finds
			' Nothing and returns.
			If UserInformationDialog IsNot Nothing Then
				UserInformationDialog.StopTimer()
				UserInformationDialog.Close()
				UserInformationDialog = Nothing
			End If

			ExitUserInformationControl()

		End If

	End Sub

	''' <summary>
	''' Linear scan with String.Equals, an ordinal and case-sensitive comparison, so two paths
	''' differing only in letter case count as different entries; every element is cast to String.
	''' </summary>
	Private Function ListContainsString(ByRef a_List As ArrayList, ByRef a_String As String) As Boolean
		For Each element As String In a_List
			If a_String.Equals(element) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Clears the data manager, reads the chosen file and every file reachable through its link
	''' blocks, sorts them, converts each block kind into arrays in that order and adds the
	''' resulting CTrendData records in one call. Any exception closes the dialog and shows a fixed
	''' error message.
	''' </summary>
	Sub Load(ByVal a_DataManager As ProcessValueContainer.Interfaces.IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Int32) Implements ProcessValueContainer.Interfaces.ILoadSave.Load
		Dim file As New COW7400RecordingFileTrend
		Dim m_ParseList As System.Collections.ArrayList
		' The arrays start empty rather than Nothing, so the concatenation and length checks below
		' work even when no file contributes blocks.
		Dim AllConfig() As CFullConfiguration = New CFullConfiguration() {}
		Dim AllEmptySpec() As CEmptySpectrumData = New CEmptySpectrumData() {}
		Dim AllConversionTable() As CConversionTable = New CConversionTable() {}
		Dim AllMeasData() As CMeasurementData = New CMeasurementData() {}
		Dim AllAnalysisData() As CAnalysisData = New CAnalysisData() {}
		Dim AllErrorData() As CErrorData = New CErrorData() {}
		Dim AllTimeStampData() As DateTime = New DateTime() {}

		If Not m_disposedValue Then
			If a_DataManager.PrivateDialogsAllowed Then
				UserInformationDialog = New UserInformation()
				UserInformationDialog.SetHeadlineText(m_Performing_Disk_Operation)
				UserInformationDialog.SetOerationText(m_Performing_Load)
				UserInformationDialog.Show()
				Application.DoEvents()
			End If

			Try

				If Not m_disposedValue Then
					' Existing records are removed before any file is read.
					If a_DataManager.GetLatestDataIndex >= 0 Then
						a_DataManager.RemoveAllDataSynchronWithoutPath()
					End If
				End If

				m_ParseList = New System.Collections.ArrayList

				AllConfig = New CFullConfiguration() {}
				AllEmptySpec = New CEmptySpectrumData() {}
				AllConversionTable = New CConversionTable() {}
				AllMeasData = New CMeasurementData() {}
				AllAnalysisData = New CAnalysisData() {}
				AllErrorData = New CErrorData() {}
				AllTimeStampData = New DateTime() {}

				' m_FileList is the queue of paths still to read; m_FilterList holds every path
				' ever queued. Without the filter, files linking to each other would be read
				' repeatedly: run.dat links to run1.dat, which links back to run.dat and on to
				' run2.dat, and run.dat is skipped as already queued.
				Dim m_FileList As New System.Collections.ArrayList
				Dim m_FilterList As New System.Collections.ArrayList
				m_FileList.Add(a_Filename)
				m_FilterList.Add(a_Filename)
				Dim m_Path As String = System.IO.Path.GetDirectoryName(a_Filename)

				While (m_FileList.Count <> 0)

					If Not m_disposedValue Then
						file = New COW7400RecordingFileTrend()
						' Files are read first-in first-out, starting with a_Filename; each loaded
						' file object is kept in m_ParseList.
						file.Load(CStr(m_FileList.Item(0)))

						m_FileList.RemoveAt(0)
						m_ParseList.Add(file)

						'scan for linked files
						For i As Integer = 0 To file.LinkBlocks.Length - 1
							' Link names are resolved against the directory of the first file, so
							' all files of a series must sit beside it.
							Dim m_Link As String = System.IO.Path.Combine(m_Path, file.LinkBlocks(i).Filename)

							If Not ListContainsString(m_FilterList, m_Link) Then
								m_FileList.Add(m_Link)
								m_FilterList.Add(m_Link)
							End If
						Next
					End If

				End While

				If Not m_disposedValue Then
					m_FileList.Clear()
					m_FilterList.Clear()

					'sort files
					m_ParseList.Sort(New COW7400RecordingFileTrendComparer)

					' Each file's arrays are added to the running arrays in sorted file order.
					' Indexes of different block kinds line up across files when each file holds
					' the same number of each per-record block kind, as the files written by Save
					' do.
					For Each timeFile As COW7400RecordingFileTrend In m_ParseList
						Dim UppAllConfig As CFullConfiguration() = ImportFullConfigBlock(a_DataManager, timeFile)
						AllConfig = CByteArrayHelperRecordingFile.ArrCon(Of CFullConfiguration)(AllConfig, UppAllConfig)

						Dim UppAllEmptySpec As CEmptySpectrumData() = ImportEmptySpectrumBlock(a_DataManager, timeFile)
						AllEmptySpec = CByteArrayHelperRecordingFile.ArrCon(Of CEmptySpectrumData)(AllEmptySpec, UppAllEmptySpec)

						Dim UppAllConversionTable As CConversionTable() = ImportConversionTableBlock(a_DataManager, timeFile)
						AllConversionTable = CByteArrayHelperRecordingFile.ArrCon(Of CConversionTable)(AllConversionTable, UppAllConversionTable)

						Dim UppAllMeasData As CMeasurementData() = ImportMeasurementBlock(a_DataManager, timeFile)
						AllMeasData = CByteArrayHelperRecordingFile.ArrCon(Of CMeasurementData)(AllMeasData, UppAllMeasData)

						Dim UppAllAnalysisData As CAnalysisData() = ImportAnalysisSpectrumBlock(a_DataManager, timeFile)
						AllAnalysisData = CByteArrayHelperRecordingFile.ArrCon(Of CAnalysisData)(AllAnalysisData, UppAllAnalysisData)

						Dim UppAllErrorData As CErrorData() = ImportErrorDataFromAnalysisBlock(a_DataManager, timeFile)
						AllErrorData = CByteArrayHelperRecordingFile.ArrCon(Of CErrorData)(AllErrorData, UppAllErrorData)

						Dim UppAllTimeSTampData As DateTime() = ImportTimeStampOfAnalysisData(a_DataManager, timeFile)
						AllTimeStampData = CByteArrayHelperRecordingFile.ArrCon(Of DateTime)(AllTimeStampData, UppAllTimeSTampData)

					Next

					m_ParseList.Clear()
				End If

				' The record count is the longest of the config, empty-spectrum, conversion-table,
				' measurement, analysis and time-stamp arrays. The error array is left out; it
				' always has the analysis array's length. Example: 3 configs and 5 analysis blocks
				' give 5 records.
				Dim m_NumberOfConfigBlocks As Integer = 0

				If Not m_disposedValue And (AllConfig IsNot Nothing) Then
					If AllConfig.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllConfig.Length
					End If
				End If

				If Not m_disposedValue And AllEmptySpec IsNot Nothing Then
					If AllEmptySpec.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllEmptySpec.Length
					End If
				End If

				If Not m_disposedValue And AllConversionTable IsNot Nothing Then
					If AllConversionTable.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllConversionTable.Length
					End If
				End If

				If Not m_disposedValue And AllMeasData IsNot Nothing Then
					If AllMeasData.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllMeasData.Length
					End If
				End If

				If Not m_disposedValue And AllAnalysisData IsNot Nothing Then
					If AllAnalysisData.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllAnalysisData.Length
					End If
				End If

				If Not m_disposedValue And AllTimeStampData IsNot Nothing Then
					If AllTimeStampData.Length > m_NumberOfConfigBlocks Then
						m_NumberOfConfigBlocks = AllTimeStampData.Length
					End If
				End If

				' With no blocks at all the bounds are 0 To -1, so an empty array is passed to
				' AddNewData.
				Dim AllTrendData(0 To m_NumberOfConfigBlocks - 1) As CTrendData
				' These are declared outside the loop, so when an array is shorter than the record
				' count its last element is reused for the remaining records. In the 3-config,
				' 5-record example, records 3 and 4 get config 2. An empty array leaves Nothing in
				' every record.
				Dim m_ConfigData As CFullConfiguration = Nothing
				Dim m_AnalysisData As CAnalysisData = Nothing
				Dim m_TimeStamp As DateTime = Nothing
				Dim m_EmptySpectrumData As CEmptySpectrumData = Nothing
				Dim m_MeasurementData As CMeasurementData = Nothing
				Dim m_ErrorData As CErrorData = Nothing
				Dim m_Conversiontable As CConversionTable = Nothing
				If Not m_disposedValue And AllConfig IsNot Nothing And AllEmptySpec IsNot Nothing And AllConversionTable IsNot Nothing And AllMeasData IsNot Nothing And AllAnalysisData IsNot Nothing And AllTimeStampData IsNot Nothing Then
					Dim m_HeaderInfo As New CHeaderInfo
					' The header comes from file, the last file read while following links, and
					' the same CHeaderInfo object is given to every record.
					If Not m_disposedValue Then m_HeaderInfo = ImportHeaderInfo(file)
					For i As Integer = 0 To m_NumberOfConfigBlocks - 1
						If Not m_disposedValue And AllConfig.Length > i Then m_ConfigData = AllConfig(i)
						If Not m_disposedValue And AllEmptySpec.Length > i Then m_EmptySpectrumData = AllEmptySpec(i)
						If Not m_disposedValue And AllConversionTable.Length > i Then m_Conversiontable = AllConversionTable(i)
						If Not m_disposedValue And AllMeasData.Length > i Then m_MeasurementData = AllMeasData(i)
						If Not m_disposedValue And AllAnalysisData.Length > i Then m_AnalysisData = AllAnalysisData(i)
						If Not m_disposedValue And AllErrorData.Length > i Then m_ErrorData = AllErrorData(i)
						If Not m_disposedValue And AllTimeStampData.Length > i Then m_TimeStamp = AllTimeStampData(i)

						If Not m_disposedValue Then
							' Each record joins the elements with the same index from each array,
							' plus the shared header and the analysis-block time stamp.
							Dim m_TempTrendData As New CTrendData(m_MeasurementData, m_EmptySpectrumData, m_AnalysisData, m_ConfigData, m_Conversiontable, m_HeaderInfo, m_ErrorData, m_TimeStamp)
							AllTrendData(i) = m_TempTrendData
						End If
						Application.DoEvents()
					Next

					' All rebuilt records are handed over in one call after the loop.
					a_DataManager.AddNewData(AllTrendData)

					'Close UserInformationDialog and set to nothing
					ExitUserInformationControl()

				End If

			Catch ex As Exception
				'Close UserInformationDialog and set to nothing
				ExitUserInformationControl()

				' The message is a fixed English text; the exception is not rethrown.
				MessageBox.Show("Loading analysis data failed.", _
					"Analysis data", _
					MessageBoxButtons.OK, _
					MessageBoxIcon.Error, _
					MessageBoxDefaultButton.Button1)
			End Try
		End If

		'Close UserInformationDialog and set to nothing
		ExitUserInformationControl()

	End Sub

#End Region

#Region "IDisposable implementation"
	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Closes a dialog left open by a running Save or Load; calling Dispose again finds the
		' flag already set and does nothing more.
		If Not m_disposedValue Then
			If UserInformationDialog IsNot Nothing Then
				UserInformationDialog.StopTimer()
				UserInformationDialog.Close()
				UserInformationDialog = Nothing
			End If
		End If
		' Setting the flag makes Save, Load and ImportHeaderInfo skip their remaining steps,
		' including steps of an operation still in progress when Dispose runs from a UI event
		' during DoEvents.
		m_disposedValue = True
	End Sub
	''' <summary>
	''' Releases allocated memory.
	''' </summary>
	''' <remarks></remarks>

#Region " IDisposable Support "
	' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		' Tells the runtime not to run a finalizer for this object, since cleanup has already
		' happened.
		GC.SuppressFinalize(Me)
	End Sub
#End Region

#End Region

#Region "properties"
	''' <summary>
	''' Both default paths are the user's Personal (documents) folder.
	''' </summary>
	Public ReadOnly Property LoadDefaultpath() As String Implements ProcessValueContainer.Interfaces.ILoadSave.LoadDefaultpath
		Get
			Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
		End Get
	End Property


	Public ReadOnly Property LoadFilter() As String Implements ProcessValueContainer.Interfaces.ILoadSave.LoadFilter
		Get
			Return ANALYSIS_DATA_FILE_FILTER_LOAD
		End Get
	End Property


	Public ReadOnly Property SaveDefaultpath() As String Implements ProcessValueContainer.Interfaces.ILoadSave.SaveDefaultPath
		Get
			Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
		End Get
	End Property

	Public ReadOnly Property SaveFilter() As String Implements ProcessValueContainer.Interfaces.ILoadSave.SaveFilter
		Get
			Return ANALYSIS_DATA_FILE_FILTER_SAVE
		End Get
	End Property

	''' <summary>
	''' The default extension includes its leading dot, matching the *.dat pattern of the filters.
	''' </summary>
	Public ReadOnly Property DefaultFileType() As String Implements ILoadSave.DefaultFileType
		Get
			Return DEFAULT_FILE_TYPE
		End Get
	End Property

	''' <summary>
	''' Base name offered to the user; Save adds counter digits to it for follow-up files.
	''' </summary>
	Public ReadOnly Property DefaultFileName() As String Implements ILoadSave.DefaultFileName
		Get
			Return DEFAULT_FILE_NAME
		End Get
	End Property

#End Region

#Region "MyAppEnvironment"
	''' <summary>
	''' Private IAppEnvironment implementation whose members return fixed values: Nothing, empty
	''' strings, Idle, not_online, True for private dialogs, "eng" as language and user level 0.
	''' UserDataPath and AppDataPath throw NotImplementedException instead of returning a value.
	''' </summary>
	Private Class MyAppEnvironment
		Implements IAppEnvironment

		Public ReadOnly Property ApplicationRemoteControl() As IApplicationRemoteControl Implements IAppEnvironment.ApplicationRemoteControl
			Get
				Return Nothing

			End Get
		End Property

		Public ReadOnly Property AppPath() As String Implements IAppEnvironment.AppPath
			Get
				' AppPath is the directory of the assembly that contains this class, taken from
				' its Location.
				Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
			End Get
		End Property

		Public ReadOnly Property AppropriateGuiLabel() As String Implements IAppEnvironment.AppropriateGuiLabel
			Get
				Return String.Empty
			End Get
		End Property

		Public ReadOnly Property Communication() As ICommunication Implements IAppEnvironment.Communication
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property CurrentAction() As TCurrentAction Implements IAppEnvironment.CurrentAction
			Get
				Return TCurrentAction.Idle
			End Get
		End Property

		Public Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object Implements IAppEnvironment.GetConfigValue
			Return Nothing
		End Function

		Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IAppEnvironment.GetObjectFromToken
			Return Nothing
		End Function

		Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore Implements IAppEnvironment.GetPropertyStore
			Return Nothing
		End Function

		Public ReadOnly Property Language() As String Implements IAppEnvironment.Language
			Get
				' The language is always "eng", whatever the SetLanguage translator holds.
				Return "eng"
			End Get
		End Property

		Public ReadOnly Property OperationPhase() As TOperationPhase Implements IAppEnvironment.OperationPhase
			Get
				Return TOperationPhase.not_online
			End Get
		End Property

		''' <summary>
		''' Reports private dialogs as enabled.
		''' </summary>
		Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IAppEnvironment.PrivateDialogEnabled
			Get
				Return True
			End Get
		End Property

		Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements IAppEnvironment.ShowMessage
			' Shows nothing and always returns DialogResult.None, so callers never see a button
			' the user pressed.
			Return Windows.Forms.DialogResult.None
		End Function

		Public ReadOnly Property SystemTag() As String Implements IAppEnvironment.SystemTag
			Get
				Return String.Empty
			End Get
		End Property

		''' <summary>
		''' Trace messages of any severity are discarded.
		''' </summary>
		Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity) Implements IAppEnvironment.TraceMessage

		End Sub

		Public ReadOnly Property UserLevel() As Integer Implements IAppEnvironment.UserLevel
			Get
				' Always reports user level 0.
				Return 0
			End Get
		End Property

		Public ReadOnly Property VersionInformationName() As String Implements IAppEnvironment.VersionInformationName
			Get
				Return String.Empty
			End Get
		End Property
		Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IAppEnvironment.GetDictionaryText
			' Every dictionary lookup returns an empty string, whatever the key.
			Return String.Empty
		End Function

		Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements IAppEnvironment.GetRawTable
			Return Nothing
		End Function

		Public ReadOnly Property UserDataPath() As String Implements IAppEnvironment.UserDataPath
			Get
				' Reading this property always throws NotImplementedException, as does AppDataPath
				' below.
				Throw New NotImplementedException
			End Get
		End Property

		Public ReadOnly Property AppDataPath() As String Implements IAppEnvironment.AppDataPath
			Get
				Throw New NotImplementedException
			End Get
		End Property

	End Class
#End Region
End Class
#End Region
