' Writes a byte stream to a device port as a chain of asynchronous command 111 and 112 requests,
' driven by a state field that the ReadAsyncEvent handler advances. WriteSequence opens the
' connection and the port. Each completed reply then starts the next step: 32-byte blocks until
' the stream is used up, a ready-to-close request, a close request for every listed port, and
' finally closing the connection. Each step clears the transaction manager, registers the reply
' items it awaits and reuses the same request arrays. Refused opens trigger a close sweep over all
' ports before reopening; other errors abort and raise CommErrorOccured.
#Region "Imports statements"

Imports System.Collections.Generic
Imports MIDETRA.DTM.PrivateFunctions

#End Region

Public Class CBlockTransferWrite

    ''' <summary>
    ''' Starts idle; the given communication object carries every request, and its events drive all
    ''' later state changes.
    ''' </summary>
    Public Sub New(ByVal a_Communication As ICommunication)
        m_CurrentState = eCurrentState.Sleep
        m_ICommunication = a_Communication
    End Sub

#Region "Definition of all used Constants"
#Region "Constants used for communication status"

    ''' <summary>
    ''' States of the write sequence; the reply handler uses the current one to pick the request
    ''' that follows a completed reply, and the error handler uses it to pick the recovery.
    ''' </summary>
    Private Enum eCurrentState
        Sleep
        OpenPort
        ResetPort
        WriteBlocks
        DisconnectRequest
        ClosePort
    End Enum

    ''' <summary>
    ''' Added to BLOCK_LENGTH only in the initial command 111 segment length value (32 + 7 = 39),
    ''' which OpenPort then replaces with 32.
    ''' </summary>
    Private Const ADDITIONAL_CMD_112_SIZE As Integer = 7
    'Because the 32 byte are not written with A100H but in blocks of 7+ADDITIONAL_CMD_112_SIZE bytes,
    'The hart circuid is addedn needed for handling the response message with the dict.entry BT_ErrorReadingBlockData
    Private Const ADDITIONAL_CMD_112_SIZE_TO_TELL_THE_DEVICE As Integer = 7

    Private Const BLOCK_LENGTH As Integer = 32

    ''' <summary>
    ''' Function code strings sent as the second request value: 0 transfers data and 3 announces the
    ''' close in command 112, while 1 opens and 4 closes a port in command 111.
    ''' </summary>
    Private Const TRANSFER_DATA As String = "0"
    Private Const OPEN_PORT As String = "1"
    Private Const RESET_PORT As String = "2"
    Private Const READY_TO_CLOSE As String = "3"
    Private Const CLOSE_PORT As String = "4"

    Private Const STARTING_MASTER_BYTE_COUNTER As String = "0"
    Private Const DATA_DEFINITION As String = "0"

    Private Const RESP_CODE_SIZE As Integer = 1
    Private Const DEVICE_STATUS_BYTE_SIZE As Integer = 1
    Private Const BLOCK_TRANSFER_HEADER_SIZE As Integer = 7

#Region "Const dictionary entries"
    ''' <summary>
    ''' Keys passed with CommErrorOccured: open failures report the open-port key, reset and close
    ''' failures the close-port key, and errors during transfer or the ready-to-close step the block
    ''' data key.
    ''' </summary>
    Private Const DICT_ENTRY_ERROR_OPEN_PORT As String = "BT_ErrorOpenPort"
    Private Const DICT_ENTRY_ERROR_CLOSE_PORT As String = "BT_ErrorClosePort"
    Private Const DICT_ENTRY_ERROR_SET_DATA_DEFINITION As String = "BT_ErrorSetDataDefinition"
    Private Const DICT_ENTRY_ERROR_READING_BLOCK_DATA As String = "BT_ErrorReadingBlockData"
#End Region

#End Region
#End Region

#Region "Properties and Fields"

    ''' <summary>
    ''' Declared WithEvents so that its ReadAsyncEvent and ErrorAsyncEvent go to the two handlers at
    ''' the end of the class.
    ''' </summary>
    Private WithEvents m_ICommunication As MIDETRA.DTM.PrivateFunctions.ICommunication
    Private m_CurrentState As eCurrentState
    ''' <summary>
    ''' Tracks which reply items the current step still awaits; every step clears it before
    ''' registering its own items, so replies left over from an earlier step do not count toward the
    ''' new one.
    ''' </summary>
    Private m_TransactionManager As CTransactionManager = New CTransactionManager()
    Private m_WriteByteStream As Byte()
    ''' <summary>
    ''' Offset of the next block in m_WriteByteStream; it grows by 32 per block even when fewer
    ''' bytes remain, so it can pass the stream length.
    ''' </summary>
    Private m_WriteByteStreamIndex As Integer = 0
    Private m_PortToUse As Integer
    ''' <summary>
    ''' Ports swept when resetting after a refused open and when closing at the end; all of them are
    ''' closed, not only m_PortToUse.
    ''' </summary>
    Private m_AllPossiblePorts As Integer()

    ''' <summary>
    ''' Positions in m_AllPossiblePorts of the port being closed or reset; each sweep starts at 0
    ''' and stops after the last index.
    ''' </summary>
    Private m_IndexOfCurrentlyClosingPort As Integer
    Private m_IndexOfCurrentlyResettingPort As Integer

    ''' <summary>
    ''' Set once this object has opened the connection, so repeated sequences reuse it and it is
    ''' closed only once.
    ''' </summary>
    Private m_IsConnection As Boolean = False

