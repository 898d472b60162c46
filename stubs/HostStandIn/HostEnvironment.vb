' Host stand-in: the host's environment (IKS.DTM.PrivateFunctions.IAppEnvironment) as a function sees it.
Imports System.IO

Public Class HostEnvironment
    Implements IAppEnvironment

    Private ReadOnly m_Data As HostData

    ''' <summary>The device when online, Nothing when started offline.</summary>
    Public Property Device As DeviceStandIn
    Public Property Action As TCurrentAction = TCurrentAction.Idle
    Public Property DialogsEnabled As Boolean = True
    ''' <summary>Scripted run: messages are printed and answered from Answers (else by their default button) instead of shown.</summary>
    Public Property Scripted As Boolean
    Public ReadOnly Answers As New Queue(Of DialogResult)
    ''' <summary>Every message shown, "caption: text".</summary>
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(ByVal a_Data As HostData)
        m_Data = a_Data
    End Sub

    Public ReadOnly Property Language As String Implements IAppEnvironment.Language
        Get
            Return "eng"
        End Get
    End Property

    ''' <summary>The host program's folder, ending with a separator.</summary>
    Public ReadOnly Property AppPath As String Implements IAppEnvironment.AppPath
        Get
            Dim l_Path As String = Path.GetDirectoryName(GetType(HostEnvironment).Assembly.Location)
            Return l_Path & Path.DirectorySeparatorChar
        End Get
    End Property

    Public ReadOnly Property Communication As ICommunication Implements IAppEnvironment.Communication
        Get
            Return Device
        End Get
    End Property

    Public ReadOnly Property CurrentAction As TCurrentAction Implements IAppEnvironment.CurrentAction
        Get
            Return Action
        End Get
    End Property

    Public ReadOnly Property PrivateDialogEnabled As Boolean Implements IAppEnvironment.PrivateDialogEnabled
        Get
            Return DialogsEnabled
        End Get
    End Property

    Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As MessageBoxButtons, ByVal a_Icon As MessageBoxIcon, ByVal a_defaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
        Messages.Add(a_strCaption & ": " & a_strMessage)
        If Not Scripted Then
            Return MessageBox.Show(a_strMessage, a_strCaption, a_buttons, a_Icon, a_defaultButton)
        End If
        Dim l_Answer As DialogResult
        If Answers.Count > 0 Then
            l_Answer = Answers.Dequeue()
        Else
            l_Answer = DefaultAnswer(a_buttons, a_defaultButton)
        End If
        Console.WriteLine("MESSAGE [" & a_strCaption & "] " & a_strMessage & " -> " & l_Answer.ToString())
        Return l_Answer
    End Function

    Private Shared Function DefaultAnswer(ByVal a_Buttons As MessageBoxButtons, ByVal a_Default As MessageBoxDefaultButton) As DialogResult
        Dim l_Results As DialogResult()
        Select Case a_Buttons
            Case MessageBoxButtons.OKCancel : l_Results = {DialogResult.OK, DialogResult.Cancel}
            Case MessageBoxButtons.YesNo : l_Results = {DialogResult.Yes, DialogResult.No}
            Case MessageBoxButtons.YesNoCancel : l_Results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case MessageBoxButtons.RetryCancel : l_Results = {DialogResult.Retry, DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore : l_Results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
            Case Else : l_Results = {DialogResult.OK}
        End Select
        Dim l_Index As Integer = If(a_Default = MessageBoxDefaultButton.Button2, 1, If(a_Default = MessageBoxDefaultButton.Button3, 2, 0))
        Return l_Results(Math.Min(l_Index, l_Results.Length - 1))
    End Function

    Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As TSeverity) Implements IAppEnvironment.TraceMessage
        Console.WriteLine("TRACE " & a_severity.ToString() & ": " & a_strMessage)
    End Sub

    ''' <summary>A value or unit table of the host data: row 0 the column names.</summary>
    Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements IAppEnvironment.GetRawTable
        Return m_Data.GetTable(a_strTableName)
    End Function

    Public ReadOnly Property ApplicationRemoteControl As IApplicationRemoteControl Implements IAppEnvironment.ApplicationRemoteControl
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AppropriateGuiLabel As String Implements IAppEnvironment.AppropriateGuiLabel
        Get
            Return ""
        End Get
    End Property

    Public Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object Implements IAppEnvironment.GetConfigValue
        Return aDefaultValue
    End Function

    Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IAppEnvironment.GetObjectFromToken
        Return Nothing
    End Function

    Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IPropertyStore Implements IAppEnvironment.GetPropertyStore
        Return Nothing
    End Function

    Public ReadOnly Property OperationPhase As TOperationPhase Implements IAppEnvironment.OperationPhase
        Get
            Return If(Device Is Nothing, TOperationPhase.not_online, TOperationPhase.online)
        End Get
    End Property

    Public ReadOnly Property SystemTag As String Implements IAppEnvironment.SystemTag
        Get
            Return "HostStandIn"
        End Get
    End Property

    Public ReadOnly Property UserLevel As Integer Implements IAppEnvironment.UserLevel
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property VersionInformationName As String Implements IAppEnvironment.VersionInformationName
        Get
            Return ""
        End Get
    End Property

    Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IAppEnvironment.GetDictionaryText
        Return a_strKey
    End Function

    Public ReadOnly Property UserDataPath As String Implements IAppEnvironment.UserDataPath
        Get
            Return AppPath
        End Get
    End Property

    Public ReadOnly Property AppDataPath As String Implements IAppEnvironment.AppDataPath
        Get
            Return AppPath
        End Get
    End Property

End Class
