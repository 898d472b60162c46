' Reads the arguments that lie between the CURRENT_OUTPUT_START and CURRENT_OUTPUT_END marker
' arguments from a device, keeps a snapshot of their values, and writes them back either reset to
' defaults or restored from that snapshot. m_state lets a read or write start only while it is
' None, and the caller must call EndRead or EndWrite to return it to None. EndRead takes the
' snapshot, so a restore depends on a completed read.
Imports MIDETRA.DTM.PrivateFunctions

Public Class ConversionTableHelper
    Private Const KEY_CURRENT_OUTPUT_START As String = "CURRENT_OUTPUT_START"
    Private Const KEY_CURRENT_OUTPUT_END As String = "CURRENT_OUTPUT_END"

    Private m_arguments() As IFunctionArgument
    Private m_deviceValueForHelperParame As Hashtable
    Private m_control As IComunicationControl
    Private m_state As State = State.None
    Enum State
        None
        Read
        Reset
        Restore
    End Enum

#Region "Construktor"
    Public Sub New(ByRef args() As IFunctionArgument, ByRef control As IComunicationControl)
        m_arguments = args
        m_control = control
    End Sub
#End Region
#Region "Private Hilfsmethoden"

    Private Function GetCurrentOutpuStartIndex() As Integer
        Return SimpleHelpFunctions.ArgIndex(m_arguments, KEY_CURRENT_OUTPUT_START)
    End Function
    Private Function GetCurrentOutpuEndIndex() As Integer
        Return SimpleHelpFunctions.ArgIndex(m_arguments, KEY_CURRENT_OUTPUT_END)
    End Function
    Private Function GetHelperOutputParametes() As IFunctionArgument()
        Dim result As New List(Of IFunctionArgument)
        Dim currentStartIndex As Integer = GetCurrentOutpuStartIndex()
        Dim currentEndIndex As Integer = GetCurrentOutpuEndIndex()
        ' The markers themselves are left out: start 3 and end 7 yield indices 4, 5 and 6. If end
        ' is not past start + 1, the loop runs zero times and the array is empty.
        For i As Integer = currentStartIndex + 1 To currentEndIndex - 1
            result.Add(m_arguments(i))
        Next
        Return result.ToArray
    End Function

    Private Sub WriteConversionHelpParams(ByRef args() As IFunctionArgument, ByVal comState As State)
        If Not (m_control.OpenCommunication) Then
            Exit Sub
        End If
        ' A busy state turns the call into a no-op, so a second read or write cannot overlap one
        ' that EndRead or EndWrite has not yet closed.
        If m_state <> State.None Then
            Exit Sub
        End If
        m_state = comState
        m_control.OpenCommunication()
        m_control.WriteArguments(args)
    End Sub
#End Region

    Public ReadOnly Property CurrentState() As State
        Get
            Return m_state
        End Get
    End Property

    Public Function IsResetRequested() As Boolean
        Dim startIndex As Integer = GetCurrentOutpuStartIndex()
        ' Only the start marker is checked, so a non-negative index counts as a request even when
        ' the end marker is absent.
        If startIndex >= 0 Then
            Return True
        End If
        Return False
    End Function

    Public Sub ReadConversionHelpParams()
        If Not (m_control.OpenCommunication) Then
            Exit Sub
        End If
        If m_state <> State.None Then
            Exit Sub
        End If
        m_state = State.Read
        m_control.ReadArguments(GetHelperOutputParametes())
    End Sub
    Public Sub EndRead()
        m_state = State.None
        UpdateParamsFromDevice()
    End Sub
    Public Sub EndWrite()
        m_state = State.None
    End Sub

    Public Sub RestoreConversionHelpParams()
        ' Values are changed on the argument objects before the write gate runs, so they stay
        ' changed even if the write is skipped. m_deviceValueForHelperParame is created only in
        ' UpdateParamsFromDevice, which must run first.
        Dim args() As IFunctionArgument = GetHelperOutputParametes()
        For Each arg In args
            If (m_deviceValueForHelperParame.ContainsKey(arg.ID)) Then
                arg.Value = CStr(m_deviceValueForHelperParame.Item(arg.ID))
            End If
        Next
        WriteConversionHelpParams(args, State.Restore)
    End Sub

    Public Sub ResetConversionHelpParams()
        Dim args() As IFunctionArgument = GetHelperOutputParametes()
        For Each arg In args
            arg.Value = arg.DefaultValue
        Next
        WriteConversionHelpParams(args, State.Reset)
    End Sub

    Public Sub UpdateParamsFromDevice()
        ' A fresh table replaces the old snapshot on each call, and Hashtable.Add throws if two
        ' arguments in the block share an ID.
        m_deviceValueForHelperParame = New Hashtable
        Dim args() As IFunctionArgument = GetHelperOutputParametes()
        For Each arg In args
            m_deviceValueForHelperParame.Add(arg.ID, arg.Value)
        Next
    End Sub


End Class
