' Device stand-in, block transfer: stands in for the transmitter's HART block transfer (commands
' 111 and 112; the device can't be had here). Command 111 opens, resets and closes a port; command
' 112 serves the next bytes of an open port (CBlockTransfer) or takes the bytes written to it
' (CBlockTransferWrite). The data behind each port comes from the device's own values:
'   127       the empty spectrum: 1024 lines of UInt32 counts, big-endian (4096 bytes)
'   131 (&H83) the time signal: 2048 samples of UInt16, big-endian
'   132       the empty spectrum compressed: 6-byte packets (UInt32 count, UInt16 line index,
'             both big-endian) for each line above the noise threshold
'   133 (&H85) the empty spectrum record: a 24-byte header (all fields big-endian: recording type
'             UInt32, points UInt16, valid UInt16, partial/zero/max distance Single, sub bands
'             UInt16, high pass filter UInt16) followed by the packets as on 132
'   134       write only: a record in the 133 format; on "ready to close" it becomes the empty
'             spectrum, served again on 127, 132 and 133
'   135 (&H87) the analysis data: a 128-byte header (the size of the complete analysis block, 128
'             bytes and 1024 UInt32 lines; search/plausibility/tank bottom ranges, peak, thresholds,
'             conversion factors, temperatures; big-endian) followed by the packets of the measured
'             spectrum
Imports System.Globalization

''' <summary>The device's block transfer (HART commands 111/112) and the data behind its ports.</summary>
Public Class DeviceBlockTransfer
    Implements IDeviceBehaviour

#Region "Constants"

    ''' <summary>The device values the data follow (meters, °C); a missing item takes its default.</summary>
    Public Const ITEM_DISTANCE As String = "Distance"
    Private Const ITEM_CONVERSION_FACTOR As String = "DeviceCalculatedConversionFactor"
    Private Const ITEM_CONVERSION_OFFSET As String = "DeviceCalculatedConversionOffset"
    Private Const ITEM_SENSOR_TEMPERATURE As String = "SensorTemperature"

    Private Const PORT_EMPTY_SPECTRUM As Integer = 127
    Private Const PORT_TIME_SIGNAL As Integer = &H83
    Private Const PORT_EMPTY_SPECTRUM_COMPRESSED As Integer = 132
    Private Const PORT_EMPTY_SPECTRUM_RECORD As Integer = &H85
    Private Const PORT_EMPTY_SPECTRUM_WRITE As Integer = 134
    Private Const PORT_ANALYSIS_DATA As Integer = &H87
    Private Shared ReadOnly PORTS As Integer() = {PORT_EMPTY_SPECTRUM, PORT_TIME_SIGNAL, PORT_EMPTY_SPECTRUM_COMPRESSED, PORT_EMPTY_SPECTRUM_RECORD, PORT_EMPTY_SPECTRUM_WRITE, PORT_ANALYSIS_DATA}

    ''' <summary>Response codes: no such port or function; port already open; port not open; device busy.</summary>
    Private Const RESP_INVALID_SELECTION As Byte = 2
    Private Const RESP_PORT_IN_USE As Byte = 10
    Private Const RESP_PORT_NOT_OPEN As Byte = 9
    Private Const RESP_ACCESS_RESTRICTED As Byte = 16

    Private Const LINES As Integer = 1024
    Private Const TIME_SIGNAL_SAMPLES As Integer = 2048
    ''' <summary>The longest segment the device grants; a block carries the segment length minus 9 bytes.</summary>
    Private Const MAX_SEGMENT_LENGTH As Integer = 128
    Private Const SEGMENT_OVERHEAD As Integer = 9
    ''' <summary>CBlockTransferWrite counts the 7 header bytes in its number of bytes.</summary>
    Private Const WRITE_HEADER_SIZE As Integer = 7
    ''' <summary>Lines at or below this count are noise and left out of the compressed form.</summary>
    Public Const NOISE_THRESHOLD As UInteger = 1000

    Private Const FC_TRANSFER As Integer = 0
    Private Const FC_OPEN As Integer = 1
    Private Const FC_RESET As Integer = 2
    Private Const FC_READY_TO_CLOSE As Integer = 3
    Private Const FC_CLOSE As Integer = 4

    Private Const CMD111 As String = "BT_CMD111_"
    Private Const CMD112 As String = "BT_CMD112_"
    Private Const CMD112_WRITE As String = "BT_CMD112_Write32_"
    Private Const CMD112_BYTE As String = "BT_CMD112_BYTE"

