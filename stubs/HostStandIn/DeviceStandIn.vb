' Device stand-in: a plain stand-in for the HART radar level transmitter (the device can't be had
' here). It keeps each communication item's value, answers reads with it and stores writes (a
' command with request data), asynchronously, raising the events of the host's ICommunication.
' What a job needs beyond that (functions, simulation, tables, block transfer, ...) comes in as an
' IDeviceBehaviour.
Imports System.Threading

''' <summary>A part of the device's behaviour beyond keeping values.</summary>
Public Interface IDeviceBehaviour
    ''' <summary>Called after a command stored its request values; may change other values.</summary>
    Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items As String(), ByVal a_Values As String())
    ''' <summary>Called before an item is answered; may change its value or answer an error (response code, else 0).</summary>
    Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte
End Interface

''' <summary>The event arguments of one item's answer.</summary>
Public Class CommItemEventArgs
    Implements IReadItemEventArgs

    Public Sub New(ByVal a_Item As String, ByVal a_Value As String, ByVal a_ResponseCode As Byte, ByVal a_Text As String)
        Item = a_Item
        Value = a_Value
        ResponseCode = If(a_ResponseCode = 0, New Byte() {}, New Byte() {a_ResponseCode, 0})
        ResponseCodeText = a_Text
    End Sub

    Public ReadOnly Property Item As String Implements ICommunicationItemEventArgs.Item
    Public ReadOnly Property ResponseCode As Byte() Implements ICommunicationItemEventArgs.ResponseCode
    Public ReadOnly Property ResponseCodeText As String Implements ICommunicationItemEventArgs.ResponseCodeText
    Public ReadOnly Property Value As String Implements IReadItemEventArgs.Value
End Class

