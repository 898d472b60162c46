''' <summary>
''' Parses and rebuilds the fixed 16-byte header of a recording-file block, followed by a variable
''' data portion, and converts the stored day and millisecond counters to and from a Date. The
''' byte-array constructor reads the header fields at fixed offsets and copies DataPortionLength
''' bytes starting at offset 16. GetBlockHeader writes the same fields back in the same order, so
''' subclasses can build a complete block by appending their own data. CRecordingFileCommentData
''' stores a comment string and re-encodes it into DataPortion whenever it is set, which keeps the
''' serialized bytes and the stored length consistent.
''' </summary>
Public MustInherit Class CRecordingFileBlock

    Protected Const INITIAL_SIZE As Integer = 16

    Private Const OFFSET_BLK_ID As Integer = 0
    Private Const OFFSET_TIME_PORTION As Integer = 2
    Private Const OFFSET_DATE_PORTION As Integer = 6
    Private Const OFFSET_DATA_PORTION_LENGTH As Integer = 10
    Private Const OFFSET_UNUSED As Integer = 12
    Private Const OFFSET_DATA_PORTION As Integer = 16

    Private m_BlkId As Short
    Private m_TimeStampTime As Integer
    Private m_TimeStampDate As Integer
    Private m_DataPortionLength As Short
    Private m_DataPortion As Byte() = New Byte() {}

    ' abstract class 
    Public Sub New(ByVal a_ByteArray As Byte())
        ' Header layout: bytes 0-1 hold the block id, 2-5 the time, 6-9 the date, 10-11 the data
        ' length, and 12-15 are unused; the data starts at offset 16.
        m_BlkId = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, OFFSET_BLK_ID, 2))
        m_TimeStampTime = CByteArrayHelperRecordingFile.ByteArrayToInt32(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, OFFSET_TIME_PORTION, 4))
        m_TimeStampDate = CByteArrayHelperRecordingFile.ByteArrayToInt32(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, OFFSET_DATE_PORTION, 4))
        m_DataPortionLength = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, OFFSET_DATA_PORTION_LENGTH, 2))

        ' A zero or negative length leaves the data portion empty. Otherwise the array must hold
        ' at least 16 + length bytes, or the indexing throws.
        If (DataPortionLength > 0) Then
            For idx As Integer = OFFSET_DATA_PORTION To (OFFSET_DATA_PORTION + m_DataPortionLength) - 1
                ' The array grows by one element per copied byte, so after the loop its length
                ' equals the stored length.
                ReDim Preserve m_DataPortion(0 To m_DataPortion.Length)
                m_DataPortion(m_DataPortion.Length - 1) = a_ByteArray(idx)
            Next
        End If
    End Sub

    ' abstract class 
    Public Sub New()
        m_BlkId = 0
        m_TimeStampDate = 0
        m_TimeStampTime = 0
        m_DataPortionLength = 0
    End Sub

    '-------------------------------------------------------------------------
    Private Function GetDateTime(ByVal a_TimeStampTime As Integer, _
                                 ByVal a_TimeStampDate As Integer) As Date
        ' A date of 1 and a time of 3600000 give 0001-01-02 01:00:00.
        Dim retVal As Date = New Date(1, 1, 1, 0, 0, 0)

        ' numbers of days since 01.01.0001
        retVal = retVal.AddDays(a_TimeStampDate)
        ' number of milliseconds since midnight 
        retVal = retVal.AddMilliseconds(a_TimeStampTime)

        Return retVal
    End Function

    '-------------------------------------------------------------------------
    Private Sub SetDateTime(ByVal a_DateTime As Date)
        ' This reverses GetDateTime: 0001-01-02 01:00:00 gives a date count of 1 and a time of
        ' 3600000. CInt rounds any fraction of a millisecond.
        Dim baseDate As Date = New Date(1, 1, 1, 0, 0, 0)
        Dim justDate As Date = New Date(a_DateTime.Year, a_DateTime.Month, a_DateTime.Day)
        Dim justTime As TimeSpan = a_DateTime - justDate

        ' numbers of days since 01.01.0001
        m_TimeStampDate = CInt(DateDiff(DateInterval.Day, baseDate, a_DateTime))
        ' number of milliseconds since midnight 
        m_TimeStampTime = CInt(justTime.TotalMilliseconds)
    End Sub

    '-------------------------------------------------------------------------
    Protected Function GetBlockHeader() As Byte()
        ' The fields are appended in the same order and with the same widths as the constructor's
        ' offsets, so the result is always 16 bytes. Changing that order would break
        ' round-tripping.
        Dim retVal As Byte() = New Byte() {}
        Dim toAdd As Byte() = Nothing

        toAdd = CByteArrayHelperRecordingFile.Int16ToByteArray(m_BlkId)
        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, toAdd)

        toAdd = CByteArrayHelperRecordingFile.Int32ToByteArray(m_TimeStampTime)
        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, toAdd)

        toAdd = CByteArrayHelperRecordingFile.Int32ToByteArray(m_TimeStampDate)
        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, toAdd)

        toAdd = CByteArrayHelperRecordingFile.Int16ToByteArray(m_DataPortionLength)
        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, toAdd)

        ' Four zero bytes fill the unused slot at offset 12, so the data portion begins at offset
        ' 16.
        toAdd = New Byte(4 - 1) {}
        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, toAdd)

        Return retVal
    End Function

    '-------------------------------------------------------------------------
    Public MustOverride Function GetBlockData() As Byte()

    '-------------------------------------------------------------------------
    Public Property BlockId() As Short
        Get
            Return m_BlkId
        End Get
        Set(ByVal value As Short)
            m_BlkId = value
        End Set
    End Property

    '-------------------------------------------------------------------------
    Public Property TimeStamp() As Date
        Get
            Return GetDateTime(m_TimeStampTime, _
                               m_TimeStampDate)
        End Get
        Set(ByVal a_value As Date)
            SetDateTime(a_value)
        End Set
    End Property

    '-------------------------------------------------------------------------
    Public Property TimeStampTime() As Integer
        Get
            Return m_TimeStampTime
        End Get
        Set(ByVal a_value As Integer)
            m_TimeStampTime = a_value
        End Set
    End Property

    '-------------------------------------------------------------------------
    Public Property TimeStampDate() As Integer
        Get
            Return m_TimeStampDate
        End Get
        Set(ByVal a_value As Integer)
            m_TimeStampDate = a_value
        End Set
    End Property

    '-------------------------------------------------------------------------
    Public Property DataPortionLength() As Short
        Get
            Return m_DataPortionLength
        End Get
        Set(ByVal value As Short)
            m_DataPortionLength = value
        End Set
    End Property

    '-------------------------------------------------------------------------
    Protected Property DataPortion() As Byte()
        Get
            Return m_DataPortion
        End Get
        Set(ByVal value As Byte())
            m_DataPortion = value
            ' The length is kept equal to the array size. CShort throws an overflow exception for
            ' arrays longer than 32767 bytes.
            m_DataPortionLength = CShort(m_DataPortion.Length)
        End Set
    End Property

    '-------------------------------------------------------------------------
    Public ReadOnly Property BlockSize() As Integer
        Get
            ' This uses the actual array size rather than m_DataPortionLength, so the two can
            ' differ if DataPortionLength is set directly.
            Return OFFSET_DATA_PORTION + m_DataPortion.Length
        End Get
    End Property

    '-------------------------------------------------------------------------
    Public MustOverride Function IsValidBlock() As Boolean
End Class

'==========================================================================================
' class CRecordingFileCommentData
'==========================================================================================
Public Class CRecordingFileCommentData
    Inherits CRecordingFileBlock


    Private m_CommentValue As String


    '---------------------------------------------------------
    Sub New(ByVal a_ByteArray As Byte())
        MyBase.New(a_ByteArray)
        ' The comment is decoded from the bytes starting at offset 16, not limited by the header's
        ' length field.
        m_CommentValue = CByteArrayHelperRecordingFile.ByteArrayToString( _
              CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, 16))
    End Sub

    '---------------------------------------------------------
    Sub New()
        ' Block id 16 identifies comment blocks. This constructor does not call SetDataPortion, so
        ' GetBlockData returns only the header until CommentValue is assigned.
        BlockId = 16
        m_CommentValue = ""
    End Sub

    '---------------------------------------------------------
    Sub New(ByVal a_CommentValue As String)
        BlockId = 16
        m_CommentValue = a_CommentValue

        ' Encoding here sets DataPortion, which also updates the header's length field before any
        ' serialization.
        SetDataPortion()
    End Sub


    '---------------------------------------------------------
    Public Overrides Function GetBlockData() As Byte()
        ' The header is built first, from the length that SetDataPortion already stored, and the
        ' encoded comment bytes are appended after it.
        Dim retVal As Byte() = GetBlockHeader()

        retVal = CByteArrayHelperRecordingFile.ByteArrCon(retVal, DataPortion)

        Return retVal
    End Function


    '---------------------------------------------------------
    Private Sub SetDataPortion()
        DataPortion = CByteArrayHelperRecordingFile.StrToByteArrWithTerminationZeroInEveryCase(m_CommentValue, -1, True)
    End Sub


    '---------------------------------------------------------
    Public Overrides Function IsValidBlock() As Boolean
        Throw New NotImplementedException
    End Function


    '---------------------------------------------------------
    Public Property CommentValue() As String
        Get
            Return m_CommentValue
        End Get
        Set(ByVal a_value As String)
            m_CommentValue = a_value
            ' Re-encoding on every assignment keeps DataPortion, and therefore BlockSize and the
            ' header length, in step with the string.
            SetDataPortion()
        End Set
    End Property

End Class
