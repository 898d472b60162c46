''' <summary>
''' Shows whether simulation is active for a set of device variables listed in the function
''' arguments, and can stop those simulations one variable at a time. The constructor builds one
''' label row per argument pair and reads every status argument; when that read completes, a status
''' of 128 is shown as active. The stop button runs a state machine driven by
''' CommTransactionsFinished: pick an active variable, read its unit code, write a stop command,
''' re-read its status, and repeat. This continues until no variable reads 128, one stays active for
''' four rounds, or a transaction fails. The button is enabled only while idle, and a connection the
''' sequence opened is closed on reset or Close.
''' </summary>
Public Class CSimulationOverview
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "private constants"

    ''' <summary>
    ''' Marker arguments; the five stop-command arguments follow KEY_STOP_COMMANDS_START at the
    ''' offsets given by the PARAM_ constants below.
    ''' </summary>
    Private Const KEY_STOP_COMMANDS_START As String = "KEY_STOP_COMMANDS_START"
    Private Const KEY_STOP_COMMANDS_END As String = "KEY_STOP_COMMANDS_END"

    'constants for stop commands
    Private Const PARAM_DEVICE_VARIABLE As Integer = 1
    Private Const PARAM_DEVICE_VARIABLE_CMD_CODE As Integer = 2
    Private Const PARAM_UNIT_CODE As Integer = 3
    Private Const PARAM_DEVICE_VARIABLE_VALUE As Integer = 4
    Private Const PARAM_DEVICE_VARIABLE_STATUS As Integer = 5
    Private Const LENGTH_UNIT As Integer = 6
    Private Const VOLUME_UNIT As Integer = 7
    Private Const MASS_UNIT As Integer = 8

    ''' <summary>
    ''' The arguments between these markers must come in pairs, a status argument followed by one
    ''' holding the device variable index, and each pair becomes one row of labels.
    ''' </summary>
    Private Const KEY_PARAMETER_START As String = "KEY_PARAMETER_START"
    Private Const KEY_PARAMETER_END As String = "KEY_PARAMETER_END"
    'constants for parameters controls
    Private Const INDEX_HEADLINE As Integer = 0
    ''' <summary>
    ''' INDEX_HEADLINE and INDEX_BUTTON_TEXT are positions in FunctionArguments whose values are
    ''' dictionary keys for the headline and the button text.
    ''' </summary>
    Private Const INDEX_BUTTON_TEXT As Integer = 1
    ''' <summary>
    ''' Row n is placed at Y = 80 + n * 30, and rows start at n = 1, so the first row sits at 110.
    ''' </summary>
    Private Const PARAMETER_GAP_Y As Integer = 30
    Private Const PARAMETER_START_POSITION_X As Integer = 3
    Private Const PARAMETER_START_POSITION_Y As Integer = 80

    'constants for status text
    Private Const NAME_SIM_ACTIVE As String = "HARTLib.SIM_Active"
    Private Const NAME_SIM_INACTIVE As String = "HARTLib.SIM_Inactive"
    Private Const NAME_SIM_UNKNOWN As String = "Simulation.Unknown"
#End Region

#Region "private types"
    ''' <summary>
    ''' Number of consecutive re-reads in which the closing variable may still read 128 before the
    ''' whole stop sequence ends; the counter below drops back to 0 when a re-read shows the
    ''' variable inactive.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
    Private m_StepsWaitedForFunctionTermination As Integer

    Private m_MyState As MyStateMachine
    ''' <summary>
    ''' InitialParameterReading goes to DoNothing once the first read completes. The stop button
    ''' moves DoNothing to ReadUnitInfo, and each completed transaction then steps ReadUnitInfo to
    ''' StopSimulation to ReReading and back to ReadUnitInfo until ResetStateMashine returns to
    ''' DoNothing.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing
        InitialParameterReading
        ReadUnitInfo
        StopSimulation
        ReReading
    End Enum

    'structure which holds the information about a device variable
    Public Structure DeviceVariableInfo
        Public ParameterLabel As Label
        Public ParameterStatusLabel As Label
        ''' <summary>
        ''' The pair's first argument; after a read its IntValue is the status compared with 128,
        ''' the value treated as simulation active.
        ''' </summary>
        Public FunctionArgument As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' Taken from the pair's second argument and written into the stop-command arguments to
        ''' address this variable.
        ''' </summary>
        Public DeviceVariableIndex As Integer
    End Structure

    'collection which holds the device variables 
    Private m_ParameterCollection As New Collection

    ''' <summary>
    ''' Translated status texts, refreshed on every SetLanguage call.
    ''' </summary>
    Private m_ActiveText As String = ""
    Private m_InactiveText As String = ""
    Private m_UnknownText As String = ""
#End Region

#Region "private member variables"
    ''' <summary>
    ''' 1-based position in m_ParameterCollection of the variable the current stop sequence works
    ''' on; -1 until a sequence picks one.
    ''' </summary>
    Private m_ClosingElementID As Integer = -1
    ''' <summary>
    ''' True only while a connection opened by the stop sequence is open, so ResetStateMashine and
    ''' Close close only that one.
    ''' </summary>
    Private m_CommConOpen As Boolean = False
#End Region

    Public Sub New()
        ' This Call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, _
                    ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        'add translation files
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("HARTLibDictionary")

        ' This Call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myInitialize()

        SetLanguage(AppEnvironment.Language)


        ' dynamically add labels and buttons
        InitializeParameterControls(a_args, a_env)

        'initialize the statemashine
        m_MyState = MyStateMachine.InitialParameterReading
        ' The SetLanguage call above ran while m_MyState still held its default DoNothing and
        ' enabled the button, so it is disabled again for the initial reading.
        ButtonStop.Enabled = False

        'read initial values
        InitialReading()

    End Sub
    Private Sub myInitialize()
        PanelTop.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' update the GUI with translated Help Text
        ButtonStop.Text = Translator.GetEntry(FunctionArguments(INDEX_BUTTON_TEXT).Value)
        LabelHeadline.Text = Translator.GetEntry(FunctionArguments(INDEX_HEADLINE).Value)


        m_ActiveText = Translator.GetEntry(NAME_SIM_ACTIVE)
        m_InactiveText = Translator.GetEntry(NAME_SIM_INACTIVE)
        m_UnknownText = Translator.GetEntry(NAME_SIM_UNKNOWN)

        ' Enabled only while idle; the constructor keeps it disabled until ResetStateMashine ends
        ' the initial reading.
        ButtonStop.Enabled = (m_MyState = MyStateMachine.DoNothing)
    End Sub

    ' resets the statemashine and closes the communication connection
    Private Sub ResetStateMashine()
        'close the communication, when it was openes within this function
        If (m_CommConOpen) Then
            ICommunication.closeConnection()
            m_CommConOpen = False
        End If

        'enable command buttons
        ButtonStop.Enabled = True

        'reset statemashine
        m_MyState = MyStateMachine.DoNothing

    End Sub

    ' dynamically add labels and buttons
    Public Sub InitializeParameterControls(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_START)
        Dim EndIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_END)
        ' Starting at 1 places the first row one gap below PARAMETER_START_POSITION_Y.
        Dim LoopIndex As Integer = 1 ' the label/field index
        'create the read the args and create for each 2 args one line of controls
        For i As Integer = StartIndex + 1 To EndIndex - 1 Step 2

            'add a new headline
            Dim NewLabel As New System.Windows.Forms.Label
            ' Example: the third pair has LoopIndex 3, giving Y = 80 + 3 * 30 = 170; the status
            ' label at X 223 sits beside this 200 wide name label.
            NewLabel.Location = New System.Drawing.Point(PARAMETER_START_POSITION_X, PARAMETER_START_POSITION_Y + LoopIndex * PARAMETER_GAP_Y)
            NewLabel.Name = "LabelHeadline"
            NewLabel.Size = New System.Drawing.Size(200, 16)
            NewLabel.TabIndex = 0
            NewLabel.Text = FunctionArguments(i).Name

            'add a new value
            Dim NewStatusLabel As New System.Windows.Forms.Label
            NewStatusLabel.Location = New System.Drawing.Point(223, PARAMETER_START_POSITION_Y + LoopIndex * PARAMETER_GAP_Y)
            NewStatusLabel.Name = "LabelHeadline"
            NewStatusLabel.Size = New System.Drawing.Size(100, 16)
            NewStatusLabel.TabIndex = 0
            ' Shown until the initial reading completes and replaces it with the active or
            ' inactive text.
            NewStatusLabel.Text = "Unknown"
            NewStatusLabel.BorderStyle = BorderStyle.FixedSingle

            Dim NewDeviceVariable As New DeviceVariableInfo()
            NewDeviceVariable.ParameterLabel = NewLabel
            NewDeviceVariable.ParameterStatusLabel = NewStatusLabel
            NewDeviceVariable.FunctionArgument = FunctionArguments(i)
            NewDeviceVariable.DeviceVariableIndex = FunctionArguments(i + 1).IntValue
            ' Collection.Add boxes a copy of the structure, but the labels inside are references,
            ' so later code can change the shown text through any copy read back from the
            ' collection.
            m_ParameterCollection.Add(NewDeviceVariable)

            Me.Controls.Add(NewLabel)
            Me.Controls.Add(NewStatusLabel)

            LoopIndex += 1

        Next

    End Sub

#Region "initial reading"
    Private Sub InitialReading()

        If m_MyState = MyStateMachine.InitialParameterReading Then  'just to be sure

            Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_START)
            Dim EndIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_END)
            ' Gathers every row's status argument in collection order so that all statuses are
            ' requested in one ReadFromDevice call; with no rows the array is empty.
            Dim FunctionArgumentArray(m_ParameterCollection.Count - 1) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            Dim Index As Integer = 0
            ' Collection items are 1-based, hence 1 To Count, while the array index starts at 0.
            For i As Integer = 1 To m_ParameterCollection.Count
                FunctionArgumentArray(Index) = CType(m_ParameterCollection.Item(i), DeviceVariableInfo).FunctionArgument
                Index += 1
            Next

            ' jetzt die groien PVs abholen
            ReadFromDevice(FunctionArgumentArray)
        End If
    End Sub

#End Region

#Region "reading UnitParameters"
    Private Sub ReadDeviceVariableUnitCodeForSimulationStop()
        If (m_MyState = MyStateMachine.ReadUnitInfo) Then
            Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_START)
            Dim EndIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_END)
            Dim DeviceVariableID As Integer = -1
            For i As Integer = 1 To m_ParameterCollection.Count

                ' Uses status values from the latest reads, and the loop does not stop at a match,
                ' so the last active row wins. Example: if rows 2 and 4 read 128, row 4 is stopped
                ' first and row 2 on a later round once row 4 reads inactive.
                If (CType(m_ParameterCollection.Item(i), DeviceVariableInfo).FunctionArgument.IntValue = 128) Then
                    DeviceVariableID = i
                End If
            Next

            'if there is no Device Variable which is active, simply stop the process
            If (DeviceVariableID = -1) Then
                ' With no active variable the sequence ends here and the state returns to
                ' DoNothing.
                ResetStateMashine()
                ButtonStop.Enabled = True
                Exit Sub
            End If

            'set the identified ID to the class internal variable
            m_ClosingElementID = DeviceVariableID

            'now read the unit code
            Dim StartIndexForStopCommands As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_STOP_COMMANDS_START)

            'open the connection
            If Not (m_CommConOpen) Then
                ' Opened once per sequence; later rounds find m_CommConOpen already True.
                ICommunication.openConnection(MIDETRA.DTM.PrivateFunctions.TValidateType.CommConCheck)
                m_CommConOpen = True
            End If


            Dim FunctionArgumentArray(0) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            ' Stores the chosen variable's index in the shared stop-command argument, which both
            ' this read and the later stop write use.
            FunctionArguments(StartIndexForStopCommands + PARAM_DEVICE_VARIABLE).IntValue = CType(m_ParameterCollection.Item(m_ClosingElementID), DeviceVariableInfo).DeviceVariableIndex
            FunctionArgumentArray(0) = FunctionArguments(StartIndexForStopCommands + PARAM_DEVICE_VARIABLE)

            Dim FunctionArgumentArrayB(0) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            FunctionArgumentArrayB(0) = FunctionArguments(StartIndexForStopCommands + PARAM_UNIT_CODE)

            ' StopSimulation later sends the unit code argument filled here unchanged as
            ' StopArguments(2); completion raises CommTransactionsFinished in state ReadUnitInfo.
            ReadFromDevice(FunctionArgumentArray, FunctionArgumentArrayB)

        End If
    End Sub
#End Region

#Region "stop simulation"
    Private Sub StopSimulation()
        If m_MyState = MyStateMachine.StopSimulation Then

            'stop the simulation and make a re-reading
            Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, KEY_STOP_COMMANDS_START)
            ' The five stop-command arguments at offsets 1 to 5 after the KEY_STOP_COMMANDS_START
            ' marker.
            Dim StopArguments(4) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            StopArguments(0) = Me.FunctionArguments(StartIndex + PARAM_DEVICE_VARIABLE)
            StopArguments(1) = Me.FunctionArguments(StartIndex + PARAM_DEVICE_VARIABLE_CMD_CODE)
            StopArguments(2) = Me.FunctionArguments(StartIndex + PARAM_UNIT_CODE)
            StopArguments(3) = Me.FunctionArguments(StartIndex + PARAM_DEVICE_VARIABLE_VALUE)
            StopArguments(4) = Me.FunctionArguments(StartIndex + PARAM_DEVICE_VARIABLE_STATUS)

            'disable the simulation
            StopArguments(1).IntValue = 0

            ' m_ClosingElementID was set by ReadDeviceVariableUnitCodeForSimulationStop before
            ' this state can be reached.
            StopArguments(0).IntValue = CType(m_ParameterCollection.Item(m_ClosingElementID), DeviceVariableInfo).DeviceVariableIndex
            'StopArguments(2).IntValue -> remains X
            StopArguments(3).DoubleValue = 0
            ' The stop command therefore carries command code 0, value 0 and status 0, with the
            ' unit code just read.
            StopArguments(4).IntValue = 0

            ' Completion raises CommTransactionsFinished in state StopSimulation, which starts the
            ' re-read.
            WriteToDevice(StopArguments)

        End If
    End Sub
#End Region

#Region "Re-reading"
    ''' <summary>
    ''' Reads only the status argument of row a_ID, so only that row's label is refreshed
    ''' afterwards.
    ''' </summary>
    Private Sub ReReading(ByVal a_ID As Integer)
        If m_MyState = MyStateMachine.ReReading Then  'just to be sure

            Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_START)
            Dim EndIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_END)
            Dim FunctionArgumentArray(0) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            FunctionArgumentArray(0) = CType(m_ParameterCollection.Item(a_ID), DeviceVariableInfo).FunctionArgument

            ' jetzt die groien PVs abholen
            ReadFromDevice(FunctionArgumentArray)
        End If

    End Sub

#End Region

#Region "communication events"

    ''' <summary>
    ''' Each completed transaction advances m_MyState and starts the next request, so the stop
    ''' sequence runs as a chain of these events.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished

        'handle events by states
        Select Case m_MyState

            Case MyStateMachine.InitialParameterReading
                'read and set the parameters initially

                Dim StartIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_START)
                Dim EndIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_PARAMETER_END)

                'take over the data of the array into the controls
                For i As Integer = 1 To m_ParameterCollection.Count
                    ' CType unboxes a copy, but ParameterStatusLabel refers to the label on the
                    ' form, so setting its text updates what is shown.
                    Dim deviceVariableInfo As DeviceVariableInfo = CType(m_ParameterCollection.Item(i), DeviceVariableInfo)
                    If (deviceVariableInfo.FunctionArgument.IntValue = 128) Then
                        deviceVariableInfo.ParameterStatusLabel.Text = m_ActiveText
                        deviceVariableInfo.ParameterStatusLabel.BackColor = System.Drawing.Color.LightGreen
                    Else
                        deviceVariableInfo.ParameterStatusLabel.Text = m_InactiveText
                        deviceVariableInfo.ParameterStatusLabel.BackColor = System.Drawing.Color.Transparent
                    End If
                Next

                'reset the state mashine 
                ResetStateMashine()

            Case MyStateMachine.ReadUnitInfo
                'read the unit information of the currently active Device Variable to calculate the stop-command
                m_MyState = MyStateMachine.StopSimulation
                StopSimulation()

            Case MyStateMachine.StopSimulation
                'read the parameters initially

                m_MyState = MyStateMachine.ReReading
                If (m_ClosingElementID <> -1) Then
                    ReReading(m_ClosingElementID)
                End If


            Case MyStateMachine.ReReading
                'read and set the parameters initially

                If (CType(m_ParameterCollection(m_ClosingElementID), DeviceVariableInfo).FunctionArgument.IntValue = 128) Then
                    Dim deviceVariableInfo As DeviceVariableInfo = CType(m_ParameterCollection(m_ClosingElementID), DeviceVariableInfo)
                    deviceVariableInfo.ParameterStatusLabel.Text = m_ActiveText
                    deviceVariableInfo.ParameterStatusLabel.BackColor = System.Drawing.Color.LightGreen
                    ' Example: a variable still reading 128 after each of four stop writes drives
                    ' the count to 1, 2, 3 and then 4, and the sequence ends without trying any
                    ' other variable.
                    m_StepsWaitedForFunctionTermination += 1
                    If (m_StepsWaitedForFunctionTermination >= MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
                        ResetStateMashine()
                        Exit Sub
                    End If
                Else
                    Dim deviceVariableInfo As DeviceVariableInfo = CType(m_ParameterCollection(m_ClosingElementID), DeviceVariableInfo)
                    deviceVariableInfo.ParameterStatusLabel.Text = m_InactiveText
                    deviceVariableInfo.ParameterStatusLabel.BackColor = System.Drawing.Color.Transparent
                    ' A variable that turned inactive resets the count, so the next active
                    ' variable gets four tries of its own.
                    m_StepsWaitedForFunctionTermination = 0
                End If

                ' Look for the next active variable. The cycle ends in
                ' ReadDeviceVariableUnitCodeForSimulationStop once none reads 128, or above
                ' when a variable stays active for too many steps.
                m_MyState = MyStateMachine.ReadUnitInfo
                ReadDeviceVariableUnitCodeForSimulationStop()

        End Select

    End Sub

    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        ' Any failed transaction ends the sequence at whatever step it is in and closes a
        ' connection the sequence opened.
        ButtonStop.Enabled = True
        ResetStateMashine()
    End Sub

#End Region

#Region "buttons"

    Private Sub ButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStop.Click
        ' Clicks while a reading or stop sequence is running are ignored.
        If (m_MyState = MyStateMachine.DoNothing) Then
            ButtonStop.Enabled = False
            m_MyState = MyStateMachine.ReadUnitInfo
            ' Each sequence starts with a fresh retry count.
            m_StepsWaitedForFunctionTermination = 0
            'command buttons disabled, while function lasts
            ButtonStop.Enabled = False
            ReadDeviceVariableUnitCodeForSimulationStop()
        End If

    End Sub

#End Region

    Public Overrides Function Close() As Boolean
        ' Closes a connection left open by an unfinished stop sequence before the base class
        ' closes; the function always returns True.
        If (m_CommConOpen) Then
            ICommunication.closeConnection()
            m_CommConOpen = False
        End If
        MyBase.Close()
        Return True
    End Function

End Class
