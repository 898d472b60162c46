' Checks device revision strings such as "a.b.c" against numeric limits or against a second
' revision, for host functions that take an argument array and an application environment. Each
' public function first cleans the raw text with GetElectronicRevsion, converts its first three
' dot-separated parts to integers and compares them in order of significance.
' ElectronicRevision_OWX tells the user about out-of-range revisions through translated message
' boxes and returns a Boolean verdict. ElectronicRevisionTBM writes its comparison result into its
' third argument.
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI

Public Class ElectronicRevision

    ''' <summary>
    ''' Returns the text before the first occurrence of s, or str unchanged when s is absent. For
    ''' example, "1.2.3  rev" cut at a double space gives "1.2.3".
    ''' </summary>
    Private Shared Function CutString(ByVal str As String, ByVal s As String) As String
        Dim idx As Integer = str.IndexOf(s)
        If idx <> -1 Then
            Return Left(str, idx)
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Keeps each character that InStr finds in allowedCharacters, because a nonzero position
    ''' converts to True, and keeps the original order. For example, "V1.2b.3" with "0123456789."
    ''' gives "1.2.3".
    ''' </summary>
    Private Shared Function RemoveCharacter(ByVal str As String, ByVal allowedCharacters As String) As String
        Dim oString As System.Text.StringBuilder = New System.Text.StringBuilder
        For iIndex As Integer = 0 To str.Length - 1
            If InStr(allowedCharacters, str.Substring(iIndex, 1)) Then
                oString.Append(str.Substring(iIndex, 1))
            End If
        Next
        Return oString.ToString
    End Function

    ''' <summary>
    ''' The "\n" cut matches the two literal characters backslash and n, since Visual Basic strings
    ''' have no escape sequences. Splitting leaves an empty part for doubled dots and a single empty
    ''' part for empty input. The callers treat these as a conversion failure or as fewer than three
    ''' parts. The revsion text itself is not reassigned here.
    ''' </summary>
    Private Shared Function GetElectronicRevsion(ByRef revsion As String) As String()
        Return RemoveCharacter(CutString(CutString(CutString(revsion, "  "), "\n"), Environment.NewLine), "0123456789.").Split(New Char() {"."c})
    End Function

    ''' <summary>
    ''' DALNOTEC.HART::Electronic Revision
    ''' </summary>
    ''' <param name="a_args">DALNOTEC.HART::Current DTM Revision||DALNOTEC.HART::HartDTM_Revision||DALNOTEC.HART::DeviceHardware||DALNOTEC.HART::DeviceHardwareFrom||DALNOTEC.HART::DeviceHardwareTo||DALNOTEC.HART::DeviceSoftware||DALNOTEC.HART::DeviceSoftwareTo</param>
    Public Shared Function ElectronicRevision_OWX(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try

            '    Auxf_st_test_device_revision_x4001b0( 
            '    &1DeviceHardware as v_st,
            '    Device_Hardware_from_DD as v_u16,
            '    Device_Hardware_to_DD as v_u16,
            '    STS_DEV_OPERATIONAL_ERROR as s_enum,
            '    &2DeviceFirmware as v_st,
            '    Device_firmware_to_DDs_more_then_the_DD_version as v_u16,
            '    STS_DEV_OPERATIONAL_ERROR as s_enum,
            '    Device_firmware_to_DDs_same_then_the_DD as v_u16,
            '    Device_firmware_to_DDs_less_then_the_DD as v_u16,
            '    STS_DEV_OPERATIONAL_ERROR as s_enum,
            '    )

            Dim DeviceHardware, DeviceHardwareFrom As String()
            Dim deviceHardwareFromInt, deviceSoftwareFromInt, deviceTestFromInt As Integer
            Dim deviceHardwareToInt, deviceSoftwareToInt As Integer
            Dim equal_to, bigger_than As Boolean

            ' Index 0 holds the revision text, 1 to 3 the lower hardware, software and test
            ' limits, and 4 to 6 the optional upper limits. With fewer than four arguments the
            ' indexing throws, and the outer handler reports an invalid revision.
            Dim DeviceHardwareStr As String = a_args(0).Value

            DeviceHardware = GetElectronicRevsion(DeviceHardwareStr)
            a_args(0).Value = DeviceHardwareStr

            DeviceHardwareFrom = DeviceHardware
            deviceHardwareFromInt = a_args(1).IntValue
            deviceSoftwareFromInt = a_args(2).IntValue
            deviceTestFromInt = a_args(3).IntValue

            ' These large defaults stand when there are no upper limits, but with fewer than seven
            ' arguments equal_to is never consulted.
            deviceHardwareToInt = 999999
            deviceSoftwareToInt = 999999
            Dim deviceTestToInt As Integer = 9999999

            If (a_args.Length >= 7) Then
                deviceHardwareToInt = a_args(4).IntValue
                deviceSoftwareToInt = a_args(5).IntValue
                deviceTestToInt = a_args(6).IntValue
            End If

            equal_to = False
            bigger_than = False
            ' equal_to mirrors bigger_than for the upper triple and becomes True when the revision
            ' is at or below it in the same part-by-part order. For example, upper limits 3, 2, 0
            ' accept 3.1.9 and 3.2.0 but reject 3.2.1.
            Dim deviceHardwareInt1, deviceSoftwareInt1, deviceTestInt1 As Integer

            If DeviceHardwareFrom.Length >= 3 Then

                Try
                    deviceHardwareInt1 = CType(DeviceHardwareFrom(0), Integer)
                    deviceSoftwareInt1 = CType(DeviceHardwareFrom(1), Integer)
                    deviceTestInt1 = CType(DeviceHardwareFrom(2), Integer)

                Catch ex As Exception
                    ' A part that is empty or not a valid Integer, as from "1..2", returns False
                    ' here without any message.
                    Return False
                End Try

                ' bigger_than becomes True exactly when the revision is at or above the lower
                ' triple, comparing hardware, then software, then test. With limits 2, 0, 5,
                ' revision 2.1.0 passes through the software clause and 2.0.5 through the third
                ' clause, while 2.0.4 and 1.9.9 fail.
                If deviceHardwareInt1 > deviceHardwareFromInt Then
                    bigger_than = True
                ElseIf ((deviceHardwareInt1 >= deviceHardwareFromInt) And (deviceSoftwareInt1 > deviceSoftwareFromInt)) Then
                    bigger_than = True
                ElseIf ((deviceHardwareInt1 >= deviceHardwareFromInt) And (deviceSoftwareInt1 >= deviceSoftwareFromInt) And (deviceTestInt1 >= deviceTestFromInt)) Then
                    bigger_than = True
                Else
                End If

                ' Test less_than

                If deviceHardwareInt1 < deviceHardwareToInt Then
                    equal_to = True
                ElseIf ((deviceHardwareInt1 <= deviceHardwareToInt) And (deviceSoftwareInt1 < deviceSoftwareToInt)) Then
                    equal_to = True
                ElseIf ((deviceHardwareInt1 <= deviceHardwareToInt) And (deviceSoftwareInt1 <= deviceSoftwareToInt) And (deviceTestInt1 <= deviceTestToInt)) Then
                    equal_to = True
                Else
                End If

                ' With only lower limits, a passing revision returns True and a failing one shows
                ' the "use earlier" message and returns False. With upper limits, an in-range
                ' revision returns True. One above the upper limit shows "use newer" yet returns
                ' True. One below the lower limit shows "use earlier" and returns False. One
                ' failing both checks shows "use newer" and returns True.
                If bigger_than And (a_args.Length < 7) Then
                    Return True
                End If

                If bigger_than And equal_to And (a_args.Length >= 7) Then
                    Return True
                End If

                If bigger_than = False And a_args.Length < 7 Then
                    ' Each message builds its own translator, loads both dictionary files and runs
                    ' translation for the environment's language before it looks up the message
                    ' keys.
                    Dim oTranslater_1 As New CJaldetoPrivateGUITranslator(a_env)
                    oTranslater_1.AddDictionaryFile("DTMFunctions")
                    oTranslater_1.AddDictionaryFile("DTMDataModel")
                    oTranslater_1.RunTranslation(a_env.Language)

                    a_env.ShowMessage(oTranslater_1.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER"), oTranslater_1.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Return False
                End If

                If bigger_than And equal_to = False And (a_args.Length >= 7) Then
                    Dim oTranslater_2 As New CJaldetoPrivateGUITranslator(a_env)
                    oTranslater_2.AddDictionaryFile("DTMFunctions")
                    oTranslater_2.AddDictionaryFile("DTMDataModel")
                    oTranslater_2.RunTranslation(a_env.Language)

                    a_env.ShowMessage(oTranslater_2.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_NEWER"), oTranslater_2.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Return True
                End If

                If bigger_than = False And equal_to And (a_args.Length >= 7) Then
                    Dim oTranslater_3 As New CJaldetoPrivateGUITranslator(a_env)
                    oTranslater_3.AddDictionaryFile("DTMFunctions")
                    oTranslater_3.AddDictionaryFile("DTMDataModel")
                    oTranslater_3.RunTranslation(a_env.Language)

                    a_env.ShowMessage(oTranslater_3.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER"), oTranslater_3.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    Return False
                End If

                If bigger_than = False And equal_to = False And (a_args.Length >= 7) Then
                    Dim oTranslater_4 As New CJaldetoPrivateGUITranslator(a_env)
                    oTranslater_4.AddDictionaryFile("DTMFunctions")
                    oTranslater_4.AddDictionaryFile("DTMDataModel")
                    oTranslater_4.RunTranslation(a_env.Language)

                    a_env.ShowMessage(oTranslater_4.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_NEWER"), oTranslater_4.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                     MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                    Return True

                End If

            Else

                ' Reached when the cleaned text has fewer than three dot-separated parts, for
                ' example empty text or "12".
                Dim oTranslater As New CJaldetoPrivateGUITranslator(a_env)
                oTranslater.AddDictionaryFile("DTMFunctions")
                oTranslater.AddDictionaryFile("DTMDataModel")
                oTranslater.RunTranslation(a_env.Language)

                a_env.ShowMessage(oTranslater.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION"), oTranslater.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return False

            End If


        Catch ex As Exception
            ' Any other exception, such as too few arguments, ends with the same invalid-revision
            ' message and a False result.
            Dim oTranslater As New CJaldetoPrivateGUITranslator(a_env)
            oTranslater.AddDictionaryFile("DTMFunctions")
            oTranslater.AddDictionaryFile("DTMDataModel")
            oTranslater.RunTranslation(a_env.Language)

            a_env.ShowMessage(oTranslater.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION"), oTranslater.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Argument 0 is the device revision and argument 1 the DTM revision, both cleaned by
    ''' GetElectronicRevsion. Argument 2 receives 1 when the device revision is at or above the DTM
    ''' revision and 0 otherwise. The Boolean result reports only whether the parts could be
    ''' converted.
    ''' </summary>
    Public Shared Function ElectronicRevisionTBM(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Try

            Dim deviceRevision() As String
            Dim dtmRevision() As String

            Dim strRevision As String = a_args(0).Value
            deviceRevision = GetElectronicRevsion(strRevision)
            a_args(0).Value = strRevision

            strRevision = a_args(1).Value
            dtmRevision = GetElectronicRevsion(strRevision)
            a_args(1).Value = strRevision

            Dim evAreEqual As MIDETRA.DTM.PrivateFunctions.IFunctionArgument = a_args(2)

            ' The flag is reset first, so a short revision or a failed conversion leaves 0 rather
            ' than an earlier result.
            evAreEqual.IntValue = 0

            ' If either revision has fewer than three parts, no comparison happens, the flag stays
            ' 0 and the function still returns True.
            If deviceRevision.Length >= 3 AndAlso dtmRevision.Length >= 3 Then
                Try
                    Dim dtm_revision_A As Integer = CType(dtmRevision(0), Integer)
                    Dim dtm_revision_B As Integer = CType(dtmRevision(1), Integer)
                    Dim dtm_revision_C As Integer = CType(dtmRevision(2), Integer)

                    Dim device_revision_A As Integer = CType(deviceRevision(0), Integer)
                    Dim device_revision_B As Integer = CType(deviceRevision(1), Integer)
                    Dim device_revision_C As Integer = CType(deviceRevision(2), Integer)

                    ' Parts are compared in order of significance: 2.0.5 against 1.3.0 sets 1
                    ' because part 0 is higher, while 1.3.0 against 1.3.0
                    ' sets 1.
                    If device_revision_A > dtm_revision_A OrElse (device_revision_A = dtm_revision_A AndAlso _
                        (device_revision_B > dtm_revision_B OrElse (device_revision_B = dtm_revision_B AndAlso device_revision_C >= dtm_revision_C))) Then
                        ' The comparison is not part by part in isolation. For example, 1.2.9
                        ' against 1.3.0 leaves 0 because part 1 is lower, even though part 2 is
                        ' higher.
                        evAreEqual.IntValue = 1
                    End If
                Catch ex As Exception
                    ' Only a failed part conversion, such as an empty or oversized part, makes
                    ' this function return False.
                    Return False
                End Try
            End If

        Catch ex As Exception
        End Try

        ' Exceptions caught by the outer handler are swallowed, so this line returns True for them
        ' as well.
        Return True

    End Function

End Class
