' Drives simulation of one device variable from a GUI control through a state machine built on the
' base class's reads and writes. Construction, or communication that reappears, starts a two-step
' read. The first step reads the variable's unit, classification, properties and conversion-table
' settings. The second step runs only once the table is valid and selected for this control, and
' reads the four-argument block of the last pair in use. Completion and error events from the base
' dispatch on m_State to the matching _End handler, which moves to Ready, InitializationFailed or
' CommunicationError and raises StateChanged. Derived classes start writes through
' SetSimulationValue and StopSimulation, and Close stops a running simulation after asking the
' user.
Option Strict Off
Option Explicit On

Imports JALDETO.GUI.CJaldetoAuxPrivateGUI
Imports JALDETO.GUI.CJaldetoAuxPrivateGUIComm
Imports MIDETRA.DTM.PrivateFunctions
Imports SimpleHelpFunctions

Partial Friend Class CSimulationBaseCommConversionTable
    Inherits CJaldetoAuxPrivateGUIComm

#Region "declares"

#Region "consts"

    ''' <summary>
    ''' Bit mask tested against the variable's properties to detect an active simulation, and also
    ''' the status value written with every simulation command.
    ''' </summary>
    Private Const STATUS_MANUAL_FIXED_NOT_LIMITED As Integer = &H80

    'indexes of functionarguments
    Private Const PARAM_SUPPRESS_FRAME_MESSAGES As Integer = 0
    Private Const PARAM_DEVICE_VARIABLE As Integer = 1
    Private Const PARAM_UNIT_CODE As Integer = 2
    Private Const PARAM_DEVICE_VARIABLE_CLASSIFICATION As Integer = 3
    Private Const PARAM_DEVICE_VARIABLE_PROPERTIES As Integer = 4
    Private Const PARAM_DEVICE_VARIABLE_CMD_CODE As Integer = 5
    Private Const PARAM_DEVICE_VARIABLE_VALUE As Integer = 6
    Private Const PARAM_DEVICE_VARIABLE_STATUS As Integer = 7
    Private Const PARAM_DEVICE_TYPE_INDEX As Integer = 8
    Protected Const WARNING_TEXT As Integer = 9
    Private Const SELECT_CONVERSION_INDEX As Integer = 10
    Private Const CONVERSION_VALID_INDEX As Integer = 11
    Private Const CONVERSION_VALUE_PAIRS_IN_USE_INDEX As Integer = 12
    ''' <summary>
    ''' Compared in step 2 with the argument at SELECT_CONVERSION_INDEX; the table is only read when
    ''' both values match.
    ''' </summary>
    Private Const CONVERSION_TYPE_OF_THIS_GUI_INDEX As Integer = 13

    ''' <summary>
    ''' Each conversion pair occupies four consecutive arguments after the start-key argument, so
    ''' pair n begins 4*(n-1) past it.
    ''' </summary>
    Private Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4

    'keys of functionargument 
    Private Const KEY_COMMUNICATION_CONVERSION_TABLE_START As String = "COM_READ_START"

    'offsets of conversionTablevalue
    Private Const CONVERSION_LENGTH_UNIT_INDEX As Integer = 1
    Private Const CONVERSION_LENGTH_VALUE_INDEX As Integer = 2
    Private Const CONVERSION_CONVERSION_UNIT_INDEX As Integer = 3
    ''' <summary>
    ''' Offsets are 1-based from the start-key argument; with 3 pairs in use, the conversion value
    ''' of the last pair sits at start + 4 + 4*2 = start + 12.
    ''' </summary>
    Private Const CONVERSION_CONVERSION_VALUE_INDEX As Integer = 4

    ''' <summary>
    ''' Translator keys for the confirmation Close shows while a simulation runs.
    ''' </summary>
    Private Const NAME_MESSAGE_SIMULATION_STILL_RUNNING As String = "HARTLib.MSG_SimulationStillRunning"
    Private Const NAME_CAPTION_SIMULATION As String = "HARTLib.CAP_Simulation"

#End Region

#Region "enum eState"

    ''' <summary>
    ''' States of the simulation state machine; m_State takes every value except none, which
    ''' m_CommState uses to mean no diagnostic.
    ''' </summary>
    Public Enum eState
        none
        Initialization
        InitializationFailed
        WaitingForConnection
        ReadDeviceVariableInfoStep1
        ReadDeviceVariableInfoStep2
        Ready
        SetSimulationValue
        StopSimulation
        CommunicationError
    End Enum

#End Region

#Region "variables"

    ''' <summary>
    ''' Starts as Initialization, so a Close before any read has begun closes without a confirmation
    ''' or any connection handling.
    ''' </summary>
    Private m_State As eState = eState.Initialization

    ''' <summary>
    ''' -1 means unknown; the value is set from the argument only after a successful read and reset
    ''' to -1 when a read fails.
    ''' </summary>
    Private m_UnitCode As Integer = -1
    Private m_UnitClass As Integer = -1

    ''' <summary>
    ''' Only the upper limit is read, from the last conversion pair; the lower limit is only ever
    ''' reset to 0 in this class.
    ''' </summary>
    Private m_UpperTransducerLimit As Double = 0
    Private m_LowerTransducerLimit As Double = 0

    ''' <summary>
    ''' Set from the properties bit after reading, true after a successful write, false after a
    ''' successful stop or a failed read.
    ''' </summary>
    Private m_SimulationActive As Boolean = False

    ''' <summary>
    ''' Cached communication object; Nothing means the control is waiting, and a change from Nothing
    ''' to a live object triggers a fresh read.
    ''' </summary>
    Private m_Communication As ICommunication = Nothing
    ''' <summary>
    ''' Holds the result of openConnection in SetSimulation_Begin, so only the first write after a
    ''' close opens the connection; Close checks it before closing.
    ''' </summary>
    Private m_ConnectionState As Boolean = False

    ' Save device type in order to prevent a second read of this parameter
    Private m_DeviceType As Integer = 0

    ''' <summary>
    ''' Diagnostics of the last failed transaction, kept until GetLastError copies and clears them;
    ''' none, empty and -1 are the empty values.
    ''' </summary>
    Private m_CommState As eState = eState.none
    Private m_CommItem As String = String.Empty
    Private m_ResponseCode As Integer = -1
    Private m_ResponseCodeText As String = String.Empty

#End Region

#End Region

#Region "NewOrConstructor"

    ''' <summary>
    ''' Designer constructor; it skips MyInitialize, so no read starts and the state stays
    ''' Initialization.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Runtime constructor: it flags the arguments for simulation mode, then starts the read
    ''' sequence or waits for communication.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        'this instance is not for configure so I set the GUI into simulation mode
        a_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 1
        MyInitialize()
    End Sub

    'Initialize code which was common to both constructors
    Private Sub MyInitialize()
        ' Errors are not shown in a dialog; they surface through the error states and the
        ' diagnostics stored by the error handler.
        MyBase.ShowErrorDlg = False
        If (AppEnvironment.Communication Is Nothing) Then
            m_Communication = Nothing
            'Communication is not available (yet), start the watfor connection sequence 
            ChangeState(eState.WaitingForConnection)
        Else
            m_Communication = AppEnvironment.Communication
            ReadDeviceVariableInfo_Step1()
        End If
        ' Device type is taken from the argument as it is now; it is read again when step 1
        ' completes.
        m_DeviceType = MyBase.FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue
        ' Raises StateChanged once more with the current state, after the event ChangeState has
        ' already raised.
        RaiseEvent StateChanged(Me, m_State)
    End Sub

#End Region

#Region "Init"

    ''' <summary>
    ''' Step 1 passes the device variable and seven further arguments to ReadFromDevice; its
    ''' completion returns through CommTransactionsFinished, or through the error event, while the
    ''' state is ReadDeviceVariableInfoStep1.
    ''' </summary>
    Private Sub ReadDeviceVariableInfo_Step1()
        Dim Arg1(0) As IFunctionArgument
        Dim Arg2(6) As IFunctionArgument
        Arg1(0) = FunctionArguments(PARAM_DEVICE_VARIABLE)

        Arg2(0) = FunctionArguments(PARAM_UNIT_CODE)
        Arg2(1) = FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION)
        Arg2(2) = FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES)
        Arg2(3) = FunctionArguments(SELECT_CONVERSION_INDEX)
        Arg2(4) = FunctionArguments(CONVERSION_VALID_INDEX)
        Arg2(5) = FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX)
        Arg2(6) = FunctionArguments(PARAM_DEVICE_TYPE_INDEX)

        ' The state must be set before the read starts, because the completion handlers dispatch
        ' on it.
        ChangeState(eState.ReadDeviceVariableInfoStep1)
        ReadFromDevice(Arg1, Arg2)
    End Sub

    Private Sub ReadDeviceVariableInfo_Step2()
        ' The table is read only when at least two pairs are in use, it is marked valid, and the
        ' selected conversion equals this control's type; for example 3 pairs, valid 1, selected 2
        ' and type 2 proceed, while a single pair or a different selection fails initialization.
        If (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue >= 2 And _
            FunctionArguments(CONVERSION_VALID_INDEX).IntValue = 1 And _
            FunctionArguments(SELECT_CONVERSION_INDEX).IntValue = FunctionArguments(CONVERSION_TYPE_OF_THIS_GUI_INDEX).IntValue) Then

            'dim variables
            Dim Index As Integer
            Dim Arg(3) As IFunctionArgument

            'Read the required values from the associated functionarguments
            Index = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)
            ' Picks the last pair in use: with the start key at index 20 and 3 pairs in use, the
            ' four arguments are 29, 30, 31 and 32.
            Arg(0) = FunctionArguments(Index + CONVERSION_LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
            Arg(1) = FunctionArguments(Index + CONVERSION_LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
            Arg(2) = FunctionArguments(Index + CONVERSION_CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
            Arg(3) = FunctionArguments(Index + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))

            ' Completion in ReadDeviceVariableInfoStep2 leads to ReadDeviceVariableInfo_End(True).
            ReadFromDevice(Arg)
        Else
            'last value is not yet available so change the State of the dtm 
            m_CommState = m_State
            RaiseUpdateDataEvent()
            ReadDeviceVariableInfo_End(False)
        End If
    End Sub

    ''' <summary>
    ''' Finishes the read sequence: on success it copies the read values into fields and derives the
    ''' simulation flag, otherwise it resets every cached value so the properties report unknown.
    ''' </summary>
    Private Sub ReadDeviceVariableInfo_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            m_UnitCode = FunctionArguments(PARAM_UNIT_CODE).IntValue

            m_UnitClass = FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION).IntValue

            Dim Index As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)
            ' The upper limit is the conversion value of the last pair in use, the same argument
            ' read in step 2.
            m_UpperTransducerLimit = FunctionArguments(Index + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1)).DoubleValue

            'check if simulation is activ
            If (FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES).IntValue And STATUS_MANUAL_FIXED_NOT_LIMITED) = STATUS_MANUAL_FIXED_NOT_LIMITED Then
                ' Properties &HC1 And &H80 gives &H80, so the simulation counts as active; &H41
                ' gives 0, so it counts as inactive.
                m_SimulationActive = True
            Else
                m_SimulationActive = False
            End If

            'no error so change state to ready
            ChangeState(eState.Ready)
        Else
            m_UnitCode = -1
            m_UnitClass = -1
            m_UpperTransducerLimit = 0
            m_LowerTransducerLimit = 0

            m_SimulationActive = False

            ChangeState(eState.InitializationFailed)
        End If
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Every state change except the direct step 2 assignment in the completion handler goes
    ''' through here, so StateChanged fires for each of them.
    ''' </summary>
    Private Sub ChangeState(ByVal a_NewState As eState)
        'change state in dtm class and raise event for derived classes
        m_State = a_NewState

        RaiseEvent StateChanged(Me, m_State)
    End Sub

    ''' <summary>
    ''' Builds the five write arguments from the objects held in FunctionArguments and overwrites
    ''' their values, so the changed values remain there too; enabled sets the command code to 1 and
    ''' disabled to 0, and the status is always STATUS_MANUAL_FIXED_NOT_LIMITED.
    ''' </summary>
    Private Function GetSimulationParams(ByVal a_SimulationValue As Double, ByVal a_SimulationEnabled As Boolean) As IFunctionArgument()
        'dim variables
        Dim Args(4) As IFunctionArgument

        'Set the functionargumenten to predefined values
        Args(0) = FunctionArguments(PARAM_DEVICE_VARIABLE)
        Args(1) = FunctionArguments(PARAM_DEVICE_VARIABLE_CMD_CODE)
        Args(2) = FunctionArguments(PARAM_UNIT_CODE)
        Args(3) = FunctionArguments(PARAM_DEVICE_VARIABLE_VALUE)
        Args(4) = FunctionArguments(PARAM_DEVICE_VARIABLE_STATUS)

        'Overwrite the specific parameters for this function
        If a_SimulationEnabled = True Then
            Args(1).IntValue = 1
        Else
            Args(1).IntValue = 0
        End If
        ' Writes in the unit read during initialization, which is -1 if that read failed.
        Args(2).IntValue = m_UnitCode
        Args(3).DoubleValue = a_SimulationValue
        Args(4).IntValue = STATUS_MANUAL_FIXED_NOT_LIMITED

        Return Args
    End Function

#Region "SetSimulation"

    Private Sub SetSimulation_Begin(ByVal a_Value As Double)
        'dim variables
        Dim Args() As IFunctionArgument

        'get the simulation params to various dtm's
        Args = GetSimulationParams(a_Value, True)

        'open the connection when needed
        If m_ConnectionState = False Then
            ' The connection opens only once and stays open across further writes, until a
            ' successful stop or Close closes it.
            m_ConnectionState = ICommunication.openConnection(TValidateType.ValidateNone)
        End If

        ChangeState(eState.SetSimulationValue)
        WriteToDevice(Args)
    End Sub

    ''' <summary>
    ''' On failure the simulation flag keeps its previous value and the state becomes
    ''' CommunicationError, from which a new set or stop is allowed.
    ''' </summary>
    Private Sub SetSimulation_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            'set simulation to active
            m_SimulationActive = True

            'no error so change state to Ready
            ChangeState(eState.Ready)
        Else
            ChangeState(eState.CommunicationError)
        End If
    End Sub

#End Region

#Region "StopSimulation"

    ''' <summary>
    ''' Sends command code 0 with value 0 to end the simulation; unlike a set, it does not open the
    ''' connection itself.
    ''' </summary>
    Private Sub StopSimulation_Begin()
        'dim variables
        Dim Args() As IFunctionArgument

        'get the simulation params to various dtm's
        Args = GetSimulationParams(0, False)

        ChangeState(eState.StopSimulation)
        WriteToDevice(Args)
    End Sub

    Private Sub StopSimulation_End(ByVal a_Success As Boolean)
        If (a_Success) Then
            'set simulation to deactive
            m_SimulationActive = False

            'close the connection to allow other dtm's to work
            ICommunication.closeConnection()

            m_ConnectionState = False

            'no error so change state to Ready
            ChangeState(eState.Ready)
        Else
            ' A failed stop leaves both the connection and the simulation flag as they were.
            ChangeState(eState.CommunicationError)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns False without touching the ByRef arguments when no item, response code or text is
    ''' stored; otherwise it copies all four values and clears them, so each error is reported once.
    ''' </summary>
    Protected Function GetLastError(ByRef a_CommState As eState, ByRef a_CommItem As String, ByRef a_ResponseCode As Integer, ByRef a_ResponseCodeText As String) As Boolean
        'copy the diagnostic info
        If m_CommItem = String.Empty And m_ResponseCode = -1 And m_ResponseCodeText = String.Empty Then
            Return False
        Else
            a_CommState = m_CommState
            a_CommItem = m_CommItem
            a_ResponseCode = m_ResponseCode
            a_ResponseCodeText = m_ResponseCodeText

            'remove copied diagnostic info
            m_CommState = eState.none
            m_CommItem = String.Empty
            m_ResponseCode = -1
            m_ResponseCodeText = String.Empty

            Return True
        End If
    End Function

    ''' <summary>
    ''' Starts a write only from Ready or CommunicationError, so a request made while reading,
    ''' waiting or writing returns False and is dropped.
    ''' </summary>
    Protected Function SetSimulationValue(ByVal a_Value As Double) As Boolean
        If m_State = eState.Ready Or m_State = eState.CommunicationError Then
            SetSimulation_Begin(a_Value)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same state gate as SetSimulationValue; Close relies on the False result to skip the wait for
    ''' a stop.
    ''' </summary>
    Protected Function StopSimulation() As Boolean
        If m_State = eState.Ready Or m_State = eState.CommunicationError Then
            StopSimulation_Begin()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Closes the control under messagesLock and returns False only when the user declines to close
    ''' while a simulation runs.
    ''' </summary>
    Overloads Overrides Function Close() As Boolean
        Dim Res As DialogResult

        SyncLock messagesLock
            If m_SimulationActive = False Then
                ' Before or during step 1 nothing has been written, so the base Close runs without
                ' resetting arguments or raising a data update.
                If m_State = eState.Initialization Or _
                   m_State = eState.ReadDeviceVariableInfoStep1 Then
                    MyBase.Close()
                    Return True
                Else
                    If m_ConnectionState = True AndAlso Me.ICommunication IsNot Nothing Then
                        ICommunication.closeConnection()
                    End If

                    ' Clears the simulation-mode flag set in the constructor before the data
                    ' update is raised.
                    If MyBase.FunctionArguments IsNot Nothing AndAlso MyBase.FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) IsNot Nothing Then
                        MyBase.FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                    End If
                    RaiseUpdateDataEvent()
                    MyBase.Close()
                    Return True
                End If
            Else
                If AppEnvironment IsNot Nothing Then
                    'ask user if editing may be closed
                    Res = AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_SIMULATION_STILL_RUNNING), _
                                   Translator.GetEntry(NAME_CAPTION_SIMULATION), _
                                   MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.Question, _
                                   MessageBoxDefaultButton.Button2)

                    ' The default button is No, so only an explicit Yes stops the simulation and
                    ' closes.
                    If Res = DialogResult.Yes Then
                        ' A pending write is answered first, so that the stop can start; the
                        ' connection is closed once the stop is answered too.
                        SimpleHelpFunctions.WaitWhile(Function() m_State = eState.SetSimulationValue Or m_State = eState.StopSimulation)
                        ' The flag is checked again because the awaited write may have changed it;
                        ' StopSimulation returns False unless the state is Ready or
                        ' CommunicationError, and then nothing is awaited.
                        If m_SimulationActive AndAlso StopSimulation() Then
                            SimpleHelpFunctions.WaitWhile(Function() m_State = eState.StopSimulation)
                        End If
                        ' A successful stop has already closed the connection and cleared the
                        ' flag, so this only closes it when the stop failed or was not started.
                        If m_ConnectionState AndAlso Not (ICommunication Is Nothing) Then
                            ICommunication.closeConnection()
                        End If

                        If Not (MyBase.FunctionArguments Is Nothing) Then
                            If Not (MyBase.FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) Is Nothing) Then
                                MyBase.FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                            End If
                        End If
                        RaiseUpdateDataEvent()

                        MyBase.Close()
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' Without an application environment no question can be asked, so the control
                    ' closes with the simulation still active.
                    MyBase.Close()
                    Return True
                End If
            End If
        End SyncLock
    End Function

#End Region

#Region "class events"

    ''' <summary>
    ''' Raised by ChangeState and MyInitialize; derived classes handle it to follow the state
    ''' machine.
    ''' </summary>
    Protected Event StateChanged(ByVal a_sender As Object, ByVal a_NewState As eState)

#End Region

#Region "properties"

    ''' <summary>
    ''' Value of the argument at PARAM_DEVICE_TYPE_INDEX, refreshed when step 1 completes.
    ''' </summary>
    Friend ReadOnly Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
    End Property

    'returns the unitcode of the tansducer limits and the simulation value 
    Friend ReadOnly Property UnitCode() As Integer
        Get
            Return m_UnitCode
        End Get
    End Property

    ''' <summary>
    ''' Classification from the read; -1 until a read succeeds and again after one fails.
    ''' </summary>
    Friend ReadOnly Property UnitClass() As Integer
        Get
            Return m_UnitClass
        End Get
    End Property

    'returns the Upper Transducer Limit of the tansducer limits 
    Friend ReadOnly Property UpperTransducerLimit() As Double
        Get
            Return m_UpperTransducerLimit
        End Get
    End Property

    'returns the Lower Transducer Limit of the tansducer limits 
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

    ''' <summary>
    ''' Current state, which decides whether SetSimulationValue and StopSimulation accept a request.
    ''' </summary>
    Friend ReadOnly Property SimulationState() As eState
        Get
            Return m_State
        End Get
    End Property

