Imports IKS.DTM.PrivateFunctions
Imports System.Threading
Imports System.Windows.Forms


''' <summary>
''' Reads data blocks using block transfer.
''' </summary>
''' <remarks>
''' The basic socket by the means of a private instance of DTMCommunication
''' has to be provided. Furthermore you have to 
''' a) set the SegmentLength. This is the length of each content varible, that should be feed with 
'''    one block transfer. It depends on the Hart protocol version and is negotiated between communicator
'''    and field device in advance. It has to be calculated before trying to read Block Information. If unknown,
'''    then the Enumeration eCommunicatorConfigSettings gives you a hint, which care should be taken. If you 
'''    use your routine in this class, then you do not have to care about it and this variable remains uninitalized.
''' </remarks>
Public Class CBlockTransfer

#Region "Members"

#Region "Private members"

    ''' <summary>
    ''' Every step of the sequence is driven by the read, write and error events of this object;
    ''' each request only starts the next step.
    ''' </summary>
    Private WithEvents m_ICommunication As ICommunication

    ''' <summary>
    ''' ReadSequence only starts from Sleep, and only CloseConnection and
    ''' AbortCommunication(True) return the state to Sleep.
    ''' </summary>
    Private m_CurrentState As eCurrentState = eCurrentState.Sleep
    Private m_TransactionManager As New CTransactionManager

    ''' <summary>
    ''' Starts empty so that the first field device byte counter sent with command 112 is 0.
    ''' </summary>
    Private m_ReadByteStream() As Byte = {}
    Private m_SegmentLength As Integer

    ''' <summary>
    ''' m_PortToUse is the port that is opened and read; m_AllPossiblePorts is the list that
    ''' reset and close walk through from index 0.
    ''' </summary>
    Private m_PortToUse As Integer
    Private m_AllPossiblePorts() As Integer
    Private m_IndexOfCurrentlyClosingPort As Integer
    Private m_IndexOfCurrentlyResettingPort As Integer

    Private m_IsConnection As Boolean = False
    ''' <summary>
    ''' Counts the reopen attempts after an access-restricted response and is set back to 0 by
    ''' every read response.
    ''' </summary>
    Private m_Retries As Integer = 0

#Region "Const"

    ''' <summary>
    ''' These function codes are written as strings into the request value arrays.
    ''' </summary>
    Private Const TRANSFER_DATA As String = "0"
    Private Const OPEN_PORT As String = "1"
    Private Const RESET_PORT As String = "2"
    Private Const READY_TO_CLOSE As String = "3"
    Private Const CLOSE_PORT As String = "4"

    Private Const STARTING_MASTER_BYTE_COUNTER As String = "0"
    Private Const DATA_DEFINITION As String = "0"

    ''' <summary>
    ''' These three sizes give the number of byte items asked for per block, for example
    ''' SegmentLength 64 gives 64 - 1 - 1 - 7 = 55 items, BYTE0 to BYTE54.
    ''' </summary>
    Private Const RESP_CODE_SIZE As Integer = 1
    Private Const DEVICE_STATUS_BYTE_SIZE As Integer = 1
    Private Const BLOCK_TRANSFER_HEADER_SIZE As Integer = 7

    ''' <summary>
    ''' The retry check uses "&lt;=", so with 1 the port is reopened twice before the error is
    ''' reported, provided no read response resets the counter in between.
    ''' </summary>
    Private Const MAX_RETRIES = 1

#End Region

#Region "Dictionary-entry error messages"

    Private Const DICT_ENTRY_ERROR_OPEN_PORT As String = "BT_ErrorOpenPort"
    Private Const DICT_ENTRY_ERROR_CLOSE_PORT As String = "BT_ErrorClosePort"
    Private Const DICT_ENTRY_ERROR_SET_DATA_DEFINITION As String = "BT_ErrorSetDataDefinition"
    Private Const DICT_ENTRY_ERROR_READING_BLOCK_DATA As String = "BT_ErrorReadingBlockData"

