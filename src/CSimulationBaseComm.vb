''' <summary>
''' Communication part of Simulation functions
''' </summary>
Partial Class CSimulationBaseComm

    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' none is only used as the reset value of m_CommState. Read failures end in
    ''' InitializationFailed, while failed writes end in CommunicationError.
    ''' </summary>
    Public Enum eState
        none

        ' Read unit code and device variable
        Initialization
        InitializationFailed
        WaitingForConnection
        ReadDeviceVariableInfo
        Ready

        ' Set simulation value
        SetSimulationValue

        ' Stop simulation
        StopSimulation

        CommunicationError
    End Enum

    ' Constants
    Private Const STATUS_MANUAL_FIXED_NOT_LIMITED As Integer = &H80
    ''' <summary>
    ''' These are indices into FunctionArguments. Index 17 is read unconditionally in
    ''' MyInitialize, so the argument list needs at least 18 entries.
    ''' </summary>
    Private Const PARAM_SUPPRESS_FRAME_MESSAGES As Integer = 0
    Private Const PARAM_DEVICE_VARIABLE As Integer = 1
    Private Const PARAM_UNIT_CODE As Integer = 2
    Private Const PARAM_TANK_TYPE As Integer = 3
    Private Const PARAM_TANK_HEIGHT As Integer = 4
    Private Const PARAM_STILLWELL_HEIGHT As Integer = 5
    Private Const PARAM_TANK_BOTTOM As Integer = 6
    Private Const PARAM_DEVICE_VARIABLE_CLASSIFICATION As Integer = 7
    Private Const PARAM_DEVICE_VARIABLE_PROPERTIES As Integer = 8
    Private Const PARAM_DEVICE_VARIABLE_CMD_CODE As Integer = 9
    Private Const PARAM_DEVICE_VARIABLE_VALUE As Integer = 10
    Private Const PARAM_DEVICE_VARIABLE_STATUS As Integer = 11
    Private Const PARAM_VIRTUAL_OFFSET As Integer = 12
    Private Const PARAM_READ_UPPER_TRANSDUCER_LIMIT As Integer = 13
    Private Const PARAM_READ_LOWER_TRANSDUCER_LIMIT As Integer = 14
    Private Const SELECT_CONVERSION_INDEX As Integer = 15
    Private Const CONVERSION_VALID_INDEX As Integer = 16
    Private Const PARAM_DEVICE_TYPE_INDEX As Integer = 17
    Protected Const WARNING_TEXT As Integer = 18

    Private Const NAME_MESSAGE_SIMULATION_STILL_RUNNING As String = _
        "HARTLib.MSG_SimulationStillRunning"
    Private Const NAME_CAPTION_SIMULATION As String = "HARTLib.CAP_Simulation"
    Private Const TANK_TYPE_STILLING_WELL As Integer = 3

    ' Members
    Private m_State As eState = eState.Initialization
    ''' <summary>
    ''' -1 means the unit has not been read; it is reset to -1 when the read fails.
    ''' </summary>
    Private m_UnitCode As Integer = -1
    Private m_UnitClass As Integer = -1
    Private m_UpperTransducerLimit As Double = 0
    Private m_LowerTransducerLimit As Double = 0
    Private m_SimulationActive As Boolean = False
    Private m_Communication As IKS.DTM.PrivateFunctions.ICommunication = Nothing
    Private m_ConnectionState As Boolean = False
    Private m_DeviceType As Integer = 0
    Private m_VirtualOffset As Double = 0

    '--- variables for communication errors ---
    Private m_CommState As eState = eState.none
    Private m_CommItem As String = String.Empty
    Private m_ResponseCode As Integer = -1
    Private m_ResponseCodeText As String = String.Empty

    ' stop communication in UpdateDataToExternalControlFinished()
    Private m_StopCom As Boolean = False

    ' to block RaiseUpdateDataEvent() during a message
    Private messagesLock As New Object

    ' Member if virtual offset should be used
    Private m_UseOffset As Boolean

    ' events
    Protected Event StateChanged(ByVal a_sender As Object, ByVal a_NewState As eState)

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    Public Sub New( _
        ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
        ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment, _
        ByVal a_UseOffset As Boolean)

        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_UseOffset = a_UseOffset
        ' Argument 0 is the active flag that Close clears to 0 again.
        a_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 1 ' set sim status to active, otherwise ev. unwanted message

        MyInitialize()

    End Sub

    ''' <summary>
    ''' Initialization
    ''' </summary>
    ''' <remarks>
    ''' MyInitialize() is called in constructor
    ''' </remarks>
    Private Sub MyInitialize()


        Me.ShowErrorDlg = False

        'READ WRITE DEVICE VARIABLE
        If AppEnvironment.Communication Is Nothing Then

            m_Communication = Nothing
            ChangeState(eState.WaitingForConnection)

        Else

            m_Communication = AppEnvironment.Communication

            ReadDeviceVariableInfo_Begin()

        End If

        ' This takes the argument's current value. ReadDeviceVariableInfo_End reads it again
        ' once the device read succeeds.
        m_DeviceType = Me.FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue

        RaiseEvent StateChanged(Me, m_State)

    End Sub ' MyInitialize()


    ''' <summary>
    ''' Read unit code and device variable (limits)
    ''' </summary>
    ''' <remarks>
    ''' Starts ReadDeviceVariableInfo_End() when finished
    ''' </remarks>
    Private Sub ReadDeviceVariableInfo_Begin()

        ' Send commands
        ' - Start reading unit code and device variable info (limits)
        ' - Read offset virtual
        ' - Select conversion index for read device variable value
        ' - Select conversion index for read device status

        'Read input arguments
        Dim a_Input(0) As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' PARAM_DEVICE_VARIABLE_VALUE (10) serves here as the highest output index, not as an
        ' argument index. With both limits requested the read list has 11 entries (0 to 10);
        ' with neither requested it is 10 - 3 - 1 = 6, so 7 entries (0 to 6).
        Dim a_NumOutputParams As Integer = PARAM_DEVICE_VARIABLE_VALUE

        If Me.FunctionArguments(PARAM_READ_UPPER_TRANSDUCER_LIMIT).IntValue = 0 Then
            ' Upper transducer limit not requested
            a_NumOutputParams = a_NumOutputParams - 3
        End If
        If Me.FunctionArguments(PARAM_READ_LOWER_TRANSDUCER_LIMIT).IntValue = 0 Then
            ' Lower transducer limit not requested
            a_NumOutputParams = a_NumOutputParams - 1
        End If

        'output arguments
        Dim a_Output(a_NumOutputParams) As IKS.DTM.PrivateFunctions.IFunctionArgument

        a_Input(0) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE)

        a_Output(0) = Me.FunctionArguments(PARAM_UNIT_CODE)

        If Me.FunctionArguments(PARAM_READ_UPPER_TRANSDUCER_LIMIT).IntValue = 1 Then
            a_Output(1) = Me.FunctionArguments(PARAM_TANK_TYPE)
            a_Output(2) = Me.FunctionArguments(PARAM_TANK_HEIGHT)
            a_Output(3) = Me.FunctionArguments(PARAM_STILLWELL_HEIGHT)
        End If
        If Me.FunctionArguments(PARAM_READ_LOWER_TRANSDUCER_LIMIT).IntValue = 1 Then
            a_Output(a_NumOutputParams - 6) = Me.FunctionArguments(PARAM_TANK_BOTTOM)
        End If


        ' The last six entries are placed from the end of the list, so they move down when
        ' limit entries are left out. With 6 the device type lands at index 1 and the
        ' conversion-valid flag at index 6; with 10 they land at 5 and 10.
        a_Output(a_NumOutputParams - 5) = Me.FunctionArguments(PARAM_DEVICE_TYPE_INDEX)
        a_Output(a_NumOutputParams - 4) = Me.FunctionArguments(PARAM_VIRTUAL_OFFSET)
        a_Output(a_NumOutputParams - 3) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION)
        a_Output(a_NumOutputParams - 2) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES)

        ' changed sequence - CONVERSION_VALID_INDEX is last parameter in enumeration
        '                    it is also last output parameter
        a_Output(a_NumOutputParams - 1) = Me.FunctionArguments(SELECT_CONVERSION_INDEX)


        a_Output(a_NumOutputParams) = Me.FunctionArguments(CONVERSION_VALID_INDEX)

        ChangeState(eState.ReadDeviceVariableInfo)

        ReadFromDevice(a_Input, a_Output)

    End Sub ' ReadDeviceVariableInfo_Begin()


    ''' <summary>
    ''' End of reading unit code and device variable
    ''' </summary>
    ''' <param name="a_Success"></param>
    ''' <remarks></remarks>
    Private Sub ReadDeviceVariableInfo_End(ByVal a_Success As Boolean)

        If a_Success Then

            m_UnitCode = Me.FunctionArguments(PARAM_UNIT_CODE).IntValue
            m_UnitClass = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION).IntValue

            m_DeviceType = Me.FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue

            'IF EDD7 do use offset ELSE NOT
            If m_UseOffset Then
                m_VirtualOffset = Me.FunctionArguments(PARAM_VIRTUAL_OFFSET).DoubleValue
            Else
                m_VirtualOffset = 0
            End If

            'offset only for Optiwave and TopWave
            If m_UseOffset Then
                ' Without m_UseOffset the offset is already 0, so both branches give the same
                ' sum. Example: height 10.0, offset 0.5, bottom 0.2 give 10.5 and 0.7.
                m_UpperTransducerLimit = Me.FunctionArguments(PARAM_TANK_HEIGHT).DoubleValue + m_VirtualOffset
            Else
                ' A limit that was not requested was not in the read list, so its value here
                ' is whatever the argument held before the read.
                m_UpperTransducerLimit = Me.FunctionArguments(PARAM_TANK_HEIGHT).DoubleValue
            End If

            m_LowerTransducerLimit = Me.FunctionArguments(PARAM_TANK_BOTTOM).DoubleValue + m_VirtualOffset

            ' Bit &H80 of the variable properties marks a running simulation. For example,
            ' &H81 And &H80 = &H80 gives True and &H01 gives False. The same bit is written as
            ' status when a value is simulated.
            If (Me.FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES).IntValue And STATUS_MANUAL_FIXED_NOT_LIMITED) _
                = STATUS_MANUAL_FIXED_NOT_LIMITED Then
                m_SimulationActive = True
            Else
                m_SimulationActive = False
            End If

            ' m_StopCom is read by the UpdateDataToExternalControlFinished handler. It is set
            ' before the update is raised so that a successful read does not start another
            ' one.
            m_StopCom = False

            Me.RaiseUpdateDataEvent()

            ChangeState(eState.Ready)

        Else

            m_UnitCode = -1
            m_UnitClass = -1
            m_UpperTransducerLimit = 0
            m_LowerTransducerLimit = 0
            m_SimulationActive = False

            ChangeState(eState.InitializationFailed)
            ' Set before the update is raised so the handler can restart the read once a
            ' communication object turns up.
            m_StopCom = True
            RaiseUpdateDataEvent()

        End If

    End Sub ' ReadDeviceVariableInfo_End()


    ''' <summary>
    ''' Change the state
    ''' </summary>
    ''' <param name="a_NewState">new state</param>
    ''' <remarks></remarks>
    Private Sub ChangeState(ByVal a_NewState As eState)

        m_State = a_NewState

        RaiseEvent StateChanged(Me, m_State)

    End Sub ' ChangeState(ByVal a_NewState As eState)


    ''' <summary>
    ''' Prepare input arguments to write simulation value
    ''' </summary>
    ''' <param name="a_SimulationValue">simulation value</param>
    ''' <param name="a_SimulationEnabled">if True we set sim value and status,
    ''' if False we end sim value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSimulationParams( _
            ByVal a_SimulationValue As Double, _
            ByVal a_SimulationEnabled As Boolean) _
            As IKS.DTM.PrivateFunctions.IFunctionArgument()

        ' The array holds the same argument objects as FunctionArguments. The values set below
        ' therefore also overwrite those arguments, including the unit code, which becomes -1
        ' if the read failed.
        Dim a_paramNames(4) As IKS.DTM.PrivateFunctions.IFunctionArgument

        a_paramNames(0) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE)
        a_paramNames(1) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_CMD_CODE)
        a_paramNames(2) = Me.FunctionArguments(PARAM_UNIT_CODE)
        a_paramNames(3) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_VALUE)
        a_paramNames(4) = Me.FunctionArguments(PARAM_DEVICE_VARIABLE_STATUS)


        If a_SimulationEnabled = True Then
            a_paramNames(1).IntValue = 1
        Else
            a_paramNames(1).IntValue = 0
        End If

        a_paramNames(2).IntValue = m_UnitCode
        a_paramNames(3).DoubleValue = a_SimulationValue
        a_paramNames(4).IntValue = STATUS_MANUAL_FIXED_NOT_LIMITED

        Return a_paramNames

    End Function ' GetSimulationParams


    ''' <summary>
    ''' Prepare input arguments and start writing simulation value
    ''' </summary>
    ''' <param name="a_Value">simulation value</param>
    ''' <remarks></remarks>
    Private Sub SetSimulation_Begin(ByVal a_Value As Double)

        Dim a_paramNames() As IKS.DTM.PrivateFunctions.IFunctionArgument = Me.GetSimulationParams(a_Value, True)

        ' Open connection to device if it is not open
        If Not m_ConnectionState Then

            ' A False result leaves the flag clear, so the next call tries to open the
            ' connection again. The connection stays open between simulation writes.
            m_ConnectionState = Me.ICommunication.openConnection()

        End If

        ChangeState(eState.SetSimulationValue)

        WriteToDevice(a_paramNames)

    End Sub ' SetSimulation_Begin(ByVal a_Value As Double)


    ''' <summary>
    ''' End of writing simulation value
    ''' </summary>
    ''' <param name="a_Success"></param>
    ''' <remarks></remarks>
    Private Sub SetSimulation_End(ByVal a_Success As Boolean)

        If a_Success Then

            ' Set only after the device has confirmed the write.
            m_SimulationActive = True

            ' Connection is open, don't close it now
            ChangeState(eState.Ready)

        Else

            ChangeState(eState.CommunicationError)

        End If

    End Sub


    ''' <summary>
    ''' start stopping simulation mode
    ''' </summary>
    ''' <remarks>
    ''' Writes device status and simulation value, these values are:
    ''' simulation disabled. dev. status and simulation value are set
    ''' to the value read in the beginning of simulation (so that any
    ''' change by simulation disappears for the eye of the other functions
    ''' using the dev. var.); the value is not important when simulation is disabled
    ''' </remarks>
    Private Sub StopSimulation_Begin()

        Dim a_paramNames() As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' Command code 0 ends simulation; the value 0 and the fixed status are sent with it.
        a_paramNames = Me.GetSimulationParams(0, False)

        ChangeState(eState.StopSimulation)

        WriteToDevice(a_paramNames)

    End Sub ' StopSimulation_Begin()


    ''' <summary>
    ''' End of stopping simulation mode
    ''' </summary>
    ''' <param name="a_Success"></param>
    '''<remarks></remarks>
    Private Sub StopSimulation_End(ByVal a_Success As Boolean)

        If a_Success Then

            ' The connection is closed only after a successful stop. After a failed stop,
            ' m_SimulationActive stays True and Close will still ask.
            m_SimulationActive = False

            ' Close connection
            Me.ICommunication.closeConnection()
            m_ConnectionState = False

            ChangeState(eState.Ready)

        Else

            ChangeState(eState.CommunicationError)

        End If

    End Sub ' StopSimulation_End(Boolean)


    ''' <summary>
    ''' Get last communication error data
    ''' </summary>
    ''' <param name="a_CommState"></param>
    ''' <param name="a_CommItem"></param>
    ''' <param name="a_ResponseCode"></param>
    ''' <param name="a_ResponseCodeText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetLastError(ByRef a_CommState As eState, _
            ByRef a_CommItem As String, ByRef a_ResponseCode As Integer, _
            ByRef a_ResponseCodeText As String) As Boolean

        ' "No error" is judged from the item, the code and the text only; m_CommState is not
        ' checked. Reading clears all four, so each error is reported once.
        If m_CommItem = String.Empty And _
                m_ResponseCode = -1 And _
                m_ResponseCodeText = String.Empty Then

            ' not communication error the last time
            Return False

        Else

            ' communication error !
            a_CommState = m_CommState
            a_CommItem = m_CommItem
            a_ResponseCode = m_ResponseCode
            a_ResponseCodeText = m_ResponseCodeText

            ' reset variables
            m_CommState = eState.none
            m_CommItem = String.Empty
            m_ResponseCode = -1
            m_ResponseCodeText = String.Empty

            Return True

        End If

    End Function ' GetLastError(ByRef a_CommState As eState, ByRef a_CommItem As String, ByRef a_ResponseCode As Integer, ByRef a_ResponseCodeText As String)


    ''' <summary>
    ''' Start setting a simulation value
    ''' </summary>
    ''' <param name="a_Value">the simulation value</param>
    ''' <returns>
    ''' True: the call can be processed
    ''' False: the call will not be processed because the state is bad
    ''' </returns>
    ''' <remarks></remarks>
    Protected Function SetSimulationValue(ByVal a_Value As Double) As Boolean

        ' A write is accepted only from Ready or CommunicationError. While a read or write is
        ' pending, or the initial read has failed, the call returns False and nothing is sent.
        If m_State = eState.Ready Or m_State = eState.CommunicationError Then

            SetSimulation_Begin(a_Value)

            Return True

        Else

            Return False

        End If

    End Function ' SetSimulationValue(Double)


    ''' <summary>
    ''' Start stopping simulation mode
    ''' </summary>
    ''' <returns>
    ''' True: the call can be processed
    ''' False: the call will not be processed because the state is bad
    ''' </returns>
    ''' <remarks></remarks>
    Protected Function StopSimulation() As Boolean

        If m_State = eState.Ready Or m_State = eState.CommunicationError Then

            StopSimulation_Begin()

            Return True

        Else

            Return False

        End If

    End Function ' StopSimulation()

    Public Overrides Function Close() As Boolean

        SyncLock messagesLock

            If Not m_SimulationActive Then

                ' Only an instance built with the parameterless constructor can still be in
                ' Initialization here, since MyInitialize always moves the state on.
                If m_State = eState.Initialization Then

                    ' Nothing to do at the begin
                    MyBase.Close()

                    Return True

                Else

                    ' close connection if open
                    If m_ConnectionState AndAlso Not (ICommunication Is Nothing) Then
                        ICommunication.closeConnection()
                    End If

                    If Not FunctionArguments Is Nothing Then

                        ' Stop is always possible, clear active flag
                        If Not FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) Is Nothing Then
                            FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                        End If

                    End If

                    ' stop Simulation monitor
                    RaiseUpdateDataEvent()

                    MyBase.Close()

                    Return True

                End If 'If m_State = eState.Initialization Then

            Else

                ' Stop simulation?
                If Not AppEnvironment Is Nothing Then
                    If AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_SIMULATION_STILL_RUNNING), _
                        Translator.GetEntry(NAME_CAPTION_SIMULATION), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                        MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                        ' Stop it: a pending write is answered first, so that the stop can
                        ' start; the connection is closed once the stop is answered too.
                        SimpleHelpFunctions.WaitWhile(Function() m_State = eState.SetSimulationValue Or m_State = eState.StopSimulation)
                        If m_SimulationActive AndAlso StopSimulation() Then
                            SimpleHelpFunctions.WaitWhile(Function() m_State = eState.StopSimulation)
                        End If

                        ' Close connection
                        If m_ConnectionState AndAlso Not ICommunication Is Nothing Then
                            ICommunication.closeConnection()
                        End If

                        If Not Me.FunctionArguments Is Nothing Then

                            ' Stop is always possible, clear active flag
                            If Not FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) Is Nothing Then
                                Me.FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                            End If

                        End If

                        ' stop Simulation monitor
                        RaiseUpdateDataEvent()

                        MyBase.Close()

                        Return True

                    Else

                        ' Cancel function termination
                        Return False

                    End If ' dialog - stop simulation
                Else

                    ' AppEnviroment does not exist - this is only the case at the end of the
                    ' tests in testcase DTMGlobalCalls.testDTMFunctions
                    MyBase.Close()

                    ' = true, what else can we do?
                    Return True

                End If ' If Not AppEnvironment Is Nothing Then

            End If ' If Not m_SimulationActive Then

        End SyncLock

    End Function


    ''' <summary>
    ''' the TS was now updated,
    ''' press Stop Communicatio if available
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CSimulationBase_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        If m_StopCom Then

            If AppEnvironment.Communication Is Nothing Then

                m_Communication = Nothing
                ChangeState(eState.WaitingForConnection)
            Else
                ' The read is only retried while no communication object is held. After a
                ' failed read with a connection already present, the state stays
                ' InitializationFailed.
                If m_Communication Is Nothing Then

                    m_Communication = AppEnvironment.Communication
                    ReadDeviceVariableInfo_Begin()

                End If ' If m_Communication Is Nothing Then

            End If ' If AppEnvironment.Communication Is Nothing Then

        End If

    End Sub


    Private Sub CSimulationBase_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        ' Transactions that finish in any other state are ignored.
        Select Case m_State

            Case eState.ReadDeviceVariableInfo

                ReadDeviceVariableInfo_End(True)

            Case eState.SetSimulationValue

                SetSimulation_End(True)

            Case eState.StopSimulation

                StopSimulation_End(True)

        End Select

    End Sub


    ''' <summary>
    ''' m_CommState must be taken before the _End calls below, because those change m_State. The
    ''' saved state is therefore the step that failed, not the error state that follows.
    ''' </summary>
    Private Sub CSimulationBase_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        ' remember info about error because Release 420 version returns immediately (due to threading)

        'Communications error
        m_CommState = m_State
        m_CommItem = a_args.Item
        ' An empty ResponseCode leaves m_ResponseCode as it was, which is -1 after a reset.
        If a_args.ResponseCode.Length > 0 Then
            m_ResponseCode = a_args.ResponseCode(0)
        End If
        m_ResponseCodeText = a_args.ResponseCodeText

        Select Case m_State

            Case eState.ReadDeviceVariableInfo

                ReadDeviceVariableInfo_End(False)

            Case eState.SetSimulationValue

                SetSimulation_End(False)

            Case eState.StopSimulation

                StopSimulation_End(False)

        End Select

    End Sub


    Friend ReadOnly Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
    End Property

    ''' <summary>
    ''' -1 until the device read succeeds.
    ''' </summary>
    Friend ReadOnly Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
    End Property

    Friend ReadOnly Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
    End Property

    ''' <summary>
    ''' 0 until the device read succeeds, and again after it fails.
    ''' </summary>
    Friend ReadOnly Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
    End Property

    Friend ReadOnly Property LowerTransducerLimit() As Double
        Get
            Return m_LowerTransducerLimit
        End Get
    End Property

    Friend ReadOnly Property SimulationActive() As Boolean
        Get
            Return m_SimulationActive
        End Get
    End Property

    Friend ReadOnly Property SimulationState() As eState
        Get
            Return m_State
        End Get
    End Property


    Friend ReadOnly Property VirtualOffset() As Double
        Get
            Return m_VirtualOffset
        End Get
    End Property


End Class ' Partial Class CSimulationBaseComm : Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm
