Option Explicit On 
Option Strict On

Imports ProcessValueContainer.Enums
Imports System.Runtime.InteropServices
Imports MidetraStd
Imports MIDETRA.DTM.PrivateFunctions
Imports MIDETRA.DTM.PrivateFunctions.Enums
Imports DTMDefinitions
Imports JALDETO.DTM.PrivateFunctions
Imports NE107Info

'''-----------------------------------------------------------------------------------------------
''' <summary>Class to handle NE107 event names</summary>
'''----------------------------------------------------------------------------------------------- 
Public Class CErrorEventInformation

    ''' <summary>
    ''' These four arrays are parallel: index i in each one describes the same event. They stay
    ''' the same length only because add grows all four together.
    ''' </summary>
    Private m_EventName() As String                 ' Contains the respective plain text of the Event
    Private m_EventGroupNumber() As Integer         ' Contains the Event Group number
    Private m_EventNumber() As Integer              ' Contains the Event number
    Private m_ErrorCategory() As Byte               ' Contains the NE 107 error category mask

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    '''----------------------------------------------------------------------------------------------- 
    Public Sub New()
        ' An upper bound of -1 gives zero-length arrays, so Length is 0 here and the first add
        ' creates index 0.
        ReDim m_EventName(-1)
        ReDim m_EventGroupNumber(-1)
        ReDim m_EventNumber(-1)
        ReDim m_ErrorCategory(-1)
    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Add to the information a error event</summary>
    ''' <param name="a_EventName">Contains the respective plain text of the Event</param>
    ''' <param name="a_EventGroupNumber">Contains the Event Group number</param>
    ''' <param name="a_EventNumber">Contains the Event number</param>
    ''' <param name="a_ErrorCategory">Contains the NE 107 error category mask</param>
    '''----------------------------------------------------------------------------------------------- 
    Public Sub add(ByVal a_EventName As String, ByVal a_EventGroupNumber As Integer, ByVal a_EventNumber As Integer, ByVal a_ErrorCategory As Byte)

        ' Grows the array by exactly one slot: the new upper bound is the old length, so a
        ' length of 3 becomes 4 and the new value goes to index 3. Each call copies the whole
        ' array.
        ReDim Preserve m_EventName(m_EventName.Length)
        m_EventName(m_EventName.Length - 1) = a_EventName

        ReDim Preserve m_EventGroupNumber(m_EventGroupNumber.Length)
        m_EventGroupNumber(m_EventGroupNumber.Length - 1) = a_EventGroupNumber

        ReDim Preserve m_EventNumber(m_EventNumber.Length)
        m_EventNumber(m_EventNumber.Length - 1) = a_EventNumber

        ReDim Preserve m_ErrorCategory(m_ErrorCategory.Length)
        m_ErrorCategory(m_ErrorCategory.Length - 1) = a_ErrorCategory

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the event name of a given event</summary>
    ''' <param name="index">Index of the searched event</param>
    ''' <returns>The event name of a given event</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetEventName(ByVal index As Integer) As String

        ' "And" evaluates both comparisons. This is harmless here because neither one touches
        ' the array.
        If index >= 0 And index < m_EventName.Length Then

            Return m_EventName(index)

        Else

            ' An out-of-range index returns an empty string instead of throwing, so callers
            ' cannot tell a missing event from one with an empty name.
            Return ""

        End If

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the event group number of a given event</summary>
    ''' <param name="index">Index of the searched event</param>
    ''' <returns>The event group number of a given event</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetEventGroupNumber(ByVal index As Integer) As Integer

        If index >= 0 And index < m_EventGroupNumber.Length Then

            Return m_EventGroupNumber(index)

        Else

            ' Zero is returned for a bad index, so zero cannot tell "no such event" apart from
            ' a stored group number of 0.
            Return 0

        End If

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the event number of a given event</summary>
    ''' <param name="index">Index of the searched event</param>
    ''' <returns>The event number of a given event</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetEventNumber(ByVal index As Integer) As Integer
        If index >= 0 And index < m_EventNumber.Length Then

            Return m_EventNumber(index)

        Else

            Return 0

        End If
    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the error category of a given event</summary>
    ''' <param name="index">Index of the searched event</param>
    ''' <returns>The event error category of a given event</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetErrorCategory(ByVal index As Integer) As Byte

        If index >= 0 And index < m_ErrorCategory.Length Then

            Return m_ErrorCategory(index)

        Else

            Return 0

        End If

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the number of events stored in the class</summary>
    ''' <returns>The number of events</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetSize() As Integer

        ' Counts only the name array. This equals the other three counts only while add
        ' remains the single way to grow them.
        Return m_EventName.Length

    End Function