#Region "Variables for Command 111"

    ''' <summary>
    ''' Same slot as CMD_111_PORT_NUMBER and CMD_112_PORT_NUMBER: the port is the first value of
    ''' both commands.
    ''' </summary>
    Private Const PORT_NUMBER_INDEX As Integer = 0


    ''' <summary>
    ''' Slot positions inside the command 111 value array.
    ''' </summary>
    Private Const CMD_111_PORT_NUMBER As Integer = 0
    Private Const CMD_111_FUNCTION_CODE As Integer = 1
    Private Const CMD_111_MAXIMUM_SEGMENT_LENGTH As Integer = 2
    Private Const CMD_111_STARTING_MASTER_BYTE_COUNTER As Integer = 3
    Private Const CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER As Integer = 4
#Region "Constants used to describe CommItems for BlockTransfer Write"
    Private Const COMM_ITEM_CMD_111_PORT_NUMBER As String = "BT_CMD111_PortNumber"
    Private Const COMM_ITEM_CMD_111_FUNCTION_CODE As String = "BT_CMD111_FunctionCode"
    Private Const COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH As String = "BT_CMD111_MaximumSegmentLength"
    Private Const COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER As String = "BT_CMD111_StartingMasterByteCounter"
    Private Const COMM_ITEM_CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER As String = "BT_CMD111_StartingFieldDeviceByteCounter"


    Private Const REQ_COMM_ITEM_CMD_111_PORT_NUMBER As String = "BT_CMD111_PortNumberReq"
    Private Const REQ_COMM_ITEM_CMD_111_FUNCTION_CODE As String = "BT_CMD111_FunctionCodeReq"
    Private Const REQ_COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH As String = "BT_CMD111_MaximumSegmentLengthReq"
    Private Const REQ_COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER As String = "BT_CMD111_StartingMasterByteCounterReq"


#End Region
    ''' <summary>
    ''' Command 111 request item names, their values by position, and the reply items awaited;
    ''' WriteSequence rebuilds all three for each sequence.
    ''' </summary>
    Private CMD_111_REQUEST_COMM_ITEMS As String()
    Private CMD_111_REQUEST_COMM_ITEMS_VALUES As String()
    Private CMD_111_REQUESTED_COMM_ITEMS As String()

    ''' <summary>
    ''' Response codes that make a failed open try a close sweep of all listed ports instead of
    ''' aborting.
    ''' </summary>
    Private CMD_111_RESP_CODE_PORT_IN_USE As Integer = 10
    Private CMD_111_RESP_CODE_ALL_PORTS_IN_USE As Integer = 11
    Private CMD_111_ACCESS_RESTRICTED As Integer = 16

#End Region

#Region "Variables used for Command 112"
    ''' <summary>
    ''' Slot positions inside the command 112 value array; block bytes start at slot 5, after the
    ''' five header values.
    ''' </summary>
    Private Const CMD_112_PORT_NUMBER As Integer = 0
    Private Const CMD_112_FUNCTION_CODE As Integer = 1
    Private Const CMD_112_NO_OF_BYTES_TRANSFERED As Integer = 2
    Private Const CMD_112_MASTER_BYTE_COUNTER As Integer = 3
    Private Const CMD_112_FIELD_DEVICE_BYTE_COUNTER As Integer = 4
    Private Const CMD_112_BLOCK_DATA_START_INDEX As Integer = 5
#Region "Constants used to CommItems for BlockTransfer Write"
    Private Const COMM_ITEM_CMD_112_PORT_NUMBER As String = "BT_CMD112_Write32_PortNumber"
    Private Const COMM_ITEM_CMD_112_FUNCTION_CODE As String = "BT_CMD112_Write32_FunctionCode"
    Private Const COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED As String = "BT_CMD112_Write32_NoOfBytesTransfered"
    Private Const COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER As String = "BT_CMD112_Write32_MasterByteCounter"
    Private Const COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER As String = "BT_CMD112_Write32_FieldDeviceByteCounter"
    ''' <summary>
    ''' Base name of each block byte item; the reply handler appends the numbers 0 to 31 to it.
    ''' </summary>
    Private Const COMM_ITEM_CMD_112_BYTE_X As String = "BT_CMD112_Write32_Byte"