#End Region

#Region "wrapper communication events"

    'Wrapper events from CJaldetoAuxPrivateGUI

    'reread the parameters when the instance receives a PropertyChanged Event
    Private Sub CSimulationBase_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' Runs after each data update: losing communication moves to WaitingForConnection, and
        ' only a change back from Nothing restarts the read, so updates while connected start
        ' nothing.
        If (AppEnvironment.Communication Is Nothing) Then
            m_Communication = Nothing
            'Communication is not available anymore, start the connection sequence
            ChangeState(eState.WaitingForConnection)
        Else
            If m_Communication Is Nothing Then
                'Communication is available again refetch the data
                m_Communication = AppEnvironment.Communication
                ReadDeviceVariableInfo_Step1()
            End If
        End If
    End Sub

    'Wrapper events from CJaldetoAuxPrivateGUIComm

    Private Sub CSimulationBase_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' Dispatches a successful transaction by the state set when it began; events in any other
        ' state are ignored.
        Select Case m_State
            Case eState.ReadDeviceVariableInfoStep1
                m_DeviceType = MyBase.FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue
                ' Assigned directly, so no StateChanged is raised for step 2; it is set before
                ' step 2 runs so that the completion of its read reaches
                ' ReadDeviceVariableInfo_End(True).
                m_State = eState.ReadDeviceVariableInfoStep2
                ReadDeviceVariableInfo_Step2()

            Case eState.ReadDeviceVariableInfoStep2
                ReadDeviceVariableInfo_End(True)
            Case eState.SetSimulationValue
                SetSimulation_End(True)
            Case eState.StopSimulation
                StopSimulation_End(True)
        End Select
    End Sub

    ''' <summary>
    ''' Stores the diagnostics before dispatching so GetLastError can report them later; only the
    ''' first response code element is kept, and an empty array leaves the previous code in place.
    ''' </summary>
    Private Sub CSimulationBase_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        'set diagnostical commObject texts
        m_CommState = m_State
        m_CommItem = a_args.Item
        If a_args.ResponseCode.Length > 0 Then
            m_ResponseCode = a_args.ResponseCode(0)
        End If
        m_ResponseCodeText = a_args.ResponseCodeText

        Select Case m_State
            Case eState.ReadDeviceVariableInfoStep1
                ReadDeviceVariableInfo_End(False)
            Case eState.ReadDeviceVariableInfoStep2
                ReadDeviceVariableInfo_End(False)
            Case eState.SetSimulationValue
                SetSimulation_End(False)
            Case eState.StopSimulation
                StopSimulation_End(False)
        End Select
    End Sub

#End Region

#Region "Thread safe collection"

    ''' <summary>
    ''' Lock object for Close, created by the field initializer and used only there.
    ''' </summary>
    Private messagesLock As Object = New Object

#End Region

End Class
