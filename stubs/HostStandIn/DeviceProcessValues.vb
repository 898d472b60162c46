' Device stand-in, process values: stands in for the transmitter's measured values as the trend
' recorder reads them (the device can't be had here). The distance moves slowly up and down around
' its start value; everything else follows from it when it is read:
'   Level = TankHeight - Distance, SensorValue = Distance, PercentRange = Level / TankHeight,
'   LoopCurrent = 4 + 16 mA * PercentRange, Reflection follows the level, the temperatures drift slowly.
' The device's one conversion table (DeviceConversionTable, the table the table screens write) maps
' the level (its pairs' lengths, taken in m as all lengths here) to the variable of the table's type:
' 4 LevelLin (and DistanceLin = the table at the tank height - LevelLin), 5 Volume (and UllageVolume
' likewise), 6 Mass (and UllageMass), 10 VolumeFlow; that variable's unit code item (VolumeUnitCode,
' MassUnitCode, VolumeFlowUnitCode) and unit setting (VolumeUnitClassAndCode, ...) answer the table's
' conversion unit as class * 256 + HART code, the form the trend recorder reads (a pair keeps the
' plain HART code, e.g. 43, or class and code, e.g. 17451, as written). Without its conversion LevelLin and DistanceLin are the level and the
' distance, the other variables 0.
' The values move only while Measuring is on (the trend recorder turns it on); otherwise the items
' keep the values stored in them, as the other jobs set them.
' NE107: HART command 48 bytes 0-3 (Cmd48_Byte0..3) have bit i set while the detailed status word i
' (NE107_DetailedStatus<i>) is not 0. A word is sent first byte first (most significant), so event
' n of a group is bit n Mod 8 of its byte n \ 8 (event 1: 33554432 = &H02000000).
' The spectra follow the distance in DeviceBlockTransfer.
Imports System.Globalization

''' <summary>The device's process values, changing over time, and the NE107 summary bits.</summary>
Public Class DeviceProcessValues
    Implements IDeviceBehaviour

#Region "Constants"

    Public Const ITEM_DISTANCE As String = "Distance"
    Public Const ITEM_LEVEL As String = "Level"
    Public Const ITEM_SENSOR_VALUE As String = "SensorValue"
    Public Const ITEM_TANK_HEIGHT As String = "TankHeight"
    Public Const ITEM_LEVEL_LIN As String = "LevelLin"
    Public Const ITEM_DISTANCE_LIN As String = "DistanceLin"
    Public Const ITEM_VOLUME As String = "Volume"
    Public Const ITEM_MASS As String = "Mass"
    Public Const ITEM_ULLAGE_VOLUME As String = "UllageVolume"
    Public Const ITEM_ULLAGE_MASS As String = "UllageMass"
    Public Const ITEM_VOLUME_FLOW As String = "VolumeFlow"
    Public Const ITEM_REFLECTION As String = "Reflection"
    Public Const ITEM_LOOP_CURRENT As String = "LoopCurrent"
    Public Const ITEM_PERCENT_RANGE As String = "PercentRange"
    Public Const ITEM_SENSOR_TEMPERATURE As String = "SensorTemperature"
    Public Const ITEM_CONVERTER_TEMPERATURE As String = "ConverterTemperature"
    Public Const ITEM_VOLUME_UNIT_CODE As String = "VolumeUnitCode"
    Public Const ITEM_MASS_UNIT_CODE As String = "MassUnitCode"
    Public Const ITEM_VOLUME_FLOW_UNIT_CODE As String = "VolumeFlowUnitCode"
    Public Const ITEM_VOLUME_UNIT_SETTING As String = "VolumeUnitClassAndCode"
    Public Const ITEM_MASS_UNIT_SETTING As String = "MassUnitClassAndCode"
    Public Const ITEM_VOLUME_FLOW_UNIT_SETTING As String = "VolumeFlowUnitClassAndCode"
    ''' <summary>Per table type the unit class (class * 256 + HART code) and the unit items of its variable.</summary>
    Private Shared ReadOnly UNIT_CLASSES As New Dictionary(Of Integer, Integer) From {{5, 68}, {6, 71}, {10, 66}}
    Private Shared ReadOnly UNIT_ITEMS As New Dictionary(Of Integer, String()) From {
        {5, {ITEM_VOLUME_UNIT_CODE, ITEM_VOLUME_UNIT_SETTING}}, {6, {ITEM_MASS_UNIT_CODE, ITEM_MASS_UNIT_SETTING}},
        {10, {ITEM_VOLUME_FLOW_UNIT_CODE, ITEM_VOLUME_FLOW_UNIT_SETTING}}}
    Public Const ITEM_CMD48_BYTE As String = "Cmd48_Byte"
    Public Const ITEM_DETAILED_STATUS As String = "NE107_DetailedStatus"

    ''' <summary>The items computed here; reading one of them takes a new sample of all.</summary>
    Private Shared ReadOnly PROCESS_ITEMS As String() = {ITEM_DISTANCE, ITEM_LEVEL, ITEM_SENSOR_VALUE, ITEM_LEVEL_LIN, ITEM_DISTANCE_LIN,
        ITEM_VOLUME, ITEM_MASS, ITEM_ULLAGE_VOLUME, ITEM_ULLAGE_MASS, ITEM_VOLUME_FLOW, ITEM_REFLECTION, ITEM_LOOP_CURRENT,
        ITEM_PERCENT_RANGE, ITEM_SENSOR_TEMPERATURE, ITEM_CONVERTER_TEMPERATURE}

    ''' <summary>Reads closer together than this (ms) belong to one sample (one command).</summary>
    Private Const SAMPLE_SPAN_MS As Double = 100

#End Region

    Private ReadOnly m_Device As DeviceStandIn
    Private ReadOnly m_Clock As Stopwatch = Stopwatch.StartNew()
    Private m_MeanDistance As Double = Double.NaN
    Private m_MeanTemperature As Double = Double.NaN
    Private m_LastSample As Double = Double.NegativeInfinity

    Public Sub New(ByVal a_Device As DeviceStandIn)
        m_Device = a_Device
    End Sub

    ''' <summary>True while the device measures: reading a process value takes a new sample of all.</summary>
    Public Property Measuring As Boolean
    ''' <summary>How far (m) the distance moves up and down around its start value; 0 holds it still.</summary>
    Public Property Amplitude As Double = 0.5
    ''' <summary>The time (s) of one up and down.</summary>
    Public Property Period As Double = 60

    ''' <summary>Takes a new sample of every process value at the device's time a_Seconds.</summary>
    Public Sub Sample(ByVal a_Seconds As Double)
        If Double.IsNaN(m_MeanDistance) Then
            m_MeanDistance = m_Device.Number(ITEM_DISTANCE, 5)
            m_MeanTemperature = m_Device.Number(ITEM_SENSOR_TEMPERATURE, 25)
        End If
        Dim l_Phase As Double = 2 * Math.PI * a_Seconds / Period
        Dim l_Height As Double = m_Device.Number(ITEM_TANK_HEIGHT, 12)
        Dim l_Distance As Double = m_MeanDistance + Amplitude * Math.Sin(l_Phase)
        Dim l_Level As Double = l_Height - l_Distance
        Dim l_Table As DeviceConversionTable = m_Device.Behaviours.OfType(Of DeviceConversionTable)().FirstOrDefault()
        Dim l_Pairs As DeviceConversionTable.Pair() = If(l_Table IsNot Nothing, l_Table.Pairs(), New DeviceConversionTable.Pair() {})
        Dim l_Type As Integer = If(l_Table IsNot Nothing, l_Table.TableType, 0)
        Dim l_Converted As Double = Linearize(l_Pairs, l_Level)
        Dim l_Ullage As Double = Linearize(l_Pairs, l_Height) - l_Converted
        Dim l_Percent As Double = If(l_Height > 0, Math.Max(0, Math.Min(100, 100 * l_Level / l_Height)), 0)
        Dim l_Temperature As Double = m_MeanTemperature + 0.5 * Math.Sin(l_Phase / 4)
        SetValue(ITEM_DISTANCE, l_Distance)
        SetValue(ITEM_SENSOR_VALUE, l_Distance)
        SetValue(ITEM_LEVEL, l_Level)
        SetValue(ITEM_LEVEL_LIN, If(l_Type = 4, l_Converted, l_Level))
        SetValue(ITEM_DISTANCE_LIN, If(l_Type = 4, l_Ullage, l_Distance))
        SetValue(ITEM_VOLUME, If(l_Type = 5, l_Converted, 0))
        SetValue(ITEM_ULLAGE_VOLUME, If(l_Type = 5, l_Ullage, 0))
        SetValue(ITEM_MASS, If(l_Type = 6, l_Converted, 0))
        SetValue(ITEM_ULLAGE_MASS, If(l_Type = 6, l_Ullage, 0))
        SetValue(ITEM_VOLUME_FLOW, If(l_Type = 10, l_Converted, 0))
        SetValue(ITEM_PERCENT_RANGE, l_Percent)
        SetValue(ITEM_LOOP_CURRENT, 4 + 16 * l_Percent / 100)
        SetValue(ITEM_REFLECTION, 40 + l_Percent / 5)
        SetValue(ITEM_SENSOR_TEMPERATURE, l_Temperature)
        SetValue(ITEM_CONVERTER_TEMPERATURE, l_Temperature + 5)
    End Sub

    ''' <summary>The conversion table's value at a level: linear between its pairs, held beyond its ends; the level itself without a table.</summary>
    Public Shared Function Linearize(ByVal a_Pairs As DeviceConversionTable.Pair(), ByVal a_Level As Double) As Double
        If a_Pairs.Length < 1 Then
            Return a_Level
        End If
        Dim l_X0 As Double = a_Pairs(0).Length
        Dim l_Y0 As Double = a_Pairs(0).Conversion
        If a_Level <= l_X0 Then
            Return l_Y0
        End If
        For i As Integer = 1 To a_Pairs.Length - 1
            Dim l_X1 As Double = a_Pairs(i).Length
            Dim l_Y1 As Double = a_Pairs(i).Conversion
            If a_Level <= l_X1 Then
                Return If(l_X1 > l_X0, l_Y0 + (l_Y1 - l_Y0) * (a_Level - l_X0) / (l_X1 - l_X0), l_Y1)
            End If
            l_X0 = l_X1
            l_Y0 = l_Y1
        Next
        Return l_Y0
    End Function

#Region "IDeviceBehaviour"

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
    End Sub

    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        If Measuring AndAlso PROCESS_ITEMS.Contains(a_Item, StringComparer.OrdinalIgnoreCase) Then
            Dim l_Now As Double = m_Clock.Elapsed.TotalSeconds
            If (l_Now - m_LastSample) * 1000 > SAMPLE_SPAN_MS Then
                Sample(l_Now)
                m_LastSample = l_Now
            End If
        ElseIf a_Item.StartsWith(ITEM_CMD48_BYTE, StringComparison.OrdinalIgnoreCase) Then
            Dim l_Byte As Integer
            If Integer.TryParse(a_Item.Substring(ITEM_CMD48_BYTE.Length), l_Byte) AndAlso l_Byte < 4 Then
                Dim l_Bits As Integer = 0
                For l_Bit As Integer = 0 To 7
                    If m_Device.Number(ITEM_DETAILED_STATUS & (l_Byte * 8 + l_Bit), 0) <> 0 Then
                        l_Bits = l_Bits Or (1 << l_Bit)
                    End If
                Next
                m_Device.Item(a_Item) = l_Bits.ToString(CultureInfo.InvariantCulture)
            End If
        ElseIf UNIT_ITEMS.Values.Any(Function(u) u.Contains(a_Item, StringComparer.OrdinalIgnoreCase)) Then
            SetUnitCodes()
        End If
        Return 0
    End Function

#End Region

    Private Sub SetValue(ByVal a_Item As String, ByVal a_Value As Double)
        m_Device.Item(a_Item) = a_Value.ToString("R", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' The unit code and unit setting of the table's variable: class * 256 + the HART code of the
    ''' table's conversion unit (a plain code, or already with its class); nothing without pairs.
    ''' </summary>
    Private Sub SetUnitCodes()
        Dim l_Table As DeviceConversionTable = m_Device.Behaviours.OfType(Of DeviceConversionTable)().FirstOrDefault()
        If l_Table Is Nothing OrElse Not UNIT_ITEMS.ContainsKey(l_Table.TableType) Then
            Return
        End If
        Dim l_Pairs As DeviceConversionTable.Pair() = l_Table.Pairs()
        Dim l_Unit As Double
        If l_Pairs.Length > 0 AndAlso Double.TryParse(l_Pairs(0).ConversionUnit, NumberStyles.Float, CultureInfo.InvariantCulture, l_Unit) Then
            For Each l_Item As String In UNIT_ITEMS(l_Table.TableType)
                m_Device.Item(l_Item) = (UNIT_CLASSES(l_Table.TableType) * 256 + (CInt(l_Unit) And &HFF)).ToString(CultureInfo.InvariantCulture)
            Next
        End If
    End Sub

End Class
