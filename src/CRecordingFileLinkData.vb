' Represents a link block that carries a file name. The reading constructor takes the name from
' byte 16 to the end of a stored block. The writing constructor sets block id 256 with a name and
' a link type. Both turn the name into DataPortion through SetDataPortion, and GetBlockData
' appends that to the block header.
Imports System.Text.ASCIIEncoding

Public Class CRecordingFileLinkData
    Inherits CRecordingFileBlock

    Const FILE_NAME_START_INDEX As Integer = 16

    'Private members to store attributes of CRecordingFileLinkData
    Private m_filename As String
    Private m_Type As String

    'CONSTRUCTOR for reading data from file.
    Public Sub New(ByVal a_ByteArray As Byte())
        MyBase.New(a_ByteArray)
        m_filename = CByteArrayHelperRecordingFile.ByteArrayToString(CByteArrayHelperRecordingFile.GetSubArray(a_ByteArray, FILE_NAME_START_INDEX))
        SetDataPortion()
    End Sub


    'CONSTRUCTOR for writing data to file
    Sub New(ByVal a_Filename As String, ByVal a_Type As String)
        Me.BlockId = 256
        Me.m_filename = a_Filename
        ' Only this constructor sets m_Type, so a block read from bytes reports LinkType as
        ' Nothing.
        Me.m_Type = a_Type

        SetDataPortion()
    End Sub


    Public Overrides Function GetBlockData() As Byte()
        Dim blockdata() As Byte
        Dim dp() As Byte

        blockdata = Me.GetBlockHeader
        dp = DataPortion
        GetBlockData = CByteArrayHelperRecordingFile.ByteArrCon(blockdata, dp)
        DataPortion = dp
    End Function


    Private Sub SetDataPortion()
        'Hart-Specs for filename says: "must end with the termination number " 0" 
        Me.DataPortion = CByteArrayHelperRecordingFile.StrToByteArrWithTerminationZeroInEveryCase(Me.m_filename, -1, True)
    End Sub

    Public Overrides Function IsValidBlock() As Boolean
        Throw New System.NotImplementedException
    End Function

    Public ReadOnly Property Filename() As String
        Get
            Filename = m_filename
        End Get
    End Property

    Public ReadOnly Property LinkType() As String
        Get
            LinkType = m_Type
        End Get
    End Property
End Class
