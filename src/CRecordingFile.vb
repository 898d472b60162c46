''' <summary>
''' Reads and writes a block-structured binary recording file made of a header followed by typed
''' blocks, each kept in a per-type array. Load reads the whole file into memory, and CreateBlocks
''' walks it block by block, choosing each block's type from a two-byte ID. Load then rejects the
''' file if the header's per-type counts disagree with what was parsed. Save rebuilds the file from
''' scratch in a fixed order: header, "preceding" link blocks, the typed blocks, then "consecutive"
''' link blocks. The Add methods append a block and keep the header count in step, and the comparer
''' orders instances by the first configuration block's time stamp.
''' </summary>
Public Class COW7400RecordingFileTrend

    ''' <summary>
    ''' Every block starts with its ID, read as an Int16 from these two bytes; an ID not listed here
    ''' has no case in CreateBlocks, which then stops the parse with an exception.
    ''' </summary>
    Private Const BLK_ID_SIZE As Integer = 2
    Private Const BLK_ID_CONFIG_DATA As Short = 0
    Private Const BLK_ID_CONV_TABLE As Short = 1
    Private Const BLK_ID_EMPTY_SPEC_DATA As Short = 2
    Private Const BLK_ID_ANALYSIS_DATA As Short = 8
    Private Const BLK_ID_LINK_DATA As Short = 256
    Private Const BLK_ID_COMMENT As Short = 16
    Private Const BLK_ID_EXTENDED_DATA As Short = 32

    ''' <summary>
    ''' Both constructors set this, one by parsing in Load and the other as an empty header; Save
    ''' and every Add method except AddLinkBlock dereference it.
    ''' </summary>
    Private m_Header As CRecordingFileHeader
    ''' <summary>
    ''' The arrays start empty rather than Nothing, so Length, the loops in Save and the ReDim
    ''' Preserve appends all work before any file is loaded.
    ''' </summary>
    Private m_ConfigBlocks() As CRecordingFileConfigData = New CRecordingFileConfigData() {}
    Private m_ConvTableBlocks() As CRecordingFileLinTable = New CRecordingFileLinTable() {}
    Private m_EmptySpectrumBlocks() As CRecordingFileEmptySpectrumData = New CRecordingFileEmptySpectrumData() {}
    Private m_AnalysisBlocks() As CRecordingFileAnalysisData = New CRecordingFileAnalysisData() {}
    Private m_LinkBlocks() As CRecordingFileLinkData = New CRecordingFileLinkData() {}
    Private m_CommentBlocks() As CRecordingFileCommentData = New CRecordingFileCommentData() {}
    Private m_ExtendedDataBlocks() As CRecordingFileExtendedData = New CRecordingFileExtendedData() {}

    Public Sub New(ByVal a_Filename As String)
        ' If the file cannot be read or fails the count check in Load, the exception propagates
        ' and no object is constructed.
        Load(a_Filename)
    End Sub

    Public Sub New()
        ' Starts a file in memory with a default header and no blocks; blocks are then added
        ' through the Add methods before calling Save.
        m_Header = New CRecordingFileHeader
    End Sub

    Public Sub Load(ByVal a_Filename As String)
        ' The whole file is held in memory, and parsing works on this byte array rather than on a
        ' stream.
        Dim bytes() As Byte = System.IO.File.ReadAllBytes(a_Filename)
        ' The six typed arrays are reset here so that loading again into the same object does not
        ' append to blocks from an earlier load.
        m_ConfigBlocks = New CRecordingFileConfigData() {}
        m_ConvTableBlocks = New CRecordingFileLinTable() {}
        m_EmptySpectrumBlocks = New CRecordingFileEmptySpectrumData() {}
        m_AnalysisBlocks = New CRecordingFileAnalysisData() {}
        m_LinkBlocks = New CRecordingFileLinkData() {}
        m_CommentBlocks = New CRecordingFileCommentData() {}
        m_ExtendedDataBlocks = New CRecordingFileExtendedData() {}
        CreateBlocks(bytes)

        ' Each header count must equal the number of blocks parsed of that type; for example, a
        ' header claiming 3 config blocks when only 2 were found raises the exception. Link blocks
        ' take no part in this check.
        If ((m_Header.NumOfConfigBlocks <> m_ConfigBlocks.Length) _
        Or (m_Header.NumOfConversionBlocks <> m_ConvTableBlocks.Length) _
        Or (m_Header.NumOfEmptySpectrumBlocks <> m_EmptySpectrumBlocks.Length) _
        Or (m_Header.NumOfAnalysisDataBlocks <> m_AnalysisBlocks.Length) _
        Or (m_Header.NumOfExtendedDataBlocks <> m_ExtendedDataBlocks.Length) _
        Or (m_Header.NumOfCommentBlocks <> m_CommentBlocks.Length)) Then
            Throw New Exception("Corrupt configuration file!")
        End If

    End Sub

    ''' <summary>
    ''' Returns the largest block count among the six typed arrays, with link blocks excluded; for
    ''' example, 2 config, 5 analysis and 1 comment block give 5, and all-empty arrays give 0.
    ''' </summary>
    Private Function GetMaxBlockLength() As Integer
        Dim numOfBlocks As Integer = 0

        If m_ConfigBlocks.Length > numOfBlocks Then
            numOfBlocks = m_ConfigBlocks.Length
        End If

        If m_ConvTableBlocks.Length > numOfBlocks Then
            numOfBlocks = m_ConvTableBlocks.Length
        End If

        If m_EmptySpectrumBlocks.Length > numOfBlocks Then
            numOfBlocks = m_EmptySpectrumBlocks.Length
        End If

        If m_AnalysisBlocks.Length > numOfBlocks Then
            numOfBlocks = m_AnalysisBlocks.Length
        End If

        If m_CommentBlocks.Length > numOfBlocks Then
            numOfBlocks = m_CommentBlocks.Length
        End If

        If m_ExtendedDataBlocks.Length > numOfBlocks Then
            numOfBlocks = m_ExtendedDataBlocks.Length
        End If

        Return numOfBlocks
    End Function

    ''' <summary>
    ''' The header is written with FileMode.Create, which truncates any existing file, and each
    ''' later section reopens the file with FileMode.Append, so the section order below is the order
    ''' on disk. CreateBlocks reads the header first and then accepts blocks in any order, since it
    ''' dispatches on each block's ID. The header bytes come from m_Header.GetHeader, so its counts
    ''' must already match the arrays, which the Add methods ensure.
    ''' </summary>
    Public Sub Save(ByVal a_Filename As String)
        Dim fileStream As System.IO.FileStream = Nothing
        Dim blocksLength As Integer = GetMaxBlockLength()

        ' header
        fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Create)
        ' Close is called both here and in Finally; closing a FileStream that is already closed
        ' has no further effect, so the second call is harmless.
        Try
            Dim headerData() As Byte = m_Header.GetHeader
            fileStream.Write(headerData, 0, headerData.Length)
            fileStream.Close()
            ' DoEvents lets the Windows Forms message loop run between writes so the UI stays
            ' responsive, which also means UI event handlers can run in the middle of Save.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        ' link blocks (preceding)
        If m_LinkBlocks IsNot Nothing Then
            ' Only link blocks whose LinkType equals "preceding" are written ahead of the typed
            ' blocks.
            Try
                fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
                For linkIndex As Integer = 0 To m_LinkBlocks.Length - 1
                    If m_LinkBlocks(linkIndex).LinkType = "preceding" Then
                        Dim linkData() As Byte = m_LinkBlocks(linkIndex).GetBlockData
                        fileStream.Write(linkData, 0, linkData.Length)
                        ' An exception raised while DoEvents runs UI handlers is swallowed so that
                        ' it does not abort the save; failures from Write still reach the outer
                        ' Catch and are rethrown.
                        Try
                            System.Windows.Forms.Application.DoEvents()
                        Catch ex As Exception

                        End Try
                    End If
                Next
                fileStream.Close()
            Catch ex As Exception
                Throw
            Finally
                fileStream.Close()
            End Try
        End If

        ' config blocks
        Try
            ' Blocks of each type are written in array order, so the first config block on disk is
            ' ConfigurationBlocks(0), the one the comparer reads.
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For configDataBlockIndex As Integer = 0 To m_ConfigBlocks.Length - 1
                Dim configData() As Byte = m_ConfigBlocks(configDataBlockIndex).GetBlockData
                fileStream.Write(configData, 0, configData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        ' conv table blocks
        Try
            ' Each block object supplies its complete bytes through GetBlockData, and these are
            ' written back to back with nothing in between.
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For lindIndex As Integer = 0 To m_ConvTableBlocks.Length - 1
                Dim convTableData() As Byte = m_ConvTableBlocks(lindIndex).GetBlockData
                fileStream.Write(convTableData, 0, convTableData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        ' empty spectrum data blocks
        Try
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For specIndex As Integer = 0 To m_EmptySpectrumBlocks.Length - 1
                Dim specData() As Byte = m_EmptySpectrumBlocks(specIndex).GetBlockData
                fileStream.Write(specData, 0, specData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        ' analysis data blocks
        Try
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For analysisIndex As Integer = 0 To m_AnalysisBlocks.Length - 1
                Dim analysisData() As Byte = m_AnalysisBlocks(analysisIndex).GetBlockData
                fileStream.Write(analysisData, 0, analysisData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        ' comment blocks
        Try
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For commentIndex As Integer = 0 To m_CommentBlocks.Length - 1
                Dim commentData() As Byte = m_CommentBlocks(commentIndex).GetBlockData
                fileStream.Write(commentData, 0, commentData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try

        'extended data blocks
        Try
            ' Extended data blocks are the last typed section, and only consecutive link blocks
            ' follow them.
            fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
            For extendedDataBlockIndex As Integer = 0 To m_ExtendedDataBlocks.Length - 1
                Dim extendedData() As Byte = m_ExtendedDataBlocks(extendedDataBlockIndex).GetBlockData
                fileStream.Write(extendedData, 0, extendedData.Length)
                Try
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception

                End Try
            Next
            fileStream.Close()
        Catch ex As Exception
            Throw
        Finally
            fileStream.Close()
        End Try


        ' Link blocks marked "consecutive" are written last, and a link block with any other
        ' LinkType value is written in neither pass, so it is absent from the saved file.
        If m_LinkBlocks IsNot Nothing Then
            ' link blocks
            Try
                fileStream = New System.IO.FileStream(a_Filename, System.IO.FileMode.Append)
                For i As Integer = 0 To m_LinkBlocks.Length - 1
                    If m_LinkBlocks(i).LinkType = "consecutive" Then
                        Dim linkData() As Byte = m_LinkBlocks(i).GetBlockData
                        fileStream.Write(linkData, 0, linkData.Length)
                        Try
                            System.Windows.Forms.Application.DoEvents()
                        Catch ex As Exception

                        End Try
                    End If
                Next
                fileStream.Close()
            Catch ex As Exception
                Throw
            Finally
                fileStream.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Parses the header, then walks the rest of the array one block at a time. For each known ID,
    ''' the slice handed to the block's constructor is 16 bytes plus the Int16 stored at offset 10
    ''' of the block; for example, a stored value of 100 gives a 116-byte slice starting at pos. The
    ''' cursor then advances by the parsed object's own BlockSize rather than by that slice length,
    ''' so the two must agree for the next ID to be read at the right place.
    ''' </summary>
    Private Sub CreateBlocks(ByVal a_ByteStream() As Byte)
        Dim pos As Integer = 0
        Dim currentType As Short = 0
        Dim blockLength As Integer = 0
        Dim blockStart As Integer = 0

        'header
        m_Header = New CRecordingFileHeader(a_ByteStream)
        ' Blocks begin straight after the header section, whose size the parsed header reports.
        pos = m_Header.HeaderSectionSize

        'trend blocks
        While (pos < a_ByteStream.Length - 1)
            blockStart = pos
            currentType = CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, BLK_ID_SIZE))
            ' An unrecognised ID matches no case and leaves pos unchanged, which the check after
            ' the Select turns into an exception.
            Select Case currentType
                Case BLK_ID_CONFIG_DATA
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim configBlock As New CRecordingFileConfigData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ' ReDim Preserve with an upper bound equal to the old length grows the array
                    ' by one; for example, Length 2 becomes 3 and the new block goes into index 2.
                    ' Each append copies the whole array.
                    ReDim Preserve m_ConfigBlocks(m_ConfigBlocks.Length)
                    m_ConfigBlocks(m_ConfigBlocks.Length - 1) = configBlock
                    pos += configBlock.BlockSize
                Case BLK_ID_CONV_TABLE
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim convBlock As New CRecordingFileLinTable(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ReDim Preserve m_ConvTableBlocks(m_ConvTableBlocks.Length)
                    m_ConvTableBlocks(m_ConvTableBlocks.Length - 1) = convBlock
                    pos += convBlock.BlockSize
                Case BLK_ID_EMPTY_SPEC_DATA
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim emptySpec As New CRecordingFileEmptySpectrumData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ReDim Preserve m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length)
                    m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length - 1) = emptySpec
                    pos += emptySpec.BlockSize
                Case BLK_ID_ANALYSIS_DATA
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim analysisBlock As New CRecordingFileAnalysisData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ReDim Preserve m_AnalysisBlocks(m_AnalysisBlocks.Length)
                    m_AnalysisBlocks(m_AnalysisBlocks.Length - 1) = analysisBlock
                    pos += analysisBlock.BlockSize
                Case BLK_ID_LINK_DATA
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim linkBlock As New CRecordingFileLinkData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ' Link blocks are collected like the others, but Load compares no header count
                    ' against them.
                    ReDim Preserve m_LinkBlocks(m_LinkBlocks.Length)
                    m_LinkBlocks(m_LinkBlocks.Length - 1) = linkBlock
                    pos += linkBlock.BlockSize
                Case BLK_ID_COMMENT
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim commentBlock As New CRecordingFileCommentData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ReDim Preserve m_CommentBlocks(m_CommentBlocks.Length)
                    m_CommentBlocks(m_CommentBlocks.Length - 1) = commentBlock
                    pos += commentBlock.BlockSize
                Case BLK_ID_EXTENDED_DATA
                    blockLength = 16
                    blockLength += CByteArrayHelperRecordingFile.ByteArrayToInt16(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos + 10, 2))
                    Dim extendedDataBlock As New CRecordingFileExtendedData(CByteArrayHelperRecordingFile.GetSubArray(a_ByteStream, pos, blockLength))
                    ReDim Preserve m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length)
                    m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length - 1) = extendedDataBlock
                    pos += extendedDataBlock.BlockSize
            End Select
            ' Catches an unknown ID or a BlockSize of zero or less; without this check, such input
            ' would keep pos from moving and the loop would never end.
            If pos <= blockStart Then
                Throw New Exception("Corrupt configuration file!")
            End If
            System.Windows.Forms.Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' Each Add method appends its block and then writes the new count into the header, so Save
    ''' emits a header that matches the arrays and a later Load passes the count check. CType to
    ''' Short throws an OverflowException past 32767 blocks under default integer overflow checking.
    ''' </summary>
    Public Sub AddConfigBlock(ByVal a_ConfigBlock As CRecordingFileConfigData)

        ReDim Preserve m_ConfigBlocks(m_ConfigBlocks.Length)
        m_ConfigBlocks(m_ConfigBlocks.Length - 1) = a_ConfigBlock
        m_Header.NumOfConfigBlocks = CType(m_ConfigBlocks.Length, Short)

    End Sub

    Public Sub AddConvTable(ByVal a_ConvTable As CRecordingFileLinTable)

        ReDim Preserve m_ConvTableBlocks(m_ConvTableBlocks.Length)
        m_ConvTableBlocks(m_ConvTableBlocks.Length - 1) = a_ConvTable
        m_Header.NumOfConversionBlocks = CType(m_ConvTableBlocks.Length, Short)

    End Sub

    Public Sub AddEmptySpecDataBlock(ByVal a_EmptySpecDataBlock As CRecordingFileEmptySpectrumData)

        ReDim Preserve m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length)
        m_EmptySpectrumBlocks(m_EmptySpectrumBlocks.Length - 1) = a_EmptySpecDataBlock
        m_Header.NumOfEmptySpectrumBlocks = CType(m_EmptySpectrumBlocks.Length, Short)

    End Sub

    Public Sub AddAnalysisBlock(ByVal a_AnalysisBlock As CRecordingFileAnalysisData)

        ReDim Preserve m_AnalysisBlocks(m_AnalysisBlocks.Length)
        m_AnalysisBlocks(m_AnalysisBlocks.Length - 1) = a_AnalysisBlock
        m_Header.NumOfAnalysisDataBlocks = CType(m_AnalysisBlocks.Length, Short)

    End Sub

    Public Sub AddCommentBlock(ByVal a_CommentBlock As CRecordingFileCommentData)

        ReDim Preserve m_CommentBlocks(m_CommentBlocks.Length)
        m_CommentBlocks(m_CommentBlocks.Length - 1) = a_CommentBlock
        m_Header.NumOfCommentBlocks = CType(m_CommentBlocks.Length, Short)

    End Sub

    Public Sub AddExtendedDataBlock(ByVal a_ExtendedDataBlock As CRecordingFileExtendedData)

        ReDim Preserve m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length)
        m_ExtendedDataBlocks(m_ExtendedDataBlocks.Length - 1) = a_ExtendedDataBlock
        m_Header.NumOfExtendedDataBlocks = CType(m_ExtendedDataBlocks.Length, Short)

    End Sub

    ''' <summary>
    ''' Unlike the other Add methods, this updates no header count; Save places the block by its
    ''' LinkType, so only "preceding" and "consecutive" blocks end up in the file.
    ''' </summary>
    Public Sub AddLinkBlock(ByVal a_LinkBlock As CRecordingFileLinkData)

        ReDim Preserve m_LinkBlocks(m_LinkBlocks.Length)
        m_LinkBlocks(m_LinkBlocks.Length - 1) = a_LinkBlock

    End Sub


    Public ReadOnly Property HeaderBlock() As CRecordingFileHeader
        Get
            Return m_Header
        End Get
    End Property

    ''' <summary>
    ''' These properties return the live arrays rather than copies, so changing an element's
    ''' contents changes what Save writes, while the header counts follow only the Add methods.
    ''' </summary>
    Public ReadOnly Property ConfigurationBlocks() As CRecordingFileConfigData()
        Get
            Return m_ConfigBlocks
        End Get
    End Property

    Public ReadOnly Property LinearizationTables() As CRecordingFileLinTable()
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

    Public ReadOnly Property ExtendedDataBlocks() As CRecordingFileExtendedData()
        Get
            Return m_ExtendedDataBlocks
        End Get
    End Property

    Public ReadOnly Property LinkBlocks() As CRecordingFileLinkData()
        Get
            Return m_LinkBlocks
        End Get
    End Property

End Class

''' <summary>
''' Orders trend files by the TimeStamp of each one's first configuration block, for use with
''' non-generic sorting that takes an IComparer, such as Array.Sort.
''' </summary>
Public Class COW7400RecordingFileTrendComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        ' Both arguments must be COW7400RecordingFileTrend instances, or CType throws an
        ' InvalidCastException.
        Dim x1 As COW7400RecordingFileTrend = CType(x, COW7400RecordingFileTrend)
        Dim x2 As COW7400RecordingFileTrend = CType(y, COW7400RecordingFileTrend)

        ' Each file needs at least one configuration block, because an empty ConfigurationBlocks
        ' array makes index 0 throw an IndexOutOfRangeException.
        Return Date.Compare(x1.ConfigurationBlocks(0).TimeStamp, x2.ConfigurationBlocks(0).TimeStamp)

    End Function

End Class
