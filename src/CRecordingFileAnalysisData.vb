' Holds one spectrum-record block and converts it between three byte layouts. The first
' constructor reads a file block at fixed absolute offsets. SetDataPortion rebuilds the data
' portion that GetBlockData returns. The second constructor reads the device block-transfer
' layout, and GetByteArrayToWriteToDevice writes it. Every path goes through the same private
' members, which are the shared state joining a read in one layout to a write in another. The
' device layout differs from the file layout in three ways: the analysis fields are shifted down
' by 206 bytes, the byte order inside each value is reversed, and a compressed spectrum replaces
' 1024 plain lines.
Option Explicit On
Option Strict On


Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.CByteArrayHelperRecordingFile

''' <summary>
''' A spectrum record carried as a CRecordingFileBlock: 14 Single values, six raw status bytes,
''' detailed status words, 72 bytes of analysis parameters, a 1024-line spectrum and an optional
''' 2048-sample time signal.
''' </summary>
Public Class CRecordingFileAnalysisData : Inherits CRecordingFileBlock

#Region " Constants "

    ''' <summary>
    ''' Six raw bytes at file offsets 72 to 77, which is why the detailed status starts at 78.
    ''' </summary>
    Const DEVICE_SPECIFIC_STATUS_CMD_48_SIZE As Integer = 6
    ''' <summary>
    ''' Bytes of the individual analysis parameters: 278 - 206 = 72, which is also the
    ''' block-transfer offset of the reserved area.
    ''' </summary>
    Const ANALYSIS_ALL_INIDIVIDUAL_PARAMETER_SIZE As Integer = 72
    ''' <summary>
    ''' Size of the reserved area after the individual parameters: 334 - 278 = 56. Both serializers
    ''' emit 56 zero bytes here, and in the block-transfer layout the same gap is 128 - 72.
    ''' </summary>
    Const ANALYSIS_ALL_RESERVED_PARAMETER_SIZE As Integer = 56
    ''' <summary>
    ''' 32 Int32 values of 4 bytes each, so the detailed status spans file offsets 78 to 205.
    ''' </summary>
    Const DETAILED_STATUS_SIZE As Integer = 128
    Const DETAILED_STATUS_VALUES As Integer = 32

    ''' <summary>
    ''' File offsets here are absolute positions in the whole block array given to the first
    ''' constructor, and the first data field sits at 16. SetDataPortion writes the same fields from
    ''' position 0 of the data portion, so GetBlockData lines up with these offsets when the header
    ''' from GetBlockHeader is 16 bytes long.
    ''' </summary>
    Const DATA_SECTION_START_INDEX As Integer = 16
    ''' <summary>
    ''' Fourteen Single values at 4-byte steps from 16 up to 68, read and written in this same
    ''' order.
    ''' </summary>
    Const DEVICE_SENSOR_VALUE As Integer = 16
    Const DEVICE_LEVEL As Integer = 20
    Const DEVICE_DISTANCE As Integer = 24
    Const DEVICE_REFLECTION As Integer = 28
    Const DEVICE_LIN_LEVEL As Integer = 32
    Const DEVICE_CONV_VOLUME As Integer = 36
    Const DEVICE_CONV_MASS As Integer = 40
    Const DEVICE_LIN_DISTANCE As Integer = 44
    Const DEVICE_ULLAGE_VOLUME As Integer = 48
    Const DEVICE_ULLAGE_MASS As Integer = 52
    Const DEVICE_LOOP_CURRENT As Integer = 56
    Const DEVICE_PERCENT_RANGE As Integer = 60
    Const DEVICE_SENSOR_TEMPERATURE As Integer = 64
    Const DEVICE_CONVERTER_TEMPERATURE As Integer = 68
    ''' <summary>
    ''' Follows the last Single: 68 + 4 = 72.
    ''' </summary>
    Const DEVICE_SPECIFIC_STATUS As Integer = 72
    ''' <summary>
    ''' 72 + 6 = 78.
    ''' </summary>
    Const DETAILED_STATUS_START_INDEX As Integer = 78

    ''' <summary>
    ''' 78 + 128 = 206, the file offset where the analysis block begins. Each
    ''' ANALYSE_SPECTRUM_*_OFFSET below equals this start plus the matching block-transfer offset.
    ''' </summary>
    Const ANALYSE_START_INDEX As Integer = DETAILED_STATUS_START_INDEX + DETAILED_STATUS_SIZE
    ''' <summary>
    ''' The first analysis field sits exactly at ANALYSE_START_INDEX. The size noted after each
    ''' constant gives the gap to the next one, e.g. the Unsigned32 amplitude at 228 pushes the next
    ''' field to 232.
    ''' </summary>
    Const ANALYSE_SPECTRUM_SIZE_OF_THE_COMPLETE_ANALYSIS_DATA_BLOCK_OFFSET As Integer = 206
    'Unsigned16, [Bytes]</li>
    Const ANALYSE_SPECTRUM_SEARCH_RANGE_START_INDEX_OFFSET As Integer = 208
    'e.g. 200 (integer)</li>
    Const ANALYSE_SPECTRUM_SEARCH_RANGE_END_INDEX_OFFSET As Integer = 210
    'e.g. 2000 (integer)</li>
    Const ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_START_INDEX_OFFSET As Integer = 212
    'e.g. 200 (integer)</li>
    Const ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_END_INDEX_OFFSET As Integer = 214
    'e.g. 2000 (integer)</li>
    Const ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_START_INDEX_OFFSET As Integer = 216
    'e.g. 200 (integer)</li>
    Const ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_END_INDEX_OFFSET As Integer = 218
    'e.g. 2000 (integer)</li>
    Const ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_START_INDEX_OFFSET As Integer = 220
    'e.g. 200 (integer)</li>
    Const ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_END_INDEX_OFFSET As Integer = 222
    'e.g. 2000 (integer)</li>
    Const ANALYSE_SPECTRUM_BLOCK_DISTANCE_OFFSET As Integer = 224
    'e.g. 2000 (integer)</li>
    Const ANALYSE_SPECTRUM_MAXIMUM_PEAK_INDEX_OFFSET As Integer = 226
    'Unsigned16, [Index]</li>
    Const ANALYSE_SPECTRUM_MAXIMUM_PEAK_AMPLITUDE_OFFSET As Integer = 228
    'Unsigned32, [uV]</li>
    Const ANALYSE_SPECTRUM_LAST_EVALUATED_PEAK_INDEX_OFFSET As Integer = 232
    'Single, [Index]</li>
    Const ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_INDEX_OFFSET As Integer = 236
    'Unsigned16, [Index]</li>
    Const ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_AMPLITUDE_OFFSET As Integer = 238
    'Unsigned32, [uV]</li>
    Const ANALYSE_SPECTRUM_TBF_LAST_EVALUATED_PEAK_INDEX_OFFSET As Integer = 242
    'Single, [Index]</li>
    Const ANALYSE_SPECTRUM_THRESHOLD_UPPER_RANGE_OFFSET As Integer = 246
    'Integer32</li>
    Const ANALYSE_SPECTRUM_THRESHOLD_BOTTOM_RANGE_OFFSET As Integer = 250
    'Integer32</li>
    Const ANALYSE_SPECTRUM_CONVERSION_FACTOR_OFFSET As Integer = 254
    'Unsigned32</li>
    Const ANALYSE_SPECTRUM_CENTER_MIDDLE_FREQUENCY_OFFSET As Integer = 258
    'Single, [kHz]</li>
    Const ANALYSE_SPECTRUM_SENSOR_TEMPERATURE_OFFSET As Integer = 262
    'Single, [°C]</li>
    Const ANALYSE_SPECTRUM_INNER_DIAMETER_OF_EXTENSION_OFFSET As Integer = 266
    'Single, [mm]</li>
    Const ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_FACTOR_OFFSET As Integer = 270
    'Single, [mm/Index] or [m/Index]</li>
    Const ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_OFFSET_OFFSET As Integer = 274
    'Single, [mm] or [m]</li>
    Const ANALYSE_SPECTRUM_RESERVED_OFFSET As Integer = 278
    'Unsigned32 x 14, This area is reserved for future use.</li>
    'This is absolutly NOT true. For WM device this area at least will be used.
    Const ANALYSE_SPECTRUM_SPECTRUM_DATA_OFFSET As Integer = 334
    'Unsigned32 x SpectrumPoints</li>


    Const ANALYSE_SPECTRUM_SIZE_OF_THE_COMPLETE_ANALYSIS_DATA_BLOCK_BLOCKTRANSFER_OFFSET As Integer = 0
    ''' <summary>
    ''' Block-transfer offsets are the file offsets minus 206, e.g. 208 - 206 = 2 and 334 - 206 =
    ''' 128, so the device layout is the analysis block alone, starting at position 0.
    ''' </summary>
    Const ANALYSE_SPECTRUM_SEARCH_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET As Integer = 2
    Const ANALYSE_SPECTRUM_SEARCH_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET As Integer = 4
    Const ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET As Integer = 6
    Const ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET As Integer = 8
    Const ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET As Integer = 10
    Const ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET As Integer = 12
    Const ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET As Integer = 14
    Const ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET As Integer = 16
    Const ANALYSE_SPECTRUM_BLOCK_DISTANCE_BLOCKTRANSFER_OFFSET As Integer = 18
    Const ANALYSE_SPECTRUM_MAXIMUM_PEAK_INDEX_BLOCKTRANSFER_OFFSET As Integer = 20
    Const ANALYSE_SPECTRUM_MAXIMUM_PEAK_AMPLITUDE_BLOCKTRANSFER_OFFSET As Integer = 22
    Const ANALYSE_SPECTRUM_LAST_EVALUATED_PEAK_INDEX_BLOCKTRANSFER_OFFSET As Integer = 26
    Const ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_INDEX_BLOCKTRANSFER_OFFSET As Integer = 30
    Const ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_AMPLITUDE_BLOCKTRANSFER_OFFSET As Integer = 32
    Const ANALYSE_SPECTRUM_TBF_LAST_EVALUATED_PEAK_INDEX_BLOCKTRANSFER_OFFSET As Integer = 36
    Const ANALYSE_SPECTRUM_THRESHOLD_UPPER_RANGE_BLOCKTRANSFER_OFFSET As Integer = 40
    Const ANALYSE_SPECTRUM_THRESHOLD_BOTTOM_RANGE_BLOCKTRANSFER_OFFSET As Integer = 44
    Const ANALYSE_SPECTRUM_CONVERSION_FACTOR_BLOCKTRANSFER_OFFSET As Integer = 48
    Const ANALYSE_SPECTRUM_CENTER_MIDDLE_FREQUENCY_BLOCKTRANSFER_OFFSET As Integer = 52
    Const ANALYSE_SPECTRUM_SENSOR_TEMPERATURE_BLOCKTRANSFER_OFFSET As Integer = 56
    Const ANALYSE_SPECTRUM_INNER_DIAMETER_OF_EXTENSION_BLOCKTRANSFER_OFFSET As Integer = 60
    Const ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_FACTOR_BLOCKTRANSFER_OFFSET As Integer = 64
    Const ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_OFFSET_BLOCKTRANSFER_OFFSET As Integer = 68
    Const ANALYSE_SPECTRUM_RESERVED_BLOCKTRANSFER_OFFSET As Integer = 72
    ''' <summary>
    ''' The compressed spectrum runs from 128 to the end of the device array and has no fixed
    ''' length.
    ''' </summary>
    Const ANALYSE_SPECTRUM_SPECTRUM_DATA_BLOCKTRANSFER_OFFSET As Integer = 128


    ''' <summary>
    ''' Equals the number of bytes before the detailed status: 16 + 14 * 4 + 6 = 78.
    ''' </summary>
    Const ALL_BYTES_EXCEPT_ANALYSIS_BLOCK_AND_TIME_SIGNAL_SIZE As Integer = 78

    Const BYTE_SIZE As Integer = 1
    Const SINGLE_VALUE_SIZE As Integer = 4
    Const INTEGER32_VALUE_SIZE As Integer = 4
    Const UINT32_VALUE_SIZE As Integer = 4
    Const UINT16_VALUE_SIZE As Integer = 2

    ''' <summary>
    ''' Number of UInt32 spectrum lines: 4096 bytes in the file layout, from offset 334 to 4429.
    ''' </summary>
    Const SPECTRUM_DATA_SIZE As Integer = 1024
    ''' <summary>
    ''' Number of UInt16 time-signal samples: 4096 bytes, from offset 4430 to 8525.
    ''' </summary>
    Const TIME_SIGNAL_DATA_SIZE As Integer = 2048

#End Region ' Constants 

#Region " Members "

    ''' <summary>
    ''' The fields below are the shared state. Each constructor fills them, and SetDataPortion and
    ''' GetByteArrayToWriteToDevice read them in a fixed order that must match the offset constants.
    ''' </summary>
    Dim m_DeviceSensorValue As Single
    Dim m_DeviceLevel As Single
    Dim m_DeviceDistance As Single
    Dim m_DeviceReflection As Single
    Dim m_DeviceLinLevel As Single
    Dim m_DeviceConvVolume As Single
    Dim m_DeviceConvMass As Single
    Dim m_DeviceLinDistance As Single
    Dim m_DeviceUllageVolume As Single
    Dim m_DeviceUllageMass As Single
    Dim m_DeviceLoopCurrent As Single
    Dim m_DevicePercentRange As Single
    Dim m_DeviceSensorTemperature As Single
    Dim m_DeviceConverterTemperature As Single
    ''' <summary>
    ''' The raw six bytes from file offset 72; this class passes them through without interpreting
    ''' them.
    ''' </summary>
    Dim m_DeviceSpecificStatus As Byte()

    ''' <summary>
    ''' Stored and written back unchanged; neither serializer recomputes it from the actual spectrum
    ''' or compressed length.
    ''' </summary>
    Dim m_SizeOfCompleteAnalysisDataBlock As UInt16
    Dim m_SearchRangeStartIndex As UInt16
    Dim m_SearchRangeEndIndex As UInt16
    Dim m_PlausibilityRangeStartIndex As UInt16
    Dim m_PlausibilityRangeEndIndex As UInt16
    Dim m_TankBottomRangeStartIndex As UInt16
    Dim m_TankBottomRangeEndIndex As UInt16
    Dim m_TBF_PlausibilityRangeStartIndex As UInt16
    Dim m_TBF_PlausibilityRangeEndIndex As UInt16
    Dim m_BlockDistance As UInt16
    Dim m_MaxPeakIndex As UInt16
    Dim m_MaximumPeakAmplitude As UInt32
    ''' <summary>
    ''' A Single, while the neighbouring peak index is UInt16; the two TBF fields further down use
    ''' the same pair of types.
    ''' </summary>
    Dim m_LastEvaluatedPeakIndex As Single
    Dim m_TBF_MaximumPeakIndex As UInt16
    Dim m_TBF_MaximumPeakAmplitude As UInt32
    Dim m_TBF_LastEvaluatedPeakIndex As Single
    Dim m_ThresholdUpperRange As UInt32
    Dim m_ThresholdBottomRange As UInt32
    ''' <summary>
    ''' Read as Single by both constructors and taking 4 bytes in each layout.
    ''' </summary>
    Dim m_ConversionFactor As Single

    Dim m_CenterMiddleFrequency As Single
    Dim m_SensorTemperature As Single
    Dim m_InnerDiameterOfExtension As Single
    Dim m_DeviceCalculatedConversionFactor As Single
    Dim m_DeviceCalculatedConversionOffset As Single

    ''' <summary>
    ''' Starts empty, not Nothing. If no compressed spectrum arrives, Length stays 0, so the
    ''' device serializer skips the spectrum and the file serializer writes zero lines, without
    ''' a null check.
    ''' </summary>
    Dim m_SpectrumLines As UInt32() = New UInt32() {}

    ''' <summary>
    ''' Set to Nothing by the first constructor when the block is too short for a time signal, or by
    ''' the second when it is given Nothing; SetDataPortion then writes no samples.
    ''' </summary>
    Dim m_TimeSignal As UInt16() = New UInt16() {}

    ''' <summary>
    ''' Holds 32 values in the file layout. The second constructor takes whatever array it is given
    ''' and SetDataPortion writes every entry, so a different count shifts every later field.
    ''' </summary>
    Dim m_DetailedStatus As Integer() = New Integer() {}

#End Region ' Members 

#Region "Construction"

    ''' <summary>
    ''' Parses a block read from a recording file, with all offsets absolute in a_ByteArray. The
    ''' reads of fixed fields and spectrum reach offset 4429, so a shorter array does not hold them
    ''' all. The base constructor runs first, which makes BlockSize available for the time-signal
    ''' test further down.
    ''' </summary>
    Public Sub New(ByVal a_ByteArray As Byte())
        MyBase.New(a_ByteArray)

        ' Each value is 4 bytes converted by the imported helper with no byte reversal, unlike the
        ' device path in the second constructor.
        m_DeviceSensorValue = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_SENSOR_VALUE, SINGLE_VALUE_SIZE))
        m_DeviceLevel = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_LEVEL, SINGLE_VALUE_SIZE))
        m_DeviceDistance = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_DISTANCE, SINGLE_VALUE_SIZE))
        m_DeviceReflection = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_REFLECTION, SINGLE_VALUE_SIZE))
        m_DeviceLinLevel = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_LIN_LEVEL, SINGLE_VALUE_SIZE))
        m_DeviceConvVolume = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_CONV_VOLUME, SINGLE_VALUE_SIZE))
        m_DeviceConvMass = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_CONV_MASS, SINGLE_VALUE_SIZE))
        m_DeviceLinDistance = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_LIN_DISTANCE, SINGLE_VALUE_SIZE))
        m_DeviceUllageVolume = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_ULLAGE_VOLUME, SINGLE_VALUE_SIZE))
        m_DeviceUllageMass = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_ULLAGE_MASS, SINGLE_VALUE_SIZE))
        m_DeviceLoopCurrent = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_LOOP_CURRENT, SINGLE_VALUE_SIZE))
        m_DevicePercentRange = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_PERCENT_RANGE, SINGLE_VALUE_SIZE))
        m_DeviceSensorTemperature = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_SENSOR_TEMPERATURE, SINGLE_VALUE_SIZE))
        m_DeviceConverterTemperature = ByteArrayToSingle(GetSubArray(a_ByteArray, DEVICE_CONVERTER_TEMPERATURE, SINGLE_VALUE_SIZE))
        m_DeviceSpecificStatus = GetSubArray(a_ByteArray, DEVICE_SPECIFIC_STATUS, DEVICE_SPECIFIC_STATUS_CMD_48_SIZE)


        ' Grows the initially empty array to 32 entries; Preserve has nothing to keep here.
        ReDim Preserve m_DetailedStatus(DETAILED_STATUS_VALUES - 1)
        For Index = 0 To DETAILED_STATUS_VALUES - 1
            ' Value i comes from 78 + 4 * i, e.g. value 31 comes from 202 to 205, the last bytes
            ' before the analysis block.
            m_DetailedStatus(Index) = ByteArrayToInt32(GetSubArray(a_ByteArray, DETAILED_STATUS_START_INDEX + Index * INTEGER32_VALUE_SIZE, INTEGER32_VALUE_SIZE))
        Next

        ' This stored size is kept as is. The time signal is looked for after the expanded
        ' 4096-byte spectrum below.
        m_SizeOfCompleteAnalysisDataBlock = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SIZE_OF_THE_COMPLETE_ANALYSIS_DATA_BLOCK_OFFSET, UINT16_VALUE_SIZE))
        m_SearchRangeStartIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SEARCH_RANGE_START_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_SearchRangeEndIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SEARCH_RANGE_END_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_PlausibilityRangeStartIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_START_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_PlausibilityRangeEndIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_END_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_TankBottomRangeStartIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_START_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_TankBottomRangeEndIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_END_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_TBF_PlausibilityRangeStartIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_START_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_TBF_PlausibilityRangeEndIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_END_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_BlockDistance = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_BLOCK_DISTANCE_OFFSET, UINT16_VALUE_SIZE))
        m_MaxPeakIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_MAXIMUM_PEAK_INDEX_OFFSET, UINT16_VALUE_SIZE))
        ' The amplitude is 4 bytes, so the following field starts at 232, not 230.
        m_MaximumPeakAmplitude = ByteArrayToUInt32(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_MAXIMUM_PEAK_AMPLITUDE_OFFSET, UINT32_VALUE_SIZE))
        m_LastEvaluatedPeakIndex = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_LAST_EVALUATED_PEAK_INDEX_OFFSET, SINGLE_VALUE_SIZE))
        m_TBF_MaximumPeakIndex = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_INDEX_OFFSET, UINT16_VALUE_SIZE))
        m_TBF_MaximumPeakAmplitude = ByteArrayToUInt32(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_AMPLITUDE_OFFSET, UINT32_VALUE_SIZE))
        m_TBF_LastEvaluatedPeakIndex = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_TBF_LAST_EVALUATED_PEAK_INDEX_OFFSET, SINGLE_VALUE_SIZE))
        m_ThresholdUpperRange = ByteArrayToUInt32(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_THRESHOLD_UPPER_RANGE_OFFSET, UINT32_VALUE_SIZE))
        m_ThresholdBottomRange = ByteArrayToUInt32(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_THRESHOLD_BOTTOM_RANGE_OFFSET, UINT32_VALUE_SIZE))
        m_ConversionFactor = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_CONVERSION_FACTOR_OFFSET, SINGLE_VALUE_SIZE))

        m_CenterMiddleFrequency = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_CENTER_MIDDLE_FREQUENCY_OFFSET, SINGLE_VALUE_SIZE))
        m_SensorTemperature = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SENSOR_TEMPERATURE_OFFSET, SINGLE_VALUE_SIZE))
        m_InnerDiameterOfExtension = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_INNER_DIAMETER_OF_EXTENSION_OFFSET, SINGLE_VALUE_SIZE))
        m_DeviceCalculatedConversionFactor = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_FACTOR_OFFSET, SINGLE_VALUE_SIZE))
        m_DeviceCalculatedConversionOffset = ByteArrayToSingle(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_OFFSET_OFFSET, SINGLE_VALUE_SIZE))

        ' Always 1024 lines, read from fixed offsets whatever else the block holds.
        ReDim Preserve m_SpectrumLines(SPECTRUM_DATA_SIZE - 1)
        For Index = 0 To SPECTRUM_DATA_SIZE - 1
            m_SpectrumLines(Index) = ByteArrayToUInt32(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SPECTRUM_DATA_OFFSET + Index * UINT32_VALUE_SIZE, UINT32_VALUE_SIZE))
        Next

        'Only if we recorded time signal data and are not comming from the instrument buffer
        If (BlockSize >= (ANALYSE_SPECTRUM_SPECTRUM_DATA_OFFSET + SPECTRUM_DATA_SIZE * UINT32_VALUE_SIZE + (TIME_SIGNAL_DATA_SIZE * UINT16_VALUE_SIZE))) Then
            ' Sized to 2048 only after the length test passes, so a block between 4430 and 8525
            ' bytes long gets Nothing rather than a partial signal.
            ReDim Preserve m_TimeSignal(TIME_SIGNAL_DATA_SIZE - 1)
            For Index = 0 To TIME_SIGNAL_DATA_SIZE - 1
                ' Sample i is at 334 + 4096 + 2 * i, so the first sample is at 4430, and the
                ' test above needs BlockSize of at least 4430 + 4096 = 8526.
                m_TimeSignal(Index) = ByteArrayToUInt16(GetSubArray(a_ByteArray, ANALYSE_SPECTRUM_SPECTRUM_DATA_OFFSET + SPECTRUM_DATA_SIZE * UINT32_VALUE_SIZE + Index * UINT16_VALUE_SIZE, UINT16_VALUE_SIZE))
            Next
        Else
            ' Replaces the empty initial array with Nothing, so callers of TimeSignal must handle
            ' Nothing as well as data.
            m_TimeSignal = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds a block from device values. The analysis block and compressed spectrum arrive in
    ''' a_ByteArrayAnalysisSpectrumData in the block-transfer layout, and every other field is
    ''' passed in. It ends by calling SetDataPortion, so the record can go to a file through
    ''' GetBlockData straight away.
    ''' </summary>
    Public Sub New(ByVal a_ByteArrayAnalysisSpectrumData As Byte(), ByVal a_DeviceSensorValue As Single, ByVal a_DeviceLevel As Single, ByVal a_DeviceDistance As Single, _
                   ByVal a_DeviceReflection As Single, ByVal a_DeviceLinLevel As Single, ByVal a_DeviceConvVolume As Single, ByVal a_DeviceConvMass As Single, _
                   ByVal a_DeviceLinDistance As Single, ByVal a_DeviceUllageVolume As Single, ByVal a_DeviceUllageMass As Single, ByVal a_DeviceLoopCurrent As Single, _
                   ByVal a_DevicePercentRange As Single, ByVal a_DeviceSensorTemperature As Single, ByVal a_DeviceConverterTemperature As Single, ByVal a_DeviceSpecificStatus As Byte(), _
                   ByVal a_TimeSignal As UInt16(), ByVal a_DetailedStatus As Integer())


        ' No byte array goes to the base class here, so the block id is set explicitly to mark the
        ' record as a spectrum record.
        Me.BlockId = RecordingFileBlockID.SpectrumRecord


        ' Measurement values are taken straight from the caller, with no byte conversion, unlike
        ' the analysis fields read below.
        m_DeviceSensorValue = a_DeviceSensorValue
        m_DeviceLevel = a_DeviceLevel
        m_DeviceDistance = a_DeviceDistance
        m_DeviceReflection = a_DeviceReflection
        m_DeviceLinLevel = a_DeviceLinLevel
        m_DeviceConvVolume = a_DeviceConvVolume
        m_DeviceConvMass = a_DeviceConvMass
        m_DeviceLinDistance = a_DeviceLinDistance
        m_DeviceUllageVolume = a_DeviceUllageVolume
        m_DeviceUllageMass = a_DeviceUllageMass
        m_DeviceLoopCurrent = a_DeviceLoopCurrent
        m_DevicePercentRange = a_DevicePercentRange
        m_DeviceSensorTemperature = a_DeviceSensorTemperature
        m_DeviceConverterTemperature = a_DeviceConverterTemperature

        ' Keeps the very array the caller passed, so a later change the caller makes to it also
        ' shows through DeviceSpecificStatus.
        m_DeviceSpecificStatus = a_DeviceSpecificStatus


        ' Each field is taken at its block-transfer offset, and its bytes are reversed before
        ' conversion because the device order is the opposite of the order the helper conversions
        ' use. GetByteArrayToWriteToDevice reverses again on output.
        m_SizeOfCompleteAnalysisDataBlock = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_SIZE_OF_THE_COMPLETE_ANALYSIS_DATA_BLOCK_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_SearchRangeStartIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_SEARCH_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_SearchRangeEndIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_SEARCH_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_PlausibilityRangeStartIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_PlausibilityRangeEndIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_PLAUSIBILITY_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_TankBottomRangeStartIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_TankBottomRangeEndIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TANK_BOTTOM_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_TBF_PlausibilityRangeStartIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_START_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_TBF_PlausibilityRangeEndIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TBF_PLAUSIBILITY_RANGE_END_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_BlockDistance = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_BLOCK_DISTANCE_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_MaxPeakIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_MAXIMUM_PEAK_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_MaximumPeakAmplitude = ByteArrayToUInt32(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_MAXIMUM_PEAK_AMPLITUDE_BLOCKTRANSFER_OFFSET, UINT32_VALUE_SIZE)))
        m_LastEvaluatedPeakIndex = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_LAST_EVALUATED_PEAK_INDEX_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_TBF_MaximumPeakIndex = ByteArrayToUInt16(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_INDEX_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
        m_TBF_MaximumPeakAmplitude = ByteArrayToUInt32(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TBF_MAXIMUM_PEAK_AMPLITUDE_BLOCKTRANSFER_OFFSET, UINT32_VALUE_SIZE)))
        m_TBF_LastEvaluatedPeakIndex = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_TBF_LAST_EVALUATED_PEAK_INDEX_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_ThresholdUpperRange = ByteArrayToUInt32(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_THRESHOLD_UPPER_RANGE_BLOCKTRANSFER_OFFSET, UINT32_VALUE_SIZE)))
        m_ThresholdBottomRange = ByteArrayToUInt32(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_THRESHOLD_BOTTOM_RANGE_BLOCKTRANSFER_OFFSET, UINT32_VALUE_SIZE)))
        ' Read with UINT32_VALUE_SIZE, which is 4 like SINGLE_VALUE_SIZE, so the same bytes are
        ' taken.
        m_ConversionFactor = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_CONVERSION_FACTOR_BLOCKTRANSFER_OFFSET, UINT32_VALUE_SIZE)))

        m_CenterMiddleFrequency = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_CENTER_MIDDLE_FREQUENCY_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_SensorTemperature = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_SENSOR_TEMPERATURE_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_InnerDiameterOfExtension = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_INNER_DIAMETER_OF_EXTENSION_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_DeviceCalculatedConversionFactor = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_FACTOR_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
        m_DeviceCalculatedConversionOffset = ByteArrayToSingle(ReverseArray(GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_DEVICE_CALCULATED_CONVERSION_OFFSET_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))

        ' From the Analysis Spectrum Data start from offset 128
        ' to address compressed spectrum data until last of the
        ' analysis data.

        If ((a_ByteArrayAnalysisSpectrumData.Length - ANALYSE_SPECTRUM_SPECTRUM_DATA_BLOCKTRANSFER_OFFSET) > 0) Then
            ' Takes everything after the 128-byte parameter area, e.g. a 300-byte array yields 172
            ' compressed bytes. With 128 bytes or fewer the test above fails and the spectrum
            ' stays the empty initial array.
            Dim l_CompressedSpectrumData As Byte() = GetSubArray(a_ByteArrayAnalysisSpectrumData, ANALYSE_SPECTRUM_SPECTRUM_DATA_BLOCKTRANSFER_OFFSET, a_ByteArrayAnalysisSpectrumData.Length - ANALYSE_SPECTRUM_SPECTRUM_DATA_BLOCKTRANSFER_OFFSET)

            If Not l_CompressedSpectrumData Is Nothing AndAlso l_CompressedSpectrumData.Length > 0 Then
                ' ReDim without Preserve gives 1024 zeroed lines for the decompressor to fill; any
                ' line it does not write stays zero.
                ReDim m_SpectrumLines(SPECTRUM_DATA_SIZE - 1)
                SimpleHelpFunctions.DecompressSpectrumLines(m_SpectrumLines, l_CompressedSpectrumData)
            End If

        End If

        ' Must not be Nothing, since SetDataPortion reads its Length. An empty array writes no
        ' detailed status and moves every later field 128 bytes forward.
        m_DetailedStatus = a_DetailedStatus


        ' May be Nothing, in which case SetDataPortion writes no samples.
        m_TimeSignal = a_TimeSignal

        ' Runs last so it sees every member set above; calling it earlier would serialize default
        ' values.
        SetDataPortion()

    End Sub

    ''' <summary>
    ''' Reverses the given array in place and returns the same reference, so the argument itself is
    ''' changed. Within this class it is given only results of GetSubArray or of the ToByteArray
    ''' conversions.
    ''' </summary>
    Private Function ReverseArray(ByVal a_Array As Byte()) As Byte()

        Array.Reverse(a_Array)

        Return a_Array
    End Function

    Public ReadOnly Property DeviceSensorValue As Single
        Get
            Return m_DeviceSensorValue
        End Get
    End Property

    Public ReadOnly Property DeviceLevel As Single
        Get
            Return m_DeviceLevel
        End Get
    End Property

    Public ReadOnly Property DeviceDistance As Single
        Get
            Return m_DeviceDistance
        End Get
    End Property

    Public ReadOnly Property DeviceReflection As Single
        Get
            Return m_DeviceReflection
        End Get
    End Property

    Public ReadOnly Property DeviceLinLevel As Single
        Get
            Return m_DeviceLinLevel
        End Get
    End Property

    Public ReadOnly Property DeviceConvVolume As Single
        Get
            Return m_DeviceConvVolume
        End Get
    End Property

    Public ReadOnly Property DeviceConvMass As Single
        Get
            Return m_DeviceConvMass
        End Get
    End Property

    Public ReadOnly Property DeviceLinDIstance As Single
        Get
            Return m_DeviceLinDistance
        End Get
    End Property

    Public ReadOnly Property DeviceUllageVolume As Single
        Get
            Return m_DeviceUllageVolume
        End Get
    End Property

    Public ReadOnly Property DeviceUllageMass As Single
        Get
            Return m_DeviceUllageMass
        End Get
    End Property

    Public ReadOnly Property DeviceLoopCurrent As Single
        Get
            Return m_DeviceLoopCurrent
        End Get
    End Property

    Public ReadOnly Property DevicePercentRange As Single
        Get
            Return m_DevicePercentRange
        End Get
    End Property

    Public ReadOnly Property DeviceSensorTemperature As Single
        Get
            Return m_DeviceSensorTemperature
        End Get
    End Property

    Public ReadOnly Property DeviceConverterTemperature As Single
        Get
            Return m_DeviceConverterTemperature
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored array itself, six bytes when read from a file.
    ''' </summary>
    Public ReadOnly Property DeviceSpecificStatus As Byte()
        Get
            Return m_DeviceSpecificStatus
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no time signal was read or passed in; otherwise the stored array
    ''' itself.
    ''' </summary>
    Public ReadOnly Property TimeSignal As UInt16()
        Get
            Return m_TimeSignal
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored array itself: 32 entries after the first constructor, and whatever was
    ''' passed after the second.
    ''' </summary>
    Public ReadOnly Property DetailedStatus As Integer()
        Get
            Return m_DetailedStatus
        End Get
    End Property

    ''' <summary>
    ''' Writes the members into DataPortion in the file layout without its first 16 bytes, using the
    ''' same helpers as the first constructor and no reversal. The order is 56 bytes of Singles, 6
    ''' status bytes, the detailed status, 72 bytes of parameters, 56 zero bytes, 4096 bytes of
    ''' spectrum and any time signal. With 32 status values that gives 4414 bytes, or 8510 with a
    ''' 2048-sample signal, so the spectrum lands at 334 counted from 16.
    ''' </summary>
    Private Sub SetDataPortion()
        Dim l_ByteArray As Byte() = Nothing
        Dim l_CompletedByteArray As Byte() = {}


        ' Singles are appended in the order of their file offsets 16 to 68; changing the order
        ' would swap values when the block is read back.
        l_ByteArray = SingleToByteArray(m_DeviceSensorValue)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceLevel)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceDistance)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceReflection)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceLinLevel)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceConvVolume)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceConvMass)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceLinDistance)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceUllageVolume)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceUllageMass)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceLoopCurrent)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DevicePercentRange)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceSensorTemperature)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceConverterTemperature)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        ' Appended as given with no length check, so it must be six bytes long for the detailed
        ' status to start at file offset 78.
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, m_DeviceSpecificStatus)

        ' Writes every entry at four bytes each; 32 entries fill 128 bytes, which keeps the
        ' analysis block at file offset 206.
        For Index = 0 To m_DetailedStatus.Length - 1
            l_ByteArray = Int32ToByteArray(m_DetailedStatus(Index))
            l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        Next


        ' The field order here must follow the ascending analysis offsets from 206, since order
        ' alone places each value.
        l_ByteArray = UInt16ToByteArray(m_SizeOfCompleteAnalysisDataBlock)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_SearchRangeStartIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_SearchRangeEndIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_PlausibilityRangeStartIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_PlausibilityRangeEndIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_TankBottomRangeStartIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_TankBottomRangeEndIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_TBF_PlausibilityRangeStartIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_TBF_PlausibilityRangeEndIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_BlockDistance)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_MaxPeakIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt32ToByteArray(m_MaximumPeakAmplitude)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_LastEvaluatedPeakIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt16ToByteArray(m_TBF_MaximumPeakIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt32ToByteArray(m_TBF_MaximumPeakAmplitude)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_TBF_LastEvaluatedPeakIndex)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt32ToByteArray(m_ThresholdUpperRange)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = UInt32ToByteArray(m_ThresholdBottomRange)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_ConversionFactor)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)

        l_ByteArray = SingleToByteArray(m_CenterMiddleFrequency)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_SensorTemperature)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_InnerDiameterOfExtension)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceCalculatedConversionFactor)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = SingleToByteArray(m_DeviceCalculatedConversionOffset)
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)

        ' Appends one zero byte per pass and stops when POS_X reaches 56, so exactly 56 bytes fill
        ' offsets 278 to 333, which the first constructor never reads.
        Dim POS_X As Integer = 0
        Do
            l_ByteArray = New Byte(0) {}
            l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
            POS_X += 1
        Loop Until POS_X > 55

        ' Always 1024 lines are written. With the empty initial spectrum, zero lines fill the
        ' area, so the time signal still starts at 4430.
        For Index = 0 To SPECTRUM_DATA_SIZE - 1
            ' Only indexes 0 to 1023 are visited, so lines past 1023 in a longer array are dropped
            ' and the area stays 4096 bytes.
            l_ByteArray = UInt32ToByteArray(If(Index < m_SpectrumLines.Length, m_SpectrumLines(Index), 0UI))
            l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        Next Index

        ' Writes every sample the array holds, while the first constructor reads back at most 2048
        ' of them.
        If (Not m_TimeSignal Is Nothing) Then
            For Index = 0 To m_TimeSignal.Length - 1
                l_ByteArray = UInt16ToByteArray(m_TimeSignal(Index))
                l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
            Next Index
        End If

        ' Replaces the whole data portion; GetBlockData returns the header followed by this array.
        DataPortion = l_CompletedByteArray
    End Sub

    ''' <summary>
    ''' Builds the device block-transfer layout from the members, placing fields at the same offsets
    ''' the second constructor reads. It writes the 72 bytes of analysis parameters with each
    ''' value's bytes reversed, then 56 zero bytes so the spectrum starts at 128, then the
    ''' compressed spectrum.
    ''' </summary>
    Public Function GetByteArrayToWriteToDevice() As Byte()
        Dim l_ByteArray As Byte() = Nothing
        Dim l_CompletedByteArray As Byte() = {}

        ' Bytes are reversed after conversion here, matching the reversal the second constructor
        ' applies on input.
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_SizeOfCompleteAnalysisDataBlock))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_SearchRangeStartIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_SearchRangeEndIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_PlausibilityRangeStartIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_PlausibilityRangeEndIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_TankBottomRangeStartIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_TankBottomRangeEndIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_TBF_PlausibilityRangeStartIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_TBF_PlausibilityRangeEndIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_BlockDistance))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_MaxPeakIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt32ToByteArray(m_MaximumPeakAmplitude))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_LastEvaluatedPeakIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt16ToByteArray(m_TBF_MaximumPeakIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt32ToByteArray(m_TBF_MaximumPeakAmplitude))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_TBF_LastEvaluatedPeakIndex))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt32ToByteArray(m_ThresholdUpperRange))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(UInt32ToByteArray(m_ThresholdBottomRange))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_ConversionFactor))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)

        l_ByteArray = ReverseArray(SingleToByteArray(m_CenterMiddleFrequency))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_SensorTemperature))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_InnerDiameterOfExtension))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_DeviceCalculatedConversionFactor))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
        l_ByteArray = ReverseArray(SingleToByteArray(m_DeviceCalculatedConversionOffset))
        l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)

        ' 56 zero bytes filling offsets 72 to 127; POS_X runs from 0 to 55.
        Dim POS_X As Integer = 0
        Do
            l_ByteArray = New Byte(0) {}
            l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_ByteArray)
            POS_X += 1
        Loop Until POS_X > 55

        ' From the Analysis Spectrum Data start from offset 128
        ' to add compressed spectrum data until last of the
        ' analysis data.

        If (Not m_SpectrumLines Is Nothing AndAlso m_SpectrumLines.Length > 0) Then
            Dim l_CompressedSpectrumData As Byte()

            ' The result length is 128 plus whatever length CompressSpectrumLines returns, e.g.
            ' 628 bytes for 500 compressed bytes.
            l_CompressedSpectrumData = SimpleHelpFunctions.CompressSpectrumLines(m_SpectrumLines)

            If Not l_CompressedSpectrumData Is Nothing AndAlso l_CompressedSpectrumData.Length > 0 Then
                ' A Nothing or empty compression result appends nothing and leaves a 128-byte
                ' array, which the second constructor reads back with an empty spectrum.
                l_CompletedByteArray = ByteArrCon(l_CompletedByteArray, l_CompressedSpectrumData)
            End If
        End If
        Return l_CompletedByteArray
    End Function

    ''' <summary>
    ''' Puts the base header in front of the data portion; for a block made by the second
    ''' constructor that portion comes from SetDataPortion.
    ''' </summary>
    Public Overrides Function GetBlockData() As Byte()
        Return ByteArrCon(GetBlockHeader(), DataPortion)
    End Function

    ''' <summary>
    ''' Makes no check on sizes or content, so every instance reports itself valid.
    ''' </summary>
    Public Overrides Function IsValidBlock() As Boolean
        Return True
    End Function

#End Region ' Construction
End Class
