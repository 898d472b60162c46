' Parses one device analysis record from a byte buffer. The constructor reads a fixed header of
' range indices, peak data, thresholds and calibration values at fixed offsets, then decompresses
' the bytes after offset 128 into 1024 Int64 spectrum lines. The parsed values are assigned only
' in the constructor and exposed through read-only properties. A time signal is attached
' separately, either as raw bytes converted to UInt16 values or as a ready UInt16 array, and is
' read back through getTimeSignalAsUInt16. The class is serializable, so every field, including
' the raw buffer, is kept with an instance.
#Region "Imports"
#End Region 'Imports

<Serializable()> _
Public Class CAnalysisData

#Region "Private Constants"

   ''' <summary>
   ''' Byte offsets of the header values in the buffer given to New. Each offset is followed by the
   ''' next at a distance equal to the width read there: 2 bytes for the 16-bit index reads and 4
   ''' bytes for the amplitude, threshold and Single reads (for example 30, 32, 36, 40). The last
   ''' value, at 68, therefore ends at byte 72, the minimum length the constructor checks. Bytes 0
   ''' and 1 are never read.
   ''' </summary>
   Private Const SEARCH_RANGE_START_INDEX_START As Integer = 2
   Private Const SEARCH_RANGE_END_INDEX_START As Integer = 4
   Private Const PLAUSIBILITY_RANGE_START_INDEX_START As Integer = 6
   Private Const PLAUSIBILITY_RANGE_END_INDEX_START As Integer = 8
   Private Const TANK_BOTTOM_RANGE_START_INDEX_START As Integer = 10
   Private Const TANK_BOTTOM_RANGE_END_INDEX_START As Integer = 12
   Private Const TBF_PLAUSIBILITY_RANGE_START_INDEX_START As Integer = 14
   Private Const TBF_PLAUSIBILITY_RANGE_END_INDEX_START As Integer = 16
   Private Const BLOCK_DISTANCE_INDEX_START As Integer = 18
   Private Const MAXIMUM_PEAK_INDEX_START As Integer = 20
   Private Const MAXIMUM_PEAK_AMPLITUDE_START As Integer = 22
   Private Const LAST_EVALUATED_PEAK_INDEX_START As Integer = 26
   Private Const TBF_MAXIMUM_PEAK_INDEX_START As Integer = 30
   Private Const TBF_MAXIMUM_PEAK_AMPLITUDE_START As Integer = 32
   Private Const TBF_LAST_EVALUATED_PEAK_INDEX_START As Integer = 36
   Private Const THREASHOLD_UPPER_RANGE_START As Integer = 40
   Private Const THREASHOLD_BOTTOM_RANGE_START As Integer = 44
   Private Const CONVERSION_FACTOR_START As Integer = 48
   Private Const MIDDLE_FREQUENCY_START As Integer = 52
   Private Const SENSOR_TEMPERATURE_START As Integer = 56
   Private Const INNER_DIAMETER_OF_EXTENSIONS_START As Integer = 60
   Private Const DEVICE_CALCULATED_CONVERSION_FACTOR_START As Integer = 64
   Private Const DEVICE_CALCULATED_CONVERSION_OFFSET_START As Integer = 68
   ''' <summary>
   ''' The spectrum starts here, so bytes 72 to 127 lie between the header and the spectrum and are
   ''' not read by the constructor.
   ''' </summary>
   Private Const SPECTRUM_DATA_START As Integer = 128

#End Region 'Private Constants

#Region "Constructor"

   ''' <summary>
   ''' a_Bytes must not be Nothing, because its Length is read before any other check and would
   ''' raise a NullReferenceException. The header and the spectrum are parsed independently, but any
   ''' buffer long enough for a spectrum (more than 128 bytes) also passes the 72-byte header check.
   ''' </summary>
   Public Sub New(ByVal a_Bytes As Byte())
       ' Header values are parsed only for buffers of at least 72 bytes. Shorter buffers leave
       ' every value at 0 and SpectrumRawData at Nothing.
       If a_Bytes.Length >= DEVICE_CALCULATED_CONVERSION_OFFSET_START + 4 Then
           ' The caller's array is stored by reference, not copied, so SpectrumRawData returns
           ' that same array and any later change the caller makes to it shows up there.
           m_SpectrumRawData = a_Bytes
           ' Every header read passes the same trailing True flag to its helper, so all values
           ' share one interpretation of the bytes; a new field added to the header should use the
           ' same flag.
           m_SearchRangeStartIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, SEARCH_RANGE_START_INDEX_START, True)
           m_SearchRangeEndIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, SEARCH_RANGE_END_INDEX_START, True)
           m_PlausibilityRangeStartIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, PLAUSIBILITY_RANGE_START_INDEX_START, True)
           m_PlausibilityRangeEndIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, PLAUSIBILITY_RANGE_END_INDEX_START, True)
           m_TankBottomRangeStartIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, TANK_BOTTOM_RANGE_START_INDEX_START, True)
           m_TankBottomRangeEndIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, TANK_BOTTOM_RANGE_END_INDEX_START, True)
           m_TBF_PlausibilityRangeStartIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, TBF_PLAUSIBILITY_RANGE_START_INDEX_START, True)
           m_TBF_PlausibilityRangeEndIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, TBF_PLAUSIBILITY_RANGE_END_INDEX_START, True)
           m_BlockDistanceIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, BLOCK_DISTANCE_INDEX_START, True)
           m_MaximumPeakIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, MAXIMUM_PEAK_INDEX_START, True)
           ' The amplitude occupies 4 bytes (offsets 22 to 25) and is widened into an Int64 field;
           ' the next value starts at 26.
           m_MaximumPeakAmplitude = SimpleHelpFunctions.PartialByteArrayToUnsignedIntegerAsLong(a_Bytes, MAXIMUM_PEAK_AMPLITUDE_START, True)
           ' Unlike MaximumPeakIndex, this index is read as a Single, so it can hold a fractional
           ' position between spectrum lines.
           m_LastEvaluatedPeakIndex = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, LAST_EVALUATED_PEAK_INDEX_START, True)
           ' The TBF block repeats the peak layout of offsets 20, 22 and 26 at 30, 32 and 36, with
           ' the same 16-bit index, 4-byte amplitude and Single types.
           m_TBF_MaximumPeakIndex = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_Bytes, TBF_MAXIMUM_PEAK_INDEX_START, True)
           m_TBF_MaximumPeakAmplitude = SimpleHelpFunctions.PartialByteArrayToUnsignedIntegerAsLong(a_Bytes, TBF_MAXIMUM_PEAK_AMPLITUDE_START, True)
           m_TBF_LastEvaluatedPeakIndex = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, TBF_LAST_EVALUATED_PEAK_INDEX_START, True)
           ' Both thresholds are 4-byte reads into Int64, at 40 and 44, directly after the TBF
           ' block.
           m_ThresholdUpperRange = SimpleHelpFunctions.PartialByteArrayToUnsignedIntegerAsLong(a_Bytes, THREASHOLD_UPPER_RANGE_START, True)
           m_ThresholdBottomRange = SimpleHelpFunctions.PartialByteArrayToUnsignedIntegerAsLong(a_Bytes, THREASHOLD_BOTTOM_RANGE_START, True)
           ' The remaining six values are 4-byte Singles at 48, 52, 56, 60, 64 and 68; the read at
           ' 68 is the one the length check at the top protects.
           m_ConversionFactor = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, CONVERSION_FACTOR_START, True)
           m_MiddleFrequency = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, MIDDLE_FREQUENCY_START, True)
           m_SensorTemperature = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, SENSOR_TEMPERATURE_START, True)
           m_InnerDiameterOfExtensions = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, INNER_DIAMETER_OF_EXTENSIONS_START, True)
           m_DeviceCalculatedConversionFactor = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, DEVICE_CALCULATED_CONVERSION_FACTOR_START, True)
           m_DeviceCalculatedConversionOffset = SimpleHelpFunctions.PartialByteArrayToSingle(a_Bytes, DEVICE_CALCULATED_CONVERSION_OFFSET_START, True)
       End If

       ' The comparison is strictly greater than, so at least one byte must follow the header. A
       ' buffer of exactly 128 bytes gets its header values but leaves SpectrumLong at Nothing.
       If a_Bytes.Length > SPECTRUM_DATA_START Then
           Dim spectrumBytes As Byte()
           ' Takes every byte from offset 128 to the end. For example, a 200-byte buffer yields
           ' 200 - 128 = 72 compressed spectrum bytes.
           spectrumBytes = SimpleHelpFunctions.GetSubArray(a_Bytes, SPECTRUM_DATA_START, a_Bytes.Length - SPECTRUM_DATA_START)
           ' Guards against GetSubArray returning Nothing or an empty array, so decompression
           ' never runs on empty input.
           If Not spectrumBytes Is Nothing AndAlso spectrumBytes.Length > 0 Then
               Dim spectrumLines As UInt32()
               ' ReDim with upper bound 1023 gives exactly 1024 elements, however many compressed
               ' bytes arrived; DecompressSpectrumLines fills this fixed-size array.
               ReDim spectrumLines(1023)
               SimpleHelpFunctions.DecompressSpectrumLines(spectrumLines, spectrumBytes)
               ' The result array is also 1024 elements long. Converting UInt32 to Int64 keeps
               ' every value, including those above Int32.MaxValue, without a sign change.
               ReDim m_SpectrumValuesLong(1023)
               SimpleHelpFunctions.ConvertUInt32ArrayToLongArray(spectrumLines, m_SpectrumValuesLong)
           End If
       End If
   End Sub

