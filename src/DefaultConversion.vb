' Converts a device variable's default value, stored as text in its basic unit, into the currently
' selected unit. DoDefaultConversion takes the variable name from the first argument and finds the
' "StartMark DefaultValueDefinitions" marker, whose following arguments hold one default per
' variable at fixed offsets. It then finds the start mark of the matching unit family (length,
' volume or mass) and passes the block after it to ConversionOfFixRange. ConversionOfFixRange
' parses the text and leaves the unit arithmetic to
' CUnitConversionFactorOffset.DoSetUnitFromBasic.
Imports IKS.DTM.PrivateFunctions
Imports IKS.Conversion
Imports JALDETO.Conversion

Public Class DefaultConversion

  Private Const DEVICE_VARIABLE_ARGUMENT_INDEX As Integer = 0
  Private Const RANGE_DESCISION_INDEX As Integer = 1
  ''' <summary>
  ''' Each unit conversion block is this many consecutive arguments directly after its start mark,
  ''' and ConversionOfFixRange copies exactly that many.
  ''' </summary>
  Private Const UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT As Integer = 9

  ''' <summary>
  ''' Offsets are counted from the "StartMark DefaultValueDefinitions" argument, so the DV_Level
  ''' default sits at marker index + 2.
  ''' </summary>
  Private Const SENSOR_VALUE_DEFAULT_INDEX As Integer = 1
  Private Const LEVEL_DEFAULT_INDEX As Integer = 2

  Private Const DISTANCE_DEFAULT_INDEX As Integer = 3
  Private Const LIN_LEVEL_DEFAULT_INDEX As Integer = 4

  Private Const LIN_DISTANCE_DEFAULT_INDEX As Integer = 5
  Private Const VOLUME_DEFAULT_INDEX As Integer = 6

  Private Const MASS_DEFAULT_INDEX As Integer = 7

  Private Const ULLAGE_VOLUME_DEFAULT_INDEX As Integer = 8

  Private Const ULLAGE_MASS_DEFAULT_INDEX As Integer = 9

  Private Const REFLECTION_DEFAULT_INDEX As Integer = 10


  ''' <summary>
  ''' These names are searched with ArgIndex, and the unit block begins one argument after the
  ''' match.
  ''' </summary>
  Private Const START_MARK_LENGTH As String = "StartMark Length"
  Private Const START_MARK_VOLUME As String = "StartMark Volume"
  Private Const START_MARK_MASS As String = "StartMark Mass"
  Private Const START_MARK_REFLECTION As String = "StartMark Reflection"


  Sub New()

  End Sub

  ''' <summary>
  ''' Copies the unit block into a zero-based array, e.g. start 12 and length 9 give a_args(12) to
  ''' a_args(20) in slots 0 to 8. It then returns "" for "NaN", "-INF" unchanged, or the converted
  ''' number.
  ''' </summary>
  Private Shared Function ConversionOfFixRange(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_StartIndexOfTheDeviceVariableUnitConversion As Integer, ByVal a_Conversion_Argument_Length As Integer, ByVal a_DefaultValueInBasicUnit As String) As String
    Dim i As Integer
    Dim DoubleValue As Double
    ' In VB the bound is the upper index, so length - 1 gives exactly a_Conversion_Argument_Length
    ' elements.
    Dim UnitConversionArguments(a_Conversion_Argument_Length - 1) As IKS.DTM.PrivateFunctions.IFunctionArgument


    Dim k As Integer = 0
    For i = a_StartIndexOfTheDeviceVariableUnitConversion To a_StartIndexOfTheDeviceVariableUnitConversion + a_Conversion_Argument_Length - 1
      UnitConversionArguments(k) = a_args(i)
      k += 1
    Next

    If a_DefaultValueInBasicUnit = "NaN" Then
      Return ""
    Else
      If a_DefaultValueInBasicUnit = "-INF" Then
        Return "-INF"
      End If
      'convert the Value into currently selected unit
      Try
        'set first the correct decimal separator
        a_DefaultValueInBasicUnit = a_DefaultValueInBasicUnit.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        ' Both "." and "," are mapped to the current culture's decimal separator, so "1.5" and
        ' "1,5" both parse as 1.5 whatever the culture.
        a_DefaultValueInBasicUnit = a_DefaultValueInBasicUnit.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        DoubleValue = Convert.ToDouble(a_DefaultValueInBasicUnit)
      Catch ex As Exception
        ' The message carries the text after separator replacement, and the original exception is
        ' not attached as the inner exception.
        Throw New Exception("ConversionOfFixRange: The Minimum Value in Basic Unit: " + a_DefaultValueInBasicUnit + " can not be converted to double.")
      End Try
      ' ToString uses the current culture, so any "," separator is turned back into "." and
      ' callers always get a "." decimal separator.
      Return CUnitConversionFactorOffset.DoSetUnitFromBasic(UnitConversionArguments, a_env, DoubleValue).ToString.Replace(",", ".")
    End If

  End Function
  Public Shared Function DoDefaultConversion(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As String
    Dim returnValue As String
    Dim DeviceVariable As String
    Dim Value_Or_InBasicUnit As String
    Dim StartMarkDefaultValueDefinitions_Index As Integer

    DeviceVariable = a_args(DEVICE_VARIABLE_ARGUMENT_INDEX).Value
    Value_Or_InBasicUnit = a_args(RANGE_DESCISION_INDEX).Value

    'find the corresponding start mark
    StartMarkDefaultValueDefinitions_Index = SimpleHelpFunctions.ArgIndex(a_args, "StartMark DefaultValueDefinitions")
    ' Length-family variables share the block after "StartMark Length", volume and ullage volume
    ' share the volume block, and mass and ullage mass share the mass block. For example,
    ' "DV_UllageMass" uses the mass block with the default at marker + 9.
    Select Case DeviceVariable
      Case "DV_SensorValue"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + SENSOR_VALUE_DEFAULT_INDEX).Value)
      Case "DV_Level"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + LEVEL_DEFAULT_INDEX).Value)
      Case "DV_Distance"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + DISTANCE_DEFAULT_INDEX).Value)
      Case "DV_LinLevel"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + LIN_LEVEL_DEFAULT_INDEX).Value)
      Case "DV_LinDistance"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_LENGTH) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + LIN_DISTANCE_DEFAULT_INDEX).Value)
      Case "DV_Volume"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + VOLUME_DEFAULT_INDEX).Value)
      Case "DV_Mass"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + MASS_DEFAULT_INDEX).Value)
      Case "DV_UllageVolume"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + ULLAGE_VOLUME_DEFAULT_INDEX).Value)
      Case "DV_UllageMass"
        Dim UnitConversionStartIndex = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS) + 1
        returnValue = ConversionOfFixRange(a_args, a_env, UnitConversionStartIndex, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(StartMarkDefaultValueDefinitions_Index + ULLAGE_MASS_DEFAULT_INDEX).Value)
      Case "DV_Reflection"
        ' The reflection default is returned as stored, without unit conversion, "NaN" handling or
        ' separator changes.
        returnValue = a_args(StartMarkDefaultValueDefinitions_Index + REFLECTION_DEFAULT_INDEX).Value
      Case Else
        ' Any variable name not listed yields the text "INF".
        returnValue = "INF"
    End Select
    Return returnValue
  End Function

End Class
