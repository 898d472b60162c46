' Drives a simulated value for one device variable through a small state machine kept in m_State.
' The argument constructor first reads the variable's unit, classification, properties, device
' type and tank limits from the device. The base class's finish and error events are routed by the
' current state to the matching _End method. Once Ready, SetSimulationValue and StopSimulation
' write a five-argument block built by GetSimulationParams; the connection is opened before a
' start and closed after a confirmed stop. Close refuses, or asks the user, while a simulation is
' active, and transaction errors are kept until GetLastError hands them out once.
Imports JALDETO.GUI
Imports MIDETRA.DTM.PrivateFunctions

Partial Class CSimulationBaseCommSensorValue

#Region "Constants"
    ''' <summary>
    ''' Bit tested in the device variable properties to detect a running simulation, and also the
    ''' status value written in every start or stop block.
    ''' </summary>
    Private Const STATUS_MANUAL_FIXED_NOT_LIMITED As Integer = &H80
    ''' <summary>
    ''' Positions in FunctionArguments; code here reaches index 16, so the argument array needs at
    ''' least 17 entries.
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
    Private Const PARAM_READ_UPPER_TRANSDUCER_LIMIT As Integer = 12
    Private Const PARAM_READ_LOWER_TRANSDUCER_LIMIT As Integer = 13
    Private Const SELECT_CONVERSION_INDEX As Integer = 14
    Private Const CONVERSION_VALID_INDEX As Integer = 15
    Private Const PARAM_DEVICE_TYPE_INDEX As Integer = 16
    Protected Const WARNING_TEXT As Integer = 17

    ''' <summary>
    ''' Translator keys for the question Close asks while a simulation is still active.
    ''' </summary>
    Private Const NAME_MESSAGE_SIMULATION_STILL_RUNNING As String = "HARTLib.MSG_SimulationStillRunning"
    Private Const NAME_CAPTION_SIMULATION As String = "HARTLib.CAP_Simulation"

    Private Const TANK_TYPE_STILLING_WELL As Integer = 3

#End Region

