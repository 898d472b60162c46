' The entry points that return a Boolean (or a text, or a table) and show no control, called by name
' as the host stand-in calls them.
Public Class BooleanJobsTests

    <Fact>
    Public Sub WHG_Handling_AtARestartAsksAndNoDeclines()
        Dim l_Host As Host = NewHost()
        l_Host.Environment.Action = TCurrentAction.TActionRestart
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Assert.Equal(False, l_Host.Start("WHG_Handling"))
        Assert.Single(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub WHG_Handling_WithoutARestartPassesWithoutAsking()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("WHG_Handling"))
        Assert.Empty(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub CopyParameterValue_CopiesTheFirstValueIntoTheSecond()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CopyParameterValue"))
        Assert.Equal("5", l_Host.Arguments(1).Value)
    End Sub

    <Fact>
    Public Sub ParameterCopy_CopiesEachPairBetweenTheMarkers()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("ParameterCopy"))
        Assert.Equal("7", l_Host.Arguments(2).Value)
        Assert.Equal("COPY_PARAMETER_END", l_Host.Arguments(3).Value)
    End Sub

    <Fact>
    Public Sub TriggerNE107_AsPostWrite_CountsUpAndWrapsAt100()
        Dim l_Host As Host = NewHost()
        Assert.Equal(False, l_Host.Start("TriggerNE107_AsPostWrite"))
        Assert.Equal(43, l_Host.Arguments(0).IntValue)
        l_Host.Parameter("1011").IntValue = 99
        l_Host.Start("TriggerNE107_AsPostWrite")
        Assert.Equal(1, l_Host.Arguments(0).IntValue)
    End Sub

    <Fact>
    Public Sub CheckElectronicRevision_AcceptsARevisionAboveTheLowerBounds()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CheckElectronicRevision"))
        Assert.Empty(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub CheckElectronicRevision_RefusesAnOlderOrUnreadableRevisionWithItsMessage()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("1020").Value = "V1.09.00"
        Assert.Equal(False, l_Host.Start("CheckElectronicRevision"))
        l_Host.Parameter("1020").Value = "abc"
        Assert.Equal(False, l_Host.Start("CheckElectronicRevision"))
        Assert.Equal(2, l_Host.Environment.Messages.Count)
    End Sub

    <Fact>
    Public Sub CheckElectronicRevisionTBM_SetsTheFlagWhenTheDeviceIsNotOlder()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CheckElectronicRevisionTBM"))
        Assert.Equal(1, l_Host.Arguments(2).IntValue)
        ' 2.01.03 against 1.3.0: the higher first part decides.
        l_Host.Parameter("1024").Value = "1.3.0"
        l_Host.Start("CheckElectronicRevisionTBM")
        Assert.Equal(1, l_Host.Arguments(2).IntValue)
        l_Host.Parameter("1024").Value = "2.2.0"
        l_Host.Start("CheckElectronicRevisionTBM")
        Assert.Equal(0, l_Host.Arguments(2).IntValue)
    End Sub

    <Fact>
    Public Sub CheckManufacturerID_RefusesAnotherManufacturerNamingTheExpectedOne()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CheckManufacturerID"))
        l_Host.Parameter("1030").IntValue = 17
        Assert.Equal(False, l_Host.Start("CheckManufacturerID"))
        Assert.Contains("DALNOTEC", l_Host.Environment.Messages.Single())
    End Sub

    <Fact>
    Public Sub CheckManufacturerID_SuppressedVerificationPasses()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("1030").IntValue = 17
        l_Host.Parameter("1033").IntValue = 1
        Assert.Equal(True, l_Host.Start("CheckManufacturerID"))
    End Sub

    <Fact>
    Public Sub CheckDeviceTypeID_AcceptsAListedTypeAndRefusesAnother()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CheckDeviceTypeID"))
        l_Host.Parameter("1034").IntValue = 9
        Assert.Equal(False, l_Host.Start("CheckDeviceTypeID"))
        Assert.Single(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub CheckDeviceTypeID_WithTwoAcceptedTypesStillRefusesAnother()
        Dim l_Host As Host = NewHost()
        l_Host.Data.Jobs("CheckDeviceTypeID").Add("231")
        l_Host.Parameter("1034").IntValue = 231
        Assert.Equal(True, l_Host.Start("CheckDeviceTypeID"))
        l_Host.Parameter("1034").IntValue = 9
        Assert.Equal(False, l_Host.Start("CheckDeviceTypeID"))
    End Sub

    <Fact>
    Public Sub CheckSILProtection_RefusesSILOnOnlyOffline()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("1040").IntValue = 1
        Assert.Equal(True, l_Host.Start("CheckSILProtection"))
        l_Host.Environment.Action = TCurrentAction.Offline
        Assert.Equal(False, l_Host.Start("CheckSILProtection"))
        Assert.Single(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub CheckDeviceRevision_AcceptsOnlyRevision2()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CheckDeviceRevision"))
        l_Host.Parameter("1050").IntValue = 3
        Assert.Equal(False, l_Host.Start("CheckDeviceRevision"))
        Assert.Single(l_Host.Environment.Messages)
    End Sub

    <Fact>
    Public Sub Check_SIL_Capability_ReadsTheNinthCharacterOfTheModelCode()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CSIL_Protection.Check_SIL_Capability"))
        Assert.Equal(1, l_Host.Arguments(2).IntValue)
        l_Host.Parameter("1042").Value = "XY0000-1A2"
        l_Host.Start("CSIL_Protection.Check_SIL_Capability")
        Assert.Equal(0, l_Host.Arguments(2).IntValue)
    End Sub

End Class

''' <summary>The conversion functions the host calls by name.</summary>
Public Class ConversionJobsTests

    <Fact>
    Public Sub DoDefaultConversion_GivesTheDefaultInTheSelectedUnit()
        Dim l_Host As Host = NewHost()
        Assert.Equal("1200", l_Host.Start("DefaultConversion.DoDefaultConversion"))
    End Sub

    <Fact>
    Public Sub DoRangeConversion_GivesTheRangeInTheSelectedUnit()
        Dim l_Host As Host = NewHost()
        Assert.Equal("0..3000", l_Host.Start("RangeConversion.DoRangeConversion"))
    End Sub

    <Fact>
    Public Sub DoSimpleUnitConversionWithVelocity_ConvertsLengthAndTheTrackingVelocityWithIt()
        Dim l_Host As Host = NewHost()
        Assert.Equal(True, l_Host.Start("CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionWithVelocity"))
        Assert.Equal(450.0, l_Host.Parameter("1101").DoubleValue, 6)
        Assert.Equal(17400, l_Host.Parameter("1102").IntValue)
        Assert.Equal(60.0, l_Host.Parameter("1103").DoubleValue, 6)
    End Sub

    <Fact>
    Public Sub DoSimpleUnitConversionAfterUploadWithVelocity_ConvertsFromTheBasicUnits()
        Dim l_Host As Host = NewHost()
        l_Host.Parameter("1101").Value = "2"
        l_Host.Parameter("1103").Value = "0.5"
        Assert.Equal(True, l_Host.Start("CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionAfterUploadWithVelocity"))
        Assert.Equal(200.0, l_Host.Parameter("1101").DoubleValue, 6)
        Assert.Equal(30.0, l_Host.Parameter("1103").DoubleValue, 6)
    End Sub

    <Fact>
    Public Sub CalculateFlowConversionTable_ParshallFlumeRisesByItsPowerLaw()
        Dim l_Host As Host = NewHost()
        Dim l_Table As Object() = CType(l_Host.Start("CFlowFormulaCalculation.CalculateFlowConversionTable"), Object())
        Assert.Equal(5, l_Table.Length)
        Dim l_Last As Object = l_Table(4)
        Assert.Equal(1.0, CDbl(CallByName(l_Last, "Length", CallType.Get)), 6)
        Assert.Equal(0.679, CDbl(CallByName(l_Last, "Conversion", CallType.Get)), 6)
        Assert.Equal(0.679 * 0.5 ^ 1.521, CDbl(CallByName(l_Table(2), "Conversion", CallType.Get)), 6)
        Assert.Equal(0.0, CDbl(CallByName(l_Table(0), "Conversion", CallType.Get)), 6)
    End Sub

End Class
