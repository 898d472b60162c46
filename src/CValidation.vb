''' <summary>
''' ParameterCopy finds the arguments named by the start and end markers through
''' SimpleHelpFunctions.ArgIndex, then walks the arguments between them in pairs, copying each
''' pair's first value into its second. It always returns True.
''' </summary>
Friend Class CValidation

    Public Shared Function ParameterCopy(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                    ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean

        Dim l_indStart As Integer = SimpleHelpFunctions.ArgIndex(a_args, "COPY_PARAMETER_START") + 1
        Dim l_indEnd As Integer = SimpleHelpFunctions.ArgIndex(a_args, "COPY_PARAMETER_END") - 1

        Dim i As Integer
        i = l_indStart
        Do While i <= l_indEnd
            a_args(i + 1).Value = a_args(i).Value
            i += 2
        Loop

        Return True
    End Function
End Class