#Region "Private media"
    ' Konstruktor
    Public Sub New()
        ' Nothing is read from the device here and the state stays Initialization, so Close on
        ' such an instance only closes the base.
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        a_args(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 1
        MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ShowErrorDlg = False

        ' Without a communication object the form waits, and the update-finished handler starts
        ' the read once one appears.
        If AppEnvironment.Communication Is Nothing Then
            m_Communication = Nothing
            ChangeState(eState.WaitingForConnection)
        Else
            m_Communication = AppEnvironment.Communication
            ReadDeviceVariableInfo_Begin()
        End If

        ' Taken from the arguments at once so DeviceType has a value before the device read
        ' finishes; a successful read overwrites it.
        m_DeviceType = FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue

        ' Reports the current state again after setup, whether that is WaitingForConnection or the
        ' state the read has reached.
        RaiseEvent StateChanged(Me, m_State)
    End Sub
#End Region

#Region "Private"

    Private Sub ReadDeviceVariableInfo_Begin()
        Dim oArgsRead(0) As IFunctionArgument


        ' Upper bound, not length: 9 gives ten slots when both limit flags are 1, one fewer for
        ' each flag that is 0.
        Dim iReadSize As Integer = 9

        If FunctionArguments(PARAM_READ_UPPER_TRANSDUCER_LIMIT).IntValue = 0 Then
            iReadSize = iReadSize - 1
        End If

        If FunctionArguments(PARAM_READ_LOWER_TRANSDUCER_LIMIT).IntValue = 0 Then
            iReadSize = iReadSize - 1
        End If

        Dim oArgsWrite(iReadSize) As IFunctionArgument
        ' The read sends only the device variable number; every other entry is a target the answer
        ' is written into.
        oArgsRead(0) = FunctionArguments(PARAM_DEVICE_VARIABLE)

        oArgsWrite(0) = FunctionArguments(PARAM_UNIT_CODE)

        Dim iIndex As Integer = 1
        oArgsWrite(iIndex) = FunctionArguments(PARAM_TANK_TYPE)
        iIndex = iIndex + 1

        If FunctionArguments(PARAM_READ_UPPER_TRANSDUCER_LIMIT).IntValue = 1 Then
            oArgsWrite(iIndex) = FunctionArguments(PARAM_TANK_HEIGHT)
            iIndex = iIndex + 1
        End If

        oArgsWrite(iIndex) = FunctionArguments(PARAM_STILLWELL_HEIGHT)
        iIndex = iIndex + 1

        If FunctionArguments(PARAM_READ_LOWER_TRANSDUCER_LIMIT).IntValue = 1 Then
            oArgsWrite(iIndex) = FunctionArguments(PARAM_TANK_BOTTOM)
        End If

        ' The last five slots are counted from the end so they line up whatever optional entries
        ' came before. Example with only the lower limit flag set: iReadSize is 8, so slots 0 to 3
        ' are unit, tank type, stillwell height and tank bottom, 4 is device type, and 5 to 8 are
        ' classification, properties, conversion select and conversion valid.
        oArgsWrite(iReadSize - 4) = FunctionArguments(PARAM_DEVICE_TYPE_INDEX)
        oArgsWrite(iReadSize - 3) = FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION)
        oArgsWrite(iReadSize - 2) = FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES)
        oArgsWrite(iReadSize - 1) = FunctionArguments(SELECT_CONVERSION_INDEX)
        oArgsWrite(iReadSize) = FunctionArguments(CONVERSION_VALID_INDEX)

        ' The state is set before the read so the finish handlers route the answer to
        ' ReadDeviceVariableInfo_End.
        ChangeState(eState.ReadDeviceVariableInfo)

        ReadFromDevice(oArgsRead, oArgsWrite)
    End Sub

    Private Sub ReadDeviceVariableInfo_End(ByVal a_Success As Boolean)
        If a_Success Then
            m_UnitCode = FunctionArguments(PARAM_UNIT_CODE).IntValue
            m_UnitClass = FunctionArguments(PARAM_DEVICE_VARIABLE_CLASSIFICATION).IntValue
            ' Tank bottom and tank height are taken as the limits whatever the read flags
            ' requested.
            m_LowerTransducerLimit = FunctionArguments(PARAM_TANK_BOTTOM).DoubleValue
            m_DeviceType = FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue

            m_UpperTransducerLimit = FunctionArguments(PARAM_TANK_HEIGHT).DoubleValue

            ' Example: properties 0x81 masked with 0x80 gives 0x80, so a simulation already
            ' running on the device is picked up; 0x01 gives 0 and counts as inactive.
            If (FunctionArguments(PARAM_DEVICE_VARIABLE_PROPERTIES).IntValue And STATUS_MANUAL_FIXED_NOT_LIMITED) = STATUS_MANUAL_FIXED_NOT_LIMITED Then
                m_SimulationActive = True
            Else
                m_SimulationActive = False
            End If

            ' Cleared so the update-finished handler does not start another read.
            m_StopCom = False

            RaiseUpdateDataEvent()
            ChangeState(eState.Ready)
        Else
            m_UnitCode = -1
            m_UnitClass = -1
            m_UpperTransducerLimit = 0
            m_LowerTransducerLimit = 0
            m_SimulationActive = False
            ChangeState(eState.InitializationFailed)

            ' Set after the failed state so the next update-finished event may restart the read
            ' when a communication object turns up.
            m_StopCom = True

            RaiseUpdateDataEvent()
        End If
    End Sub