#End Region
    Private CMD_112_REQUEST_COMM_ITEMS As String()
    Private CMD_112_REQUEST_COMM_ITEMS_VALUES As String()
    Private CMD_112_REQUESTED_COMM_ITEMS As String()
#End Region

#End Region

#Region "Public method WriteSequence"

    ''' <summary>
    ''' Returns False and does nothing unless the object is in Sleep and has a communication object.
    ''' Otherwise it starts the sequence and returns True at once; the outcome is reported later
    ''' through the events.
    ''' </summary>
    Public Function WriteSequence(ByVal a_PortNumberOfSequence As Integer, ByVal a_ByteStream As Byte(), ByVal a_All_Possible_Ports As Integer()) As Boolean
        If (m_CurrentState = eCurrentState.Sleep) Then
            m_AllPossiblePorts = a_All_Possible_Ports
            m_PortToUse = a_PortNumberOfSequence
            If Not m_ICommunication Is Nothing Then
                m_WriteByteStream = a_ByteStream
                m_WriteByteStreamIndex = 0
                CMD_111_REQUEST_COMM_ITEMS = New String() {REQ_COMM_ITEM_CMD_111_PORT_NUMBER, REQ_COMM_ITEM_CMD_111_FUNCTION_CODE, REQ_COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH, _
                                                     REQ_COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER}
                ' Integer values here become strings; OpenPort overwrites the port, function code
                ' and segment length before the first send.
                CMD_111_REQUEST_COMM_ITEMS_VALUES = New String() {0, OPEN_PORT, BLOCK_LENGTH + ADDITIONAL_CMD_112_SIZE, STARTING_MASTER_BYTE_COUNTER}
                CMD_111_REQUESTED_COMM_ITEMS = New String() {COMM_ITEM_CMD_111_PORT_NUMBER, COMM_ITEM_CMD_111_FUNCTION_CODE, COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH, COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER, _
                                                             COMM_ITEM_CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER}

                CMD_112_REQUEST_COMM_ITEMS = New String() {COMM_ITEM_CMD_112_PORT_NUMBER, COMM_ITEM_CMD_112_FUNCTION_CODE, COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED, _
                                                           COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER, COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER}
                ' The last value starts empty; WriteData and DisconnectRequest set it to 0 before
                ' each send.
                CMD_112_REQUEST_COMM_ITEMS_VALUES = New String() {0, TRANSFER_DATA, "0", "0", ""}
                CMD_112_REQUESTED_COMM_ITEMS = New String() {COMM_ITEM_CMD_112_PORT_NUMBER, COMM_ITEM_CMD_112_FUNCTION_CODE, COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED, _
                                                             COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER, COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER}

                CMD_111_REQUEST_COMM_ITEMS_VALUES(PORT_NUMBER_INDEX) = a_PortNumberOfSequence.ToString
                CMD_112_REQUEST_COMM_ITEMS_VALUES(PORT_NUMBER_INDEX) = a_PortNumberOfSequence.ToString

                ' Opens the connection only if this object has not already opened one; it then
                ' stays open between sequences until CloseConnection or an abort.
                If Not m_IsConnection Then
                    m_ICommunication.openConnection(TValidateType.vtNone)
                    m_IsConnection = True
                End If

                OpenPort()
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

#Region "Public method CancelCommunication"

    Public Sub CancelCommunication(ByVal a_CloseConection As Boolean)
        AbortCommunication(a_CloseConection)
    End Sub
#End Region

#Region "Open Port"
    ''' <summary>
    ''' Sends command 111 with function code 1 for m_PortToUse and a segment length of 32. Once
    ''' every awaited item has arrived, the reply handler moves on to WriteData.
    ''' </summary>
    Private Sub OpenPort()
        m_CurrentState = eCurrentState.OpenPort
        m_TransactionManager.Clear()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_PortToUse.ToString()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = OPEN_PORT
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_MAXIMUM_SEGMENT_LENGTH) = BLOCK_LENGTH.ToString()

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)
    End Sub
#End Region

#Region "Reset Port"
    ''' <summary>
    ''' Sends a command 111 close request for the port at m_IndexOfCurrentlyResettingPort; the
    ''' callers set that index, starting the sweep at 0.
    ''' </summary>
    Private Sub ResetPort()
        m_CurrentState = eCurrentState.ResetPort
        m_TransactionManager.Clear()

        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = CLOSE_PORT
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_AllPossiblePorts(m_IndexOfCurrentlyResettingPort).ToString()

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)
    End Sub

    ''' <summary>
    ''' Resets the next listed port, or opens the port again after the last one.
    ''' </summary>
    Private Sub ResetNextPortOrOpenPort()
        If m_IndexOfCurrentlyResettingPort < m_AllPossiblePorts.Length - 1 Then
            m_IndexOfCurrentlyResettingPort += 1
            ResetPort()
        Else
            OpenPort()
        End If
    End Sub
