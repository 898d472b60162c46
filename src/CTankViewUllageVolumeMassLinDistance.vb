Imports IKS.DTM

Public Class CTankViewUllageVolumeMassLinDistance
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ' Constantes
    Private Const SUPPRESS_FRAME_MESSAGES_INDEX As Integer = 0
    Private Const PARAM_GUID_INDEX As Integer = 1
    Private Const DEVICE_UNIT_INDEX As Integer = 2
    Private Const DEVICE_UNIT_EDIT_INDEX As Integer = 3
    Private Const DEVICE_STATUS_INDEX As Integer = 4
    Private Const DEVICE_VALUE_INDEX As Integer = 5
    Private Const SELECT_CONVERSION_INDEX As Integer = 6
    Private Const CONVERSION_VALID_INDEX As Integer = 7
    Private Const CONVERSION_VALUE_PAIRS_IN_USE_INDEX As Integer = 8
    Private Const CONFIGURATION_CHANGE_COUNTER_INDEX As Integer = 9
    Private Const CONVERSION_TYPE_OF_THIS_GUI_INDEX As Integer = 10
    Private Const DEVICE_TYPE As Integer = 11
    Private Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4
    Private Const KEY_COMMUNICATION_CONVERSION_TABLE_START As String = "COM_READ_START"
    Private Const CONVERSION_LENGTH_UNIT_INDEX As Integer = 1
    Private Const CONVERSION_LENGTH_VALUE_INDEX As Integer = 2
    Private Const CONVERSION_CONVERSION_UNIT_INDEX As Integer = 3
    Private Const CONVERSION_CONVERSION_VALUE_INDEX As Integer = 4
    Private Const COMM_ERROR_RETRY_TIMER_INTERVAL As Integer = 3000
	Private Const DICTIONARY_ENTRY_STATUS As String = "TXT_MEASUREMENT_STATUS"
    ' Flags
    Private ComCreated As Boolean
    ' Timer
    Private WithEvents m_CommErrorRetryTimer As New System.Timers.Timer(COMM_ERROR_RETRY_TIMER_INTERVAL)
    ' Tank visualization class
    Private m_TankVisualization As CMeasurementTankVisualization = Nothing
    ' state of the function
    Private m_CurrentState As eState
    ' own features
    Private m_ConversionTypeOfThisFunction As Integer = 0
    Private m_MaxDeviceValue As Double = 0.0
    ''' <summary>
    ''' -1 never matches a device counter on the first pass, so the conversion table is read at
    ''' least once.
    ''' </summary>
    Private m_ConfigurationChangeCounterValue As Integer = -1
    ' own locks
    Private messagesLock As Object = New Object


    ' Type definitions
    Private Enum eState
        ' Init
        ReadMeasurementValues_Step1 = 0
        ReadMeasurementValues_Step2 = 1
        ReadMeasurementValues_Step3 = 2
        WaitingForDataModelUpdate = 3
        CommunicationDisturbed = 4
    End Enum


    ''' <summary>
    ''' Constructor for the class in design mode
    ''' </summary>
    Public Sub New()

        ' The sub class can not be instantiated in design mode because it is zero initialized.
        ' In design mode a single instance can be constructed.

        Call MyBase.New()

        ComCreated = False

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call myInitialize()

    End Sub

    ''' <summary>
    ''' Constructor for the class
    ''' </summary>
    ''' <param name="a_args">Arguments of the function</param>
    Public Sub New(ByVal a_args() As PrivateFunctions.IFunctionArgument, ByVal a_env As PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        ComCreated = False

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call myInitialize()

        ' Argument 0 (SUPPRESS_FRAME_MESSAGES_INDEX) stays 1 while the panel is open. Close sets
        ' it back to 0 and raises an update.
        a_args(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 1

        ' Initialize the translator
        MyBase.Translator.AddDictionaryFile("DTMFunctions")
        MyBase.Translator.AddDictionaryFile("DTMDataModel")

        ' Set the caption of the function ( = HART menu text)
        Call Me.SetLanguage(MyBase.AppEnvironment.Language)

        ' Set the positions of the controls
        Call Me.SetControlPositions()
    End Sub

    ''' <summary>
    ''' Initialize the class
    ''' </summary>
    Public Sub myInitialize()

        ' Initialize the own features
        Me.m_ConversionTypeOfThisFunction = MyBase.FunctionArguments(CONVERSION_TYPE_OF_THIS_GUI_INDEX).IntValue
        ' Tank visualization class
        Me.m_TankVisualization = New CMeasurementTankVisualization(4, MyBase.FunctionArguments(DEVICE_TYPE).IntValue)

        ' add the tank visualization control to this control
        Call Me.Controls.Add(Me.m_TankVisualization)

        ' Without a communication interface, for example in design mode, the panel goes straight
        ' into retry mode.
        If (MyBase.ICommunication IsNot Nothing) And (Not ComCreated) Then
            Call MyBase.ICommunication.openConnection(PrivateFunctions.TValidateType.eVTOnlyOnline)
            ComCreated = True
            Call Me.ReadValuesStep1()
        Else
            Call PerformTimer()
        End If

    End Sub

    ''' <summary>
    ''' Set the language of the texts
    ''' </summary>
    ''' <param name="a_strLanguage">language key</param>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        ' Base language class
        Call MyBase.SetLanguage(a_strLanguage)

        If (Me.m_TankVisualization IsNot Nothing) Then
            ' Argument 5 is the measured value; its name becomes the label text.
            Call Me.m_TankVisualization.SetLevelOrDistanceLabelText(MyBase.FunctionArguments(DEVICE_VALUE_INDEX).Name & ":")
            Call Me.m_TankVisualization.SetStatusText(MyBase.Translator.GetEntry(DICTIONARY_ENTRY_STATUS))
        End If

    End Sub

    ''' <summary>       
    ''' Close the instance of the function and close the communication
    ''' </summary>
    ''' <returns>true</returns>
    Public Overrides Function Close() As Boolean

        ' The retry timer is stopped before communication is aborted and closed, so no retry
        ' starts new reads during closing. Abort and close only run if a connection was opened.
        SyncLock messagesLock
            If (Me.m_CommErrorRetryTimer IsNot Nothing) Then
                Call Me.m_CommErrorRetryTimer.Stop()
            End If
            If ComCreated Then
                If MyBase.ICommunication IsNot Nothing Then
                    Call MyBase.ICommunication.abortAllAsync()
                End If
                If MyBase.ICommunication IsNot Nothing Then
                    Call MyBase.ICommunication.closeConnection()
                End If
                ComCreated = False
            End If
            If (MyBase.FunctionArguments IsNot Nothing) AndAlso (MyBase.FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX) IsNot Nothing) Then
                MyBase.FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 0
                Call Me.RaiseUpdateDataEvent()
            End If
        End SyncLock

        MyBase.Close()
        Return True

    End Function

    ''' <summary>
    ''' Update the GUI
    ''' </summary>
    Private Sub UpdateGUI()

        ' name of the measurement value
        Dim strName As String = MyBase.FunctionArguments(DEVICE_UNIT_INDEX).DisplayValue

        ' units
        Dim strUnit As String = MyBase.FunctionArguments(DEVICE_UNIT_EDIT_INDEX).Value


        ' get status
        Dim strStatus As String = MyBase.FunctionArguments(DEVICE_STATUS_INDEX).DisplayValue
        ' get measurement value
        Dim dMeasurementValue As Double = MyBase.FunctionArguments(DEVICE_VALUE_INDEX).DoubleValue

        Dim dPercentFilling As Double = 0.0

        ' A zero maximum means no usable table has been read. The fill is then 0 % instead of a
        ' division by zero. For example, a value of 3.5 with a maximum of 14 gives 25 %.
        If (Me.m_MaxDeviceValue <> 0) Then

            ' calculate the percentage value
            dPercentFilling = dMeasurementValue / Me.m_MaxDeviceValue * 100

        Else

            dPercentFilling = 0

        End If

        ' update tank
        Call Me.m_TankVisualization.UpdateTankGraphicLevelOrDistance(dPercentFilling, dMeasurementValue, 0, strName, strUnit)
        ' update the status value
        Call Me.m_TankVisualization.SetStatus(strStatus)

    End Sub

    ''' <summary>
    ''' Set positions of the GUI controls in the panel
    ''' </summary>
    Private Sub SetControlPositions()

        ' check if the control is available
        If Me.m_TankVisualization IsNot Nothing Then

            Dim intPos As Integer
            Dim myIntWidth As Integer = Me.Width

            ' The panel never centres on less than the scroll minimum width. For example, a width
            ' of 296 and a tank 200 wide put the tank at x = 48.
            If (Me.Width < Me.AutoScrollMinSize.Width) Then
                myIntWidth = Me.AutoScrollMinSize.Width
            End If

            intPos = CInt(myIntWidth / 2 - Me.m_TankVisualization.Width / 2)

            Me.m_TankVisualization.Location = New Point(intPos, Me.m_TankVisualization.Location.Y)

        End If

    End Sub

    ''' <summary>
    ''' This puts the panel into retry mode: the status shows "---" and a new attempt is made every
    ''' COMM_ERROR_RETRY_TIMER_INTERVAL (3000) ms.
    ''' </summary>
    Private Sub PerformTimer()
        m_CurrentState = eState.CommunicationDisturbed
        m_TankVisualization.SetStatus("---")
        m_CommErrorRetryTimer.Start()
    End Sub

    Private Delegate Sub DelTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

    Private Sub m_CommErrorRetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommErrorRetryTimer.Elapsed

        Try
            m_CommErrorRetryTimer.Stop()

            ' System.Timers.Timer raises Elapsed on a pool thread. The handler therefore re-enters
            ' itself on the UI thread through Invoke. The timer was stopped first, so it only runs
            ' again through PerformTimer.
            If Me.InvokeRequired Then
                Me.Invoke(New DelTimerElapsed(AddressOf m_CommErrorRetryTimer_Elapsed), sender, e)
            Else
                If (MyBase.ICommunication IsNot Nothing) Then
                    If Not ComCreated Then
                        Call MyBase.ICommunication.openConnection(PrivateFunctions.TValidateType.eVTOnlyOnline)
                        ComCreated = True
                    End If
                    ' Only a disturbed state restarts reading, so a read cycle already in progress
                    ' is not started twice.
                    If (m_CurrentState = eState.CommunicationDisturbed) Then
                        'Reset the counter because update measurement value will first read the configuration change counter
                        Me.m_ConfigurationChangeCounterValue = -1
                        Call Me.ReadValuesStep1()
                    End If
                Else
                    Call PerformTimer()
                End If
            End If

        Catch ex As Exception
            ' A failed attempt on the UI thread schedules the next retry.
            If (Not Me.InvokeRequired) AndAlso (Not Me.IsDisposed) Then
                Call PerformTimer()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Resize this control
    ''' </summary>
    ''' <param name="sender">sender object</param>
    ''' <param name="e">event data</param>
    Private Sub CTankViewUllageVolumeMassLinDistance_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize

        ' set control positions
        Call Me.SetControlPositions()

    End Sub

    ''' <summary>
    ''' after updating the data model
    ''' </summary>
    Private Sub CTankViewUllageVolumeMassLinDistance_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        ' Set language strings
        Call Me.SetLanguage(Me.m_AppEnvironment.Language)

        ' update GUI
        Call Me.UpdateGUI()

        ' Waiting for guid update because of configuration change?
        If (m_CurrentState = eState.WaitingForDataModelUpdate) Then
            ' Finishing a data model update in the waiting state closes the read cycle and starts
            ' the next one.
            If MyBase.ICommunication IsNot Nothing Then
                m_CurrentState = eState.ReadMeasurementValues_Step1
                Call ReadValuesStep1()
            Else
                Call PerformTimer()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Read the communication
    ''' </summary>
    Private Sub ReadValuesStep1()

        m_CurrentState = eState.ReadMeasurementValues_Step1

        ' Step 1 reads the value, change counter, conversion selection, valid flag, status and
        ' device type. Step 2 relies on the counter read here.
        Dim arrList(5) As PrivateFunctions.IFunctionArgument
        arrList(0) = MyBase.FunctionArguments(DEVICE_VALUE_INDEX)
        arrList(1) = MyBase.FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX)
        arrList(2) = MyBase.FunctionArguments(SELECT_CONVERSION_INDEX)
        arrList(3) = MyBase.FunctionArguments(CONVERSION_VALID_INDEX)
        arrList(4) = MyBase.FunctionArguments(DEVICE_STATUS_INDEX)
        arrList(5) = MyBase.FunctionArguments(DEVICE_TYPE)

        Call ReadFromDevice(arrList)

    End Sub

    ''' <summary>
    ''' Read the communication
    ''' </summary>
    Private Sub ReadValuesStep2()

        m_CurrentState = eState.ReadMeasurementValues_Step2

        ' Step 2 reads the unit and the number of pairs in use. ReadValuesStep3 needs that count
        ' to locate the last pair.
        Dim arrList(1) As PrivateFunctions.IFunctionArgument
        arrList(0) = MyBase.FunctionArguments(DEVICE_UNIT_INDEX)
        arrList(1) = MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX)
        Call ReadFromDevice(arrList)

    End Sub

    Private Sub ReadValuesStep3()
        ' read own limits
        Dim iArgIndex As Integer
        m_CurrentState = eState.ReadMeasurementValues_Step3

        ' Search the Index of the first argument with the communication index
        iArgIndex = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)

        Dim arrList(3) As PrivateFunctions.IFunctionArgument
        ' The four table reads address the last value pair in use. Each pair takes
        ' SIZE_OF_COMMUNICATION_READ_BLOCK arguments after the COM_READ_START marker, at offsets 1
        ' to 4. For example, a marker at 20 with 3 pairs gives indices 29 to 32. A pair count of 0
        ' would point at or before the marker, so step 2 only comes here with 2 or more pairs.
        arrList(0) = MyBase.FunctionArguments(iArgIndex + CONVERSION_LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        arrList(1) = MyBase.FunctionArguments(iArgIndex + CONVERSION_LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        arrList(2) = MyBase.FunctionArguments(iArgIndex + CONVERSION_CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        arrList(3) = MyBase.FunctionArguments(iArgIndex + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        Call ReadFromDevice(arrList)

    End Sub


    ''' <summary>
    ''' Handler for data transfer finished 
    ''' </summary>
    Private Sub CTankViewUllageVolumeMassLinDistance_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        ' Communication events can still arrive while the control is being disposed. They are
        ' ignored then.
        If (Not Me.Disposing) And (Not Me.IsDisposed) Then

            Select Case Me.m_CurrentState

                ' A counter equal to the stored one means the configuration is unchanged. Only the
                ' measured values are refreshed and the table read is skipped. The stored value is
                ' -1 at start and after a retry, so those passes always read the table.
                Case eState.ReadMeasurementValues_Step1

                    ' is the configuration change counter the same as our basic one
                    If MyBase.FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX).IntValue = Me.m_ConfigurationChangeCounterValue Then
                        ' change the guid so that the GUI gets updated
                        MyBase.FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid.ToString
                        ' A new GUID in PARAM_GUID_INDEX makes the data model report a change. The
                        ' resulting UpdateDataToExternalControlFinished starts step 1 again, which
                        ' keeps the values polled.
                        Me.m_CurrentState = eState.WaitingForDataModelUpdate
                        Call Me.RaiseUpdateDataEvent()
                    Else
                        ' update the basic one
                        Me.m_ConfigurationChangeCounterValue = MyBase.FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX).IntValue
                        Call ReadValuesStep2()
                    End If

                    If (Me.m_TankVisualization IsNot Nothing) Then
                        ' The device type is read in step 1, so it is refreshed on every cycle.
                        Me.m_TankVisualization.DeviceType = MyBase.FunctionArguments(DEVICE_TYPE).IntValue
                    End If

                ' The table is only used with at least 2 pairs, the valid flag equal to 1, and the
                ' selected conversion equal to this panel's conversion type. Otherwise the panel
                ' shows "---" and retries.
                Case eState.ReadMeasurementValues_Step2
                    ' Are more than 1 values for conversion used and are the conversion values valid?
                    If ((MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue >= 2) And (MyBase.FunctionArguments(CONVERSION_VALID_INDEX).IntValue = 1) And (MyBase.FunctionArguments(SELECT_CONVERSION_INDEX).IntValue = Me.m_ConversionTypeOfThisFunction)) Then
                        ' read level limits, but it's necessary to wait till the communication is free
                        Me.m_CurrentState = eState.ReadMeasurementValues_Step3
                        Call ReadValuesStep3()
                    Else
                        'conversion values are not valid or the pressure signal can't be used
                        ' change the guid so that the GUI gets updated
                        MyBase.FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid.ToString
                        Call PerformTimer()
                        Me.m_TankVisualization.SetStatus("---")
                        Call Me.RaiseUpdateDataEvent()
                    End If

                Case eState.ReadMeasurementValues_Step3
                    ' change the guid so that the GUI gets updated
                    MyBase.FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid.ToString
                    ' The upper range comes from offset 4 (the conversion value) of the same last
                    ' pair that ReadValuesStep3 read. Keep both formulas in step.
                    Me.m_CurrentState = eState.WaitingForDataModelUpdate
                    'find read conversion table start
                    Dim iArgIndex As Integer = SimpleHelpFunctions.ArgIndex(MyBase.FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)
                    ' we need the upper range Value
                    Me.m_MaxDeviceValue = MyBase.FunctionArguments(iArgIndex + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (MyBase.FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1)).DoubleValue
                    Call Me.RaiseUpdateDataEvent()

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Handler for data transfer finished with error
    ''' </summary>
    ''' <param name="a_args">communication event args</param>
    Private Sub CTankViewUllageVolumeMassLinDistance_CommTransactionsFinishedWithError(ByVal a_args As PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError

        ' After an error, the retry resets the stored counter so that the next pass reads the
        ' table again.
        Me.m_CurrentState = eState.CommunicationDisturbed

        Call PerformTimer()

        ' update GUI
        Call Me.UpdateGUI()
        Call Me.m_TankVisualization.SetStatus("---")

    End Sub

End Class