#End Region

    ''' <summary>An open port: the data it serves (taken when it was opened) and the bytes written to it.</summary>
    Private Class PortState
        Public SegmentLength As Integer
        Public Data As Byte()
        Public Written As New List(Of Byte)
    End Class

    Private ReadOnly m_Device As DeviceStandIn
    Private ReadOnly m_Ports As New Dictionary(Of Integer, PortState)
    Private m_Response111 As Byte
    Private m_Response112 As Byte
    ''' <summary>The bytes of the last command 112 read block, answered in BT_CMD112_BYTE0...</summary>
    Private m_Block As Byte() = {}

    Private m_Lines As UInteger()
    Private m_RecordingType As UInteger
    Private m_Valid As UShort
    Private m_PartialDistance As Single
    Private m_ZeroDistance As Single
    Private m_MaxDistance As Single
    Private m_SubBands As UShort = 1
    Private m_HighPassFilter As UShort

    Public Sub New(ByVal a_Device As DeviceStandIn)
        m_Device = a_Device
    End Sub

    ''' <summary>While True (the device is busy, e.g. recording), opening a port answers 16 (access restricted).</summary>
    Public Property AccessRestricted As Boolean

#Region "Public methods"

    ''' <summary>
    ''' Records the empty spectrum from the device's values: a low noise floor with the echo at the
    ''' measured distance. Types 2 and 3 (partial) keep only the lines up to the partial distance
    ''' (meters); types 1 and 3 (average) give a lower echo than 0 and 2 (maximum).
    ''' </summary>
    Public Sub RecordEmptySpectrum(ByVal a_Type As Integer, ByVal a_PartialDistance As Double)
        Dim l_Factor As Double = m_Device.Number(ITEM_CONVERSION_FACTOR, 0.02)
        Dim l_Offset As Double = m_Device.Number(ITEM_CONVERSION_OFFSET, 0)
        Dim l_Lines As UInteger() = Spectrum(m_Device.Number(ITEM_DISTANCE, 5), If(a_Type = 1 OrElse a_Type = 3, 0.6, 1.0))
        If a_Type = 2 OrElse a_Type = 3 Then
            For i As Integer = 0 To LINES - 1
                If l_Offset + l_Factor * i > a_PartialDistance Then
                    l_Lines(i) = 0
                End If
            Next
        End If
        SyncLock m_Ports
            m_Lines = l_Lines
            m_RecordingType = CUInt(a_Type)
            m_Valid = 1
            m_PartialDistance = CSng(a_PartialDistance)
            m_ZeroDistance = CSng(l_Offset)
            m_MaxDistance = CSng(l_Offset + l_Factor * (LINES - 1))
        End SyncLock
    End Sub

    ''' <summary>The empty spectrum's 1024 line counts (recorded over the full range when none was recorded yet).</summary>
    Public Function EmptySpectrum() As UInteger()
        SyncLock m_Ports
            If m_Lines Is Nothing Then
                RecordEmptySpectrum(0, m_Device.Number(ITEM_CONVERSION_OFFSET, 0) + m_Device.Number(ITEM_CONVERSION_FACTOR, 0.02) * (LINES - 1))
            End If
            Return CType(m_Lines.Clone(), UInteger())
        End SyncLock
    End Function

    ''' <summary>The bytes the device serves on a port now; Nothing for a port it doesn't have.</summary>
    Public Function PortData(ByVal a_Port As Integer) As Byte()
        Select Case a_Port
            Case PORT_EMPTY_SPECTRUM
                Dim l_Data As New List(Of Byte)
                For Each l_Line As UInteger In EmptySpectrum()
                    l_Data.AddRange(BigEndian(BitConverter.GetBytes(l_Line)))
                Next
                Return l_Data.ToArray()
            Case PORT_EMPTY_SPECTRUM_COMPRESSED
                Return Compress(EmptySpectrum())
            Case PORT_EMPTY_SPECTRUM_RECORD
                Return EmptySpectrumRecord()
            Case PORT_TIME_SIGNAL
                Return TimeSignal()
            Case PORT_ANALYSIS_DATA
                Return AnalysisData()
            Case PORT_EMPTY_SPECTRUM_WRITE
                Return New Byte() {}
        End Select
        Return Nothing
    End Function

    Public Function IsPortOpen(ByVal a_Port As Integer) As Boolean
        SyncLock m_Ports
            Return m_Ports.ContainsKey(a_Port)
        End SyncLock
    End Function

    ''' <summary>Closes every port, as a device reset does.</summary>
    Public Sub CloseAllPorts()
        SyncLock m_Ports
            m_Ports.Clear()
        End SyncLock
    End Sub

#End Region

#Region "IDeviceBehaviour"

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
        Dim l_Request As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To a_Items.Length - 1
            l_Request(a_Items(i)) = If(i < a_Values.Length, a_Values(i), Nothing)
        Next
        If l_Request.ContainsKey(CMD111 & "FunctionCodeReq") Then
            Command111(l_Request)
        ElseIf l_Request.ContainsKey(CMD112_WRITE & "FunctionCode") Then
            Command112Write(l_Request)
        ElseIf l_Request.ContainsKey(CMD112 & "FunctionCode") Then
            Command112Read(l_Request)
        End If
    End Sub

    ''' <summary>Answers a command's response code for all its items; fills in the byte items of a read block.</summary>
    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        If a_Item.StartsWith(CMD111, StringComparison.OrdinalIgnoreCase) Then
            Return m_Response111
        End If
        If a_Item.StartsWith(CMD112, StringComparison.OrdinalIgnoreCase) Then
            If m_Response112 = 0 AndAlso a_Item.StartsWith(CMD112_BYTE, StringComparison.Ordinal) Then
                Dim l_Index As Integer
                If Integer.TryParse(a_Item.Substring(CMD112_BYTE.Length), l_Index) Then
                    m_Device.Item(a_Item) = If(l_Index < m_Block.Length, m_Block(l_Index), CByte(0)).ToString()
                End If
            End If
            Return m_Response112
        End If
        Return 0
    End Function