End Class
'''-----------------------------------------------------------------------------------------------
''' <summary>Class to handle NE107 actions</summary>
'''-----------------------------------------------------------------------------------------------
Public Class CErrorTrendNE107

    Private m_NE107Info As NE107Info.InformationSet

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    '''----------------------------------------------------------------------------------------------- 
    Public Sub New()

        m_NE107Info = New NE107Info.InformationSet()

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    '''----------------------------------------------------------------------------------------------- 
    Public Sub New(ByVal a_AppPath As String, Optional ByVal eventGroupsTableName As String = Nothing)

        m_NE107Info = New InformationSet()

        ' The event groups info must be loaded
        m_NE107Info.LoadGroupsAndEvents(a_AppPath, eventGroupsTableName)

        ' The category info must be loaded
        m_NE107Info.LoadCategories(a_AppPath)

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the NE107 event names</summary>
    ''' <returns>An object of type CErrorEventInformation filled with the NE107 Events</returns>
    '''----------------------------------------------------------------------------------------------- 
    Public Function GetNe107EventNames() As CErrorEventInformation

        Dim errorEventInformation As New CErrorEventInformation()

        ' Get all groups of events
        Dim groups As System.Collections.ArrayList = m_NE107Info.GetEventGroups(False)

        ' Add the events of all groups to the output arguments together with their category
        For llOuter As Integer = 0 To groups.Count - 1

            Dim oGroup As EventGroup = CType(groups(llOuter), EventGroup)

            ' Empty group entries are skipped so that a null slot does not stop the whole list
            ' from loading.
            If oGroup Is Nothing Then
                Continue For
            End If

            Dim events As System.Collections.ArrayList = oGroup.GetAllEvents()

            For llInner As Integer = 0 To events.Count - 1

                Dim oEvent As [Event] = CType(events(llInner), [Event])

                ' Category mask
                Dim constCategoryMask As Byte = CType(oGroup.CategoryMask, Byte)

                ' Check whether the group mapping (standard, broadcast, macro) is fixed
                If (oGroup.MappingFixed = False) Then
                    constCategoryMask = 1
                End If

                ' Events are added in group order, then in event order within each group. That
                ' order defines the indexes later used with CErrorEventInformation.
                errorEventInformation.add(oEvent.labelRef, CType(oGroup.ID, Integer), CType(oEvent.ID, Integer), constCategoryMask)
            Next
        Next

        Return errorEventInformation

    End Function

End Class
'''-----------------------------------------------------------------------------------------------
''' <summary>Holds a pair of a Read and a Write transaction and the read value</summary>
'''-----------------------------------------------------------------------------------------------
Public Class CTransactionItem

    Private m_Value As String               ' Read value for the transaction

    ''' <summary>
    ''' For a write, the flag alone marks completion. For a read, it is set together with the
    ''' value.
    ''' </summary>
    Private m_IsUpdated As Boolean           ' Is transaction updated with value or write is performed one

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    ''' <param name="a_Value">Value of the transaction</param>
    '''-----------------------------------------------------------------------------------------------
    Public Sub New(ByVal a_Value As String)

        m_Value = a_Value
        m_IsUpdated = False

    End Sub

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal Value As String)
            m_Value = Value
        End Set
    End Property

    Public Property IsUpdated() As Boolean
        Get
            Return m_IsUpdated
        End Get
        Set(ByVal Value As Boolean)
            m_IsUpdated = Value
        End Set
    End Property

