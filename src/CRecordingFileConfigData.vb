''' <summary>
''' Holds the configuration parameters of one recording-file block and converts them between a fixed
''' binary layout and typed fields. The byte-array constructor skips a 16-byte header and reads each
''' field at its OFFSET_ position. It reads the later version-2 fields inside a Try, so shorter
''' blocks still load, and records the outcome in m_version2DataExists. Every property setter stores
''' its value and then calls SetDataPortion, which rebuilds the whole 414-byte data portion by
''' appending fields in offset order. GetBlockData joins the header with that portion, so the
''' offsets, read order and write order must stay in step.
''' </summary>
Public Class CRecordingFileConfigData
    Inherits CRecordingFileBlock

    ' This parameter is set once if the block data are loaded from an external source
    ' In this case older blocks serve default data for the version 2 parameters
    '
    Public m_version2DataExists As Boolean = False

    ' offsets into block (excluding header)
    '
    Const OFFSET_TAG_NAME As Integer = 0
    ''' <summary>
    ''' LongTAG starts at 10, not 8, because the TAG field takes MAX_LEN_TEXT_CFG_FILE (10) bytes in
    ''' the block even though the TAG property accepts at most 8 characters.
    ''' </summary>
    Const OFFSET_LONG_TAG As Integer = 10
    ''' <summary>
    ''' 42 is the 10 bytes of TAG plus the 32 bytes of LongTAG. From here each offset is chained
    ''' from the one before by that field's width: 1 for Byte, 2 for UInt16, 4 for Single or UInt32.
    ''' </summary>
    Const OFFSET_LENGTH_UNIT_CLASS_UNIT_CODE As Integer = 42
    Const OFFSET_CONVERSION_UNIT_CLASS_UNIT_CODE As Integer = OFFSET_LENGTH_UNIT_CLASS_UNIT_CODE + 2
    ''' <summary>
    ''' Evaluates to 46, because the unit codes sit at 42 and 44 with two bytes each. It opens a run
    ''' of nine single-byte fields at 46 through 54, which SetDataPortion writes as one nine-element
    ''' array.
    ''' </summary>
    Const OFFSET_HMI_LANGUAGE As Integer = OFFSET_CONVERSION_UNIT_CLASS_UNIT_CODE + 2
    Const OFFSET_CURRENT_OUTPUT_1_FUNCTION As Integer = OFFSET_HMI_LANGUAGE + 1
    Const OFFSET_CURRENT_OUTPUT_1_RANGE As Integer = OFFSET_CURRENT_OUTPUT_1_FUNCTION + 1
    Const OFFSET_CURRENT_OUTPUT_1_ERROR As Integer = OFFSET_CURRENT_OUTPUT_1_RANGE + 1
    Const OFFSET_CURRENT_OUTPUT_1_ERROR_DELAY As Integer = OFFSET_CURRENT_OUTPUT_1_ERROR + 1
    Const OFFSET_CURRENT_OUTPUT_2_FUNCTION As Integer = OFFSET_CURRENT_OUTPUT_1_ERROR_DELAY + 1
    Const OFFSET_CURRENT_OUTPUT_2_RANGE As Integer = OFFSET_CURRENT_OUTPUT_2_FUNCTION + 1
    Const OFFSET_CURRENT_OUTPUT_2_ERROR As Integer = OFFSET_CURRENT_OUTPUT_2_RANGE + 1
    Const OFFSET_CURRENT_OUTPUT_2_ERROR_DELAY As Integer = OFFSET_CURRENT_OUTPUT_2_ERROR + 1
    ''' <summary>
    ''' The four output scale Singles sit at 55, 59, 63 and 67, each four bytes wide.
    ''' </summary>
    Const OFFSET_CURRENT_OUTPUT_1_MAX_SCALE As Integer = OFFSET_CURRENT_OUTPUT_2_ERROR_DELAY + 1
    Const OFFSET_CURRENT_OUTPUT_1_MIN_SCALE As Integer = OFFSET_CURRENT_OUTPUT_1_MAX_SCALE + 4
    Const OFFSET_CURRENT_OUTPUT_2_MAX_SCALE As Integer = OFFSET_CURRENT_OUTPUT_1_MIN_SCALE + 4
    Const OFFSET_CURRENT_OUTPUT_2_MIN_SCALE As Integer = OFFSET_CURRENT_OUTPUT_2_MAX_SCALE + 4
    ''' <summary>
    ''' Evaluates to 71; the tank type byte follows at 75 and the stillwell diameter Single at 76.
    ''' </summary>
    Const OFFSET_TANK_HEIGHT As Integer = OFFSET_CURRENT_OUTPUT_2_MIN_SCALE + 4
    Const OFFSET_TANK_TYPE As Integer = OFFSET_TANK_HEIGHT + 4
    Const OFFSET_STILLWELL_DIAMETER As Integer = OFFSET_TANK_TYPE + 1
    Const OFFSET_STILLWELL_HEIGHT As Integer = OFFSET_STILLWELL_DIAMETER + 4
    ''' <summary>
    ''' Reference offset, tank bottom offset and blocking distance follow at 84, 88 and 92.
    ''' </summary>
    Const OFFSET_REFERENCE_OFFSET As Integer = OFFSET_STILLWELL_HEIGHT + 4
    Const OFFSET_TANK_BOTTOM_OFFSET As Integer = OFFSET_REFERENCE_OFFSET + 4
    Const OFFSET_BLOCKING_DISTANCE As Integer = OFFSET_TANK_BOTTOM_OFFSET + 4
    ''' <summary>
    ''' Evaluates to 96; this one antenna type byte shifts the next two Singles to 97 and 101.
    ''' </summary>
    Const OFFSET_ANTENNA_TYPE As Integer = OFFSET_BLOCKING_DISTANCE + 4
    Const OFFSET_ANTENNA_EXTENSION As Integer = OFFSET_ANTENNA_TYPE + 1
    Const OFFSET_DISTANCE_PIECE As Integer = OFFSET_ANTENNA_EXTENSION + 4
    ''' <summary>
    ''' Evaluates to 105, a single byte; the two epsilon values then take 106 and 110, tracking
    ''' velocity 114 and time constant 118.
    ''' </summary>
    Const OFFSET_MEASURING_MODE As Integer = OFFSET_DISTANCE_PIECE + 4
    Const OFFSET_PRODUCT_EPSILON_R As Integer = OFFSET_MEASURING_MODE + 1
    Const OFFSET_GAS_PHASE_EPSILON_R As Integer = OFFSET_PRODUCT_EPSILON_R + 4
    Const OFFSET_TRACKING_VELOCITY As Integer = OFFSET_GAS_PHASE_EPSILON_R + 4
    Const OFFSET_TIME_CONSTANT As Integer = OFFSET_TRACKING_VELOCITY + 4
    ''' <summary>
    ''' Evaluates to 122; the three enable bytes take 122, 123 and 124, and the overfill threshold
    ''' Single starts at 125.
    ''' </summary>
    Const OFFSET_MULIPLE_REFLECTION_ENABLE As Integer = OFFSET_TIME_CONSTANT + 4
    Const OFFSET_EMPTY_SPECTRUM_ENABLE As Integer = OFFSET_MULIPLE_REFLECTION_ENABLE + 1
    Const OFFSET_OVERFILL_DETECTION_ENABLE As Integer = OFFSET_EMPTY_SPECTRUM_ENABLE + 1
    Const OFFSET_OVERFILL_DETECTION_THRESHOLD As Integer = OFFSET_OVERFILL_DETECTION_ENABLE + 1
    Const OFFSET_MINIMUM_PEAK_REQUIRED As Integer = OFFSET_OVERFILL_DETECTION_THRESHOLD + 4
    Const OFFSET_MINIMUM_PLAUSIBILITY_WINDOW As Integer = OFFSET_MINIMUM_PEAK_REQUIRED + 4
    ''' <summary>
    ''' Evaluates to 137; the six correction Singles run as offset/factor pairs at 137, 141, 145,
    ''' 149, 153 and 157.
    ''' </summary>
    Const OFFSET_CORRECTION_OFFSET As Integer = OFFSET_MINIMUM_PLAUSIBILITY_WINDOW + 4
    Const OFFSET_CORRECTION_FACTOR As Integer = OFFSET_CORRECTION_OFFSET + 4
    Const OFFSET_CORRECTION_OFFSET_EXT As Integer = OFFSET_CORRECTION_FACTOR + 4
    Const OFFSET_CORRECTION_FACTOR_EXT As Integer = OFFSET_CORRECTION_OFFSET_EXT + 4
    Const OFFSET_CORRECTION_OFFSET_MID As Integer = OFFSET_CORRECTION_FACTOR_EXT + 4
    Const OFFSET_CORRECTION_FACTOR_MID As Integer = OFFSET_CORRECTION_OFFSET_MID + 4
    ''' <summary>
    ''' Evaluates to 161, with the WHG byte at 162 and the amplitude scaling Single at 163.
    ''' </summary>
    Const OFFSET_SIL_ENABLED As Integer = OFFSET_CORRECTION_FACTOR_MID + 4
    Const OFFSET_WHG_ENABLED As Integer = OFFSET_SIL_ENABLED + 1
    Const OFFSET_AMPLITUDE_SCALING_FACTOR As Integer = OFFSET_WHG_ENABLED + 1
    Const OFFSET_MANUAL_CORRECTION_OFFSET As Integer = OFFSET_AMPLITUDE_SCALING_FACTOR + 4
    Const OFFSET_MANUAL_CORRECTION_FACTOR As Integer = OFFSET_MANUAL_CORRECTION_OFFSET + 4
    ''' <summary>
    ''' Evaluates to 175; the three UInt16 fields use 175, 177 and 179, so the last version-1 byte
    ''' is 180.
    ''' </summary>
    Const OFFSET_NUMBER_OF_SUB_BANDS As Integer = OFFSET_MANUAL_CORRECTION_FACTOR + 4
    Const OFFSET_NUMBER_OF_POINTS As Integer = OFFSET_NUMBER_OF_SUB_BANDS + 2
    Const OFFSET_HIGH_PASS_FILTER_TYPE As Integer = OFFSET_NUMBER_OF_POINTS + 2

    ''' <summary>
    ''' Evaluates to 181, the first version-2 field. Every field from here on is read inside the
    ''' constructor's Try, so a block that ends before these offsets still loads its earlier fields.
    ''' </summary>
    Const OFFSET_VNUMBER As Integer = OFFSET_HIGH_PASS_FILTER_TYPE + 2
    ''' <summary>
    ''' Each of the three version-2 strings is 64 bytes wide, which gives offsets 245, 309 and, for
    ''' the revision, 373.
    ''' </summary>
    Const OFFSET_PRODUCTIONDATE As Integer = OFFSET_VNUMBER + 64
    Const OFFSET_CALIBRATIONDATE As Integer = OFFSET_PRODUCTIONDATE + 64
    Const OFFSET_ELECTRONICREVISION As Integer = OFFSET_CALIBRATIONDATE + 64
    ''' <summary>
    ''' Evaluates to 405, after the 32-byte revision string; the serial is a four-byte UInt32.
    ''' </summary>
    Const OFFSET_ELECTRONICSERIAL As Integer = OFFSET_ELECTRONICREVISION + 32
    ''' <summary>
    ''' Evaluates to 409, a single byte, so the enlargement Single begins at 410.
    ''' </summary>
    Const OFFSET_TBM_ENABLED As Integer = OFFSET_ELECTRONICSERIAL + 4
    ''' <summary>
    ''' Evaluates to 410; adding its four bytes gives DATA_PORTION_LENGTH = 414, which equals the
    ''' sum of the widths SetDataPortion appends.
    ''' </summary>
    Const OFFSET_TBM_ENLARGEMENT As Integer = OFFSET_TBM_ENABLED + 1 ' last part of data portion

    ' length of data portion
    '
    Const DATA_PORTION_LENGTH As Integer = OFFSET_TBM_ENLARGEMENT + 4

    ' maximum lengths
    '
    Const MAX_LEN_TAG As Integer = 8
    ''' <summary>
    ''' Ten bytes are set aside for TAG in the block, two more than MAX_LEN_TAG. Reading and writing
    ''' use this width, while the property limits and truncates to 8.
    ''' </summary>
    Const MAX_LEN_TEXT_CFG_FILE As Integer = MAX_LEN_TAG + 2
    Const MAX_LEN_LONG_TAG As Integer = 32
    ''' <summary>
    ''' Each of these widths must match the literal step used in the OFFSET_ chain (64, 64, 64, 32),
    ''' because the offsets do not refer to these constants. Changing one alone puts reading and
    ''' writing out of step.
    ''' </summary>
    Const MAX_LEN_VNUMBER As Integer = 64
    Const MAX_LEN_PRODUCTIONDATE As Integer = 64
    Const MAX_LEN_CALIBRATIONDATE As Integer = 64
    Const MAX_LEN_ELECTRONICREVISION As Integer = 32

    ' configuration file block data and public interface
    ' 
    Private m_TAG As String
    ''' <summary>
    ''' Holds at most 32 characters: the setter enforces that limit and the constructor reads
    ''' exactly 32 bytes.
    ''' </summary>
    Private m_LongTAG As String
    Private m_LengthUnitClassUnitCode As UInt16
    Private m_ConversionUnitClassUnitCode As UInt16
    ''' <summary>
    ''' The byte-typed fields hold raw codes from the block; none is range-checked on read or on
    ''' write.
    ''' </summary>
    Private m_HMILanguage As Byte
    Private m_CurrentOut1Function As Byte
    Private m_CurrentOut1Range As Byte
    Private m_CurrentOut1Error As Byte
    Private m_currentOut1ErrorDelay As Byte
    Private m_CurrentOut2Function As Byte
    Private m_CurrentOut2Range As Byte
    Private m_CurrentOut2Error As Byte
    Private m_currentOut2ErrorDelay As Byte
    ''' <summary>
    ''' Each Single is four bytes, converted by ByteArrayToSingle on read and SingleToByteArray on
    ''' write, so a value round-trips only if both helpers use the same byte order.
    ''' </summary>
    Private m_CurrentOut1MaxScale As Single
    Private m_CurrentOut1MinScale As Single
    Private m_CurrentOut2MaxScale As Single
    Private m_CurrentOut2MinScale As Single
    Private m_TankHeight As Single
    Private m_TankType As Byte
    Private m_StillwellDiameter As Single
    Private m_StillwellHeight As Single
    Private m_RefereceOffset As Single
    Private m_TankBottomOffset As Single
    Private m_BlockingDistance As Single
    Private m_AntennaType As Byte
    Private m_AntennaExtension As Single
    Private m_DistancePiece As Single
    Private m_MeasuringMode As Byte
    Private m_ProductEpsilonR As Single
    Private m_GasPhaseEpsilonR As Single
    Private m_TrackingVelocity As Single
    Private m_TimeConstant As Single
    Private m_MultipleReflectionEnable As Byte
    Private m_EmptySpectrumEnable As Byte
    Private m_OverfillDetectionEnable As Byte
    Private m_OverfillDetectionThreshold As Single
    Private m_MinimumPeakRequired As Single
    Private m_MinimumPausibilityWindow As Single
    Private m_CorrectionOffset As Single
    Private m_CorrectionFactor As Single
    Private m_CorrectionOffsetExt As Single
    Private m_CorrectionFactorExt As Single
    Private m_CorrectionOffsetMid As Single
    Private m_CorrectionFactorMid As Single
    Private m_SilEnalbled As Byte
    Private m_WhgEnabled As Byte
    Private m_AmplitudeScalingFactor As Single
    Private m_CorrectionOffsetManual As Single
    Private m_CorrectionFactorManual As Single
    ''' <summary>
    ''' The three UInt16 fields are two bytes each and follow the same read/write pairing rule as
    ''' the unit codes.
    ''' </summary>
    Private m_NumberOfSubBands As UInt16
    Private m_NumberOfPoints As UInt16
    Private m_HighPassFilterType As UInt16
    ''' <summary>
    ''' The version-2 fields from here down are filled only when the block is long enough; otherwise
    ''' they stay as they were when the Try stopped.
    ''' </summary>
    Private m_VNumber As String ' parameters 46-51
    Private m_ProductionDate As String ' will be chronologically postponed
    Private m_CalibrationDate As String
    Private m_ElectronicRevision As String
    ''' <summary>
    ''' Read and written as four bytes with ByteArrayToUInt32 and UInt32ToByteArray.
    ''' </summary>
    Private m_ElectronicSerial As UInt32
    ''' <summary>
    ''' Neither tank-bottom field is assigned by the parameterless constructor; as value types they
    ''' still start at 0.
    ''' </summary>
    Private m_TankBottomEnabled As Byte
    Private m_TankBottomEnlargement As Single

    ' parse byte array to configuration file paramters
    '
    Sub New(ByVal a_ByteArray() As Byte)

        ' The base class receives the full array, header included. The parsing below uses only the
        ' part after the first 16 bytes, which is where every OFFSET_ value is counted from.
        MyBase.New(a_ByteArray)

        ' Starts as an empty array and is replaced by the data portion taken from the input.
        Dim tempBytes(-1) As Byte

        ' get block data
        '
        tempBytes = CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, 16)

        ' conversion
        '
        m_TAG = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TAG_NAME, MAX_LEN_TEXT_CFG_FILE))
        ' LongTAG comes from data bytes 10 to 41; TAG above took bytes 0 to 9.
        m_LongTAG = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_LONG_TAG, MAX_LEN_LONG_TAG))
        ' UInt16 values use two bytes, here 42-43. The byte order is whatever ByteArrayToUInt16
        ' applies, and UInt16ToByteArray in SetDataPortion has to match it for a block to survive
        ' a read/write cycle.
        m_LengthUnitClassUnitCode = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_LENGTH_UNIT_CLASS_UNIT_CODE, 2))
        m_ConversionUnitClassUnitCode = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CONVERSION_UNIT_CLASS_UNIT_CODE, 2))
        ' Single-byte fields are taken by direct index, which throws IndexOutOfRangeException when
        ' the data portion is too short. These reads sit outside the Try, so such a failure leaves
        ' the constructor instead of being treated as a version-1 block.
        m_HMILanguage = tempBytes(OFFSET_HMI_LANGUAGE)
        m_CurrentOut1Function = tempBytes(OFFSET_CURRENT_OUTPUT_1_FUNCTION)
        m_CurrentOut1Range = tempBytes(OFFSET_CURRENT_OUTPUT_1_RANGE)
        m_CurrentOut1Error = tempBytes(OFFSET_CURRENT_OUTPUT_1_ERROR)
        m_currentOut1ErrorDelay = tempBytes(OFFSET_CURRENT_OUTPUT_1_ERROR_DELAY)
        m_CurrentOut2Function = tempBytes(OFFSET_CURRENT_OUTPUT_2_FUNCTION)
        m_CurrentOut2Range = tempBytes(OFFSET_CURRENT_OUTPUT_2_RANGE)
        m_CurrentOut2Error = tempBytes(OFFSET_CURRENT_OUTPUT_2_ERROR)
        m_currentOut2ErrorDelay = tempBytes(OFFSET_CURRENT_OUTPUT_2_ERROR_DELAY)
        ' Each Single is a four-byte slice; the four output scales come from 55-58, 59-62, 63-66
        ' and 67-70.
        m_CurrentOut1MaxScale = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CURRENT_OUTPUT_1_MAX_SCALE, 4))
        m_CurrentOut1MinScale = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CURRENT_OUTPUT_1_MIN_SCALE, 4))
        m_CurrentOut2MaxScale = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CURRENT_OUTPUT_2_MAX_SCALE, 4))
        m_CurrentOut2MinScale = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CURRENT_OUTPUT_2_MIN_SCALE, 4))
        m_TankHeight = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TANK_HEIGHT, 4))
        ' Tank type is the lone byte at 75, between the tank height and stillwell Singles.
        m_TankType = tempBytes(OFFSET_TANK_TYPE)
        m_StillwellDiameter = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_STILLWELL_DIAMETER, 4))
        m_StillwellHeight = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_STILLWELL_HEIGHT, 4))
        m_RefereceOffset = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_REFERENCE_OFFSET, 4))
        m_TankBottomOffset = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TANK_BOTTOM_OFFSET, 4))
        m_BlockingDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_BLOCKING_DISTANCE, 4))
        m_AntennaType = tempBytes(OFFSET_ANTENNA_TYPE)
        m_AntennaExtension = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_ANTENNA_EXTENSION, 4))
        m_DistancePiece = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_DISTANCE_PIECE, 4))
        m_MeasuringMode = tempBytes(OFFSET_MEASURING_MODE)
        m_ProductEpsilonR = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_PRODUCT_EPSILON_R, 4))
        m_GasPhaseEpsilonR = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_GAS_PHASE_EPSILON_R, 4))
        m_TrackingVelocity = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TRACKING_VELOCITY, 4))
        m_TimeConstant = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TIME_CONSTANT, 4))
        ' The three enable flags are raw bytes at 122-124; nothing maps them to Boolean, so any
        ' nonzero value is kept as it is.
        m_MultipleReflectionEnable = tempBytes(OFFSET_MULIPLE_REFLECTION_ENABLE)
        m_EmptySpectrumEnable = tempBytes(OFFSET_EMPTY_SPECTRUM_ENABLE)
        m_OverfillDetectionEnable = tempBytes(OFFSET_OVERFILL_DETECTION_ENABLE)
        m_OverfillDetectionThreshold = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_OVERFILL_DETECTION_THRESHOLD, 4))
        m_MinimumPeakRequired = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_MINIMUM_PEAK_REQUIRED, 4))
        m_MinimumPausibilityWindow = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_MINIMUM_PLAUSIBILITY_WINDOW, 4))
        m_CorrectionOffset = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_OFFSET, 4))
        m_CorrectionFactor = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_FACTOR, 4))
        m_CorrectionOffsetExt = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_OFFSET_EXT, 4))
        m_CorrectionFactorExt = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_FACTOR_EXT, 4))
        m_CorrectionOffsetMid = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_OFFSET_MID, 4))
        m_CorrectionFactorMid = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CORRECTION_FACTOR_MID, 4))
        ' The SIL and WHG flags are bytes 161 and 162, read without interpretation.
        m_SilEnalbled = tempBytes(OFFSET_SIL_ENABLED)
        m_WhgEnabled = tempBytes(OFFSET_WHG_ENABLED)
        m_AmplitudeScalingFactor = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_AMPLITUDE_SCALING_FACTOR, 4))
        m_CorrectionOffsetManual = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_MANUAL_CORRECTION_OFFSET, 4))
        m_CorrectionFactorManual = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_MANUAL_CORRECTION_FACTOR, 4))
        ' These three UInt16 reads cover bytes 175-180, the end of the part read outside the Try.
        m_NumberOfSubBands = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_NUMBER_OF_SUB_BANDS, 2))
        m_NumberOfPoints = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_NUMBER_OF_POINTS, 2))
        m_HighPassFilterType = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_HIGH_PASS_FILTER_TYPE, 2))

        ' try additional conversion - would be indicated by exceptions
        '
        Try

            ' conversion
            '
            m_version2DataExists = True

            ' VNumber spans data bytes 181-244. The Trim after each string read removes
            ' surrounding whitespace, such as the fill of the fixed-width field, so the getters
            ' return only the text.
            m_VNumber = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_VNUMBER, MAX_LEN_VNUMBER))
            m_VNumber = m_VNumber.Trim()
            ' Production and calibration dates are kept as trimmed text from 245-308 and 309-372;
            ' no date parsing happens, so any content is accepted.
            m_ProductionDate = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_PRODUCTIONDATE, MAX_LEN_PRODUCTIONDATE))
            m_ProductionDate = m_ProductionDate.Trim()
            m_CalibrationDate = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_CALIBRATIONDATE, MAX_LEN_CALIBRATIONDATE))
            m_CalibrationDate = m_CalibrationDate.Trim()
            ' The revision text is 32 bytes wide, covering 373-404.
            m_ElectronicRevision = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_ELECTRONICREVISION, MAX_LEN_ELECTRONICREVISION))
            m_ElectronicRevision = m_ElectronicRevision.Trim()
            ' The serial comes from bytes 405-408 as a UInt32.
            m_ElectronicSerial = CByteArrayHelperRecordingFile.ByteArrayToUInt32(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_ELECTRONICSERIAL, 4))
            ' Indexing 409 throws IndexOutOfRangeException when the data portion has 409 bytes or
            ' fewer, which sends control to the Catch.
            m_TankBottomEnabled = tempBytes(OFFSET_TBM_ENABLED)
            ' A full version-2 data portion ends with these bytes at 410-413, 414 bytes in total.
            m_TankBottomEnlargement = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(tempBytes, OFFSET_TBM_ENLARGEMENT, 4))


        Catch ex As Exception
            ' The flag was set True before the reads, so it has to be cleared here. Fields
            ' assigned before the failing step keep their parsed values: with a 409-byte data
            ' portion, the four strings and the serial may already be filled while the flag ends
            ' False. String fields that were never reached stay Nothing.
            m_version2DataExists = False ' must be reset
        End Try
    End Sub

    ' parameter not set instantiation
    '
    Sub New()

        ' Builds an empty block; the base class is constructed without source bytes.
        MyBase.New()

        ' Strings start empty rather than Nothing, so the TAG getter's Length check works and
        ' SetDataPortion receives real strings on a fresh instance.
        m_TAG = ""
        m_LongTAG = ""
        ' Assigning Nothing to a value-type field gives that type's zero, so every numeric and
        ' byte field here starts at 0.
        m_LengthUnitClassUnitCode = Nothing
        m_ConversionUnitClassUnitCode = Nothing
        m_HMILanguage = Nothing
        m_CurrentOut1Function = Nothing
        m_CurrentOut1Range = Nothing
        m_CurrentOut1Error = Nothing
        m_currentOut1ErrorDelay = Nothing
        m_CurrentOut2Function = Nothing
        m_CurrentOut2Range = Nothing
        m_CurrentOut2Error = Nothing
        m_currentOut2ErrorDelay = Nothing
        m_CurrentOut1MaxScale = Nothing
        m_CurrentOut1MinScale = Nothing
        m_CurrentOut2MaxScale = Nothing
        m_CurrentOut2MinScale = Nothing
        m_TankHeight = Nothing
        m_TankType = Nothing
        m_StillwellDiameter = Nothing
        m_StillwellHeight = Nothing
        m_RefereceOffset = Nothing
        m_TankBottomOffset = Nothing
        m_BlockingDistance = Nothing
        m_AntennaType = Nothing
        m_AntennaExtension = Nothing
        m_DistancePiece = Nothing
        m_MeasuringMode = Nothing
        m_ProductEpsilonR = Nothing
        m_GasPhaseEpsilonR = Nothing
        m_TrackingVelocity = Nothing
        m_TimeConstant = Nothing
        m_MultipleReflectionEnable = Nothing
        m_EmptySpectrumEnable = Nothing
        m_OverfillDetectionEnable = Nothing
        m_OverfillDetectionThreshold = Nothing
        m_MinimumPeakRequired = Nothing
        m_MinimumPausibilityWindow = Nothing
        m_CorrectionOffset = Nothing
        m_CorrectionFactor = Nothing
        m_CorrectionOffsetExt = Nothing
        m_CorrectionFactorExt = Nothing
        m_CorrectionOffsetMid = Nothing
        m_CorrectionFactorMid = Nothing
        m_SilEnalbled = Nothing
        m_WhgEnabled = Nothing
        m_AmplitudeScalingFactor = Nothing
        m_CorrectionOffsetManual = Nothing
        m_CorrectionFactorManual = Nothing
        m_NumberOfSubBands = Nothing
        m_NumberOfPoints = Nothing
        m_HighPassFilterType = Nothing
        ' The version-2 strings start empty, and m_version2DataExists stays False because no
        ' external data was loaded.
        m_VNumber = ""
        m_ProductionDate = ""
        m_CalibrationDate = ""
        m_ElectronicRevision = ""
        ' The serial starts at 0; the two tank-bottom fields are not set here and keep their
        ' default of 0.
        m_ElectronicSerial = Nothing

    End Sub

    ' set data portion 
    '
    Private Sub SetDataPortion()
        ' building byte-vector iteratively from datatype-specific vectors
        '
        Dim tempBytes(-1) As Byte
        ' Receives each field's bytes in turn before they are appended to tempBytes.
        Dim typeSpecificByteArray(-1) As Byte

        ' The widths here must equal the OFFSET_ steps: 10 for TAG, 32 for LongTAG, 64 for the
        ' three version 2 strings and 32 for the revision.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_TAG, MAX_LEN_TEXT_CFG_FILE)
        ' Each append places the field right after the one before, so the order of appends alone
        ' fixes the layout and must follow the OFFSET_ chain exactly. Swapping two appends would
        ' make the constructor read those fields from each other's positions.
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_LongTAG, MAX_LEN_LONG_TAG)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The unit codes become two bytes each, data bytes 42-45.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt16ToByteArray(Me.m_LengthUnitClassUnitCode)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt16ToByteArray(Me.m_ConversionUnitClassUnitCode)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The nine output-related bytes are appended in one step, filling 46-54 in the same order
        ' the constructor reads them.
        typeSpecificByteArray = {Me.m_HMILanguage, Me.m_CurrentOut1Function, Me.m_CurrentOut1Range, Me.m_CurrentOut1Error, _
                                 Me.m_currentOut1ErrorDelay, Me.m_CurrentOut2Function, Me.m_CurrentOut2Range, Me.m_CurrentOut2Error, _
                                 Me.m_currentOut2ErrorDelay}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' Output scales and tank height are five Singles covering 55-74.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CurrentOut1MaxScale)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CurrentOut1MinScale)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CurrentOut2MaxScale)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CurrentOut2MinScale)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_TankHeight)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' A Byte field is wrapped in a one-element array so ByteArrCon can append it like the
        ' multi-byte fields.
        typeSpecificByteArray = {Me.m_TankType}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_StillwellDiameter)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_StillwellHeight)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_RefereceOffset)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_TankBottomOffset)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_BlockingDistance)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' Antenna type lands at 96, between the blocking distance and antenna extension Singles.
        typeSpecificByteArray = {Me.m_AntennaType}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_AntennaExtension)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_DistancePiece)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' Measuring mode goes at 105; the following four Singles fill 106-121.
        typeSpecificByteArray = {Me.m_MeasuringMode}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_ProductEpsilonR)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_GasPhaseEpsilonR)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_TrackingVelocity)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_TimeConstant)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' Three single bytes are appended in turn at 122, 123 and 124.
        typeSpecificByteArray = {Me.m_MultipleReflectionEnable}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = {Me.m_EmptySpectrumEnable}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = {Me.m_OverfillDetectionEnable}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_OverfillDetectionThreshold)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_MinimumPeakRequired)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_MinimumPausibilityWindow)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' Six correction Singles fill 137-160, written as offset then factor for each pair.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionOffset)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionFactor)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionOffsetExt)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionFactorExt)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionOffsetMid)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionFactorMid)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The SIL and WHG bytes go at 161 and 162.
        typeSpecificByteArray = {Me.m_SilEnalbled}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = {Me.m_WhgEnabled}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_AmplitudeScalingFactor)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionOffsetManual)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_CorrectionFactorManual)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The three UInt16 fields close the version-1 part at byte 180.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt16ToByteArray(Me.m_NumberOfSubBands)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt16ToByteArray(Me.m_NumberOfPoints)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt16ToByteArray(Me.m_HighPassFilterType)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The version-2 fields are appended whatever m_version2DataExists says. Any rebuild
        ' therefore yields the full 414-byte layout, even for a block first loaded from a shorter
        ' source.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_VNumber, MAX_LEN_VNUMBER)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_ProductionDate, MAX_LEN_PRODUCTIONDATE)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_CalibrationDate, MAX_LEN_CALIBRATIONDATE)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_ElectronicRevision, MAX_LEN_ELECTRONICREVISION)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The serial goes at 405-408.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.UInt32ToByteArray(Me.m_ElectronicSerial)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        typeSpecificByteArray = {Me.m_TankBottomEnabled}
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' This is the last field, at 410-413; the widths appended in total come to 414, matching
        ' DATA_PORTION_LENGTH.
        typeSpecificByteArray = CByteArrayHelperRecordingFile.SingleToByteArray(Me.m_TankBottomEnlargement)
        tempBytes = CByteArrayHelperRecordingFile.ByteArrCon(tempBytes, typeSpecificByteArray)
        ' The rebuilt array replaces DataPortion as a whole; this is the only place in the class
        ' that assigns it.
        Me.DataPortion = tempBytes

    End Sub

    ' get block data
    '
    Public Overrides Function GetBlockData() As Byte()
        ' Prepends the header from GetBlockHeader to DataPortion. Neither constructor calls
        ' SetDataPortion, so the data bytes reflect this class's fields only after a property
        ' setter has run.
        Return CByteArrayHelperRecordingFile.ByteArrCon(GetBlockHeader(), DataPortion)
    End Function

    ''' <summary>
    ''' Reports every instance as valid; no length, version or content check is made.
    ''' </summary>
    Public Overrides Function IsValidBlock() As Boolean
        Return True
    End Function

    ' TAG
    '
    Public Property TAG() As String
        Get
            ' The field can hold up to 10 characters when loaded from a block, but the getter
            ' returns at most 8. A stored "ABCDEFGHIJ" reads back as "ABCDEFGH", while
            ' SetDataPortion still writes all ten.
            Dim tempStr As String
            If (m_TAG.Length > MAX_LEN_TAG) Then
                tempStr = m_TAG.Substring(0, MAX_LEN_TAG)
            Else
                tempStr = m_TAG
            End If

            Return tempStr
        End Get

        Set(ByVal value As String)
            ' A value over 8 characters raises ArgumentException and leaves the field unchanged;
            ' passing Nothing fails earlier, on .Length, with a NullReferenceException.
            If (value.Length > MAX_LEN_TAG) Then
                Throw New ArgumentException("TAG too long!")
            End If

            m_TAG = value
            ' Every setter ends this way, so each single change rebuilds the whole data portion;
            ' setting many properties in a row repeats that full rebuild each time.
            SetDataPortion()
        End Set
    End Property

    ' LongTAG
    '
    Public Property LongTAG() As String
        Get
            ' No truncation is needed here because the read width and the setter limit are both
            ' 32.
            Return m_LongTAG
        End Get
        Set(ByVal value As String)
            ' A longer value raises ArgumentException before the field or the data portion
            ' changes.
            If (value.Length > MAX_LEN_LONG_TAG) Then
                Throw New ArgumentException("LongTAG too long!")
            End If

            m_LongTAG = value
            SetDataPortion()
        End Set
    End Property

    ' LengthUnitClassUnitCode
    '
    Public Property LengthUnitClassUnitCode() As UInt16
        Get
            Return m_LengthUnitClassUnitCode
        End Get
        Set(ByVal value As UInt16)
            ' No range check is made: any UInt16 is stored and written as two bytes at 42-43.
            m_LengthUnitClassUnitCode = value
            SetDataPortion()
        End Set
    End Property

    ' ConversionUnitClassUnitCode
    '
    Public Property ConversionUnitClassUnitCode() As UInt16
        Get
            Return m_ConversionUnitClassUnitCode
        End Get
        Set(ByVal value As UInt16)
            ' Written as two bytes at 44-45.
            m_ConversionUnitClassUnitCode = value
            SetDataPortion()
        End Set
    End Property

    ' HMILanguage
    '
    Public Property HMILanguage() As Byte
        Get
            Return m_HMILanguage
        End Get
        Set(ByVal value As Byte)
            ' Stored as the single byte at 46.
            m_HMILanguage = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1Function
    '
    Public Property CurrentOut1Function() As Byte
        Get
            Return m_CurrentOut1Function
        End Get
        Set(ByVal value As Byte)
            ' Byte 47; the range, error and error delay for output 1 follow at 48, 49 and 50.
            m_CurrentOut1Function = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1Range
    '
    Public Property CurrentOut1Range() As Byte
        Get
            Return m_CurrentOut1Range
        End Get
        Set(ByVal value As Byte)
            m_CurrentOut1Range = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1Error
    '
    Public Property CurrentOut1Error() As Byte
        Get
            Return m_CurrentOut1Error
        End Get
        Set(ByVal value As Byte)
            m_CurrentOut1Error = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1ErrorDelay
    '
    Public Property CurrentOut1ErrorDelay() As Byte
        Get
            Return m_currentOut1ErrorDelay
        End Get
        Set(ByVal value As Byte)
            m_currentOut1ErrorDelay = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2Function
    '
    Public Property CurrentOut2Function() As Byte
        Get
            Return m_CurrentOut2Function
        End Get
        Set(ByVal value As Byte)
            ' The output 2 bytes occupy 51-54 in the order function, range, error, error delay.
            m_CurrentOut2Function = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2Range
    '
    Public Property CurrentOut2Range() As Byte
        Get
            Return m_CurrentOut2Range
        End Get
        Set(ByVal value As Byte)
            m_CurrentOut2Range = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2Error
    '
    Public Property CurrentOut2Error() As Byte
        Get
            Return m_CurrentOut2Error
        End Get
        Set(ByVal value As Byte)
            m_CurrentOut2Error = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2ErrorDelay
    '
    Public Property CurrentOut2ErrorDelay() As Byte
        Get
            Return m_currentOut2ErrorDelay
        End Get
        Set(ByVal value As Byte)
            m_currentOut2ErrorDelay = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1MaxScale
    '
    Public Property CurrentOut1MaxScale() As Single
        Get
            Return m_CurrentOut1MaxScale
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 55-58; nothing checks it against the min scale.
            m_CurrentOut1MaxScale = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut1MinScale
    '
    Public Property CurrentOut1MinScale() As Single
        Get
            Return m_CurrentOut1MinScale
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 59-62.
            m_CurrentOut1MinScale = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2MaxScale
    '
    Public Property CurrentOut2MaxScale() As Single
        Get
            Return m_CurrentOut2MaxScale
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 63-66; its min scale partner follows at 67-70.
            m_CurrentOut2MaxScale = value
            SetDataPortion()
        End Set
    End Property

    ' CurrentOut2MinScale
    '
    Public Property CurrentOut2MinScale() As Single
        Get
            Return m_CurrentOut2MinScale
        End Get
        Set(ByVal value As Single)
            m_CurrentOut2MinScale = value
            SetDataPortion()
        End Set
    End Property

    ' TankHeight
    '
    Public Property TankHeight() As Single
        Get
            Return m_TankHeight
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 71-74.
            m_TankHeight = value
            SetDataPortion()
        End Set
    End Property

    ' TankType
    '
    Public Property TankType() As Byte
        Get
            Return m_TankType
        End Get
        Set(ByVal value As Byte)
            ' Written as the single byte at 75.
            m_TankType = value
            SetDataPortion()
        End Set
    End Property

    ' StillwellDiameter
    '
    Public Property StillwellDiameter() As Single
        Get
            Return m_StillwellDiameter
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 76-79.
            m_StillwellDiameter = value
            SetDataPortion()
        End Set
    End Property

    ' StillwellHeight
    '
    Public Property StillwellHight() As Single
        Get
            Return m_StillwellHeight
        End Get
        Set(ByVal value As Single)
            ' This property reads and writes m_StillwellHeight, stored at 80-83.
            m_StillwellHeight = value
            SetDataPortion()
        End Set
    End Property

    ' ReferenceOffset
    '
    Public Property ReferenceOffset() As Single
        Get
            Return m_RefereceOffset
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 84-87.
            m_RefereceOffset = value
            SetDataPortion()
        End Set
    End Property

    ' TankBottomOffset
    '
    Public Property TankBottomOffset() As Single
        Get
            Return m_TankBottomOffset
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 88-91.
            m_TankBottomOffset = value
            SetDataPortion()
        End Set
    End Property

    ' BlockingDistance
    '
    Public Property BlockingDistance() As Single
        Get
            Return m_BlockingDistance
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 92-95.
            m_BlockingDistance = value
            SetDataPortion()
        End Set
    End Property

    ' AntennaType
    '
    Public Property AntennaType() As Byte
        Get
            Return m_AntennaType
        End Get
        Set(ByVal value As Byte)
            ' Written as the single byte at 96.
            m_AntennaType = value
            SetDataPortion()
        End Set
    End Property

    ' AntennaExtension
    '
    Public Property AntennaExtension() As Single
        Get
            Return m_AntennaExtension
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 97-100; the distance piece follows at 101-104.
            m_AntennaExtension = value
            SetDataPortion()
        End Set
    End Property

    ' DistancePiece
    '
    Public Property DistancePiece() As Single
        Get
            Return m_DistancePiece
        End Get
        Set(ByVal value As Single)
            m_DistancePiece = value
            SetDataPortion()
        End Set
    End Property

    ' MeasuringMode
    '
    Public Property MeasuringMode() As Byte
        Get
            Return m_MeasuringMode
        End Get
        Set(ByVal value As Byte)
            ' Written as the single byte at 105.
            m_MeasuringMode = value
            SetDataPortion()
        End Set
    End Property

    ' ProductEpsilonR
    '
    Public Property ProductEpsilonR() As Single
        Get
            Return m_ProductEpsilonR
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 106-109; the gas phase value follows at 110-113.
            m_ProductEpsilonR = value
            SetDataPortion()
        End Set
    End Property

    ' GasPhaseEpsilonR
    '
    Public Property GasPhaseEpsilonR() As Single
        Get
            Return m_GasPhaseEpsilonR
        End Get
        Set(ByVal value As Single)
            m_GasPhaseEpsilonR = value
            SetDataPortion()
        End Set
    End Property

    ' TrackingVelocity
    '
    Public Property TrackingVelocity() As Single
        Get
            Return m_TrackingVelocity
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 114-117.
            m_TrackingVelocity = value
            SetDataPortion()
        End Set
    End Property

    ' TimeConstant
    '
    Public Property TimeConstant() As Single
        Get
            Return m_TimeConstant
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 118-121.
            m_TimeConstant = value
            SetDataPortion()
        End Set
    End Property

    ' MultipleReflectionEnable
    '
    Public Property MultipleReflectionEnable() As Byte
        Get
            Return m_MultipleReflectionEnable
        End Get
        Set(ByVal value As Byte)
            ' Byte 122; the empty spectrum and overfill enable bytes follow at 123 and 124.
            m_MultipleReflectionEnable = value
            SetDataPortion()
        End Set
    End Property

    ' EmptySpectrumEnable
    '
    Public Property EmptySpectrumEnable() As Byte
        Get
            Return m_EmptySpectrumEnable
        End Get
        Set(ByVal value As Byte)
            m_EmptySpectrumEnable = value
            SetDataPortion()
        End Set
    End Property

    ' OverfillDetectionEnable
    '
    Public Property OverfillDetectionEnable() As Byte
        Get
            Return m_OverfillDetectionEnable
        End Get
        Set(ByVal value As Byte)
            m_OverfillDetectionEnable = value
            SetDataPortion()
        End Set
    End Property

    ' OverfillDetectionThreshold
    '
    Public Property OverfillDetectionThreshold() As Single
        Get
            Return m_OverfillDetectionThreshold
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 125-128.
            m_OverfillDetectionThreshold = value
            SetDataPortion()
        End Set
    End Property

    ' MinimumPeakRequired
    '
    Public Property MinimumPeakRequired() As Single
        Get
            Return m_MinimumPeakRequired
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 129-132.
            m_MinimumPeakRequired = value
            SetDataPortion()
        End Set
    End Property

    Public Property MinimumPlausibilityWindow() As Single
        Get
            Return m_MinimumPausibilityWindow
        End Get
        Set(ByVal value As Single)
            ' Stored at 133-136, just before the correction pairs.
            m_MinimumPausibilityWindow = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionOffset() As Single
        Get
            Return m_CorrectionOffset
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 137-140, paired with the factor at 141-144.
            m_CorrectionOffset = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionFactor() As Single
        Get
            Return m_CorrectionFactor
        End Get
        Set(ByVal value As Single)
            m_CorrectionFactor = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionOffsetExt() As Single
        Get
            Return m_CorrectionOffsetExt
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 145-148, paired with the factor at 149-152.
            m_CorrectionOffsetExt = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionFactorExt() As Single
        Get
            Return m_CorrectionFactorExt
        End Get
        Set(ByVal value As Single)
            m_CorrectionFactorExt = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionOffsetMid() As Single
        Get
            Return m_CorrectionOffsetMid
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 153-156, paired with the factor at 157-160.
            m_CorrectionOffsetMid = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionFactorMid() As Single
        Get
            Return m_CorrectionFactorMid
        End Get
        Set(ByVal value As Single)
            m_CorrectionFactorMid = value
            SetDataPortion()
        End Set
    End Property

    Public Property SilEnabled() As Byte
        Get
            Return m_SilEnalbled
        End Get
        Set(ByVal value As Byte)
            ' Written as the single byte at 161.
            m_SilEnalbled = value
            SetDataPortion()
        End Set
    End Property

    Public Property WhgEnabled() As Byte
        Get
            Return m_WhgEnabled
        End Get
        Set(ByVal value As Byte)
            m_WhgEnabled = value
            SetDataPortion()
        End Set
    End Property

    Public Property AmplitudeScalingFactor() As Single
        Get
            Return m_AmplitudeScalingFactor
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 163-166.
            m_AmplitudeScalingFactor = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionOffsetManual() As Single
        Get
            Return m_CorrectionOffsetManual
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 167-170, followed by the manual factor at 171-174.
            m_CorrectionOffsetManual = value
            SetDataPortion()
        End Set
    End Property

    Public Property CorrectionFactorManual() As Single
        Get
            Return m_CorrectionFactorManual
        End Get
        Set(ByVal value As Single)
            m_CorrectionFactorManual = value
            SetDataPortion()
        End Set
    End Property

    Public Property NumberOfSubBands() As UInt16
        Get
            Return m_NumberOfSubBands
        End Get
        Set(ByVal value As UInt16)
            ' Written as two bytes at 175-176; nothing checks it against NumberOfPoints.
            m_NumberOfSubBands = value
            SetDataPortion()
        End Set
    End Property

    Public Property NumberOfPoints() As UInt16
        Get
            Return m_NumberOfPoints
        End Get
        Set(ByVal value As UInt16)
            ' Written as two bytes at 177-178.
            m_NumberOfPoints = value
            SetDataPortion()
        End Set
    End Property

    Public Property HighPassFilterType() As UInt16
        Get
            Return m_HighPassFilterType
        End Get
        Set(ByVal value As UInt16)
            ' Written as two bytes at 179-180, the last version-1 field.
            m_HighPassFilterType = value
            SetDataPortion()
        End Set
    End Property

    Public Property VNumber() As String
        Get
            Return m_VNumber
        End Get
        Set(ByVal value As String)
            ' Trimmed before storing, and unlike TAG and LongTAG no length check is made; the
            ' width passed to StrToByteArrSpaceFill is 64. Setting a version-2 property does not
            ' change m_version2DataExists.
            m_VNumber = value
            m_VNumber = m_VNumber.Trim()
            SetDataPortion()
        End Set
    End Property

    Public Property ProductionDate() As String
        Get
            Return m_ProductionDate
        End Get
        Set(ByVal value As String)
            ' Kept as free text and trimmed, in the 64-byte field at 245; no date format is
            ' checked.
            m_ProductionDate = value
            m_ProductionDate = m_ProductionDate.Trim()
            SetDataPortion()
        End Set
    End Property

    Public Property CalibrationDate() As String
        Get
            Return m_CalibrationDate
        End Get
        Set(ByVal value As String)
            ' Handled the same way as ProductionDate, in the field at 309.
            m_CalibrationDate = value
            m_CalibrationDate = m_CalibrationDate.Trim()
            SetDataPortion()
        End Set
    End Property

    Public Property ElectronicRevision() As String
        Get
            Return m_ElectronicRevision
        End Get
        Set(ByVal value As String)
            ' Trimmed, and written with a width of 32 at 373.
            m_ElectronicRevision = value
            m_ElectronicRevision = m_ElectronicRevision.Trim()
            SetDataPortion()
        End Set
    End Property

    Public Property ElectronicSerial() As UInt32
        Get
            Return m_ElectronicSerial
        End Get
        Set(ByVal value As UInt32)
            ' Written as four bytes at 405-408.
            m_ElectronicSerial = value
            SetDataPortion()
        End Set
    End Property

    Public Property TBMEnabled() As Byte
        Get
            Return m_TankBottomEnabled
        End Get
        Set(ByVal value As Byte)
            ' Written as the single byte at 409, right after the serial.
            m_TankBottomEnabled = value
            SetDataPortion()
        End Set
    End Property

    Public Property TBMEnlargement() As Single
        Get
            Return m_TankBottomEnlargement
        End Get
        Set(ByVal value As Single)
            ' Written as four bytes at 410-413, the last bytes of the data portion.
            m_TankBottomEnlargement = value
            SetDataPortion()
        End Set
    End Property

End Class