Public Class DeviceStandIn
    Implements ICommunication

    Public Event ReadAsyncEvent As ReadAsyncEventHandler Implements ICommunication.ReadAsyncEvent
    Public Event WriteAsyncEvent As CommItemEventHandler Implements ICommunication.WriteAsyncEvent
    Public Event ErrorAsyncEvent As CommItemEventHandler Implements ICommunication.ErrorAsyncEvent

    Private ReadOnly m_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_Lock As New Object()
    Private m_Generation As Integer
    Private m_LastAnswer As Tasks.Task = Tasks.Task.FromResult(0)
    Private m_QueuedAnswers As Integer

    ''' <summary>The behaviours beyond keeping values.</summary>
    Public ReadOnly Behaviours As New List(Of IDeviceBehaviour)
    ''' <summary>Every command's request values, "item=value", in order.</summary>
    Public ReadOnly WriteLog As New List(Of String)
    ''' <summary>Delay of an answer in milliseconds.</summary>
    Public Property ResponseDelay As Integer = 5
    ''' <summary>The answers requested and not yet given.</summary>
    Public ReadOnly Property QueuedAnswers As Integer
        Get
            Return Volatile.Read(m_QueuedAnswers)
        End Get
    End Property
    ''' <summary>True while a connection is open.</summary>
    Public Property IsConnected As Boolean

    Public Sub New(ByVal a_Values As IDictionary(Of String, String))
        For Each l_Pair As KeyValuePair(Of String, String) In a_Values
            m_Values(l_Pair.Key) = l_Pair.Value
        Next
    End Sub

    ''' <summary>An item's value, or Nothing when the device has no such item.</summary>
    Public Property Item(ByVal a_Item As String) As String
        Get
            SyncLock m_Lock
                Dim l_Value As String = Nothing
                m_Values.TryGetValue(a_Item, l_Value)
                Return l_Value
            End SyncLock
        End Get
        Set(ByVal value As String)
            SyncLock m_Lock
                m_Values(a_Item) = value
            End SyncLock
        End Set
    End Property

    ''' <summary>A text as a number (invariant culture), or the default when it is missing or no number.</summary>
    Public Shared Function ToNumber(ByVal a_Text As String, Optional ByVal a_Default As Double = 0) As Double
        Dim l_Value As Double
        If a_Text IsNot Nothing AndAlso Double.TryParse(a_Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, l_Value) Then
            Return l_Value
        End If
        Return a_Default
    End Function

    ''' <summary>An item's value as a number, or the default when the device has none.</summary>
    Public Function Number(ByVal a_Item As String, Optional ByVal a_Default As Double = 0) As Double
        Return ToNumber(Item(a_Item), a_Default)
    End Function

    Public Function HasItem(ByVal a_Item As String) As Boolean
        SyncLock m_Lock
            Return m_Values.ContainsKey(a_Item)
        End SyncLock
    End Function

    Public Function openConnection() As Boolean Implements ICommunication.openConnection
        IsConnected = True
        Return True
    End Function

    Public Function openConnection(ByVal a_validate As TValidateType) As Boolean Implements ICommunication.openConnection
        Return openConnection()
    End Function

    Public Sub closeConnection() Implements ICommunication.closeConnection
        IsConnected = False
    End Sub

    ''' <summary>Answers of requests made before this call are not sent any more.</summary>
    Public Sub abortAllAsync() Implements ICommunication.abortAllAsync
        Interlocked.Increment(m_Generation)
    End Sub

    Public Sub readAsync(ByVal a_item As String) Implements ICommunication.readAsync
        readAsyncGroup(New String() {a_item})
    End Sub

    Public Sub readAsyncGroup(ByVal a_items() As String) Implements ICommunication.readAsyncGroup
        readAsyncGroup(New String() {}, New String() {}, a_items)
    End Sub

    ''' <summary>A command: the request values are stored first, then each requested item is answered.</summary>
    Public Sub readAsyncGroup(ByVal a_requestItems() As String, ByVal a_requestValues() As String, ByVal a_requestedItems() As String) Implements ICommunication.readAsyncGroup
        Dim l_Items As String() = CType(a_requestItems.Clone(), String())
        Dim l_Values As String() = CType(a_requestValues.Clone(), String())
        Dim l_Requested As String() = CType(a_requestedItems.Clone(), String())
        Dim l_Generation As Integer = m_Generation
        Answer(Sub()
                   If l_Items.Length > 0 Then
                       Write(l_Items, l_Values)
                   End If
                   For Each l_Item As String In l_Requested
                       If l_Generation <> m_Generation Then
                           Return
                       End If
                       Dim l_Args As CommItemEventArgs = Read(l_Item)
                       If l_Args.ResponseCode.Length > 0 Then
                           RaiseEvent ErrorAsyncEvent(l_Args)
                       Else
                           RaiseEvent ReadAsyncEvent(l_Args)
                       End If
                   Next
               End Sub)
    End Sub

    ''' <summary>The complete read: reports the progress in steps, then 100 with no error; the values stay here, where every read takes them.</summary>
    Public Sub readCompleteDeviceAsync(ByVal a_progress As ProgressDelegate) Implements ICommunication.readCompleteDeviceAsync
        Answer(Sub()
                   For l_Percent As Integer = 0 To 100 Step 25
                       If a_progress IsNot Nothing Then
                           a_progress(l_Percent, "")
                       End If
                   Next
               End Sub)
    End Sub

    ''' <summary>Stores a command's request values and runs the behaviours.</summary>
    Public Sub Write(ByVal a_Items As String(), ByVal a_Values As String())
        SyncLock m_Lock
            For i As Integer = 0 To a_Items.Length - 1
                m_Values(a_Items(i)) = If(i < a_Values.Length, a_Values(i), "")
                WriteLog.Add(a_Items(i) & "=" & m_Values(a_Items(i)))
            Next
        End SyncLock
        For Each l_Behaviour As IDeviceBehaviour In Behaviours
            l_Behaviour.AfterWrite(Me, a_Items, a_Values)
        Next
    End Sub

    ''' <summary>One item's answer: its value, or an error response when the device has no such item.</summary>
    Private Function Read(ByVal a_Item As String) As CommItemEventArgs
        For Each l_Behaviour As IDeviceBehaviour In Behaviours
            Dim l_Code As Byte = l_Behaviour.BeforeRead(Me, a_Item)
            If l_Code <> 0 Then
                Return New CommItemEventArgs(a_Item, Nothing, l_Code, "Response code " & l_Code)
            End If
        Next
        Dim l_Value As String = Item(a_Item)
        If l_Value Is Nothing Then
            Return New CommItemEventArgs(a_Item, Nothing, 2, "Invalid selection: " & a_Item)
        End If
        Return New CommItemEventArgs(a_Item, l_Value, 0, "")
    End Function

    ''' <summary>
    ''' Runs an answer later, on the caller's synchronization context (the UI thread) when it has one;
    ''' answers keep the order of the requests, as on the device's link.
    ''' </summary>
    Private Sub Answer(ByVal a_Work As Action)
        Dim l_Context As SynchronizationContext = SynchronizationContext.Current
        Dim l_Delay As Integer = ResponseDelay
        Dim l_Work As Action = Sub()
                                   Try
                                       a_Work()
                                   Finally
                                       Interlocked.Decrement(m_QueuedAnswers)
                                   End Try
                               End Sub
        Interlocked.Increment(m_QueuedAnswers)
        SyncLock m_Lock
            m_LastAnswer = m_LastAnswer.ContinueWith(Sub(a_Previous)
                                                         Thread.Sleep(l_Delay)
                                                         If l_Context IsNot Nothing Then
                                                             l_Context.Post(Sub(s) l_Work(), Nothing)
                                                         Else
                                                             l_Work()
                                                         End If
                                                     End Sub, Tasks.TaskScheduler.Default)
        End SyncLock
    End Sub

End Class
