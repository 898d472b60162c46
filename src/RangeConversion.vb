' Converts the lower and upper limits of a device variable's range from the basic unit into
' another unit and returns them as one "min..max" string. DoRangeConversion reads the device
' variable name and the range kind from the first two arguments. It finds the two limits relative
' to the "StartMark RangeValueDefinitions" argument, and the nine-argument unit block that follows
' the matching length, volume or mass marker. It passes both to ConversionOfFixRange, which copies
' the block, applies the UpperRange/LowerRange overrides, parses each limit and converts it
' through CUnitConversionFactorOffset.DoSetUnitFromBasic. The class keeps no state, so each call
' depends only on its arguments.
Imports System.Globalization
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.Conversion

''' ----------------------------------------------------------------------------
''' <summary>
''' This class is used with the Unit Conversion of the Device Variable Ranges
''' </summary>
''' ----------------------------------------------------------------------------

Public Class RangeConversion
    Private Const DEVICE_VARIABLE_ARGUMENT_INDEX As Integer = 0
    Private Const RANGE_DESCISION_INDEX As Integer = 1
    ''' <summary>
    ''' Number of arguments in each unit block, copied as one sub-array for DoSetUnitFromBasic.
    ''' </summary>
    Private Const UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT As Integer = 9

    'Sensor Value the first unit
    Private Const SENSOR_VALUE_MIN_INDEX As Integer = 1
    ''' <summary>
    ''' Offsets 1 to 20 count from the "StartMark RangeValueDefinitions" argument: if that mark sits
    ''' at index 30, DV_Level reads its minimum at 33 and its maximum at 34.
    ''' </summary>
    Private Const SENSOR_VALUE_MAX_INDEX As Integer = 2
    'Length the first unit
    Private Const LEVEL_MIN_INDEX As Integer = 3
    Private Const LEVEL_MAX_INDEX As Integer = 4
    'Length the second unit
    Private Const DISTANCE_MIN_INDEX As Integer = 5
    Private Const DISTANCE_MAX_INDEX As Integer = 6
    'Length the thrird unit
    Private Const LIN_LEVEL_MIN_INDEX As Integer = 7
    Private Const LIN_LEVEL_MAX_INDEX As Integer = 8
    Private Const LIN_DISTANCE_MIN_INDEX As Integer = 9
    Private Const LIN_DISTANCE_MAX_INDEX As Integer = 10
    'Volume
    Private Const VOLUME_MIN_INDEX As Integer = 11
    Private Const VOLUME_MAX_INDEX As Integer = 12
    'Mass
    Private Const MASS_MIN_INDEX As Integer = 13
    Private Const MASS_MAX_INDEX As Integer = 14
    'Volume for Ullage
    Private Const ULLAGE_VOLUME_MIN_INDEX As Integer = 15
    Private Const ULLAGE_VOLUME_MAX_INDEX As Integer = 16
    'Mass for Ullage
    Private Const ULLAGE_MASS_MIN_INDEX As Integer = 17
    Private Const ULLAGE_MASS_MAX_INDEX As Integer = 18
    'Reflection
    Private Const REFLECTION_MIN_INDEX As Integer = 19
    Private Const REFLECTION_MAX_INDEX As Integer = 20

    ''' <summary>
    ''' Marker argument values; the unit block begins at the argument right after the index ArgIndex
    ''' returns for a marker. The length block serves sensor value, level, distance and both linear
    ''' variables, the volume block serves volume and ullage volume, and the mass block serves mass
    ''' and ullage mass.
    ''' </summary>
    Private Const START_MARK_LENGTH As String = "StartMark Length"
    Private Const START_MARK_VOLUME As String = "StartMark Volume"
    Private Const START_MARK_MASS As String = "StartMark Mass"
    Private Const START_MARK_REFLECTION As String = "StartMark Refelction"

    ''' <summary>
    ''' Turns a pair of basic-unit limits into a converted "min..max" string, using the
    ''' a_Conversion_Argument_Length arguments that start at
    ''' a_StartIndexOfTheDeviceVariableUnitConversion as the unit description.
    ''' </summary>
    Private Shared Function ConversionOfFixRange(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IAppEnvironment, ByVal a_StartIndexOfTheDeviceVariableUnitConversion As Integer, _
                                                 ByVal a_Conversion_Argument_Length As Integer, ByVal a_MinValueInBasicUnit As String, ByVal a_MaxValueInBasicUnit As String, ByVal RangeDescision As String) As String

        'Conversion method for Level of PV Upper and Lower Limit

        Dim  unitConversionArgForCUnitConsversion() As IFunctionArgument


        ' The upper bound is length minus 1, so with a start of 12 and a length of 9, a_args(12)
        ' to a_args(20) land in slots 0 to 8; a block running past the end of a_args raises an
        ' index exception.
        ReDim unitConversionArgForCUnitConsversion(a_Conversion_Argument_Length - 1)
        Dim iIndex As Integer = 0
        For i As Integer = a_StartIndexOfTheDeviceVariableUnitConversion To a_StartIndexOfTheDeviceVariableUnitConversion + a_Conversion_Argument_Length - 1
            unitConversionArgForCUnitConsversion(iIndex) = a_args(i)
            iIndex += 1
        Next

        ' The NaN test runs before the range overrides, so a NaN maximum still gives an empty
        ' string even for "UpperRange".
        If a_MinValueInBasicUnit = "NaN" Or a_MaxValueInBasicUnit = "NaN" Then
            Return ""
        Else
            ' For "UpperRange" the lower end is forced to 0 in the basic unit, and that 0 is still
            ' converted like any other number.
            If RangeDescision = "UpperRange" Then
                a_MinValueInBasicUnit = "0"
            End If
            If RangeDescision = "LowerRange" Then
                ' For "LowerRange" the upper end becomes "INF", which is emitted without
                ' conversion.
                a_MaxValueInBasicUnit = "INF"
            End If

            '-INF..INF
            '#######################################
            Dim convertedMinValueUnitFromBasicAsString As String
            ' Only the exact, case-sensitive text "-INF" passes through unconverted as the
            ' minimum.
            If a_MinValueInBasicUnit = "-INF" Then
                convertedMinValueUnitFromBasicAsString = "-INF"
            Else
                Dim minValueInBasicAsDouble As Double
                Try
                    ' Both '.' and ',' become the current culture's decimal separator, so "12.5"
                    ' and "12,5" parse the same in any culture. A string holding both characters
                    ' gets two separators and fails to parse.
                    a_MinValueInBasicUnit = a_MinValueInBasicUnit.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    a_MinValueInBasicUnit = a_MinValueInBasicUnit.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    minValueInBasicAsDouble = Convert.ToDouble(a_MinValueInBasicUnit)
                Catch ex As Exception
                    ' The message shows the value after separator replacement, not the text as
                    ' received.
                    Throw New Exception("ConversionOfFixRange: The Minimum Value in Basic Unit: " & a_MinValueInBasicUnit & " can not be converted to double.")
                End Try

                ' ToString follows the current culture, so any decimal comma in the converted
                ' number is turned back into '.', giving output such as "41.01" whatever the
                ' culture.
                convertedMinValueUnitFromBasicAsString = CUnitConversionFactorOffset.DoSetUnitFromBasic(unitConversionArgForCUnitConsversion, a_env, minValueInBasicAsDouble).ToString.Replace(",", ".")
            End If

            Dim convertedMaxValueUnitFromBasicAsString As String
            ' Only the exact text "INF" passes through unconverted as the maximum; any other value
            ' takes the same parse-and-convert path as the minimum.
            If a_MaxValueInBasicUnit = "INF" Then
                convertedMaxValueUnitFromBasicAsString = "INF"
            Else
                Dim maxValueInBasicAsDouble As Double
                Try
                    a_MaxValueInBasicUnit = a_MaxValueInBasicUnit.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    a_MaxValueInBasicUnit = a_MaxValueInBasicUnit.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    maxValueInBasicAsDouble = Convert.ToDouble(a_MaxValueInBasicUnit)
                Catch ex As Exception
                    Throw New Exception("ConversionOfFixRange: The Maximum Value in Basic Unit: " & a_MaxValueInBasicUnit & " can not be converted to double.")
                End Try

                ' Uses the same copied unit block as the minimum, so both ends come out in the
                ' same unit.
                convertedMaxValueUnitFromBasicAsString = CUnitConversionFactorOffset.DoSetUnitFromBasic(unitConversionArgForCUnitConsversion, a_env, maxValueInBasicAsDouble).ToString.Replace(",", ".")
            End If

            ' Example: with "UpperRange", a maximum of "2.5" and a block that converts 1:1, the
            ' result is "0..2.5"; with "LowerRange" and a minimum of "1", it is "1..INF".
            Return convertedMinValueUnitFromBasicAsString & ".." & convertedMaxValueUnitFromBasicAsString
        End If


    End Function


    ''' <summary>
    ''' Entry point that picks the limit pair and unit block for the device variable in a_args(0)
    ''' and converts them according to the range kind in a_args(1).
    ''' </summary>
    Public Shared Function DoRangeConversion(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        'Functions are DoRangeConversion
        'a_args(0) = Device Variable
        'a_args(1) = Range value defination; "UpperRange","LowerRange","Range"
        Dim DeviceVariableDecisionCase As String = a_args(0).Value
        Dim RangeValueDefinitionForConversion As String = a_args(1).Value
        ' Base index for all the SENSOR_VALUE_ to ULLAGE_MASS_ offsets below.
        Dim StartMarkIndexPosition As Integer = SimpleHelpFunctions.ArgIndex(a_args, "StartMark RangeValueDefinitions")
        Dim convertedValue As String

        ' Matching is exact and case-sensitive against the "DV_" names.
        Select Case DeviceVariableDecisionCase

            'SensorValue
            'First the unit of Minimum Value would be given to the CUnitConsversionFactorOffset.DoSetUnitFromBasic
            'Then the unit of Maximum Value would be given to the CUnitConsversionFactorOffset.DoSetUnitFromBasic

            Case "DV_SensorValue"
                'Start Index for SensorValue
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
                ' Sensor value uses the length unit block; its limits sit one and two arguments
                ' after the range-definition mark.
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + SENSOR_VALUE_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + SENSOR_VALUE_MAX_INDEX).Value, RangeValueDefinitionForConversion)


            Case "DV_Level"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + LEVEL_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + LEVEL_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_Distance"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + DISTANCE_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + DISTANCE_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_LinLevel"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + LIN_LEVEL_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + LIN_LEVEL_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_LinDistance"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + LIN_DISTANCE_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + LIN_DISTANCE_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_Volume"
                ' The volume block sits after its own marker, so it is found independently of the
                ' length block.
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + VOLUME_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + VOLUME_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_Mass"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS) + 1
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + MASS_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + MASS_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_UllageVolume"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME) + 1
                ' Ullage volume reuses the volume unit block but reads its own limit pair at
                ' offsets 15 and 16.
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + ULLAGE_VOLUME_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + ULLAGE_VOLUME_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_UllageMass"
                Dim StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS) + 1
                ' Ullage mass reuses the mass unit block with the limit pair at offsets 17 and 18.
                convertedValue = ConversionOfFixRange(a_args, a_env, StartIndexOfTransmitterDeviceVariableUnitConversionArgumentInTheArrCFunctionArguments, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkIndexPosition + ULLAGE_MASS_MIN_INDEX).Value _
                                                  , a_args(StartMarkIndexPosition + ULLAGE_MASS_MAX_INDEX).Value, RangeValueDefinitionForConversion)

            Case "DV_Reflection"
                ' Reflection gets a fixed range with no argument lookup or conversion, whatever
                ' a_args(1) says.
                convertedValue = "0..100"

            ' Any other device variable name yields an unbounded range, and the range kind in
            ' a_args(1) has no effect.
            Case Else
                'Min= -INF
                'Max= INF
                convertedValue = "-INF..INF"


        End Select

        ' The result is empty only when ConversionOfFixRange found a "NaN" limit.
        Return convertedValue

    End Function



End Class
