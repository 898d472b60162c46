' Shows a distance measurement as a horizontally centered tank graphic and refreshes it through a
' repeating read cycle against the device. Construction opens the connection and issues a read, or
' starts a 3-second retry timer when no communication object is available. A successful read
' stamps a new GUID into the arguments and raises the update event. When the host reports that
' update finished, the graphic is redrawn and the next read follows, so reads repeat back to back.
' A failed read shows "---" and leaves the retry to the timer, and m_CurrentState decides at each
' step whether a read may be issued.
Imports System
Imports DALNOTEC.HART.DTMFunctions.DistanceConverterClass
Imports JALDETO.Unit_Converter
Imports JALDETO.GUI
Imports MIDETRA.DTM.PrivateFunctions

Public Class CTankViewDistance

#Region "Datamember"

    ''' <summary>
    ''' Positions in the FunctionArguments array; the host must supply the arguments in this order,
    ''' because every read and write below addresses them by these indexes.
    ''' </summary>
    Private Const SUPPRESS_FRAME_MESSAGES_INDEX As Integer = 0
    Private Const PARAM_GUID_INDEX As Integer = 1
    Private Const PARAM_DISTANCE_INDEX As Integer = 2
    Private Const TANK_REFERENCE_OFFSET_INDEX As Integer = 3
    Private Const LENGTH_UNIT_INDEX As Integer = 4
    Private Const LENGTH_UNIT_EDIT_INDEX As Integer = 5
    Private Const TANK_TYPE_INDEX As Integer = 6
    Private Const TANK_HEIGHT_INDEX As Integer = 7
    Private Const STILLING_WELL_HEIGHT_INDEX As Integer = 8 ' Stilling Well Height
    Private Const DISTANCE_PIECE_INDEX As Integer = 9
    Private Const DISTANCE_STATUS_INDEX As Integer = 10
    Private Const SELECT_CONVERSION As Integer = 11
    Private Const CONVERSION_VALID As Integer = 12
    Private Const DEVICE_TYPE As Integer = 13

    ''' <summary>
    ''' Milliseconds between retry attempts.
    ''' </summary>
    Private Const COMM_ERROR_RETRY_TIMER_INTERVAL As Integer = 3000
    Private Const DICTIONARY_ENTRY_STATUS As String = "TXT_MEASUREMENT_STATUS"
    Private Const TANK_TYPE_STILLING_WELL As Integer = 3

    ''' <summary>
    ''' Set once this view has opened the connection, so a retry does not open it again and Close
    ''' only closes a connection it opened.
    ''' </summary>
    Private ComCreated As Boolean = False
    ''' <summary>
    ''' By default System.Timers.Timer raises Elapsed on a worker thread, which is why the handler
    ''' marshals to the UI thread; the handler stops the timer first, so each Start gives one retry.
    ''' </summary>
    Private WithEvents m_CommErrorRetryTimer As New System.Timers.Timer(COMM_ERROR_RETRY_TIMER_INTERVAL)
    Private m_TankVisualization As CMeasurementTankVisualization = Nothing
    ''' <summary>
    ''' Decides whether ReadValues reads and whether a finished host update triggers the next read.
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
        ' Must follow the dictionary registration to get translated texts, and relies on
        ' myInitialize having already created the visualization.
        SetLanguage(AppEnvironment.Language)

        ' Control Positions need to be set after parent DTM knows sizing requirements
        SetControlPositions()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The state is set to Initialize before any read so that ReadValues accepts the first one; the
    ''' visualization takes the device type from the arguments.
    ''' </summary>
    Public Sub myInitialize()
        m_CurrentState = eState.Initialize
        m_TankVisualization = New CMeasurementTankVisualization(eTankType.Distance, FunctionArguments.Item(DEVICE_TYPE).IntValue)
        Controls.Add(m_TankVisualization)

        ' does not need to be invoked thru the main thread because timer resolution is set at 3 seconds
        If Not ICommunication Is Nothing And Not ComCreated Then
            ICommunication.openConnection(TValidateType.validateExternal)
            ComCreated = True
            ReadValues()
        Else
            ' Taken when there is no communication object or the connection is already open.
            PerformTimer()
        End If
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If (Not m_TankVisualization Is Nothing) Then
            ' The label is the distance argument's own Name followed by a colon.
            m_TankVisualization.SetLevelOrDistanceLabelText(FunctionArguments.Item(PARAM_DISTANCE_INDEX).Name & ":")
            m_TankVisualization.SetStatusText(Translator.GetEntry(DICTIONARY_ENTRY_STATUS))
        End If
    End Sub

    Public Overrides Function Close() As Boolean
        m_CommErrorRetryTimer.Stop()
        If Not ICommunication Is Nothing And ComCreated Then
            ' Pending asynchronous requests are aborted before the connection is closed.
            ICommunication.abortAllAsync()
            ICommunication.closeConnection()
            ComCreated = False
        End If
        If Not FunctionArguments.Item(SUPPRESS_FRAME_MESSAGES_INDEX) Is Nothing Then
            ' Clears the flag set in the constructor and passes it to the host through the update
            ' event before the base close.
            FunctionArguments.Item(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 0
            RaiseUpdateDataEvent()
        End If
        MyBase.Close()
        Return True
    End Function

    ''' <summary>
    ''' Redraws from values already in FunctionArguments without touching the device; for example,
    ''' distance 4.0, offset 0.5 and height 10.0 give a level of 3.5 and 35%.
    ''' </summary>
    Private Sub UpdateGUI()
        Dim distance As Double = FunctionArguments(PARAM_DISTANCE_INDEX).DoubleValue
        Dim referenceOffset As Double = FunctionArguments(TANK_REFERENCE_OFFSET_INDEX).DoubleValue
        Dim lengthUnitDisplayText As String = FunctionArguments(LENGTH_UNIT_INDEX).DisplayValue
        Dim lengthUnitEditValue As String = FunctionArguments(LENGTH_UNIT_EDIT_INDEX).Value
        Dim tankType As Integer = FunctionArguments(TANK_TYPE_INDEX).IntValue
        Dim tankHeight As Double = FunctionArguments(TANK_HEIGHT_INDEX).DoubleValue
        Dim stillingWellHeight As Double = FunctionArguments(STILLING_WELL_HEIGHT_INDEX).DoubleValue
        Dim distancePiece As Double = FunctionArguments(DISTANCE_PIECE_INDEX).DoubleValue
        Dim distanceStatus As String = FunctionArguments(DISTANCE_STATUS_INDEX).DisplayValue

        Dim usedTankHeight As Double = tankHeight

        usedTankHeight = tankHeight

        'calculate level and percentage level
        Dim calculatedLevel As Double = distance - referenceOffset
        Dim percentageLevel As Double = 0.0

        ' perform division by zero checking
        If usedTankHeight <> 0.0 Then
            percentageLevel = calculatedLevel / usedTankHeight * 100.0
        Else
            percentageLevel = 0.0
        End If

        ' update the tank
        m_TankVisualization.UpdateTankGraphicLevelOrDistance(percentageLevel, calculatedLevel, referenceOffset, lengthUnitDisplayText, lengthUnitEditValue)

        ' Overwrites any status set earlier, so callers that want "---" must set it after this
        ' call.
        m_TankVisualization.SetStatus(distanceStatus)
    End Sub

    ''' <summary>
    ''' Centers the graphic within the wider of Width and AutoScrollMinSize.Width and keeps its Y;
    ''' width 300 and graphic width 121 give 89.5, which CInt rounds to 90.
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
    ''' Matches the Elapsed handler so that the handler can re-invoke itself on the UI thread.
    ''' </summary>
    Private Delegate Sub DelTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

    Private Sub PerformTimer()
        m_TankVisualization.SetStatus("---")
        m_CommErrorRetryTimer.Start()
    End Sub

    Private Sub m_CommErrorRetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommErrorRetryTimer.Elapsed
        Try
            m_CommErrorRetryTimer.Stop()

            If (InvokeRequired) Then
                ' Runs this same handler synchronously on the UI thread, where InvokeRequired is
                ' false and the other branches apply.
                Invoke(New DelTimerElapsed(AddressOf m_CommErrorRetryTimer_Elapsed), New Object() {sender, e})
            ElseIf Not ICommunication Is Nothing = True Then
                If ComCreated = False Then
                    ICommunication.openConnection(TValidateType.validateExternal)
                    ComCreated = True
                End If
                ' Resetting the state here is what lets a read through after an error left it
                ' CommunicationDisturbed.
                m_CurrentState = eState.ReadMeasurementValues
                ReadValues()
            Else
                PerformTimer()
            End If
        Catch ex As Exception
            ' Retries only on the UI thread and while the control is alive, so a disposed view
            ' stops retrying.
            If Not InvokeRequired AndAlso Not IsDisposed Then
                PerformTimer()
            End If
        End Try
    End Sub

    Private Sub CTankViewDistance_Resize(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles MyBase.Resize
        SetControlPositions()
    End Sub


    ''' <summary>
    ''' Once the host has taken the update, the texts and graphic are refreshed; only while still
    ''' WaitingForDataModelUpdate is the next read started, which keeps the cycle running.
    ''' </summary>
    Private Sub CTankViewDistance_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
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
    ''' Reads nothing while waiting for the host or after an error, which prevents overlapping
    ''' reads.
    ''' </summary>
    Private Sub ReadValues()
        If ((m_CurrentState = eState.Initialize) Or (m_CurrentState = eState.ReadMeasurementValues)) Then
            ReadFromDevice(FunctionArguments)
        End If
    End Sub

    Private Sub CTankViewDistance_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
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

            ' A fresh GUID gives each completed read a distinct value in this argument before the
            ' host is notified.
            FunctionArguments.Item(PARAM_GUID_INDEX).Value = System.Guid.NewGuid.ToString

            m_CurrentState = eState.WaitingForDataModelUpdate

            RaiseUpdateDataEvent()
        End If
    End Sub

    Private Sub CTankViewDistance_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_CurrentState = eState.CommunicationDisturbed

        PerformTimer()

        ' Redraws with the last values held; "---" comes afterwards because UpdateGUI sets the
        ' status from the argument.
        UpdateGUI()

        m_TankVisualization.SetStatus("---")
    End Sub

    ''' <summary>
    ''' Initialize at start, ReadMeasurementValues while reads are allowed,
    ''' WaitingForDataModelUpdate between a finished read and the host update,
    ''' CommunicationDisturbed after a failed read.
    ''' </summary>
    Private Enum eState
        Initialize = 0
        ReadMeasurementValues
        WaitingForDataModelUpdate
        CommunicationDisturbed
    End Enum

#End Region

End Class