End Class
'''-----------------------------------------------------------------------------------------------
''' <summary>
''' Holds Read and Write transactions
''' </summary>
'''-----------------------------------------------------------------------------------------------
Public Class CTransactionManager

    Private m_TransactionsRead As Collection    ' Stores the read transactions

    Private m_TransactionsWrite As Collection   ' Stores the write transactions

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Constructor</summary>
    '''-----------------------------------------------------------------------------------------------
    Public Sub New()

        m_TransactionsRead = New Collection()
        m_TransactionsWrite = New Collection()

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Enumeration defining the transaction type
    ''' </summary>
    '''-----------------------------------------------------------------------------------------------
    Public Enum TransactionType

        ''' <summary>
        ''' Read is 0 and Write is 1. AddTransaction ignores any other value without error.
        ''' </summary>
        Read = 0

        ' Read transaction

        Write = 1

        ' Write transaction

    End Enum

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add a new read or write transaction
    ''' </summary>
    ''' <param name="a_CommItem">Commitem to be added</param>
    ''' <param name="a_TransactionType">Transaction type of the commitem</param>
    '''-----------------------------------------------------------------------------------------------
    Public Sub AddTransaction(ByVal a_CommItem As String, ByVal a_TransactionType As TransactionType)

        ' Returning from inside SyncLock still releases the lock.
        SyncLock rwlock

            ' CStr(0) gives "0", so every new transaction starts with the value "0" and
            ' IsUpdated False until an update arrives.
            Dim transaction As New CTransactionItem(CStr(0))

            ' Collection keys are compared case-insensitively, so commitems that differ only
            ' in case count as one. An existing key keeps its value and IsUpdated flag rather
            ' than being reset. A commitem can sit in the read and write collections
            ' independently.
            If (a_TransactionType = TransactionType.Read) AndAlso (m_TransactionsRead.Contains(a_CommItem) = False) Then

                m_TransactionsRead.Add(Item:=transaction, Key:=a_CommItem)

            ElseIf (a_TransactionType = TransactionType.Write) AndAlso (m_TransactionsWrite.Contains(a_CommItem) = False) Then

                m_TransactionsWrite.Add(Item:=transaction, Key:=a_CommItem)

            End If

        End SyncLock

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Add new read or write transactions</summary>
    ''' <param name="a_CommItems">Commitems to be added</param>
    ''' <param name="a_TransactionType">Transaction type of the commitem</param>
    '''----------------------------------------------------------------------------------------------- 
    Public Sub AddTransactions(ByVal a_CommItems As String(), ByVal a_TransactionType As TransactionType)

        SyncLock rwlock

            ' A Nothing array throws here. Repeated commitems in the array are added once, and
            ' the first occurrence wins.
            For llLoop As Integer = 0 To a_CommItems.Length - 1

                Dim transaction As New CTransactionItem(CStr(0))

                If (a_TransactionType = TransactionType.Read) AndAlso (m_TransactionsRead.Contains(a_CommItems(llLoop)) = False) Then

                    m_TransactionsRead.Add(Item:=transaction, Key:=a_CommItems(llLoop))

                ElseIf (a_TransactionType = TransactionType.Write) AndAlso (m_TransactionsWrite.Contains(a_CommItems(llLoop)) = False) Then

                    m_TransactionsWrite.Add(Item:=transaction, Key:=a_CommItems(llLoop))

                End If

            Next

        End SyncLock

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Update the status of a read transaction</summary>
    ''' <param name="a_CommItem">Commitem to be update</param>
    ''' <param name="a_Value">Value of the read commitem</param>
    '''-----------------------------------------------------------------------------------------------
    Public Sub UpdateReadTransaction(ByVal a_CommItem As String, ByVal a_Value As String)

        SyncLock rwlock

            ' An update for a commitem that was never added is silently ignored. A second
            ' update overwrites the stored value.
            If m_TransactionsRead.Contains(a_CommItem) = True Then

                Dim transaction As CTransactionItem = CType(m_TransactionsRead(a_CommItem), CTransactionItem)
                transaction.Value = a_Value
                transaction.IsUpdated = True

            End If

        End SyncLock

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Update the status of a write transaction</summary>
    ''' <param name="a_CommItem">Commitem to be update</param>
    '''-----------------------------------------------------------------------------------------------
    Public Sub UpdateWriteTransaction(ByVal a_CommItem As String)

        SyncLock rwlock

            If m_TransactionsWrite.Contains(a_CommItem) = True Then

                Dim transaction As CTransactionItem = CType(m_TransactionsWrite(a_CommItem), CTransactionItem)
                transaction.IsUpdated = True

            End If

        End SyncLock

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Checks whether all read transactions are updated
    ''' </summary>
    ''' <returns>True if all transactions are updated, False if one is not or none exists</returns>
    '''-----------------------------------------------------------------------------------------------
    Public Function AreReadItemsAllUpdated() As Boolean

        SyncLock rwlock

            ' An empty set reports False, not True. A caller polling for completion must add
            ' at least one transaction first, or it will wait indefinitely.
            If m_TransactionsRead.Count = 0 Then
                Return False
            End If

            Dim llLoop As Integer = 1
            ' Collection indexes start at 1. An Integer argument selects by position, not by
            ' key.
            Do While llLoop <= m_TransactionsRead.Count

                Dim transaction As CTransactionItem = CType(m_TransactionsRead(llLoop), CTransactionItem)

                If transaction.IsUpdated = False Then
                    Return False
                End If

                llLoop += 1
            Loop

            Return True

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Checks whether all write transactions are updated
    ''' </summary>
    ''' <returns>True if all transactions are updated, False if one is not or none exists</returns>
    '''-----------------------------------------------------------------------------------------------
    Public Function AreWriteItemsAllUpdated() As Boolean

        SyncLock rwlock

            If m_TransactionsWrite.Count = 0 Then
                Return False
            End If

            Dim llLoop As Integer = 1
            Do While llLoop <= m_TransactionsWrite.Count

                Dim transaction As CTransactionItem = CType(m_TransactionsWrite(llLoop), CTransactionItem)

                If transaction.IsUpdated = False Then
                    Return False
                End If

                llLoop += 1
            Loop

            Return True

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the value of a read transaction</summary>
    ''' <returns>The value of the given read transaction</returns>
    ''' <param name="a_CommItem">Commitem for which the value will be returned</param>
    '''-----------------------------------------------------------------------------------------------
    Public Function GetReadValue(ByVal a_CommItem As String) As String

        SyncLock rwlock

            ' A commitem that was never added makes the Collection indexer throw
            ' ArgumentException. Callers check ContainsRead first, but that check takes the
            ' lock separately, so a Clear on another thread in between can still make this
            ' throw.
            Return CType(m_TransactionsRead(a_CommItem), CTransactionItem).Value

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Checks whether this read transaction exists</summary>
    ''' <returns>True if exists, false otherwise</returns>
    ''' <param name="a_CommItem">Commitem for which the check will be done</param>
    '''-----------------------------------------------------------------------------------------------
    Public Function ContainsRead(ByVal a_CommItem As String) As Boolean

        SyncLock rwlock

            Return m_TransactionsRead.Contains(a_CommItem)

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the value of a write transaction</summary>
    ''' <returns>The value of the given write transaction</returns>
    ''' <param name="a_CommItem">Commitem for which the value will be returned</param>
    '''-----------------------------------------------------------------------------------------------
    Public Function GetWriteValue(ByVal a_CommItem As String) As String

        SyncLock rwlock

            ' Write transactions never receive a value, because UpdateWriteTransaction only
            ' sets the flag. This therefore returns the initial "0" for every known write
            ' commitem, and it throws for an unknown one.
            Return CType(m_TransactionsWrite(a_CommItem), CTransactionItem).Value

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Checks whether this write transaction exists</summary>
    ''' <returns>True if exists, false otherwise</returns>
    ''' <param name="a_CommItem">Commitem for which the check will be done</param>
    '''-----------------------------------------------------------------------------------------------
    Public Function ContainsWrite(ByVal a_CommItem As String) As Boolean

        SyncLock rwlock

            Return m_TransactionsWrite.Contains(a_CommItem)

        End SyncLock

    End Function

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Clears the transactions</summary>
    '''-----------------------------------------------------------------------------------------------
    Public Sub Clear()

        SyncLock rwlock

            ' After clearing, both AreReadItemsAllUpdated and AreWriteItemsAllUpdated return
            ' False until new transactions are added.
            m_TransactionsRead.Clear()
            m_TransactionsWrite.Clear()

        End SyncLock

    End Sub

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the count of read commitems in the buffer</summary>
    '''-----------------------------------------------------------------------------------------------
    Public ReadOnly Property CountReadItems() As Integer
        Get
            ' The count is read under the lock so that it matches a state not being changed by
            ' a concurrent Add or Clear.
            SyncLock rwlock

                Return m_TransactionsRead.Count

            End SyncLock
        End Get

    End Property

    '''-----------------------------------------------------------------------------------------------
    ''' <summary>Returns the count of write commitems in the buffer</summary>
    '''-----------------------------------------------------------------------------------------------
    Public ReadOnly Property CountWriteItems() As Integer
        Get
            SyncLock rwlock

                Return m_TransactionsWrite.Count

            End SyncLock
        End Get

    End Property

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the lock object exists before
    ''' any method can lock on it. Being private, it can only be locked from inside this class.
    ''' </summary>
    Private rwlock As New Object

