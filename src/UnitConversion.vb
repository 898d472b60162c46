' Converts numbers between a basic unit and a user unit chosen by a HART unit code, using a string
' table that the application environment returns by name. Each public entry point fetches the
' table and hands it to a private helper. The helper finds the Factor, Offset and Value columns
' and the row whose Value text matches the code, then applies a linear formula. The two formulas
' are inverses, so converting a value one way and then back gives the original number.
Option Strict Off
Option Explicit On 
''' <summary>
''' Plain holder for a length and a conversion value, both settable after construction.
''' </summary>
Public Class CConversionParameter
	Private m_Length As Double
	Private m_Conversion As Double
	Public Sub New(ByVal a_Length As Double, ByVal a_Conversion As Double)
		m_Length = a_Length
		m_Conversion = a_Conversion
	End Sub
	Public Property Length() As Double
		Get
			Return m_Length
		End Get
		Set(ByVal Value As Double)
			m_Length = Value
		End Set
	End Property
	Public Property Conversion() As Double
		Get
			Return m_Conversion
		End Get
		Set(ByVal Value As Double)
			m_Conversion = Value
		End Set
	End Property
End Class

Public Class UnitConversion
	
    
    ''' <summary>
    ''' Maps a basic-unit value to the user unit as (value + Offset) / Factor, returning the input
    ''' unchanged if a column or the matching row is missing. For example, Factor 2 and Offset 3
    ''' turn 7 into (7+3)/2 = 5. A Factor of 0 gives an infinite or NaN result from Double division.
    ''' </summary>
    Private Shared Function ConvertUnitInUserUnitValue(ByVal unitTable As String(,), ByVal a_Value As Double, ByVal a_HartUnitCode As Integer) As Double

        Dim factorColumnIndex As Integer
        Dim offsetColumnIndex As Integer
        Dim unitRowIndex As Integer

        Dim valueFactor As Double
        Dim valueOffset As Double

        factorColumnIndex = SimpleHelpFunctions.indexOfColumn(unitTable, "Factor")
        offsetColumnIndex = SimpleHelpFunctions.indexOfColumn(unitTable, "Offset")
        ' The code is matched as its decimal text against the Value column, so table entries must
        ' use the same text form.
        unitRowIndex = SimpleHelpFunctions.findRowIndex(unitTable, SimpleHelpFunctions.indexOfColumn(unitTable, "Value"), a_HartUnitCode.ToString())

        If factorColumnIndex = -1 Or offsetColumnIndex = -1 Or unitRowIndex = -1 Then
            Return a_Value
        End If

        ' Both '.' and ',' become the current culture's decimal separator, so the table text
        ' parses under any regional setting.
        valueFactor = Double.Parse(SimpleHelpFunctions.getItem(unitTable, "Factor", unitRowIndex).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
        valueOffset = Double.Parse(SimpleHelpFunctions.getItem(unitTable, "Offset", unitRowIndex).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))

        Return ((a_Value + valueOffset) / valueFactor)

    End Function
    
    ''' <summary>
    ''' Inverse of the method above, computing value * Factor - Offset, so Factor 2 and Offset 3 map
    ''' 5 back to 7, with the same fallback when a column or row is missing.
    ''' </summary>
    Private Shared Function GetUnitAsBasicUnit(ByVal unitTable As String(,), ByVal a_Value As Double, ByVal a_HartUnitCode As Integer) As Double

        Dim factorColumnIndex As Integer
        Dim offsetColumnIndex As Integer
        Dim unitRowIndex As Integer

        Dim valueFactor As Double
        Dim valueOffset As Double

        factorColumnIndex = SimpleHelpFunctions.indexOfColumn(unitTable, "Factor")
        offsetColumnIndex = SimpleHelpFunctions.indexOfColumn(unitTable, "Offset")
        unitRowIndex = SimpleHelpFunctions.findRowIndex(unitTable, SimpleHelpFunctions.indexOfColumn(unitTable, "Value"), a_HartUnitCode.ToString())

        If factorColumnIndex = -1 Or offsetColumnIndex = -1 Or unitRowIndex = -1 Then
            Return a_Value
        End If

        valueFactor = Double.Parse(SimpleHelpFunctions.getItem(unitTable, "Factor", unitRowIndex).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
        valueOffset = Double.Parse(SimpleHelpFunctions.getItem(unitTable, "Offset", unitRowIndex).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))

        Return ((a_Value * valueFactor) - valueOffset)

    End Function
    
    ''' <summary>
    ''' Each call fetches the raw table again by name from the environment and passes it to the
    ''' matching private helper.
    ''' </summary>
    Public Shared Function ConvertBasicValueInUserUnitValue(ByVal a_Env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_UnitTableName As String, ByVal a_Value As Double, ByVal a_HartUnitCode As Integer) As Double
        Return ConvertUnitInUserUnitValue(a_Env.GetRawTable(a_UnitTableName), a_Value, a_HartUnitCode)
    End Function

    Public Shared Function GetCurrentValueInBasicUnit(ByVal a_Env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_UnitTableName As String, ByVal a_Value As Double, ByVal a_HartUnitCode As Integer) As Double
        Return GetUnitAsBasicUnit(a_Env.GetRawTable(a_UnitTableName), a_Value, a_HartUnitCode)
    End Function
End Class
