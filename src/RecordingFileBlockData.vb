' Defines two block types built on CRecordingFileBlock: an empty-spectrum block and an
' extended-data block holding one volume flow value. The empty-spectrum block handles two layouts.
' The file layout places its fields from block byte 16 in the byte order the helpers use and ends
' with 1024 plain UInt32 lines. The device block-transfer layout byte-reverses every field and
' compresses the lines. SetDataPortion keeps DataPortion in file form for GetBlockData, while
' GetByteArrayToWriteToDevice builds the device form on demand.
Imports System.Text.ASCIIEncoding

Public Class CRecordingFileEmptySpectrumData
    Inherits CRecordingFileBlock

    ''' <summary>
    ''' File offsets are block-relative and equal 16 plus the field's position in the data portion
    ''' built by SetDataPortion. Byte 16 holds the unused byte, 17 the recording type and 18 the
    ''' point count, up to 38, where the lines begin.
    ''' </summary>
    Const EMPTY_SPECTRUM_RECORDING_TYPE_FILE_OFFSET As Integer = 17
    Const EMPTY_SPECTRUM_RECORDING_NO_OF_POINTS_FILE_OFFSET As Integer = 18
    Const EMPTY_SPECTRUM_GAIN_FILE_OFFSET As Integer = 20
    Const EMPTY_SPECTRUM_PARTIAL_DISTANCE_FILE_OFFSET As Integer = 22
    Const EMPTY_SPECTRUM_ZERO_DISTANCE_FILE_OFFSET As Integer = 26
    Const EMPTY_SPECTRUM_MAX_DISTANCE_FILE_OFFSET As Integer = 30
    Const EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_OFFSET As Integer = 34
    Const EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_OFFSET As Integer = 36
    Const EMPTY_SPECTRUM_FILE_DATA_OFFSET As Integer = 38

    ''' <summary>
    ''' Device offsets: the recording type takes a 4-byte integer at 0, so every later field sits
    ''' two bytes further on than in the data portion (points at 4 here, at 2 there), and the
    ''' compressed lines start at 24.
    ''' </summary>
    Const EMPTY_SPECTRUM_RECORDING_TYPE_BLOCKTRANSFER_OFFSET As Integer = 0
    Const EMPTY_SPECTRUM_RECORDING_NO_OF_POINTS_BLOCKTRANSFER_OFFSET As Integer = 4
    Const EMPTY_SPECTRUM_GAIN_BLOCKTRANSFER_OFFSET As Integer = 6
    Const EMPTY_SPECTRUM_PARTIAL_DISTANCE_BLOCKTRANSFER_OFFSET As Integer = 8
    Const EMPTY_SPECTRUM_ZERO_DISTANCE_BLOCKTRANSFER_OFFSET As Integer = 12
    Const EMPTY_SPECTRUM_MAX_DISTANCE_BLOCKTRANSFER_OFFSET As Integer = 16
    Const EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_BLOCKTRANSFER_OFFSET As Integer = 20
    Const EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_BLOCKTRANSFER_OFFSET As Integer = 22
    Const EMPTY_SPECTRUM_LINES_BLOCKTRANSFER_OFFSET As Integer = 24

    Const BYTE_SIZE As Integer = 1
    Const SINGLE_VALUE_SIZE As Integer = 4
    Const INTEGER32_VALUE_SIZE As Integer = 4
    Const UINT32_VALUE_SIZE As Integer = 4
    Const UINT16_VALUE_SIZE As Integer = 2

    'Private members to store attributes of the empty spectrum
    Private m_EmptySpectrum_UNUSED As Byte
    Private m_EmptySpectrumRecordingType As Byte
    Private m_EmptySpectrumNoOfPoints As UInt16
    Private m_EmptySpectrumValid As UInt16
    Private m_EmptySpectrumPartialDistance As Single
    Private m_EmptySpectrumZeroDistance As Single
    Private m_EmptySpectrumMaxDistance As Single
    Private m_EmptySpectrumNumberOfSubBands As UInt16
    Private m_EmptySpectrumHighPassFilterType As UInt16
    ''' <summary>
    ''' Starts empty; once spectrum data is present it holds exactly 1024 lines. SetDataPortion and
    ''' IsValidBlock treat an empty array as no spectrum.
    ''' </summary>
    Private m_SpectrumLines As UInt32() = {}


    'CONSTRUCTOR for reading data from file.
    Public Sub New(ByVal a_ByteArray As Byte())
        ' The array must hold the fixed fields up to byte 37, where the high pass filter type
        ' ends. Byte 16 is skipped, so the unused field stays 0.
        MyBase.New(a_ByteArray)

        'Gain from file is empty spectrum recording type
        m_EmptySpectrumRecordingType = a_ByteArray(EMPTY_SPECTRUM_RECORDING_TYPE_FILE_OFFSET)

        m_EmptySpectrumNoOfPoints = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_RECORDING_NO_OF_POINTS_FILE_OFFSET, UINT16_VALUE_SIZE))
        m_EmptySpectrumValid = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_GAIN_FILE_OFFSET, UINT16_VALUE_SIZE))
        m_EmptySpectrumPartialDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_PARTIAL_DISTANCE_FILE_OFFSET, SINGLE_VALUE_SIZE))
        m_EmptySpectrumZeroDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_ZERO_DISTANCE_FILE_OFFSET, SINGLE_VALUE_SIZE))
        m_EmptySpectrumMaxDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_MAX_DISTANCE_FILE_OFFSET, SINGLE_VALUE_SIZE))
        m_EmptySpectrumNumberOfSubBands = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_OFFSET, UINT16_VALUE_SIZE))
        m_EmptySpectrumHighPassFilterType = CByteArrayHelperRecordingFile.ByteArrayToUInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_OFFSET, UINT16_VALUE_SIZE))


        ' Any byte past offset 38 counts as spectrum data. The loop then reads a fixed 1024
        ' four-byte lines, line i at 38 + 4 * i, so the last one ends at byte 4133.
        Dim l_SpectrumArraySize As Integer = a_ByteArray.Length - EMPTY_SPECTRUM_FILE_DATA_OFFSET

        ' If single spectrum data is present (instead of only meta data)
        If l_SpectrumArraySize > 0 Then
            m_SpectrumLines = New UInt32(1023) {}
            For i As Integer = 0 To 1023
                m_SpectrumLines(i) = CByteArrayHelperRecordingFile.ByteArrayToUInt32(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_FILE_DATA_OFFSET + SINGLE_VALUE_SIZE * i, SINGLE_VALUE_SIZE))
            Next
        End If
    End Sub


    ''' <summary>
    ''' Reverses the given array in place and returns that same instance, so the caller's bytes are
    ''' reordered too; each caller here passes an array made for a single field.
    ''' </summary>
    Private Function ReverseArray(ByVal a_Array As Byte()) As Byte()
        System.Array.Reverse(a_Array)
        Return a_Array
    End Function


    'CONSTRUCTOR for reading data from blocktransfer
    Public Sub New(ByVal a_ByteArray As Byte(), ByVal a_FromBlockTransfer As Boolean)
        ' Sets block id 2 here because this overload runs no base constructor with bytes.
        BlockId = 2
        m_EmptySpectrum_UNUSED = 0

        ' A Nothing array leaves every field zero and the lines empty; SetDataPortion still builds
        ' the 22-byte metadata portion, and IsValidBlock then returns False. The recording type
        ' arrives as a 4-byte integer and is narrowed by CByte, which throws OverflowException
        ' above 255 under default checked conversion.
        If a_ByteArray IsNot Nothing Then
            'Gain from file is empty spectrum recording type
            m_EmptySpectrumRecordingType = CByte(CByteArrayHelperRecordingFile.ByteArrayToUInt32(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_RECORDING_TYPE_BLOCKTRANSFER_OFFSET, INTEGER32_VALUE_SIZE))))
            ' Each device field is reversed before conversion because the device order is the
            ' opposite of the order the helpers expect; GetByteArrayToWriteToDevice reverses the
            ' same way.
            m_EmptySpectrumNoOfPoints = CByteArrayHelperRecordingFile.ByteArrayToUInt16(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_RECORDING_NO_OF_POINTS_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
            m_EmptySpectrumValid = CByteArrayHelperRecordingFile.ByteArrayToUInt16(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_GAIN_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
            m_EmptySpectrumPartialDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_PARTIAL_DISTANCE_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
            m_EmptySpectrumZeroDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_ZERO_DISTANCE_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
            m_EmptySpectrumMaxDistance = CByteArrayHelperRecordingFile.ByteArrayToSingle(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_MAX_DISTANCE_BLOCKTRANSFER_OFFSET, SINGLE_VALUE_SIZE)))
            m_EmptySpectrumNumberOfSubBands = CByteArrayHelperRecordingFile.ByteArrayToUInt16(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_NUMBER_OF_SUB_BANDS_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))
            m_EmptySpectrumHighPassFilterType = CByteArrayHelperRecordingFile.ByteArrayToUInt16(ReverseArray(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_HIGH_PASS_FILTER_TYPE_BLOCKTRANSFER_OFFSET, UINT16_VALUE_SIZE)))

            ' Lines are present only when the array is longer than the 24 metadata bytes.
            ' Everything from byte 24 on is treated as one compressed stream and expanded into a
            ' new 1024-line array.
            Dim l_SpectrumArraySize As Integer = a_ByteArray.Length - EMPTY_SPECTRUM_LINES_BLOCKTRANSFER_OFFSET

            ' If single spectrum data is present (instead of only meta data)
            If l_SpectrumArraySize > 0 Then
                Dim l_CompressedSpectrumLines() As Byte

                l_CompressedSpectrumLines = CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, EMPTY_SPECTRUM_LINES_BLOCKTRANSFER_OFFSET, a_ByteArray.Length - EMPTY_SPECTRUM_LINES_BLOCKTRANSFER_OFFSET)

                If Not l_CompressedSpectrumLines Is Nothing AndAlso l_CompressedSpectrumLines.Length > 0 Then
                    m_SpectrumLines = New UInt32(1023) {}
                    SimpleHelpFunctions.DecompressSpectrumLines(m_SpectrumLines, l_CompressedSpectrumLines)
                End If
            End If
        End If

        ' DataPortion is kept in file layout, so GetBlockData writes the form the file constructor
        ' reads.
        SetDataPortion()
    End Sub


    ''' <summary>
    ''' The block counts as invalid only when every metadata field is zero and there are no lines. A
    ''' single nonzero field, such as a point count of 1, or any spectrum lines make it valid.
    ''' </summary>
    Public Overrides Function IsValidBlock() As Boolean
        Dim l_ValidBlock As Boolean = True

        If m_EmptySpectrumRecordingType = 0 AndAlso m_EmptySpectrumNoOfPoints = 0 AndAlso m_EmptySpectrumValid = 0 AndAlso m_EmptySpectrumPartialDistance = 0 AndAlso m_EmptySpectrumZeroDistance = 0 AndAlso m_EmptySpectrumMaxDistance = 0 AndAlso m_EmptySpectrumNumberOfSubBands = 0 AndAlso m_EmptySpectrumHighPassFilterType = 0 Then
            If m_SpectrumLines Is Nothing OrElse m_SpectrumLines.Length = 0 Then
                l_ValidBlock = False
            End If
        End If

        Return l_ValidBlock
    End Function


    ''' <summary>
    ''' Builds the file-layout data portion: 1 + 1 + 2 + 2 + 4 + 4 + 4 + 2 + 2 = 22 metadata bytes.
    ''' When lines exist, 1024 x 4 = 4096 line bytes follow, for 4118 bytes in full.
    ''' </summary>
    Private Sub SetDataPortion()
        Dim l_NewDataPortion() As Byte = {}
        Dim l_TemporaryDataPortion() As Byte

        l_TemporaryDataPortion = {m_EmptySpectrum_UNUSED}
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = {m_EmptySpectrumRecordingType}
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumNoOfPoints)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumValid)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumPartialDistance)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumZeroDistance)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumMaxDistance)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumNumberOfSubBands)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumHighPassFilterType)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        ' The loop assumes 1024 lines, the size both constructors allocate.
        If Not m_SpectrumLines Is Nothing AndAlso m_SpectrumLines.Length > 0 Then
            For i As Integer = 0 To 1023
                l_TemporaryDataPortion = CByteArrayHelperRecordingFile.UInt32ToByteArray(m_SpectrumLines(i))
                l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)
            Next
        End If

        Me.DataPortion = l_NewDataPortion
    End Sub


    ''' <summary>
    ''' Builds the device layout that the block-transfer constructor reads. Every field is
    ''' byte-reversed and the recording type is widened to a 4-byte integer, giving 4 + 2 + 2 + 4 +
    ''' 4 + 4 + 2 + 2 = 24 bytes, followed by the compressed lines if any. The unused byte is not
    ''' sent.
    ''' </summary>
    Public Function GetByteArrayToWriteToDevice() As Byte()
        Dim l_NewDataPortion() As Byte = {}
        Dim l_TemporaryDataPortion() As Byte
        Dim l_EmptySpectrumRecordingType As Integer = m_EmptySpectrumRecordingType

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.Int32ToByteArray(l_EmptySpectrumRecordingType))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumNoOfPoints))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumValid))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumPartialDistance))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumZeroDistance))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.SingleToByteArray(m_EmptySpectrumMaxDistance))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumNumberOfSubBands))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        l_TemporaryDataPortion = ReverseArray(CByteArrayHelperRecordingFile.UInt16ToByteArray(m_EmptySpectrumHighPassFilterType))
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        If Not m_SpectrumLines Is Nothing AndAlso m_SpectrumLines.Length > 0 Then
            Dim l_CompressedSpectrumLines() As Byte

            ' The compressed result is appended only when non-empty, so a device array without
            ' lines is exactly 24 bytes.
            l_CompressedSpectrumLines = SimpleHelpFunctions.CompressSpectrumLines(m_SpectrumLines)

            If Not l_CompressedSpectrumLines Is Nothing AndAlso l_CompressedSpectrumLines.Length > 0 Then
                l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_CompressedSpectrumLines)
            End If
        End If

        GetByteArrayToWriteToDevice = l_NewDataPortion
    End Function


    ''' <summary>
    ''' Concatenates the block header with the current DataPortion, which the constructors and
    ''' SetDataPortion keep in file layout.
    ''' </summary>
    Public Overrides Function GetBlockData() As Byte()
        Dim blockdata() As Byte
        Dim dp() As Byte

        blockdata = Me.GetBlockHeader
        dp = DataPortion
        GetBlockData = CByteArrayHelperRecordingFile.ByteArrCon(blockdata, dp)
        DataPortion = dp
    End Function