#End Region

#Region "Close Port"
    ''' <summary>
    ''' Sends the same request as ResetPort, but in the ClosePort state and indexed by
    ''' m_IndexOfCurrentlyClosingPort, so the reply handler continues the end-of-sequence sweep
    ''' instead of reopening.
    ''' </summary>
    Private Sub ClosePort()
        m_CurrentState = eCurrentState.ClosePort
        m_TransactionManager.Clear()

        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = CLOSE_PORT
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_AllPossiblePorts(m_IndexOfCurrentlyClosingPort).ToString()

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)
    End Sub
#End Region

#Region "Close connection"

    ''' <summary>
    ''' Returns to Sleep so that WriteSequence can be called again, then raises ConnectionClosed;
    ''' the reply handler raises SequenceSendSuccessful afterwards.
    ''' </summary>
    Private Sub CloseConnection()
        m_CurrentState = eCurrentState.Sleep
        m_TransactionManager.Clear()
        If m_IsConnection Then
            m_ICommunication.closeConnection()
            m_IsConnection = False
        End If
        RaiseEvent ConnectionClosed()
    End Sub

#End Region

#Region "Disconnect request"

    ''' <summary>
    ''' Sends command 112 with function code 3 and all counters and byte values set to zero, telling
    ''' the device that no more data follows; its reply starts the close sweep.
    ''' </summary>
    Private Sub DisconnectRequest()
        m_CurrentState = eCurrentState.DisconnectRequest
        m_TransactionManager.Clear()

        ' Byte slots exist only after the reply handler has appended them; while the array holds
        ' only the five header values, this loop does nothing.
        For i As Integer = CMD_112_BLOCK_DATA_START_INDEX To CMD_112_REQUEST_COMM_ITEMS_VALUES.Length - 1
            CMD_112_REQUEST_COMM_ITEMS_VALUES(i) = "0"
        Next

        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FUNCTION_CODE) = READY_TO_CLOSE
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_NO_OF_BYTES_TRANSFERED) = 0
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_MASTER_BYTE_COUNTER) = 0
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FIELD_DEVICE_BYTE_COUNTER) = 0

        m_TransactionManager.AddTransactions(CMD_112_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_112_REQUEST_COMM_ITEMS, CMD_112_REQUEST_COMM_ITEMS_VALUES, CMD_112_REQUESTED_COMM_ITEMS)
    End Sub
#End Region

#Region "Write data"
    ''' <summary>
    ''' Sends the next block or, once the offset reaches the stream length, moves to
    ''' DisconnectRequest. Take a 70-byte stream: blocks start at 0, 32 and 64 with byte counts 39,
    ''' 39 and 13 (6 + 7). The last block carries bytes 64 to 69 plus 26 zero fillers, the offset
    ''' becomes 96, and the next call disconnects. An empty stream disconnects at once.
    ''' </summary>
    Private Sub WriteData()
        If m_WriteByteStreamIndex >= m_WriteByteStream.Length Then
            DisconnectRequest()
            Return
        End If
        m_CurrentState = eCurrentState.WriteBlocks

        m_TransactionManager.Clear()

        If (m_WriteByteStream.Length - m_WriteByteStreamIndex) >= BLOCK_LENGTH Then
            CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_NO_OF_BYTES_TRANSFERED) = (BLOCK_LENGTH + ADDITIONAL_CMD_112_SIZE_TO_TELL_THE_DEVICE).ToString
        Else
            CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_NO_OF_BYTES_TRANSFERED) = _
            (m_WriteByteStream.Length - m_WriteByteStreamIndex + ADDITIONAL_CMD_112_SIZE_TO_TELL_THE_DEVICE).ToString
        End If
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_PORT_NUMBER) = m_PortToUse.ToString()
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FUNCTION_CODE) = TRANSFER_DATA
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_MASTER_BYTE_COUNTER) = m_WriteByteStreamIndex.ToString
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FIELD_DEVICE_BYTE_COUNTER) = 0


        ' The bound is 5 + 26 = 31, so 32 values are filled from slot 5 on.
        For i As Integer = 0 To CMD_112_BLOCK_DATA_START_INDEX + 26
            If m_WriteByteStreamIndex + i < m_WriteByteStream.Length Then
                CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_BLOCK_DATA_START_INDEX + i) = m_WriteByteStream(m_WriteByteStreamIndex + i).ToString
            Else
                CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_BLOCK_DATA_START_INDEX + i) = "0"
            End If
        Next

        ' Advanced before sending, so TransmissionStep reports the offset after this block.
        m_WriteByteStreamIndex += BLOCK_LENGTH

        m_TransactionManager.AddTransactions(CMD_112_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_112_REQUEST_COMM_ITEMS, CMD_112_REQUEST_COMM_ITEMS_VALUES, CMD_112_REQUESTED_COMM_ITEMS)
    End Sub
#End Region

#Region "Abort Communication"
    ''' <summary>
    ''' With a_CloseConection, pending requests are dropped and the connection is closed without
    ''' raising any event. Otherwise the ports are closed through the normal close sequence,
    ''' starting at index 0, which ends in SequenceSendSuccessful.
    ''' </summary>
    Private Sub AbortCommunication(ByVal a_CloseConection As Boolean)
        ' Sleep is set first; in the closing branch, ClosePort replaces it right away with the
        ' ClosePort state.
        m_CurrentState = eCurrentState.Sleep
        If a_CloseConection Then
            m_ICommunication.abortAllAsync()

            If m_IsConnection Then
                m_ICommunication.closeConnection()
                m_IsConnection = False
            End If
            m_CurrentState = eCurrentState.Sleep
        Else
            m_TransactionManager.Clear()
            m_IndexOfCurrentlyClosingPort = 0
            ClosePort()
        End If
    End Sub
