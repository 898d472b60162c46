''' <summary>
''' Shared helpers that pick a temperature unit text from an integer length code and convert length,
''' volume, mass and volume-flow values between integer unit codes. Each Convert method works in two
''' Select Case stages: the source code's factor multiplies the value into an intermediate number,
''' and the target code's factor divides that intermediate. Both stages of a method list the same
''' codes with the same factors, so converting a code to itself returns the input, up to rounding.
''' Codes that are not listed use factor 1 in either stage, so the value passes through rather than
''' raising an error. Temperature is converted by its unit text, "°C" or "°F", not by code, and the
''' class holds no state.
''' </summary>
Public Class UnitConversionForTrendControls

    ''' <summary>
    ''' Only codes 17708 and 17711 give "°F". The explicit list and the Else branch both give "°C",
    ''' so every other value, unknown codes included, yields "°C".
    ''' </summary>
    Public Shared Function GetTemperatureUnitTextFromLengthUnit(ByVal a_LengthClassAndCode As Integer) As String
        ' Select Case compares the Integer exactly, with no range or class check on the code.
        Select Case a_LengthClassAndCode
            Case 17708, 17711
                Return "°F"
            Case 17709, 17712, 17913, 17713   'T_CLASS_AND_CODE_LENGTH_MM = 17709, T_CLASS_AND_CODE_LENGTH_CM = 17712, T_CLASS_AND_CODE_LENGTH_ULLAGE = 17913, T_CLASS_AND_CODE_LENGTH_M = 17713
                Return "°C"
            Case Else
                Return "°C"
        End Select
    End Function

    ''' <summary>
    ''' Despite the parameter name, this compares unit text, not a code: only the exact string "°C"
    ''' counts as metric, and any other text, including different spacing, gives False.
    ''' </summary>
    Public Shared Function isMetric(ByVal a_LengthClassAndCode As String) As Boolean
        If a_LengthClassAndCode = "°C" Then
            isMetric = True
        Else
            isMetric = False
        End If
    End Function

    ''' <summary>
    ''' Mirrors isMetric for "°F". A string that is neither unit text makes both checks False, which
    ''' sends the temperature conversion to its pass-through branch.
    ''' </summary>
    Public Shared Function isImperial(ByVal a_LengthClassAndCode As String) As Boolean
        If a_LengthClassAndCode = "°F" Then
            isImperial = True
        Else
            isImperial = False
        End If
    End Function

    ''' <summary>
    ''' Takes the unit texts produced by GetTemperatureUnitTextFromLengthUnit rather than codes, and
    ''' converts only when one text is "°C" and the other "°F".
    ''' </summary>
    Public Shared Function ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(ByVal a_LengthClassAndCode As String, ByVal a_TargetLengthClassAndCode As String, ByVal a_Temperature As Double) As Double
        If (isMetric(a_LengthClassAndCode) And isMetric(a_TargetLengthClassAndCode)) Then
            Return a_Temperature
        ElseIf (isImperial(a_LengthClassAndCode) And isImperial(a_TargetLengthClassAndCode)) Then
            Return a_Temperature
        ElseIf (isMetric(a_LengthClassAndCode) And (isImperial(a_TargetLengthClassAndCode))) Then
            ' The 1.0 ^ 1 factor is 1, and dividing by 1/1.8 multiplies by 1.8, so this is (T +
            ' 17.7777...) * 1.8: 100 gives 117.78 * 1.8 = 212, and 0 gives 32.
            Return (a_Temperature * (1.0 ^ 1) + 273.15 - 255.372222222222) / (1.0 / 1.8)
        ElseIf (isImperial(a_LengthClassAndCode) And isMetric(a_TargetLengthClassAndCode)) Then
            ' The inverse, T / 1.8 - 17.7777...: 212 gives 117.78 - 17.78 = 100, and 32 gives 0.
            ' The final division by 1.0 ^ 1 leaves the value unchanged.
            Return (a_Temperature * (1.0 / 1.8) + 255.372222222222 - 273.15) / (1.0 ^ 1)
        Else
            Return a_Temperature
        End If
    End Function

    ''' <summary>
    ''' Multiplies the value by the source code's factor into an intermediate, then divides that by
    ''' the target code's factor. For example, 2 with source 17712 and target 17713 gives 2 * 0.01 =
    ''' 0.02, then 0.02 / 0.001 = 20.
    ''' </summary>
    Public Shared Function ConvertLengthUnitToTargetUnit(ByVal a_LengthClassAndCode As Integer, _
                                  ByVal a_TargetLengthClassAndCode As Integer, ByVal a_Length As Double) As Double
        ' Both locals are always assigned by a Case or Case Else below, so the 0.0 starting values
        ' never reach the result.
        Dim lengthInDevBaseUnitMeter As Double = 0.0
        Dim lengthConvertedToTargetUnit As Double = 0.0
        Select Case a_LengthClassAndCode
            Case 17709  'T_CLASS_AND_CODE_LENGTH_MM = 17709
                ' 17709, 17913 and Case Else all use factor 1, so values under these codes enter
                ' the intermediate unchanged.
                lengthInDevBaseUnitMeter = a_Length
            Case 17712  'T_CLASS_AND_CODE_LENGTH_CM = 17712
                lengthInDevBaseUnitMeter = a_Length * (0.01)
            Case 17713  'T_CLASS_AND_CODE_LENGTH_M = 17713
                lengthInDevBaseUnitMeter = a_Length * (0.001)
            Case 17708
                ' Source 17708 with value 10 gives 3.048 here. Target 17709 then returns 3.048,
                ' and target 17713 returns 3048.
                lengthInDevBaseUnitMeter = a_Length * (0.3048)
            Case 17711
                lengthInDevBaseUnitMeter = a_Length * (0.0254)
            Case 17913  'T_CLASS_AND_CODE_LENGTH_ULLAGE = 17913
                lengthInDevBaseUnitMeter = a_Length
            ' Codes that are not listed, including 0 or negative values, are given factor 1 rather
            ' than rejected.
            Case Else
                lengthInDevBaseUnitMeter = a_Length
        End Select

        ' Each factor divided out here matches the one multiplied in above for the same code, so a
        ' value converted from a code to that same code comes back unchanged apart from rounding.
        Select Case a_TargetLengthClassAndCode
            Case 17709 ' T_CLASS_AND_CODE_LENGTH_MM = 17709
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter
            Case 17712  'T_CLASS_AND_CODE_LENGTH_CM = 17712
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter / (0.01)
            Case 17713  'T_CLASS_AND_CODE_LENGTH_M = 17713
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter / (0.001)
            Case 17708
                lengthConvertedToTargetUnit = (lengthInDevBaseUnitMeter / (0.3048))
            Case 17711
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter / (0.0254)
            Case 17913   'T_CLASS_AND_CODE_LENGTH_ULLAGE = 17913
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter
            ' An unknown target code returns the intermediate unscaled, so a mismatched code
            ' yields a number rather than an exception.
            Case Else
                lengthConvertedToTargetUnit = lengthInDevBaseUnitMeter
        End Select
        ' No rounding is applied; the result carries the full Double precision of the factor
        ' arithmetic.
        Return lengthConvertedToTargetUnit
    End Function
    ''' <summary>
    ''' Uses the same two-stage scheme as the length method with its own code list. For example, 3
    ''' with source 17448 and target 17450 gives 3 * 0.003785411784 = 0.011356235352, then divided
    ''' by 0.00454609 about 2.498.
    ''' </summary>
    Public Shared Function ConvertVolumeUnitToTargetUnit(ByVal a_VolumeClassAndCode As Integer, _
                                  ByVal a_TargetVolumeClassAndCode As Integer, ByVal a_Volume As Double) As Double
        Dim volumeInDevBaseUnitCubicMeter As Double = 0.0
        Dim volumeConvertedToTargetUnit As Double = 0.0

        Select Case a_VolumeClassAndCode
            Case 17451  ' T_CLASS_AND_CODE_VOLUME_CM3 = 17451
                ' 17451 and Case Else use factor 1, so values under these codes pass into the
                ' intermediate unchanged.
                volumeInDevBaseUnitCubicMeter = a_Volume
            Case 17449  'T_CLASS_AND_CODE_VOLUME_L = 17449
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.001)
            Case 17644   'T_CLASS_AND_CODE_VOLUME_DM3 = 17644
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.1)
            Case 17521  ' T_CLASS_AND_CODE_VOLUME_IN3 = 17521
                ' With 17521 as the target, the division by 0.000016387064 below turns an
                ' intermediate of 1 into about 61023.74.
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.000016387064)
            Case 17520 ' T_CLASS_AND_CODE_VOLUME_FT3 = 17520
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.02831684659)
            Case 17448 'Volume gal
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.003785411784)
            Case 17450 'T_CLASS_AND_CODE_VOLUME_IMPERIAL_GALLONS = 17450 'Volume gal
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.00454609)
            Case 17519 ' T_CLASS_AND_CODE_VOLUME_YD3 = 17519
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.764554858)
            Case 17454 ' T_CLASS_AND_CODE_VOLUME_PETROLEUM_BARRELS = 17454
                volumeInDevBaseUnitCubicMeter = a_Volume * (0.1589872949)
            Case 17578 '' T_CLASS_AND_CODE_VOLUME_BEER_BARRELS = 17578 Volume beer barrels
                ' The factor is written as a quotient and evaluates to a single Double, about
                ' 0.1173477653.
                volumeInDevBaseUnitCubicMeter = a_Volume * (117.3477653 / 1000)
            Case Else
                volumeInDevBaseUnitCubicMeter = a_Volume
        End Select

        ' The divisors mirror the multipliers above code for code. A new unit must be added to
        ' both Select blocks with the same factor, or converting from that code to itself no
        ' longer returns the input.
        Select Case a_TargetVolumeClassAndCode
            Case 17451  ' T_CLASS_AND_CODE_VOLUME_CM3 = 17451
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter
            Case 17449  'T_CLASS_AND_CODE_VOLUME_L = 17449
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.001)
            Case 17644   'T_CLASS_AND_CODE_VOLUME_DM3 = 17644
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.1)
            Case 17521  ' T_CLASS_AND_CODE_VOLUME_IN3 = 17521
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.000016387064)
            Case 17520 ' T_CLASS_AND_CODE_VOLUME_FT3 = 17520
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.02831684659)
            Case 17448 'Volume gal
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.003785411784)
            Case 17450 'T_CLASS_AND_CODE_VOLUME_IMPERIAL_GALLONS = 17450 'Volume gal
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.00454609)
            Case 17519 ' T_CLASS_AND_CODE_VOLUME_YD3 = 17519
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.764554858)
            Case 17454 ' T_CLASS_AND_CODE_VOLUME_PETROLEUM_BARRELS = 17454
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (0.1589872949)
            Case 17578 '' T_CLASS_AND_CODE_VOLUME_BEER_BARRELS = 17578
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter / (117.3477653 / 1000)
            Case Else
                volumeConvertedToTargetUnit = volumeInDevBaseUnitCubicMeter
        End Select
        Return volumeConvertedToTargetUnit
    End Function

    ''' <summary>
    ''' Uses the same multiply-then-divide scheme for mass. For example, 10 with source 18239 gives
    ''' an intermediate of 4.5359237, which target 18237 returns as it is and target 18238 divides
    ''' by 1000 to 0.0045359237.
    ''' </summary>
    Public Shared Function ConvertMassUnitToTargetUnit(ByVal a_MassClassAndCode As Integer, _
                                  ByVal a_TargetMassClassAndCode As Integer, ByVal a_Mass As Double) As Double
        Dim massInDevBaseUnitKilogram As Double = 0.0
        Dim massConvertedToTargetUnit As Double = 0.0

        Select Case a_MassClassAndCode
            Case 18237  'TichtT_CLASS_AND_CODE_MASS_KG = 18237
                massInDevBaseUnitKilogram = a_Mass
            Case 18238  'T_CLASS_AND_CODE_MASS_TONNES = 18238  TichtT_CLASS_AND_CODE_MASS_TONNES = 18238
                ' Factor 1000 here and the division by 1000 in the target stage are inverses: 2.5
                ' under 18238 becomes 2500, and 2500 divided back gives 2.5.
                massInDevBaseUnitKilogram = a_Mass * (1000)
            Case 18239 ' T_CLASS_AND_CODE_MASS_LBS = 18239
                massInDevBaseUnitKilogram = a_Mass * (0.45359237)
            Case 18240 '  T_CLASS_AND_CODE_MASS_US_TONS = 18240
                massInDevBaseUnitKilogram = a_Mass * (907.18474)
            Case 18241 'T_CLASS_AND_CODE_MASS_UK_TONS = 18241
                massInDevBaseUnitKilogram = a_Mass * (1016.046909)
            Case 18425 ' T_CLASS_AND_CODE_MASS_KG_PER_M3 = 18425
                ' 18425 uses factor 1 like 18237 in both stages, so the two codes are
                ' interchangeable in either position.
                massInDevBaseUnitKilogram = a_Mass
            Case Else
                massInDevBaseUnitKilogram = a_Mass
        End Select

        Select Case a_TargetMassClassAndCode
            Case 18237  '' T_CLASS_AND_CODE_MASS_KG = 18237
                massConvertedToTargetUnit = massInDevBaseUnitKilogram
            Case 18238  'T_CLASS_AND_CODE_MASS_TONNES = 18238
                massConvertedToTargetUnit = massInDevBaseUnitKilogram / (1000)
            Case 18239 ' T_CLASS_AND_CODE_MASS_LBS = 18239
                massConvertedToTargetUnit = massInDevBaseUnitKilogram / (0.45359237)
            Case 18240 '  T_CLASS_AND_CODE_MASS_US_TONS = 18240
                massConvertedToTargetUnit = massInDevBaseUnitKilogram / (907.18474)
            Case 18241    'T_CLASS_AND_CODE_MASS_UK_TONS = 18241
                massConvertedToTargetUnit = massInDevBaseUnitKilogram / (1016.046909)
            Case 18425    'TichtT_CLASS_AND_CODE_MASS_KG_PER_M3 = 18425
                massConvertedToTargetUnit = massInDevBaseUnitKilogram
            Case Else
                massConvertedToTargetUnit = massInDevBaseUnitKilogram
        End Select

        Return massConvertedToTargetUnit
    End Function

    ''' <summary>
    ''' Converts volume flow with the same two stages. The list has 24 explicit codes, and two of
    ''' them, 16924 and 17145, use factor 1 like Case Else.
    ''' </summary>
    Public Shared Function ConvertVolumeFlowUnitToTargetUnit(ByVal a_VolumeFlowClassAndCode As Integer, _
                                  ByVal a_TargetVolumeFlowClassAndCode As Integer, ByVal a_VolumeFlow As Double) As Double
        Dim volumeFlowInDevBaseUnitCubicMeterPerSeconds As Double = 0.0
        Dim volumeFlowConvertedToTargetUnit As Double = 0.0
        Select Case a_VolumeFlowClassAndCode
            Case 16924 ' T_CLASS_AND_CODE_VOLUME_FLOW_M3_PER_S = 16924
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow
            Case 17027  'T_CLASS_AND_CODE_VOLUME_FLOW_L_PER_MIN = 17027  10/6
                ' For source 17027, 60 gives 60 * 0.01666666667, about 1.0000000002, which target
                ' 16924 returns as it is.
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.01666666667)
            Case 16915   'T_CLASS_AND_CODE_VOLUME_FLOW_CM3_PER_S = 16915 1/(60*60)
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.0002777777778)
            Case 16925   'T_CLASS_AND_CODE_VOLUME_FLOW_M3_PER_MIN = 16925
                ' Terms such as 10 ^ (-5) are Double powers evaluated on each call; the product
                ' here is about 0.00001157407407.
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (1.157407407 * (10 ^ (-5)))
            Case 16920 ' T_CLASS_AND_CODE_VOLUME_FLOW_L_PER_S = 16920
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.001)
            Case 16913   'T_CLASS_AND_CODE_VOLUME_FLOW_CM3_PER_MIN = 16913
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (1.666666667 * (10 ^ (-5)))
            Case 17034   'T_CLASS_AND_CODE_VOLUME_FLOW_CM3_PER_H = 17034
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (2.777777778 * (10 ^ (-7)))
            Case 16922     'T_CLASS_AND_CODE_VOLUME_FLOW_FT3_PER_S = 16922
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.02831684659)
            Case 16911 'T_CLASS_AND_CODE_VOLUME_FLOW_IN3_PER_S = 16911
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.0004719474432)
            Case 17026  'T_CLASS_AND_CODE_VOLUME_FLOW_IN3_PER_MIN = 17026
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (7.86579072 * (10 ^ (-6)))
            Case 16923  'T_CLASS_AND_CODE_VOLUME_FLOW_FT3_PER_MIN = 16923
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (3.2774128 * (10 ^ (-7)))
            Case 16918  'T_CLASS_AND_CODE_VOLUME_FLOW_GPS = 16918   'Volume flow gal per second (GPS)
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.003785411784)
            Case 16912  'T_CLASS_AND_CODE_VOLUME_FLOW_GPM = 16912   'Volume flow gal per minute (GPM)
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (6.30901964 * (10 ^ (-5)))
            Case 17032    'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_S = 17032
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (1.051503273 * (10 ^ (-6)))
            Case 17131  'T_CLASS_AND_CODE_VOLUME_FLOW_GPH = 17131    'Volume flow gal per hour (GPH)
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (4.381263639 * (10 ^ (-8)))
            Case 17033 'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_MIN = 17033
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.00454609)
            Case 16914  'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_H = 16914
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (7.576816667 * (10 ^ (-5)))
            Case 16926  'T_CLASS_AND_CODE_VOLUME_FLOW_YD3_PER_S = 16926
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (1.262802778 * (10 ^ (-6)))
            Case 16927  'T_CLASS_AND_CODE_VOLUME_FLOW_YD3_PER_MIN = 16927
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (5.261678241 * (10 ^ (-8)))
            Case 17028 'T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_S = 17028 'Volume flow petroleum barrel per second
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.1589872949)
            Case 17029  'T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_MIN = 17029 'Volume flow petroleum barrel per minute
                ' Each listed code has its own literal factor and none is derived from another, so
                ' changing one factor changes only conversions that involve that code.
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (0.002649788249)
            Case 17030 'T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_H = 17030 'Volume flow petroleum barrel per hour
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (4.416313748 * (10 ^ (-5)))
            Case 17031 'T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_DAY = 17031 'Volume flow petroleum barrel per day
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow * (1.840130728 * (10 ^ (-6)))
            ' 17145 uses factor 1 like 16924, so it converts to and from 16924 without change.
            Case 17145  'T_CLASS_AND_CODE_VOLUME_FLOW_ULLGE_PER_S = 17145
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow
            ' Source codes that are not listed fall through with factor 1.
            Case Else
                volumeFlowInDevBaseUnitCubicMeterPerSeconds = a_VolumeFlow
        End Select

        ' The divisors use the same literals and powers as the multipliers above, so the source
        ' and target factors for each listed code are the same Double.
        Select Case a_TargetVolumeFlowClassAndCode
            Case 16924  'T_CLASS_AND_CODE_VOLUME_FLOW_M3_PER_S = 16924
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds
            Case 17027   'T_CLASS_AND_CODE_VOLUME_FLOW_L_PER_MIN = 17027
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.01666666667)
            Case 16915   'T_CLASS_AND_CODE_VOLUME_FLOW_CM3_PER_S = 16915
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.0002777777778)
            Case 16925 ' T_CLASS_AND_CODE_VOLUME_FLOW_M3_PER_MIN = 16925
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (1.157407407 * (10 ^ (-5)))
            Case 16920 'T_CLASS_AND_CODE_VOLUME_FLOW_L_PER_S = 16920
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.001)
            Case 16913  'T_CLASS_AND_CODE_VOLUME_FLOW_CM3_PER_MIN = 16913
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (1.666666667 * (10 ^ (-5)))
            Case 17034
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (2.777777778 * (10 ^ (-7)))
            Case 16922  ' T_CLASS_AND_CODE_VOLUME_FLOW_FT3_PER_S = 16922
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.02831684659)
            Case 16911 'T_CLASS_AND_CODE_VOLUME_FLOW_IN3_PER_S = 16911
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.0004719474432)
            Case 17026
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (7.86579072 * (10 ^ (-6)))
            Case 16923             'T_CLASS_AND_CODE_VOLUME_FLOW_FT3_PER_MIN = 16923
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (3.2774128 * (10 ^ (-7)))
            Case 16918          'T_CLASS_AND_CODE_VOLUME_FLOW_GPS = 16918   'Volume flow gal per second USA
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.003785411784)
            Case 16912    'T_CLASS_AND_CODE_VOLUME_FLOW_GPM = 16912    'Volume flow gal per minute USA (GPM)
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (6.30901964 * (10 ^ (-5)))
            Case 17032    'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_S = 17032
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (1.051503273 * (10 ^ (-6)))
            Case 17131 ' T_CLASS_AND_CODE_VOLUME_FLOW_GPH = 17131Volume flow gal per hour UK  (GPH)
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (4.381263639 * (10 ^ (-8)))
            Case 17033   'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_MIN = 17033
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.00454609)
            Case 16914   'T_CLASS_AND_CODE_VOLUME_FLOW_UKG_PER_H = 16914
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (7.576816667 * (10 ^ (-5)))
            Case 16926  'T_CLASS_AND_CODE_VOLUME_FLOW_YD3_PER_S = 16926
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (1.262802778 * (10 ^ (-6)))
            Case 16927   'T_CLASS_AND_CODE_VOLUME_FLOW_YD3_PER_MIN = 16927
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (5.261678241 * (10 ^ (-8)))
            Case 17028  ' T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_S = 17028 'Volume flow petroleum barrel per second
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.1589872949)
            Case 17029 ' T_CLASS_AND_CODE_VOLUME_FLOW_PETROLEUM_BARREL_PER_MIN = 17029 'Volume flow petroleum barrel per minute
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (0.002649788249)
            Case 17030
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (4.416313748 * (10 ^ (-5)))
            Case 17031 'Volume flow petroleum barrel per day
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds / (1.840130728 * (10 ^ (-6)))
            Case 17145   ' T_CLASS_AND_CODE_VOLUME_FLOW_ULLGE_PER_S = 17145
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds
            ' As in the other methods, a target code that is not listed returns the intermediate
            ' value without scaling.
            Case Else
                volumeFlowConvertedToTargetUnit = volumeFlowInDevBaseUnitCubicMeterPerSeconds
        End Select
        Return volumeFlowConvertedToTargetUnit
    End Function
      
End Class
