''' <summary>
''' Holds the fixed 186-byte header of a recording file and converts it in both directions. The
''' byte-stream constructor parses and checks an incoming header, and GetHeader serializes the
''' fields back in the same order. The other two constructors build a header from defaults or from
''' given values. Five text fields, a device-type byte and six Int16 block counts live in private
''' fields; the string properties refuse values longer than their field width, while the numeric
''' ones accept anything. Each of the three constructors calls MyInitialize first, so
''' HeaderSectionSize is set however the object is made.
''' </summary>
Public Class CRecordingFileHeader
    'Maximum lengths of strings and arrays (inherited from Class.Header):
    Const MAX_LEN_IDENTIFICATION As Integer = 16
    ''' <summary>
    ''' The MAX_LEN values are both the byte widths of the text fields and the longest strings the
    ''' property setters accept; this one is Public, so other classes can read the comment limit.
    ''' </summary>
    Public Const MAX_LEN_COMMENT As Integer = 32
    Const MAX_LEN_DESCRIPTION As Integer = 16
    Const MAX_LEN_FIRMWARE_VERSION As Integer = 24
    Const MAX_LEN_SERIAL_NUMBER As Integer = 24
    ''' <summary>
    ''' Byte widths of the non-text fields. The byte-stream constructor reads these fields at
    ''' literal offsets 112 to 124, so changing a width here means changing those offsets too.
    ''' </summary>
    Const SIZE_DEVICE_TYPE As Integer = 1
    Const SIZE_CONFIG_DATA_BLOCKS As Integer = 2
    Const SIZE_CONVERSION_DATA_BLOCKS As Integer = 2
    Const SIZE_EMPTY_SPECTRUM_DATA_BLOCKS As Integer = 2
    Const SIZE_ANALYSIS_DATA_BLOCKS As Integer = 2
    Const SIZE_COMMENT_BLOCKS As Integer = 2
    Const SIZE_EXTENDED_DATA_BLOCKS As Integer = 2
    ''' <summary>
    ''' Trailing zero padding: 16+32+16+24+24 text bytes, 1 device-type byte, 6 x 2 count bytes and
    ''' these 61 add up to the 186 stored in m_HeaderSectionSize.
    ''' </summary>
    Const SIZE_RESERVED As Integer = 61

    'Private members to store attributes of Class.Header
    Private m_Identification As String
    Private m_Comment As String
    Private m_Description As String
    Private m_FirmwareVersion As String
    Private m_SerialNumber As String
    Private m_DeviceType As Byte
    Private m_NumOfConfigDataBlocks As Short
    Private m_NumOfConversionDataBlocks As Short
    Private m_NumOfEmptySpectrumDataBlocks As Short
    Private m_NumOfAnalysisDataBlocks As Short
    Private m_NumOfExtendedDataBlocks As Short
    Private m_NumOfCommentBlocks As Short
    ''' <summary>
    ''' Set only by MyInitialize and exposed through the read-only HeaderSectionSize; it is not
    ''' computed from the widths above, so it has to be kept equal to their sum by hand.
    ''' </summary>
    Private m_HeaderSectionSize As Integer


    'CONSTRUCTOR for creating CRecordingFileHeader objects:
    Public Sub New()
        ' Every text field starts as an empty string and every count as zero, so no field is
        ' Nothing when GetHeader or a property getter reads it.
        MyInitialize()

        m_Identification = ""
        m_Comment = ""
        m_Description = ""
        m_FirmwareVersion = ""
        m_SerialNumber = ""
        m_DeviceType = 0
        m_NumOfConfigDataBlocks = 0
        m_NumOfConversionDataBlocks = 0
        m_NumOfEmptySpectrumDataBlocks = 0
        m_NumOfAnalysisDataBlocks = 0
        m_NumOfCommentBlocks = 0
        m_NumOfExtendedDataBlocks = 0
    End Sub


    'CONSTRUCTOR for creating CRecordingFileHeader objects with specified values:
    Public Sub New(ByVal a_Identification As String, ByVal a_Comment As String, ByVal a_Description As String, _
     ByVal a_FirmwareVersion As String, ByVal a_SerialNumber As String, ByVal a_DeviceType As Byte, ByVal a_NumOfConfigDataBlocks As Short, _
     ByVal a_NumOfConversionDataBlocks As Short, ByVal a_NumOfEmptySpectrumDataBlocks As Short, ByVal a_NumOfAnalysisDataBlocks As Short, ByVal a_NumOfCommentBlocks As Short, ByVal a_NumOfExtendedDataBlocks As Short)

        ' Values are stored as given: the MAX_LEN checks live only in the property setters, so a
        ' caller of this constructor must keep each string within its width.
        MyInitialize()

        m_Identification = a_Identification
        m_Comment = a_Comment
        m_Description = a_Description
        m_FirmwareVersion = a_FirmwareVersion
        m_SerialNumber = a_SerialNumber
        m_DeviceType = a_DeviceType
        m_NumOfConfigDataBlocks = a_NumOfConfigDataBlocks
        m_NumOfConversionDataBlocks = a_NumOfConversionDataBlocks
        m_NumOfEmptySpectrumDataBlocks = a_NumOfEmptySpectrumDataBlocks
        m_NumOfAnalysisDataBlocks = a_NumOfAnalysisDataBlocks
        m_NumOfCommentBlocks = a_NumOfCommentBlocks
        m_NumOfExtendedDataBlocks = a_NumOfExtendedDataBlocks
    End Sub


    'CONSTRUCTOR for creating CRecordingFileHeader objects with byte stream:
    Public Sub New(ByVal a_ByteStream() As Byte)
        ' Parses a header laid out as GetHeader writes it. The array must reach at least byte 124,
        ' where the last count ends; reading byte 112 throws IndexOutOfRangeException if the array
        ' holds fewer than 113 bytes.
        MyInitialize()

        Me.m_Identification = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 0, CRecordingFileHeader.MAX_LEN_IDENTIFICATION))
        ' A 15-character identification such as "RAD 24G DAT2.00" in a 16-byte field can come back
        ' with one trailing space. This copy drops exactly one space so that case still matches,
        ' while the check below also tries the string as read.
        Dim l_IdentificationToCompare As String = m_Identification
        If m_Identification.EndsWith(" ") Then
            l_IdentificationToCompare = m_Identification.Substring(0, m_Identification.Length - 1)
        End If

        ' NOTICE: l_IdentificationToCompare / m_Identification is compared twice because in InterlockBlockDataTransfer.vb, this is done with both the incoming and with "Trim"ed incomming a_LicenseString
        If String.Compare(m_Identification, "RAD 24G DAT2.00") <> 0 And String.Compare(m_Identification, "RAD 80G DAT2.00") <> 0 And _
           String.Compare(m_Identification, "RAD 24G DAT2.00") <> 0 And String.Compare(m_Identification, "RAD 80G DAT2.00") <> 0 And _
           String.Compare(m_Identification, "RAD 80G DAT2.00") <> 0 And String.Compare(m_Identification, "RAD 24G DAT2.00") <> 0 And _
           String.Compare(m_Identification, "RAD 24G DAT2.00") <> 0 And _
           String.Compare(l_IdentificationToCompare, "RAD 24G DAT2.00") <> 0 And String.Compare(l_IdentificationToCompare, "RAD 80G DAT2.00") <> 0 And _
           String.Compare(l_IdentificationToCompare, "RAD 24G DAT2.00") <> 0 And String.Compare(l_IdentificationToCompare, "RAD 80G DAT2.00") <> 0 And _
           String.Compare(l_IdentificationToCompare, "RAD 80G DAT2.00") <> 0 And String.Compare(l_IdentificationToCompare, "RAD 24G DAT2.00") <> 0 And _
           String.Compare(l_IdentificationToCompare, "RAD 24G DAT2.00") <> 0 Then
            ' Reached unless the identification, as read or with one trailing space removed,
            ' equals "RAD 24G DAT2.00" or "RAD 80G DAT2.00". String.Compare is case-sensitive
            ' here, so a lower-case variant is rejected, and no later field is parsed.
            Throw New ArgumentException("Wrong File Identification: " & m_Identification)
        End If


        ' The text fields follow back to back: comment at 16, description at 48, firmware version
        ' at 64 and serial number at 88. Each offset is the previous one plus the previous width,
        ' e.g. 16 + 32 = 48.
        Me.m_Comment = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 16, CRecordingFileHeader.MAX_LEN_COMMENT))
        Me.m_Description = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 48, CRecordingFileHeader.MAX_LEN_DESCRIPTION))
        Me.m_FirmwareVersion = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 64, CRecordingFileHeader.MAX_LEN_FIRMWARE_VERSION))

        Me.m_SerialNumber = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 88, CRecordingFileHeader.MAX_LEN_SERIAL_NUMBER))

        ' The single device-type byte sits at 88 + 24 = 112.
        m_DeviceType = a_ByteStream(112)

        ' Six Int16 counts follow at 113, 115, ..., 123, two bytes each, in the order GetHeader
        ' writes them: config, conversion, empty spectrum, analysis, comment, extended. The
        ' reserved bytes after 124 are not read.
        Me.m_NumOfConfigDataBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 113, 2))
        Me.m_NumOfConversionDataBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 115, 2))
        Me.m_NumOfEmptySpectrumDataBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 117, 2))
        Me.m_NumOfAnalysisDataBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 119, 2))
        Me.m_NumOfCommentBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 121, 2))
        Me.m_NumOfExtendedDataBlocks = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, 123, 2))
    End Sub


    'Some common initializations used in different constructors:
    Private Sub MyInitialize()
        'Initialize private variables:
        m_HeaderSectionSize = 186
    End Sub


    'Create the byte array that shall be used to transfer this object to a File or other device:
    Public Function GetHeader() As Byte()
        ' The header grows by appending each field to this initially empty array, so the byte
        ' order of the result is exactly the order of the steps below.
        Dim l_newByteArray As Byte() = {}
        Dim l_Arr As Byte()

        ' A VB array bound is the last index, so SIZE_RESERVED - 1 gives 61 elements.
        Dim l_ReservedByteArray(SIZE_RESERVED - 1) As Byte ' SIZE_RESERVED = 61 Bytes! All zero
        Dim l_i As Integer
        For l_i = 0 To l_ReservedByteArray.Length - 1
            l_ReservedByteArray(l_i) = &H0
        Next

        ' Each text field is converted with its MAX_LEN width so it fills the slot the byte-stream
        ' constructor reads back, starting with the identification at byte 0.
        l_Arr = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_Identification, CRecordingFileHeader.MAX_LEN_IDENTIFICATION, False)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_Comment, CRecordingFileHeader.MAX_LEN_COMMENT, False)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_Description, CRecordingFileHeader.MAX_LEN_DESCRIPTION, False)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_FirmwareVersion, CRecordingFileHeader.MAX_LEN_FIRMWARE_VERSION, False)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.StrToByteArrSpaceFill(Me.m_SerialNumber, CRecordingFileHeader.MAX_LEN_SERIAL_NUMBER, False)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        ' The device type is wrapped in a one-element array so it can be appended like the other
        ' fields.
        l_Arr = {m_DeviceType}
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        ' The counts use the same helper family as reading, so ByteArrayToInt16 in the byte-stream
        ' constructor restores them.
        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfConfigDataBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfConversionDataBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfEmptySpectrumDataBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfAnalysisDataBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfCommentBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        l_Arr = CByteArrayHelperRecordingFile.Int16ToByteArray(m_NumOfExtendedDataBlocks)
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_Arr)

        ' The 61 zero bytes close the header and are never interpreted on reading.
        l_newByteArray = CByteArrayHelperRecordingFile.ByteArrCon(l_newByteArray, l_ReservedByteArray)

        GetHeader = l_newByteArray
    End Function


    'Properties:
    Public Property Identification() As String
        Get
            Identification = m_Identification
        End Get
        Set(ByVal Value As String)
            ' A Nothing value throws NullReferenceException on Value.Length. Exactly 16 characters
            ' is accepted; 17 throws ArgumentException and keeps the old identification.
            If Value.Length <= CRecordingFileHeader.MAX_LEN_IDENTIFICATION Then
                m_Identification = Value
            Else
                Throw New System.ArgumentException("Value for CRecordingFileHeader.Identification is too long. Maximum string length = " & _
                    CRecordingFileHeader.MAX_LEN_IDENTIFICATION.ToString & ".")
            End If
        End Set
    End Property

    Public Property Comment() As String
        Get
            Comment = m_Comment
        End Get
        Set(ByVal Value As String)
            If Value.Length <= CRecordingFileHeader.MAX_LEN_COMMENT Then
                m_Comment = Value
            Else
                Throw New System.ArgumentException("Value for CRecordingFileHeader.Comment is too long. Maximum string length = " & _
                    CRecordingFileHeader.MAX_LEN_COMMENT.ToString & ".")
            End If
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_Description
        End Get
        Set(ByVal Value As String)
            If Value.Length <= CRecordingFileHeader.MAX_LEN_DESCRIPTION Then
                m_Description = Value
            Else
                ' The limit in this message is a literal 16, so it must change together with
                ' MAX_LEN_DESCRIPTION.
                Throw New System.ArgumentException("Value for CRecordingFileHeader.Description is too long. Maximum string length = 16.")
            End If
        End Set
    End Property

    Public Property FirmwareVersion() As String
        Get
            FirmwareVersion = m_FirmwareVersion
        End Get
        Set(ByVal Value As String)
            If Value.Length <= CRecordingFileHeader.MAX_LEN_FIRMWARE_VERSION Then
                m_FirmwareVersion = Value
            Else
                ' Like Description, the 24 in the message is literal and does not follow
                ' MAX_LEN_FIRMWARE_VERSION.
                Throw New System.ArgumentException("Value for CRecordingFileHeader.FirmwareVersion is too long. Maximum string length = 24.")
            End If
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            SerialNumber = m_SerialNumber
        End Get
        Set(ByVal Value As String)
            If Value.Length <= CRecordingFileHeader.MAX_LEN_SERIAL_NUMBER Then
                m_SerialNumber = Value
            Else
                Throw New System.ArgumentException("Value for CRecordingFileHeader.SerialNumber is too long. Maximum string length = 24.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' No range check: any Byte value is stored and later written at header byte 112.
    ''' </summary>
    Public Property DeviceType() As Byte
        Get
            DeviceType = m_DeviceType
        End Get
        Set(ByVal Value As Byte)
            m_DeviceType = Value
        End Set
    End Property

    ''' <summary>
    ''' The block counts are stored without checks, negative values included, and GetHeader writes
    ''' whatever is held.
    ''' </summary>
    Public Property NumOfConfigBlocks() As Short
        Get
            NumOfConfigBlocks = m_NumOfConfigDataBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfConfigDataBlocks = Value
        End Set
    End Property

    Public Property NumOfConversionBlocks() As Short
        Get
            NumOfConversionBlocks = m_NumOfConversionDataBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfConversionDataBlocks = Value
        End Set
    End Property

    Public Property NumOfEmptySpectrumBlocks() As Short
        Get
            NumOfEmptySpectrumBlocks = m_NumOfEmptySpectrumDataBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfEmptySpectrumDataBlocks = Value
        End Set
    End Property

    Public Property NumOfAnalysisDataBlocks() As Short
        Get
            NumOfAnalysisDataBlocks = m_NumOfAnalysisDataBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfAnalysisDataBlocks = Value
        End Set
    End Property

    Public Property NumOfCommentBlocks() As Short
        Get
            NumOfCommentBlocks = m_NumOfCommentBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfCommentBlocks = Value
        End Set
    End Property

    Public Property NumOfExtendedDataBlocks() As Short
        Get
            NumOfExtendedDataBlocks = m_NumOfExtendedDataBlocks
        End Get
        Set(ByVal Value As Short)
            m_NumOfExtendedDataBlocks = Value
        End Set
    End Property

    ''' <summary>
    ''' Always 186, fixed by MyInitialize; the length of a GetHeader result is not checked against
    ''' it.
    ''' </summary>
    Public ReadOnly Property HeaderSectionSize() As Integer
        Get
            HeaderSectionSize = m_HeaderSectionSize
        End Get
    End Property

End Class