#End Region

#Region "Delegates to itni2c interface"

    ''' <summary>
    ''' Raised in this order: TransmissionStep after each block reply; ConnectionClosed and then
    ''' SequenceSendSuccessful at the normal end; CommErrorOccured after an abort, carrying a
    ''' dictionary key.
    ''' </summary>
    Public Event SequenceSendSuccessful()
    Public Event TransmissionStep(ByVal TransmissionByte As Integer)
    Public Event ConnectionClosed()
    Public Event CommErrorOccured(ByVal a_MessageKey As String)

    ''' <summary>
    ''' Marks the reply item as received, then acts on the current state only when every item of the
    ''' current step has arrived. Replies for items the step does not track change no transaction
    ''' but still reach the state check.
    ''' </summary>
    Private Sub m_ICommunication_ReadAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.IReadItemEventArgs) Handles m_ICommunication.ReadAsyncEvent

        If m_TransactionManager.ContainsRead(a_args.Item) Then
            m_TransactionManager.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        If m_TransactionManager.ContainsWrite(a_args.Item) Then
            m_TransactionManager.UpdateWriteTransaction(a_args.Item)
        End If

        Select Case (m_CurrentState)
            Case eCurrentState.OpenPort
                If m_TransactionManager.AreReadItemsAllUpdated Then
                    ' The byte items are added only after the port is open. WriteSequence
                    ' rebuilds the item arrays with just the five header items each time, so
                    ' this appends 32 names (Byte0 to Byte31), giving 37 request items and 37
                    ' value slots.
                    If CMD_112_REQUESTED_COMM_ITEMS.Length = CMD_112_BLOCK_DATA_START_INDEX Then
                        For i As Integer = 0 To BLOCK_LENGTH - 1
                            ReDim Preserve CMD_112_REQUEST_COMM_ITEMS(CMD_112_REQUEST_COMM_ITEMS.Length)
                            ReDim Preserve CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_REQUEST_COMM_ITEMS_VALUES.Length)
                            CMD_112_REQUEST_COMM_ITEMS(CMD_112_REQUEST_COMM_ITEMS.Length - 1) = COMM_ITEM_CMD_112_BYTE_X + i.ToString
                        Next
                    End If
                    WriteData()
                End If
            Case eCurrentState.ResetPort
                If m_TransactionManager.AreReadItemsAllUpdated Then
                    ResetNextPortOrOpenPort()
                End If
            Case eCurrentState.WriteBlocks
                If m_TransactionManager.AreReadItemsAllUpdated Then
                    ' The value is the offset after the block just sent, for example 32, 64 and 96
                    ' for a 70-byte stream.
                    RaiseEvent TransmissionStep(m_WriteByteStreamIndex)
                    WriteData()
                End If
            Case eCurrentState.DisconnectRequest
                If m_TransactionManager.AreReadItemsAllUpdated Then
                    ' Every listed port is closed, starting at index 0.
                    m_IndexOfCurrentlyClosingPort = 0
                    ClosePort()
                End If
            Case eCurrentState.ClosePort
                If m_TransactionManager.AreReadItemsAllUpdated Then
                    If m_IndexOfCurrentlyClosingPort < m_AllPossiblePorts.Length - 1 Then
                        m_IndexOfCurrentlyClosingPort += 1
                        ClosePort()
                    Else
                        ' Runs after the last port; CloseConnection has already cleared the
                        ' manager and raised ConnectionClosed.
                        CloseConnection()
                        m_TransactionManager.Clear()
                        RaiseEvent SequenceSendSuccessful()
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Errors for items the current step does not track are ignored, as are all errors in Sleep.
    ''' </summary>
    Private Sub m_ICommunication_ErrorAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles m_ICommunication.ErrorAsyncEvent
        If m_TransactionManager.ContainsRead(a_args.Item) Or m_TransactionManager.ContainsWrite(a_args.Item) Then
            Select Case (m_CurrentState)
                Case eCurrentState.OpenPort
                    If a_args.ResponseCode.Length > 0 Then
                        ' Codes 10, 11 and 16 mean the open was refused. Pending requests are then
                        ' dropped and every listed port is closed from index 0 before OpenPort
                        ' runs again. Any other code, or an error with no code, aborts.
                        If a_args.ResponseCode(0) = CMD_111_RESP_CODE_PORT_IN_USE Or a_args.ResponseCode(0) = CMD_111_RESP_CODE_ALL_PORTS_IN_USE Or a_args.ResponseCode(0) = CMD_111_ACCESS_RESTRICTED Then
                            m_ICommunication.abortAllAsync()
                            m_IndexOfCurrentlyResettingPort = 0
                            ResetPort()
                        Else
                            AbortCommunication(True)
                            RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_OPEN_PORT)
                        End If
                    Else
                        AbortCommunication(True)
                        RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_OPEN_PORT)
                    End If

                Case eCurrentState.ResetPort
                    If a_args.ResponseCode.Length > 0 Then
                        ' A close refused with one of the same codes still counts as done for that
                        ' item, so the sweep can continue.
                        If a_args.ResponseCode(0) = CMD_111_RESP_CODE_PORT_IN_USE Or a_args.ResponseCode(0) = CMD_111_RESP_CODE_ALL_PORTS_IN_USE Or a_args.ResponseCode(0) = CMD_111_ACCESS_RESTRICTED Then
                            'If this occurs the Port is certainly already reset
                            m_TransactionManager.UpdateReadTransaction(a_args.Item, Nothing)
                            If m_TransactionManager.AreReadItemsAllUpdated Then
                                ResetNextPortOrOpenPort()
                            End If
                        Else
                            AbortCommunication(True)
                            RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_CLOSE_PORT)
                        End If
                    Else
                        AbortCommunication(True)
                        RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_CLOSE_PORT)
                    End If
                ' Any close failure during the end sweep aborts the sequence, even though the data
                ' has already been transferred.
                Case eCurrentState.ClosePort
                    AbortCommunication(True)
                    RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_CLOSE_PORT)

                ' Errors while sending blocks or the ready-to-close request abort with the block
                ' data error key.
                Case eCurrentState.DisconnectRequest, eCurrentState.WriteBlocks
                    AbortCommunication(True)
                    RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_READING_BLOCK_DATA)
                Case Else
            End Select
        End If


    End Sub
#End Region

End Class