#End Region

#Region "Command 111 (Establish Block Transfer mode)"
    'block must be configured throw the following parameters

    Private Const CMD_111_PORT_NUMBER As Integer = 0
    ''' <summary>
    ''' These are indices into the request value array and must keep the order of the
    ''' REQ_COMM_ITEM names set up in ReadSequence.
    ''' </summary>
    Private Const CMD_111_FUNCTION_CODE As Integer = 1
    Private Const CMD_111_MAXIMUM_SEGMENT_LENGTH As Integer = 2
    Private Const CMD_111_STARTING_MASTER_BYTE_COUNTER As Integer = 3
    Private Const CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER As Integer = 4


    ''' <summary>
    ''' These are the response items that are awaited; the request items use the same names with
    ''' the suffix "Req".
    ''' </summary>
    Private Const COMM_ITEM_CMD_111_PORT_NUMBER As String = "BT_CMD111_PortNumber"
    Private Const COMM_ITEM_CMD_111_FUNCTION_CODE As String = "BT_CMD111_FunctionCode"
    Private Const COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH As String = "BT_CMD111_MaximumSegmentLength"
    Private Const COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER As String = "BT_CMD111_StartingMasterByteCounter"
    Private Const COMM_ITEM_CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER As String = "BT_CMD111_StartingFieldDeviceByteCounter"


    Private Const REQ_COMM_ITEM_CMD_111_PORT_NUMBER As String = "BT_CMD111_PortNumberReq"
    Private Const REQ_COMM_ITEM_CMD_111_FUNCTION_CODE As String = "BT_CMD111_FunctionCodeReq"
    Private Const REQ_COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH As String = "BT_CMD111_MaximumSegmentLengthReq"
    Private Const REQ_COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER As String = "BT_CMD111_StartingMasterByteCounterReq"

    ''' <summary>
    ''' Rebuilt on every ReadSequence, which also drops byte items appended to the command 112
    ''' list during an earlier sequence.
    ''' </summary>
    Private CMD_111_REQUEST_COMM_ITEMS() As String
    Private CMD_111_REQUEST_COMM_ITEMS_VALUES() As String
    Private CMD_111_REQUESTED_COMM_ITEMS() As String

    ''' <summary>
    ''' These are compared with the first entry of the response code of an error event.
    ''' </summary>
    Private CMD_111_RESP_CODE_PORT_IN_USE As Integer = 10
    Private CMD_111_RESP_CODE_ALL_PORTS_IN_USE As Integer = 11
    Private CMD_111_ACCESS_RESTRICTED As Integer = 16


#End Region

#Region "Command 112 (Setup Block Transfer)"

    ' block transfer content must be defined by the following parameters

    Private Const CMD_112_PORT_NUMBER As Integer = 0
    ''' <summary>
    ''' These are indices into the command 112 value array; position 4 carries the number of
    ''' bytes collected so far.
    ''' </summary>
    Private Const CMD_112_FUNCTION_CODE As Integer = 1
    Private Const CMD_112_NO_OF_BYTES_TRANSFERED As Integer = 2
    Private Const CMD_112_MASTER_BYTE_COUNTER As Integer = 3
    Private Const CMD_112_FIELD_DEVICE_BYTE_COUNTER As Integer = 4

    Private Const COMM_ITEM_CMD_112_PORT_NUMBER As String = "BT_CMD112_PortNumber"
    Private Const COMM_ITEM_CMD_112_FUNCTION_CODE As String = "BT_CMD112_FunctionCode"
    Private Const COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED As String = "BT_CMD112_NoOfBytesTransfered"
    Private Const COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER As String = "BT_CMD112_MasterByteCounter"
    Private Const COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER As String = "BT_CMD112_FieldDeviceByteCounter"
    Private Const COMM_ITEM_CMD_112_BYTE_X As String = "BT_CMD112_BYTE"

    Private CMD_112_REQUEST_COMM_ITEMS() As String
    Private CMD_112_REQUEST_COMM_ITEMS_VALUES() As String
    Private CMD_112_REQUESTED_COMM_ITEMS() As String
#End Region

#End Region 'Private members

#Region "Public elements enum, event"

#Region "Public enums"
    Public Enum eComunicatorConfigSettings As Integer
        'The configured byte-count size,
        'this is crucial for Block Transfer mode
        'Furthermore, the service is oriented to ComRev 4
        Length8Bytes = 1
        Length16Bytes
        Length32Bytes
        Length64Bytes
        Length128Bytes
        Length8BytesWithTimeSignalTransmission = 10
        Length16BytesWithTimeSignalTransmission
        Length32BytesWithTimeSignalTransmission
        Length64BytesWithTimeSignalTransmission
        Length128BytesWithTimeSignalTransmission
    End Enum
#End Region



#Region "Delegates"
    Public Delegate Sub NewSequenceAvailableEventHandler(ByVal a_AnalysisData() As Byte)
    Public Delegate Sub TransmissionStepEventHandler(ByVal a_TransmissionStep As Integer)
    Public Delegate Sub ConnectionClosedEventHandler()
    Public Delegate Sub CommErrorOccuredEventHandler(ByVal a_MessageKey As String)

   
#End Region


#End Region

#End Region 'Members

    ''' <summary>
    ''' Each state apart from Sleep has its own branch in the read event handler, which decides
    ''' the next step once all awaited items have arrived.
    ''' </summary>
    Private Enum eCurrentState
        Sleep = 0 'idle
        OpenPort = 1
        ResetPort = 2
        DefineData = 3
        ReadBlocks = 4
        ClosePort = 5
        ClosePortAfterBug = 6
    End Enum

#Region "Constructor"
    Public Sub New(ByVal a_Communication As ICommunication)
        m_CurrentState = eCurrentState.Sleep
        m_ICommunication = a_Communication
        ' With 64, each block asks for 55 byte items.
        m_SegmentLength = 64 'default value if all other attempts fail
    End Sub
#End Region

#Region "Public Task Menthods"
    ''' <summary>
    ''' Returns True only when the transfer has been started; the bytes arrive later through
    ''' NewSequenceAvailable, and failures are reported through CommErrorOccured.
    ''' </summary>
    Public Function ReadSequence(ByVal a_PortNumberOfSequence As Integer, ByVal a_All_Possible_Ports() As Integer) As Boolean

        'don't mix up PortNumberOfSequence with SegmentLength
        'this triggers the reading of one sequence of data with block transfer,
        'therefor commandos 111 and 112 will be used to set up a binary data transfer
        'to be able to read more than one byte of block data
        'the seq number is the start address
        'if Segmentlength = 32 bytes and seq = 10 you should see bytes 310..341 (32 bytes)

        ReadSequence = False
        ' A second call while a transfer is running is refused, so the shared request arrays
        ' are not overwritten midway.
        If m_CurrentState <> eCurrentState.Sleep Then
            Return False
        End If

        ' a_All_Possible_Ports must hold at least one port, because reset and close index into
        ' it from 0.
        m_AllPossiblePorts = a_All_Possible_Ports
        m_PortToUse = a_PortNumberOfSequence

        If m_ICommunication Is Nothing Then
            Exit Function
        End If

        'the RequestCommitems do differ from the RequestValues in the Enumeration via eCmdXXX_XXX
        CMD_111_REQUEST_COMM_ITEMS = New String() {REQ_COMM_ITEM_CMD_111_PORT_NUMBER, REQ_COMM_ITEM_CMD_111_FUNCTION_CODE, REQ_COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH, REQ_COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER}
        ' Port, function code and segment length set here are overwritten by OpenPort; the
        ' positions must match the CMD_111 index constants.
        CMD_111_REQUEST_COMM_ITEMS_VALUES = New String() {CMD_111_PORT_NUMBER, OPEN_PORT, m_SegmentLength, STARTING_MASTER_BYTE_COUNTER}
        CMD_111_REQUESTED_COMM_ITEMS = New String() {COMM_ITEM_CMD_111_PORT_NUMBER,
                                        COMM_ITEM_CMD_111_FUNCTION_CODE,
                                        COMM_ITEM_CMD_111_MAXIMUM_SEGMENT_LENGTH,
                                        COMM_ITEM_CMD_111_STARTING_MASTER_BYTE_COUNTER,
                                        COMM_ITEM_CMD_111_FIELD_DEVICE_STARTING_BYTE_COUNTER}

        'the RequestCommitems are the same as the RequestValues in the Enumeration via eCmdXXX_XXX
        CMD_112_REQUEST_COMM_ITEMS = New String() {COMM_ITEM_CMD_112_PORT_NUMBER,
                                                    COMM_ITEM_CMD_112_FUNCTION_CODE,
                                                    COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED,
                                                    COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER,
                                                    COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER}
        ' Position 2 holds STARTING_MASTER_BYTE_COUNTER and position 3 holds DATA_DEFINITION,
        ' both "0"; position 4 is filled in before every command 112.
        CMD_112_REQUEST_COMM_ITEMS_VALUES = New String() {CMD_112_PORT_NUMBER, TRANSFER_DATA, STARTING_MASTER_BYTE_COUNTER, DATA_DEFINITION, ""}
        ' The read event handler appends the byte items to this list once the data definition
        ' has been answered.
        CMD_112_REQUESTED_COMM_ITEMS = New String() {COMM_ITEM_CMD_112_PORT_NUMBER, _
                                                    COMM_ITEM_CMD_112_FUNCTION_CODE, _
                                                    COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED, _
                                                    COMM_ITEM_CMD_112_MASTER_BYTE_COUNTER, _
                                                    COMM_ITEM_CMD_112_FIELD_DEVICE_BYTE_COUNTER}
        ' first read is the data presentation
        'error codes come in read


        If Not m_IsConnection Then
            ' The connection is opened only once and stays open until CloseConnection or
            ' AbortCommunication(True).
            m_ICommunication.openConnection(TValidateType.BLOCKTRANSFER)
            m_IsConnection = True
        End If

        ' This must be cleared before OpenPort, because its length is the field device byte
        ' counter of every block.
        m_ReadByteStream = {}
        OpenPort()

        ReadSequence = True


    End Function 'ReadSequence

    ''' <summary>
    ''' cancels communication and closes connection
    ''' </summary>
    ''' <param name="a_CloseConection">when true, abort is done even if communication is in process, reset etc.</param>
    ''' <remarks></remarks>
    Public Sub CancelCommunication(ByVal a_CloseConection As Boolean)
        AbortCommunication(a_CloseConection)
    End Sub 'CancelCommunication

