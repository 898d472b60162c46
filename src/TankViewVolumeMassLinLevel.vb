' This file contains the processing of a tank view for level measurement
'
Public Class CTankViewVolumeMassLinLevel
    'observed arguments 
    'Index| Name                                  
    '   0 |suppress frame messages (must be last index)
    '   1 |GUID guid
    '   2 |Device Unit                                             |  PV_unit.engin ro; //selected unit device and display [opDIBuf_PV, Offset:[93]]     EEUnit
    '  ones for edit  
    Const SUPPRESS_FRAME_MESSAGES_INDEX As Integer = 0
    Const PARAM_GUID_INDEX As Integer = 1
    '   3 |Device Unit_edit for display                           | 
    '   4 |Device Status                                           | *TXT_MEASUREMENT_STATUS
    '   5 |Device Value
    '   6 |SelectConversionType_PrimaryVariable selectedUnits      | MeasurementConversion.selectedUnits rw
    '   7 | ConversionTable_PrimaryVariable_valid                  | MeasurementConversion.TableInUse  ro; bool FALSE=valid
    '   8 |SelectValuePairIndex                                    | MeasurementConversion.ConversionTable_index  ro; 1 to ConversionTable_PrimaryVariable_ValuePairsInUse
    '   9 |ConversionTable_PrimaryVariable_ValuePairsInUse        | MeasurementConversion.numberOfValPars  ro; 2, 32
    '  10 |Configuration Change Counter  ro; only counting permanent changes (not temporary changes)

    Const DEVICE_UNIT_INDEX As Integer = 2
    Const DEVICE_UNIT_EDIT_INDEX As Integer = 3
    Const DEVICE_STATUS_INDEX As Integer = 4
    Const DEVICE_VALUE_INDEX As Integer = 5

    '   6 |SelectConversionType_PrimaryVariable value                 | not defined
    '   7 |ConversionTable_PrimaryVariable_valid value                | not defined
    '   8 |SelectValuePairIndex                                            | 1 to ConversionTable_PrimaryVariable_ValuePairsInUse value                | not defined
    '   9 |ConversionTable_PrimaryVariable_ValuePairsInUse        | 2, 32
    '  10 |Configuration Change Counter  ro; only counting permanent changes (not temporary changes)
    Const SELECT_CONVERSION_INDEX As Integer = 6
    Const CONVERSION_VALID_INDEX As Integer = 7
    Const CONVERSION_VALUE_PAIRS_IN_USE_INDEX As Integer = 8
    Const CONFIGURATION_CHANGE_COUNTER_INDEX As Integer = 9

    'New argument for tabla viewer is the information of the conversion type a tank view is bound to
    '   10 |m_conversionTypeOfThisGUI  
    'New argument for tabla viewer is the information of the device type (H9D or H9Z) a tank view is bound to
    ' 11| DeviceType

    Const CONVERSION_TYPE_OF_THIS_GUI_INDEX As Integer = 10
    Const DEVICE_TYPE As Integer = 11

    ''' <summary>
    ''' Each conversion-table value pair takes this many consecutive arguments after the start
    ''' argument: length unit, length value, conversion unit and conversion value. The offsets 1 to
    ''' 4 below pick one of them.
    ''' </summary>
    Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4

    ''' <summary>
    ''' Key used with SimpleHelpFunctions.ArgIndex to find the position of the conversion-table
    ''' start argument. ReadValuesStep3 and the step-3 completion work out their offsets from that
    ''' position.
    ''' </summary>
    Const KEY_COMMUNICATION_CONVERSION_TABLE_START As String = "COM_READ_START"
    Const CONVERSION_LENGTH_UNIT_INDEX As Integer = 1
    Const CONVERSION_LENGTH_VALUE_INDEX As Integer = 2
    Const CONVERSION_CONVERSION_UNIT_INDEX As Integer = 3
    Const CONVERSION_CONVERSION_VALUE_INDEX As Integer = 4

    ' Time between retries if communication port is missing.
    Const COMM_ERROR_RETRY_TIMER_INTERVAL As Integer = 3000

    Const DICTIONARY_ENTRY_STATUS As String = "TXT_MEASUREMENT_STATUS"

    ''' <summary>
    ''' Set once openConnection has been called. It stops the connection being opened a second time,
    ''' and Close only aborts and closes the connection when it is set.
    ''' </summary>
    Dim ComCreated As Boolean = False
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a worker thread, so the handler marshals itself onto
    ''' the GUI thread. The handler stops the timer on each tick, which makes every PerformTimer
    ''' call a single retry after 3000 ms.
    ''' </summary>
    Dim WithEvents m_CommErrorRetryTimer As New System.Timers.Timer(COMM_ERROR_RETRY_TIMER_INTERVAL)

    Dim m_TankVisualization As CMeasurementTankVisualization = Nothing

    ''' <summary>
    ''' Read cycle: Step1 either goes straight to WaitingForDataModelUpdate or goes on to Step2 and
    ''' then Step3. Waiting returns to Step1 once the external control update finishes.
    ''' CommunicationDisturbed waits for the retry timer.
    ''' </summary>
    Private Enum eState
        ReadMeasurementValues_Step1
        ReadMeasurementValues_Step2
        ReadMeasurementValues_Step3
        WaitingForDataModelUpdate
        CommunicationDisturbed
    End Enum

    Dim m_CurrentState As eState
    ''' <summary>
    ''' Conversion type this view is bound to, taken from argument 10. Step 2 only reads the table
    ''' when the device's selected conversion equals it.
    ''' </summary>
    Dim m_ConversionTypeOfThisFunction As Integer = 0
    ''' <summary>
    ''' Conversion value of the last used table pair, read in step 3, and used as 100 % of the tank
    ''' graphic. It stays 0 until a step 3 completes, and 0 makes the graphic show 0 %.
    ''' </summary>
    Dim m_MaxDeviceValue As Double = 0
    ''' <summary>
    ''' Last configuration change counter seen. It starts at -1 and the timer resets it to -1, so
    ''' the next step-1 comparison fails for any other counter value and the table is read again.
    ''' </summary>
    Dim m_ConfigurationChangeCounterValue As Integer = -1

    Dim messagesLock As New Object

    ' Create a new instance of the function
    '-------------------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myInitialize()
    End Sub
    ' Create a new instance of the function with arguments
    '-------------------------------------------------------------------------------------------------
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myInitialize()

        ' Close writes 0 back to this argument and raises an update, so the two writes bracket the
        ' lifetime of the view.
        a_args(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 1 ' Don't suppress frame messages, default is suppressing

        ' Dictionaries must be loaded before SetLanguage, which looks up TXT_MEASUREMENT_STATUS
        ' through the Translator.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        SetLanguage(AppEnvironment.Language)
        SetControlPositions()
    End Sub
    '-------------------------------------------------------------------------------------------------
    Public Sub myInitialize()
        ' myInitialize reads FunctionArguments indexes 10 and 11, so the argument list has to be
        ' available when it runs.
        m_ConversionTypeOfThisFunction = FunctionArguments(CONVERSION_TYPE_OF_THIS_GUI_INDEX).IntValue

        ' The graphic is created for level values, with the device type from argument 11. Step 1
        ' refreshes that device type on every read.
        m_TankVisualization = New CMeasurementTankVisualization(CMeasurementTankVisualization.eMeasurementValueType.Level, FunctionArguments(DEVICE_TYPE).IntValue) 'For Volume it is m_ConversionTypeOfThisFunction
        Me.Controls.Add(m_TankVisualization)


        ' Communication common part
        '-------------------------------------------------------------------------------------------------
        If Not ICommunication Is Nothing And Not ComCreated Then
            ' Opening the connection with full validation starts the read cycle immediately.
            ' Without a communication object the view goes into the disturbed state and retries
            ' every 3 s.
            ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.FULL)
            ComCreated = True
            ReadValuesStep1()
        Else
            PerformTimer()
        End If
    End Sub

    ''' <summary>
    ''' Labels come from the device-value argument's Name plus a colon and from the translated
    ''' status entry. The Nothing check leaves them alone until myInitialize has created the
    ''' visualization.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If Not m_TankVisualization Is Nothing Then
            m_TankVisualization.SetLevelOrDistanceLabelText(FunctionArguments(DEVICE_VALUE_INDEX).Name + ":")
            m_TankVisualization.SetStatusText(Translator.GetEntry(DICTIONARY_ENTRY_STATUS))
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------
    Public Overrides Function Close() As Boolean
        ' Serializes Close. The timer is stopped first so no later tick reopens the connection
        ' while it is being closed.
        SyncLock messagesLock
            If Not m_CommErrorRetryTimer Is Nothing Then
                m_CommErrorRetryTimer.Stop()
            End If
            If ComCreated Then
                ' Close communication in case of closing the dtm running in
                ' this function to ensure closing it anyway
                '---------------------------------------------------------------------------------------------
                If Not ICommunication Is Nothing Then
                    ' Pending asynchronous transactions are aborted before closeConnection. Both
                    ' calls happen only if this instance opened the connection.
                    ICommunication.abortAllAsync()
                End If
                If Not ICommunication Is Nothing Then
                    ICommunication.closeConnection()
                End If
            End If

            ' Set suppress frame messages
            If Not FunctionArguments Is Nothing AndAlso Not FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX) Is Nothing Then
                ' Writing 0 and raising the update event passes the restored suppress value on to
                ' the data model.
                FunctionArguments(SUPPRESS_FRAME_MESSAGES_INDEX).IntValue = 0
                RaiseUpdateDataEvent()
            End If
        End SyncLock
        ' The base Close runs after the lock is released, and the function always returns True.
        MyBase.Close()
        Return True
    End Function

    ' -----------------------------------------------------------------------------------------------------------------
    ' - UPDATING AND SETTING COMPONENTS =============================================================================
    ' -----------------------------------------------------------------------------------------------------------------

    Private Sub UpdateGUI()
        ' The unit is passed both as its display text and as its raw edit value.
        ' UpdateTankGraphicLevelOrDistance receives both.
        Dim unit As String = FunctionArguments(DEVICE_UNIT_INDEX).DisplayValue 'DeviceUnit
        Dim unitEdit As String = FunctionArguments(DEVICE_UNIT_EDIT_INDEX).Value 'DeviceUnit
        Dim status As String = FunctionArguments(DEVICE_STATUS_INDEX).DisplayValue
        Dim deviceValue As Double = FunctionArguments(DEVICE_VALUE_INDEX).DoubleValue

        Dim relDeviceVal As Double = 0
        ' Percentage of the table maximum, for example 2.5 / 10 * 100 = 25. A maximum of 0 gives 0
        ' and avoids a division by zero.
        If (m_MaxDeviceValue <> 0) Then
            relDeviceVal = (deviceValue / m_MaxDeviceValue) * 100
        Else
            relDeviceVal = 0
        End If

        m_TankVisualization.UpdateTankGraphicLevelOrDistance(relDeviceVal, deviceValue, 0, unit, unitEdit)
        m_TankVisualization.SetStatus(status)
    End Sub

    Private Sub SetControlPositions()
        If Not m_TankVisualization Is Nothing Then
            Dim Center As Integer
            Dim RealWidth As Integer
            RealWidth = Me.Width
            ' When the form is narrower than its scroll minimum, the tank is centred in the scroll
            ' area rather than the visible width.
            If Me.Width < Me.AutoScrollMinSize.Width Then
                RealWidth = Me.AutoScrollMinSize.Width
            End If
            ' For example, width 500 and tank width 200 give 250 - 100 = 150. The Double result is
            ' rounded when it is assigned to the Integer.
            Center = RealWidth / 2 - m_TankVisualization.Width / 2
            m_TankVisualization.Location = New System.Drawing.Point(Center, m_TankVisualization.Location.Y)
        End If
    End Sub

    ''' <summary>
    ''' Marks communication as disturbed, blanks the status and arms one retry. The Elapsed handler
    ''' decides what happens next.
    ''' </summary>
    Private Sub PerformTimer()
        m_CurrentState = eState.CommunicationDisturbed
        m_TankVisualization.SetStatus("---")
        m_CommErrorRetryTimer.Start()
    End Sub

    Private Delegate Sub DelTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
    ''' <summary>
    ''' Stopping first stops repeat ticks while a retry runs. Invoke re-enters this method on the
    ''' GUI thread. A read is started only if nothing else left the disturbed state in the meantime.
    ''' Exceptions re-arm the timer only on the GUI thread of a live form.
    ''' </summary>
    Private Sub m_CommErrorRetryTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_CommErrorRetryTimer.Elapsed
        Try
            m_CommErrorRetryTimer.Stop()
            ' eliminate calls from another thread
            If Me.InvokeRequired Then
                ' switch to gui control thread
                Me.Invoke(New DelTimerElapsed(AddressOf m_CommErrorRetryTimer_Elapsed), New Object() {sender, e})
            Else
                ' execute this code in gui thread
                If Not ICommunication Is Nothing Then
                    ' reopen communication if ICommunication becomes Nothing if communication port is missing
                    If Not ComCreated Then
                        ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.FULL)
                        ComCreated = True
                    End If

                    If m_CurrentState = eState.CommunicationDisturbed Then
                        m_ConfigurationChangeCounterValue = -1
                        ReadValuesStep1()
                    End If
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

    Private Sub CTankViewVolumeMassLinLevel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        SetControlPositions()
    End Sub

    ''' <summary>
    ''' After the base has pushed data to the external control, the labels and graphic are
    ''' refreshed. If a cycle has just finished, the next Step1 read starts, which keeps the device
    ''' polled continuously.
    ''' </summary>
    Private Sub CTankViewVolumeMassLinLevel_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        SetLanguage(AppEnvironment.Language)
        UpdateGUI()
        If m_CurrentState = eState.WaitingForDataModelUpdate Then
            If Not ICommunication Is Nothing Then
                m_CurrentState = eState.ReadMeasurementValues_Step1
                ReadValuesStep1()
            Else
                PerformTimer()
            End If
        End If
    End Sub

    ' -----------------------------------------------------------------------------------------------------------------
    ' - COMMUNICATION ==================================================================================================
    ' -----------------------------------------------------------------------------------------------------------------

    Private Sub ReadValuesStep1()
        ' The state is set before ReadFromDevice because CommTransactionsFinished dispatches on
        ' m_CurrentState. Step 1 reads value, change counter, selected conversion, valid flag,
        ' status and device type.
        m_CurrentState = eState.ReadMeasurementValues_Step1
        Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = FunctionArguments(DEVICE_VALUE_INDEX)
        args(1) = FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX)
        args(2) = FunctionArguments(SELECT_CONVERSION_INDEX)
        args(3) = FunctionArguments(CONVERSION_VALID_INDEX)
        args(4) = FunctionArguments(DEVICE_STATUS_INDEX)
        args(5) = FunctionArguments(DEVICE_TYPE)
        ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' Reads the unit and the number of value pairs in use, which step 2's completion checks before
    ''' reading the table.
    ''' </summary>
    Private Sub ReadValuesStep2()
        m_CurrentState = eState.ReadMeasurementValues_Step2
        Dim args(1) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = FunctionArguments(DEVICE_UNIT_INDEX)
        args(1) = FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX)
        ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' Only the last used value pair is read. For example, with 2 pairs the offset is 4 * (2 - 1) =
    ''' 4, giving arguments start+5 to start+8. Step 2 only calls this when there are at least 2
    ''' pairs.
    ''' </summary>
    Private Sub ReadValuesStep3()
        m_CurrentState = eState.ReadMeasurementValues_Step3
        Dim startIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)
        Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = FunctionArguments(startIndex + CONVERSION_LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        args(1) = FunctionArguments(startIndex + CONVERSION_LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        args(2) = FunctionArguments(startIndex + CONVERSION_CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        args(3) = FunctionArguments(startIndex + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1))
        ReadFromDevice(args)
    End Sub

    Private Sub CTankViewVolumeMassLinLevel_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' Completions that arrive while the form is disposing or disposed are ignored.
        If Not Me.Disposing And Not Me.IsDisposed Then
            Select Case m_CurrentState
                Case eState.ReadMeasurementValues_Step1
                    ' An unchanged change counter means steps 2 and 3 are skipped. A new GUID
                    ' marks fresh data before the model update is raised. A changed counter is
                    ' stored and the unit and table are read again.
                    If FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX).IntValue = m_ConfigurationChangeCounterValue Then
                        FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid().ToString()
                        m_CurrentState = eState.WaitingForDataModelUpdate
                        RaiseUpdateDataEvent()
                    Else
                        m_ConfigurationChangeCounterValue = FunctionArguments(CONFIGURATION_CHANGE_COUNTER_INDEX).IntValue
                        ReadValuesStep2()
                    End If
                    If Not m_TankVisualization Is Nothing Then
                        m_TankVisualization.DeviceType = FunctionArguments(DEVICE_TYPE).IntValue
                    End If

                Case eState.ReadMeasurementValues_Step2
                    ' The table is read only if at least 2 pairs are in use, the valid flag is 1
                    ' and the device's selected conversion matches this view. Otherwise status
                    ' shows "---" and the retry timer, which resets the counter, restarts the
                    ' whole sequence 3 s later.
                    If FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue >= 2 And FunctionArguments(CONVERSION_VALID_INDEX).IntValue = 1 And FunctionArguments(SELECT_CONVERSION_INDEX).IntValue = m_ConversionTypeOfThisFunction Then
                        m_CurrentState = eState.ReadMeasurementValues_Step3
                        ReadValuesStep3()
                    Else
                        FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid().ToString()
                        PerformTimer()
                        m_TankVisualization.SetStatus("---")
                        RaiseUpdateDataEvent()
                    End If

                Case eState.ReadMeasurementValues_Step3
                    FunctionArguments(PARAM_GUID_INDEX).Value = System.Guid.NewGuid().ToString()
                    m_CurrentState = eState.WaitingForDataModelUpdate
                    Dim startIndex As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_COMMUNICATION_CONVERSION_TABLE_START)
                    ' The maximum is taken from the same argument step 3 read as args(3), the
                    ' conversion value of the last pair.
                    m_MaxDeviceValue = FunctionArguments(startIndex + CONVERSION_CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (FunctionArguments(CONVERSION_VALUE_PAIRS_IN_USE_INDEX).IntValue - 1)).DoubleValue
                    RaiseUpdateDataEvent()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' On any transaction error the retry timer is armed and the graphic is redrawn from the
    ''' current arguments. "---" is set after UpdateGUI because UpdateGUI writes the status argument
    ''' to the display.
    ''' </summary>
    Private Sub CTankViewVolumeMassLinLevel_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_CurrentState = eState.CommunicationDisturbed
        PerformTimer()
        UpdateGUI()
        m_TankVisualization.SetStatus("---")
    End Sub