#Region "Helper functions"

    ''' <summary>
    ''' Every state change goes through here so listeners see each transition in order.
    ''' </summary>
    Private Sub ChangeState(ByVal a_NewState As eState)
        m_State = a_NewState
        RaiseEvent StateChanged(Me, m_State)
    End Sub

    ' GetSimulationParams wird aufgerufen, wenn eine neue Simulation gesetzt werden soll.
    Private Function GetSimulationParams(ByVal a_SimulationValue As Double, ByVal a_SimulationEnabled As Boolean) As IFunctionArgument()
        ' Example: a start with value 12.5 fills the block with the device variable, command code
        ' 1, the unit code read at initialisation, 12.5 and status 128; a stop differs only in
        ' command code 0 and value 0.
        Dim oArgsWrite(4) As IFunctionArgument

        ' Um die Simulation zu starten, gilt es folgende Einstellungen vorzunehmem:
        ' Ändern der DEVICE_VARIABLE_VALUE auf irgend einen Wert
        ' Ändern des DEVICE_VARIABLE_STATUS auf Konstante hex 80 bzw. Dezimal 128 Constant for Connstant, not limited

        oArgsWrite(0) = FunctionArguments(PARAM_DEVICE_VARIABLE)
        oArgsWrite(1) = FunctionArguments(PARAM_DEVICE_VARIABLE_CMD_CODE)
        oArgsWrite(2) = FunctionArguments(PARAM_UNIT_CODE)
        oArgsWrite(3) = FunctionArguments(PARAM_DEVICE_VARIABLE_VALUE)
        oArgsWrite(4) = FunctionArguments(PARAM_DEVICE_VARIABLE_STATUS)

        If a_SimulationEnabled Then
            oArgsWrite(1).IntValue = 1
        Else
            oArgsWrite(1).IntValue = 0
        End If

        oArgsWrite(2).IntValue = m_UnitCode
        oArgsWrite(3).DoubleValue = a_SimulationValue
        ' The status is 0x80 for stops as well; only the command code tells start from stop.
        oArgsWrite(4).IntValue = STATUS_MANUAL_FIXED_NOT_LIMITED

        Return oArgsWrite
    End Function


    ' SetSimulation_Begin wird aufgerufen, wenn der Simulationswert geändert wird und auch wenn der erste Simulationswert in der
    ' DTM eingegeben wird.
    Private Sub SetSimulation_Begin(ByVal a_Value As Double)
        Dim oArgsWrite() As IFunctionArgument
        oArgsWrite = GetSimulationParams(a_Value, True)

        ' The result is stored, so a connection opened once is not opened again until a confirmed
        ' stop resets the flag.
        If Not m_ConnectionState Then
            m_ConnectionState = ICommunication.openConnection(TValidateType.VALIDATE_TOPOLOGY_ICONS)
        End If

        ' As with the read, the state must change before the write so the finish handlers call
        ' SetSimulation_End.
        ChangeState(eState.SetSimulationValue)
        WriteToDevice(oArgsWrite)
    End Sub

    Private Sub SetSimulation_End(ByVal a_Success As Boolean)
        If a_Success Then
            ' On failure the simulation flag keeps its previous value and the state becomes
            ' CommunicationError, from which a new attempt is still accepted.
            m_SimulationActive = True
            ChangeState(eState.Ready)
        Else
            ChangeState(eState.CommunicationError)
        End If
    End Sub

    ''' <summary>
    ''' Leaves the connection open; it is closed only after the device confirms the stop.
    ''' </summary>
    Private Sub StopSimulation_Begin()
        Dim oArgsWrite() As IFunctionArgument
        oArgsWrite = GetSimulationParams(0, False)

        ChangeState(eState.StopSimulation)
        WriteToDevice(oArgsWrite)
    End Sub

    Private Sub StopSimulation_End(ByVal a_Success As Boolean)
        If a_Success Then
            m_SimulationActive = False
            ' Clearing the flag makes the next SetSimulation_Begin open the connection again.
            ICommunication.closeConnection()
            m_ConnectionState = False
            ChangeState(eState.Ready)
        Else
            ChangeState(eState.CommunicationError)
        End If
    End Sub

    ''' <summary>
    ''' Returns False when no error is stored, that is all three fields are at their reset values;
    ''' otherwise copies them out and resets them, so each error is handed out once.
    ''' </summary>
    Protected Function GetLastError(ByRef a_CommState As eState, ByRef a_CommItem As String, ByRef a_ResponseCode As Integer, ByRef a_ResponseCodeText As String) As Boolean
        If m_CommItem = String.Empty And m_ResponseCode = -1 And m_ResponseCodeText = String.Empty Then
            Return False
        End If

        a_CommState = m_CommState
        a_CommItem = m_CommItem
        a_ResponseCode = m_ResponseCode
        a_ResponseCodeText = m_ResponseCodeText

        m_CommState = eState.none
        m_CommItem = String.Empty
        m_ResponseCode = -1
        m_ResponseCodeText = String.Empty

        Return True
    End Function

