' Turns a unit class and unit code pair into the text shown for that unit. GetUnitText first looks
' the code up in a fixed list nested under its class, and a hit returns at once. A miss, or a
' class with no list, drops to a second stage. There, codes 250 to 253 get fixed texts and any
' other code is searched for in the DEVICE_SPECIFIC_UNITS table, which LoadDeviceSpecificUnitTable
' reads from an XML file on each such call. No state is kept between calls, and a code found
' nowhere yields "none".
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900
Imports System.Windows.Forms
Imports SAMSON.TurboDataSet

Namespace Global.DALNOTEC.HART.DTMFunctions.HART7
''' <summary>
''' Has only shared members and no instance fields, so callers use it without creating an instance
''' and no lookup depends on an earlier one.
''' </summary>
Public Class CSimulationUnits
#Region "Constants"
    ''' <summary>
    ''' These names must match the XML data file exactly. LoadDeviceSpecificUnitTable checks the
    ''' three columns by these names, and GetUnitText reads each row through them. Renaming one here
    ''' without changing the file makes every device-specific lookup fail the format check.
    ''' </summary>
    Private Const DEVICE_SPECIFIC_UNIT_TABLE_NAME As String = "DEVICE_SPECIFIC_UNITS"
    Private Const COL_NAME As String = "Name"
    Private Const COL_VALUE As String = "Value"
    Private Const COL_CLASS As String = "Class"

#End Region

#Region "public Shared Methods"

    ' Function added 2012-08-20 for easy use
    Public Shared Function GetUnitText(ByVal a_UnitClass As Integer, ByVal a_UnitCode As Integer, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As String
        ' Any integer is accepted. A value with no UnitClass member is still cast, matches no Case
        ' in the overload and goes straight to the special-code and device-specific stage. For
        ' example 64 becomes Temperature, while 91 (&H5B) has no member and is treated that way.
        Return GetUnitText(CType(a_UnitClass, UnitClass), a_UnitCode, a_env)
    End Function
    ''' <summary>
    ''' Unit codes are unique only within a class: 170 is "µm" for Length, "ms" for Time and "nA"
    ''' for Current, so the class must be picked before the code. No inner Select has a Case Else.
    ''' An unmatched code therefore leaves the outer Select and continues below instead of
    ''' returning.
    ''' </summary>
    Public Shared Function GetUnitText(ByVal a_UnitClass As UnitClass, ByVal a_UnitCode As Integer, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As String
        Select Case a_UnitClass
            Case UnitClass.DeviceVariableNotClassified
                ' Only code 57 has a text for an unclassified variable; any other code here falls
                ' through to the special and device-specific stage.
                Select Case a_UnitCode
                    Case 57 : Return "%"
                End Select
            ' Example: GetUnitText(64, 32, env) casts 64 to Temperature and returns "°C" here
            ' without reading the XML file.
            Case UnitClass.Temperature
                Select Case a_UnitCode
                    Case 32 : Return "°C"
                    Case 33 : Return "°F"
                    Case 34 : Return "°RK"
                    Case 35 : Return "K"
                End Select
            ' Example: class 65 (Pressure) with code 32 finds no entry, because 32 is listed only
            ' under Temperature. The call falls through, misses the special codes and ends with
            ' the device-specific table or "none".
            Case UnitClass.Pressure
                Select Case a_UnitCode
                    Case 1 : Return "inH2O (68°F)"
                    Case 2 : Return "inHg (0°C)"
                    Case 3 : Return "ftH2O (68°F)"
                    Case 4 : Return "mmH2O (68°F)"
                    Case 5 : Return "mmHg (0°C)"
                    Case 6 : Return "psi"
                    Case 7 : Return "bar"
                    Case 8 : Return "mbar"
                    Case 9 : Return "gf/cm2"
                    Case 10 : Return "kgf/cm2"
                    Case 11 : Return "Pa"
                    Case 12 : Return "kPa"
                    Case 13 : Return "Torr"
                    Case 14 : Return "atm"
                    Case 145 : Return "inH2O (60°F)"
                    Case 170 : Return "cmH2O (4°C)"
                    Case 171 : Return "mH2O (4°C)"
                    Case 172 : Return "cmHg (0°C)"
                    Case 173 : Return "lbf/ft2"
                    Case 174 : Return "hPa"
                    Case 175 : Return "psia"
                    Case 176 : Return "kgf/m2"
                    Case 177 : Return "ftH2O (4°C)"
                    Case 178 : Return "ftH2O (60°F)"
                    Case 179 : Return "mHg (0°C)"
                    Case 180 : Return "1E6 psi"
                    Case 237 : Return "MPa"
                    Case 238 : Return "inH2O (4°C)"
                    Case 239 : Return "mmH2O (4°C)"
                End Select
            ' This combined flow class shares many codes with the per-second, per-minute, per-hour
            ' and per-day classes further down, but not always with the same meaning: 174 is
            ' "NL/d" here and "fl.oz(Imp)/s" under VolumetricLiquidFlowPerSecond.
            Case UnitClass.VolumetricFlow
                Select Case a_UnitCode
                    Case 15 : Return "ft³/min"
                    Case 16 : Return "gal/min"
                    Case 17 : Return "L/min"
                    Case 18 : Return "ImpGal/min"
                    Case 19 : Return "m³/h"
                    Case 22 : Return "gal/s"
                    Case 23 : Return "Mgal/d"
                    Case 24 : Return "L/s"
                    Case 25 : Return "ML/d"
                    Case 26 : Return "ft³/s"
                    Case 27 : Return "ft³/d"
                    Case 28 : Return "m³/s"
                    Case 29 : Return "m³/d"
                    Case 30 : Return "ImpGal/h"
                    Case 31 : Return "ImpGal/d"
                    Case 121 : Return "Nm³/h"
                    Case 122 : Return "NL/h"
                    Case 123 : Return "ft³/min(std)"
                    Case 130 : Return "ft³/h"
                    Case 131 : Return "m³/min"
                    Case 132 : Return "bbl/s"
                    Case 133 : Return "bbl/min"
                    Case 134 : Return "bbl/h"
                    Case 135 : Return "bbl/d"
                    Case 136 : Return "gal/h"
                    Case 137 : Return "ImpGal/s"
                    Case 138 : Return "L/h"
                    Case 170 : Return "bbl(US beer)/s"
                    Case 171 : Return "bbl(US beer)/min"
                    Case 172 : Return "bbl(US beer)/h"
                    Case 173 : Return "bbl(US beer)/d"
                    Case 174 : Return "NL/d"
                    Case 175 : Return "NL/min"
                    Case 176 : Return "NL/s"
                    Case 177 : Return "SL/d"
                    Case 178 : Return "SL/h"
                    Case 179 : Return "SL/min"
                    Case 180 : Return "SL/s"
                    Case 181 : Return "Nm³/d"
                    Case 182 : Return "Nm³/min"
                    Case 183 : Return "Nm³/s"
                    Case 184 : Return "ft³/d(std.)"
                    Case 185 : Return "ft³/h(std.)"
                    Case 186 : Return "ft³/s(std.)"
                    Case 187 : Return "Sm³/d"
                    Case 188 : Return "Sm³/h"
                    Case 189 : Return "Sm³/min"
                    Case 190 : Return "Sm³/s"
                    Case 235 : Return "gal/d"
                End Select
            Case UnitClass.Velocity
                Select Case a_UnitCode
                    ' Codes 117 to 119 have cases with no body, so they are caught here and leave
                    ' this class without a text, going on to the device-specific table. The same
                    ' codes under AngularVelocity do return texts.
                    Case 117 ' Obsolete (Deg/s)
                    Case 118 ' Obsolete (Revolutions/s)
                    Case 119 ' Obsolete (Revolutions/min)
                    Case 20 : Return "ft/s"
                    Case 21 : Return "m/s"
                    Case 114 : Return "in/s"
                    Case 115 : Return "in/min"
                    Case 116 : Return "ft/min"
                    Case 120 : Return "m/h"
                End Select
            Case UnitClass.Volume
                Select Case a_UnitCode
                    Case 40 : Return "gal"
                    Case 41 : Return "L"
                    Case 42 : Return "ImpGal"
                    Case 43 : Return "m³"
                    Case 46 : Return "bbl"
                    Case 110 : Return "bu"
                    Case 111 : Return "yd³"
                    Case 112 : Return "ft³"
                    Case 113 : Return "in³"
                    Case 124 : Return "bbl(liq)"
                    Case 166 : Return "Nm³"
                    Case 167 : Return "NL"
                    Case 168 : Return "ft³(std)"
                    Case 170 : Return "bbl(US beer)"
                    Case 171 : Return "SL"
                    Case 172 : Return "Sm³"
                    Case 236 : Return "hl"
                    ' 249 gives "Cst." only in Volume, Length and Mass. In every other class it is
                    ' not one of the special codes, so it reaches the device-specific lookup.
                    Case 249 : Return "Cst."
                End Select
            Case UnitClass.Length
                Select Case a_UnitCode
                    Case 44 : Return "ft"
                    Case 45 : Return "m"
                    Case 47 : Return "in"
                    Case 48 : Return "cm"
                    Case 49 : Return "mm"
                    Case 151 : Return "ft/16"
                    Case 170 : Return "µm"
                    Case 171 : Return "µin"
                    Case 249 : Return "Cst."
                End Select
            ' Time reuses 170 to 172 for ms, µs and ns; the same three numbers name different
            ' units in Length, Current, Resistance and other classes.
            Case UnitClass.Time
                Select Case a_UnitCode
                    Case 50 : Return "min"
                    Case 51 : Return "s"
                    Case 52 : Return "h"
                    Case 53 : Return "d"
                    Case 170 : Return "ms"
                    Case 171 : Return "µs"
                    Case 172 : Return "ns"
                End Select
            Case UnitClass.Mass
                Select Case a_UnitCode
                    Case 60 : Return "g"
                    Case 61 : Return "kg"
                    Case 62 : Return "t"
                    Case 63 : Return "lb"
                    Case 64 : Return "STon"
                    Case 65 : Return "LTon"
                    Case 125 : Return "oz"
                    Case 249 : Return "Cst."
                End Select
            Case UnitClass.MassFlow
                Select Case a_UnitCode
                    Case 70 : Return "g/s"
                    Case 71 : Return "g/min"
                    Case 72 : Return "g/h"
                    Case 73 : Return "kg/s"
                    Case 74 : Return "kg/min"
                    Case 75 : Return "kg/h"
                    Case 76 : Return "kg/d"
                    Case 77 : Return "t/min"
                    Case 78 : Return "t/h"
                    Case 79 : Return "t/d"
                    Case 80 : Return "lb/s"
                    Case 81 : Return "lb/min"
                    Case 82 : Return "lb/h"
                    Case 83 : Return "lb/d"
                    Case 84 : Return "STon/min"
                    Case 85 : Return "STon/h"
                    Case 86 : Return "STon/d"
                    Case 87 : Return "LTon/h"
                    Case 88 : Return "LT/d"
                End Select
            Case UnitClass.MassPerVolume
                Select Case a_UnitCode
                    Case 90 : Return "sp.gr."
                    Case 91 : Return "g/cm³"
                    Case 92 : Return "kg/m³"
                    Case 93 : Return "lb/gal"
                    Case 94 : Return "lb/ft³"
                    Case 95 : Return "g/ml"
                    Case 96 : Return "kg/L"
                    Case 97 : Return "g/L"
                    Case 98 : Return "lb/in³"
                    Case 99 : Return "STon/yd³"
                    Case 100 : Return "°Twad"
                    Case 102 : Return "°Baume(hv)"
                    Case 103 : Return "°Baume(lt)"
                    Case 104 : Return "°API"
                    Case 146 : Return "μg/L"
                    Case 147 : Return "μg/m³"
                    Case 170 : Return "mg/L"
                End Select
            Case UnitClass.Viscosity
                Select Case a_UnitCode
                    Case 54 : Return "cSt"
                    Case 55 : Return "cP"
                    Case 170 : Return "Pa∙s"
                End Select
            Case UnitClass.ElectromotiveForce
                Select Case a_UnitCode
                    Case 36 : Return "mV"
                    Case 58 : Return "V"
                End Select
            Case UnitClass.Current
                Select Case a_UnitCode
                    Case 39 : Return "mA"
                    Case 170 : Return "nA"
                    Case 171 : Return "µA"
                End Select
            Case UnitClass.Resistance
                Select Case a_UnitCode
                    Case 37 : Return "Ohms"
                    Case 163 : Return "kOhms"
                    Case 170 : Return "MOhms"
                    Case 171 : Return "Ohm cm"
                    Case 172 : Return "kOhm cm"
                    Case 173 : Return "MOhm cm"
                    Case 174 : Return "mOhms"
                End Select
            Case UnitClass.Energy
                Select Case a_UnitCode
                    Case 69 : Return "N∙m"
                    Case 89 : Return "Dth"
                    Case 126 : Return "ft∙lbf"
                    Case 128 : Return "kW∙h"
                    Case 162 : Return "Mcal"
                    Case 164 : Return "MJ"
                    Case 165 : Return "Btu"
                End Select
            Case UnitClass.Power
                Select Case a_UnitCode
                    Case 127 : Return "kW"
                    Case 129 : Return "hp"
                    Case 140 : Return "Mcal/h"
                    Case 141 : Return "MJ/h"
                    Case 142 : Return "Btu/h"
                    Case 170 : Return "MJ/s"
                    Case 171 : Return "MJ/d"
                    Case 172 : Return "MMBtu/s"
                    Case 173 : Return "MMBtu/h"
                    Case 174 : Return "MMBtu/d"
                End Select
            Case UnitClass.AngularVelocity
                Select Case a_UnitCode
                    Case 117 : Return "°/s"
                    Case 118 : Return "s-1"
                    Case 119 : Return "min-1"
                End Select
            Case UnitClass.Force
                Select Case a_UnitCode
                    Case 68 : Return "N"
                    Case 170 : Return "kN"
                End Select
            Case UnitClass.Frequency
                Select Case a_UnitCode
                    Case 38 : Return "Hz"
                End Select
            Case UnitClass.Analytical
                Select Case a_UnitCode
                    Case 57 : Return "%"
                    Case 59 : Return "pH"
                    Case 150 : Return "% (steam quality)"
                    Case 160 : Return "°Plato"
                    Case 161 : Return "% (lower explosion level)"
                End Select
            Case UnitClass.Capacitance
                Select Case a_UnitCode
                    Case 153 : Return "pF"
                End Select
            Case UnitClass.Angle
                Select Case a_UnitCode
                    Case 143 : Return "°"
                    Case 144 : Return "rad"
                End Select
            Case UnitClass.Conductance
                Select Case a_UnitCode
                    Case 56 : Return "µS"
                    Case 66 : Return "mS/cm"
                    Case 67 : Return "µS/cm"
                End Select
            Case UnitClass.VolumePerVolume
                Select Case a_UnitCode
                    Case 149 : Return "Vol%"
                    Case 154 : Return "mL/L"
                    Case 155 : Return "µL/L"
                End Select
            Case UnitClass.VolumePerMass
                Select Case a_UnitCode
                    Case 107 : Return "°Ball"
                    Case 152 : Return "ft³/lb"
                End Select
            Case UnitClass.Concentration
                Select Case a_UnitCode
                    Case 57 : Return "%"
                    Case 101 : Return "°Brix"
                    Case 105 : Return "%sol/wt"
                    Case 106 : Return "%sol/vol"
                    Case 108 : Return "proof/vol"
                    Case 109 : Return "proof/mass"
                    Case 139 : Return "ppm"
                    ' Code 57 gives "%" in three classes. The returned text therefore cannot be
                    ' mapped back to a single code.
                    Case 169 : Return "ppb"
                    Case 170 : Return "ppth"
                End Select
            Case UnitClass.Acceleration
                Select Case a_UnitCode
                    ' The text "g" also comes back for Mass code 60, so the text alone cannot tell
                    ' grams from acceleration; the class is needed.
                    Case 170 : Return "g"
                    Case 171 : Return "ft/s2"
                    Case 172 : Return "m/s2"
                End Select
            Case UnitClass.Turbidity
                Select Case a_UnitCode
                    Case 170 : Return "FNU"
                    Case 171 : Return "FTU"
                    Case 172 : Return "NTU"
                End Select
            ' Each per-time gas flow class lists a subset of codes that VolumetricFlow also maps.
            ' Some texts differ in spelling between the two: code 184 is "ft³/d(std.)" there and
            ' "ft³/d(std)" here, so string comparisons across classes do not line up.
            Case UnitClass.VolumetricGasFlowPerSecond
                Select Case a_UnitCode
                    Case 176 : Return "NL/s"
                    Case 180 : Return "SL/s"
                    Case 183 : Return "Nm³/s"
                    Case 186 : Return "ft³/s(std)"
                    Case 190 : Return "Sm³/s"
                End Select
            Case UnitClass.VolumetricGasFlowPerMinute
                Select Case a_UnitCode
                    Case 123 : Return "ft³/min(std)"
                    Case 175 : Return "NL/min"
                    Case 179 : Return "SL/min"
                    Case 182 : Return "Nm³/min"
                    Case 189 : Return "Sm³/min"
                End Select
            Case UnitClass.VolumetricGasFlowPerHour
                Select Case a_UnitCode
                    Case 121 : Return "Nm³/h"
                    Case 122 : Return "NL/h"
                    Case 178 : Return "SL/h"
                    Case 185 : Return "ft³/h(std)"
                    Case 188 : Return "Sm³/h"
                End Select
            Case UnitClass.VolumetricGasFlowPerDay
                Select Case a_UnitCode
                    Case 174 : Return "NL/d"
                    Case 177 : Return "SL/d"
                    Case 181 : Return "Nm³/d"
                    Case 184 : Return "ft³/d(std)"
                    Case 187 : Return "Sm³/d"
                End Select
            ' The liquid flow lists reuse the older flow codes where one exists (24, 28, 22, 137,
            ' 26, 132) and take codes from 170 up for the rest. Their Case order is therefore not
            ' numeric. The order has no effect, because each code appears only once per list.
            Case UnitClass.VolumetricLiquidFlowPerSecond
                Select Case a_UnitCode
                    Case 174 : Return "fl.oz(Imp)/s"
                    Case 175 : Return "fl.oz(US)/s"
                    Case 176 : Return "mL/s"
                    Case 24 : Return "L/s"
                    Case 178 : Return "hL/s"
                    Case 28 : Return "m³/s"
                    Case 180 : Return "ML/s"
                    Case 22 : Return "gal/s"
                    Case 182 : Return "kgal/s"
                    Case 183 : Return "Mgal/s"
                    Case 137 : Return "ImpGal/s"
                    Case 185 : Return "MImpGal/s"
                    Case 26 : Return "ft³/s"
                    Case 187 : Return "ac∙ft/s"
                    Case 188 : Return "drum(US)/s"
                    Case 189 : Return "bbl(US liq)/s"
                    Case 170 : Return "bbl(US beer)/s"
                    Case 132 : Return "bbl/s"
                    Case 192 : Return "bbl(UK beer)/s"
                End Select
            Case UnitClass.VolumetricLiquidFlowPerMinute
                Select Case a_UnitCode
                    Case 174 : Return "fl.oz(Imp)/min"
                    Case 175 : Return "fl.oz(US)/min"
                    Case 176 : Return "mL/min"
                    Case 17 : Return "L/min"
                    Case 178 : Return "hL/min"
                    Case 131 : Return "m³/min"
                    Case 180 : Return "ML/min"
                    Case 16 : Return "gal/min"
                    Case 182 : Return "kgal/min"
                    Case 183 : Return "Mgal/min"
                    Case 18 : Return "ImpGal/min"
                    Case 185 : Return "MImpGal/min"
                    Case 15 : Return "ft³/min"
                    Case 187 : Return "ac∙ft/min"
                    Case 188 : Return "drum(US)/min"
                    Case 189 : Return "bbl(US liq)/min"
                    Case 171 : Return "bbl(US beer)/min"
                    Case 133 : Return "bbl/min"
                    Case 192 : Return "bbl(UK beer)/min"
                End Select
            Case UnitClass.VolumetricLiquidFlowPerHour
                Select Case a_UnitCode
                    Case 174 : Return "fl.oz(Imp)/h"
                    Case 175 : Return "fl.oz(US)/h"
                    Case 176 : Return "mL/h"
                    Case 138 : Return "L/h"
                    Case 178 : Return "hL/h"
                    Case 19 : Return "m³/h"
                    Case 180 : Return "ML/h"
                    Case 136 : Return "gal/h"
                    Case 182 : Return "kgal/h"
                    Case 183 : Return "Mgal/h"
                    Case 30 : Return "ImpGal/h"
                    Case 185 : Return "MImpGal/h"
                    Case 130 : Return "ft³/h"
                    Case 187 : Return "ac∙ft/h"
                    Case 188 : Return "drum(US)/h"
                    Case 189 : Return "bbl(US liq)/h"
                    Case 172 : Return "bbl(US beer)/h"
                    Case 134 : Return "bbl/h"
                    Case 192 : Return "bbl(UK beer)/h"
                End Select
            Case UnitClass.VolumetricLiquidFlowPerDay
                Select Case a_UnitCode
                    Case 174 : Return "fl.oz(Imp)/d"
                    Case 175 : Return "fl.oz(US)/d"
                    Case 176 : Return "mL/d"
                    Case 177 : Return "L/d"
                    Case 178 : Return "hL/d"
                    Case 29 : Return "m³/d"
                    Case 25 : Return "ML/d"
                    Case 235 : Return "gal/d"
                    Case 182 : Return "kgal/d"
                    Case 23 : Return "Mgal/d"
                    Case 31 : Return "ImpGal/d"
                    Case 185 : Return "MImpGal/d"
                    Case 27 : Return "ft³/d"
                    Case 187 : Return "ac∙ft/d"
                    Case 188 : Return "drum(US)/d"
                    Case 189 : Return "bbl(US liq)/d"
                    Case 173 : Return "bbl(US beer)/d"
                    Case 135 : Return "bbl/d"
                    Case 192 : Return "bbl(UK beer)/d"
                End Select
            Case UnitClass.ThermalExpansion
                Select Case a_UnitCode
                    Case 170 : Return "/C"
                    Case 171 : Return "/F"
                End Select
            ' Area and TemperatureDifference have empty cases, so every code in these classes goes
            ' straight to the special codes and the device-specific table.
            Case UnitClass.Area
            Case UnitClass.TemperatureDifference
        End Select

        '-----------------------------------------------------------------------------------------------------------------------------

        ' Check the special unit codes or the device specific units
        Select Case a_UnitCode
            ' The special codes are checked for every class, but only after the class lookup has
            ' missed. No class list above maps 250 to 253, so checking them second does not change
            ' any result.
            Case 250 : Return "not used"
            Case 251 : Return "none"
            Case 252 : Return "unknown"
            Case 253 : Return "special"
            ' Each call that reaches here reloads the table from the XML file, since the class
            ' keeps nothing between calls.
            Case Else
                ' First load the DEVICE_SPECIFIC_UNITS table
                Dim l_DevSpecTable As CTurboDataTable = LoadDeviceSpecificUnitTable(a_env)
                ' Check if the units table has at least one entry
                If l_DevSpecTable IsNot Nothing AndAlso l_DevSpecTable.getRowCount > 0 Then
                    ' Itterate through all the Device Spec Unit table rows
                    For i As Integer = 0 To l_DevSpecTable.getRowCount - 1
                        ' Get Data from Row
                        Dim ls_Name As String = l_DevSpecTable.getItem(COL_NAME, i)
                        ' Values arrive as strings and only the parsing below sits inside the Try.
                        Dim ls_Value As String = l_DevSpecTable.getItem(COL_VALUE, i)
                        Dim ls_UnitClass As String = l_DevSpecTable.getItem(COL_CLASS, i)
                        ' A row whose Value or Class is not an integer shows an error message, and
                        ' the loop moves on to the next row. One message appears per bad row, and
                        ' a later valid row can still match. If Value fails to parse, Class is not
                        ' parsed at all.
                        Try
                            Dim ln_Value As Integer = Integer.Parse(ls_Value)
                            Dim ln_UnitClass As Integer = Integer.Parse(ls_UnitClass)
                            ' Check if this is the correct value
                            If a_UnitClass = ln_UnitClass And a_UnitCode = (ln_Value) Then
                                Return ls_Name
                            End If
                        Catch ex As Exception
                            a_env.ShowMessage("DEVICE_SPECIFIC_UNITS is invalid!", "CUnits.GetUnitText", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        End Try
                    Next
                End If

                ' Reached when the table is missing, empty, unreadable or has no matching row. The
                ' result is the same "none" text that code 251 returns, so callers cannot tell an
                ' unknown code from an explicit none.
                Return "none"
        End Select

    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Returns Nothing in three cases: the XML file cannot be read (after a message), the data set
    ''' has no DEVICE_SPECIFIC_UNITS table (silently), or a required column is absent (after a
    ''' message). GetUnitText treats all three like an empty table and returns "none".
    ''' </summary>
    Private Shared Function LoadDeviceSpecificUnitTable(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As SAMSON.TurboDataSet.CTurboDataTable
        ' Open XML data file
        Dim l_DeviceSpecificUnitsDS As SAMSON.TurboDataSet.CTurboDataSet = New SAMSON.TurboDataSet.CTurboDataSet
        Dim l_DeviceSpecificUnitsTable As SAMSON.TurboDataSet.CTurboDataTable
        Dim l_hasNamColumn As Boolean = False
        Dim l_hasIDValueColumn As Boolean = False
        Dim l_hasClassColumn As Boolean = False
        Try
            ' The path is built by plain string concatenation, so AppPath must end with a
            ' directory separator for XMLData to be found beneath it.
            l_DeviceSpecificUnitsDS.readXml(a_env.AppPath & "XMLData\DTMDataModel.xml")
        Catch ex As Exception
            a_env.ShowMessage("Cannot open main database!", "CUnits.LoadDeviceSpecificUnitTable", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return Nothing
        End Try

        ' Get Device Specific Unit Table
        l_DeviceSpecificUnitsTable = l_DeviceSpecificUnitsDS.getTable(DEVICE_SPECIFIC_UNIT_TABLE_NAME)
        ' A data file without this table counts as a normal case and shows no message, unlike the
        ' read and format failures.
        If l_DeviceSpecificUnitsTable Is Nothing Then
            ' We have no device Specific unit table
            Return Nothing
        End If

        ' First check if we have the correct format
        For i As Integer = 0 To l_DeviceSpecificUnitsTable.getColumnCount - 1
            ' Columns are matched by name against the constants, and only the presence of each is
            ' recorded, not its position. Extra columns are allowed and ignored.
            Select Case l_DeviceSpecificUnitsTable.getColumnName(i)
                Case COL_NAME ' Name
                    l_hasNamColumn = True
                Case COL_VALUE ' Value
                    l_hasIDValueColumn = True
                Case COL_CLASS ' Device Variable
                    l_hasClassColumn = True
            End Select
        Next
        ' A table lacking any one of Name, Value or Class is rejected whole, so none of its rows
        ' is searched even if the other two columns exist.
        If Not (l_hasNamColumn = True And l_hasIDValueColumn = True And l_hasClassColumn = True) Then
            ' Table wrongly Formatted
            a_env.ShowMessage("Invalid format of table DEVICE_SPECIFIC_UNITS!", "CUnits.LoadDeviceSpecificUnitTable", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return Nothing
        End If

        ' Rows are returned unchecked; a Value or Class that does not parse as an integer is
        ' caught only while GetUnitText walks the rows.
        Return l_DeviceSpecificUnitsTable
    End Function

#End Region

#Region "Enum UnitClass"
    ' HART command 60 and 61
    Public Enum UnitClass As Integer
        ''' <summary>
        ''' Zero is the class for an unclassified device variable. The named classes run from
        ''' &amp;H40 (64) to &amp;H6B (107), with no members from &amp;H5B to &amp;H5F (91 to 95).
        ''' </summary>
        DeviceVariableNotClassified = &H0
        Temperature = &H40
        Pressure = &H41
        VolumetricFlow = &H42
        Velocity = &H43
        Volume = &H44
        Length = &H45
        Time = &H46
        Mass = &H47
        MassFlow = &H48
        MassPerVolume = &H49
        Viscosity = &H4A
        AngularVelocity = &H4B
        Area = &H4C
        Energy = &H4D
        Force = &H4E
        Power = &H4F
        Frequency = &H50
        Analytical = &H51
        Capacitance = &H52
        ElectromotiveForce = &H53
        Current = &H54
        Resistance = &H55
        Angle = &H56
        Conductance = &H57
        VolumePerVolume = &H58
        VolumePerMass = &H59
        Concentration = &H5A
        ''' <summary>
        ''' Acceleration resumes after the gap. An integer in the gap still casts without error
        ''' through the Integer overload and then matches no class.
        ''' </summary>
        Acceleration = &H60
        Turbidity = &H61
        TemperatureDifference = &H62
        VolumetricGasFlowPerSecond = &H63
        VolumetricGasFlowPerMinute = &H64
        VolumetricGasFlowPerHour = &H65
        VolumetricGasFlowPerDay = &H66
        VolumetricLiquidFlowPerSecond = &H67
        VolumetricLiquidFlowPerMinute = &H68
        VolumetricLiquidFlowPerHour = &H69
        VolumetricLiquidFlowPerDay = &H6A
        ThermalExpansion = &H6B
    End Enum
#End Region

End Class
End Namespace