#Region "State commands"
    ''' <summary>
    ''' Open port.
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub OpenPort()
        ' The state is set before the request is sent so that the responses are handled by the
        ' OpenPort branch.
        m_CurrentState = eCurrentState.OpenPort

        ' Clearing first means AreReadItemsAllUpdated only waits for the items of this one
        ' command.
        m_TransactionManager.Clear()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = OPEN_PORT
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_PortToUse.ToString

        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_MAXIMUM_SEGMENT_LENGTH) = m_SegmentLength.ToString

        ' The items are registered before the asynchronous call so that responses arriving at
        ' once are already recognised.
        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)
        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)


    End Sub 'OpenPort

    ''' <summary>
    ''' Reset (close) the port currently selected for resetting.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetPort()
        m_CurrentState = eCurrentState.ResetPort

        m_TransactionManager.Clear()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = CLOSE_PORT
        ' Ports are reset one after another, in the order of m_AllPossiblePorts.
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_AllPossiblePorts(m_IndexOfCurrentlyResettingPort).ToString

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)
        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)

    End Sub 'ResetPort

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

    ''' <summary>
    ''' Close port.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClosePort()
        m_CurrentState = eCurrentState.ClosePort

        m_TransactionManager.Clear()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = CLOSE_PORT
        ' Closing runs over the whole port list, not only over m_PortToUse.
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_AllPossiblePorts(m_IndexOfCurrentlyClosingPort).ToString

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)
        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)

    End Sub 'ClosePort

    ''' <summary>
    ''' Definitions "vorzeitiges Ende" der Asynchronen Kommunikation
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClosePortAfterBug()
        m_CurrentState = eCurrentState.ClosePortAfterBug

        m_TransactionManager.Clear()
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_FUNCTION_CODE) = CLOSE_PORT
        CMD_111_REQUEST_COMM_ITEMS_VALUES(CMD_111_PORT_NUMBER) = m_AllPossiblePorts(m_IndexOfCurrentlyClosingPort).ToString

        m_TransactionManager.AddTransactions(CMD_111_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)
        m_ICommunication.readAsyncGroup(CMD_111_REQUEST_COMM_ITEMS, CMD_111_REQUEST_COMM_ITEMS_VALUES, CMD_111_REQUESTED_COMM_ITEMS)

    End Sub 'ClosePortAfterBug

    ''' <summary>
    ''' Close connection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseConnection(ByVal DoRaiseCloseEvent As Boolean)
        m_TransactionManager.Clear()
        If m_IsConnection Then
            m_ICommunication.closeConnection()
            m_IsConnection = False
        End If
        ' ConnectionClosed is raised before the state returns to Sleep, so a ReadSequence
        ' called from that handler returns False.
        If DoRaiseCloseEvent Then RaiseEvent ConnectionClosed()
        m_CurrentState = eCurrentState.Sleep 'done with only read access 
    End Sub 'CloseConnection

    ''' <summary>
    ''' Calculates the correct data structure sent by cmd 112.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDataDefinition()
        m_CurrentState = eCurrentState.DefineData

        m_TransactionManager.Clear()
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_PORT_NUMBER) = m_PortToUse.ToString
        ' For the data definition this is 0, because m_ReadByteStream was cleared in
        ' ReadSequence.
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FIELD_DEVICE_BYTE_COUNTER) = m_ReadByteStream.Length.ToString

        m_TransactionManager.AddTransactions(CMD_112_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)
        m_ICommunication.readAsyncGroup(CMD_112_REQUEST_COMM_ITEMS, CMD_112_REQUEST_COMM_ITEMS_VALUES, CMD_112_REQUESTED_COMM_ITEMS)

    End Sub 'SetDataDefinition

    ''' <summary>
    ''' Read block data.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadBlock()
        m_CurrentState = eCurrentState.ReadBlocks


        m_TransactionManager.Clear()
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_PORT_NUMBER) = m_PortToUse.ToString
        ' The counter is the number of bytes collected so far; for example, after two blocks
        ' of 55 bytes it is 110.
        CMD_112_REQUEST_COMM_ITEMS_VALUES(CMD_112_FIELD_DEVICE_BYTE_COUNTER) = m_ReadByteStream.Length.ToString

        m_TransactionManager.AddTransactions(CMD_112_REQUESTED_COMM_ITEMS, CTransactionManager.TransactionType.Read)

        m_ICommunication.readAsyncGroup(CMD_112_REQUEST_COMM_ITEMS, CMD_112_REQUEST_COMM_ITEMS_VALUES, CMD_112_REQUESTED_COMM_ITEMS)

    End Sub 'ReadBlock

    ''' <summary>
    ''' Resolve read values
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResolveReadValues()
        ' Only the first NO_OF_BYTES_TRANSFERED byte items are taken, even if more were
        ' requested; a count of 0 appends nothing.
        For index As Integer = 0 To CInt(m_TransactionManager.GetReadValue(COMM_ITEM_CMD_112_NO_OF_BYTES_TRANSFERED)) - 1

            ' The array grows by one element per byte, and ReDim Preserve allocates a new
            ' array each time.
            ReDim Preserve m_ReadByteStream(m_ReadByteStream.Length)
            ' CByte throws if an item value is not a number from 0 to 255.
            m_ReadByteStream(m_ReadByteStream.Length - 1) = CByte(m_TransactionManager.GetReadValue(COMM_ITEM_CMD_112_BYTE_X & index.ToString))

        Next

    End Sub 'ResolveReadValues