#End Region

#End Region

#Region "Public"

    '   SetSimulationValue should be called if the user wants to set a simulation value for the DeviceVariable.
    '   The return value is true, if the value was accepted (state Ready or CommunicationError).
    Protected Function SetSimulationValue(ByVal a_Value As Double) As Boolean
        ' Only Ready and CommunicationError accept a request; during initialisation, a read or a
        ' pending write it returns False and nothing is sent.
        If ((m_State = eState.Ready) Or (m_State = eState.CommunicationError)) Then
            SetSimulation_Begin(a_Value)

            Return True
        End If

        Return False
    End Function

    Protected Function StopSimulation() As Boolean
        If ((m_State = eState.Ready) Or (m_State = eState.CommunicationError)) Then
            StopSimulation_Begin()

            Return True
        End If

        Return False
    End Function

#End Region

#Region "Protected"
    ''' <summary>
    ''' Returns False only when the user declines to stop a running simulation; every other path
    ''' closes the base and returns True.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        SyncLock messagesLock
            If Not m_SimulationActive Then
                ' Still in Initialization means no read was started, so there is nothing to
                ' release.
                If (m_State = eState.Initialization) Then
                    MyBase.Close()
                    Return True
                Else
                    If m_ConnectionState Then
                        If ICommunication IsNot Nothing Then
                            ICommunication.closeConnection()
                        End If
                    End If
                    ' Guards against arguments not present, as on the parameterless constructor
                    ' path.
                    If FunctionArguments IsNot Nothing AndAlso FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) IsNot Nothing Then
                        FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                    End If

                    RaiseUpdateDataEvent()

                    MyBase.Close()
                    Return True
                End If
            Else
                If AppEnvironment IsNot Nothing Then
                    ' Default button is No, so the simulation and form stay unless the user picks
                    ' Yes.
                    If AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_SIMULATION_STILL_RUNNING), Translator.GetEntry(NAME_CAPTION_SIMULATION), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        ' A pending write is answered first, so that the stop can start; the
                        ' connection is closed once the stop is answered too.
                        SimpleHelpFunctions.WaitWhile(Function() m_State = eState.SetSimulationValue Or m_State = eState.StopSimulation)
                        ' StopSimulation returns False outside Ready and CommunicationError, for
                        ' example after a failed initialisation; then there is no second wait and
                        ' the close goes on.
                        If m_SimulationActive AndAlso StopSimulation() Then
                            SimpleHelpFunctions.WaitWhile(Function() m_State = eState.StopSimulation)
                        End If
                        If m_ConnectionState AndAlso ICommunication IsNot Nothing Then
                            ICommunication.closeConnection()
                        End If
                        If FunctionArguments IsNot Nothing AndAlso FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES) IsNot Nothing Then
                            FunctionArguments(PARAM_SUPPRESS_FRAME_MESSAGES).IntValue = 0
                        End If

                        RaiseUpdateDataEvent()

                        MyBase.Close()
                        Return True
                    Else
                        Return False
                    End If
                Else
                    ' Without an application environment no question can be asked, so the form
                    ' closes without stopping the simulation.
                    MyBase.Close()
                    Return True
                End If
            End If
        End SyncLock
    End Function
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised on every ChangeState and once more at the end of MyInitialize.
    ''' </summary>
    Protected Event StateChanged(ByVal a_sender As Object, ByVal a_NewState As eState)
