' Stand-in for InterlockBlockDataTransfer (outside host library that can't be had here): the interlock
' that lets one view at a time run a block data transfer on a bus. Do not create
' DALNOTEC.HART.InterlockBlockDataTransfer: it would capture the code's qualified references.
'
' One holder per bus at a time (a lock shared by all managers of the process). StartOperation asks
' for it and answers with OnInterlockDoneEvent: True when granted (or already held by the same
' manager and operation), False when another holds it. The answer comes after the caller's current
' UI event has finished (posted to the owner control), so the caller can finish what it does first.
' EndOperation releases it; ending an operation that isn't held does nothing.
' The interlock argument (a global variable of the host's data model) shows the state: 1 while this
' manager holds the interlock, 0 after.
Namespace Global.InterlockBlockDataTransfer

    ''' <summary>The bus a block data transfer runs on.</summary>
    Public Enum InterlockBusType
        MainBus
        HART
    End Enum

    Public Class InterlockManagerFactory

        ''' <summary>A manager for one view (the spelling of the name is as in the code).</summary>
        Public Shared Function CreateIntsance(ByVal a_Bus As InterlockBusType, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_Owner As Control, ByVal a_Translator As Global.JALDETO.GUI.CJaldetoPrivateGUITranslator, ByVal a_InterlockArgument As Global.IKS.DTM.PrivateFunctions.IFunctionArgument) As InterlockBDTManager
            Return New InterlockBDTManager(a_Bus, a_env, a_Owner, a_Translator, a_InterlockArgument)
        End Function

    End Class

    Public Class InterlockBDTManager

        Private Shared ReadOnly s_Lock As New Object()
        ''' <summary>The manager holding the interlock of each bus, and its operation's name.</summary>
        Private Shared ReadOnly s_Holders As New Dictionary(Of InterlockBusType, KeyValuePair(Of InterlockBDTManager, String))

        Private m_Bus As InterlockBusType
        Private m_AppEnvironment As Global.IKS.DTM.PrivateFunctions.IAppEnvironment
        Private m_Owner As Control
        Private m_Translator As Global.JALDETO.GUI.CJaldetoPrivateGUITranslator
        Private m_InterlockArgument As Global.IKS.DTM.PrivateFunctions.IFunctionArgument

        Private Const TXT_CAN_NOT_CLOSE As String = "A block data transfer is running. The view can be closed once it has finished or been cancelled."
        Private Const TXT_CAPTION As String = "Block data transfer"

        ''' <summary>The answer to StartOperation: True = granted, False = another holds the interlock.</summary>
        Public Event OnInterlockDoneEvent(ByVal canContinue As Boolean)

        Friend Sub New(ByVal a_Bus As InterlockBusType, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_Owner As Control, ByVal a_Translator As Global.JALDETO.GUI.CJaldetoPrivateGUITranslator, ByVal a_InterlockArgument As Global.IKS.DTM.PrivateFunctions.IFunctionArgument)
            m_Bus = a_Bus
            m_AppEnvironment = a_env
            m_Owner = a_Owner
            m_Translator = a_Translator
            m_InterlockArgument = a_InterlockArgument
        End Sub

        ''' <summary>Asks for the interlock for the operation a_controlName; the answer is OnInterlockDoneEvent.</summary>
        Public Sub StartOperation(ByVal a_controlName As String)
            Dim l_Granted As Boolean
            SyncLock s_Lock
                Dim l_Holder As KeyValuePair(Of InterlockBDTManager, String)
                If s_Holders.TryGetValue(m_Bus, l_Holder) Then
                    l_Granted = l_Holder.Key Is Me AndAlso l_Holder.Value = a_controlName
                Else
                    s_Holders(m_Bus) = New KeyValuePair(Of InterlockBDTManager, String)(Me, a_controlName)
                    l_Granted = True
                End If
            End SyncLock
            If l_Granted Then
                ShowState(True)
            End If
            Answer(l_Granted)
        End Sub

        ''' <summary>Releases the interlock if this manager holds it for a_controlName.</summary>
        Public Sub EndOperation(ByVal a_controlName As String)
            Dim l_Released As Boolean = False
            SyncLock s_Lock
                Dim l_Holder As KeyValuePair(Of InterlockBDTManager, String)
                If s_Holders.TryGetValue(m_Bus, l_Holder) AndAlso l_Holder.Key Is Me AndAlso l_Holder.Value = a_controlName Then
                    s_Holders.Remove(m_Bus)
                    l_Released = True
                End If
            End SyncLock
            If l_Released Then
                ShowState(False)
            End If
        End Sub

        ''' <summary>Tells the user that the view can't be closed while the transfer runs.</summary>
        Public Sub ShowCanNotCloseMessage()
            Dim l_Text As String = Translate(TXT_CAN_NOT_CLOSE)
            Dim l_Caption As String = Translate(TXT_CAPTION)
            If m_AppEnvironment IsNot Nothing Then
                m_AppEnvironment.ShowMessage(l_Text, l_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                MessageBox.Show(m_Owner, l_Text, l_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

        Private Function Translate(ByVal a_Text As String) As String
            If m_Translator Is Nothing Then
                Return a_Text
            End If
            Return m_Translator.GetEntry(a_Text)
        End Function

        Private Sub ShowState(ByVal a_Held As Boolean)
            If m_InterlockArgument IsNot Nothing Then
                m_InterlockArgument.IntValue = If(a_Held, 1, 0)
            End If
        End Sub

        ''' <summary>Raises the answer once the owner's current UI event is over (at once without a window).</summary>
        Private Sub Answer(ByVal a_Granted As Boolean)
            If m_Owner IsNot Nothing AndAlso m_Owner.IsHandleCreated AndAlso Not m_Owner.IsDisposed Then
                m_Owner.BeginInvoke(New Action(Of Boolean)(AddressOf RaiseDone), a_Granted)
            Else
                RaiseDone(a_Granted)
            End If
        End Sub

        Private Sub RaiseDone(ByVal a_Granted As Boolean)
            RaiseEvent OnInterlockDoneEvent(a_Granted)
        End Sub

    End Class

End Namespace