End Class


'Recording Page Enhancement:
Public Class CRecordingFileExtendedData
    Inherits CRecordingFileBlock

    ''' <summary>
    ''' Volume flow is the only field: a 4-byte Single at data-portion offset 0, i.e. block byte 16.
    ''' </summary>
    Private Const OFFSET_VOLUME_FLOW As Integer = 0

    Private Const DATA_PORTION_LENGTH As Integer = 4

    'Extended data:
    Private m_VolumeFlowValue As Single

    'CONSTRUCTOR for reading data from file.
    Public Sub New(ByVal a_ByteArray As Byte())
        ' Takes everything from byte 16 on, then the first 4 bytes of that as the Single; any
        ' further bytes are ignored.
        MyBase.New(a_ByteArray)

        Dim l_temp() As Byte
        l_temp = CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, 16)
        m_VolumeFlowValue = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(l_temp, OFFSET_VOLUME_FLOW, 4))

    End Sub


    'CONSTRUCTOR for writing data to file
    Public Sub New()
        ' base constructor called implicitly.
        Me.BlockId = 32

        'Default values:
        m_VolumeFlowValue = 0.0
    End Sub


    ''' <summary>
    ''' DataPortion is filled only by the VolumeFlowValue setter, since neither constructor calls
    ''' SetDataPortion. Set the value before calling this so the 4 volume-flow bytes follow the
    ''' header.
    ''' </summary>
    Public Overrides Function GetBlockData() As Byte()
        Dim blockdata() As Byte
        Dim dp() As Byte


        blockdata = Me.GetBlockHeader
        dp = DataPortion
        GetBlockData = CByteArrayHelperRecordingFile.ByteArrCon(blockdata, dp)
        DataPortion = dp
    End Function

    Private Sub SetDataPortion()
        Dim l_NewDataPortion() As Byte = {}
        Dim l_TemporaryDataPortion() As Byte

        l_TemporaryDataPortion = CByteArrayHelperRecordingFile.SingleToByteArray(m_VolumeFlowValue)
        l_NewDataPortion = CByteArrayHelperRecordingFile.ByteArrCon(l_NewDataPortion, l_TemporaryDataPortion)

        Me.DataPortion = l_NewDataPortion
    End Sub

    Public Overrides Function IsValidBlock() As Boolean
        Throw New System.NotImplementedException
    End Function

    Public Property VolumeFlowValue() As Single
        Get
            VolumeFlowValue = m_VolumeFlowValue
        End Get
        Set(ByVal Value As Single)
            ' Each assignment rebuilds the data portion, keeping DataPortion in step with the
            ' stored value.
            m_VolumeFlowValue = Value
            Me.SetDataPortion()
        End Set
    End Property

End Class
