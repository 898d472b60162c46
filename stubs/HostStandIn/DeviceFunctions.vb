' Device stand-in, device functions: stands in for the transmitter's function protocol (the device
' can't be had here). Six items describe the device's function: scope, channel, code, step, state
' and the remaining time in seconds.
' - Idle is scope 251, channel 250, code 251, step 251 with state 0.
' - A write of scope/channel/code/step that is not the idle pattern starts that function (step): it
'   reads busy (state 3 with the remaining time) for BusyTime milliseconds, then done (state 0, time
'   0; or state 255 "failed" when Fails is set), keeping its scope/channel/code/step; with Hangs
'   set it reads busy until it is reset.
' - A write of the idle pattern (the reset) ends any function at once and returns the device to idle.
' - Values the user writes while a function runs are stored as usual and kept in ValuesWritten.
' Values set directly on the device (DeviceStandIn.Item) are answered as they are until the next
' function write.
Imports System.Globalization

''' <summary>The device's function protocol (scope, channel, code, step, state, time).</summary>
Public Class DeviceFunctions
    Implements IDeviceBehaviour

    Public Const ITEM_SCOPE As String = "FunctionScope"
    Public Const ITEM_CHANNEL As String = "FunctionChannel"
    Public Const ITEM_CODE As String = "FunctionCode"
    Public Const ITEM_STEP As String = "FunctionStep"
    Public Const ITEM_STATE As String = "FunctionState"
    Public Const ITEM_TIME As String = "FunctionTime"

    Private Const IDLE_SCOPE As Integer = 251
    Private Const IDLE_CHANNEL As Integer = 250
    Private Const IDLE_CODE As Integer = 251
    Private Const IDLE_STEP As Integer = 251

    Private Const STATE_DONE As Integer = 0
    Private Const STATE_BUSY As Integer = 3
    Private Const STATE_FAILED As Integer = 255

    Private Shared ReadOnly FUNCTION_ITEMS As String() = {ITEM_SCOPE, ITEM_CHANNEL, ITEM_CODE, ITEM_STEP, ITEM_STATE, ITEM_TIME}

    Private ReadOnly m_Lock As New Object()
    ''' <summary>When the running function is done; Nothing when no started function is running.</summary>
    Private m_BusyUntil As Date?

    ''' <summary>How long a started function (step) reads busy, in milliseconds.</summary>
    Public Property BusyTime As Integer = 300
    ''' <summary>A started function ends failed (state 255) instead of done.</summary>
    Public Property Fails As Boolean
    ''' <summary>A started function never ends: it reads busy with BusyTime left until it is reset.</summary>
    Public Property Hangs As Boolean
    ''' <summary>When not 0, every read of a function item is answered with this response code.</summary>
    Public Property ResponseCode As Byte
    ''' <summary>Each function (step) started, "scope/channel/code/step", and "reset" for each reset, in order.</summary>
    Public ReadOnly History As New List(Of String)
    ''' <summary>Values written while a function ran: "code/step: item=value".</summary>
    Public ReadOnly ValuesWritten As New List(Of String)

    Public Sub New(ByVal a_Device As DeviceStandIn)
        For Each l_Item As String In FUNCTION_ITEMS
            If Not a_Device.HasItem(l_Item) Then
                a_Device.Item(l_Item) = If(l_Item = ITEM_SCOPE OrElse l_Item = ITEM_CODE OrElse l_Item = ITEM_STEP, "251",
                                           If(l_Item = ITEM_CHANNEL, "250", "0"))
            End If
        Next
    End Sub

    ''' <summary>True when the device reads idle: the idle pattern with state 0.</summary>
    Public Function IsIdle(ByVal a_Device As DeviceStandIn) As Boolean
        Return IsIdlePattern(a_Device) AndAlso Number(a_Device, ITEM_STATE) = STATE_DONE
    End Function

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items As String(), ByVal a_Values As String()) Implements IDeviceBehaviour.AfterWrite
        Dim l_FunctionWrite As Boolean = a_Items.Any(Function(a_Item) Array.IndexOf(FUNCTION_ITEMS, a_Item) >= 0)
        SyncLock m_Lock
            If Not l_FunctionWrite Then
                If Not IsIdlePattern(a_Device) Then
                    For i As Integer = 0 To a_Items.Length - 1
                        ValuesWritten.Add(Number(a_Device, ITEM_CODE) & "/" & Number(a_Device, ITEM_STEP) & ": " & a_Items(i) & "=" & a_Device.Item(a_Items(i)))
                    Next
                End If
                Return
            End If
            If IsIdlePattern(a_Device) Then
                m_BusyUntil = Nothing
                History.Add("reset")
                SetState(a_Device, STATE_DONE, 0)
            Else
                m_BusyUntil = Date.UtcNow.AddMilliseconds(BusyTime)
                History.Add(Number(a_Device, ITEM_SCOPE) & "/" & Number(a_Device, ITEM_CHANNEL) & "/" & Number(a_Device, ITEM_CODE) & "/" & Number(a_Device, ITEM_STEP))
                SetState(a_Device, STATE_BUSY, BusyTime / 1000.0)
            End If
        End SyncLock
    End Sub

    ''' <summary>State and remaining time of a started function as of now.</summary>
    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        If Array.IndexOf(FUNCTION_ITEMS, a_Item) < 0 Then
            Return 0
        End If
        If ResponseCode <> 0 Then
            Return ResponseCode
        End If
        SyncLock m_Lock
            If m_BusyUntil.HasValue AndAlso Hangs Then
                m_BusyUntil = Date.UtcNow.AddMilliseconds(BusyTime)
            End If
            If m_BusyUntil.HasValue Then
                Dim l_Remaining As Double = (m_BusyUntil.Value - Date.UtcNow).TotalMilliseconds
                If l_Remaining > 0 Then
                    ' The remaining time in seconds, rounded up to 10 ms.
                    SetState(a_Device, STATE_BUSY, Math.Ceiling(l_Remaining / 10) / 100)
                Else
                    m_BusyUntil = Nothing
                    SetState(a_Device, If(Fails, STATE_FAILED, STATE_DONE), 0)
                End If
            End If
        End SyncLock
        Return 0
    End Function

    Private Shared Function IsIdlePattern(ByVal a_Device As DeviceStandIn) As Boolean
        Return Number(a_Device, ITEM_SCOPE) = IDLE_SCOPE AndAlso Number(a_Device, ITEM_CHANNEL) = IDLE_CHANNEL AndAlso
               Number(a_Device, ITEM_CODE) = IDLE_CODE AndAlso Number(a_Device, ITEM_STEP) = IDLE_STEP
    End Function

    Private Shared Function Number(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Integer
        Return CInt(Math.Round(FunctionArgument.ToDouble(a_Device.Item(a_Item))))
    End Function

    Private Shared Sub SetState(ByVal a_Device As DeviceStandIn, ByVal a_State As Integer, ByVal a_Seconds As Double)
        a_Device.Item(ITEM_STATE) = a_State.ToString(CultureInfo.InvariantCulture)
        a_Device.Item(ITEM_TIME) = a_Seconds.ToString("0.###", CultureInfo.InvariantCulture)
    End Sub

End Class
