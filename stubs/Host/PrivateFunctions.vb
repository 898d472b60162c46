' Stand-in for the host's DTM interface IKS.DTM.PrivateFunctions (the host program can't be had here).
' The code also names these types MIDETRA.DTM.PrivateFunctions and JALDETO.IKS.DTM.PrivateFunctions:
' they are one set of types, defined here once.
Namespace Global.IKS.DTM.PrivateFunctions

    ''' <summary>One parameter or marker argument handed over by the host.</summary>
    Public Interface IFunctionArgument
        Property Value As String
        Property IntValue As Integer
        Property DoubleValue As Double
        ReadOnly Property CommunicationItem As String
        ReadOnly Property ID As String
        ReadOnly Property Name As String
        ReadOnly Property Unit As String
        ReadOnly Property HelpID As String
        ReadOnly Property Edit As String
        ReadOnly Property DisplayValue As String
        ReadOnly Property RawDisplayList As String()
        ReadOnly Property DefaultValue As String
        ReadOnly Property ParameterFlags As Integer
    End Interface

    Public Interface IPropertyStore
    End Interface

    Public Interface IApplicationRemoteControl
    End Interface

    ''' <summary>The host's services to a function.</summary>
    Public Interface IAppEnvironment
        ReadOnly Property ApplicationRemoteControl() As IApplicationRemoteControl
        ReadOnly Property AppPath() As String
        ReadOnly Property AppropriateGuiLabel() As String
        ReadOnly Property Communication() As ICommunication
        ReadOnly Property CurrentAction() As TCurrentAction
        Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object
        Function GetObjectFromToken(ByVal a_strToken As String) As Object
        Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore
        ReadOnly Property Language() As String
        ReadOnly Property OperationPhase() As TOperationPhase
        ReadOnly Property PrivateDialogEnabled() As Boolean
        Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult
        ReadOnly Property SystemTag() As String
        Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity)
        ReadOnly Property UserLevel() As Integer
        ReadOnly Property VersionInformationName() As String
        Function GetDictionaryText(ByVal a_strKey As String) As String
        Function GetRawTable(ByVal a_strTableName As String) As String(,)
        ReadOnly Property UserDataPath() As String
        ReadOnly Property AppDataPath() As String
    End Interface

    Public Delegate Sub ReadAsyncEventHandler(ByVal a_args As IReadItemEventArgs)
    Public Delegate Sub CommItemEventHandler(ByVal a_args As ICommunicationItemEventArgs)
    Public Delegate Sub ProgressDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)

    ''' <summary>Direct access to the device's communication items, by name.</summary>
    Public Interface ICommunication
        Event ReadAsyncEvent As ReadAsyncEventHandler
        Event WriteAsyncEvent As CommItemEventHandler
        Event ErrorAsyncEvent As CommItemEventHandler
        Function openConnection() As Boolean
        Function openConnection(ByVal a_validate As TValidateType) As Boolean
        Sub closeConnection()
        Sub abortAllAsync()
        Sub readAsync(ByVal a_item As String)
        Sub readAsyncGroup(ByVal a_items() As String)
        Sub readAsyncGroup(ByVal a_requestItems() As String, ByVal a_requestValues() As String, ByVal a_requestedItems() As String)
        Sub readCompleteDeviceAsync(ByVal a_progress As ProgressDelegate)
    End Interface

    Public Interface ICommunicationItemEventArgs
        ReadOnly Property Item As String
        ReadOnly Property ResponseCode As Byte()
        ReadOnly Property ResponseCodeText As String
    End Interface

    Public Interface IReadItemEventArgs
        Inherits ICommunicationItemEventArgs
        ReadOnly Property Value As String
    End Interface

    Public Enum TSeverity
        trcWarning
        trcError
    End Enum

    Public Enum TOperationPhase
        not_online
        online
    End Enum

    Public Enum TCurrentAction
        Idle
        Offline
        TActionRestart
    End Enum

    Public Enum TValidateType
        None
        vtNone
        ValidateNone
        vtPolling
        FULL
        Write
        BLOCKTRANSFER
        VALIDATE_TOPOLOGY_ICONS
        CommConCheck
        validateExternal
        LIVE
        eVTOnlyOnline
    End Enum

    <Flags()>
    Public Enum eArgParamFlags
        ShowToUser = 1
    End Enum

    Public Class ReadWriteRequestedEventArgs
        Inherits EventArgs
        Public Enum ReadWriteModes
            Read
            Write
        End Enum
    End Class

End Namespace

Namespace Global.DTMLib.Interfaces
    ''' <summary>A control a host function returns; the host shows it.</summary>
    Public Interface IExternGUIControl
        Sub SetLanguage(ByVal a_strLanguage As String)
        Function Close() As Boolean
    End Interface
End Namespace