#End Region 'State commands

    ''' <summary>
    ''' Set state in case of errors.
    ''' </summary>
    ''' <param name="a_CloseConection"></param>
    ''' <remarks></remarks>
    Private Sub AbortCommunication(ByVal a_CloseConection As Boolean)

        ' With True, all pending requests are dropped and the connection is closed without
        ' sending close commands to the device.
        If a_CloseConection Then
            m_ICommunication.abortAllAsync()
            m_TransactionManager.Clear()
            If m_IsConnection Then
                m_ICommunication.closeConnection()
                m_IsConnection = False
            End If

            m_CurrentState = eCurrentState.Sleep 'done with only read access

        Else
            ' With False, every listed port is closed from index 0 through the normal close
            ' path, which ends in NewSequenceAvailable with the bytes read so far.
            m_IndexOfCurrentlyClosingPort = 0
            ClosePort()
        End If

    End Sub 'AbortCommunication

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Sets Segment size. It defines how many bytes of block data is the target for each
    ''' block read via cmd 112.
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property SegmentLength() As Integer
        Set(ByVal Value As Integer)
            ' It is used by OpenPort and by the data definition step; values below 10 give no
            ' byte items per block.
            m_SegmentLength = Value
        End Set
    End Property 'SegmentLength
#End Region 'Public Properties

