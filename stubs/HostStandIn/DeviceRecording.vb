' Device stand-in, empty spectrum recording: stands in for the transmitter's device function
' "record the empty spectrum" (function code 7; the device can't be had here), as far as the empty
' spectrum screens use it, on the function items of their own parameters (ESR_...).
'   Function items: scope, channel, code, step (written), state and time (read). Idle they read
'   251/251/251/250 with state 0; the reset pattern 251/251/251/250 ends a running function.
'   Step 1 starts the function, the recording parameters follow (unit, partial distance, type).
'   Step 2 records: the state reads 3 (busy) with the remaining seconds for RecordingTime, then 0;
'   meanwhile the block transfer is access restricted. When it is done the device recomputes the
'   empty spectrum from its values (DeviceBlockTransfer.RecordEmptySpectrum), served on its ports.
'   Step 3 accepts it (the screen writes the enabled flag before).
Imports System.Globalization

''' <summary>The device function that records the empty spectrum.</summary>
Public Class DeviceRecording
    Implements IDeviceBehaviour

#Region "Constants"

    Private Const ITEM_SCOPE As String = "ESR_FunctionScope"
    Private Const ITEM_CHANNEL As String = "ESR_FunctionChannel"
    Public Const ITEM_CODE As String = "ESR_FunctionCode"
    Public Const ITEM_STEP As String = "ESR_FunctionStep"
    Private Const ITEM_STATE As String = "ESR_FunctionState"
    Private Const ITEM_TIME As String = "ESR_FunctionTime"
    Private Const ITEM_UNIT As String = "ESR_RecordingUnit"
    Private Const ITEM_PARTIAL_DISTANCE As String = "ESR_PartialDistance"
    Private Const ITEM_TYPE As String = "ESR_RecordingType"

    Private Const FUNCTION_RECORD_EMPTY_SPECTRUM As Integer = 7
    Private Const STEP_RECORD As Integer = 2
    Private Const NONE As Integer = 251
    Private Const NO_CHANNEL As Integer = 250
    Private Const STATE_DONE As Integer = 0
    Private Const STATE_BUSY As Integer = 3

#End Region

    Private ReadOnly m_Device As DeviceStandIn
    Private ReadOnly m_Lock As New Object()
    ''' <summary>While recording: when it is done.</summary>
    Private m_RecordingEnd As DateTime?

    Public Sub New(ByVal a_Device As DeviceStandIn)
        m_Device = a_Device
    End Sub

    ''' <summary>How long step 2 records, in seconds.</summary>
    Public Property RecordingTime As Double = 1.0

#Region "IDeviceBehaviour"

    ''' <summary>A write of the function items starts a step, or ends the function with the reset pattern.</summary>
    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
        If Not a_Items.Contains(ITEM_STEP, StringComparer.OrdinalIgnoreCase) Then
            Return
        End If
        Dim l_Code As Integer = CInt(m_Device.Number(ITEM_CODE))
        Dim l_Step As Integer = CInt(m_Device.Number(ITEM_STEP))
        SyncLock m_Lock
            If l_Code = FUNCTION_RECORD_EMPTY_SPECTRUM AndAlso l_Step = STEP_RECORD Then
                m_RecordingEnd = DateTime.UtcNow.AddSeconds(RecordingTime)
                SetAccessRestricted(True)
            ElseIf l_Code = NONE AndAlso l_Step = NONE AndAlso CInt(m_Device.Number(ITEM_SCOPE)) = NONE AndAlso CInt(m_Device.Number(ITEM_CHANNEL)) = NO_CHANNEL Then
                ' Reset: a recording still running is dropped.
                If m_RecordingEnd.HasValue Then
                    m_RecordingEnd = Nothing
                    SetAccessRestricted(False)
                End If
            End If
        End SyncLock
        UpdateState()
    End Sub

    ''' <summary>The state and time follow the recording.</summary>
    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        If String.Equals(a_Item, ITEM_STATE, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(a_Item, ITEM_TIME, StringComparison.OrdinalIgnoreCase) Then
            UpdateState()
        End If
        Return 0
    End Function

#End Region

    ''' <summary>Busy with the remaining seconds while recording; at its end the empty spectrum is recorded.</summary>
    Private Sub UpdateState()
        SyncLock m_Lock
            Dim l_Remaining As Double = 0
            If m_RecordingEnd.HasValue Then
                l_Remaining = (m_RecordingEnd.Value - DateTime.UtcNow).TotalSeconds
                If l_Remaining <= 0 Then
                    m_RecordingEnd = Nothing
                    Dim l_BlockTransfer As DeviceBlockTransfer = m_Device.Behaviours.OfType(Of DeviceBlockTransfer)().FirstOrDefault()
                    If l_BlockTransfer IsNot Nothing Then
                        l_BlockTransfer.RecordEmptySpectrum(CInt(m_Device.Number(ITEM_TYPE)), InMeters(m_Device.Number(ITEM_PARTIAL_DISTANCE), CInt(m_Device.Number(ITEM_UNIT))))
                    End If
                    SetAccessRestricted(False)
                End If
            End If
            If m_RecordingEnd.HasValue Then
                m_Device.Item(ITEM_STATE) = STATE_BUSY.ToString()
                m_Device.Item(ITEM_TIME) = Math.Max(0.01, Math.Round(l_Remaining, 2)).ToString(CultureInfo.InvariantCulture)
            Else
                m_Device.Item(ITEM_STATE) = STATE_DONE.ToString()
                m_Device.Item(ITEM_TIME) = "0"
            End If
        End SyncLock
    End Sub

    Private Sub SetAccessRestricted(ByVal a_Restricted As Boolean)
        For Each l_BlockTransfer As DeviceBlockTransfer In m_Device.Behaviours.OfType(Of DeviceBlockTransfer)()
            l_BlockTransfer.AccessRestricted = a_Restricted
        Next
    End Sub

    ''' <summary>A length in the device's unit codes (17708 ft, 17709 m, 17711 in, 17712 cm, 17713 mm) in meters.</summary>
    Private Shared Function InMeters(ByVal a_Value As Double, ByVal a_UnitCode As Integer) As Double
        Select Case a_UnitCode
            Case 17708 : Return a_Value * 0.3048
            Case 17711 : Return a_Value * 0.0254
            Case 17712 : Return a_Value * 0.01
            Case 17713 : Return a_Value * 0.001
            Case Else : Return a_Value
        End Select
    End Function

End Class
