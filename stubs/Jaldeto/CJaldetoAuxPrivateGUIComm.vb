' Stand-in for JALDETO.GUI.CJaldetoAuxPrivateGUIComm, the GUI framework's base of function controls
' that talk to the device (outside code that can't be had here).
Imports IKS.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' A function control that reads and writes its argument objects through the host's
    ''' ICommunication.
    ''' </summary>
    ''' <remarks>
    ''' Every ReadFromDevice / WriteToDevice call ends in exactly one CommTransactionsFinished or
    ''' CommTransactionsFinishedWithError, every ParameterTreeCommunication_WithFinishEvent call in
    ''' exactly one ParameterTreeCommunicationFinished or ...WithError, raised on the GUI thread
    ''' (posted when the control has a window, else at once). How a call goes over ICommunication:
    ''' - read: readAsyncGroup(the arguments' CommunicationItems);
    ''' - write: readAsyncGroup(items, the arguments' Values, items), a command with request data;
    ''' - read with request: readAsyncGroup(request items, request Values, response items).
    ''' The host answers each requested item with a ReadAsyncEvent (Item, Value), whose value goes
    ''' into every argument of the call with that item; a write also takes a WriteAsyncEvent as the
    ''' item's answer. The call is done when every item has answered. An ErrorAsyncEvent for one of
    ''' its items (or for no item) ends it with an error. Arguments without a CommunicationItem are
    ''' left as they are; a call without any item ends at once. Offline (ICommunication Nothing) a
    ''' call ends with an error saying that the device is not connected. Each call listens to the
    ''' host's events only until it is done.
    ''' </remarks>
    Public Class CJaldetoAuxPrivateGUIComm
        Inherits CJaldetoAuxPrivateGUI

        Private Const KEY_DEVICE_NOT_CONNECTED As String = "msg_DeviceIsNotConnected"
        Private Const TEXT_DEVICE_NOT_CONNECTED As String = "The device is not connected."
        Private Const TEXT_COMMUNICATION_ERROR As String = "Communication error"

        Private m_ShowErrorDlg As Boolean = True
        ''' <summary>Calls that wait for their answers.</summary>
        Private ReadOnly m_Transactions As New List(Of CTransaction)

        ''' <summary>A read or write ended successfully; the values are in the argument objects.</summary>
        Public Event CommTransactionsFinished()
        ''' <summary>A read or write failed: the item that failed, its response code and text.</summary>
        Public Event CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs)
        ''' <summary>A parameter tree transfer ended successfully.</summary>
        Public Event ParameterTreeCommunicationFinished(ByVal a_Token As String, ByVal a_TreeID As String, ByVal a_ReadWriteOption As ReadWriteRequestedEventArgs.ReadWriteModes)
        ''' <summary>A parameter tree transfer failed; a_WasStarted is False when it never reached the device.</summary>
        Public Event ParameterTreeCommunicationFinishedWithError(ByVal a_Token As String, ByVal a_TreeID As String, ByVal a_ReadWriteOption As ReadWriteRequestedEventArgs.ReadWriteModes, ByVal a_WasStarted As Boolean)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
        End Sub

        ''' <summary>Whether the base shows a failed transfer to the user itself (default True).</summary>
        Public Property ShowErrorDlg() As Boolean
            Get
                Return m_ShowErrorDlg
            End Get
            Set(ByVal value As Boolean)
                m_ShowErrorDlg = value
            End Set
        End Property

        ''' <summary>Reads the arguments' items from the device into the same argument objects.</summary>
        Protected Sub ReadFromDevice(ByVal a_args() As IFunctionArgument)
            Dim l_Transaction As New CTransaction(Me, TransactionKind.Read)
            l_Transaction.Start(Nothing, Nothing, a_args)
        End Sub

        ''' <summary>
        ''' A read that carries request data: the values of a_RequestArgs are sent with the command,
        ''' the answer goes into a_ResponseArgs.
        ''' </summary>
        Protected Sub ReadFromDevice(ByVal a_RequestArgs() As IFunctionArgument, ByVal a_ResponseArgs() As IFunctionArgument)
            Dim l_Transaction As New CTransaction(Me, TransactionKind.Read)
            l_Transaction.Start(a_RequestArgs, a_RequestArgs, a_ResponseArgs)
        End Sub

        ''' <summary>Writes the current values of the arguments to the device.</summary>
        Protected Sub WriteToDevice(ByVal a_args() As IFunctionArgument)
            Dim l_Transaction As New CTransaction(Me, TransactionKind.Write)
            l_Transaction.Start(a_args, a_args, a_args)
        End Sub

        ''' <summary>
        ''' Reads or writes the arguments as the data model tree node a_TreeNode (its Value is the
        ''' tree id); the end is reported by the ParameterTreeCommunicationFinished events.
        ''' </summary>
        Protected Sub ParameterTreeCommunication_WithFinishEvent(ByVal a_TreeNode As IFunctionArgument, ByVal a_Mode As ReadWriteRequestedEventArgs.ReadWriteModes, ByVal a_args() As IFunctionArgument)
            Dim l_Transaction As New CTransaction(Me, TransactionKind.Tree)
            l_Transaction.TreeToken = Guid.NewGuid().ToString()
            If a_TreeNode IsNot Nothing Then
                l_Transaction.TreeID = a_TreeNode.Value
            End If
            l_Transaction.TreeMode = a_Mode
            If a_Mode = ReadWriteRequestedEventArgs.ReadWriteModes.Write Then
                l_Transaction.Start(a_args, a_args, a_args)
            Else
                l_Transaction.Start(Nothing, Nothing, a_args)
            End If
        End Sub

        ''' <summary>Drops the pending transfers (no event follows for them).</summary>
        Public Overrides Function Close() As Boolean
            AbortTransactions()
            Return MyBase.Close()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            AbortTransactions()
            MyBase.Dispose(disposing)
        End Sub

        Private Sub AbortTransactions()
            Dim l_Pending() As CTransaction
            SyncLock m_Transactions
                l_Pending = m_Transactions.ToArray()
                m_Transactions.Clear()
            End SyncLock
            For Each l_Transaction As CTransaction In l_Pending
                l_Transaction.Abort()
            Next
        End Sub

        ''' <summary>The error a call ends with when there is no communication.</summary>
        Private Function CreateNotConnectedError() As CCommunicationErrorEventArgs
            Dim l_Text As String = Translator.GetEntry(KEY_DEVICE_NOT_CONNECTED)
            If l_Text = KEY_DEVICE_NOT_CONNECTED Then
                l_Text = TEXT_DEVICE_NOT_CONNECTED
            End If
            Return New CCommunicationErrorEventArgs(String.Empty, New Byte() {}, l_Text)
        End Function

        ''' <summary>Called once per transaction when it ends; reports it on the GUI thread.</summary>
        Private Sub OnTransactionDone(ByVal a_Transaction As CTransaction, ByVal a_Error As ICommunicationItemEventArgs)
            SyncLock m_Transactions
                m_Transactions.Remove(a_Transaction)
            End SyncLock
            RunOnGUIThread(Sub() ReportTransaction(a_Transaction, a_Error))
        End Sub

        Private Sub ReportTransaction(ByVal a_Transaction As CTransaction, ByVal a_Error As ICommunicationItemEventArgs)
            If a_Error IsNot Nothing AndAlso m_ShowErrorDlg Then
                ShowError(a_Error)
            End If
            If a_Transaction.Kind = TransactionKind.Tree Then
                If a_Error Is Nothing Then
                    RaiseEvent ParameterTreeCommunicationFinished(a_Transaction.TreeToken, a_Transaction.TreeID, a_Transaction.TreeMode)
                Else
                    RaiseEvent ParameterTreeCommunicationFinishedWithError(a_Transaction.TreeToken, a_Transaction.TreeID, a_Transaction.TreeMode, a_Transaction.WasStarted)
                End If
            Else
                If a_Error Is Nothing Then
                    RaiseEvent CommTransactionsFinished()
                Else
                    RaiseEvent CommTransactionsFinishedWithError(a_Error)
                End If
            End If
        End Sub

        ''' <summary>The base's error dialog, through the host.</summary>
        Private Sub ShowError(ByVal a_Error As ICommunicationItemEventArgs)
            If AppEnvironment Is Nothing Then
                Return
            End If
            Dim l_Text As String = a_Error.ResponseCodeText
            If Not String.IsNullOrEmpty(a_Error.Item) Then
                l_Text = a_Error.Item & ": " & l_Text
            End If
            AppEnvironment.ShowMessage(l_Text, TEXT_COMMUNICATION_ERROR, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Sub

        Private Enum TransactionKind
            Read
            Write
            Tree
        End Enum

        ''' <summary>
        ''' One ReadFromDevice / WriteToDevice / tree call: it listens to the host's events from its
        ''' start until it is done, puts the answered values into its arguments and reports its end
        ''' once.
        ''' </summary>
        Private Class CTransaction

            Private ReadOnly m_Owner As CJaldetoAuxPrivateGUIComm
            Private ReadOnly m_Lock As New Object
            Private m_Communication As Global.IKS.DTM.PrivateFunctions.ICommunication
            ''' <summary>The arguments that receive the answers.</summary>
            Private m_ResponseArgs As New List(Of IFunctionArgument)
            ''' <summary>Every item of the call, and those still unanswered.</summary>
            Private ReadOnly m_Items As New HashSet(Of String)(StringComparer.Ordinal)
            Private ReadOnly m_PendingItems As New HashSet(Of String)(StringComparer.Ordinal)
            Private m_Done As Boolean
            Private m_Listening As Boolean

            Public ReadOnly Kind As TransactionKind
            Public TreeToken As String
            Public TreeID As String
            Public TreeMode As ReadWriteRequestedEventArgs.ReadWriteModes
            ''' <summary>Whether the request reached the host.</summary>
            Public WasStarted As Boolean

            Public Sub New(ByVal a_Owner As CJaldetoAuxPrivateGUIComm, ByVal a_Kind As TransactionKind)
                m_Owner = a_Owner
                Kind = a_Kind
            End Sub

            ''' <summary>
            ''' Sends the request: a_RequestArgs' items with a_ValueArgs' values (Nothing for a plain
            ''' read), and the items of a_ResponseArgs asked back.
            ''' </summary>
            Public Sub Start(ByVal a_RequestArgs() As IFunctionArgument, ByVal a_ValueArgs() As IFunctionArgument, ByVal a_ResponseArgs() As IFunctionArgument)
                Dim l_RequestItems As New List(Of String)
                Dim l_RequestValues As New List(Of String)
                If a_RequestArgs IsNot Nothing Then
                    For i As Integer = 0 To a_RequestArgs.Length - 1
                        Dim l_Item As String = ItemOf(a_RequestArgs(i))
                        If l_Item IsNot Nothing AndAlso Not l_RequestItems.Contains(l_Item) Then
                            l_RequestItems.Add(l_Item)
                            l_RequestValues.Add(a_ValueArgs(i).Value)
                        End If
                    Next
                End If
                If a_ResponseArgs IsNot Nothing Then
                    For Each l_Arg As IFunctionArgument In a_ResponseArgs
                        Dim l_Item As String = ItemOf(l_Arg)
                        If l_Item IsNot Nothing Then
                            m_ResponseArgs.Add(l_Arg)
                            m_Items.Add(l_Item)
                            m_PendingItems.Add(l_Item)
                        End If
                    Next
                End If

                m_Communication = m_Owner.ICommunication
                If m_Communication Is Nothing Then
                    Finish(m_Owner.CreateNotConnectedError())
                    Return
                End If
                If m_PendingItems.Count = 0 Then
                    WasStarted = True
                    Finish(Nothing)
                    Return
                End If

                SyncLock m_Owner.m_Transactions
                    m_Owner.m_Transactions.Add(Me)
                End SyncLock
                m_Listening = True
                AddHandler m_Communication.ReadAsyncEvent, AddressOf OnReadAsync
                AddHandler m_Communication.WriteAsyncEvent, AddressOf OnWriteAsync
                AddHandler m_Communication.ErrorAsyncEvent, AddressOf OnErrorAsync

                Dim l_Requested() As String = New List(Of String)(m_Items).ToArray()
                Try
                    WasStarted = True
                    If a_RequestArgs Is Nothing Then
                        m_Communication.readAsyncGroup(l_Requested)
                    Else
                        m_Communication.readAsyncGroup(l_RequestItems.ToArray(), l_RequestValues.ToArray(), l_Requested)
                    End If
                Catch ex As Exception
                    WasStarted = False
                    Finish(New CCommunicationErrorEventArgs(String.Empty, New Byte() {}, ex.Message))
                End Try
            End Sub

            ''' <summary>Stops listening without reporting anything.</summary>
            Public Sub Abort()
                SyncLock m_Lock
                    If m_Done Then
                        Return
                    End If
                    m_Done = True
                End SyncLock
                StopListening()
            End Sub

            Private Shared Function ItemOf(ByVal a_Arg As IFunctionArgument) As String
                If a_Arg Is Nothing OrElse String.IsNullOrEmpty(a_Arg.CommunicationItem) Then
                    Return Nothing
                End If
                Return a_Arg.CommunicationItem
            End Function

            Private Sub OnReadAsync(ByVal a_args As IReadItemEventArgs)
                Answered(a_args.Item, True, a_args.Value)
            End Sub

            Private Sub OnWriteAsync(ByVal a_args As ICommunicationItemEventArgs)
                If Kind <> TransactionKind.Read Then
                    Answered(a_args.Item, False, Nothing)
                End If
            End Sub

            ''' <summary>An item has answered: its value goes into the arguments with that item.</summary>
            Private Sub Answered(ByVal a_Item As String, ByVal a_HasValue As Boolean, ByVal a_Value As String)
                Dim l_Complete As Boolean
                SyncLock m_Lock
                    If m_Done OrElse a_Item Is Nothing OrElse Not m_PendingItems.Contains(a_Item) Then
                        Return
                    End If
                    If a_HasValue Then
                        For Each l_Arg As IFunctionArgument In m_ResponseArgs
                            If l_Arg.CommunicationItem = a_Item Then
                                l_Arg.Value = a_Value
                            End If
                        Next
                    End If
                    m_PendingItems.Remove(a_Item)
                    l_Complete = (m_PendingItems.Count = 0)
                End SyncLock
                If l_Complete Then
                    Finish(Nothing)
                End If
            End Sub

            Private Sub OnErrorAsync(ByVal a_args As ICommunicationItemEventArgs)
                If String.IsNullOrEmpty(a_args.Item) OrElse m_Items.Contains(a_args.Item) Then
                    Finish(a_args)
                End If
            End Sub

            ''' <summary>Ends the call once: stops listening and reports it.</summary>
            Private Sub Finish(ByVal a_Error As ICommunicationItemEventArgs)
                SyncLock m_Lock
                    If m_Done Then
                        Return
                    End If
                    m_Done = True
                End SyncLock
                StopListening()
                m_Owner.OnTransactionDone(Me, a_Error)
            End Sub

            Private Sub StopListening()
                If m_Listening Then
                    m_Listening = False
                    RemoveHandler m_Communication.ReadAsyncEvent, AddressOf OnReadAsync
                    RemoveHandler m_Communication.WriteAsyncEvent, AddressOf OnWriteAsync
                    RemoveHandler m_Communication.ErrorAsyncEvent, AddressOf OnErrorAsync
                End If
            End Sub

        End Class

    End Class

    ''' <summary>The error of a failed transfer, as the base reports it.</summary>
    Friend Class CCommunicationErrorEventArgs
        Implements ICommunicationItemEventArgs

        Private ReadOnly m_Item As String
        Private ReadOnly m_ResponseCode() As Byte
        Private ReadOnly m_ResponseCodeText As String

        Public Sub New(ByVal a_Item As String, ByVal a_ResponseCode() As Byte, ByVal a_ResponseCodeText As String)
            m_Item = a_Item
            m_ResponseCode = If(a_ResponseCode, New Byte() {})
            m_ResponseCodeText = a_ResponseCodeText
        End Sub

        Public ReadOnly Property Item() As String Implements ICommunicationItemEventArgs.Item
            Get
                Return m_Item
            End Get
        End Property

        Public ReadOnly Property ResponseCode() As Byte() Implements ICommunicationItemEventArgs.ResponseCode
            Get
                Return m_ResponseCode
            End Get
        End Property

        Public ReadOnly Property ResponseCodeText() As String Implements ICommunicationItemEventArgs.ResponseCodeText
            Get
                Return m_ResponseCodeText
            End Get
        End Property

    End Class

End Namespace
