' Runs a polling cycle that collects a trend snapshot from a device and raises TrendDataRead with
' it bundled in a CTrendData. The cycle is a state machine kept in m_CurrentState. Each item-read
' step registers its items with a CTransactionManager and issues a group read. ReadAsyncEvent
' advances to the next step once that manager reports all items updated, and NewSequenceAvailable
' advances the CBlockTransfer steps. Item names and received values live in m_args, found by
' section marker keys plus fixed offsets. Configuration, conversion table and empty spectrum are
' read again only when the device's configuration change counter differs from the last one seen.
Imports System.Runtime.InteropServices

Public Class CCommunicator

    ''' <summary>
    ''' Offsets below are added to this marker's index in m_args. The special section holds the
    ''' configuration change counter at marker+1 and the six command 48 bytes at marker+2 to
    ''' marker+7; it is read near the start of every cycle.
    ''' </summary>
    Private Const START_SPECIAL_PARAMETER As String = "KEY_SPECIAL_PARAMETER"
    Private Const PARAM_CONFIGURATION_CHANGE_COUNTER_INDEX As Integer = 1
    Private Const PARAM_CMD_48_BYTE_0 As Integer = 2
    Private Const PARAM_CMD_48_BYTE_1 As Integer = 3
    Private Const PARAM_CMD_48_BYTE_2 As Integer = 4
    Private Const PARAM_CMD_48_BYTE_3 As Integer = 5
    Private Const PARAM_CMD_48_BYTE_4 As Integer = 6
    Private Const PARAM_CMD_48_BYTE_5 As Integer = 7
    Private Const END_SPECIAL_PARAMETER As String = "KEY_END_SPECIAL_PARAMETER"


    ''' <summary>
    ''' Configuration section: each offset is added to the marker's index in m_args, so the tag sits
    ''' at marker+1 and the high-pass filter type at marker+58. ReadConfigData requests every item
    ''' between this marker and END_PARAMETER, and the ReadConfigData branch of ReadAsyncEvent reads
    ''' the values back by these offsets.
    ''' </summary>
    Private Const START_PARAMETER As String = "KEY_PARAMETER"
    Private Const PARAM_TAG_INDEX As Integer = 1
    Private Const PARAM_LONG_TAG_INDEX As Integer = 2
    Private Const PARAM_LENGTH_UNIT_CLASS_AND_CODE_INDEX As Integer = 3
    Private Const PARAM_VOLUME_UNIT_CLASS_AND_CODE_INDEX As Integer = 4
    Private Const PARAM_MASS_UNIT_CLASS_AND_CODE_INDEX As Integer = 5
    Private Const PARAM_VOLUME_FLOW_UNIT_CLASS_AND_CODE_INDEX As Integer = 6
    Private Const PARAM_CONVERSION_INDEX As Integer = 7
    Private Const PARAM_HMI_LANGUAGE_INDEX As Integer = 8
    Private Const PARAM_CURRENT_OUTPUT1_FUNCTION_INDEX As Integer = 9
    Private Const PARAM_CURRENT_OUTPUT1_RANGE_INDEX As Integer = 10
    Private Const PARAM_CURRENT_OUTPUT1_ERROR_INDEX As Integer = 11
    Private Const PARAM_CURRENT_OUTPUT1_ERROR_DELAY_INDEX As Integer = 12
    Private Const PARAM_CURRENT_OUTPUT2_FUNCTION_INDEX As Integer = 13
    Private Const PARAM_CURRENT_OUTPUT2_RANGE_INDEX As Integer = 14
    Private Const PARAM_CURRENT_OUTPUT2_ERROR_INDEX As Integer = 15
    Private Const PARAM_CURRENT_OUTPUT2_ERROR_DELAY_INDEX As Integer = 16
    Private Const PARAM_CURRENT_OUTPUT1_MAX_SCALE_INDEX As Integer = 17
    Private Const PARAM_CURRENT_OUTPUT1_MIN_SCALE_INDEX As Integer = 18
    Private Const PARAM_CURRENT_OUTPUT2_MAX_SCALE_INDEX As Integer = 19
    Private Const PARAM_CURRENT_OUTPUT2_MIN_SCALE_INDEX As Integer = 20
    Private Const PARAM_TANK_HEIGHT_INDEX As Integer = 21
    Private Const PARAM_TANK_TYPE_INDEX As Integer = 22
    Private Const PARAM_STILLWELL_DIAMETER_INDEX As Integer = 23
    Private Const PARAM_STILLWELL_HEIGHT_INDEX As Integer = 24
    Private Const PARAM_REFERENCE_OFFSET_INDEX As Integer = 25
    Private Const PARAM_TANK_BOTTOM_OFFSET_INDEX As Integer = 26
    Private Const PARAM_BLOCKING_DISTANCE_INDEX As Integer = 27
    Private Const PARAM_ANTENNA_TYPE_INDEX As Integer = 28
    Private Const PARAM_ANTENNA_EXTENSION_INDEX As Integer = 29
    Private Const PARAM_DISTANCE_PIECE_INDEX As Integer = 30
    Private Const PARAM_MEASURING_MODE_INDEX As Integer = 31
    Private Const PARAM_PRODUCT_EPSILON_R_INDEX As Integer = 32
    Private Const PARAM_GAS_PHASE_EPSILON_R_INDEX As Integer = 33
    Private Const PARAM_TRACKING_VELOCITY_INDEX As Integer = 34
    Private Const PARAM_TIME_CONSTANT_INDEX As Integer = 35
    Private Const PARAM_MULTIPLE_REFLECTION_ENABLED_INDEX As Integer = 36
    Private Const PARAM_EMPTY_SPECTRUM_ENABLED_INDEX As Integer = 37
    Private Const PARAM_OVERFILL_DETECTION_ENABLED_INDEX As Integer = 38
    Private Const PARAM_OVERFILL_DETECTION_THRESHOLD_INDEX As Integer = 39
    Private Const PARAM_MINIMUM_PEAK_REQUIRED_INDEX As Integer = 40
    Private Const PARAM_MINIMUM_PLAUSIBILITY_WINDOW_INDEX As Integer = 41
    Private Const PARAM_CORRECTION_OFFSET_INDEX As Integer = 42
    Private Const PARAM_CORRECTION_FACTOR_INDEX As Integer = 43
    Private Const PARAM_CORRECTION_OFFSET_EXT_INDEX As Integer = 44
    Private Const PARAM_CORRECTION_FACTOR_EXT_INDEX As Integer = 45
    Private Const PARAM_CORRECTION_OFFSET_MID_INDEX As Integer = 46
    Private Const PARAM_CORRECTION_FACTOR_MID_INDEX As Integer = 47
    Private Const PARAM_CORRECTION_OFFSET_MANUAL_INDEX As Integer = 48
    Private Const PARAM_CORRECTION_FACTOR_MANUAL_INDEX As Integer = 49
    Private Const PARAM_SIL_ENABLED_INDEX As Integer = 50
    Private Const PARAM_WHG_ENABLED_INDEX As Integer = 51
    Private Const PARAM_AMPLITUDE_SCALING_FACTOR_INDEX As Integer = 52
    Private Const PARAM_FIRMWARE_VERSION_INDEX As Integer = 53
    Private Const PARAM_SERIAL_NUMBER_INDEX As Integer = 54
    Private Const PARAM_DEVICE_TYPE_INDEX As Integer = 55
    Private Const PARAM_NUMBER_OF_SUB_BANDS_INDEX As Integer = 56
    Private Const PARAM_NUMBER_OF_POINTS_INDEX As Integer = 57
    Private Const PARAM_HIGH_PASS_FILTER_TYPE_INDEX As Integer = 58
    Private Const END_PARAMETER As String = "KEY_END_PARAMETER"

    ''' <summary>
    ''' This section holds the table's device variable code at marker+1 and the number of pairs in
    ''' use at marker+2; ReadTableInformation reads just these two items.
    ''' </summary>
    Private Const CONVERSION_TABLE_INFORMATION As String = "KEY_CONVERSIONTABLE_INFORMATION"
    Private Const CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX As Integer = 1
    Private Const NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX As Integer = 2

    ''' <summary>
    ''' Data pairs follow this marker in blocks of SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK
    ''' arguments, the first block starting at marker+1.
    ''' </summary>
    Private Const CONVERSION_TABLE_PARAMETER As String = "KEY_CONVERSIONTABLE_READ_PARAMETER"

    Private Const START_NE107_PARAMETERS As String = "KEY_START_NE107_PARAMETERS"

    ''' <summary>
    ''' Offsets from START_NE107_PARAMETERS: mapping at +1, group status at +2, then 32 detailed
    ''' status items at +3 to +34, one for each bit of the first four command 48 bytes.
    ''' </summary>
    Private Const MAPPING_INDEX As Integer = 1
    Private Const GROUP_STATUS_CMD48_INDEX As Integer = 2
    Private Const DETAILED_STATUS_0_INDEX As Integer = 3
    Private Const DETAILED_STATUS_1_INDEX As Integer = 4
    Private Const DETAILED_STATUS_2_INDEX As Integer = 5
    Private Const DETAILED_STATUS_3_INDEX As Integer = 6
    Private Const DETAILED_STATUS_4_INDEX As Integer = 7
    Private Const DETAILED_STATUS_5_INDEX As Integer = 8
    Private Const DETAILED_STATUS_6_INDEX As Integer = 9
    Private Const DETAILED_STATUS_7_INDEX As Integer = 10
    Private Const DETAILED_STATUS_8_INDEX As Integer = 11
    Private Const DETAILED_STATUS_9_INDEX As Integer = 12
    Private Const DETAILED_STATUS_10_INDEX As Integer = 13
    Private Const DETAILED_STATUS_11_INDEX As Integer = 14
    Private Const DETAILED_STATUS_12_INDEX As Integer = 15
    Private Const DETAILED_STATUS_13_INDEX As Integer = 16
    Private Const DETAILED_STATUS_14_INDEX As Integer = 17
    Private Const DETAILED_STATUS_15_INDEX As Integer = 18
    Private Const DETAILED_STATUS_16_INDEX As Integer = 19
    Private Const DETAILED_STATUS_17_INDEX As Integer = 20
    Private Const DETAILED_STATUS_18_INDEX As Integer = 21
    Private Const DETAILED_STATUS_19_INDEX As Integer = 22
    Private Const DETAILED_STATUS_20_INDEX As Integer = 23
    Private Const DETAILED_STATUS_21_INDEX As Integer = 24
    Private Const DETAILED_STATUS_22_INDEX As Integer = 25
    Private Const DETAILED_STATUS_23_INDEX As Integer = 26
    Private Const DETAILED_STATUS_24_INDEX As Integer = 27
    Private Const DETAILED_STATUS_25_INDEX As Integer = 28
    Private Const DETAILED_STATUS_26_INDEX As Integer = 29
    Private Const DETAILED_STATUS_27_INDEX As Integer = 30
    Private Const DETAILED_STATUS_28_INDEX As Integer = 31
    Private Const DETAILED_STATUS_29_INDEX As Integer = 32
    Private Const DETAILED_STATUS_30_INDEX As Integer = 33
    Private Const DETAILED_STATUS_31_INDEX As Integer = 34

    Private Const END_NE107_PARAMETERS As String = "KEY_END_NE107_PARAMETERS"

    Private Const START_DEVICE_VARIABLES As String = "KEY_START_DEVICE_VARIABLES"
    ''' <summary>
    ''' Offsets from START_DEVICE_VARIABLES: +1 to +4 hold unit codes, +5 to +15 and +17 to +20 hold
    ''' values, and +16 holds the volume flow unit code.
    ''' </summary>
    Private Const LENGTH_UNIT_CODE As Integer = 1
    Private Const MASS_UNIT_CODE As Integer = 2
    Private Const VOLUME_UNIT_CODE As Integer = 3
    Private Const REFLECTION_UNIT_CODE As Integer = 4
    Private Const PARAM_SENSORVALUE_VALUE_INDEX As Integer = 5
    Private Const PARAM_LEVEL_VALUE_INDEX As Integer = 6
    Private Const PARAM_DISTANCE_VALUE_INDEX As Integer = 7
    Private Const PARAM_REFLECTION_VALUE_INDEX As Integer = 8
    Private Const PARAM_LEVEL_LIN_VALUE_INDEX As Integer = 9
    Private Const PARAM_VOLUME_VALUE_INDEX As Integer = 10
    Private Const PARAM_MASS_VALUE_INDEX As Integer = 11
    Private Const PARAM_DISTANCELIN_VALUE_INDEX As Integer = 12
    Private Const PARAM_ULLAGE_VOLUME_VALUE_INDEX As Integer = 13
    Private Const PARAM_ULLAGE_MASS_VALUE_INDEX As Integer = 14
    Private Const PARAM_VOLUME_FLOW_VALUE_INDEX As Integer = 15
    Private Const PARAM_VOLUME_FLOW_UNIT_INDEX As Integer = 16
    Private Const PARAM_CURRENT As Integer = 17
    Private Const PARAM_PERCENT_RANGE As Integer = 18
    Private Const PARAM_SENSOR_TEMPERATURE As Integer = 19
    Private Const PARAM_CONVERTER_TEMPERATURE As Integer = 20
    Private Const END_DEVICE_VARIABLES As String = "KEY_END_DEVICE_VARIABLES"

    ''' <summary>
    ''' Each conversion table pair spans four consecutive arguments, and all four are requested.
    ''' Only the second and fourth argument of each block are copied into the distance arrays.
    ''' </summary>
    Private Const SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK As Integer = 4

    ''' <summary>
    ''' The SIL parameter is the argument directly after START_SIL. If either marker is missing,
    ''' ReadTrendData skips the SIL check.
    ''' </summary>
    Private Const START_SILMODE_SECTION As String = "KEY_START_SIL"
    Private Const END_SILMODE_SECTION As String = "KEY_END_SIL"

    ''' <summary>
    ''' Only SIL_MODE_OFF lets the cycle continue; any other SIL value stops it with a SIL_LOCK
    ''' error.
    ''' </summary>
    Private Const SIL_MODE_OFF As Integer = 0
    Private Const SIL_MODE_ON As Integer = 1

    ''' <summary>
    ''' Built in the constructor over the same communication interface as m_Communication. Its
    ''' NewSequenceAvailable and ConnectionClosed events drive the block-transfer steps.
    ''' </summary>
    Friend WithEvents m_BlockTransfer As CBlockTransfer
    Private WithEvents m_Communication As IKS.DTM.PrivateFunctions.ICommunication

    ''' <summary>
    ''' Holds every item name and its last received value. Sections are marked by key arguments
    ''' located with SimpleHelpFunctions.ArgIndex, and the read handlers write received values back
    ''' into these entries.
    ''' </summary>
    Private m_args() As IKS.DTM.PrivateFunctions.IFunctionArgument
    ''' <summary>
    ''' Current step of the cycle. WaitingForAction means idle; ReadTrendData refuses to start while
    ''' any other state is set.
    ''' </summary>
    Private m_CurrentState As CommState = CommState.WaitingForAction

    ''' <summary>
    ''' One manager per phase. A phase clears its manager, registers the items it reads, and moves
    ''' on once AreReadItemsAllUpdated returns True. The special-parameter and configuration steps
    ''' share m_TransactionManagerConfigData, and each clears it first.
    ''' </summary>
    Private m_TransactionManagerConfigData As CTransactionManager = New CTransactionManager
    Private m_TransactionManagerNE107Information As CTransactionManager = New CTransactionManager
    Private m_TransactionManagerMeasurementData As CTransactionManager = New CTransactionManager
    Private m_TransactionManagerConversionTable As CTransactionManager = New CTransactionManager
    Private m_TransactionManagerSILMode As CTransactionManager = New CTransactionManager

    ''' <summary>
    ''' Tracks whether this class holds the connection open. Each item-read step opens it if needed,
    ''' and steps that hand over to the block transfer close it first.
    ''' </summary>
    Private m_CommConOpen As Boolean = False
    Private objMyLock As New Object

    Private m_FullConfiguration As CFullConfiguration = Nothing
    Private m_MeasurementValues As CMeasurementData = Nothing
    Private m_HeaderInfo As CHeaderInfo = Nothing
    Private m_AnalysisData As CAnalysisData = Nothing
    Private m_EmptySpectrumData As CEmptySpectrumData = Nothing
    Private m_ConversionTable As CConversionTable = Nothing

    ''' <summary>
    ''' Starts at -1, so on the first cycle the counter comparison differs for any non-negative
    ''' device counter, and configuration, conversion table and empty spectrum are read. It is
    ''' updated only in NewSequenceAvailable, after the analysis data arrives.
    ''' </summary>
    Private m_LastConfigurationChangeCount As Long = -1
    ''' <summary>
    ''' Set from the special section on every cycle and compared with m_LastConfigurationChangeCount
    ''' to decide which optional steps run.
    ''' </summary>
    Private m_CurrentCofigurationChangeCount As Long = 0

    Private m_ConversionTableType As Integer
    ''' <summary>
    ''' Number of pairs to request. ReadAsyncEvent clamps it between zero and what m_args can hold,
    ''' so it is never negative.
    ''' </summary>
    Private m_ConversionTableNumberDataPairs As Integer = 0
    ''' <summary>
    ''' Resized to the pair count when pairs are received; it stays empty until a table with pairs
    ''' has been read.
    ''' </summary>
    Private m_ConversionTableMeasuredDistance As Single() = New Single() {}
    Private m_ConversionTableLinearizedDistance As Single() = New Single() {}

    ''' <summary>
    ''' Set by BlockTransferSegmentLength. When True, a time signal sequence is read before the
    ''' measurement values and later attached to the analysis data.
    ''' </summary>
    Private m_PerformRawDataTransmissionForSignalGraph As Boolean = False
    ''' <summary>
    ''' Cleared after the status step of each cycle, so it stays Nothing when time signal
    ''' transmission is off.
    ''' </summary>
    Private m_TimeSignalGraphBytes As Byte()

    Private m_ErrorData As CErrorData = Nothing

    ''' <summary>
    ''' First four command 48 bytes from the special section; their 32 bits select which detailed
    ''' status items are read. ReadExtendedDeviceStatus builds a BitArray from it, so the special
    ''' section must have been read first.
    ''' </summary>
    Private m_CMD_48_Bytes_0_to_3 As Byte()

    Private m_Control As Control = Nothing
    Private m_environment As IKS.DTM.PrivateFunctions.IAppEnvironment = Nothing

    ''' <summary>
    ''' Normal order: ReadSILMode when a SIL parameter exists, then ReadSpecialParameter,
    ''' ReadExtendedDeviceStatus, optionally ReadTimeSignalData, then ReadMeasurementValues. When
    ''' the counter changed, ReadConfigData and the two conversion table steps follow. The cycle
    ''' ends with the analysis block transfer and, after a counter change, the empty spectrum
    ''' transfer.
    ''' </summary>
    Private Enum CommState
        WaitingForAction
        ReadSILMode
        ReadSpecialParameter
        ReadDeviceStatus
        ReadExtendedDeviceStatus
        ReadTimeSignalData
        ReadConfigData
        ReadMeasurementValues
        ReadConversionTableInformation
        ReadConversionTableParameter
        PerformingBlockTransfer_AnalysisData
        PerformingBlockTransfer_EmptySpectrum
    End Enum

    ''' <summary>
    ''' Takes the communication interface from the environment and builds a CBlockTransfer over that
    ''' same interface, so both share one device channel. The read steps index a_args through the
    ''' section marker keys.
    ''' </summary>
    Public Sub New(ByVal a_Env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_InvokeControl As Control)
        MyBase.New()

        m_environment = a_Env

        m_Communication = a_Env.Communication
        m_args = a_args

        m_Control = a_InvokeControl

        m_BlockTransfer = New CBlockTransfer(m_Communication)

        SimpleHelpFunctions.ArgIndex(m_args, START_NE107_PARAMETERS)
        SimpleHelpFunctions.ArgIndex(m_args, END_NE107_PARAMETERS)
    End Sub


    ''' <summary>
    ''' Maps each setting to a block segment length of 8, 16, 32, 64 or 128 and to whether the time
    ''' signal sequence is read. For example, Length32BytesWithTimeSignalTransmission gives length
    ''' 32 with the time signal. Any value not listed leaves both settings unchanged.
    ''' </summary>
    Public WriteOnly Property BlockTransferSegmentLength() As CBlockTransfer.eComunicatorConfigSettings
        Set(ByVal value As CBlockTransfer.eComunicatorConfigSettings)
            Select Case value
                Case CBlockTransfer.eComunicatorConfigSettings.Length8Bytes
                    Me.m_BlockTransfer.SegmentLength = 8
                    Me.m_PerformRawDataTransmissionForSignalGraph = False
                Case CBlockTransfer.eComunicatorConfigSettings.Length16Bytes
                    Me.m_BlockTransfer.SegmentLength = 16
                    Me.m_PerformRawDataTransmissionForSignalGraph = False
                Case CBlockTransfer.eComunicatorConfigSettings.Length32Bytes
                    Me.m_BlockTransfer.SegmentLength = 32
                    Me.m_PerformRawDataTransmissionForSignalGraph = False
                Case CBlockTransfer.eComunicatorConfigSettings.Length64Bytes
                    Me.m_BlockTransfer.SegmentLength = 64
                    Me.m_PerformRawDataTransmissionForSignalGraph = False
                Case CBlockTransfer.eComunicatorConfigSettings.Length128Bytes
                    Me.m_BlockTransfer.SegmentLength = 128
                    Me.m_PerformRawDataTransmissionForSignalGraph = False
                Case CBlockTransfer.eComunicatorConfigSettings.Length8BytesWithTimeSignalTransmission
                    Me.m_BlockTransfer.SegmentLength = 8
                    Me.m_PerformRawDataTransmissionForSignalGraph = True
                Case CBlockTransfer.eComunicatorConfigSettings.Length16BytesWithTimeSignalTransmission
                    Me.m_BlockTransfer.SegmentLength = 16
                    Me.m_PerformRawDataTransmissionForSignalGraph = True
                Case CBlockTransfer.eComunicatorConfigSettings.Length32BytesWithTimeSignalTransmission
                    Me.m_BlockTransfer.SegmentLength = 32
                    Me.m_PerformRawDataTransmissionForSignalGraph = True
                Case CBlockTransfer.eComunicatorConfigSettings.Length64BytesWithTimeSignalTransmission
                    Me.m_BlockTransfer.SegmentLength = 64
                    Me.m_PerformRawDataTransmissionForSignalGraph = True
                Case CBlockTransfer.eComunicatorConfigSettings.Length128BytesWithTimeSignalTransmission
                    Me.m_BlockTransfer.SegmentLength = 128
                    Me.m_PerformRawDataTransmissionForSignalGraph = True
                Case Else
                    ' do nothing

            End Select
        End Set
    End Property


    ''' <summary>
    ''' Starts a cycle and returns True, or returns False without doing anything while a cycle is
    ''' already running. Results arrive later through TrendDataRead or CommunicationError. The
    ''' connection is opened here so the first read can go out at once.
    ''' </summary>
    Public Function ReadTrendData() As Boolean
        If (m_CurrentState <> CommState.WaitingForAction) Then
            Return False
        Else
            ReadTrendData = True

            If (m_CommConOpen = False) Then
                m_Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.vtPolling)
                m_CommConOpen = True
            End If

            ' Without a SIL parameter in m_args, the cycle starts directly at the special section.
            Dim sSILMODE As String = GetSILModeParameterCommunicationItem()
            If (String.IsNullOrEmpty(sSILMODE)) Then
                ReadSpecialParameter()
            Else
                ReadSILState(sSILMODE)
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns to WaitingForAction from any active step. Block-transfer steps cancel only the block
    ''' transfer. Item-read steps clear all managers, abort pending async reads and close the
    ''' connection. The state is reset before aborting, so later state checks in the handlers see an
    ''' idle cycle.
    ''' </summary>
    Public Sub CancelCommunication()
        Select Case Me.m_CurrentState
            Case CommState.ReadSILMode
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadSpecialParameter
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadDeviceStatus
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadExtendedDeviceStatus
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            ' The time signal step and both spectrum steps run through CBlockTransfer, so only its
            ' transfer is cancelled.
            Case CommState.ReadTimeSignalData
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(False)

            Case CommState.ReadConfigData
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadMeasurementValues
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadConversionTableInformation
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.ReadConversionTableParameter
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(True)
            Case CommState.PerformingBlockTransfer_AnalysisData
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(False)
            Case CommState.PerformingBlockTransfer_EmptySpectrum
                Me.m_CurrentState = CCommunicator.CommState.WaitingForAction
                AbortCommunication(False)

            Case CommState.WaitingForAction
                'do nothing 


        End Select

    End Sub

    ''' <summary>
    ''' True clears all five managers and aborts outstanding async reads, then closes the
    ''' connection; the state is reset here only when the connection was open. False hands
    ''' cancellation to CBlockTransfer without touching the managers.
    ''' </summary>
    Private Sub AbortCommunication(ByVal a_CloseConection As Boolean)
        If (a_CloseConection) Then
            m_TransactionManagerSILMode.Clear()
            m_TransactionManagerConfigData.Clear()
            m_TransactionManagerMeasurementData.Clear()
            m_TransactionManagerConversionTable.Clear()
            m_TransactionManagerNE107Information.Clear()
            m_Communication.abortAllAsync()
            If (m_CommConOpen = True) Then
                m_Communication.closeConnection()
                m_CommConOpen = False
                m_CurrentState = CommState.WaitingForAction
            End If
        Else
            m_BlockTransfer.CancelCommunication(a_CloseConection)

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no SIL parameter is configured, which ReadTrendData takes as the signal
    ''' to skip the SIL check.
    ''' </summary>
    Private Function GetSILModeParameterCommunicationItem() As String
        Dim sResult As String = Nothing

        Dim oParam As IKS.DTM.PrivateFunctions.IFunctionArgument = GetSILModeParameter()

        If (oParam Is Nothing = False) Then
            sResult = oParam.CommunicationItem
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Both markers must be found, meaning a non-negative index. The parameter is the argument
    ''' directly after START_SIL. ReadAsyncEvent calls this several times to reach the same entry.
    ''' </summary>
    Private Function GetSILModeParameter() As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim oResult As IKS.DTM.PrivateFunctions.IFunctionArgument = Nothing

        Dim b As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_SILMODE_SECTION)
        Dim e As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_SILMODE_SECTION)

        If (b >= 0 And e >= 0) Then
            oResult = m_args(b + 1)
        End If

        Return oResult
    End Function

    ''' <summary>
    ''' Reads the single SIL item; when it arrives, ReadAsyncEvent continues in the ReadSILMode
    ''' branch.
    ''' </summary>
    Private Sub ReadSILState(ByRef SILParam As String)
        Me.m_CurrentState = CommState.ReadSILMode
        m_TransactionManagerSILMode.Clear()
        m_TransactionManagerSILMode.AddTransaction(SILParam, CTransactionManager.TransactionType.Read)
        m_Communication.readAsync(SILParam)
    End Sub

    ''' <summary>
    ''' Requests every item strictly between the special markers in one group read. With markers at
    ''' indices 10 and 18, that is items 11 to 17, seven in all, matching offsets 1 to 7.
    ''' </summary>
    Private Sub ReadSpecialParameter()
        m_CurrentState = CommState.ReadSpecialParameter

        m_TransactionManagerConfigData.Clear()
        Dim sItems As String() = New String() {}

        Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_SPECIAL_PARAMETER)
        Dim iKeyofsectionEnd As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_SPECIAL_PARAMETER)

        ' The array grows by one per item. If the end marker directly follows the start marker,
        ' the loop does not run and an empty group is sent.
        For i As Integer = iKeyOfSectionStart + 1 To iKeyofsectionEnd - 1
            ReDim Preserve sItems(sItems.Length)
            sItems(sItems.Length - 1) = m_args(i).CommunicationItem
        Next

        m_TransactionManagerConfigData.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
        m_Communication.readAsyncGroup(sItems)
    End Sub

    ''' <summary>
    ''' Hands this step to CBlockTransfer with sequence &amp;H83 on all ports. NewSequenceAvailable
    ''' stores the returned bytes and continues with the measurement values.
    ''' </summary>
    Private Sub ReadTimeSignalData()
        Me.m_CurrentState = CommState.ReadTimeSignalData
        Me.m_BlockTransfer.ReadSequence(&H83, Globals.ALL_POSSIBLE_PORTS)
    End Sub

    ''' <summary>
    ''' Called from the measurement branch when the configuration change counter differs from the
    ''' last one seen. It opens the connection only if it is not already open.
    ''' </summary>
    Private Sub ReadConfigData()

        m_TransactionManagerConfigData.Clear()
        Dim sItems As String() = New String() {}


        ' Same marker-bounded collection as ReadSpecialParameter. The offsets defined for this
        ' section expect 58 items between the markers.
        Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_PARAMETER)
        Dim iKeyofsectionEnd As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_PARAMETER)

        For i As Integer = iKeyOfSectionStart + 1 To iKeyofsectionEnd - 1
            ReDim Preserve sItems(sItems.Length)
            sItems(sItems.Length - 1) = m_args(i).CommunicationItem
        Next

        If (m_CommConOpen = False) Then
            m_Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.vtPolling)
            m_CommConOpen = True
        End If

        ' The state is set before the items are registered and sent, so the replies are handled in
        ' the ReadConfigData branch.
        m_CurrentState = CommState.ReadConfigData
        m_TransactionManagerConfigData.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
        m_Communication.readAsyncGroup(sItems)
    End Sub

    ''' <summary>
    ''' Reads all device variable items. It is called after the status step, or in time signal mode
    ''' from NewSequenceAvailable once the time signal bytes are stored. It does nothing when no
    ''' communication interface is present.
    ''' </summary>
    Private Sub ReadMeasurementValues()

        If (Me.m_Communication Is Nothing = False) Then

            m_TransactionManagerMeasurementData.Clear()
            Dim sItems As String() = New String() {}
            Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_DEVICE_VARIABLES)
            Dim iKeyofsectionEnd As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_DEVICE_VARIABLES)

            For i As Integer = iKeyOfSectionStart + 1 To iKeyofsectionEnd - 1
                ReDim Preserve sItems(sItems.Length)
                sItems(sItems.Length - 1) = m_args(i).CommunicationItem
            Next

            If (m_CommConOpen = False) Then
                m_Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.vtPolling)
                m_CommConOpen = True
            End If

            Me.m_CurrentState = CommState.ReadMeasurementValues
            m_TransactionManagerMeasurementData.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
            m_Communication.readAsyncGroup(sItems)
        End If

    End Sub

    ''' <summary>
    ''' Requests the mapping and group status items plus one detailed status item for each set bit
    ''' of m_CMD_48_Bytes_0_to_3. It therefore depends on the special section having been read in
    ''' this cycle.
    ''' </summary>
    Private Sub ReadExtendedDeviceStatus()

        If (Me.m_Communication Is Nothing = False) Then
            m_TransactionManagerNE107Information.Clear()

            Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_NE107_PARAMETERS)
            Dim iKeyofsectionEnd As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_NE107_PARAMETERS)

            Dim sItems(1) As String
            sItems(0) = Me.m_args(iKeyOfSectionStart + MAPPING_INDEX).CommunicationItem
            sItems(1) = Me.m_args(iKeyOfSectionStart + GROUP_STATUS_CMD48_INDEX).CommunicationItem

            ' BitArray numbers bits from the least significant bit of the first byte. Bytes {&H00,
            ' &H02, 0, 0} set only bit 9, which adds the item at START_NE107_PARAMETERS + 3 + 9.
            Dim oBits As New BitArray(Me.m_CMD_48_Bytes_0_to_3)

            For i As Integer = 0 To 31
                If (oBits.Get(i)) Then
                    ReDim Preserve sItems(sItems.Length)
                    sItems(sItems.Length - 1) = Me.m_args(iKeyOfSectionStart + DETAILED_STATUS_0_INDEX + i).CommunicationItem
                End If
            Next
            ' The state is set after the list is built and before sending, so the replies reach
            ' the ReadExtendedDeviceStatus branch.
            Me.m_CurrentState = CommState.ReadExtendedDeviceStatus
            Me.m_TransactionManagerNE107Information.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
            Me.m_Communication.readAsyncGroup(sItems)
        End If

    End Sub


    'Event riaised by gui when new trend data is avaliable
    Public Event NewAnalysisDataAvailable(ByVal a_AnalysisData)
    ''' <summary>
    ''' Raised at the end of a completed cycle. It carries this cycle's measurement, analysis and
    ''' error data together with the most recently read configuration, conversion table, header and
    ''' empty spectrum.
    ''' </summary>
    Public Event TrendDataRead(ByVal a_TrendData As CTrendData)

    'Communible protocol error
    Public Event CommunicationError(ByVal sender As Object, ByVal a_ErrorMsg As String)

    ''' <summary>
    ''' Response codes 10, 11 and 16 in the first byte leave the cycle running; any other non-empty
    ''' code aborts and closes the connection. Exceptions while inspecting the arguments, such as a
    ''' response code of Nothing, are swallowed.
    ''' </summary>
    Private Sub m_Communication_ErrorAsyncEvent(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles m_Communication.ErrorAsyncEvent
        Try
            If a_args.ResponseCode.Length > 0 AndAlso (Not (a_args.ResponseCode(0) = 10) And Not (a_args.ResponseCode(0) = 11) And Not (a_args.ResponseCode(0) = 16)) Then
                Me.AbortCommunication(True)
                Me.m_CurrentState = CommState.WaitingForAction
            End If
        Catch ex As Exception
            ' warnings may arise, doing nothing here
        End Try
    End Sub

    ''' <summary>
    ''' Single entry point for every read reply. The item is first recorded in each manager that
    ''' registered it. The branch for the current state then checks whether its phase is complete.
    ''' If so, it copies the values into m_args, builds the result objects and starts the next step;
    ''' if not, the reply only updates the managers.
    ''' </summary>
    Private Sub m_Communication_ReadAsyncEvent(ByVal a_args As IKS.DTM.PrivateFunctions.IReadItemEventArgs) Handles m_Communication.ReadAsyncEvent

        ' An item registered in more than one manager updates all of them; only the SIL manager is
        ' also checked for Nothing.
        If (Me.m_TransactionManagerSILMode IsNot Nothing AndAlso Me.m_TransactionManagerSILMode.ContainsRead(a_args.Item)) Then
            Me.m_TransactionManagerSILMode.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        If (Me.m_TransactionManagerNE107Information.ContainsRead(a_args.Item)) Then
            Me.m_TransactionManagerNE107Information.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        'Update CConfigData transaction manager
        If (Me.m_TransactionManagerConfigData.ContainsRead(a_args.Item)) Then
            Me.m_TransactionManagerConfigData.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        ' Read replies also complete matching write transactions in the configuration, measurement
        ' and conversion table managers.
        If (Me.m_TransactionManagerConfigData.ContainsWrite(a_args.Item)) Then
            Me.m_TransactionManagerConfigData.UpdateWriteTransaction(a_args.Item)
        End If

        'update CMeasurementValues transactionmanager
        If (Me.m_TransactionManagerMeasurementData.ContainsRead(a_args.Item)) Then
            Me.m_TransactionManagerMeasurementData.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        If (Me.m_TransactionManagerMeasurementData.ContainsWrite(a_args.Item)) Then
            Me.m_TransactionManagerMeasurementData.UpdateWriteTransaction(a_args.Item)
        End If

        'Update CConversionTable transaction manager
        If (Me.m_TransactionManagerConversionTable.ContainsRead(a_args.Item)) Then
            Me.m_TransactionManagerConversionTable.UpdateReadTransaction(a_args.Item, a_args.Value)
        End If

        If (Me.m_TransactionManagerConversionTable.ContainsWrite(a_args.Item)) Then
            Me.m_TransactionManagerConversionTable.UpdateWriteTransaction(a_args.Item)
        End If

        Select Case Me.m_CurrentState
            Case CommState.ReadSILMode
                If (Me.m_TransactionManagerSILMode.AreReadItemsAllUpdated()) Then
                    ' Copies the received SIL value into the parameter entry so that its IntValue
                    ' can be tested.
                    GetSILModeParameter().Value = Me.m_TransactionManagerSILMode.GetReadValue(GetSILModeParameter().CommunicationItem)
                    Dim SILValue As Integer = GetSILModeParameter().IntValue
                    If SILValue = SIL_MODE_OFF Then
                        ReadSpecialParameter()
                    Else
                        ' Cancelling resets the state before the error is raised, so a handler of
                        ' CommunicationError can start a new cycle right away.
                        CancelCommunication()
                        RaiseEvent CommunicationError(Me, "SIL_LOCK")
                    End If
                End If

            Case CommState.ReadSpecialParameter
                If (Me.m_TransactionManagerConfigData.AreReadItemsAllUpdated()) Then

                    ' If all items have been read we can stop the communicating
                    'Update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        ' Copies back every argument whose item this manager read, so values land
                        ' in m_args by item name rather than by position.
                        If (Me.m_TransactionManagerConfigData.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerConfigData.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_SPECIAL_PARAMETER)

                    ' The counter is kept as a Long and compared with
                    ' m_LastConfigurationChangeCount in the measurement branch and again after the
                    ' configuration is read.
                    Me.m_CurrentCofigurationChangeCount = CLng(m_args(iKeyOfSectionStart + PARAM_CONFIGURATION_CHANGE_COUNTER_INDEX).Value)

                    Dim byte_0 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_0).IntValue
                    Dim byte_1 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_1).IntValue
                    Dim byte_2 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_2).IntValue
                    Dim byte_3 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_3).IntValue
                    Dim byte_4 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_4).IntValue
                    Dim byte_5 As Integer = m_args(iKeyOfSectionStart + PARAM_CMD_48_BYTE_5).IntValue
                    ' All six bytes go to the error data; each value must fit 0 to 255 for the
                    ' Byte conversions.
                    Dim byteArray As Byte() = New Byte() {CType(byte_0, Byte), CType(byte_1, Byte), CType(byte_2, Byte), CType(byte_3, Byte), CType(byte_4, Byte), CType(byte_5, Byte)}

                    m_ErrorData = New CErrorData
                    m_ErrorData.CMD_48_Bytes_0_to_5 = byteArray

                    ' Only bytes 0 to 3 are kept, giving the 32 bits that select the detailed
                    ' status items.
                    m_CMD_48_Bytes_0_to_3 = New Byte() {CByte(byte_0), CByte(byte_1), CByte(byte_2), CByte(byte_3)}


                    ' Continues only while a cycle is active.
                    If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                        Me.ReadExtendedDeviceStatus()
                    End If
                End If

            Case CommState.ReadExtendedDeviceStatus

                If (Me.m_TransactionManagerNE107Information.AreReadItemsAllUpdated()) Then
                    ' If all items have been read we can stop the communicating
                    'Update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If (Me.m_TransactionManagerNE107Information.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerNE107Information.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_NE107_PARAMETERS)
                    Dim iKeyofsectionEnd As Integer = SimpleHelpFunctions.ArgIndex(m_args, END_NE107_PARAMETERS)

                    ' Rebuilt from the same bytes as the request, so the set bits here match the
                    ' items that were read.
                    Dim oBits As New BitArray(Me.m_CMD_48_Bytes_0_to_3)

                    ' Adds one detailed status per bit, 32 in all, in bit order, and passes 0 for
                    ' each bit that is clear.
                    For i As Integer = 0 To 31
                        If (oBits.Get(i)) Then
                            m_ErrorData.addDetailedStatus(Me.m_args(iKeyOfSectionStart + DETAILED_STATUS_0_INDEX + i).IntValue)
                        Else
                            m_ErrorData.addDetailedStatus(0)
                        End If
                    Next

                    ' Closed here because the next step may be a block transfer;
                    ' ReadMeasurementValues reopens the connection when it runs.
                    If (m_CommConOpen = True) Then
                        m_Communication.closeConnection()
                        m_CommConOpen = False
                    End If

                    ' Both branches clear the stored time signal, so bytes from an earlier cycle
                    ' are not attached to this cycle's analysis data.
                    If (Me.m_PerformRawDataTransmissionForSignalGraph) Then
                        m_TimeSignalGraphBytes = Nothing
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            ReadTimeSignalData()
                        End If
                    Else
                        m_TimeSignalGraphBytes = Nothing
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            ReadMeasurementValues()
                        End If
                    End If
                End If
            Case CommState.ReadMeasurementValues
                If (Me.m_TransactionManagerMeasurementData.AreReadItemsAllUpdated()) Then

                    'update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If (Me.m_TransactionManagerMeasurementData.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerMeasurementData.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_DEVICE_VARIABLES)
                    ' Unit codes are read once and shared. The length unit applies to sensor
                    ' value, level, distance and both linearized values, and the volume and mass
                    ' units also cover their ullage values.
                    Dim iLengthUnitCode As Integer = CInt(m_args(iKeyOfSectionStart + LENGTH_UNIT_CODE).Value)
                    Dim iMassUnitCode As Integer = CInt(m_args(iKeyOfSectionStart + MASS_UNIT_CODE).Value)
                    Dim iVolumeUnitCode As Integer = CInt(m_args(iKeyOfSectionStart + VOLUME_UNIT_CODE).Value)
                    Dim iVolumeFlowUnitCode As Integer = CInt(m_args(iKeyOfSectionStart + PARAM_VOLUME_FLOW_UNIT_INDEX).Value)
                    Dim iReflectionUnitCode As Integer = CInt(m_args(iKeyOfSectionStart + REFLECTION_UNIT_CODE).Value)

                    m_MeasurementValues = New CMeasurementData
                    m_MeasurementValues.SensorValue = m_args(iKeyOfSectionStart + PARAM_SENSORVALUE_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.SensorValueUnitCode = iLengthUnitCode

                    m_MeasurementValues.LevelValue = m_args(iKeyOfSectionStart + PARAM_LEVEL_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.LevelUnitCode = iLengthUnitCode

                    m_MeasurementValues.DistanceValue = m_args(iKeyOfSectionStart + PARAM_DISTANCE_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.DistanceUnitCode = iLengthUnitCode

                    m_MeasurementValues.ReflectionValue = m_args(iKeyOfSectionStart + PARAM_REFLECTION_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.ReflectionUnitCode = iReflectionUnitCode

                    m_MeasurementValues.LevelLinValue = m_args(iKeyOfSectionStart + PARAM_LEVEL_LIN_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.LevelLinUnitCode = iLengthUnitCode

                    m_MeasurementValues.VolumeValue = m_args(iKeyOfSectionStart + PARAM_VOLUME_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.VolumeUnitCode = iVolumeUnitCode

                    m_MeasurementValues.MassValue = m_args(iKeyOfSectionStart + PARAM_MASS_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.MassUnitCode = iMassUnitCode

                    m_MeasurementValues.DistanceLinValue = m_args(iKeyOfSectionStart + PARAM_DISTANCELIN_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.DistanceLinUnitCode = iLengthUnitCode

                    m_MeasurementValues.UllageVolumeValue = m_args(iKeyOfSectionStart + PARAM_ULLAGE_VOLUME_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.UllageVolumeUnitCode = iVolumeUnitCode

                    m_MeasurementValues.UllageMassValue = m_args(iKeyOfSectionStart + PARAM_ULLAGE_MASS_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.UllageMassUnitCode = iMassUnitCode

                    m_MeasurementValues.VolumeFlow = m_args(iKeyOfSectionStart + PARAM_VOLUME_FLOW_VALUE_INDEX).DoubleValue
                    m_MeasurementValues.VolumeFlowUnit = iVolumeFlowUnitCode

                    m_MeasurementValues.Current = m_args(iKeyOfSectionStart + PARAM_CURRENT).DoubleValue
                    m_MeasurementValues.PercentRange = m_args(iKeyOfSectionStart + PARAM_PERCENT_RANGE).DoubleValue

                    m_MeasurementValues.SensorTemperature = m_args(iKeyOfSectionStart + PARAM_SENSOR_TEMPERATURE).DoubleValue
                    m_MeasurementValues.ConverterTemperature = m_args(iKeyOfSectionStart + PARAM_CONVERTER_TEMPERATURE).DoubleValue

                    ' A changed counter adds the configuration and conversion table steps.
                    ' Otherwise the cycle goes straight to the analysis block transfer, and the
                    ' result reuses the previously read configuration and table.
                    If (Me.m_LastConfigurationChangeCount <> Me.m_CurrentCofigurationChangeCount) Then
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            ReadConfigData()
                        End If
                    Else
                        ' The state is set before the transfer starts, so its sequence reaches the
                        ' analysis branch of NewSequenceAvailable.
                        Me.m_CurrentState = CommState.PerformingBlockTransfer_AnalysisData
                        If (m_CommConOpen = True) Then
                            m_Communication.closeConnection()
                            m_CommConOpen = False
                        End If
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            ' The bytes of sequence &H87 become the CAnalysisData in
                            ' NewSequenceAvailable.
                            Me.m_BlockTransfer.ReadSequence(&H87, Globals.ALL_POSSIBLE_PORTS)
                        End If
                    End If
                End If

            Case CommState.ReadConfigData
                If (Me.m_TransactionManagerConfigData.AreReadItemsAllUpdated()) Then
                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, START_PARAMETER)

                    'update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If (Me.m_TransactionManagerConfigData.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerConfigData.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    ' Header and full configuration are created as new objects each time this step
                    ' runs.
                    m_HeaderInfo = New CHeaderInfo
                    m_HeaderInfo.FirmWareversion = m_args(iKeyOfSectionStart + PARAM_FIRMWARE_VERSION_INDEX).Value
                    m_HeaderInfo.SerialNumber = m_args(iKeyOfSectionStart + PARAM_SERIAL_NUMBER_INDEX).Value
                    m_HeaderInfo.DeviceType = CByte(m_args(iKeyOfSectionStart + PARAM_DEVICE_TYPE_INDEX).IntValue)

                    Me.m_FullConfiguration = New CFullConfiguration

                    Me.m_FullConfiguration.AmplitudeScalingFactor = m_args(iKeyOfSectionStart + PARAM_AMPLITUDE_SCALING_FACTOR_INDEX).DoubleValue
                    Me.m_FullConfiguration.AntennaExtension = m_args(iKeyOfSectionStart + PARAM_ANTENNA_EXTENSION_INDEX).DoubleValue
                    Me.m_FullConfiguration.AntennaType = m_args(iKeyOfSectionStart + PARAM_ANTENNA_TYPE_INDEX).IntValue
                    Me.m_FullConfiguration.BlockingDistance = m_args(iKeyOfSectionStart + PARAM_BLOCKING_DISTANCE_INDEX).DoubleValue

                    ' Chooses which unit class and code to store for the conversion: 4 for length,
                    ' 5 for volume, 6 for mass, 10 for volume flow. For example, a conversion of 5
                    ' takes the value at marker+4. Any other value leaves
                    ' ConversionClassAndUnitCode unset here.
                    Select Case m_args(iKeyOfSectionStart + PARAM_CONVERSION_INDEX).IntValue
                        Case 4 : Me.m_FullConfiguration.ConversionClassAndUnitCode = m_args(iKeyOfSectionStart + PARAM_LENGTH_UNIT_CLASS_AND_CODE_INDEX).IntValue
                        Case 5 : Me.m_FullConfiguration.ConversionClassAndUnitCode = m_args(iKeyOfSectionStart + PARAM_VOLUME_UNIT_CLASS_AND_CODE_INDEX).IntValue
                        Case 6 : Me.m_FullConfiguration.ConversionClassAndUnitCode = m_args(iKeyOfSectionStart + PARAM_MASS_UNIT_CLASS_AND_CODE_INDEX).IntValue
                        Case 10 : Me.m_FullConfiguration.ConversionClassAndUnitCode = m_args(iKeyOfSectionStart + PARAM_VOLUME_FLOW_UNIT_CLASS_AND_CODE_INDEX).IntValue
                    End Select

                    Me.m_FullConfiguration.CorrectionOffset = m_args(iKeyOfSectionStart + PARAM_CORRECTION_OFFSET_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionFactor = m_args(iKeyOfSectionStart + PARAM_CORRECTION_FACTOR_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionOffsetExt = m_args(iKeyOfSectionStart + PARAM_CORRECTION_OFFSET_EXT_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionFactorExt = m_args(iKeyOfSectionStart + PARAM_CORRECTION_FACTOR_EXT_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionOffsetMid = m_args(iKeyOfSectionStart + PARAM_CORRECTION_OFFSET_MID_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionFactorMid = m_args(iKeyOfSectionStart + PARAM_CORRECTION_FACTOR_MID_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionOffsetManual = m_args(iKeyOfSectionStart + PARAM_CORRECTION_OFFSET_MANUAL_INDEX).DoubleValue
                    Me.m_FullConfiguration.CorrectionFactorManual = m_args(iKeyOfSectionStart + PARAM_CORRECTION_FACTOR_MANUAL_INDEX).DoubleValue

                    Me.m_FullConfiguration.CurrentOut1Function = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_FUNCTION_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut1MaxScale = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_MAX_SCALE_INDEX).DoubleValue
                    Me.m_FullConfiguration.CurrentOut1MinScale = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_MIN_SCALE_INDEX).DoubleValue

                    Me.m_FullConfiguration.CurrentOut1Error = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_ERROR_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut1ErrorDelay = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_ERROR_DELAY_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut1Range = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT1_RANGE_INDEX).IntValue

                    Me.m_FullConfiguration.CurrentOut2Function = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_FUNCTION_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut2MaxScale = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_MAX_SCALE_INDEX).DoubleValue
                    Me.m_FullConfiguration.CurrentOut2MinScale = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_MIN_SCALE_INDEX).DoubleValue

                    Me.m_FullConfiguration.CurrentOut2Error = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_ERROR_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut2ErrorDelay = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_ERROR_DELAY_INDEX).IntValue
                    Me.m_FullConfiguration.CurrentOut2Range = m_args(iKeyOfSectionStart + PARAM_CURRENT_OUTPUT2_RANGE_INDEX).IntValue

                    Me.m_FullConfiguration.DistancePiece = m_args(iKeyOfSectionStart + PARAM_DISTANCE_PIECE_INDEX).DoubleValue
                    Me.m_FullConfiguration.EmptySpectrumEnabled = m_args(iKeyOfSectionStart + PARAM_EMPTY_SPECTRUM_ENABLED_INDEX).IntValue

                    Me.m_FullConfiguration.GasPhaseEpsilonR = m_args(iKeyOfSectionStart + PARAM_GAS_PHASE_EPSILON_R_INDEX).DoubleValue

                    Me.m_FullConfiguration.HMI_Language = m_args(iKeyOfSectionStart + PARAM_HMI_LANGUAGE_INDEX).IntValue
                    Me.m_FullConfiguration.LengthUnitCodeAndClass = m_args(iKeyOfSectionStart + PARAM_LENGTH_UNIT_CLASS_AND_CODE_INDEX).IntValue

                    Me.m_FullConfiguration.LongTag = m_args(iKeyOfSectionStart + PARAM_LONG_TAG_INDEX).Value

                    Me.m_FullConfiguration.MeasuringMode = m_args(iKeyOfSectionStart + PARAM_MEASURING_MODE_INDEX).IntValue
                    Me.m_FullConfiguration.MinimumPeakRequired = m_args(iKeyOfSectionStart + PARAM_MINIMUM_PEAK_REQUIRED_INDEX).DoubleValue
                    Me.m_FullConfiguration.MinimumPlausibilityWindow = m_args(iKeyOfSectionStart + PARAM_MINIMUM_PLAUSIBILITY_WINDOW_INDEX).DoubleValue
                    Me.m_FullConfiguration.MultipleReflectionEnabled = m_args(iKeyOfSectionStart + PARAM_MULTIPLE_REFLECTION_ENABLED_INDEX).IntValue
                    Me.m_FullConfiguration.OverfillDetectionEnabled = m_args(iKeyOfSectionStart + PARAM_OVERFILL_DETECTION_ENABLED_INDEX).IntValue
                    Me.m_FullConfiguration.OverfillDetectionThreshold = m_args(iKeyOfSectionStart + PARAM_OVERFILL_DETECTION_THRESHOLD_INDEX).DoubleValue

                    Me.m_FullConfiguration.ProductEpsilonR = m_args(iKeyOfSectionStart + PARAM_PRODUCT_EPSILON_R_INDEX).DoubleValue

                    Me.m_FullConfiguration.ReferenceOffset = m_args(iKeyOfSectionStart + PARAM_REFERENCE_OFFSET_INDEX).DoubleValue

                    ' SIL and WHG flags are narrowed to Byte, and the sub-band, point and filter
                    ' settings below to UShort, so device values must fit those ranges.
                    Me.m_FullConfiguration.SilEnabled = CByte(m_args(iKeyOfSectionStart + PARAM_SIL_ENABLED_INDEX).IntValue)

                    Me.m_FullConfiguration.StillwellDiameter = m_args(iKeyOfSectionStart + PARAM_STILLWELL_DIAMETER_INDEX).DoubleValue
                    Me.m_FullConfiguration.StillwellHeight = m_args(iKeyOfSectionStart + PARAM_STILLWELL_HEIGHT_INDEX).DoubleValue
                    Me.m_FullConfiguration.Tag = m_args(iKeyOfSectionStart + PARAM_TAG_INDEX).Value
                    Me.m_FullConfiguration.TankBottomOffset = m_args(iKeyOfSectionStart + PARAM_TANK_BOTTOM_OFFSET_INDEX).DoubleValue
                    Me.m_FullConfiguration.TankHeight = m_args(iKeyOfSectionStart + PARAM_TANK_HEIGHT_INDEX).DoubleValue
                    Me.m_FullConfiguration.TankType = m_args(iKeyOfSectionStart + PARAM_TANK_TYPE_INDEX).IntValue
                    Me.m_FullConfiguration.TimeConstant = m_args(iKeyOfSectionStart + PARAM_TIME_CONSTANT_INDEX).DoubleValue
                    Me.m_FullConfiguration.TrackingVelocity = m_args(iKeyOfSectionStart + PARAM_TRACKING_VELOCITY_INDEX).DoubleValue
                    Me.m_FullConfiguration.WhgEnabled = CByte(m_args(iKeyOfSectionStart + PARAM_WHG_ENABLED_INDEX).IntValue)

                    Me.m_FullConfiguration.NumberOfSubBAnds = CUShort(m_args(iKeyOfSectionStart + PARAM_NUMBER_OF_SUB_BANDS_INDEX).IntValue)
                    Me.m_FullConfiguration.NumberOfPoints = CUShort(m_args(iKeyOfSectionStart + PARAM_NUMBER_OF_POINTS_INDEX).IntValue)
                    Me.m_FullConfiguration.HighPassFilterType = CUShort(m_args(iKeyOfSectionStart + PARAM_HIGH_PASS_FILTER_TYPE_INDEX).IntValue)

                    ' Also keeps the raw conversion value that drove the unit selection above.
                    Me.m_FullConfiguration.ConversionType = m_args(iKeyOfSectionStart + PARAM_CONVERSION_INDEX).IntValue

                    ' Closed before the branch because both follow-up paths either reopen the
                    ' connection or hand over to the block transfer.
                    If (m_CommConOpen = True) Then
                        m_Communication.closeConnection()
                        m_CommConOpen = False
                    End If

                    ' m_LastConfigurationChangeCount is updated only in NewSequenceAvailable.
                    ' After ReadConfigData the comparison therefore still differs as it did in the
                    ' measurement branch, and the conversion table is read next.
                    If (Me.m_LastConfigurationChangeCount <> Me.m_CurrentCofigurationChangeCount) Then
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            StartReadingConversionTable()
                        End If
                    Else
                        Me.m_CurrentState = CommState.PerformingBlockTransfer_AnalysisData
                        If (m_CommConOpen = True) Then
                            m_Communication.closeConnection()
                            m_CommConOpen = False
                        End If
                        If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                            Me.m_BlockTransfer.ReadSequence(&H87, Globals.ALL_POSSIBLE_PORTS)
                        End If
                    End If

                End If

            Case CommState.ReadConversionTableInformation

                If (Me.m_TransactionManagerConversionTable.AreReadItemsAllUpdated) Then

                    'update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If (Me.m_TransactionManagerConversionTable.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerConversionTable.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    ' Values for the two information items were just copied into m_args, so they
                    ' are read back by offset.
                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, CONVERSION_TABLE_INFORMATION)

                    Me.m_ConversionTableType = m_args(iKeyOfSectionStart + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue
                    Dim iNumberDataPairs As Integer = m_args(iKeyOfSectionStart + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).IntValue
                    Dim iParameterSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, CONVERSION_TABLE_PARAMETER)
                    ' The upper bound comes from the arguments after the parameter marker. With 50
                    ' arguments and the marker at index 29, (50 - 1 - 29) \ 4 = 5 pairs. A
                    ' reported count of 8 becomes 5 and a negative one becomes 0, so ReadDataPairs
                    ' stays inside m_args.
                    Dim iMaxDataPairs As Integer = Math.Max(0, (Me.m_args.Length - 1 - iParameterSectionStart) \ SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK)
                    Me.m_ConversionTableNumberDataPairs = Math.Max(0, Math.Min(iNumberDataPairs, iMaxDataPairs))

                    If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                        ReadDataPairs()
                    End If
                End If
            Case CommState.ReadConversionTableParameter
                If (Me.m_TransactionManagerConversionTable.AreReadItemsAllUpdated) Then

                    'update data in my dataset
                    For i As Integer = 0 To Me.m_args.Length - 1
                        If (Me.m_TransactionManagerConversionTable.ContainsRead(m_args(i).CommunicationItem)) Then
                            m_args(i).Value = Me.m_TransactionManagerConversionTable.GetReadValue(m_args(i).CommunicationItem)
                        End If
                    Next

                    ' The arrays are resized to the pair count, keeping existing entries, and then
                    ' overwritten below.
                    ReDim Preserve Me.m_ConversionTableMeasuredDistance(Me.m_ConversionTableNumberDataPairs - 1)
                    ReDim Preserve Me.m_ConversionTableLinearizedDistance(Me.m_ConversionTableNumberDataPairs - 1)

                    Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, CONVERSION_TABLE_PARAMETER)

                    For i As Integer = 0 To Me.m_ConversionTableNumberDataPairs - 1
                        ' Pair i reads the measured distance from marker + 2 + 4i and the
                        ' linearized distance from marker + 4 + 4i; for i = 1 that is marker+6 and
                        ' marker+8. Values are stored as Single.
                        Me.m_ConversionTableMeasuredDistance(i) = m_args(iKeyOfSectionStart + 2 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).DoubleValue
                        Me.m_ConversionTableLinearizedDistance(i) = m_args(iKeyOfSectionStart + 4 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).DoubleValue
                    Next


                    m_ConversionTable = New CConversionTable
                    m_ConversionTable.ConvTableType = Me.m_ConversionTableType
                    m_ConversionTable.NumberOfPoints = Me.m_ConversionTableNumberDataPairs
                    m_ConversionTable.LinearizedDistance = Me.m_ConversionTableLinearizedDistance
                    m_ConversionTable.MeasuredDistance = Me.m_ConversionTableMeasuredDistance

                    If (Me.m_CurrentState <> CommState.WaitingForAction) Then
                        ' Ends the item reads and starts the analysis block transfer.
                        CommunicationReadEndedCorrect()
                    End If

                End If
        End Select

    End Sub
    

    ''' <summary>
    ''' When CBlockTransfer reports its connection closed, the shared connection is closed here too
    ''' if it is still marked open, and the cycle returns to idle.
    ''' </summary>
    Private Sub BlockTransferReadCommunicationClosed() Handles m_BlockTransfer.ConnectionClosed

        If (m_CommConOpen = True) Then
            m_Communication.closeConnection()
            m_CommConOpen = False
            m_CurrentState = CommState.WaitingForAction
        End If
    End Sub

    ''' <summary>
    ''' Receives each finished block sequence. In the time signal step, the bytes are kept and the
    ''' cycle returns to item reads. Otherwise the open flag is cleared without calling
    ''' closeConnection, and the current state decides whether the bytes are analysis or empty
    ''' spectrum data.
    ''' </summary>
    Private Sub NewSequenceAvailable(ByVal a_BlockTransferData() As Byte) Handles m_BlockTransfer.NewSequenceAvailable

        If (m_CurrentState = CommState.ReadTimeSignalData) Then
            'store data
            m_TimeSignalGraphBytes = a_BlockTransferData

            ReadMeasurementValues()

        Else
            m_CommConOpen = False
            If (m_CurrentState = CommState.PerformingBlockTransfer_AnalysisData) Then
                m_AnalysisData = New CAnalysisData(a_BlockTransferData)
                ' m_TimeSignalGraphBytes is Nothing unless the time signal step ran in this cycle.
                m_AnalysisData.setTimeSignalAsBytes(m_TimeSignalGraphBytes)

                ' A changed counter also fetches the empty spectrum with sequence &H85 before
                ' raising the result. Either way the last-seen counter is synchronised, so the
                ' next cycle skips configuration, conversion table and empty spectrum unless the
                ' device counter moves again.
                If (Me.m_LastConfigurationChangeCount <> Me.m_CurrentCofigurationChangeCount) Then
                    m_CurrentState = CommState.PerformingBlockTransfer_EmptySpectrum
                    m_BlockTransfer.ReadSequence(&H85, Globals.ALL_POSSIBLE_PORTS)
                    Me.m_LastConfigurationChangeCount = Me.m_CurrentCofigurationChangeCount
                Else
                    m_CurrentState = CommState.WaitingForAction
                    ' The result combines this cycle's measurements, analysis and error data with
                    ' the configuration, table, header and empty spectrum last read, and is
                    ' stamped with the local time.
                    RaiseEvent TrendDataRead(New CTrendData(m_MeasurementValues, m_EmptySpectrumData, m_AnalysisData, m_FullConfiguration, m_ConversionTable, m_HeaderInfo, m_ErrorData, DateTime.Now))
                    Me.m_LastConfigurationChangeCount = Me.m_CurrentCofigurationChangeCount
                End If

            ElseIf (m_CurrentState = CommState.PerformingBlockTransfer_EmptySpectrum) Then
                ' The last-seen counter was already updated when this transfer was started.
                m_EmptySpectrumData = New CEmptySpectrumData(a_BlockTransferData)
                m_CurrentState = CommState.WaitingForAction
                RaiseEvent TrendDataRead(New CTrendData(m_MeasurementValues, m_EmptySpectrumData, m_AnalysisData, m_FullConfiguration, m_ConversionTable, m_HeaderInfo, m_ErrorData, DateTime.Now))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Conversion table reading begins with the information step; ReadAsyncEvent then calls
    ''' ReadDataPairs.
    ''' </summary>
    Private Sub StartReadingConversionTable()
        ReadTableInformation()
    End Sub

    ''' <summary>
    ''' Setting the last-seen counter to -1 makes the next cycle read configuration, conversion
    ''' table and empty spectrum again, provided the device counter is non-negative.
    ''' </summary>
    Private Sub CommunicationReadEndedIncorrect()
        CancelCommunication()
        Me.m_LastConfigurationChangeCount = -1
    End Sub

    ''' <summary>
    ''' Starts the analysis block transfer at most once. If the state already is
    ''' PerformingBlockTransfer_AnalysisData, the call does nothing, so a second call does not start
    ''' another transfer.
    ''' </summary>
    Private Sub CommunicationReadEndedCorrect()
        If Me.m_CurrentState <> CommState.PerformingBlockTransfer_AnalysisData Then
            Me.m_CurrentState = CommState.PerformingBlockTransfer_AnalysisData
            If (m_CommConOpen = True) Then
                m_Communication.closeConnection()
                m_CommConOpen = False
            End If

            Me.m_BlockTransfer.ReadSequence(&H87, Globals.ALL_POSSIBLE_PORTS)
        End If
    End Sub

    ''' <summary>
    ''' Reads the table's variable code and pair count in one group. The connection is opened if it
    ''' is closed, which it is after the configuration step.
    ''' </summary>
    Private Sub ReadTableInformation()

        m_CurrentState = CommState.ReadConversionTableInformation

        Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, CONVERSION_TABLE_INFORMATION)
        Dim sItems(1) As String

        sItems(0) = m_args(iKeyOfSectionStart + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).CommunicationItem
        sItems(1) = m_args(iKeyOfSectionStart + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).CommunicationItem

        If (m_CommConOpen = False) Then
            m_Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.vtPolling)
            m_CommConOpen = True
        End If

        m_TransactionManagerConversionTable.Clear()
        m_TransactionManagerConversionTable.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
        m_Communication.readAsyncGroup(sItems)
    End Sub

    ''' <summary>
    ''' Requests four items per pair, in the order they follow the parameter marker. With 2 pairs
    ''' the request has 8 items, and the second pair comes from marker+5 to marker+8.
    ''' </summary>
    Private Sub ReadDataPairs()

        m_CurrentState = CommState.ReadConversionTableParameter

        Dim iKeyOfSectionStart As Integer = SimpleHelpFunctions.ArgIndex(m_args, CONVERSION_TABLE_PARAMETER)
        ' With zero pairs the upper bound is -1, which gives an empty array.
        Dim sItems(m_ConversionTableNumberDataPairs * SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK - 1) As String

        For i As Integer = 0 To Me.m_ConversionTableNumberDataPairs - 1
            sItems(i * SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK + 0) = m_args(iKeyOfSectionStart + 1 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).CommunicationItem
            sItems(i * SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK + 1) = m_args(iKeyOfSectionStart + 2 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).CommunicationItem
            sItems(i * SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK + 2) = m_args(iKeyOfSectionStart + 3 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).CommunicationItem
            sItems(i * SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK + 3) = m_args(iKeyOfSectionStart + 4 + SIZE_OF_CONVERSIONTABLE_COMMUNICATION_READ_BLOCK * i).CommunicationItem
        Next

        'no enterprise and long range device 
        If (Me.m_ConversionTableNumberDataPairs = 0) Then
            m_ConversionTable = New CConversionTable
            m_ConversionTable.ConvTableType = Me.m_ConversionTableType

            m_ConversionTable.NumberOfPoints = Me.m_ConversionTableNumberDataPairs
            m_ConversionTable.LinearizedDistance = Me.m_ConversionTableLinearizedDistance
            m_ConversionTable.MeasuredDistance = Me.m_ConversionTableMeasuredDistance
            CommunicationReadEndedCorrect()
        End If

        ' The manager is filled before the group read so that the replies can be matched to their
        ' items.
        m_TransactionManagerConversionTable.Clear()
        m_TransactionManagerConversionTable.AddTransactions(sItems, CTransactionManager.TransactionType.Read)
        m_Communication.readAsyncGroup(sItems)

    End Sub

End Class
