' Stand-in for JALDETO.Conversion (outside unit-conversion library that can't be had here): shared
' functions that convert the values of a group of device-variable arguments to the unit chosen for
' the group (CUnitConversion: factor only; CUnitConversionFactorOffset: factor and offset).
'
' An argument group, as the callers hand it over:
'   args(0)  the unit selector (its Value names the unit parameter),
'   args(1)  the selected unit: IntValue = unit class * 256 + HART unit code (e.g. 17709 = &H452D:
'            class &H45 length, code 45 m; 17400 = &H43F8: velocity, code 248 m/min), or a plain
'            HART unit code below 256,
'   args(2…) the device variables of that unit class (for DoUnitConversion*).
' Each unit is known by factor and offset to the basic unit of its class (m, m/s, °C, m³, kg, m³/s,
' s): basic = value * factor + offset.
Namespace Global.JALDETO.Conversion

    ''' <summary>The unit table and the conversions both classes share.</summary>
    Friend Class CUnitTable

        Friend Structure TUnit
            Public UnitClass As Integer
            Public Code As Integer
            Public Text As String
            Public Factor As Double
            Public Offset As Double
        End Structure

        Private Shared ReadOnly s_Units As New List(Of TUnit)

        Shared Sub New()
            ' Length (&H45), basic m
            Add(&H45, 44, "ft", 0.3048)
            Add(&H45, 45, "m", 1.0)
            Add(&H45, 47, "in", 0.0254)
            Add(&H45, 48, "cm", 0.01)
            Add(&H45, 49, "mm", 0.001)
            Add(&H45, 151, "ft/16", 0.3048 / 16.0)
            Add(&H45, 170, "µm", 0.000001)
            Add(&H45, 171, "µin", 0.0000000254)
            ' Velocity (&H43), basic m/s
            Add(&H43, 20, "ft/s", 0.3048)
            Add(&H43, 21, "m/s", 1.0)
            Add(&H43, 114, "in/s", 0.0254)
            Add(&H43, 115, "in/min", 0.0254 / 60.0)
            Add(&H43, 116, "ft/min", 0.3048 / 60.0)
            Add(&H43, 120, "m/h", 1.0 / 3600.0)
            Add(&H43, 248, "m/min", 1.0 / 60.0)
            ' Temperature (&H40), basic °C
            Add(&H40, 32, "°C", 1.0)
            Add(&H40, 33, "°F", 5.0 / 9.0, -32.0 * 5.0 / 9.0)
            Add(&H40, 34, "°RK", 5.0 / 9.0, -273.15)
            Add(&H40, 35, "K", 1.0, -273.15)
            ' Volume (&H44), basic m³
            Add(&H44, 40, "gal", 0.003785411784)
            Add(&H44, 41, "L", 0.001)
            Add(&H44, 42, "ImpGal", 0.00454609)
            Add(&H44, 43, "m³", 1.0)
            Add(&H44, 46, "bbl", 0.158987294928)
            Add(&H44, 111, "yd³", 0.764554857984)
            Add(&H44, 112, "ft³", 0.028316846592)
            Add(&H44, 113, "in³", 0.000016387064)
            Add(&H44, 236, "hl", 0.1)
            ' Mass (&H47), basic kg
            Add(&H47, 60, "g", 0.001)
            Add(&H47, 61, "kg", 1.0)
            Add(&H47, 62, "t", 1000.0)
            Add(&H47, 63, "lb", 0.45359237)
            Add(&H47, 64, "STon", 907.18474)
            Add(&H47, 65, "LTon", 1016.0469088)
            Add(&H47, 125, "oz", 0.028349523125)
            ' Volumetric flow (&H42), basic m³/s
            Add(&H42, 17, "L/min", 0.001 / 60.0)
            Add(&H42, 19, "m³/h", 1.0 / 3600.0)
            Add(&H42, 24, "L/s", 0.001)
            Add(&H42, 28, "m³/s", 1.0)
            Add(&H42, 16, "gal/min", 0.003785411784 / 60.0)
            Add(&H42, 136, "gal/h", 0.003785411784 / 3600.0)
            Add(&H42, 138, "L/h", 0.001 / 3600.0)
            ' Time (&H46), basic s
            Add(&H46, 50, "min", 60.0)
            Add(&H46, 51, "s", 1.0)
            Add(&H46, 52, "h", 3600.0)
            Add(&H46, 53, "d", 86400.0)
        End Sub

        Private Shared Sub Add(ByVal a_Class As Integer, ByVal a_Code As Integer, ByVal a_Text As String, ByVal a_Factor As Double, Optional ByVal a_Offset As Double = 0.0)
            Dim l_Unit As TUnit
            l_Unit.UnitClass = a_Class
            l_Unit.Code = a_Code
            l_Unit.Text = a_Text
            l_Unit.Factor = a_Factor
            l_Unit.Offset = a_Offset
            s_Units.Add(l_Unit)
        End Sub

        ''' <summary>The unit of a class*256+code value (or a plain code); False when unknown.</summary>
        Friend Shared Function FindByCode(ByVal a_UnitCode As Integer, ByRef a_Unit As TUnit) As Boolean
            Dim l_Class As Integer = (a_UnitCode >> 8) And &HFF
            Dim l_Code As Integer = a_UnitCode And &HFF
            For Each l_Unit As TUnit In s_Units
                If l_Unit.Code = l_Code AndAlso (l_Class = 0 OrElse l_Unit.UnitClass = l_Class) Then
                    a_Unit = l_Unit
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>The unit of a class with that text; False when unknown.</summary>
        Friend Shared Function FindByText(ByVal a_UnitClass As Integer, ByVal a_Text As String, ByRef a_Unit As TUnit) As Boolean
            If String.IsNullOrEmpty(a_Text) Then
                Return False
            End If
            Dim l_Text As String = a_Text.Trim().Trim("["c, "]"c)
            For Each l_Unit As TUnit In s_Units
                If l_Unit.UnitClass = a_UnitClass AndAlso String.Equals(l_Unit.Text, l_Text, StringComparison.OrdinalIgnoreCase) Then
                    a_Unit = l_Unit
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Shared Function ToBasic(ByVal a_Value As Double, ByVal a_Unit As TUnit, ByVal a_UseOffset As Boolean) As Double
            Return a_Value * a_Unit.Factor + If(a_UseOffset, a_Unit.Offset, 0.0)
        End Function

        Friend Shared Function FromBasic(ByVal a_Value As Double, ByVal a_Unit As TUnit, ByVal a_UseOffset As Boolean) As Double
            Return (a_Value - If(a_UseOffset, a_Unit.Offset, 0.0)) / a_Unit.Factor
        End Function

        ''' <summary>The selected unit of a group (args(1)); False (with a trace) when there is none.</summary>
        Friend Shared Function SelectedUnit(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByRef a_Unit As TUnit) As Boolean
            If a_args Is Nothing OrElse a_args.Length < 2 OrElse a_args(1) Is Nothing Then
                Trace(a_env, "Unit conversion: the argument group has no unit argument.")
                Return False
            End If
            If Not FindByCode(a_args(1).IntValue, a_Unit) Then
                Trace(a_env, "Unit conversion: unit code " & a_args(1).IntValue.ToString() & " is not known.")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Converts args(2…) to the selected unit. a_FromBasic: the values are in the basic unit;
        ''' otherwise each is in the unit its Unit text names (the basic unit when it names none of
        ''' the class). Values that aren't numbers ("", "INF", "NaN") are left.
        ''' </summary>
        Friend Shared Function ConvertGroup(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_FromBasic As Boolean, ByVal a_UseOffset As Boolean) As Boolean
            Dim l_Target As TUnit
            If Not SelectedUnit(a_args, a_env, l_Target) Then
                Return False
            End If
            For i As Integer = 2 To a_args.Length - 1
                Dim l_Arg As Global.IKS.DTM.PrivateFunctions.IFunctionArgument = a_args(i)
                If l_Arg Is Nothing Then
                    Continue For
                End If
                Dim l_Value As Double
                If Not Double.TryParse(If(l_Arg.Value, "").Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, l_Value) _
                   OrElse Double.IsNaN(l_Value) OrElse Double.IsInfinity(l_Value) Then
                    Continue For
                End If
                Dim l_Basic As Double = l_Value
                Dim l_Source As TUnit
                If Not a_FromBasic AndAlso FindByText(l_Target.UnitClass, l_Arg.Unit, l_Source) Then
                    l_Basic = ToBasic(l_Value, l_Source, a_UseOffset)
                End If
                l_Arg.DoubleValue = FromBasic(l_Basic, l_Target, a_UseOffset)
            Next
            Return True
        End Function

        Private Shared Sub Trace(ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_Message As String)
            If a_env IsNot Nothing Then
                a_env.TraceMessage(a_Message, Global.IKS.DTM.PrivateFunctions.TSeverity.trcWarning)
            End If
        End Sub

    End Class

    ''' <summary>Unit conversion by factor only (e.g. velocity).</summary>
    Public Class CUnitConversion

        ''' <summary>After a unit change: each value from its shown unit to the selected unit.</summary>
        Public Shared Function DoUnitConversion(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
            Return CUnitTable.ConvertGroup(a_args, a_env, False, False)
        End Function

        ''' <summary>After an upload: the values, read in the basic unit, to the selected unit.</summary>
        Public Shared Function DoUnitConversionAfterUpload(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
            Return CUnitTable.ConvertGroup(a_args, a_env, True, False)
        End Function

    End Class

    ''' <summary>Unit conversion by factor and offset (e.g. length, temperature).</summary>
    Public Class CUnitConversionFactorOffset

        ''' <summary>After a unit change: each value from its shown unit to the selected unit.</summary>
        Public Shared Function DoUnitConversion(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
            Return CUnitTable.ConvertGroup(a_args, a_env, False, True)
        End Function

        ''' <summary>After an upload: the values, read in the basic unit, to the selected unit.</summary>
        Public Shared Function DoUnitConversionAfterUpload(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
            Return CUnitTable.ConvertGroup(a_args, a_env, True, True)
        End Function

        ''' <summary>
        ''' a_ValueInBasicUnit in the group's selected unit (args(1)); the value as it is when the
        ''' group names no known unit.
        ''' </summary>
        Public Shared Function DoSetUnitFromBasic(ByVal a_args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As Global.IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_ValueInBasicUnit As Double) As Double
            Dim l_Target As CUnitTable.TUnit
            If Not CUnitTable.SelectedUnit(a_args, a_env, l_Target) Then
                Return a_ValueInBasicUnit
            End If
            Return CUnitTable.FromBasic(a_ValueInBasicUnit, l_Target, True)
        End Function

    End Class

End Namespace
