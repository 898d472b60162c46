''' <summary>
''' Parses a byte buffer made of a fixed 24-byte header and an optional compressed block of spectrum
''' lines. The constructor does all the work: it reads eight header fields at fixed offsets through
''' SimpleHelpFunctions and stores them. If bytes remain after the header, it passes them to
''' DecompressSpectrumLines with a 1024-entry UInt32 buffer, then converts that buffer into a Long
''' array. The read-only properties only return the stored values and the buffer that was passed in,
''' which is kept as the same reference.
''' </summary>
<Serializable()> _
Public Class CEmptySpectrumData

    ''' <summary>
    ''' Byte offsets into the header, each starting where the previous field ends (4+2+2+4+4+4+2+2 =
    ''' 24), so BYTE_ARRAY_START_INDEX equals the header size and widening any field shifts every
    ''' later offset.
    ''' </summary>
    Private Const EMPTY_SPECTRUM_RECORDING_TYPE_INDEX_START As Integer = 0 'UINT32
    Private Const EMPTY_SPECTRUM_NUMBER_OF_POINTS_INDEX_START As Integer = 4 'SHORT
    Private Const EMPTY_SPECTRUM_VALID_INDEX_START As Integer = 6 'SHORT
    Private Const EMPTY_SPECTRUM_PARTIAL_DISTANCE_INDEX_START As Integer = 8 'FLOAT
    Private Const EMPTY_SPECTRUM_ZERO_DISTANCE_INDEX_START As Integer = 12 'FLOAT
    Private Const EMPTY_SPETRUM_MAX_DISTANCE_START_INDEX As Integer = 16 'FLOAT
    Private Const EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_START_INDEX As Integer = 20 'SHORT
    Private Const EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_START_INDEX As Integer = 22 'SHORT
    Private Const BYTE_ARRAY_START_INDEX As Integer = 24

    Private Const FIELD_ITEM_SIZE As Integer = 4

    ''' <summary>
    ''' Holds the constructor argument itself, so later changes to that array by the caller show
    ''' through EmptySpectrumRawData.
    ''' </summary>
    Private m_EmptySpectrumRawData() As Byte

    ''' <summary>
    ''' Kept in a Long, which can hold the full unsigned 32-bit range without turning large values
    ''' negative.
    ''' </summary>
    Private m_EmptySpectrumRecordingType As Long
    Private m_EmptySpectrumNumberOfPoints As Integer
    Private m_EmptySpectrumValid As Integer
    Private m_EmptySpectrumPartialDistance As Single
    Private m_EmptySpectrumZeroDistance As Single
    Private m_EmptySpectrumMaxDistance As Single
    Private m_NumberOfSubBands As Integer
    Private m_HighPassFilterType As Integer

    ''' <summary>
    ''' Decoded spectrum lines: zero-length when nothing follows the header, otherwise exactly 1024
    ''' entries, whatever the size of the compressed block.
    ''' </summary>
    Private m_EmptySpectrumValuesInteger() As Long

    Public Sub New(ByVal a_EmptySpectrumValueBytes() As Byte)
        m_EmptySpectrumRawData = a_EmptySpectrumValueBytes

        m_EmptySpectrumRecordingType = SimpleHelpFunctions.PartialByteArrayToUnsignedIntegerAsLong(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_RECORDING_TYPE_INDEX_START, True)
        m_EmptySpectrumNumberOfPoints = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_NUMBER_OF_POINTS_INDEX_START, True)
        m_EmptySpectrumValid = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_VALID_INDEX_START, True)
        m_EmptySpectrumPartialDistance = SimpleHelpFunctions.PartialByteArrayToSingle(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_PARTIAL_DISTANCE_INDEX_START, True)
        m_EmptySpectrumZeroDistance = SimpleHelpFunctions.PartialByteArrayToSingle(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_ZERO_DISTANCE_INDEX_START, True)
        m_EmptySpectrumMaxDistance = SimpleHelpFunctions.PartialByteArrayToSingle(a_EmptySpectrumValueBytes, EMPTY_SPETRUM_MAX_DISTANCE_START_INDEX, True)
        m_NumberOfSubBands = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_START_INDEX, True)
        m_HighPassFilterType = SimpleHelpFunctions.PartialByteArrayToUnsigned16AsInteger(a_EmptySpectrumValueBytes, EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_START_INDEX, True)

        ' ReDim to -1 makes a zero-length array rather than Nothing, so callers such as CTrendData
        ' can always read EmptySpectrumLong.Length.
        ReDim m_EmptySpectrumValuesInteger(-1)
        ' Example: a 24-byte buffer gives 0 and skips decoding, while a 100-byte buffer yields a
        ' 76-byte compressed block copied from offset 24.
        If ((a_EmptySpectrumValueBytes.Length - BYTE_ARRAY_START_INDEX) > 0) Then
            Dim temp_CompressedByteArray() As Byte
            temp_CompressedByteArray = SimpleHelpFunctions.GetSubArray(a_EmptySpectrumValueBytes, BYTE_ARRAY_START_INDEX, a_EmptySpectrumValueBytes.Length - BYTE_ARRAY_START_INDEX)
            If ((temp_CompressedByteArray IsNot Nothing) AndAlso (temp_CompressedByteArray.Length > 0)) Then
                Dim temp_UInt32() As UInt32
                ' The destination is fixed at indices 0 to 1023 and is passed together with the
                ' compressed bytes to DecompressSpectrumLines.
                ReDim temp_UInt32(1023)
                SimpleHelpFunctions.DecompressSpectrumLines(temp_UInt32, temp_CompressedByteArray)
                ' Sized to match the 1024-entry UInt32 buffer before the two are handed to the
                ' conversion.
                ReDim m_EmptySpectrumValuesInteger(1023)
                SimpleHelpFunctions.ConvertUInt32ArrayToLongArray(temp_UInt32, m_EmptySpectrumValuesInteger)
            End If
       End If

    End Sub

    Public ReadOnly Property EmptySpectrumRecordingType() As Long
        Get
            Return Me.m_EmptySpectrumRecordingType
        End Get

    End Property

    Public ReadOnly Property EmptySpectrumNumberOfPoints() As Integer
        Get
            Return Me.m_EmptySpectrumNumberOfPoints
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumValid() As Integer
        Get
            Return Me.m_EmptySpectrumValid
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumPartialDistance() As Single
        Get
            Return Me.m_EmptySpectrumPartialDistance
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumZeroDistance() As Single
        Get
            Return Me.m_EmptySpectrumZeroDistance
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumMaxDistance() As Single
        Get
            Return Me.m_EmptySpectrumMaxDistance
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumNumberOfSubBands() As Integer
        Get
            Return Me.m_NumberOfSubBands
        End Get
    End Property

    Public ReadOnly Property HighPassFilterType() As Integer
        Get
            Return Me.m_HighPassFilterType
        End Get
    End Property


    Public ReadOnly Property EmptySpectrumRawData() As Byte()
        Get
            Return Me.m_EmptySpectrumRawData
        End Get

    End Property

    ''' <summary>
    ''' Returns the internal array, not a copy; a zero-length result means the buffer held no
    ''' compressed data after the header.
    ''' </summary>
    Public ReadOnly Property EmptySpectrumLong() As Long()
        Get
            Return Me.m_EmptySpectrumValuesInteger

        End Get

    End Property

End Class
