Imports IKS.DTM.PrivateFunctions
Imports System.ComponentModel
Imports System.Timers

Partial Public Class CTankViewSensorValue
  Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "Constants"
  ''' <summary>
  ''' Suppress document messages.
  ''' </summary>
  ''' <remarks></remarks>
  Const SUPPRESS_FRAME_MESSAGES_INDEX As Integer = 0
  ''' <summary>
  ''' Stores the selected TAG.
  ''' </summary>
  ''' <remarks></remarks>
  Const PARAM_GUID_INDEX As Integer = 1
  ''' <summary>
  ''' Distance value.
  ''' </summary>
  ''' <remarks></remarks>
  Const PARAM_DISTANCE_INDEX As Integer = 2
  ''' <summary>
  ''' Distance unit.
  ''' </summary>
  ''' <remarks></remarks>
  Const LENGTH_UNIT_INDEX As Integer = 3
  ''' <summary>
  ''' Length unit edit.
  ''' </summary>
  ''' <remarks></remarks>
  Const LENGTH_UNIT_EDIT_INDEX As Integer = 4
  ''' <summary>
  ''' Tank type.
  ''' </summary>
  ''' <remarks></remarks>
  Const TANK_TYPE_INDEX As Integer = 5
  ''' <summary>
  ''' Tank height.
  ''' </summary>
  ''' <remarks></remarks>
  Const TANK_HEIGHT_INDEX As Integer = 6
  ''' <summary>
  ''' Stilling well height.
  ''' </summary>
  ''' <remarks></remarks>
  Const STILLING_WELL_HEIGHT_INDEX As Integer = 7
  ''' <summary>
  ''' Distance piece.
  ''' </summary>
  ''' <remarks></remarks>
  Const DISTANCE_PIECE_INDEX As Integer = 8
  ''' <summary>
  ''' Level status.
  ''' </summary>
  ''' <remarks></remarks>
  Const LEVEL_STATUS_INDEX As Integer = 9
  ''' <summary>
  ''' Select table of offset conversion ( parameters are passed).
  ''' </summary>
  ''' <remarks></remarks>
  Const SELECT_CONVERSION As Integer = 10
  ''' <summary>
  ''' Shows whether the volume conversion table is valid.
  ''' </summary>
  ''' <remarks></remarks>
  Const CONVERSION_VALID As Integer = 11
  ''' <summary>
  ''' Device Type.
  ''' </summary>
  ''' <remarks></remarks>
  Const DEVICE_TYPE As Integer = 12
  ''' <summary>
  ''' The interval for the communication error timer.
  ''' </summary>
  ''' <remarks></remarks>
  Const COMM_ERROR_RETRY_TIMER_INTERVAL As Integer = 3000

  ''' <summary>
  ''' Identifier for status dictionary entry.
  ''' </summary>
  Const DICTIONARY_ENTRY_STATUS As String = "TXT_MEASUREMENT_STATUS"

  ''' <summary>
  ''' Value for tank type stilling well, should match the value
  ''' in the select control.
  ''' </summary>
  ''' <remarks></remarks>
  Const TANK_TYPE_STILLING_WELL As Integer = 3

  Private Delegate Sub DelTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
#End Region

#Region "Variables"
  Private ComCreated As Boolean = False
  Private WithEvents m_CommErrorRetryTimer As New Timers.Timer(COMM_ERROR_RETRY_TIMER_INTERVAL)
  Private m_TankVisualization As CMeasurementTankVisualization = Nothing
#End Region

#Region "Private enumeration"
  Private Enum eState
    Initialize
    ReadMeasurementValues
    WaitingForDataModelUpdate
    CommunicationDisturbed
  End Enum

  Private m_CurrentState As eState
#End Region