End Class

''' <summary>
''' Shared helpers that convert lengths between the units listed below, always going through metres.
''' </summary>
Public Class CUnitConversion
    Const FACTOR_FEET As Double = 0.3048
    Const FACTOR_METER As Double = 1
    Const FACTOR_INCH As Double = 0.0254
    Const FACTOR_CENTIMETER As Double = 0.01
    Const FACTOR_MILLIMETER As Double = 0.001

    ''' <summary>
    ''' Codes accepted by the helpers. Any other value makes both conversions throw
    ''' ArgumentException and makes GetUnitValue return an empty string.
    ''' </summary>
    Enum LengthUnitCodes
        feet = 44
        meter = 45
        inch = 47
        centimeter = 48
        millimeter = 49
    End Enum

    ''' <summary>
    ''' Multiplies by metres per unit, for example 10 ft * 0.3048 = 3.048 m.
    ''' </summary>
    Public Shared Function GetValueInBaseUnit(ByVal a_Value As Double, ByVal a_UnitCode As LengthUnitCodes) As Double
        Select Case a_UnitCode
            Case LengthUnitCodes.feet
                Return (a_Value * FACTOR_FEET)
            Case LengthUnitCodes.meter
                Return (a_Value * FACTOR_METER)
            Case LengthUnitCodes.inch
                Return (a_Value * FACTOR_INCH)
            Case LengthUnitCodes.centimeter
                Return (a_Value * FACTOR_CENTIMETER)
            Case LengthUnitCodes.millimeter
                Return (a_Value * FACTOR_MILLIMETER)
            Case Else
                Throw New ArgumentException("Invalid Unit Code")
        End Select
    End Function

    ''' <summary>
    ''' Converts to metres first, then divides out the target unit. For example, 12 in gives 0.3048
    ''' m, which gives about 1 ft within floating-point rounding. An invalid source code throws
    ''' before the target code is checked.
    ''' </summary>
    Public Shared Function ConvertValue(ByVal a_Value As Double, ByVal a_CurrentUnitCode As LengthUnitCodes, ByVal a_NewUnitCode As LengthUnitCodes) As Double
        Dim tmp As Double
        tmp = GetValueInBaseUnit(a_Value, a_CurrentUnitCode)
        Select Case a_NewUnitCode
            Case LengthUnitCodes.feet
                Return (tmp * (1 / FACTOR_FEET))
            Case LengthUnitCodes.meter
                Return (tmp * (1 / FACTOR_METER))
            Case LengthUnitCodes.inch
                Return (tmp * (1 / FACTOR_INCH))
            Case LengthUnitCodes.centimeter
                Return (tmp * (1 / FACTOR_CENTIMETER))
            Case LengthUnitCodes.millimeter
                Return (tmp * (1 / FACTOR_MILLIMETER))
            Case Else
                Throw New ArgumentException("Invalid Unit Code")
        End Select
    End Function

    ''' <summary>
    ''' Returns the display abbreviation for a code, or an empty string for any code not listed.
    ''' </summary>
    Public Shared Function GetUnitValue(ByVal a_UnitCode As LengthUnitCodes) As String
        Select Case a_UnitCode
            Case LengthUnitCodes.meter
                Return "m"
            Case LengthUnitCodes.centimeter
                Return "cm"
            Case LengthUnitCodes.millimeter
                Return "mm"
            Case LengthUnitCodes.inch
                Return "in"
            Case LengthUnitCodes.feet
                Return "ft"
            Case Else
                Return ""
        End Select
    End Function
End Class
