''' <summary>
''' Project-wide values and the common error report of the entry points.
''' </summary>
Public Module Globals

    ''' <summary>Every block transfer port of the device; resets and closes walk this list from index 0.</summary>
    Public ALL_POSSIBLE_PORTS As Integer() = New Integer() {127, &H83, 132, &H85, 134, &H87}

    ''' <summary>Configuration data of an import or export.</summary>
    Public Class ConfigData
    End Class

    ''' <summary>
    ''' Reports an exception of an entry point through the environment it was given: traced, and
    ''' shown to the user.
    ''' </summary>
    Public Sub ReportException(ByVal a_ex As Exception, ByVal a_method As System.Reflection.MethodBase, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        Dim strMethod As String = "Exception occured in " & a_method.ReflectedType.ToString & "." & a_method.Name
        Dim strMessage As String = "Exception occured in " & vbCrLf & _
                                   "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString & vbCrLf & _
                                   "Function: " & a_method.ReflectedType.ToString & "." & a_method.Name & vbCrLf & _
                                   "Exception Source: " & a_ex.Source & vbCrLf & _
                                   "Exception Message: " & a_ex.Message
        If a_env Is Nothing Then
            Return
        End If
        a_env.TraceMessage(strMessage, IKS.DTM.PrivateFunctions.TSeverity.trcError)
        a_env.ShowMessage(strMessage, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub

End Module
