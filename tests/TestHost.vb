' Test helpers: a scripted host stand-in, waiting while the UI thread's messages run, and a device
' item that answers with an error.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestHost

    ''' <summary>A host stand-in whose messages are answered from the script, not shown.</summary>
    Public Function NewHost(Optional ByVal a_Online As Boolean = True) As Host
        Dim l_Host As New Host(a_Online)
        l_Host.Environment.Scripted = True
        Return l_Host
    End Function

    ''' <summary>Runs the UI thread's messages until the condition holds; False after the timeout.</summary>
    Public Function WaitFor(ByVal a_Condition As Func(Of Boolean), Optional ByVal a_TimeoutMs As Integer = 5000) As Boolean
        Dim l_Watch As Stopwatch = Stopwatch.StartNew()
        While Not a_Condition()
            If l_Watch.ElapsedMilliseconds > a_TimeoutMs Then
                Return False
            End If
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Return True
    End Function

End Module

''' <summary>The device answers an item with an error response.</summary>
Public Class FailingItem
    Implements IDeviceBehaviour

    Public Item As String

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
    End Sub

    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        Return If(a_Item = Item, CByte(7), CByte(0))
    End Function

End Class