End Class

Public Class CPVCCommunicator
    Implements ProcessValueContainer.Interfaces.ICommunicator

    Private WithEvents m_Communicator As CCommunicator = Nothing
    Private m_ConfigControl As CPVCCommunicatorConfig

    Public Sub New()
        MyBase.New()
        ' The config control receives this instance. It is created once and returned unchanged
        ' by ConfigControl.
        m_ConfigControl = New CPVCCommunicatorConfig(Me)
    End Sub

    Public WriteOnly Property BlockTransferSegmentLength() As CBlockTransfer.eComunicatorConfigSettings
        Set(ByVal Value As CBlockTransfer.eComunicatorConfigSettings)
            ' Without a communicator the value is dropped, not stored. Setting it before
            ' SetCommunication has no lasting effect.
            If Not m_Communicator Is Nothing Then
                m_Communicator.BlockTransferSegmentLength = Value
            End If
        End Set
    End Property

    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ICommunicator.ConfigControl
        Get
            Return (m_ConfigControl)
        End Get
    End Property

    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ICommunicator.ConfigMenu
        Get
            ' This communicator offers no menu. Callers must handle a Nothing menu.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The getter always returns the same two names in a new array, and the setter ignores its
    ''' value. Changes to the returned array or assignments are not kept.
    ''' </summary>
    Public Property DictionaryNames() As String() Implements ProcessValueContainer.Interfaces.ICommunicator.DictionaryNames
        Get
            Return New String() {"DTMFunctions", "DTMDataModel"}
        End Get
        Set(ByVal Value As String())
        End Set
    End Property

    Public Sub SetCommunication(ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment, ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_InvokeControl As System.Windows.Forms.Control) Implements ProcessValueContainer.Interfaces.ICommunicator.SetCommunication
        ' a_env must not be Nothing. Clearing m_Communicator also detaches its event handlers,
        ' because the field is WithEvents.
        If a_env.Communication Is Nothing Then
            m_Communicator = Nothing
        Else
            ' A communicator is created only once. Later calls with a different environment,
            ' arguments or invoke control keep the first one until Communication becomes
            ' Nothing.
            If m_Communicator Is Nothing Then
                m_Communicator = New CCommunicator(a_env, a_args, a_InvokeControl)
            End If
        End If
    End Sub

    Public Function ReadDataSetFromFieldDevice() As Boolean Implements ProcessValueContainer.Interfaces.ICommunicator.ReadDataSetFromFieldDevice
        ' Returns False when no communicator is set, the same result as a failed read.
        ' Otherwise the result comes from ReadTrendData.
        If m_Communicator Is Nothing Then
            Return False
        End If
        Return m_Communicator.ReadTrendData()
    End Function

    Public Sub CancelCommunication() Implements ProcessValueContainer.Interfaces.ICommunicator.CancelCommunication
        If Me.m_Communicator IsNot Nothing Then
            m_Communicator.CancelCommunication()
        End If
    End Sub

    Public Event DataSetReadingFinished(ByVal DataSet As Object) Implements ProcessValueContainer.Interfaces.ICommunicator.DataSetReadingFinished
    Public Event CommError(ByVal a_ErrorMsg As String) Implements ProcessValueContainer.Interfaces.ICommunicator.CommError

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ProcessValueContainer.Interfaces.ICommunicator.SetLanguage
        m_ConfigControl.SetLanguage(a_Translator)
    End Sub

    Private Sub m_Communicator_CommunicationError(ByVal sender As Object, ByVal a_ErrorMsg As String) Handles m_Communicator.CommunicationError
        ' Exceptions thrown by CommError subscribers are swallowed here, so they never travel
        ' back into the communicator that raised the error.
        Try
            RaiseEvent CommError(a_ErrorMsg)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the error handler, this one has no Try block. An exception in a
    ''' DataSetReadingFinished subscriber propagates into the communicator's raise of
    ''' TrendDataRead.
    ''' </summary>
    Private Sub m_Communicator_TrendDataRead(ByVal a_TrendData As Object) Handles m_Communicator.TrendDataRead
        RaiseEvent DataSetReadingFinished(a_TrendData)
    End Sub
End Class