#End Region 'Constructor

#Region "public properties"

   Public ReadOnly Property SearchRangeStartIndex() As Integer
       Get
           Return m_SearchRangeStartIndex
       End Get
   End Property

   Public ReadOnly Property SearchRangeEndIndex() As Integer
       Get
           Return m_SearchRangeEndIndex
       End Get
   End Property

   Public ReadOnly Property PlausibilityRangeStartIndex() As Integer
       Get
           Return m_PlausibilityRangeStartIndex
       End Get
   End Property

   Public ReadOnly Property PlausibilityRangeEndIndex() As Integer
       Get
           Return m_PlausibilityRangeEndIndex
       End Get
   End Property

   Public ReadOnly Property TankBottomRangeStartIndex() As Integer
       Get
           Return m_TankBottomRangeStartIndex
       End Get
   End Property

   Public ReadOnly Property TankBottomRangeEndIndex() As Integer
       Get
           Return m_TankBottomRangeEndIndex
       End Get
   End Property

   Public ReadOnly Property TBF_PlausibilityRangeStartIndex() As Integer
       Get
           Return m_TBF_PlausibilityRangeStartIndex
       End Get
   End Property

   Public ReadOnly Property TBF_PlausibilityRangeEndIndex() As Integer
       Get
           Return m_TBF_PlausibilityRangeEndIndex
       End Get
   End Property

   Public ReadOnly Property BlockDistanceIndex() As Integer
       Get
           Return m_BlockDistanceIndex
       End Get
   End Property

   Public ReadOnly Property MaximumPeakIndex() As Integer
       Get
           Return m_MaximumPeakIndex
       End Get
   End Property

   Public ReadOnly Property MaximumPeakAmplitude() As Int64
       Get
           Return m_MaximumPeakAmplitude
       End Get
   End Property

   Public ReadOnly Property LastEvaluatedPeakIndex() As Single
       Get
           Return m_LastEvaluatedPeakIndex
       End Get
   End Property

   Public ReadOnly Property TBF_MaximumPeakIndex() As Integer
       Get
           Return m_TBF_MaximumPeakIndex
       End Get
   End Property

   Public ReadOnly Property TBF_MaximumPeakAmplitude() As Int64
       Get
           Return m_TBF_MaximumPeakAmplitude
       End Get
   End Property

   Public ReadOnly Property TBF_LastEvaluatedPeakIndex() As Single
       Get
           Return m_TBF_LastEvaluatedPeakIndex
       End Get
   End Property

   Public ReadOnly Property ThresholdUpperRange() As Int64
       Get
           Return m_ThresholdUpperRange
       End Get
   End Property

   Public ReadOnly Property ThresholdBottomRange() As Int64
       Get
           Return m_ThresholdBottomRange
       End Get
   End Property

   Public ReadOnly Property ConversionFactor() As Single
       Get
           Return m_ConversionFactor
       End Get
   End Property

   Public ReadOnly Property MiddleFrequency() As Single
       Get
           Return m_MiddleFrequency
       End Get
   End Property

   Public ReadOnly Property SensorTemperature() As Single
       Get
           Return m_SensorTemperature
       End Get
   End Property

   Public ReadOnly Property InnerDiameterOfExtension() As Single
       Get
           Return m_InnerDiameterOfExtensions
       End Get
   End Property

   Public ReadOnly Property DeviceCalculatedConversionFactor() As Single
       Get
           Return m_DeviceCalculatedConversionFactor
       End Get
   End Property

   Public ReadOnly Property DeviceCalculatedConversionOffset() As Single
       Get
           Return m_DeviceCalculatedConversionOffset
       End Get
   End Property

   ''' <summary>
   ''' Returns the buffer given to the constructor, header bytes included, or Nothing if that
   ''' buffer was shorter than 72 bytes.
   ''' </summary>
   Public ReadOnly Property SpectrumRawData() As Byte()
       Get
           Return m_SpectrumRawData
       End Get
   End Property

   ''' <summary>
   ''' Returns the internal array itself, so a caller that writes into it changes this object's
   ''' spectrum. The value is Nothing when the constructor found no spectrum bytes; otherwise it
   ''' always has 1024 entries.
   ''' </summary>
   Public ReadOnly Property SpectrumLong() As Int64()
       Get
           Return m_SpectrumValuesLong
       End Get
   End Property

#End Region 'Public Properties

#Region "public methods"

   ''' <summary>
   ''' Converts the whole byte array, starting at index 0, into UInt16 values, using the same True
   ''' flag as the header reads. Passing Nothing clears any stored signal. The parameter is ByRef,
   ''' but the method never reassigns it.
   ''' </summary>
   Public Sub setTimeSignalAsBytes(ByRef value As Byte())
       If (Not value Is Nothing) Then
           m_TimeSignalInteger = SimpleHelpFunctions.FullByteArrayToUnsigned16(value, 0, True)
       Else
           m_TimeSignalInteger = Nothing
       End If
   End Sub

   ''' <summary>
   ''' Stores the caller's array reference unchanged, with no conversion or copy; Nothing clears the
   ''' stored signal.
   ''' </summary>
   Public Sub setTimeSignalAsUInt16(ByVal value As UInt16())
       m_TimeSignalInteger = value
   End Sub

   ''' <summary>
   ''' Returns the array stored by whichever setter ran last, or Nothing if neither has been called.
   ''' </summary>
   Public Function getTimeSignalAsUInt16() As UInt16()
       Return m_TimeSignalInteger
   End Function

#End Region 'public methods

#Region "private attributes"

   Private m_SpectrumRawData As Byte()
   Private m_BlockSize As Integer

   Private m_SearchRangeStartIndex As Integer
   Private m_SearchRangeEndIndex As Integer
   Private m_PlausibilityRangeStartIndex As Integer
   Private m_PlausibilityRangeEndIndex As Integer
   Private m_TankBottomRangeStartIndex As Integer
   Private m_TankBottomRangeEndIndex As Integer
   Private m_TBF_PlausibilityRangeStartIndex As Integer
   Private m_TBF_PlausibilityRangeEndIndex As Integer
   Private m_BlockDistanceIndex As Integer
   Private m_MaximumPeakIndex As Integer
   Private m_MaximumPeakAmplitude As Int64
   Private m_LastEvaluatedPeakIndex As Single
   Private m_TBF_MaximumPeakIndex As Integer
   Private m_TBF_MaximumPeakAmplitude As Int64
   Private m_TBF_LastEvaluatedPeakIndex As Single
   Private m_ThresholdUpperRange As Int64
   Private m_ThresholdBottomRange As Int64
   Private m_ConversionFactor As Single
   Private m_MiddleFrequency As Single
   Private m_SensorTemperature As Single
   Private m_InnerDiameterOfExtensions As Single
   Private m_DeviceCalculatedConversionFactor As Single
   Private m_DeviceCalculatedConversionOffset As Single
   ''' <summary>
   ''' This field is either Nothing or exactly 1024 elements long; only the constructor assigns it.
   ''' </summary>
   Private m_SpectrumValuesLong As Int64()
   ''' <summary>
   ''' Both setters write this one field, so the last call wins, whether it passed bytes or UInt16
   ''' values.
   ''' </summary>
   Private m_TimeSignalInteger As UInt16()

#End Region 'private attributes

End Class
