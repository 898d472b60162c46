' The error branches of the project's CBlockTransfer against the device stand-in's block transfer.
' Its plain reads and CBlockTransferWrite's write run in the jobs' tests (EmptySpectrumTests,
' ImportExportTests), the open port's error answer in BlockTransferErrorResponse_EndsThePreview.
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

    <Fact>
    Public Sub ReadSequence_CancelledDuringTheRetryWait_OpensNoMore()
        Dim l_Host As Host = NewOnlineHost()
        Behaviour(l_Host).AccessRestricted = True
        Dim l_Transfer As New CBlockTransfer(l_Host.Device)
        ' The cancel comes while the transfer waits 2 s to open again after "access restricted".
        Dim l_Timer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler l_Timer.Tick, Sub()
                                     l_Timer.Stop()
                                     Behaviour(l_Host).AccessRestricted = False
                                     l_Transfer.CancelCommunication(True)
                                 End Sub
        l_Timer.Start()
        Assert.True(l_Transfer.ReadSequence(127, Globals.ALL_POSSIBLE_PORTS))
        Dim l_Opens As Func(Of Integer) = Function() l_Host.Device.WriteLog.Where(Function(a_Line) a_Line = "BT_CMD111_FunctionCodeReq=1").Count()
        Assert.False(WaitFor(Function() l_Opens() > 1, 3500))
        Assert.True(l_Transfer.ReadSequence(127, Globals.ALL_POSSIBLE_PORTS))
        l_Transfer.CancelCommunication(True)
    End Sub

    <Fact>
    Public Sub WriteSequence_PortClosedMidway_RaisesTheBlockError()
        Dim l_Host As Host = NewOnlineHost()
        Dim l_Transfer As New CBlockTransferWrite(l_Host.Device)
        Dim l_Error As String = Nothing
        AddHandler l_Transfer.CommErrorOccured, Sub(a_Key) l_Error = a_Key
        AddHandler l_Transfer.TransmissionStep, Sub(a_Step) Behaviour(l_Host).CloseAllPorts()
        Assert.True(l_Transfer.WriteSequence(134, New Byte(99) {}, Globals.ALL_POSSIBLE_PORTS))
        Assert.True(WaitFor(Function() l_Error IsNot Nothing, 10000))
        Assert.Equal("BT_ErrorReadingBlockData", l_Error)
    End Sub

End Class
