''' <summary>
''' Converts lengths between the listed unit codes, using metres as the common base.
''' </summary>
Public Class CSpectrumUnitConversion

    ' Id's according to C-source code of precalibration
    Private Const FEET As Integer = 17708
    Private Const METER As Integer = 17709
    Private Const INCH As Integer = 17711
    Private Const CENTIMETER As Integer = 17712
    Private Const MILLIMETER As Integer = 17713
    Private Const USER_DEFINED As Integer = 17913

    ' Unit conversion factors to convert into Meter
    ' (according to official definition and tests in PreCalibration)
    Private Const FACTOR_FEET As Double = 0.3048
    Private Const FACTOR_METER As Double = 1
    Private Const FACTOR_INCH As Double = 0.0254
    Private Const FACTOR_CENTIMETER As Double = 0.01
    Private Const FACTOR_MILLIMETER As Double = 0.001

    ''' <summary>
    ''' Returns corresponding value in the base units. (=SI?)
    ''' </summary>
    ''' <param name="a_Value">value</param>
    ''' <param name="a_UnitCode">id, taken from the C-code</param>
    ''' <remarks></remarks>
    Public Shared Function GetValueInBaseUnit(ByVal a_Value As Double, ByVal a_UnitCode As Int32) As Double
        ' Despite its name, this holds the converted value, not a factor.
        Dim l_Factor As Double

        Select Case a_UnitCode
            Case FEET
                l_Factor = a_Value * FACTOR_FEET
            Case METER
                l_Factor = a_Value * FACTOR_METER
            Case INCH
                l_Factor = a_Value * FACTOR_INCH
            Case CENTIMETER
                l_Factor = a_Value * FACTOR_CENTIMETER
            Case MILLIMETER
                l_Factor = a_Value * FACTOR_MILLIMETER
            Case USER_DEFINED
                ' A user-defined unit is passed through unscaled.
                l_Factor = a_Value
            Case Else
                ' An unknown code throws here, whereas GetUnitName returns an empty string for it.
                Throw New ArgumentException("Invalid Unit Code")
        End Select

        Return l_Factor
    End Function

    ''' <summary>
    ''' Converts a value into a new unit system.
    ''' </summary>
    ''' <param name="a_Value">Value to convert</param>
    ''' <param name="a_CurrentUnitCode">Current unit of the value (according to C-file)</param>
    ''' <param name="a_NewUnitCode">New unit for the value (according to C-file)</param>
    ''' <remarks></remarks>
    Public Shared Function ConvertValue(ByVal a_Value As Double, ByVal a_CurrentUnitCode As Int32, ByVal a_NewUnitCode As Int32) As Double
        Dim l_Value As Double

        ' Converts in two steps through metres. Example: 12 in becomes 12 * 0.0254 = 0.3048 m,
        ' then 0.3048 * (1 / 0.01) = 30.48 cm. The reciprocals are not exact in floating point, so
        ' results can differ in the last digits.
        l_Value = GetValueInBaseUnit(a_Value, a_CurrentUnitCode)

        Select Case a_NewUnitCode
            Case FEET
                l_Value = l_Value * (1 / FACTOR_FEET)
            Case METER
                l_Value = l_Value * (1 / FACTOR_METER)
            Case INCH
                l_Value = l_Value * (1 / FACTOR_INCH)
            Case CENTIMETER
                l_Value = l_Value * (1 / FACTOR_CENTIMETER)
            Case MILLIMETER
                l_Value = l_Value * (1 / FACTOR_MILLIMETER)
            ' If the source is a length unit, the result stays in metres. Mixing a user-defined
            ' unit with a length unit yields an unscaled number.
            Case USER_DEFINED
                ' nothing has to be done
            Case Else
                Throw New ArgumentException("Invalid Unit Code")
        End Select

        Return l_Value
    End Function

    ''' <summary>
    ''' Gets the short name for a unit.
    ''' </summary>
    ''' <param name="a_UnitCode">Unit for which the range has to be found</param>
    ''' <remarks></remarks>
    Public Shared Function GetUnitName(ByVal a_UnitCode As Int32) As String
        Dim l_UnitName As String

        Select Case a_UnitCode
            Case METER
                l_UnitName = "m"
            Case CENTIMETER
                l_UnitName = "cm"
            Case MILLIMETER
                l_UnitName = "mm"
            Case INCH
                l_UnitName = "in"
            Case FEET
                l_UnitName = "ft"
            Case USER_DEFINED
                l_UnitName = "Cst."
            Case Else
                ' An unknown code gives an empty name rather than an exception.
                l_UnitName = ""
        End Select

        Return l_UnitName
    End Function

End Class
