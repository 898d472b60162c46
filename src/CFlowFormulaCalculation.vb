' Builds a table that maps liquid level to flow for one of several flume and channel shapes.
' CalculateFlowConversionTable converts the length inputs to base units (metres, per the existing
' comments) and picks a formula by flume type. It then steps the level in equal increments from
' zero to h and computes a flow at each step. Each level and flow pair is converted back into the
' user's units through UnitConversion and stored as one CConversionParameter per row. After the
' Select, the first row is forced to zero and the last row's level is replaced by hMax; a type
' that matches no Case leaves every row as Nothing.
Imports IKS.DTM.PrivateFunctions
Imports System.Math

''' <summary>
''' Implements functions for Flume calculations
''' </summary>
''' <remarks></remarks>
Public Class CFlowFormulaCalculation

    ''' <summary>
    ''' Calculates the flume-specific conversion table
    ''' </summary>
    ''' <param name="a_Env"></param>
    ''' <param name="a_maxTableSize"></param>
    ''' <param name="a_FlumeType">Flume type: e.g. Short Approach; Venturi; Mining Flume</param>
    ''' <param name="a_LengthUnit">Current Length unit</param>
    ''' <remarks></remarks>
    Public Shared Function CalculateFlowConversionTable(ByVal a_Env As IKS.DTM.PrivateFunctions.IAppEnvironment, _
                                                        ByVal a_maxTableSize As Integer, _
                                                        ByVal a_FlumeType As Integer, _
                                                        ByVal a_LengthUnitTableName As String, _
                                                        ByVal a_FlowUnitTableName As String, _
                                                        ByVal a_LengthUnit As Integer, _
                                                        ByVal a_ConversionUnit As Integer, _
                                                        ByVal a_h_LowerCase As Double, _
                                                        ByVal a_b_LowerCase As Double, _
                                                        ByVal a_A_UpperCase As Double, _
                                                        ByVal a_P_Uppercase As Double, _
                                                        ByVal a_B_UpperCase As Double, _
                                                        ByVal a_L_Uppercase As Double, _
                                                        ByVal a_m_Lowercase As Double, _
                                                        ByVal a_M_Uppercase As Double, ByVal hMax As Double) As CConversionParameter()

        ' Holds a_maxTableSize rows, indices 0 to a_maxTableSize - 1, and the row accesses after
        ' the Select need at least one row. Each Case fills every index, because its loop runs
        ' until the counter reaches a_maxTableSize.
        Dim FCT(a_maxTableSize - 1) As CConversionParameter

        ' Values in basic units
        Dim h_LowerCase As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, a_h_LowerCase, a_LengthUnit) 'in meter

        ' h_LowerCase, converted just above, is the top of the level axis that every Case samples;
        ' hMax only relabels the last row after the Select. b_LowerCase is the width used by every
        ' formula and is also the key of the Parshall coefficient bands.
        Dim b_LowerCase As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, a_b_LowerCase, a_LengthUnit) 'in meter

        ' A_UpperCase stays in degrees with no unit conversion; the short approach Case evaluates
        ' its polynomials in degrees and turns the angle into radians only inside Tan.
        Dim A_UpperCase As Double = a_A_UpperCase 'in degree
        Dim P_Uppercase As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, a_P_Uppercase, a_LengthUnit) 'in meter
        Dim B_UpperCase As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, a_B_UpperCase, a_LengthUnit) 'in meter
        Dim L_Uppercase As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, a_L_Uppercase, a_LengthUnit) 'in meter

        ' hMax in meter
        Dim hMaxInMeter As Double = UnitConversion.GetCurrentValueInBasicUnit(a_Env, a_LengthUnitTableName, hMax, a_LengthUnit)
        ' m_Lowercase and M_Uppercase are taken without unit conversion; they multiply lengths
        ' that are then compared with or added to other lengths, so they act as ratios in the
        ' Bevis and trapezoid formulas.
        Dim m_Lowercase As Double = a_m_Lowercase
        Dim M_Uppercase As Double = a_M_Uppercase

        ' Types of flume
        Dim intFlumeType As Integer = a_FlumeType

        ' standard flume FLUMECO
        ' k coefficient table of FLOWMETER
        Dim Flomeko_K As Double
        Dim Flomeko_E As Double

        ' coefficients of the short approach flume
        Dim K As Double
        Dim e As Double

        Dim Q As Double

        ' UnitStart is the level step h / (a_maxTableSize - 1), so the first row is at 0 and the
        ' last at h. For example, h = 0.4 m with 5 rows gives a step of 0.1 m and rows at 0, 0.1,
        ' 0.2, 0.3 and 0.4 m. With a single row the division is by zero, but the loop then runs
        ' only once, at level 0.
        Dim UnitStart As Double

        Dim countPointCalculation As Integer
        Dim hUnscaled As Double

        ' Every Case has the same shape: compute its coefficients, then advance hUnscaled from 0
        ' by the step and store one converted (level, flow) pair per index.
        Select Case intFlumeType
            Case enumHART_Linearization_Type.fcPARSHALL_FLUME
                ' Parshall coefficients come from bands of b in metres, each with an inclusive
                ' lower bound and an exclusive upper bound. The bands are contiguous, so any
                ' finite width falls in exactly one of them. For example, b = 0.3 m falls in
                ' [0.275, 0.4) and gives Flomeko_K = 0.679 and Flomeko_E = 1.521.
                If b_LowerCase < 0.2 Then
                    Flomeko_K = 0.381
                    Flomeko_E = 1.58
                End If
                '
                If b_LowerCase >= 0.2 And b_LowerCase < 0.275 Then
                    Flomeko_K = 0.561
                    Flomeko_E = 1.513
                End If
                '
                If b_LowerCase >= 0.275 And b_LowerCase < 0.4 Then
                    Flomeko_K = 0.679
                    Flomeko_E = 1.521
                End If
                '
                If b_LowerCase >= 0.4 And b_LowerCase < 0.525 Then
                    Flomeko_K = 1.038
                    Flomeko_E = 1.537
                End If
                '
                If b_LowerCase >= 0.525 And b_LowerCase < 0.675 Then
                    Flomeko_K = 1.403
                    Flomeko_E = 1.548
                End If
                '
                If b_LowerCase >= 0.675 And b_LowerCase < 0.825 Then
                    Flomeko_K = 1.772
                    Flomeko_E = 1.557
                End If
                '
                If b_LowerCase >= 0.825 And b_LowerCase < 0.95 Then
                    Flomeko_K = 2.147
                    Flomeko_E = 1.565
                End If
                '
                If b_LowerCase >= 0.95 And b_LowerCase < 1.1 Then
                    Flomeko_K = 2.397
                    Flomeko_E = 1.569
                End If
                '
                If b_LowerCase >= 1.1 And b_LowerCase < 1.35 Then
                    Flomeko_K = 2.904
                    Flomeko_E = 1.577
                End If
                '
                If b_LowerCase >= 1.35 And b_LowerCase < 1.65 Then
                    Flomeko_K = 3.668
                    Flomeko_E = 1.586
                End If
                '
                If b_LowerCase >= 1.65 And b_LowerCase < 1.95 Then
                    Flomeko_K = 4.44
                    Flomeko_E = 1.593
                End If
                '
                If b_LowerCase >= 1.95 And b_LowerCase < 2.25 Then
                    Flomeko_K = 5.222
                    Flomeko_E = 1.599
                End If
                '
                If b_LowerCase >= 2.25 And b_LowerCase < 2.7 Then
                    Flomeko_K = 6.004
                    Flomeko_E = 1.605
                End If
                '
                If b_LowerCase >= 2.7 And b_LowerCase < 3.3 Then
                    Flomeko_K = 7.463
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 3.3 And b_LowerCase < 4 Then
                    Flomeko_K = 8.859
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 4 And b_LowerCase < 5.25 Then
                    Flomeko_K = 10.96
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 5.25 And b_LowerCase < 6.85 Then
                    Flomeko_K = 14.45
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 6.85 And b_LowerCase < 8.35 Then
                    Flomeko_K = 17.94
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 8.35 And b_LowerCase < 10.7 Then
                    Flomeko_K = 21.44
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 10.7 And b_LowerCase < 13.7 Then
                    Flomeko_K = 28.43
                    Flomeko_E = 1.6
                End If
                '
                If b_LowerCase >= 13.7 Then
                    Flomeko_K = 35.41
                    Flomeko_E = 1.6
                End If

                ' Test all the points on the Level Axes of h value (x axes)
                UnitStart = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0
                ' h_unscaled values in meters
                While countPointCalculation < a_maxTableSize
                    ' Power law Q = K * h ^ E. With b = 0.3 m and h = 0.1 m, Q = 0.679 * 0.1 ^
                    ' 1.521, which is about 0.0205 in the base flow unit; at h = 0, Q is 0.
                    Q = Flomeko_K * (hUnscaled ^ Flomeko_E)
                    ' The constructor receives the level first and the flow second, each converted
                    ' from base units into the selected user unit of its own unit table.
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam

                    countPointCalculation = countPointCalculation + 1
                    ' The level is built by repeated addition, so rounding can make the last
                    ' computed level differ slightly from h; the last row's level is replaced by
                    ' hMax after the Select in any case.
                    hUnscaled = hUnscaled + UnitStart
                End While


                ' Formula for short approach PALMER BOWLUS
            Case enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME
                ' K coefficient
                K = -0.00000322916667 * (A_UpperCase ^ 3) + 0.0010151784 * (A_UpperCase ^ 2) - 0.1074047 * A_UpperCase + 4.618
                ' K is a cubic in the angle A (in degrees), scaled by 1/1000 because it is added
                ' to the level in metres as an offset.
                K = K / 1000

                ' e coefficient
                e = (-0.0000000244 * (A_UpperCase ^ 3) + 1.0800000000000002E-05 * (A_UpperCase ^ 2) - 0.00115 * A_UpperCase + 0.6120000000000001)

                ' test all the points on the Level Axes of h value (x axes)
                UnitStart = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0
                ' h_unscaled values in meters
                While countPointCalculation < a_maxTableSize
                    ' Tan(A * PI / 360) is the tangent of half of the angle A given in degrees,
                    ' and (2 * 9.81) ^ (1 / 2) is the square root of 2g. Flow grows with (h + K) ^
                    ' 2.5, so at h = 0 it is not zero whenever K is positive; the reset of row
                    ' zero after the Select sets that first flow to 0.
                    Q = e * (8 / 15) * Tan(A_UpperCase * PI / 360) * (2 * 9.81) ^ (1 / 2) * (hUnscaled + K) ^ (5 / 2)
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam
                    countPointCalculation = countPointCalculation + 1
                    hUnscaled = hUnscaled + UnitStart
                End While


                ' Formula for Mining Flume
                ' undocumented
            Case enumHART_Linearization_Type.fcMINING_FLUME

                ' Z is the ratio of the width b to B. It selects the discharge coefficient band
                ' below and drives the k1 width correction.
                Dim Z As Double = b_LowerCase / B_UpperCase

                ' K coefficient
                Dim k1 As Double = -85.938 * (Z ^ 5) + 140.63 * (Z ^ 4) - 76.563 * (Z ^ 3) + 20.625 * (Z ^ 2) - 2.05 * Z + 2.4
                ' k1 is a fifth-degree polynomial in Z, scaled by 1/1000 and added to b in the
                ' flow formula. For Z = 0.5 the polynomial is about 3.065, so k1 is about 0.00306
                ' m.
                k1 = k1 / 1000

                ' test all the points on the Level Axes of h value (x axes)
                UnitStart = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0
                ' h_unscaled values in meters

                While countPointCalculation < a_maxTableSize
                    Dim CDr As Double
                    ' A P of exactly 0 is replaced by 1e-8 so that the h / P terms below do not
                    ' divide by zero. The replacement stays in place for all remaining rows.
                    If P_Uppercase = 0 Then P_Uppercase = 0.00000001

                    ' CDr comes from bands of Z, each with an inclusive lower bound and an
                    ' exclusive upper bound, and each is a base value plus a slope times h / P.
                    ' For example, Z = 0.5, h = 0.1 m and P = 0.2 m fall in the 0.45 to 0.55 band
                    ' and give CDr = 0.592 + 0.01 * 0.5 = 0.597.
                    If Z >= 0.95 Then

                        CDr = 0.602 + 0.075 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.85 And Z < 0.95 Then
                        CDr = 0.598 + 0.064 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.75 And Z < 0.85 Then
                        CDr = 0.596 + 0.045 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.65 And Z < 0.75 Then
                        CDr = 0.594 + 0.03 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.55 And Z < 0.65 Then
                        CDr = 0.593 + 0.018 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.45 And Z < 0.55 Then
                        CDr = 0.592 + 0.01 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.3 And Z < 0.45 Then
                        CDr = 0.591 + 0.0058 * hUnscaled / P_Uppercase

                    End If

                    If Z >= 0.1 And Z < 0.3 Then
                        CDr = 0.589 + 0.0018 * hUnscaled / P_Uppercase

                    End If

                    If Z < 0.1 Then
                        CDr = 0.587 + 0.0023 * hUnscaled / P_Uppercase

                    End If

                    ' Rectangular weir form with effective width b + k1 and effective level h +
                    ' 0.001. The added millimetre gives a non-zero flow at h = 0, which the reset
                    ' of row zero after the Select sets back to 0.
                    Q = CDr * (2 / 3) * (2 * 9.81) ^ (1 / 2) * (b_LowerCase + k1) * (hUnscaled + 0.001) ^ (3 / 2)
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam
                    countPointCalculation = countPointCalculation + 1
                    hUnscaled = hUnscaled + UnitStart
                End While


                ' Formula for standard venturi flumes type 1011 only but must be also for NFC: h < 0.93 and hPrevod > 0.001
            Case enumHART_Linearization_Type.fcVENTURI_FLUME

                ' variable values in meters.
                Dim flowArea As Double
                ' coefficient without units used as MAIN formula
                Dim Xx As Double

                UnitStart = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0
                ' h_unscaled values in meters

                'originally: me7prev
                Dim reductionCoefficient As Double

                While countPointCalculation < a_maxTableSize
                    'only if hUnscaled > 1 mm
                    If hUnscaled > 0.001 AndAlso hUnscaled > 0.003 * L_Uppercase Then

                        ' Rows reach this point only when h exceeds both 1 mm and 0.003 * L, so 1
                        ' - 0.003 * L / h is positive and its 3/2 power stays real; all other rows
                        ' store Q = 0. The first factor lowers the coefficient in proportion to L
                        ' / b.
                        reductionCoefficient = (1 - 0.006 * L_Uppercase / b_LowerCase) * ((1 - 0.003 * L_Uppercase / hUnscaled) ^ (3 / 2))

                        ' flow cross-section
                        flowArea = B_UpperCase * (P_Uppercase + hUnscaled)

                        ' iterate recurrence formula
                        Try
                            ' first approximation has value 1
                            Xx = 1.0

                            ' The search raises Xx from 1 in steps of 1e-6 until |sqrt(Xx ^ (2/3)
                            ' - 1) - 2 * b * h * Xx * c / (3 ^ 1.5 * area)| drops below
                            ' cnPrecision, where c is reductionCoefficient. Because Xx never falls
                            ' below 1, the square root stays real. The cap of 100000 passes limits
                            ' Xx to about 1.1, and a root near 1.0012 needs about 1200 passes.
                            Const cnMaxInteration As Double = 100000.0
                            ' arbitrary value to verify if convergence exists in endless loops. Usually it is about 1200
                            Const cnPrecision As Double = 0.0001

                            ' The search runs only while h * b * reductionCoefficient / flowArea
                            ' is below 0.93. Otherwise Xx stays 1.
                            If (hUnscaled * b_LowerCase * reductionCoefficient / flowArea) < 0.93 Then
                                Dim denominator As Double
                                Dim numerator As Double

                                ' Any exception inside the Try is swallowed by the empty Catch, so
                                ' the flow is then computed with whatever value Xx had reached.
                                Dim bExitLoop As Boolean = True
                                ' Verify if exit condition
                                Dim nIter As Double = 0.0
                                ' When nIter reach a MAX VALUE I will stop
                                While bExitLoop
                                    ' At Xx = 1 the square-root term is 0, so the difference
                                    ' equals the second term alone. If that term is already below
                                    ' 1e-4, the loop exits at once with Xx = 1.
                                    numerator = (Xx ^ (2 / 3) - 1) ^ (1 / 2)

                                    denominator = 2 * b_LowerCase * hUnscaled * Xx * reductionCoefficient / (3 ^ (3 / 2) * flowArea)

                                    ' absolute difference between numerator and denominator
                                    If (numerator > denominator) Then
                                        numerator = numerator - denominator
                                    Else
                                        numerator = denominator - numerator
                                    End If

                                    If numerator < cnPrecision Then
                                        bExitLoop = False ' --> it will force exit from while cycle
                                    Else
                                        bExitLoop = True
                                        Xx = Xx + 0.000001
                                    End If
                                    nIter = nIter + 1
                                    ' nIter counts every pass. After 100001 passes the loop stops
                                    ' and Xx keeps its last value, whether or not the precision
                                    ' was reached.
                                    If nIter > cnMaxInteration Then
                                        bExitLoop = False ' --> it will force exit from while cycle
                                    End If
                                End While
                            End If
                        Catch Ex As Exception

                        End Try
                        ' calculate the discharge
                        Q = b_LowerCase * reductionCoefficient * Xx * 9.81 ^ (1 / 2) * (2 * hUnscaled / 3) ^ (3 / 2)
                    Else
                        ' Levels at or below the 1 mm and 0.003 * L thresholds, including row
                        ' zero, store zero flow. Rows that pass the guard use Q = b * c * Xx *
                        ' sqrt(9.81) * (2h / 3) ^ 1.5, so Xx scales the flow directly.
                        Q = 0
                    End If

                    ' project the point in the right units
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam

                    ' insert project point into conversion table
                    countPointCalculation = countPointCalculation + 1
                    hUnscaled = hUnscaled + UnitStart
                End While


                ' Formula for BEIS type 1013/1014
            Case enumHART_Linearization_Type.fcBEVIS_FLUME_1013

                Dim reductionCoefficient As Double

                Dim flowArea As Double

                Dim Ix As Double
                Dim bExitLoop As Boolean
                Dim numerator As Double
                Dim nIter As Double
                Dim iExpCnt As Integer

                Const cnMaxInteration As Double = 100000.0
                'arbitrary value to verify if convergence exists in endless loops. Usually it is about 1200
                Const cnPrecision As Double = 0.0001

                Dim AREA_X3 As Double
                ' without units
                Dim COR_X4 As Double

                ' deltah = sqrt(1 + m) - m, which is 1 at m = 0 and about 0.725 at m = 0.5. It
                ' scales the L / b term of the reduction coefficient below.
                Dim deltah As Double = (1 + m_Lowercase) ^ 0.5 - m_Lowercase

                UnitStart = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0

                While countPointCalculation < a_maxTableSize
                    ' only if hUnscaled > 1 mm
                    If hUnscaled > 0.001 AndAlso hUnscaled > 0.003 * L_Uppercase Then
                        ' Same guard and form as the venturi Case, except that the 0.006 * L / b
                        ' term of the first factor is multiplied by deltah.
                        reductionCoefficient = (1 - 0.006 * deltah * L_Uppercase / b_LowerCase) * ((1 - 0.003 * L_Uppercase / hUnscaled) ^ (3 / 2))

                        ' flow cross-section
                        flowArea = (P_Uppercase + hUnscaled) * (B_UpperCase + M_Uppercase * (P_Uppercase + hUnscaled))

                        ' flowArea above is the trapezoidal cross-section (P + h) * (B + M * (P +
                        ' h)). Ix restarts at 1 for every row.
                        Ix = 1.0            'first approximation has value 1

                        ' Four outer passes refine COR_X4 and Ix together. Each pass recomputes
                        ' AREA_X3 from the current Ix, derives COR_X4 from it, and then resumes
                        ' the search from that Ix. As a result Ix only grows across passes, and
                        ' the flow uses the COR_X4 from the fourth pass.
                        iExpCnt = 0

                        'parent loop
                        While iExpCnt < 4
                            iExpCnt = iExpCnt + 1

                            ' AREA_X3 = m * h / b * Ix ^ (2/3). With m = 0 it is 0, so COR_X4 is
                            ' 1.0095 in every pass.
                            AREA_X3 = m_Lowercase * hUnscaled / b_LowerCase * (Ix ^ (2 / 3))
                            'determination of coefficient FS
                            If AREA_X3 < 2 Then
                                ' The cubic switches branches at AREA_X3 = 2. On this branch,
                                ' AREA_X3 = 1 gives COR_X4 = -0.0477 + 0.1546 + 0.5959 + 1.0095 =
                                ' 1.7123.
                                COR_X4 = (-0.0477 * (AREA_X3 ^ 3) + 0.1546 * (AREA_X3 ^ 2) + 0.5959 * AREA_X3 + 1.0095)
                            Else
                                COR_X4 = (0.0192 * (AREA_X3 ^ 3) - 0.0666 * (AREA_X3 ^ 2) + 0.5749 * AREA_X3 + 1.3937)
                            End If

                            '========= iterate recurrence formula
                            Try

                                ' Unlike the venturi Case, both the gate and the search term use
                                ' COR_X4 in place of reductionCoefficient. When the ratio is 0.93
                                ' or more, Ix keeps its value from the previous pass, and
                                ' exceptions are swallowed as in the venturi Case.
                                If (hUnscaled * b_LowerCase * COR_X4 / flowArea) < 0.93 Then
                                    Dim denominator As Double
                                    bExitLoop = True
                                    ' Verify if exit condition
                                    nIter = 0.0
                                    ' When nIter reach a MAX VALUE I will stop

                                    'loop Ix
                                    While bExitLoop
                                        numerator = (Ix ^ (2 / 3) - 1) ^ (1 / 2)
                                        denominator = 2 * b_LowerCase * hUnscaled * Ix * COR_X4 / (3 ^ (3 / 2) * flowArea)

                                        ' absolute difference between numerator and denominator
                                        If (numerator > denominator) Then
                                            numerator = numerator - denominator
                                        Else
                                            numerator = denominator - numerator
                                        End If

                                        If numerator < cnPrecision Then
                                            'it will exit from while cycle
                                            bExitLoop = False
                                        Else
                                            bExitLoop = True
                                            Ix = Ix + 0.000001
                                        End If
                                        nIter = nIter + 1
                                        If nIter > cnMaxInteration Then
                                            'it will force exit from while cycle
                                            bExitLoop = False
                                        End If
                                    End While
                                End If
                            Catch Ex As Exception

                            End Try
                            '========= end iterate recurrence formula
                        End While

                        ' Flow has the venturi form, with both reductionCoefficient and COR_X4
                        ' multiplied in, and uses the Ix left after all four passes.
                        Q = b_LowerCase * reductionCoefficient * COR_X4 * Ix * 9.81 ^ (1 / 2) * (2 * hUnscaled / 3) ^ (3 / 2)
                    Else
                        Q = 0
                    End If

                    ' project the point in the right units
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam

                    ' insert project point into conversion table
                    countPointCalculation = countPointCalculation + 1
                    hUnscaled = hUnscaled + UnitStart
                End While

            Case enumHART_Linearization_Type.fcOpenChannel

                Dim step_Unscale As Double

                Dim teta As Double
                Dim flowArea As Double

                Dim reductionCoefficient As Double

                Dim Ix As Double
                Dim bExitLoop As Boolean
                Dim numerator As Double
                Dim nIter As Double
                Dim iExpCnt As Integer
                Const cnMaxInteration As Double = 100000.0
                'arbitrary value to verify if convergence exists in endless loops. Usually it is about 1200
                Const cnPrecision As Double = 0.0001

                Dim AREA_X3 As Double
                ' without units
                Dim COR_X4 As Double


                ' step_Unscale serves here as UnitStart does in the other Cases: h divided into
                ' a_maxTableSize - 1 equal steps.
                step_Unscale = h_LowerCase / (a_maxTableSize - 1)
                countPointCalculation = 0
                hUnscaled = 0
                ' h_unscaled values in meters

                While countPointCalculation < a_maxTableSize
                    'only if hUnscaled > 1 mm
                    If hUnscaled > 0.001 AndAlso hUnscaled > 0.003 * L_Uppercase Then
                        ' Same guard and reduction coefficient as the venturi Case.
                        reductionCoefficient = (1 - 0.006 * L_Uppercase / b_LowerCase) * ((1 - 0.003 * L_Uppercase / hUnscaled) ^ (3 / 2))

                        ' flow cross-section of the round channel
                        If P_Uppercase + hUnscaled < B_UpperCase / 2 Then
                            ' Water depth d = P + h. Below half of B, the area is a circular
                            ' segment of a circle of diameter B with half-angle teta = acos((B -
                            ' 2d) / B). At d = B / 2, teta is pi / 2 and B^2 / 4 * pi / 2 equals
                            ' pi * B^2 / 8, which is the half circle of the other branch, so the
                            ' two branches meet.
                            teta = Acos((B_UpperCase - 2 * (P_Uppercase + hUnscaled)) / B_UpperCase)
                            flowArea = B_UpperCase ^ 2 / 4 * (teta - Sin(teta) * Cos(teta))
                        Else
                            ' Above half of B, the area is the half circle plus a rectangle of
                            ' width B and height d - B / 2.
                            flowArea = PI * B_UpperCase ^ 2 / 8 + B_UpperCase * (P_Uppercase + hUnscaled - B_UpperCase / 2)
                        End If

                        Ix = 1.0
                        ' first approximation has value 1

                        iExpCnt = 0
                        ' Parent loop
                        While iExpCnt < 4
                            iExpCnt = iExpCnt + 1
                            ' Here AREA_X3 = h / b * Ix ^ (2/3), with no m factor, and the COR_X4
                            ' cubic switches branches at 0.8 instead of 2.
                            AREA_X3 = hUnscaled / b_LowerCase * (Ix ^ (2 / 3))
                            ' determination of coefficient FS
                            If AREA_X3 < 0.8 Then
                                COR_X4 = (1.4318 * (AREA_X3 ^ 3) - 2.6324 * (AREA_X3 ^ 2) + 1.9944 * AREA_X3 + 0.1767)
                            Else
                                COR_X4 = (0.0101 * (AREA_X3 ^ 3) - 0.0857 * (AREA_X3 ^ 2) + 0.2604 * AREA_X3 + 0.6605)
                            End If
                            'determination of coefficient FS END()

                            '========= iterate recurrence formula

                            Try
                                ' Same gate, 1e-6 step search and four outer passes as the Bevis
                                ' Case, using this Case's circular area and COR_X4.
                                If (hUnscaled * b_LowerCase * COR_X4 / flowArea) < 0.93 Then
                                    Dim denominator As Double
                                    bExitLoop = True
                                    ' Verify if exit condition
                                    nIter = 0.0
                                    ' When nIter reach a MAX VALUE I will stop
                                    While bExitLoop
                                        numerator = (Ix ^ (2 / 3) - 1) ^ (1 / 2)
                                        denominator = (2 * b_LowerCase * hUnscaled * Ix * COR_X4 / (3 ^ (3 / 2) * flowArea))
                                        ' absolute difference between numerator and denominator
                                        If (numerator > denominator) Then
                                            numerator = numerator - denominator
                                        Else
                                            numerator = denominator - numerator
                                        End If

                                        If numerator < cnPrecision Then
                                            ' it will force exit from while cycle
                                            bExitLoop = False
                                        Else
                                            bExitLoop = True
                                            Ix = Ix + 0.000001
                                        End If
                                        nIter = nIter + 1
                                        If nIter > cnMaxInteration Then
                                            ' it will force exit from while cycle
                                            bExitLoop = False
                                        End If
                                    End While
                                End If
                            Catch Ex As Exception

                            End Try
                            '========= iterate recurrence formula END()
                        End While

                        Q = b_LowerCase * reductionCoefficient * COR_X4 * Ix * 9.81 ^ (1 / 2) * (2 * hUnscaled / 3) ^ (3 / 2)
                    Else
                        Q = 0
                    End If

                    ' project the point in the right units
                    Dim conversionParam As New CConversionParameter( _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hUnscaled, a_LengthUnit), _
                        UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_FlowUnitTableName, Q, a_ConversionUnit) _
                        )
                    FCT(countPointCalculation) = conversionParam

                    ' insert project point into conversion table
                    countPointCalculation = countPointCalculation + 1
                    hUnscaled = hUnscaled + step_Unscale
                End While
        End Select

        ' Assign the first point of the linearization table on x and y
        If Not FCT(0) Is Nothing Then
            ' Row zero is forced to level 0 and flow 0 for every flume type. This overrides any
            ' non-zero flow a formula gave at h = 0.
            FCT(0).Length = 0
            FCT(0).Conversion = 0
        End If

        ' Only the level of the last row changes: it becomes hMax converted to base units and
        ' back. Its flow stays the value computed at the accumulated level near h.
        If Not FCT(FCT.Length - 1) Is Nothing Then
            FCT(FCT.Length - 1).Length = UnitConversion.ConvertBasicValueInUserUnitValue(a_Env, a_LengthUnitTableName, hMaxInMeter, a_LengthUnit)
        End If

        ' Entries are Nothing only when the flume type matched none of the Cases.
        Return FCT
    End Function

End Class