#End Region

#Region "Public properties"
    Friend ReadOnly Property DeviceType() As Integer
        Get
            Return m_DeviceType
        End Get
    End Property

    ''' <summary>
    ''' UnitCode, UnitClass and both limits hold -1 or 0 until a read succeeds, and again after one
    ''' fails.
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

    ''' <summary>
    ''' True after a successful start or when the properties bit was set at the read; false after a
    ''' confirmed stop or a failed read.
    ''' </summary>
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

#End Region

#Region "Private variables"
    ' Status-Informationen
    Private m_State As eState = eState.Initialization
    Private m_UnitCode As Integer = -1
    Private m_UnitClass As Integer = -1
    Private m_UpperTransducerLimit As Double = 0
    Private m_LowerTransducerLimit As Double = 0
    Private m_SimulationActive As Boolean = False

    Private m_Communication As MIDETRA.DTM.PrivateFunctions.ICommunication = Nothing

    ''' <summary>
    ''' True once openConnection has succeeded; Close uses it to decide whether a connection must be
    ''' closed.
    ''' </summary>
    Private m_ConnectionState As Boolean = False
    Private m_DeviceType As Integer = 0

    ''' <summary>
    ''' Last error as stored by the error handler; the values -1 and empty are what GetLastError
    ''' treats as no error.
    ''' </summary>
    Private m_CommState As eState = eState.none
    Private m_CommItem As String = String.Empty
    Private m_ResponseCode As Integer = -1
    Private m_ResponseCodeText As String = String.Empty

    ''' <summary>
    ''' Raised only by a failed device read and cleared by a successful one.
    ''' </summary>
    Private m_StopCom As Boolean = False

    ''' <summary>
    ''' Held for the whole of Close; no other shown member takes it.
    ''' </summary>
    Private messagesLock As New Object()

#End Region

#Region "Types"
    ''' <summary>
    ''' Initialization is the start value and none marks an empty stored error;
    ''' ReadDeviceVariableInfo, SetSimulationValue and StopSimulation mean a transaction is pending
    ''' and decide which _End method its answer reaches.
    ''' </summary>
    Public Enum eState
        none = 0
        Initialization = 1
        InitializationFailed = 2
        WaitingForConnection = 3
        ReadDeviceVariableInfo = 4
        Ready = 5
        SetSimulationValue = 6
        StopSimulation = 7
        CommunicationError = 8

    End Enum

#End Region

#Region "Event handlers"

    Private Sub CSimulationBase_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Retries only after a failed read, and starts a new read only when m_Communication was
        ' cleared, that is after a pass with no communication object.
        If m_StopCom Then
            If AppEnvironment.Communication Is Nothing Then
                m_Communication = Nothing
                ChangeState(eState.WaitingForConnection)
            Else
                If m_Communication Is Nothing Then
                    m_Communication = AppEnvironment.Communication
                    ReadDeviceVariableInfo_Begin()
                End If
            End If
        End If
    End Sub


    Private Sub CSimulationBase_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' States with no pending transaction, such as Ready, ignore the event.
        Select Case m_State
            Case eState.ReadDeviceVariableInfo
                ReadDeviceVariableInfo_End(True)
            Case eState.SetSimulationValue
                SetSimulation_End(True)
            Case eState.StopSimulation
                StopSimulation_End(True)
            Case eState.Ready
                ' Nothing to do
        End Select
    End Sub

    Private Sub CSimulationBase_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        ' Ausweis über letzen Fehler speichern um diesen später der GUI zugänglich zu machen
        m_CommState = m_State
        ' The state is saved first because the _End call below changes m_State.
        m_CommItem = a_args.Item

        ' Only the first response byte is kept; an empty response leaves the previous code in
        ' place.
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
            Case eState.Ready
                ' Nothing to do
        End Select
    End Sub

#End Region

End Class