#Region "Construction & Destruction"
  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    myInitialize()

  End Sub


  Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    MyBase.New(a_args, a_env)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    myInitialize()

    ' Frame messages stay suppressed while this control is open; Close sets the value back to 0.
    a_args(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 1

    'Add any initialization after the InitializeComponent() call
    Translator.AddDictionaryFile("DTMFunctions")
    Translator.AddDictionaryFile("DTMDataModel")

    SetLanguage(AppEnvironment.Language)
    SetControlPositions()
  End Sub
#End Region

  Public Sub myInitialize()

    m_CurrentState = eState.Initialize

    m_TankVisualization = New CMeasurementTankVisualization(4, FunctionArguments.Item(DEVICE_TYPE).IntValue)

    Me.Controls.Add(m_TankVisualization)

    ' ComCreated keeps the connection from being opened twice; without a communication interface
    ' the control shows "---" and retries every three seconds.
    If ICommunication IsNot Nothing And ComCreated = False Then
      ICommunication.openConnection(TValidateType.LIVE)
      ComCreated = True
      ReadValues()

    Else
      PerformTimer()
    End If

  End Sub

  Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
    MyBase.SetLanguage(a_strLanguage)
    If Not m_TankVisualization Is Nothing Then
      ' Index 2 is PARAM_DISTANCE_INDEX, so the label shows that argument's name.
      m_TankVisualization.SetLevelOrDistanceLabelText(FunctionArguments.Item(PARAM_DISTANCE_INDEX).Name & ":")
      m_TankVisualization.SetStatusText(Translator.GetEntry(DICTIONARY_ENTRY_STATUS))
    End If
  End Sub

  Public Overrides Function Close() As Boolean

    m_CommErrorRetryTimer.Stop()
    If ICommunication IsNot Nothing And ComCreated = True Then
      ' Pending asynchronous transactions are aborted before the connection is closed.
      ICommunication.abortAllAsync()
      ICommunication.closeConnection()
      ComCreated = False
    End If
    ' The suppression flag is reset and published, also when no connection was opened.
    If Me.FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX) IsNot Nothing Then
      Me.FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 0
      RaiseUpdateDataEvent()
    End If

    MyBase.Close()
    Return True

  End Function

  Private Sub UpdateGUI()

    Dim lDistance As Double = FunctionArguments.Item(PARAM_DISTANCE_INDEX).DoubleValue
    Dim lDistanceUnit As String = FunctionArguments.Item(LENGTH_UNIT_INDEX).DisplayValue
    Dim lDistanceUnitEdit As String = FunctionArguments.Item(LENGTH_UNIT_EDIT_INDEX).Value
    Dim lTankType As Integer = FunctionArguments.Item(TANK_TYPE_INDEX).IntValue
    Dim lTankHeight As Double = FunctionArguments.Item(TANK_HEIGHT_INDEX).DoubleValue
    Dim lStillingWellHeight As Double = FunctionArguments.Item(STILLING_WELL_HEIGHT_INDEX).DoubleValue
    Dim lDistancePiece As Double = FunctionArguments.Item(DISTANCE_PIECE_INDEX).DoubleValue
    Dim lLevelStatus As String = FunctionArguments.Item(LEVEL_STATUS_INDEX).DisplayValue

    Dim lHeight As Double = lTankHeight
    lHeight = lTankHeight

    Dim lLevelOrDistance As Double = lDistance
    Dim lPercentage As Double = 0.0

    If lHeight <> 0 Then
      ' For example, a distance of 2.5 with a tank height of 10 gives 25 percent; a zero height
      ' gives 0 instead of a division by zero.
      lPercentage = lLevelOrDistance / lHeight * 100.0
    Else
      lPercentage = 0.0
    End If

    m_TankVisualization.UpdateTankGraphicLevelOrDistance(lPercentage, lLevelOrDistance, 0.0, lDistanceUnit, lDistanceUnitEdit)
    m_TankVisualization.SetStatus(lLevelStatus)

  End Sub

  Private Sub SetControlPositions()

    'Positioning control when resizing the form.
    If Not m_TankVisualization Is Nothing Then
      Dim lWidth As Integer = Me.Width
      If Me.Width < Me.AutoScrollMinSize.Width Then
        lWidth = Me.AutoScrollMinSize.Width
      End If

      ' The control is centred in the wider of the form and its minimum scroll width, e.g. (296
      ' / 2) - (200 / 2) = 48 for a 200 pixel wide graphic.
      Dim lPositionX As Integer = CInt((lWidth / 2) - m_TankVisualization.Width / 2)
      m_TankVisualization.Location = New Point(lPositionX, m_TankVisualization.Location.Y)
    End If

  End Sub

  Private Sub PerformTimer()

    m_TankVisualization.SetStatus("---")

    m_CommErrorRetryTimer.Start()

  End Sub

  ''' <summary>
  ''' OnElapsed of this Communication error retry timer the communication will be started again reading the measurement values.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub m_CommErrorRetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommErrorRetryTimer.Elapsed

    Try
      ' The timer is stopped first so that it fires once per start, even though AutoReset is left
      ' at its default; PerformTimer starts it again when needed.
      m_CommErrorRetryTimer.Stop()

      ' System.Timers.Timer raises Elapsed on a thread-pool thread, so the handler re-invokes
      ' itself on the UI thread before touching the control or the communication.
      If Me.InvokeRequired Then
        Me.Invoke(New DelTimerElapsed(AddressOf m_CommErrorRetryTimer_Elapsed), sender, e)
      Else
        If ICommunication IsNot Nothing Then
          If ComCreated = False Then
            ICommunication.openConnection(TValidateType.LIVE)
            ComCreated = True
          End If

          ' ReadValues reads only in Initialize or ReadMeasurementValues, so the state must be set
          ' before the call or the retry does nothing.
          m_CurrentState = eState.ReadMeasurementValues
          ReadValues()
        Else
          PerformTimer()
        End If
      End If
    Catch ex As Exception
      If Not Me.InvokeRequired AndAlso Not Me.IsDisposed Then
        PerformTimer()
      End If
    End Try

  End Sub

  Private Sub CTankViewSensorValue_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
    SetControlPositions()
  End Sub

  ''' <summary>
  ''' After all data are updated the data model, gui should be updated; meaning: "Add here update GUI methods.".
  ''' The timers which were stopped, can be started again at this point (If required).
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CTankViewSensorValue_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
    SetLanguage(AppEnvironment.Language)

    UpdateGUI()
    ' The device type is taken again after each data model update, as it may have been read from
    ' the device.
    m_TankVisualization.DeviceType = FunctionArguments.Item(DEVICE_TYPE).IntValue

    If m_CurrentState = eState.WaitingForDataModelUpdate Then

      If ICommunication IsNot Nothing Then
        m_CurrentState = eState.ReadMeasurementValues
        ReadValues()
      Else
        PerformTimer()
      End If

    End If
  End Sub

  ''' <summary>
  ''' Reads the given variables from the instrument.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ReadValues()
    ' In WaitingForDataModelUpdate or CommunicationDisturbed this is a no-op, which keeps a
    ' second read from starting while one cycle is still pending.
    If m_CurrentState = eState.Initialize Or m_CurrentState = eState.ReadMeasurementValues Then
      Me.ReadFromDevice(Me.FunctionArguments)
    End If
  End Sub

  ''' <summary>
  ''' Communication finished successfully, now update the control GUI.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CTankViewSensorValue_CommTransactionsFinished() Handles Me.CommTransactionsFinished

    ' Transactions can finish after the control is closed, so a disposed control is not updated.
    If Not Me.Disposing And Not Me.IsDisposed Then
      Select Case m_CurrentState
        Case eState.Initialize
          m_CurrentState = eState.ReadMeasurementValues
      End Select

      If m_TankVisualization IsNot Nothing Then
        m_TankVisualization.DeviceType = FunctionArguments.Item(DEVICE_TYPE).IntValue
      End If

      ' A new GUID is written after every completed read, so this argument changes on each
      ' cycle.
      FunctionArguments(PARAM_GUID_INDEX).Value = Guid.NewGuid.ToString

      ' Set before RaiseUpdateDataEvent so the UpdateDataToExternalControlFinished handler
      ' starts the next read; this closes the polling loop read, data model update, read.
      m_CurrentState = eState.WaitingForDataModelUpdate
      RaiseUpdateDataEvent()
    End If
  End Sub

  ''' <summary>
  ''' The communication finished with an error, so we need to set a time to call again.
  ''' </summary>
  ''' <param name="a_args"></param>
  ''' <remarks></remarks>
  Private Sub CTankViewSensorValue_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
    ' No handler resumes reading from CommunicationDisturbed; only the retry timer leaves this
    ' state.
    m_CurrentState = eState.CommunicationDisturbed
    PerformTimer()

    ' UpdateGUI writes the device status, so "---" must be set after it to stay visible.
    UpdateGUI()
    m_TankVisualization.SetStatus("---")
  End Sub
End Class
