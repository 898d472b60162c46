' Device stand-in, conversion table: stands in for the transmitter's conversion (linearisation)
' table (the device can't be had here). The device keeps the table written to it and answers it:
'   ConversionTableType        writing a code (5 volume, 6 mass, 4 linearisation, 10 flow) clears
'                              the table and makes it a new table of that type; the "remove table"
'                              code 5 clears it the same way
'   ConversionTableCount       the number of pairs in the table
'   ConversionTablePair<k>_LengthUnit / _Length / _ConversionUnit / _Conversion
'                              pair k (1..50); writing pair k stores it, the pairs stay in order
'   ConversionTableValid       1 when the table holds two or more pairs whose lengths and
'                              conversion values both rise, else 0
'   ConversionTableEntry_Index / _LengthUnit / _Length / _ConversionUnit / _Conversion
'                              one pair written in one command with its index (0 for the first
'                              pair): stores it as pair index + 1, as writing that pair does
'   ConversionWet_*            the wet calibration: a command carrying the adjusted unit and value
'                              adds a pair of the device's current Level (in ConversionLengthUnit)
'                              and that value as the next pair, and answers the pair's index (0 for
'                              the first pair), the sensor unit and value and the adjusted ones
' The device starts with the table its initial values hold.
Imports System.Globalization

''' <summary>The device's conversion table and its wet calibration.</summary>
Public Class DeviceConversionTable
    Implements IDeviceBehaviour

#Region "Constants"

    Private Const ITEM_TYPE As String = "ConversionTableType"
    Private Const ITEM_COUNT As String = "ConversionTableCount"
    Private Const ITEM_VALID As String = "ConversionTableValid"
    Private Const ITEM_PAIR As String = "ConversionTablePair"
    Private Const PART_LENGTH_UNIT As String = "_LengthUnit"
    Private Const PART_LENGTH As String = "_Length"
    Private Const PART_CONVERSION_UNIT As String = "_ConversionUnit"
    Private Const PART_CONVERSION As String = "_Conversion"
    Private Const ITEM_ENTRY As String = "ConversionTableEntry"
    Private Const PART_INDEX As String = "_Index"

    Private Const ITEM_LENGTH_UNIT As String = "ConversionLengthUnit"
    Private Const ITEM_LEVEL As String = "Level"
    Private Const ITEM_WET_INDEX As String = "ConversionWet_Index"
    Private Const ITEM_WET_SENSOR_UNIT As String = "ConversionWet_SensorUnit"
    Private Const ITEM_WET_SENSOR_VALUE As String = "ConversionWet_SensorValue"
    Private Const ITEM_WET_ADJUSTED_UNIT As String = "ConversionWet_AdjustedUnit"
    Private Const ITEM_WET_ADJUSTED_VALUE As String = "ConversionWet_AdjustedValue"

    Private Const MAX_PAIRS As Integer = 50

#End Region

    ''' <summary>One pair of the table as the device keeps it.</summary>
    Public Class Pair
        Public LengthUnit As String
        Public Length As Double
        Public ConversionUnit As String
        Public Conversion As Double
    End Class

    Private ReadOnly m_Pairs As New List(Of Pair)
    Private m_Type As String = "0"

    ''' <summary>The device starts with the table its values hold (type, count and the pairs up to the count).</summary>
    Public Sub New(ByVal a_Device As DeviceStandIn)
        If a_Device.HasItem(ITEM_TYPE) Then
            m_Type = a_Device.Item(ITEM_TYPE)
        End If
        Dim l_Count As Integer = CInt(Math.Min(a_Device.Number(ITEM_COUNT), MAX_PAIRS))
        For k As Integer = 1 To l_Count
            Dim l_Name As String = ITEM_PAIR & k.ToString(CultureInfo.InvariantCulture)
            m_Pairs.Add(New Pair With {.LengthUnit = If(a_Device.Item(l_Name & PART_LENGTH_UNIT), "0"), .Length = a_Device.Number(l_Name & PART_LENGTH),
                                       .ConversionUnit = If(a_Device.Item(l_Name & PART_CONVERSION_UNIT), "0"), .Conversion = a_Device.Number(l_Name & PART_CONVERSION)})
        Next
    End Sub

#Region "Public methods"

    ''' <summary>The table's type code.</summary>
    Public ReadOnly Property TableType As Integer
        Get
            SyncLock m_Pairs
                Return CInt(m_Type)
            End SyncLock
        End Get
    End Property

    ''' <summary>The table's pairs, in order.</summary>
    Public Function Pairs() As Pair()
        SyncLock m_Pairs
            Return m_Pairs.ToArray()
        End SyncLock
    End Function

    ''' <summary>The pairs as "length/conversion" texts, in order (e.g. "0/0", "1/100").</summary>
    Public Function PairTexts() As String()
        Return Pairs().Select(Function(p) p.Length.ToString(CultureInfo.InvariantCulture) & "/" & p.Conversion.ToString(CultureInfo.InvariantCulture)).ToArray()
    End Function

    ''' <summary>Makes the table a new one of a type with these pairs, as if written to the device.</summary>
    Public Sub SetTable(ByVal a_Type As Integer, ByVal a_LengthUnit As Integer, ByVal a_ConversionUnit As Integer, ByVal ParamArray a_Values As Double())
        SyncLock m_Pairs
            m_Type = a_Type.ToString(CultureInfo.InvariantCulture)
            m_Pairs.Clear()
            For i As Integer = 0 To a_Values.Length - 2 Step 2
                m_Pairs.Add(New Pair With {.LengthUnit = a_LengthUnit.ToString(CultureInfo.InvariantCulture), .Length = a_Values(i),
                                           .ConversionUnit = a_ConversionUnit.ToString(CultureInfo.InvariantCulture), .Conversion = a_Values(i + 1)})
            Next
        End SyncLock
    End Sub

    ''' <summary>True when the table holds two or more pairs that rise in both values.</summary>
    Private Function IsValid() As Boolean
        SyncLock m_Pairs
            If m_Pairs.Count < 2 Then
                Return False
            End If
            For i As Integer = 1 To m_Pairs.Count - 1
                If m_Pairs(i).Length <= m_Pairs(i - 1).Length OrElse m_Pairs(i).Conversion <= m_Pairs(i - 1).Conversion Then
                    Return False
                End If
            Next
            Return True
        End SyncLock
    End Function

#End Region

#Region "IDeviceBehaviour"

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
        For i As Integer = 0 To a_Items.Length - 1
            Dim l_Item As String = a_Items(i)
            Dim l_Value As String = If(i < a_Values.Length, a_Values(i), "")
            If l_Item.Equals(ITEM_TYPE, StringComparison.OrdinalIgnoreCase) Then
                SyncLock m_Pairs
                    m_Type = l_Value
                    m_Pairs.Clear()
                End SyncLock
            ElseIf l_Item.StartsWith(ITEM_PAIR, StringComparison.OrdinalIgnoreCase) Then
                StorePairPart(l_Item, l_Value)
            ElseIf l_Item.Equals(ITEM_ENTRY & PART_INDEX, StringComparison.OrdinalIgnoreCase) Then
                StoreEntry(a_Device, l_Value)
            ElseIf l_Item.Equals(ITEM_WET_ADJUSTED_VALUE, StringComparison.OrdinalIgnoreCase) Then
                AddWetPoint(a_Device)
            End If
        Next
    End Sub

    ''' <summary>Puts the table's current state into the item before it is answered.</summary>
    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        SyncLock m_Pairs
            If a_Item.Equals(ITEM_TYPE, StringComparison.OrdinalIgnoreCase) Then
                a_Device.Item(a_Item) = m_Type
            ElseIf a_Item.Equals(ITEM_COUNT, StringComparison.OrdinalIgnoreCase) Then
                a_Device.Item(a_Item) = m_Pairs.Count.ToString(CultureInfo.InvariantCulture)
            ElseIf a_Item.Equals(ITEM_VALID, StringComparison.OrdinalIgnoreCase) Then
                a_Device.Item(a_Item) = If(IsValid(), "1", "0")
            ElseIf a_Item.StartsWith(ITEM_PAIR, StringComparison.OrdinalIgnoreCase) Then
                Dim l_Index As Integer
                Dim l_Part As String = Nothing
                If ParsePairItem(a_Item, l_Index, l_Part) Then
                    Dim l_Pair As Pair = If(l_Index <= m_Pairs.Count, m_Pairs(l_Index - 1), New Pair With {.LengthUnit = "0", .ConversionUnit = "0"})
                    a_Device.Item(a_Item) = PartValue(l_Pair, l_Part)
                End If
            End If
        End SyncLock
        Return 0
    End Function

#End Region

#Region "Private methods"

    ''' <summary>"ConversionTablePair3_Length" gives 3 and "_Length".</summary>
    Private Shared Function ParsePairItem(ByVal a_Item As String, ByRef a_Index As Integer, ByRef a_Part As String) As Boolean
        Dim l_Rest As String = a_Item.Substring(ITEM_PAIR.Length)
        Dim l_Underscore As Integer = l_Rest.IndexOf("_"c)
        If l_Underscore <= 0 OrElse Not Integer.TryParse(l_Rest.Substring(0, l_Underscore), a_Index) Then
            Return False
        End If
        a_Part = l_Rest.Substring(l_Underscore)
        Return a_Index >= 1 AndAlso a_Index <= MAX_PAIRS
    End Function

    Private Shared Function PartValue(ByVal a_Pair As Pair, ByVal a_Part As String) As String
        Select Case a_Part.ToLowerInvariant()
            Case PART_LENGTH_UNIT.ToLowerInvariant() : Return a_Pair.LengthUnit
            Case PART_LENGTH.ToLowerInvariant() : Return a_Pair.Length.ToString(CultureInfo.InvariantCulture)
            Case PART_CONVERSION_UNIT.ToLowerInvariant() : Return a_Pair.ConversionUnit
            Case Else : Return a_Pair.Conversion.ToString(CultureInfo.InvariantCulture)
        End Select
    End Function

    ''' <summary>Stores one value of pair k; a pair right after the last one starts a new pair.</summary>
    Private Sub StorePairPart(ByVal a_Item As String, ByVal a_Value As String)
        Dim l_Index As Integer
        Dim l_Part As String = Nothing
        If Not ParsePairItem(a_Item, l_Index, l_Part) Then
            Return
        End If
        SyncLock m_Pairs
            If l_Index > m_Pairs.Count + 1 Then
                Return
            End If
            If l_Index = m_Pairs.Count + 1 Then
                m_Pairs.Add(New Pair With {.LengthUnit = "0", .ConversionUnit = "0"})
            End If
            Dim l_Pair As Pair = m_Pairs(l_Index - 1)
            Select Case l_Part.ToLowerInvariant()
                Case PART_LENGTH_UNIT.ToLowerInvariant() : l_Pair.LengthUnit = a_Value
                Case PART_LENGTH.ToLowerInvariant() : l_Pair.Length = DeviceStandIn.ToNumber(a_Value)
                Case PART_CONVERSION_UNIT.ToLowerInvariant() : l_Pair.ConversionUnit = a_Value
                Case PART_CONVERSION.ToLowerInvariant() : l_Pair.Conversion = DeviceStandIn.ToNumber(a_Value)
            End Select
        End SyncLock
    End Sub

    ''' <summary>The pair of an entry write: the entry's four values (written in the same command) become pair index + 1.</summary>
    Private Sub StoreEntry(ByVal a_Device As DeviceStandIn, ByVal a_Index As String)
        Dim l_Name As String = ITEM_PAIR & (CInt(DeviceStandIn.ToNumber(a_Index)) + 1).ToString(CultureInfo.InvariantCulture)
        For Each l_Part As String In {PART_LENGTH_UNIT, PART_LENGTH, PART_CONVERSION_UNIT, PART_CONVERSION}
            StorePairPart(l_Name & l_Part, If(a_Device.Item(ITEM_ENTRY & l_Part), "0"))
        Next
    End Sub

    ''' <summary>The wet calibration: the current level and the value written become the next pair.</summary>
    Private Sub AddWetPoint(ByVal a_Device As DeviceStandIn)
        Dim l_LengthUnit As String = If(a_Device.Item(ITEM_LENGTH_UNIT), "0")
        Dim l_Level As Double = a_Device.Number(ITEM_LEVEL)
        Dim l_Pair As New Pair With {.LengthUnit = l_LengthUnit, .Length = l_Level,
                                     .ConversionUnit = a_Device.Item(ITEM_WET_ADJUSTED_UNIT), .Conversion = a_Device.Number(ITEM_WET_ADJUSTED_VALUE)}
        Dim l_Index As Integer
        SyncLock m_Pairs
            l_Index = m_Pairs.Count
            m_Pairs.Add(l_Pair)
        End SyncLock
        a_Device.Item(ITEM_WET_INDEX) = l_Index.ToString(CultureInfo.InvariantCulture)
        a_Device.Item(ITEM_WET_SENSOR_UNIT) = l_LengthUnit
        a_Device.Item(ITEM_WET_SENSOR_VALUE) = l_Level.ToString(CultureInfo.InvariantCulture)
    End Sub

#End Region

End Class
