' Splits one argument list into a length part and a velocity part at the marker values LENGTH_END
' and VELOCITY_END. It then runs a factor-and-offset conversion on the length part and a plain
' conversion on the velocity part, either directly or after upload. Before either conversion, the
' code in the second length argument selects, through a fixed table, the code written into the
' second velocity argument.
Imports IKS.DTM.PrivateFunctions
Imports IKS.DTM

Public Class CUnitConversionWithTrackingVelocity

    Public Shared Function DoSimpleUnitConversionWithVelocity(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                           ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean

        Dim LengthDeviceVar() As IFunctionArgument = Nothing
        Dim VelocityDeviceVar() As IFunctionArgument = Nothing

        PrepareUnitLists(a_args, LengthDeviceVar, VelocityDeviceVar)

        ' The velocity conversion runs only if the length conversion succeeds; a False from the
        ' length conversion is returned at once.
        If (JALDETO.Conversion.CUnitConversionFactorOffset.DoUnitConversion(LengthDeviceVar, a_env) = False) Then
            Return (False)
        End If
        Return (JALDETO.Conversion.CUnitConversion.DoUnitConversion(VelocityDeviceVar, a_env))

    End Function

    Public Shared Function DoSimpleUnitConversionAfterUploadWithVelocity(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                           ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean

        Dim LengthDeviceVar() As IFunctionArgument = Nothing
        Dim VelocityDeviceVar() As IFunctionArgument = Nothing

        PrepareUnitLists(a_args, LengthDeviceVar, VelocityDeviceVar)

        If (JALDETO.Conversion.CUnitConversionFactorOffset.DoUnitConversionAfterUpload(LengthDeviceVar, a_env) = False) Then
            Return (False)
        End If
        Return (JALDETO.Conversion.CUnitConversion.DoUnitConversionAfterUpload(VelocityDeviceVar, a_env))

    End Function

    Private Shared Sub PrepareUnitLists(ByVal a_args() As IFunctionArgument, ByRef args_Length() As IFunctionArgument, ByRef args_Velocity() As IFunctionArgument)
        Dim I As Integer = 0

        ' lengthBeginIndex is always 0, so the Select below reads a_args(1). For example, [L0, L1,
        ' LENGTH_END, V0, V1, VELOCITY_END] gives the length list [L0, L1] and the velocity list
        ' [V0, V1], with velocityBeginIndex 3.
        Dim lengthBeginIndex As Integer = I
        ' Argumente bis Length-End --> Length
        While a_args(I).Value <> "LENGTH_END"
            ReDim Preserve args_Length(I)
            args_Length(I) = a_args(I)
            I += 1
        End While
        ' Steps over the LENGTH_END marker so it lands in neither list; if a marker is missing,
        ' the loop indexes past the end of the array and throws.
        I += 1

        Dim velocityBeginIndex As Integer = I
        While a_args(I).Value <> "VELOCITY_END"
            ReDim Preserve args_Velocity(I - velocityBeginIndex)
            args_Velocity(I - velocityBeginIndex) = a_args(I)
            I += 1
        End While

        ' Codes 17708 and 17711 set 17268, and codes 17709, 17712, 17713 and 17913 set 17400;
        ' 17710 and any other code leave the velocity argument unchanged. The velocity list needs
        ' at least two entries when a code matches.
        Select Case args_Length(lengthBeginIndex + 1).IntValue
            Case 17708
                args_Velocity(1).IntValue = 17268

            Case 17709
                args_Velocity(1).IntValue = 17400

            Case 17710

            Case 17711
                args_Velocity(1).IntValue = 17268

            Case 17712
                args_Velocity(1).IntValue = 17400

            Case 17713
                args_Velocity(1).IntValue = 17400

            Case 17913
                args_Velocity(1).IntValue = 17400

        End Select
    End Sub

End Class
