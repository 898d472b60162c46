' Shows a level measurement as a centered tank graphic and keeps it current with a continuous read
' cycle. The constructor opens the connection and reads, or falls back to a 3-second retry timer
' when no communication object exists. Each successful read writes a new GUID into the arguments
' and raises the update event. The host's "update finished" event redraws the graphic and, while
' the state is WaitingForDataModelUpdate, starts the next read. After a failed read,
' m_CurrentState blocks reads and shows "---" until the timer resets it and reads again.
Imports System
Imports DALNOTEC.HART.DTMFunctions.DistanceConverterClass
Imports JALDETO.Unit_Converter
Imports JALDETO.GUI
Imports MIDETRA.DTM.PrivateFunctions

Public Class CTankViewLevel

#Region "Datamember"

    ''' <summary>
    ''' Indexes into FunctionArguments; the host's argument list must follow this order, because
    ''' each access below relies on these positions.
    ''' </summary>
    Private Const SUPPRESS_FRAME_MESSAGES_INDEX As Integer = 0
    Private Const PARAM_GUID_INDEX As Integer = 1
    Private Const PARAM_LEVEL_INDEX As Integer = 2
    Private Const TANK_BOTTOM_OFFSET_INDEX As Integer = 3
    Private Const LENGTH_UNIT_INDEX As Integer = 4
    Private Const LENGTH_UNIT_EDIT_INDEX As Integer = 5
    Private Const TANK_TYPE_INDEX As Integer = 6
    Private Const TANK_HEIGHT_INDEX As Integer = 7
    Private Const STILLING_WELL_HEIGHT_INDEX As Integer = 8 ' Stilling Well Height
    Private Const DISTANCE_PIECE_INDEX As Integer = 9
    Private Const LEVEL_STATUS_INDEX As Integer = 10
    Private Const SELECT_CONVERSION As Integer = 11
    Private Const CONVERSION_VALID As Integer = 12
    Private Const DEVICE_TYPE As Integer = 13

    ''' <summary>
    ''' Milliseconds the timer waits before each retry.
    ''' </summary>
    Private Const COMM_ERROR_RETRY_TIMER_INTERVAL As Integer = 3000
    Private Const DICTIONARY_ENTRY_STATUS As String = "TXT_MEASUREMENT_STATUS"
    Private Const TANK_TYPE_STILLING_WELL As Integer = 3

    ''' <summary>
    ''' Records that this view opened the connection, so the retry handler opens it only once and
    ''' Close closes only what was opened.
    ''' </summary>
    Private ComCreated As Boolean = False
    ''' <summary>
    ''' Elapsed fires on a worker thread by default, hence the Invoke in its handler; the handler
    ''' stops the timer immediately, making each Start a single retry.
    ''' </summary>
    Private WithEvents m_CommErrorRetryTimer As New System.Timers.Timer(COMM_ERROR_RETRY_TIMER_INTERVAL)
    Private m_TankVisualization As CMeasurementTankVisualization = Nothing
    ''' <summary>
    ''' Gates ReadValues and decides whether the host's update-finished event starts another read.
    ''' </summary>
    Private m_CurrentState As eState

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        myInitialize()
    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        myInitialize()

        'Signalizes to the DTM focus view, that this ist a correct connected DTM function 
        a_args(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 1
        ' add dictionary files of this library, before retranslate 
        'Instantiate needed Translator dictionaries 
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        ' Needs the dictionaries registered above and the visualization created by myInitialize to
        ' apply translated texts.
        SetLanguage(AppEnvironment.Language)

        ' Control Positions need to be set after parent DTM knows sizing requirements
        SetControlPositions()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Starting in Initialize lets ReadValues issue the first read; the graphic is created for a
    ''' level view with the device type from the arguments.
    ''' </summary>
    Public Sub myInitialize()
        m_CurrentState = eState.Initialize
        m_TankVisualization = New CMeasurementTankVisualization(eTankType.Level, FunctionArguments.Item(DEVICE_TYPE).IntValue)
        Controls.Add(m_TankVisualization)

        ' does not need to be invoked thru the main thread because timer resolution is set at 3 seconds
        If Not ICommunication Is Nothing And Not ComCreated Then
            ICommunication.openConnection(TValidateType.validateExternal)
            ComCreated = True
            ReadValues()
        Else
            ' Used when there is no communication object or the connection is already open.
            PerformTimer()
        End If
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If (Not m_TankVisualization Is Nothing) Then
            ' The label text is the level argument's Name with a colon appended.
            m_TankVisualization.SetLevelOrDistanceLabelText(FunctionArguments.Item(PARAM_LEVEL_INDEX).Name & ":")
            m_TankVisualization.SetStatusText(Translator.GetEntry(DICTIONARY_ENTRY_STATUS))
        End If
    End Sub

    Public Overrides Function Close() As Boolean
        m_CommErrorRetryTimer.Stop()
        If Not ICommunication Is Nothing And ComCreated Then
            ' Outstanding asynchronous requests are cancelled before the connection closes.
            ICommunication.abortAllAsync()
            ICommunication.closeConnection()
            ComCreated = False
        End If
        If Not FunctionArguments.Item(SUPPRESS_FRAME_MESSAGES_INDEX) Is Nothing Then
            ' Resets the flag the constructor set and reports it to the host via the update event
            ' before the base close runs.
            FunctionArguments.Item(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 0
            RaiseUpdateDataEvent()
        End If
        MyBase.Close()
        Return True
    End Function

    ''' <summary>
    ''' Uses only values already in FunctionArguments; for example, level 6.0, bottom offset 1.0 and
    ''' tank height 10.0 give a level of 5.0 and 50%.
    ''' </summary>
    Private Sub UpdateGUI()
        Dim level As Double = FunctionArguments(PARAM_LEVEL_INDEX).DoubleValue
        Dim tankBottomOffset As Double = FunctionArguments(TANK_BOTTOM_OFFSET_INDEX).DoubleValue
        Dim lengthUnitDisplayText As String = FunctionArguments(LENGTH_UNIT_INDEX).DisplayValue
        Dim lengthUnitEditValue As String = FunctionArguments(LENGTH_UNIT_EDIT_INDEX).Value
        Dim tankType As Integer = FunctionArguments(TANK_TYPE_INDEX).IntValue
        Dim tankHeight As Double = FunctionArguments(TANK_HEIGHT_INDEX).DoubleValue
        Dim stillingWellHeight As Double = FunctionArguments(STILLING_WELL_HEIGHT_INDEX).DoubleValue
        Dim distancePiece As Double = FunctionArguments(DISTANCE_PIECE_INDEX).DoubleValue
        Dim levelStatus As String = FunctionArguments(LEVEL_STATUS_INDEX).DisplayValue

        Dim usedTankHeight As Double = tankHeight

        usedTankHeight = tankHeight

        'calculate level and percentage level
        Dim calculatedLevel As Double = level - tankBottomOffset
        Dim percentageLevel As Double = 0.0

        ' perform division by zero checking
        If usedTankHeight <> 0.0 Then
            percentageLevel = calculatedLevel / usedTankHeight * 100.0
        Else
            percentageLevel = 0.0
        End If

        ' update the tank
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(percentageLevel, calculatedLevel, tankBottomOffset, lengthUnitDisplayText, lengthUnitEditValue)

        ' Sets the status from the argument, replacing anything set before this call.
        m_TankVisualization.SetStatus(levelStatus)
    End Sub

    ''' <summary>
    ''' Centers the graphic in the wider of Width and AutoScrollMinSize.Width while keeping its Y;
    ''' width 400 and graphic width 150 give x = 125.
    ''' </summary>
    Private Sub SetControlPositions()
        If Not m_TankVisualization Is Nothing Then
            Dim curWidth As Integer = Width
            Dim xPosition As Integer

            If Width < AutoScrollMinSize.Width Then
                curWidth = AutoScrollMinSize.Width
            End If

            'place the tank visualization in the horizontal center
            xPosition = CInt((curWidth / 2) - (m_TankVisualization.Width / 2))
            m_TankVisualization.Location = New Point(xPosition, m_TankVisualization.Location.Y)
        End If
    End Sub


    ''' <summary>
    ''' Same signature as the Elapsed handler, which lets the handler call itself on the UI thread.
    ''' </summary>
    Private Delegate Sub DelTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

    Private Sub PerformTimer()
        m_TankVisualization.SetStatus("---")
        m_CommErrorRetryTimer.Start()
    End Sub

    Private Sub m_CommErrorRetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommErrorRetryTimer.Elapsed
        Try
            m_CommErrorRetryTimer.Stop()

            ' unsure if timer resolution uses down to millisecond precision.
            If (InvokeRequired) Then
                ' Re-enters this handler synchronously on the UI thread, where the communication
                ' branches run.
                Invoke(New DelTimerElapsed(AddressOf m_CommErrorRetryTimer_Elapsed), New Object() {sender, e})
            ElseIf Not ICommunication Is Nothing = True Then
                If ComCreated = False Then
                    ICommunication.openConnection(TValidateType.validateExternal)
                    ComCreated = True
                End If
                ' Leaves the CommunicationDisturbed state so that ReadValues actually reads.
                m_CurrentState = eState.ReadMeasurementValues
                ReadValues()
            Else
                PerformTimer()
            End If

        Catch ex As Exception
            ' Restarts the timer only from the UI thread and only while the control is not
            ' disposed.
            If Not InvokeRequired AndAlso Not IsDisposed Then
                PerformTimer()
            End If
        End Try
    End Sub

    Private Sub CTankViewLevel_Resize(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles MyBase.Resize
        SetControlPositions()
    End Sub


    ''' <summary>
    ''' After the host consumes the update, the texts and graphic are refreshed; the next read
    ''' starts only from WaitingForDataModelUpdate, so the cycle continues just once per completed
    ''' read.
    ''' </summary>
    Private Sub CTankViewLevel_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        SetLanguage(AppEnvironment.Language)

        UpdateGUI()
        ' read again only if an update occured while this application was not responding
        If (m_CurrentState = eState.WaitingForDataModelUpdate) Then
            If (Not ICommunication Is Nothing) Then
                m_CurrentState = eState.ReadMeasurementValues
                ReadValues()
            Else
                PerformTimer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignores calls while waiting for the host or after an error, so two reads never overlap.
    ''' </summary>
    Private Sub ReadValues()
        If ((m_CurrentState = eState.Initialize) Or (m_CurrentState = eState.ReadMeasurementValues)) Then
            ReadFromDevice(FunctionArguments)
        End If
    End Sub

    Private Sub CTankViewLevel_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        If (Disposing = False And IsDisposed = False) Then
            Select Case m_CurrentState
                Case eState.Initialize
                    m_CurrentState = eState.ReadMeasurementValues

                Case eState.ReadMeasurementValues
                    ' nothing to do -> values will be shown by updating the external control
            End Select

            If (Not m_TankVisualization Is Nothing) Then
                m_TankVisualization.DeviceType = FunctionArguments.Item(DEVICE_TYPE).IntValue
            End If

            ' Writes a new GUID so that each completed read leaves a distinct value in this
            ' argument before the host is notified.
            FunctionArguments.Item(PARAM_GUID_INDEX).Value = System.Guid.NewGuid.ToString

            m_CurrentState = eState.WaitingForDataModelUpdate

            RaiseUpdateDataEvent()
        End If
    End Sub

    Private Sub CTankViewLevel_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_CurrentState = eState.CommunicationDisturbed

        PerformTimer()

        ' Shows the last values held; the "---" status must follow because UpdateGUI sets the
        ' status from the argument.
        UpdateGUI()

        m_TankVisualization.SetStatus("---")
    End Sub

    ''' <summary>
    ''' Initialize at start, ReadMeasurementValues while reads are allowed,
    ''' WaitingForDataModelUpdate between a read and the host update, CommunicationDisturbed after a
    ''' failed read.
    ''' </summary>
    Private Enum eState
        Initialize = 0
        ReadMeasurementValues
        WaitingForDataModelUpdate
        CommunicationDisturbed
    End Enum

#End Region

End Class
