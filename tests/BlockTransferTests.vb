' The device stand-in's block transfer (HART commands 111/112) as CBlockTransfer and
' CBlockTransferWrite send them, and its port data as the project's own code unpacks it.
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class BlockTransferTests

    Private Shared ReadOnly CMD111_REQUEST As String() = {"BT_CMD111_PortNumberReq", "BT_CMD111_FunctionCodeReq", "BT_CMD111_MaximumSegmentLengthReq", "BT_CMD111_StartingMasterByteCounterReq"}
    Private Shared ReadOnly CMD111_RESPONSE As String() = {"BT_CMD111_PortNumber", "BT_CMD111_FunctionCode", "BT_CMD111_MaximumSegmentLength", "BT_CMD111_StartingMasterByteCounter", "BT_CMD111_StartingFieldDeviceByteCounter"}
    Private Shared ReadOnly CMD112 As String() = {"BT_CMD112_PortNumber", "BT_CMD112_FunctionCode", "BT_CMD112_NoOfBytesTransfered", "BT_CMD112_MasterByteCounter", "BT_CMD112_FieldDeviceByteCounter"}
    Private Shared ReadOnly CMD112_WRITE As String() = {"BT_CMD112_Write32_PortNumber", "BT_CMD112_Write32_FunctionCode", "BT_CMD112_Write32_NoOfBytesTransfered", "BT_CMD112_Write32_MasterByteCounter", "BT_CMD112_Write32_FieldDeviceByteCounter"}

    Private Shared Function Behaviour(ByVal a_Device As DeviceStandIn) As DeviceBlockTransfer
        Return a_Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single()
    End Function

    ''' <summary>One command, answered at once: each requested item's answer by name.</summary>
    Private Shared Function Command(ByVal a_Device As DeviceStandIn, ByVal a_Items As String(), ByVal a_Values As String(), ByVal a_Requested As String()) As Dictionary(Of String, CommItemEventArgs)
        a_Device.Write(a_Items, a_Values)
        Return a_Requested.ToDictionary(Function(a_Item) a_Item, Function(a_Item) a_Device.Read(a_Item))
    End Function

    Private Shared Function Command111(ByVal a_Device As DeviceStandIn, ByVal a_Port As Integer, ByVal a_Function As Integer, Optional ByVal a_Segment As Integer = 64) As Dictionary(Of String, CommItemEventArgs)
        Return Command(a_Device, CMD111_REQUEST, {a_Port.ToString(), a_Function.ToString(), a_Segment.ToString(), "0"}, CMD111_RESPONSE)
    End Function

    ''' <summary>Reads a port the way CBlockTransfer does: open, data definition, blocks until function code 3, close.</summary>
    Private Shared Function ReadPort(ByVal a_Device As DeviceStandIn, ByVal a_Port As Integer, ByVal a_Segment As Integer) As Byte()
        Assert.Empty(Command111(a_Device, a_Port, 1, a_Segment).Values.Where(Function(a_Answer) a_Answer.ResponseCode.Length > 0))
        Dim l_Bytes As New List(Of Byte)
        Dim l_Requested As String() = CMD112.Concat(Enumerable.Range(0, a_Segment - 9).Select(Function(i) "BT_CMD112_BYTE" & i)).ToArray()
        Command(a_Device, CMD112, {a_Port.ToString(), "0", "0", "0", "0"}, CMD112)
        Do
            Dim l_Answer = Command(a_Device, CMD112, {a_Port.ToString(), "0", "0", "0", l_Bytes.Count.ToString()}, l_Requested)
            For i As Integer = 0 To CInt(l_Answer("BT_CMD112_NoOfBytesTransfered").Value) - 1
                l_Bytes.Add(CByte(l_Answer("BT_CMD112_BYTE" & i).Value))
            Next
            If l_Answer("BT_CMD112_FunctionCode").Value = "3" Then
                Exit Do
            End If
        Loop
        Command111(a_Device, a_Port, 4)
        Return l_Bytes.ToArray()
    End Function

    <Fact>
    Public Sub Port127_ServesTheEmptySpectrumAs1024BigEndianCounts_EchoAtTheDistance()
        Dim l_Device As DeviceStandIn = NewHost().Device
        l_Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "4"
        Behaviour(l_Device).RecordEmptySpectrum(0, 20)
        Dim l_Data As Byte() = ReadPort(l_Device, 127, 64)
        Assert.Equal(4096, l_Data.Length)
        Dim l_Counts As Long() = SimpleHelpFunctions.FullByteArrayToUsignedIntegerAsLongArray(l_Data, 0, True)
        Assert.Equal(200, Array.IndexOf(l_Counts, l_Counts.Max()))
        Assert.InRange(l_Counts(10), 100L, 149L)
        Assert.False(Behaviour(l_Device).IsPortOpen(127))
    End Sub

    <Fact>
    Public Sub Port132_ServesCompressedPacketsThatUnpackInto1024Lines_PartialRange()
        Dim l_Device As DeviceStandIn = NewHost().Device
        l_Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "3"
        Behaviour(l_Device).RecordEmptySpectrum(2, 4.0)
        Dim l_Data As Byte() = ReadPort(l_Device, 132, 64)
        Assert.Equal(0, l_Data.Length Mod 6)
        Dim l_Lines(1023) As UInt32
        SimpleHelpFunctions.DecompressSpectrumLines(l_Lines, l_Data)
        Assert.Equal(150, Array.IndexOf(l_Lines, l_Lines.Max()))
        Assert.Equal(0UI, l_Lines(10))

        ' An echo beyond the partial distance is not recorded.
        l_Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "8"
        Behaviour(l_Device).RecordEmptySpectrum(2, 4.0)
        Assert.Empty(ReadPort(l_Device, 132, 64))
    End Sub

    <Fact>
    Public Sub Port133_ServesTheRecordThatCEmptySpectrumDataReads()
        Dim l_Device As DeviceStandIn = NewHost().Device
        Behaviour(l_Device).RecordEmptySpectrum(3, 6.0)
        Dim l_Spectrum As New CEmptySpectrumData(ReadPort(l_Device, 133, 32))
        Assert.Equal(3L, l_Spectrum.EmptySpectrumRecordingType)
        Assert.Equal(1024, l_Spectrum.EmptySpectrumNumberOfPoints)
        Assert.Equal(1, l_Spectrum.EmptySpectrumValid)
        Assert.Equal(6.0F, l_Spectrum.EmptySpectrumPartialDistance)
        Assert.Equal(250, Array.IndexOf(l_Spectrum.EmptySpectrumLong, l_Spectrum.EmptySpectrumLong.Max()))
    End Sub

    <Fact>
    Public Sub Ports135And131_ServeAnalysisDataAndTimeSignal()
        Dim l_Device As DeviceStandIn = NewHost().Device
        l_Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "7"
        Dim l_Analysis As New CAnalysisData(ReadPort(l_Device, &H87, 64))
        Assert.Equal(350, l_Analysis.MaximumPeakIndex)
        Assert.Equal(0.02F, l_Analysis.DeviceCalculatedConversionFactor)
        Assert.Equal(350, Array.IndexOf(l_Analysis.SpectrumLong, l_Analysis.SpectrumLong.Max()))
        l_Analysis.setTimeSignalAsBytes(ReadPort(l_Device, &H83, 64))
        Assert.Equal(1024, l_Analysis.getTimeSignalAsUInt16().Length)
    End Sub

    <Fact>
    Public Sub WriteOnPort134_ThenReadyToClose_IsServedAgainOn133()
        Dim l_Device As DeviceStandIn = NewHost().Device
        Dim l_Record As Byte() = Behaviour(l_Device).PortData(133)
        l_Record(3) = 1
        l_Record = l_Record.Concat(New Byte() {0, 1, 0, 0, 1, 44}).ToArray()
        Dim l_Items As String() = CMD112_WRITE.Concat(Enumerable.Range(0, 33).Select(Function(i) "BT_CMD112_Write32_Byte" & i)).ToArray()
        Command111(l_Device, 134, 1, 32)
        For l_Offset As Integer = 0 To l_Record.Length - 1 Step 32
            Dim l_Count As Integer = Math.Min(32, l_Record.Length - l_Offset)
            Dim l_Values As String() = {"134", "0", (l_Count + 7).ToString(), l_Offset.ToString(), "0"}
            l_Values = l_Values.Concat(Enumerable.Range(0, 32).Select(Function(i) If(i < l_Count, l_Record(l_Offset + i), CByte(0)).ToString())).ToArray()
            Assert.Empty(Command(l_Device, l_Items, l_Values, CMD112_WRITE).Values.Where(Function(a_Answer) a_Answer.ResponseCode.Length > 0))
        Next
        Command(l_Device, l_Items, {"134", "3", "0", "0", "0"}, CMD112_WRITE)
        Command111(l_Device, 134, 4)
        Assert.Equal(l_Record, ReadPort(l_Device, 133, 32))
        Assert.Equal(65536UI, Behaviour(l_Device).EmptySpectrum()(300))
    End Sub

    <Fact>
    Public Sub ResponseCodes_PortInUse_PortNotOpen_UnknownPort_AccessRestricted()
        Dim l_Device As DeviceStandIn = NewHost().Device
        Assert.Empty(Command111(l_Device, 127, 1).Values.Where(Function(a_Answer) a_Answer.ResponseCode.Length > 0))
        Assert.All(Command111(l_Device, 127, 1).Values, Sub(a_Answer) Assert.Equal(CByte(10), a_Answer.ResponseCode(0)))
        Command111(l_Device, 127, 4)
        Assert.All(Command(l_Device, CMD112, {"127", "0", "0", "0", "0"}, CMD112).Values, Sub(a_Answer) Assert.Equal(CByte(9), a_Answer.ResponseCode(0)))
        Assert.All(Command111(l_Device, 200, 1).Values, Sub(a_Answer) Assert.Equal(CByte(2), a_Answer.ResponseCode(0)))
        Behaviour(l_Device).AccessRestricted = True
        Assert.All(Command111(l_Device, 132, 1).Values, Sub(a_Answer) Assert.Equal(CByte(16), a_Answer.ResponseCode(0)))
        ' Closing a port that isn't open is answered normally (CBlockTransfer closes every port).
        Assert.Empty(Command111(l_Device, 133, 4).Values.Where(Function(a_Answer) a_Answer.ResponseCode.Length > 0))
    End Sub

End Class