#End Region

#Region "Commands"

    ''' <summary>Command 111: open, reset, ready to close or close a port.</summary>
    Private Sub Command111(ByVal a_Request As Dictionary(Of String, String))
        Dim l_Port As Integer = Number(a_Request, CMD111 & "PortNumberReq")
        Dim l_Function As Integer = Number(a_Request, CMD111 & "FunctionCodeReq")
        Dim l_Segment As Integer = Math.Max(SEGMENT_OVERHEAD + 1, Math.Min(Number(a_Request, CMD111 & "MaximumSegmentLengthReq"), MAX_SEGMENT_LENGTH))
        Dim l_Code As Byte = 0
        SyncLock m_Ports
            Dim l_State As PortState = Nothing
            m_Ports.TryGetValue(l_Port, l_State)
            If Array.IndexOf(PORTS, l_Port) < 0 OrElse l_Function < FC_TRANSFER OrElse l_Function > FC_CLOSE Then
                l_Code = RESP_INVALID_SELECTION
            ElseIf l_Function = FC_OPEN Then
                If AccessRestricted Then
                    l_Code = RESP_ACCESS_RESTRICTED
                ElseIf l_State IsNot Nothing Then
                    l_Code = RESP_PORT_IN_USE
                Else
                    l_State = New PortState With {.SegmentLength = l_Segment, .Data = PortData(l_Port)}
                    m_Ports(l_Port) = l_State
                End If
            ElseIf l_Function = FC_CLOSE Then
                m_Ports.Remove(l_Port)
            ElseIf l_State Is Nothing Then
                l_Code = RESP_PORT_NOT_OPEN
            ElseIf l_Function = FC_RESET Then
                l_State.Data = PortData(l_Port)
                l_State.Written.Clear()
            End If
            m_Response111 = l_Code
            m_Device.Item(CMD111 & "PortNumber") = l_Port.ToString()
            m_Device.Item(CMD111 & "FunctionCode") = l_Function.ToString()
            m_Device.Item(CMD111 & "MaximumSegmentLength") = If(l_State IsNot Nothing, l_State.SegmentLength, l_Segment).ToString()
            m_Device.Item(CMD111 & "StartingMasterByteCounter") = Number(a_Request, CMD111 & "StartingMasterByteCounterReq").ToString()
            m_Device.Item(CMD111 & "StartingFieldDeviceByteCounter") = "0"
        End SyncLock
    End Sub

    ''' <summary>
    ''' Command 112 read: serves the block that starts at the field device byte counter the master
    ''' sends (the bytes it has received so far), so a repeated request gets the same block. The
    ''' last block answers function code 3 (ready to close).
    ''' </summary>
    Private Sub Command112Read(ByVal a_Request As Dictionary(Of String, String))
        Dim l_Port As Integer = Number(a_Request, CMD112 & "PortNumber")
        SyncLock m_Ports
            Dim l_State As PortState = Nothing
            m_Block = New Byte() {}
            If Not m_Ports.TryGetValue(l_Port, l_State) Then
                m_Response112 = RESP_PORT_NOT_OPEN
                Return
            End If
            m_Response112 = 0
            Dim l_Start As Integer = Math.Max(0, Math.Min(Number(a_Request, CMD112 & "FieldDeviceByteCounter"), l_State.Data.Length))
            Dim l_Count As Integer = Math.Min(l_State.SegmentLength - SEGMENT_OVERHEAD, l_State.Data.Length - l_Start)
            m_Block = New Byte(l_Count - 1) {}
            Array.Copy(l_State.Data, l_Start, m_Block, 0, l_Count)
            m_Device.Item(CMD112 & "PortNumber") = l_Port.ToString()
            m_Device.Item(CMD112 & "FunctionCode") = If(l_Start + l_Count >= l_State.Data.Length, FC_READY_TO_CLOSE, FC_TRANSFER).ToString()
            m_Device.Item(CMD112 & "NoOfBytesTransfered") = l_Count.ToString()
            m_Device.Item(CMD112 & "MasterByteCounter") = Number(a_Request, CMD112 & "MasterByteCounter").ToString()
            m_Device.Item(CMD112 & "FieldDeviceByteCounter") = l_Start.ToString()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Command 112 write: takes the bytes at the master byte counter (their number is the number
    ''' sent minus the 7 header bytes). Ready to close (3) completes the data: on port 134 it becomes
    ''' the empty spectrum.
    ''' </summary>
    Private Sub Command112Write(ByVal a_Request As Dictionary(Of String, String))
        Dim l_Port As Integer = Number(a_Request, CMD112_WRITE & "PortNumber")
        Dim l_Function As Integer = Number(a_Request, CMD112_WRITE & "FunctionCode")
        Dim l_Master As Integer = Math.Max(0, Number(a_Request, CMD112_WRITE & "MasterByteCounter"))
        SyncLock m_Ports
            Dim l_State As PortState = Nothing
            If Not m_Ports.TryGetValue(l_Port, l_State) Then
                m_Response112 = RESP_PORT_NOT_OPEN
                Return
            End If
            m_Response112 = 0
            If l_Function = FC_READY_TO_CLOSE Then
                If l_Port = PORT_EMPTY_SPECTRUM_WRITE Then
                    StoreEmptySpectrumRecord(l_State.Written.ToArray())
                End If
            Else
                Dim l_Count As Integer = Number(a_Request, CMD112_WRITE & "NoOfBytesTransfered") - WRITE_HEADER_SIZE
                For i As Integer = 0 To l_Count - 1
                    While l_State.Written.Count <= l_Master + i
                        l_State.Written.Add(0)
                    End While
                    l_State.Written(l_Master + i) = CByte(Number(a_Request, CMD112_WRITE & "Byte" & i) And &HFF)
                Next
            End If
            m_Device.Item(CMD112_WRITE & "PortNumber") = l_Port.ToString()
            m_Device.Item(CMD112_WRITE & "FunctionCode") = l_Function.ToString()
            m_Device.Item(CMD112_WRITE & "NoOfBytesTransfered") = Number(a_Request, CMD112_WRITE & "NoOfBytesTransfered").ToString()
            m_Device.Item(CMD112_WRITE & "MasterByteCounter") = l_Master.ToString()
            m_Device.Item(CMD112_WRITE & "FieldDeviceByteCounter") = l_State.Written.Count.ToString()
        End SyncLock
    End Sub

#End Region

#Region "Port data"

    ''' <summary>1024 line counts: a noise floor of 100..149 and an echo of a_Level * 4,000,000 at the distance.</summary>
    Private Function Spectrum(ByVal a_Distance As Double, ByVal a_Level As Double) As UInteger()
        Dim l_Factor As Double = m_Device.Number(ITEM_CONVERSION_FACTOR, 0.02)
        Dim l_Echo As Double = (a_Distance - m_Device.Number(ITEM_CONVERSION_OFFSET, 0)) / l_Factor
        Dim l_Lines(LINES - 1) As UInteger
        For i As Integer = 0 To LINES - 1
            Dim l_Noise As Double = 100 + (i * 37 Mod 50)
            l_Lines(i) = CUInt(l_Noise + a_Level * 4000000.0 * Math.Exp(-(i - l_Echo) ^ 2 / 8))
        Next
        Return l_Lines
    End Function

    ''' <summary>6-byte packets (UInt32 count, UInt16 line index, big-endian) of the lines above the noise threshold.</summary>
    Private Shared Function Compress(ByVal a_Lines As UInteger()) As Byte()
        Dim l_Data As New List(Of Byte)
        For i As Integer = 0 To a_Lines.Length - 1
            If a_Lines(i) > NOISE_THRESHOLD Then
                l_Data.AddRange(BigEndian(BitConverter.GetBytes(a_Lines(i))))
                l_Data.AddRange(BigEndian(BitConverter.GetBytes(CUShort(i))))
            End If
        Next
        Return l_Data.ToArray()
    End Function

    ''' <summary>The empty spectrum record (port 133): the 24-byte header and the packets.</summary>
    Private Function EmptySpectrumRecord() As Byte()
        Dim l_Lines As UInteger() = EmptySpectrum()
        Dim l_Data As New List(Of Byte)
        SyncLock m_Ports
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_RecordingType)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(CUShort(LINES))))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_Valid)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_PartialDistance)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_ZeroDistance)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_MaxDistance)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_SubBands)))
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(m_HighPassFilter)))
        End SyncLock
        l_Data.AddRange(Compress(l_Lines))
        Return l_Data.ToArray()
    End Function

    ''' <summary>Takes a record written on port 134 (the 133 format) as the empty spectrum.</summary>
    Private Sub StoreEmptySpectrumRecord(ByVal a_Data As Byte())
        If a_Data.Length < 24 Then
            Return
        End If
        Dim l_Lines(LINES - 1) As UInteger
        For i As Integer = 24 To a_Data.Length - 6 Step 6
            Dim l_Index As Integer = BitConverter.ToUInt16(BigEndian(a_Data, i + 4, 2), 0)
            If l_Index < LINES Then
                l_Lines(l_Index) = BitConverter.ToUInt32(BigEndian(a_Data, i, 4), 0)
            End If
        Next
        m_Lines = l_Lines
        m_RecordingType = BitConverter.ToUInt32(BigEndian(a_Data, 0, 4), 0)
        m_Valid = BitConverter.ToUInt16(BigEndian(a_Data, 6, 2), 0)
        m_PartialDistance = BitConverter.ToSingle(BigEndian(a_Data, 8, 4), 0)
        m_ZeroDistance = BitConverter.ToSingle(BigEndian(a_Data, 12, 4), 0)
        m_MaxDistance = BitConverter.ToSingle(BigEndian(a_Data, 16, 4), 0)
        m_SubBands = BitConverter.ToUInt16(BigEndian(a_Data, 20, 2), 0)
        m_HighPassFilter = BitConverter.ToUInt16(BigEndian(a_Data, 22, 2), 0)
    End Sub

    ''' <summary>The time signal (port 131): 2048 UInt16 samples of the beat tone whose frequency follows the distance.</summary>
    Private Function TimeSignal() As Byte()
        Dim l_Echo As Double = (m_Device.Number(ITEM_DISTANCE, 5) - m_Device.Number(ITEM_CONVERSION_OFFSET, 0)) / m_Device.Number(ITEM_CONVERSION_FACTOR, 0.02)
        Dim l_Data As New List(Of Byte)
        For i As Integer = 0 To TIME_SIGNAL_SAMPLES - 1
            Dim l_Sample As Double = 32768 + 12000 * Math.Cos(Math.PI * l_Echo * i / 1024)
            l_Data.AddRange(BigEndian(BitConverter.GetBytes(CUShort(l_Sample))))
        Next
        Return l_Data.ToArray()
    End Function

    ''' <summary>The analysis data (port 135): the 128-byte header and the packets of the measured spectrum.</summary>
    Private Function AnalysisData() As Byte()
        Dim l_Factor As Double = m_Device.Number(ITEM_CONVERSION_FACTOR, 0.02)
        Dim l_Lines As UInteger() = Spectrum(m_Device.Number(ITEM_DISTANCE, 5), 1.0)
        Dim l_Peak As Integer = 0
        For i As Integer = 1 To LINES - 1
            If l_Lines(i) > l_Lines(l_Peak) Then
                l_Peak = i
            End If
        Next
        Dim l_Header(127) As Byte
        Dim l_Put = Sub(a_Offset As Integer, a_Bytes As Byte()) BigEndian(a_Bytes).CopyTo(l_Header, a_Offset)
        l_Put(0, BitConverter.GetBytes(CUShort(128 + LINES * 4)))           ' size of the complete block
        l_Put(2, BitConverter.GetBytes(CUShort(1)))                         ' search range
        l_Put(4, BitConverter.GetBytes(CUShort(LINES - 1)))
        l_Put(6, BitConverter.GetBytes(CUShort(Math.Max(0, l_Peak - 20))))  ' plausibility range
        l_Put(8, BitConverter.GetBytes(CUShort(Math.Min(LINES - 1, l_Peak + 20))))
        l_Put(10, BitConverter.GetBytes(CUShort(LINES - 40)))               ' tank bottom range
        l_Put(12, BitConverter.GetBytes(CUShort(LINES - 1)))
        l_Put(14, BitConverter.GetBytes(CUShort(LINES - 40)))               ' TBF plausibility range
        l_Put(16, BitConverter.GetBytes(CUShort(LINES - 1)))
        l_Put(18, BitConverter.GetBytes(CUShort(5)))                        ' block distance
        l_Put(20, BitConverter.GetBytes(CUShort(l_Peak)))                   ' maximum peak
        l_Put(22, BitConverter.GetBytes(l_Lines(l_Peak)))
        l_Put(26, BitConverter.GetBytes(CSng(l_Peak)))                      ' last evaluated peak
        l_Put(40, BitConverter.GetBytes(CUInt(NOISE_THRESHOLD * 10)))       ' thresholds
        l_Put(44, BitConverter.GetBytes(CUInt(NOISE_THRESHOLD)))
        l_Put(48, BitConverter.GetBytes(CSng(l_Factor)))
        l_Put(52, BitConverter.GetBytes(CSng(24000000000.0)))               ' middle frequency, Hz
        l_Put(56, BitConverter.GetBytes(CSng(m_Device.Number(ITEM_SENSOR_TEMPERATURE, 25))))
        l_Put(60, BitConverter.GetBytes(CSng(0)))                           ' inner diameter of extensions
        l_Put(64, BitConverter.GetBytes(CSng(l_Factor)))
        l_Put(68, BitConverter.GetBytes(CSng(m_Device.Number(ITEM_CONVERSION_OFFSET, 0))))
        Dim l_Data As New List(Of Byte)(l_Header)
        l_Data.AddRange(Compress(l_Lines))
        Return l_Data.ToArray()
    End Function

#End Region

#Region "Helpers"

    Private Shared Function Number(ByVal a_Request As Dictionary(Of String, String), ByVal a_Item As String) As Integer
        Dim l_Text As String = Nothing
        Dim l_Value As Integer
        If a_Request.TryGetValue(a_Item, l_Text) AndAlso Integer.TryParse(l_Text, NumberStyles.Integer, CultureInfo.InvariantCulture, l_Value) Then
            Return l_Value
        End If
        Return 0
    End Function

    ''' <summary>The bytes in big-endian order (BitConverter gives the machine's order).</summary>
    Private Shared Function BigEndian(ByVal a_Bytes As Byte()) As Byte()
        If BitConverter.IsLittleEndian Then
            Array.Reverse(a_Bytes)
        End If
        Return a_Bytes
    End Function

    Private Shared Function BigEndian(ByVal a_Data As Byte(), ByVal a_Offset As Integer, ByVal a_Length As Integer) As Byte()
        Dim l_Bytes(a_Length - 1) As Byte
        Array.Copy(a_Data, a_Offset, l_Bytes, 0, a_Length)
        Return BigEndian(l_Bytes)
    End Function

#End Region

End Class