#Region "Events"

    ''' <summary>
    ''' The array handed over is not changed afterwards, because later reads replace
    ''' m_ReadByteStream with new arrays.
    ''' </summary>
    Public Event NewSequenceAvailable As NewSequenceAvailableEventHandler

    'progress
    Public Event TransmissionStep As TransmissionStepEventHandler

    Public Event ConnectionClosed As ConnectionClosedEventHandler

    Public Event CommErrorOccured As CommErrorOccuredEventHandler

#End Region

#Region "Event handler"

    Private Sub m_ICommunication_ReadAsyncEvent(ByVal a_args As IReadItemEventArgs) Handles m_ICommunication.ReadAsyncEvent
        ' Any read response counts as progress and resets the retry counter.
        m_Retries = 0

        If m_TransactionManager.ContainsRead(a_args.Item) Then
            m_TransactionManager.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If
        If m_TransactionManager.ContainsWrite(a_args.Item) Then
            m_TransactionManager.UpdateWriteTransaction(a_args.Item)
        End If

        ' Responses arrive one item per event, so each branch waits until all items of the
        ' current command are in before it takes the next step.
        Select Case m_CurrentState
            Case eCurrentState.DefineData
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    'ComItems werden dynamisch erzeugt.
                    'Einschränkung des Commands 112: es dürfen nicht mehr Variable abgefragt werden,
                    'als in die Antwort eines Blocks passen.
                    'es gilt: Segmentlänge minus Response Code (1 Byte), minus Device Status Byte (1 Byte),
                    'minus Block Transfer Header (7 Bytes), minus Checksum (1 Byte)
                    For index As Integer = 0 To m_SegmentLength - RESP_CODE_SIZE - DEVICE_STATUS_BYTE_SIZE - BLOCK_TRANSFER_HEADER_SIZE - 1
                        ' The byte items BT_CMD112_BYTE0, BT_CMD112_BYTE1 and so on are
                        ' appended after the five fixed items.
                        ReDim Preserve CMD_112_REQUESTED_COMM_ITEMS(CMD_112_REQUESTED_COMM_ITEMS.Length)
                        CMD_112_REQUESTED_COMM_ITEMS(CMD_112_REQUESTED_COMM_ITEMS.Length - 1) = COMM_ITEM_CMD_112_BYTE_X & index.ToString
                    Next index

                    ReadBlock()
                End If

            Case eCurrentState.OpenPort
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    SetDataDefinition()
                End If
            Case eCurrentState.ResetPort
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    ' After the last listed port has been reset, the port is opened again.
                    ResetNextPortOrOpenPort()
                End If

            Case eCurrentState.ReadBlocks
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    ResolveReadValues()

                    'progress: number of bytes read so far
                    RaiseEvent TransmissionStep(m_ReadByteStream.Length)

                    'a read request always needs two commands: 111 to open the port and 112 to read.
                    'the function code of the 112 response tells whether the device has
                    'delivered all data (ready to close) or further blocks can be read.
                    If m_TransactionManager.GetReadValue(CMD_112_REQUESTED_COMM_ITEMS(CMD_112_FUNCTION_CODE)) = READY_TO_CLOSE Then
                        ' All listed ports are closed, starting from index 0.
                        m_IndexOfCurrentlyClosingPort = 0
                        ClosePort()
                    Else
                        ReadBlock()
                    End If
                End If

            Case eCurrentState.ClosePort
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    If m_IndexOfCurrentlyClosingPort < m_AllPossiblePorts.Length - 1 Then
                        m_IndexOfCurrentlyClosingPort += 1
                        ClosePort()
                    Else
                        ' This is the normal end: no ConnectionClosed event is raised, and
                        ' because the state is already Sleep, a NewSequenceAvailable handler
                        ' can start the next ReadSequence.
                        CloseConnection(False)
                        m_TransactionManager.Clear()
                        RaiseEvent NewSequenceAvailable(m_ReadByteStream)
                    End If
                End If

            Case eCurrentState.ClosePortAfterBug
                If m_TransactionManager.AreReadItemsAllUpdated() Then
                    If m_IndexOfCurrentlyClosingPort < m_AllPossiblePorts.Length - 1 Then
                        m_IndexOfCurrentlyClosingPort += 1
                        ClosePort()
                    Else
                        ' Unlike the normal end, this path raises ConnectionClosed and
                        ' delivers no data.
                        CloseConnection(True)
                        m_TransactionManager.Clear()
                    End If
                End If
        End Select
    End Sub 'm_ICommunication_ReadAsyncEvent

    ''' <summary>
    ''' Only write items registered in the transaction manager are considered, and only the
    ''' DefineData state reacts to them.
    ''' </summary>
    Private Sub m_ICommunication_WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Handles m_ICommunication.WriteAsyncEvent


        If m_TransactionManager.ContainsWrite(a_args.Item) Then


            Select Case m_CurrentState
                Case eCurrentState.DefineData
                    If m_TransactionManager.AreWriteItemsAllUpdated() Then
                        ReadBlock()
                    End If
            End Select
        End If
    End Sub 'm_ICommunication_WriteAsyncEvent

    ''' <summary>
    ''' The wait is rounded up to steps of 10 ms, for example 2000 ms gives 200 steps and 15 ms
    ''' gives 20 ms; zero or a negative value returns at once.
    ''' </summary>
    Public Sub SimpleSleep(ByVal Milliseconds As Integer)

        'Waits in steps of 10 ms and keeps processing window messages,
        'so that the application does not freeze while waiting.

        Dim i As Integer = 0
        Do While i < Milliseconds
            Thread.Sleep(10)
            ' DoEvents processes pending window messages, so other handlers can run during the
            ' wait.
            Application.DoEvents()
            i += 10
        Loop
    End Sub

    ''' <summary>
    ''' Errors for items that do not belong to the current command are ignored.
    ''' </summary>
    Private Sub m_ICommunication_ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Handles m_ICommunication.ErrorAsyncEvent
        'handle error codes
        '
        ' OPEN PORT
        '  Port In Use = 10 = "Transmission postponed. Try later"
        '  Access Restricted = 16 = "Server access restricted - retry"
        '  All Ports In Use = 11 = Maximum Block Transfers active. No more ports available.
        '
        ' READ BLOCK
        '  RspCode comes in addition to number of bytes read, although Device could have found more data.
        '
        ' CLOSE PORT
        '  does not need particular error catch handling, retry works when open/at reading.


        If (m_TransactionManager.ContainsRead(a_args.Item)) Or (m_TransactionManager.ContainsWrite(a_args.Item)) Then
            Select Case m_CurrentState
                Case Is = eCurrentState.OpenPort
                    'Choose whether Failure comes of retry access limit:
                    'Port In Use
                    'Access Restricted
                    'All Ports In Use

                    If a_args.ResponseCode.Length > 0 Then
                        ' Access restricted: pending requests are dropped, and the port is
                        ' reopened after a wait of 2 s.
                        If (a_args.ResponseCode(0) = CMD_111_ACCESS_RESTRICTED) AndAlso (m_ICommunication IsNot Nothing) Then
                            m_ICommunication.abortAllAsync()
                            m_TransactionManager.Clear()
                            If m_Retries <= MAX_RETRIES Then
                                m_Retries += 1
                                SimpleSleep(2000)
                                If m_CurrentState = eCurrentState.OpenPort Then OpenPort()
                            Else
                                'abort and report communication error
                                AbortCommunication(True)
                                RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_OPEN_PORT)
                            End If

                        ElseIf (a_args.ResponseCode(0) = CMD_111_RESP_CODE_PORT_IN_USE) Or (a_args.ResponseCode(0) = CMD_111_RESP_CODE_ALL_PORTS_IN_USE) Then
                            ' Port in use or all ports in use: every listed port is reset from
                            ' index 0, and the port is opened again afterwards.
                            m_ICommunication.abortAllAsync()
                            m_IndexOfCurrentlyResettingPort = 0
                            ResetPort()
                        Else
                            AbortCommunication(True)
                            RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_OPEN_PORT)

                        End If
                    Else
                        ' An error without a response code cannot be classified and ends the
                        ' transfer.
                        AbortCommunication(True)
                        RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_OPEN_PORT)
                    End If

                Case Is = eCurrentState.ResetPort
                    If a_args.ResponseCode.Length > 0 AndAlso ((a_args.ResponseCode(0) = CMD_111_RESP_CODE_PORT_IN_USE) Or (a_args.ResponseCode(0) = CMD_111_RESP_CODE_ALL_PORTS_IN_USE)) Then
                        'continue with the next port, or open the port again after the last one
                        m_ICommunication.abortAllAsync()
                        ResetNextPortOrOpenPort()
                    Else
                        AbortCommunication(True)
                        ' After this the ports on the device are not closed, because only the
                        ' connection is closed.
                        RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_CLOSE_PORT) 'Die sockets remain hanging
                    End If

                Case Is = eCurrentState.DefineData
                    ' be sure you either request  items as defineData requires exactly the same in respect to number and names
                    ' or provide a special catch entry in dictionary
                    AbortCommunication(True)
                    RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_SET_DATA_DEFINITION)

                Case Is = eCurrentState.ReadBlocks
                    AbortCommunication(True)
                    RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_READING_BLOCK_DATA)

                Case Is = eCurrentState.ClosePort
                    AbortCommunication(True)
                    RaiseEvent CommErrorOccured(DICT_ENTRY_ERROR_CLOSE_PORT)

            End Select
        End If
    End Sub 'm_ICommunication_ErrorAsyncEvent
#End Region 'Event handler
End Class 'CBlockTransfer
