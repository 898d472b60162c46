' The project's CBlockTransfer and CBlockTransferWrite against the device stand-in's block transfer.
' Left out of the build until CBlockTransfer.vb and CBlockTransferWrite.vb are in the library build
' (they need CTransactionManager, in MIDETRA_PrFunc_ha45B900.vb): then delete the #If and #End If.
' They passed against the real classes in a separate build.
Imports System.Threading
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class BlockTransferClassTests

    ''' <summary>A host whose device answers on this thread (its messages run in WaitFor).</summary>
    Private Shared Function NewOnlineHost() As Host
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim l_Host As Host = NewHost()
        l_Host.Device.ResponseDelay = 1
        Return l_Host
    End Function

    Private Shared Function Behaviour(ByVal a_Host As Host) As DeviceBlockTransfer
        Return a_Host.Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single()
    End Function

    ''' <summary>Reads a port with CBlockTransfer: the bytes, or Nothing and the error key.</summary>
    Private Shared Function ReadPort(ByVal a_Host As Host, ByVal a_Port As Integer, ByVal a_SegmentLength As Integer, ByRef a_Error As String, Optional ByVal a_TimeoutMs As Integer = 20000) As Byte()
        Dim l_Transfer As New CBlockTransfer(a_Host.Device)
        l_Transfer.SegmentLength = a_SegmentLength
        Dim l_Data As Byte() = Nothing
        Dim l_Error As String = Nothing
        AddHandler l_Transfer.NewSequenceAvailable, Sub(a_Bytes) l_Data = a_Bytes
        AddHandler l_Transfer.CommErrorOccured, Sub(a_Key) l_Error = a_Key
        Assert.True(l_Transfer.ReadSequence(a_Port, Globals.ALL_POSSIBLE_PORTS))
        Assert.True(WaitFor(Function() l_Data IsNot Nothing OrElse l_Error IsNot Nothing, a_TimeoutMs), "no answer")
        a_Error = l_Error
        Return l_Data
    End Function

    <Fact>
    Public Sub ReadSequence_Port127_ReturnsTheEmptySpectrumCounts()
        Dim l_Host As Host = NewOnlineHost()
        l_Host.Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "4"
        Behaviour(l_Host).RecordEmptySpectrum(0, 20)
        Dim l_Error As String = Nothing
        Dim l_Data As Byte() = ReadPort(l_Host, 127, 64, l_Error)
        Assert.Null(l_Error)
        Assert.Equal(Behaviour(l_Host).PortData(127), l_Data)
        ' As CRecordEmptySpectrum unpacks them: 1024 big-endian UInt32 counts, the echo at 4 m (line 200).
        Dim l_Counts As Long() = SimpleHelpFunctions.FullByteArrayToUsignedIntegerAsLongArray(l_Data, 0, True)
        Assert.Equal(1024, l_Counts.Length)
        Assert.Equal(200, Array.IndexOf(l_Counts, l_Counts.Max()))
        Assert.False(Behaviour(l_Host).IsPortOpen(127))
    End Sub

    <Fact>
    Public Sub ReadSequence_Port132_UnpacksInto1024Lines()
        Dim l_Host As Host = NewOnlineHost()
        l_Host.Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "3"
        Behaviour(l_Host).RecordEmptySpectrum(2, 4.0)
        Dim l_Error As String = Nothing
        Dim l_Data As Byte() = ReadPort(l_Host, 132, 64, l_Error)
        Assert.Null(l_Error)
        Assert.Equal(0, l_Data.Length Mod 6)
        ' As CRecordEmptySpectrumV2 unpacks them.
        Dim l_Lines(1023) As UInt32
        SimpleHelpFunctions.DecompressSpectrumLines(l_Lines, l_Data)
        Dim l_Device As UInteger() = Behaviour(l_Host).EmptySpectrum()
        For i As Integer = 0 To 1023
            Assert.Equal(If(l_Device(i) > DeviceBlockTransfer.NOISE_THRESHOLD, l_Device(i), 0UI), l_Lines(i))
        Next
        Assert.Equal(150, Array.IndexOf(l_Lines, l_Lines.Max()))
    End Sub

    <Fact>
    Public Sub WriteSequence_Port134_IsReadBackOnPort133()
        Dim l_Host As Host = NewOnlineHost()
        Dim l_Record As Byte() = Behaviour(l_Host).PortData(133)
        ' Another recording type and an echo at line 300.
        l_Record(3) = 3
        Dim l_Packet As Byte() = {0, 1, 0, 0, 1, 44}
        Dim l_Written As Byte() = l_Record.Concat(l_Packet).ToArray()
        Dim l_Write As New CBlockTransferWrite(l_Host.Device)
        Dim l_Sent As Boolean
        AddHandler l_Write.SequenceSendSuccessful, Sub() l_Sent = True
        Assert.True(l_Write.WriteSequence(134, l_Written, Globals.ALL_POSSIBLE_PORTS))
        Assert.True(WaitFor(Function() l_Sent, 20000))

        Dim l_Error As String = Nothing
        Dim l_Read As Byte() = ReadPort(l_Host, 133, 32, l_Error)
        Assert.Null(l_Error)
        Dim l_Spectrum As New CEmptySpectrumData(l_Read)
        Assert.Equal(3L, l_Spectrum.EmptySpectrumRecordingType)
        Assert.Equal(65536L, l_Spectrum.EmptySpectrumLong(300))
        Assert.Equal(l_Written.Length, l_Read.Length)
    End Sub

    <Fact>
    Public Sub ReadSequence_UnknownPort_RaisesTheOpenPortError()
        Dim l_Host As Host = NewOnlineHost()
        Dim l_Error As String = Nothing
        Assert.Null(ReadPort(l_Host, 200, 64, l_Error))
        Assert.Equal("BT_ErrorOpenPort", l_Error)
    End Sub

    <Fact>
    Public Sub ReadSequence_AccessRestricted_RetriesThenRaisesTheOpenPortError()
        Dim l_Host As Host = NewOnlineHost()
        Behaviour(l_Host).AccessRestricted = True
        Dim l_Error As String = Nothing
        Assert.Null(ReadPort(l_Host, 127, 64, l_Error))
        Assert.Equal("BT_ErrorOpenPort", l_Error)
        Assert.Equal(3, l_Host.Device.WriteLog.Where(Function(a_Line) a_Line = "BT_CMD111_FunctionCodeReq=1").Count())
    End Sub

    <Fact>
    Public Sub ReadSequence_PortLeftOpen_ResetsThePortsAndReads()
        Dim l_Host As Host = NewOnlineHost()
        Dim l_Error As String = Nothing
        ' A transfer that was given up leaves port 135 open: the next open answers 10 (port in use).
        l_Host.Device.Write({"BT_CMD111_PortNumberReq", "BT_CMD111_FunctionCodeReq", "BT_CMD111_MaximumSegmentLengthReq", "BT_CMD111_StartingMasterByteCounterReq"}, {"135", "1", "64", "0"})
        Assert.True(Behaviour(l_Host).IsPortOpen(135))
        Dim l_Data As Byte() = ReadPort(l_Host, 135, 64, l_Error)
        Assert.Null(l_Error)
        Dim l_Analysis As New CAnalysisData(l_Data)
        Assert.Equal(250, l_Analysis.MaximumPeakIndex)
    End Sub

    <Fact>
    Public Sub ReadSequence_PortClosedMidway_RaisesTheBlockReadError()
        Dim l_Host As Host = NewOnlineHost()
        Dim l_Transfer As New CBlockTransfer(l_Host.Device)
        Dim l_Error As String = Nothing
        AddHandler l_Transfer.CommErrorOccured, Sub(a_Key) l_Error = a_Key
        AddHandler l_Transfer.TransmissionStep, Sub(a_Step) Behaviour(l_Host).CloseAllPorts()
        Assert.True(l_Transfer.ReadSequence(127, Globals.ALL_POSSIBLE_PORTS))
        Assert.True(WaitFor(Function() l_Error IsNot Nothing, 10000))
        Assert.Equal("BT_ErrorReadingBlockData", l_Error)
    End Sub

End Class
