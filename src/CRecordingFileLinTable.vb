''' <summary>
''' Holds a linearization table block: one table-type byte, one point-count byte, then one pair of
''' 4-byte Singles (measured distance, linearized distance) per point. The byte-array constructor
''' parses that payload into the fields. The value constructor and every property setter go the
''' other way, rebuilding the base DataPortion through SetDataPortion so the stored payload follows
''' the fields. GetBlockData puts the base block header in front of that payload.
''' </summary>
Public Class CRecordingFileLinTable
    Inherits CRecordingFileBlock

#Region "constants"
    '
    ' The payload offsets and element length
    '


    Private Const OFFSET_CONV_TABLE_TYPE As Integer = 0
    Private Const OFFSET_NUM_POINTS As Integer = 1
    Private Const OFFSET_LIN_TABLE_VALS As Integer = 2
    ''' <summary>
    ''' Point i starts at OFFSET_LIN_TABLE_VALS + 8*i, so point 3 begins at 2 + 24 = 26.
    ''' </summary>
    Private Const VALUE_PAIR_SIZE As Integer = 8 'Two Floats
    Private Const SINGLE_VALUE_SIZE As Integer = 4

#End Region

#Region "member variables"

    Private m_ConvTableType As Integer
    ''' <summary>
    ''' Type and count are written with CByte, so values outside 0 to 255 raise an OverflowException
    ''' when the payload is rebuilt.
    ''' </summary>
    Private m_NumOfPoints As Integer

    ''' <summary>
    ''' A bound of -1 gives empty arrays of length 0, not Nothing.
    ''' </summary>
    Private m_MeasuredDistance(-1) As Single
    Private m_LinearizedDistance(-1) As Single

#End Region

#Region "Property"

    Public Property ConvTableType() As Integer
        Get
            Return m_ConvTableType
        End Get
        Set(ByVal value As Integer)
            m_ConvTableType = value
            ' Every setter reserializes at once, so a bad intermediate state fails right away.
            Call SetDataPortion()
        End Set
    End Property

    Public Property NumberOfPoints() As Integer
        Get
            Return m_NumOfPoints
        End Get
        Set(ByVal value As Integer)
            m_NumOfPoints = value
            ' Raising the count above either array's length makes SetDataPortion index past the
            ' end, so assign larger arrays before the count.
            Call SetDataPortion()
        End Set
    End Property

    Public Property MeasuredDistance() As Single()
        Get
            Return m_MeasuredDistance
        End Get
        Set(ByVal value As Single())
            m_MeasuredDistance = value
            Call SetDataPortion()
        End Set
    End Property

    Public Property LinearizedDistance() As Single()
        Get
            Return m_LinearizedDistance
        End Get
        Set(ByVal value As Single())
            m_LinearizedDistance = value
            Call SetDataPortion()
        End Set
    End Property


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Create a new object from a given byte array
    ''' Complete constructor
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_ByteArray As Byte())
        MyBase.New(a_ByteArray)

        Dim tmpBlockData As Byte()

        ' The payload is taken from position 16 of the raw block; the bytes before it go to the
        ' base constructor.
        tmpBlockData = CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, 16)
        m_ConvTableType = CInt(tmpBlockData(OFFSET_CONV_TABLE_TYPE))
        m_NumOfPoints = CInt(tmpBlockData(OFFSET_NUM_POINTS))

        ReDim m_MeasuredDistance(-1)
        ReDim m_LinearizedDistance(-1)


        ' A count of zero skips the loop and leaves both arrays empty.
        For i As Integer = 0 To m_NumOfPoints - 1

            Dim valueBlock() As Byte
            valueBlock = CByteArrayHelperRecordingFile.GetSubArray(tmpBlockData, OFFSET_LIN_TABLE_VALS + (VALUE_PAIR_SIZE * i), VALUE_PAIR_SIZE)

            ' Each ReDim Preserve adds one slot at index Length, so after n passes both arrays
            ' hold n values in file order.
            ReDim Preserve m_MeasuredDistance(m_MeasuredDistance.Length)
            ' Bytes 0 to 3 of the pair are the measured value and bytes 4 to 7 the linearized
            ' value.
            m_MeasuredDistance(m_MeasuredDistance.Length - 1) = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(valueBlock, 0, SINGLE_VALUE_SIZE))
            ReDim Preserve m_LinearizedDistance(m_LinearizedDistance.Length)
            m_LinearizedDistance(m_LinearizedDistance.Length - 1) = CByteArrayHelperRecordingFile.ByteArrayToSingle(CByteArrayHelperRecordingFile.GetSubArray(valueBlock, SINGLE_VALUE_SIZE, SINGLE_VALUE_SIZE))
        Next

    End Sub

    ''' <summary>
    ''' Create a new empty object 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        ' DataPortion is not rebuilt here, so the payload stays as the base constructor leaves it
        ' until a setter runs.
        BlockId = 1
        m_ConvTableType = 0
        m_NumOfPoints = 0
    End Sub

    ''' <summary>
    ''' Create a new object from the given values
    ''' Complete constructor
    ''' </summary>
    ''' <param name="a_ConvTableType"></param>
    ''' <param name="a_NumOfPoints"></param>
    ''' <param name="a_MeasuredDistance"></param>
    ''' <param name="a_LinearizedDistance"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_ConvTableType As Integer, ByVal a_NumOfPoints As Integer, ByVal a_MeasuredDistance As Single(), ByVal a_LinearizedDistance As Single())

        ' The parameterless base constructor runs implicitly before this.
        BlockId = 1

        m_ConvTableType = a_ConvTableType
        m_NumOfPoints = a_NumOfPoints
        ' The caller's arrays are kept by reference, so later edits to them show up at the next
        ' rebuild.
        m_MeasuredDistance = a_MeasuredDistance
        m_LinearizedDistance = a_LinearizedDistance

        ' Both arrays need at least a_NumOfPoints elements, or the rebuild fails with an index
        ' error.
        Call SetDataPortion()
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' check if Block is valid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function IsValidBlock() As Boolean

        Dim valid As Boolean = True

        ' Must be called only when function block was initialized.
        If m_ConvTableType = 0 AndAlso m_NumOfPoints = 0 AndAlso (m_MeasuredDistance Is Nothing OrElse m_MeasuredDistance.Length = 0) _
          AndAlso (m_LinearizedDistance Is Nothing OrElse m_LinearizedDistance.Length = 0) Then
            valid = False
        End If
        Return valid
    End Function


    ''' <summary>
    ''' private function to fill the data portion in the block
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDataPortion()
        Dim arr As Byte()
        arr = New Byte() {}

        Dim datas As Byte()

        ' For 3 points the payload is 2 + 3*8 = 26 bytes: type, count, then three 8-byte pairs.
        datas = New Byte() {CByte(m_ConvTableType)}
        arr = CByteArrayHelperRecordingFile.ByteArrCon(arr, datas)
        datas = New Byte() {CByte(m_NumOfPoints)}
        arr = CByteArrayHelperRecordingFile.ByteArrCon(arr, datas)

        ' The loop is driven by m_NumOfPoints, not by the array lengths, so array elements past
        ' the count are not written.
        For i As Integer = 0 To m_NumOfPoints - 1
            Dim valueBlock As Byte() = New Byte() {}
            datas = CByteArrayHelperRecordingFile.SingleToByteArray(m_MeasuredDistance(i))
            valueBlock = CByteArrayHelperRecordingFile.ByteArrCon(valueBlock, datas)

            datas = CByteArrayHelperRecordingFile.SingleToByteArray(m_LinearizedDistance(i))
            valueBlock = CByteArrayHelperRecordingFile.ByteArrCon(valueBlock, datas)

            arr = CByteArrayHelperRecordingFile.ByteArrCon(arr, valueBlock)
        Next
        MyBase.DataPortion = arr

    End Sub

    ''' <summary>
    ''' Returns the the current block data.
    ''' Data block incl block header and payload
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetBlockData() As Byte()
        Dim returnValue As Byte()

        ' The header comes from the base class and DataPortion is appended unchanged, so the
        ' payload is only as current as the last SetDataPortion call.
        returnValue = GetBlockHeader()
        returnValue = CByteArrayHelperRecordingFile.ByteArrCon(returnValue, DataPortion)

        'Return data block incl block header and payload
        Return returnValue
    End Function

#End Region

End Class
