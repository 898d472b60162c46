Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' Helper class to determine the byte size of the datatypes and to convert between different datatypes.
''' </summary>
''' <remarks></remarks>
Public Class CByteArrayHelperRecordingFile
    ''' <summary>
    ''' Converts the first four bytes of the byte array to a signed integer. Little endian.
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToInteger(ByRef a_ByteArray() As Byte) As Integer
        ' BitConverter reads from index 0 in the byte order of the running machine. The array must
        ' hold at least four bytes or it throws ArgumentException.
        Return BitConverter.ToInt32(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first two bytes of the byte array to a signed integer. Little endian.
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToInt16(ByRef a_ByteArray() As Byte) As Short
        ' The array must hold at least two bytes. Only the first two are read.
        Return BitConverter.ToInt16(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first two bytes of the byte array to an unsigned integer. Little endian
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToUInt16(ByRef a_ByteArray() As Byte) As UInt16
        Return BitConverter.ToUInt16(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first four bytes of the byte array to a signed integer. Little endian.
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToInt32(ByRef a_ByteArray() As Byte) As Int32
        Return BitConverter.ToInt32(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first four bytes of the byte array to an unsigned integer. Little endian.
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToUInt32(ByRef a_ByteArray() As Byte) As UInt32
        Return BitConverter.ToUInt32(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first 8 bytes of the byte array to a signed Long.
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToLong(ByRef a_ByteArray() As Byte) As Long
        ' The array must hold at least eight bytes. Only the first eight are read.
        Return BitConverter.ToInt64(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the first four bytes of the byte array to a IEEE754 Singleprecision float. Little endian
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToSingle(ByVal a_ByteArray() As Byte) As Single
        ' The array must hold at least four bytes. The bit pattern is taken as is, so NaN and
        ' infinity pass through.
        Return BitConverter.ToSingle(a_ByteArray, 0)
    End Function

    ''' <summary>
    ''' Converts the contents of the Bytearray to an ACII String and terminates at the first Chr(0)
    ''' </summary>
    ''' <param name="a_ByteArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrayToString(ByRef a_ByteArray() As Byte) As String
        Dim tempVal As String = ""
        For i = 0 To (a_ByteArray.Length - 1)
            ' Reading stops at the first zero byte, so a leading zero gives an empty string. Chr
            ' maps each byte through the current ANSI code page.
            If a_ByteArray(i) = 0 Then Exit For
            tempVal += Chr(a_ByteArray(i))
        Next
        Return tempVal
    End Function

    ''' <summary>
    ''' cuts a subarray of a byte array and returns it
    ''' </summary>
    ''' <param name="a_Array"></param>
    ''' <param name="a_Position"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetSubArray(ByRef a_Array() As Byte, ByVal a_Position As Integer) As Byte()
        Dim a_TmpArray() As Byte
        ' The result holds everything from a_Position to the end. For example, length 10 and
        ' position 4 give 6 bytes. A position equal to the length gives an empty array.
        ReDim a_TmpArray(a_Array.Length - a_Position - 1)
        Dim arrayIndex As Integer = 0
        For i = a_Position To (a_Array.Length - 1)
            a_TmpArray(arrayIndex) = a_Array(i)
            arrayIndex += 1
        Next
        Return a_TmpArray
    End Function
    ''' <summary>
    ''' cuts a subarray of a byte array and returns it
    ''' </summary>
    ''' <param name="a_Array"></param>
    ''' <param name="a_Position"></param>
    ''' <param name="a_Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetSubArray(ByRef a_Array() As Byte, ByVal a_Position As Integer, ByVal a_Length As Integer) As Byte()
        Dim a_TmpArray() As Byte
        ' a_Position + a_Length must not exceed the source length, or the copy loop throws
        ' IndexOutOfRangeException. A length of 0 gives an empty array.
        ReDim a_TmpArray(a_Length - 1)
        For i = 0 To (a_Length - 1)
            a_TmpArray(i) = a_Array(a_Position + i)
        Next
        Return a_TmpArray
    End Function

    ''' <summary>
    ''' converts a signed byte to integer
    ''' </summary>
    ''' <param name="a_Byte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function SignedByteToInteger(ByVal a_Byte As Byte) As Integer
        ' Two's complement: inverting and adding one gives the magnitude. For example, &HFE gives
        ' (&H01 + 1) * -1 = -2, &H80 gives -128, and &H7F stays 127.
        If (a_Byte And &H80) = &H80 Then
            Return (((a_Byte Xor &HFF) + 1) * -1)
        Else
            Return a_Byte
        End If
    End Function
    ''' <summary>
    ''' Converts a String to a Bytearray. One character==one byte. The size of the Bytearray is predefined and cannot be bigger than that. If the String is smaller than the size, the array is filled with spaces. The String itself is terminated with a Zero. This Zero can be skipped with the last parameter.
    ''' </summary>
    ''' <param name="a_Str">String, which shall be converted</param>
    ''' <param name="a_TerminateZero">Terminates the String with Zero</param>
    ''' <returns>Byte Array</returns>
    ''' <remarks></remarks>
    Friend Shared Function StrToByteArrSpaceFill(ByVal a_Str As String, Optional ByVal a_Size As Integer = -1, Optional ByVal a_TerminateZero As Boolean = False) As Byte()
        Dim a_TmpByteArr() As Byte = {}
        If a_Size = -1 Then
            ' Without a size, the array is exactly one byte per character. An empty string gives
            ' an empty array.
            ReDim a_TmpByteArr(a_Str.Length - 1)
        Else
            ReDim a_TmpByteArr(a_Size - 1)
            For i = 0 To (a_TmpByteArr.Length - 1)
                a_TmpByteArr(i) = 32
            Next
        End If

        ' A string longer than a_Size throws IndexOutOfRangeException. Each Asc result must fit in
        ' a Byte, or the assignment throws OverflowException.
        For i = 0 To a_Str.Length - 1
            a_TmpByteArr(i) = Asc(a_Str(i))
        Next
        ' The terminator is added only when a size is given. It lands after the space padding, so
        ' "AB" with size 5 becomes 41 42 20 20 20 00, which is six bytes, one more than a_Size.
        If (a_TerminateZero And Not (a_Size = -1)) Then
            ReDim Preserve a_TmpByteArr(a_TmpByteArr.Length)
            a_TmpByteArr(a_TmpByteArr.Length - 1) = 0
        End If
        Return a_TmpByteArr
    End Function

    ''' <summary>
    ''' Converts a String to a Bytearray. One character==one byte. The size of the Bytearray is predefined and cannot be bigger than that. If the String is smaller than the size, the array is filled with 0 values. The String itself is terminated with a Zero. This Zero can be skipped with the last parameter.
    ''' </summary>
    ''' <param name="a_Str">String, which shall be converted</param>
    ''' <param name="a_TerminateZero">Terminates the String with Zero</param>
    ''' <returns>Byte Array</returns>
    ''' <remarks></remarks>
    Friend Shared Function StrToByteArrWithTerminationZeroInEveryCase(ByVal a_Str As String, Optional ByVal a_Size As Integer = -1, Optional ByVal a_TerminateZero As Boolean = False) As Byte()
        Dim a_TmpByteArr() As Byte = {}
        If a_Size = -1 Then
            ReDim a_TmpByteArr(a_Str.Length - 1)
        Else
            ReDim a_TmpByteArr(a_Size - 1)
            For i = 0 To (a_TmpByteArr.Length - 1)
                a_TmpByteArr(i) = 0
            Next
        End If

        For i = 0 To a_Str.Length - 1
            a_TmpByteArr(i) = Asc(a_Str(i))
        Next
        ' Unlike the other two string helpers, the zero is appended even when a_Size is -1. For
        ' example, "AB" with no size becomes 41 42 00.
        If (a_TerminateZero) Then
            ReDim Preserve a_TmpByteArr(a_TmpByteArr.Length)
            a_TmpByteArr(a_TmpByteArr.Length - 1) = 0
        End If
        Return a_TmpByteArr
    End Function


    ''' <summary>
    ''' Converts a String to a Bytearray. One character==one byte. The size of the Bytearray is predefined and cannot be bigger than that. If the String is smaller than the size, the array is filled with 0 values. The String itself is terminated with a Zero. This Zero can be skipped with the last parameter.
    ''' </summary>
    ''' <param name="a_Str">String, which shall be converted</param>
    ''' <param name="a_TerminateZero">Terminates the String with Zero</param>
    ''' <returns>Byte Array</returns>
    ''' <remarks></remarks>
    Friend Shared Function StrToByteArr(ByVal a_Str As String, Optional ByVal a_Size As Integer = -1, Optional ByVal a_TerminateZero As Boolean = False) As Byte()
        Dim a_TmpByteArr() As Byte = {}
        If a_Size = -1 Then
            ReDim a_TmpByteArr(a_Str.Length - 1)
        Else
            ReDim a_TmpByteArr(a_Size - 1)
            For i = 0 To (a_TmpByteArr.Length - 1)
                a_TmpByteArr(i) = 0
            Next
        End If

        For i = 0 To a_Str.Length - 1
            a_TmpByteArr(i) = Asc(a_Str(i))
        Next
        ' The terminator is added only when a size is given, and it comes after the zero padding.
        ' For example, "AB" with size 4 becomes 41 42 00 00 00, five bytes in total.
        If (a_TerminateZero And Not (a_Size = -1)) Then
            ReDim Preserve a_TmpByteArr(a_TmpByteArr.Length)
            a_TmpByteArr(a_TmpByteArr.Length - 1) = 0
        End If
        Return a_TmpByteArr
    End Function

    ''' <summary>
    ''' joins two arrays with the same datatype
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="a_Array1"></param>
    ''' <param name="a_Array2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ArrCon(Of T)(ByRef a_Array1() As T, ByRef a_Array2() As T) As T()
        ' Two empty arrays give an upper bound of -1, which is a valid empty result. A Nothing
        ' argument throws NullReferenceException.
        Dim a_TmpArray(a_Array1.Length + a_Array2.Length - 1) As T
        Dim Index As Integer = 0
        For i = 0 To (a_Array1.Length - 1)
            a_TmpArray(Index) = a_Array1(i)
            Index += 1
        Next
        For i = 0 To (a_Array2.Length - 1)
            a_TmpArray(Index) = a_Array2(i)
            Index += 1
        Next
        Return a_TmpArray
    End Function


    ''' <summary>
    ''' Function for concatenation of two arraysfrom type byte
    ''' </summary>
    ''' <param name="a_Array1">1st Array</param>
    ''' <param name="a_Array2">2nd Array</param>
    ''' <returns>Concatenated Array</returns>
    ''' <remarks></remarks>
    Friend Shared Function ByteArrCon(ByRef a_Array1() As Byte, ByRef a_Array2() As Byte) As Byte()
        ' An upper bound of -1 yields an empty array when both inputs are empty. BlockCopy with a
        ' length of 0 copies nothing.
        Dim a_TmpArray(a_Array1.Length + a_Array2.Length - 1) As Byte
        System.Buffer.BlockCopy(a_Array1, 0, a_TmpArray, 0, a_Array1.Length)
        System.Buffer.BlockCopy(a_Array2, 0, a_TmpArray, a_Array1.Length, a_Array2.Length)
        Return a_TmpArray
    End Function

    ''' <summary>
    ''' Converts a Int16 to a Bytearray, Little endian
    ''' </summary>
    ''' <param name="a_Value">Value to be converted</param>
    ''' <returns>ByteArray</returns>
    ''' <remarks></remarks>
    Friend Shared Function Int16ToByteArray(ByVal a_Value As Int16) As Byte()
        Dim ByteArr As Byte() = BitConverter.GetBytes(a_Value)
        ' Reversing on a big-endian host makes the output little-endian on every machine. The
        ' reading helpers above do not reverse.
        If Not BitConverter.IsLittleEndian Then Array.Reverse(ByteArr)
        Return ByteArr
    End Function

    ''' <summary>
    ''' Converts a UInt16 to a Bytearray, Little endian
    ''' </summary>
    ''' <param name="a_Value">Value to be converted2</param>
    ''' <returns>ByteArray</returns>
    ''' <remarks></remarks>
    Friend Shared Function UInt16ToByteArray(ByVal a_Value As UInt16) As Byte()
        Dim ByteArr As Byte() = BitConverter.GetBytes(a_Value)
        If Not BitConverter.IsLittleEndian Then Array.Reverse(ByteArr)
        Return ByteArr
    End Function

    ''' <summary>
    ''' Converts a Int32 to a Bytearray, Little endian
    ''' </summary>
    ''' <param name="a_Value">Value to be converted</param>
    ''' <returns>ByteArray</returns>
    ''' <remarks></remarks>
    Friend Shared Function Int32ToByteArray(ByVal a_Value As Int32) As Byte()
        Dim ByteArr As Byte() = BitConverter.GetBytes(a_Value)
        If Not BitConverter.IsLittleEndian Then Array.Reverse(ByteArr)
        Return ByteArr
    End Function

    ''' <summary>
    ''' Converts a UInt32 to a Bytearray, Little endian
    ''' </summary>
    ''' <param name="a_Value">Value to be converted</param>
    ''' <returns>ByteArray</returns>
    ''' <remarks></remarks>
    Friend Shared Function UInt32ToByteArray(ByVal a_Value As UInt32) As Byte()
        Dim ByteArr As Byte() = BitConverter.GetBytes(a_Value)
        If Not BitConverter.IsLittleEndian Then Array.Reverse(ByteArr)
        Return ByteArr
    End Function

    ''' <summary>
    ''' Converts a IEEE754 SinglePrecision Float to a Bytearray, Little endian
    ''' </summary>
    ''' <param name="a_Value">Value to be converted</param>
    ''' <returns>ByteArray</returns>
    ''' <remarks></remarks>
    Friend Shared Function SingleToByteArray(ByVal a_Value As Single) As Byte()
        Dim ByteArr As Byte() = BitConverter.GetBytes(a_Value)
        If Not BitConverter.IsLittleEndian Then Array.Reverse(ByteArr)
        Return ByteArr
    End Function
End Class

''' <summary>
''' Generic Exception Class for the FileIO classes
''' </summary>
''' <remarks></remarks>
Public Class CExceptionInvalidRecordingFile
    Inherits Exception

    Public Sub New(ByVal exceptionText As String)
        MyBase.New(exceptionText)
    End Sub
    
End Class

''' <summary>
''' Class for the configuration file Savegames of the Optiwave series. For a hopefully better understanable description read about the configurationfile of the Optiwave series, which should be downloaded with every configuration file.
''' </summary>
''' <remarks></remarks>
Public Class COW7400RecordingFile

#Region "Constants"
    ''' <summary>
    ''' Every block begins with a 2-byte id, which CreateBlocks reads as a signed Int16 at the block
    ''' start.
    ''' </summary>
    Const BLK_ID_SIZE As Integer = 2
#End Region

    ''' <summary>
    ''' Type of a Configuration Block, which contains all data relating to configuration of the device.
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_CONFIG_DATA As Int16 = &H0
    ''' <summary>
    ''' Type of a Linerization Table Block, which contains the conversion information of the Analog of the device
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_CONV_TABLE As Int16 = &H1
    ''' <summary>
    ''' Type of an EmptySpectrumData Block, which contains the Empty Spectrum Measurement of the device
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_EMPTY_SPEC_DATA As Int16 = &H2
    ''' <summary>
    ''' Type of an AnalysisData BLock, which contains the Al|Force xf results of the device
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_ANALYSIS_DATA As Int16 = 8
    ''' <summary>
    ''' Type of a Block which describes the connection between Frequency Start and Anayslis Data
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_LINK_DATA As Int16 = &H100
    ''' <summary>
    ''' Type of an Commentblock, which contains comments of the user
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_COMMENT As Int16 = &H10
    ''' <summary>
    ''' Type of a Extended Data Block, it is not used yet.
    ''' </summary>
    ''' <remarks></remarks>
    Const BLK_ID_EXTENDED_DATA As Int16 = &H20

    ' --- Private variables ---------------------------------------------------------------------------------------------
    Private m_AppEnvironment As IAppEnvironment
    Private m_Header As CRecordingFileHeader
    ''' <summary>
    ''' All block arrays start empty rather than Nothing. Every code path that grows them uses ReDim
    ''' Preserve, which never leaves them Nothing.
    ''' </summary>
    Private m_ConfigBlocks() As CRecordingFileConfigData = {}
    Private m_ConvTableBlocks() As CRecordingFileLinTable = {}
    Private m_EmptySpectrumBlocks() As CRecordingFileEmptySpectrumData = {}
    Private m_AnalysisBlocks() As CRecordingFileAnalysisData = {}
    Private m_LinkBlocks() As CRecordingFileLinkData = {}
    Private m_ExtendedDataBlocks() As CRecordingFileExtendedData = {}
    Private m_CommentBlocks() As CRecordingFileCommentData = {}

    ''' <summary>
    ''' Loads the file and parses the bytestream
    ''' </summary>
    ''' <param name="a_Filename">Filename of the output file</param>
    ''' <param name="a_AppEnv">Applicationcontext</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_Filename As String, ByVal a_AppEnv As IAppEnvironment)
        m_AppEnvironment = a_AppEnv
        Load(a_Filename)
    End Sub

    ''' <summary>
    '''  Creates an empty and unitialised object an waits for the information (e.g. Header, Blocks, ...) to be added.
    ''' </summary>
    ''' <param name="a_AppEnv">Applicationcontext</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_AppEnv As IAppEnvironment)
        m_AppEnvironment = a_AppEnv
        ' A fresh header is needed here because the Add methods write their counts into m_Header.
        m_Header = New CRecordingFileHeader()
    End Sub

    ''' <summary>
    ''' Loads the file and parses the bytestream
    ''' </summary>
    ''' <param name="a_Filename">Filename of the output file</param>
    ''' <remarks></remarks>
    Public Sub Load(ByVal a_Filename As String)
        Dim a_ByteStream() As Byte

        'Read file into buffer
        a_ByteStream = IO.File.ReadAllBytes(a_Filename)

        'Parse ByteStream
        CreateBlocks(a_ByteStream)


        ' Validate Configuration File
        If ((m_Header.NumOfConfigBlocks <> m_ConfigBlocks.Length) Or _
            (m_Header.NumOfConversionBlocks <> m_ConvTableBlocks.Length) Or _
            (m_Header.NumOfEmptySpectrumBlocks <> m_EmptySpectrumBlocks.Length) Or _
            (m_Header.NumOfAnalysisDataBlocks <> m_AnalysisBlocks.Length) Or _
            (m_Header.NumOfExtendedDataBlocks <> m_ExtendedDataBlocks.Length) Or _
            (m_Header.NumOfCommentBlocks <> m_CommentBlocks.Length)) Then
            ' The same exception type is thrown for an unknown block id and for a count mismatch,
            ' with the same message.
            Throw New CExceptionInvalidRecordingFile("Corrupt configuration file!")
        End If
    End Sub

    ''' <summary>
    ''' Writes the current object contents to a file on the Harddrive
    ''' </summary>
    ''' <param name="a_Filename">Name of the File</param>
    ''' <remarks></remarks>
    Public Sub Save(ByVal a_Filename As String)
        Dim a_ByteStream() As Byte = {}
        Dim a_TempArray() As Byte

        'Get block data
        a_TempArray = m_Header.GetHeader()
        ' Each ByteArrCon call allocates a new array and copies both inputs. The bytes already
        ' collected are copied again for every block appended.
        a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)

        ' Blocks are written grouped by type in this fixed order after the header. Any order of
        ' types would reload, because CreateBlocks dispatches on each block's id.
        For i = 0 To m_ConfigBlocks.Length - 1
            a_TempArray = m_ConfigBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        For i = 0 To m_ConvTableBlocks.Length - 1
            a_TempArray = m_ConvTableBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        For i = 0 To m_EmptySpectrumBlocks.Length - 1
            a_TempArray = m_EmptySpectrumBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        For i = 0 To m_AnalysisBlocks.Length - 1
            a_TempArray = m_AnalysisBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        For i = 0 To m_ExtendedDataBlocks.Length - 1
            a_TempArray = m_ExtendedDataBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        For i = 0 To m_CommentBlocks.Length - 1
            a_TempArray = m_CommentBlocks(i).GetBlockData()
            a_ByteStream = CByteArrayHelperRecordingFile.ByteArrCon(a_ByteStream, a_TempArray)
        Next
        ' No Link Blocks in the devices, so we ignore them

        Try
            'Write ByteStream to file
            IO.File.WriteAllBytes(a_Filename, a_ByteStream)
        Catch ex As Exception
            ReportException(ex, System.Reflection.MethodBase.GetCurrentMethod, m_AppEnvironment)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the data objects
    ''' </summary>
    ''' <param name="a_ByteStream">Byte data to be converted</param>
    ''' <remarks></remarks>
    Private Sub CreateBlocks(ByVal a_ByteStream() As Byte)
        ' The block arrays are cleared here, so a second Load on the same object replaces the
        ' blocks already held rather than appending to them.
        Dim a_TempArray() As Byte ' Array to store temp. results
        Dim a_TempIndex As Integer = 0 ' pointer to the current processed datapart of the array
        Dim BlkId As Int16 = 0
        Dim BlkSize As Int16
        Dim BlkHeaderSize As Integer
        Dim BlkTotalSize As Integer

        ReDim m_ConfigBlocks(-1)
        ReDim m_ConvTableBlocks(-1)
        ReDim m_EmptySpectrumBlocks(-1)
        ReDim m_AnalysisBlocks(-1)
        ReDim m_LinkBlocks(-1)
        ReDim m_ExtendedDataBlocks(-1)
        ReDim m_CommentBlocks(-1)

        'HEADER
        m_Header = New CRecordingFileHeader(a_ByteStream)

        a_TempIndex = m_Header.HeaderSectionSize

        'Read ByteStream until End
        While (a_TempIndex < a_ByteStream.Length - 1)

            ' Block-Id auslesen
            a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BLK_ID_SIZE) ' get id
            BlkId = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray)             ' get Value


            Select Case BlkId
                Case BLK_ID_CONFIG_DATA
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    ' The info-section size sits at offset 10 (8 + 2) of the 16-byte block header.
                    ' It is read as a signed Int16, so only sizes 0 to 32767 give a positive
                    ' total. For example, an info size of &H0040 = 64 gives a slice of 16 + 64 =
                    ' 80 bytes.
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim configBlock As New CRecordingFileConfigData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add config block
                    ReDim Preserve m_ConfigBlocks(m_ConfigBlocks.Length)
                    m_ConfigBlocks(m_ConfigBlocks.Length - 1) = configBlock

                    ' increment array index
                    a_TempIndex += configBlock.BlockSize
                Case BLK_ID_CONV_TABLE
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim ConvTable As New CRecordingFileLinTable(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add conversion table block
                    ReDim Preserve m_ConvTableBlocks(m_ConvTableBlocks.Length)
                    m_ConvTableBlocks(m_ConvTableBlocks.Length - 1) = ConvTable

                    ' increment array index
                    a_TempIndex += ConvTable.BlockSize
                Case BLK_ID_EMPTY_SPEC_DATA
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim EmptySpectrum As New CRecordingFileEmptySpectrumData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add empty spectrum block
                    ReDim Preserve m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length)
                    m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length - 1) = EmptySpectrum

                    ' increment array index
                    a_TempIndex += EmptySpectrum.BlockSize
                Case BLK_ID_ANALYSIS_DATA
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim AnalysisData As New CRecordingFileAnalysisData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add analysis block
                    ReDim Preserve m_AnalysisBlocks(m_AnalysisBlocks.Length)
                    m_AnalysisBlocks(m_AnalysisBlocks.Length - 1) = AnalysisData

                    ' increment array index
                    a_TempIndex += AnalysisData.BlockSize
                ' The link id is &H100, so it differs from the other ids in its high byte.
                Case BLK_ID_LINK_DATA
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim LinkData As New CRecordingFileLinkData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add link block
                    ReDim Preserve m_LinkBlocks(m_LinkBlocks.Length)
                    m_LinkBlocks(m_LinkBlocks.Length - 1) = LinkData

                    ' increment array index
                    a_TempIndex += LinkData.BlockSize
                Case BLK_ID_COMMENT
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim CommentData As New CRecordingFileCommentData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add comment block
                    ReDim Preserve m_CommentBlocks(m_CommentBlocks.Length)
                    m_CommentBlocks(m_CommentBlocks.Length - 1) = CommentData

                    ' increment array index
                    a_TempIndex += CommentData.BlockSize
                Case BLK_ID_EXTENDED_DATA
                    ' Block-Header-Size auslesen
                    BlkHeaderSize = 16  ' Blockheader = 16 Byte
                    a_TempArray = CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex + 8 + 2, 2) ' get Info Section Size
                    BlkSize = CByteArrayHelperRecordingFile.ByteArrayToInt16(a_TempArray) ' get Value

                    BlkTotalSize = BlkHeaderSize + BlkSize

                    ' create block
                    Dim ExtendedData As New CRecordingFileExtendedData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, a_TempIndex, BlkTotalSize))

                    ' add extended data block
                    ReDim Preserve m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length)
                    m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length - 1) = ExtendedData

                    ' increment array index
                    a_TempIndex += ExtendedData.BlockSize
                ' This throws as soon as an id is unknown. The header and any blocks parsed before
                ' it have already been stored in the object.
                Case Else
                    ' unknown block type, the stream cannot be parsed any further
                    Throw New CExceptionInvalidRecordingFile("Corrupt configuration file!")
            End Select
        End While

    End Sub

    ''' <summary>
    ''' Adds a header block to the Object
    ''' </summary>
    ''' <param name="a_HeaderBlock">Block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddHeaderBlock(ByVal a_HeaderBlock As CRecordingFileHeader)
        ' This replaces the header along with its block counts. The Add methods only update the
        ' header held at the time they run, so a header set after blocks were added keeps its own
        ' counts.
        m_Header = a_HeaderBlock
    End Sub

    ''' <summary>
    ''' Adds a configurationblock to the Object
    ''' </summary>
    ''' <param name="a_ConfigBlock">Block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddConfigBlock(ByVal a_ConfigBlock As CRecordingFileConfigData)
        ' The array grows by one on every add. The block is not checked for Nothing, and a Nothing
        ' block fails later in Save.
        ReDim Preserve m_ConfigBlocks(m_ConfigBlocks.Length)
        m_ConfigBlocks(m_ConfigBlocks.Length - 1) = a_ConfigBlock
        ' The header count is kept equal to the array length so that a saved file passes the count
        ' check in Load.
        m_Header.NumOfConfigBlocks = m_ConfigBlocks.Length
    End Sub

    ''' <summary>
    ''' Adds a linerisation table to the Object
    ''' </summary>
    ''' <param name="a_ConvTable">Linerisation table to be added</param>
    ''' <remarks></remarks>
    Public Sub AddConvTable(ByVal a_ConvTable As CRecordingFileLinTable)
        ReDim Preserve m_ConvTableBlocks(m_ConvTableBlocks.Length)
        m_ConvTableBlocks(m_ConvTableBlocks.Length - 1) = a_ConvTable
        m_Header.NumOfConversionBlocks = m_ConvTableBlocks.Length
    End Sub

    ''' <summary>
    ''' Adds an empty spectrum measurement to the object
    ''' </summary>
    ''' <param name="a_EmptySpecDataBlock">Empty spectrum data block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddEmptySpecDataBlock(ByVal a_EmptySpecDataBlock As CRecordingFileEmptySpectrumData)
        ReDim Preserve m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length)
        m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length - 1) = a_EmptySpecDataBlock
        m_Header.NumOfEmptySpectrumBlocks = m_EmptySpectrumBlocks.Length
    End Sub

    ''' <summary>
    ''' Adds an Alforce net result to the object
    ''' </summary>
    ''' <param name="a_AnalysisBlock">Al|Force Net result data block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddAnalysisBlock(ByVal a_AnalysisBlock As CRecordingFileAnalysisData)
        ReDim Preserve m_AnalysisBlocks(m_AnalysisBlocks.Length)
        m_AnalysisBlocks(m_AnalysisBlocks.Length - 1) = a_AnalysisBlock
        m_Header.NumOfAnalysisDataBlocks = m_AnalysisBlocks.Length
    End Sub

    ''' <summary>
    ''' Adds an extended data block to the object
    ''' </summary>
    ''' <param name="a_ExtendedBlock">Extended data block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddExtendedBlock(ByVal a_ExtendedBlock As CRecordingFileExtendedData)
        ReDim Preserve m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length)
        m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length - 1) = a_ExtendedBlock
        m_Header.NumOfExtendedDataBlocks = m_ExtendedDataBlocks.Length
    End Sub

    ''' <summary>
    ''' Adds a comment block to the object
    ''' </summary>
    ''' <param name="a_CommentBlock">Comment data block to be added</param>
    ''' <remarks></remarks>
    Public Sub AddCommentBlock(ByVal a_CommentBlock As CRecordingFileCommentData)
        ReDim Preserve m_CommentBlocks(m_CommentBlocks.Length)
        m_CommentBlocks(m_CommentBlocks.Length - 1) = a_CommentBlock
        m_Header.NumOfCommentBlocks = m_CommentBlocks.Length
    End Sub

    Public ReadOnly Property HeaderBlock() As CRecordingFileHeader
        Get
            Return m_Header
        End Get
    End Property

    Public ReadOnly Property ConfigurationBlocks() As CRecordingFileConfigData()
        Get
            ' The internal array is returned itself. Changing its elements changes the blocks that
            ' Save writes, but replacing them does not update the header counts.
            Return m_ConfigBlocks
        End Get
    End Property

    Public ReadOnly Property ConvTables() As CRecordingFileLinTable()
        Get
            Return m_ConvTableBlocks
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumDataBlocks() As CRecordingFileEmptySpectrumData()
        Get
            Return m_EmptySpectrumBlocks
        End Get
    End Property

    Public ReadOnly Property AnalysisDataBlocks() As CRecordingFileAnalysisData()
        Get
            Return m_AnalysisBlocks
        End Get
    End Property

    Public ReadOnly Property CommentBlocks() As CRecordingFileCommentData()
        Get
            Return m_CommentBlocks
        End Get
    End Property

    Public ReadOnly Property ExtendedBlocks() As CRecordingFileExtendedData()
        Get
            Return m_ExtendedDataBlocks
        End Get
    End Property

    Public ReadOnly Property LinkBlocks() As CRecordingFileLinkData()
        Get
            Return m_LinkBlocks
        End Get
    End Property

    ''' <summary>
    ''' Function returns the configuration block at specific index
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigBlock(ByVal index As Integer) As CRecordingFileConfigData
        Dim block As CRecordingFileConfigData = Nothing

        ' Only the upper bound is checked. An index past the end returns Nothing, while a negative
        ' index throws IndexOutOfRangeException.
        If Not ConfigurationBlocks Is Nothing AndAlso _
            ConfigurationBlocks.Length > index Then
            block = ConfigurationBlocks(index)
        End If

        Return block
    End Function

    ''' <summary>
    ''' Function returns the conversion block at specific index
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConversionBlock(ByVal index As Integer) As CRecordingFileLinTable
        Dim block As CRecordingFileLinTable = Nothing

        ' An index past the end returns Nothing, so callers must test the result.
        If Not ConvTables Is Nothing AndAlso _
            ConvTables.Length > index Then
            block = ConvTables(index)
        End If

        Return block
    End Function

    ''' <summary>
    ''' Function returns the empty spectrum block at specific index
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEmptySpectrumBlock(ByVal index As Integer) As CRecordingFileEmptySpectrumData
        Dim block As CRecordingFileEmptySpectrumData = Nothing

        ' An index past the end returns Nothing, so callers must test the result.
        If Not EmptySpectrumDataBlocks Is Nothing AndAlso _
            EmptySpectrumDataBlocks.Length > index Then
            block = EmptySpectrumDataBlocks(index)
        End If

        Return block
    End Function
End Class

''' <summary>
''' This orders recording files by the timestamp of their first configuration block, and is used
''' with non-generic sorting APIs.
''' </summary>
Public Class COW7400RecordingFileComparer
    Implements IComparer

    Public Sub New()
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim file1 As COW7400RecordingFile = CType(x, COW7400RecordingFile)
        Dim file2 As COW7400RecordingFile = CType(y, COW7400RecordingFile)
        ' A file without a configuration block throws IndexOutOfRangeException. Arguments of
        ' another type throw InvalidCastException at the casts above. Files with equal timestamps
        ' compare as 0.
        Return DateTime.Compare(file1.ConfigurationBlocks(0).TimeStamp, file2.ConfigurationBlocks(0).TimeStamp)
    End Function

End Class
