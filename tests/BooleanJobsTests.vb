' The entry points that return a Boolean (or a text) and show no control.
Public Class BooleanJobsTests

    <Fact>
    Public Sub CopyParameterValue_CopiesTheFirstValueIntoTheSecond()
        Dim l_Host As Host = NewHost()
        Dim l_Result As Object = l_Host.Start("SimpleHelpFunctions.CopyParameterValue")
        Assert.Equal("5", l_Host.Arguments(1).Value)
    End Sub

    <Fact>
    Public Sub ParameterCopy_CopiesEachPairBetweenTheMarkers()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CValidation.ParameterCopy"))
        Assert.Equal("7", l_Host.Arguments(2).Value)
        Assert.Equal("COPY_PARAMETER_END", l_Host.Arguments(3).Value)
    End Sub

End Class
