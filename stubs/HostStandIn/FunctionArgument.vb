' Host stand-in: the host's argument object (IKS.DTM.PrivateFunctions.IFunctionArgument).
' It keeps one value as text and converts between Value, IntValue, DoubleValue and DisplayValue.
Imports System.Globalization

Public Class FunctionArgument
    Implements IFunctionArgument

    Private m_Value As String
    Private ReadOnly m_Data As HostData

    ''' <summary>A literal argument: a value with no communication item (empty, not Nothing: the code looks its item up as a key).</summary>
    Public Sub New(ByVal a_Value As String)
        m_Value = a_Value
        CommunicationItem = ""
    End Sub

    Public Sub New(ByVal a_Parameter As HostData.Parameter, ByVal a_Data As HostData)
        m_Value = a_Parameter.Value
        ID = a_Parameter.ID
        Name = a_Parameter.Name
        CommunicationItem = a_Parameter.CommunicationItem
        Unit = a_Parameter.Unit
        Edit = a_Parameter.Edit
        ParameterFlags = a_Parameter.Flags
        DefaultValue = a_Parameter.Value
        HelpID = a_Parameter.ID
        m_Data = a_Data
    End Sub

    Public Property Value As String Implements IFunctionArgument.Value
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
        End Set
    End Property

    ''' <summary>The value as a number; text with a comma as decimal separator is read too.</summary>
    Public Shared Function ToDouble(ByVal a_Text As String) As Double
        Dim l_Result As Double
        If a_Text Is Nothing Then
            Return 0
        End If
        Dim l_Text As String = a_Text.Trim()
        If l_Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            Return Convert.ToInt64(l_Text.Substring(2), 16)
        End If
        If Double.TryParse(l_Text, NumberStyles.Float, CultureInfo.InvariantCulture, l_Result) Then
            Return l_Result
        End If
        If Double.TryParse(l_Text.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, l_Result) Then
            Return l_Result
        End If
        Return 0
    End Function

    ''' <summary>The value as a 32-bit integer: an unsigned word past Integer.MaxValue comes back with the same bits.</summary>
    Public Property IntValue As Integer Implements IFunctionArgument.IntValue
        Get
            Return CInt(CLng(Math.Round(ToDouble(m_Value))) << 32 >> 32)
        End Get
        Set(ByVal value As Integer)
            m_Value = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DoubleValue As Double Implements IFunctionArgument.DoubleValue
        Get
            Return ToDouble(m_Value)
        End Get
        Set(ByVal value As Double)
            m_Value = value.ToString("R", CultureInfo.InvariantCulture)
        End Set
    End Property

    Public ReadOnly Property CommunicationItem As String Implements IFunctionArgument.CommunicationItem
    Public ReadOnly Property ID As String Implements IFunctionArgument.ID
    Public ReadOnly Property Name As String Implements IFunctionArgument.Name
    Public ReadOnly Property Unit As String Implements IFunctionArgument.Unit
    Public ReadOnly Property HelpID As String Implements IFunctionArgument.HelpID
    Public ReadOnly Property Edit As String Implements IFunctionArgument.Edit
    Public ReadOnly Property DefaultValue As String Implements IFunctionArgument.DefaultValue
    Public ReadOnly Property ParameterFlags As Integer Implements IFunctionArgument.ParameterFlags

    ''' <summary>The enumeration text of the value when the argument has a value table, else the value.</summary>
    Public ReadOnly Property DisplayValue As String Implements IFunctionArgument.DisplayValue
        Get
            Dim l_Table As String(,) = GetTable()
            If l_Table IsNot Nothing Then
                For i As Integer = 1 To l_Table.GetLength(0) - 1
                    If ToDouble(HostData.Cell(l_Table, i, "Value")) = ToDouble(m_Value) Then
                        Return HostData.Cell(l_Table, i, "Name")
                    End If
                Next
            End If
            Return m_Value
        End Get
    End Property

    ''' <summary>The enumeration texts of the value table.</summary>
    Public ReadOnly Property RawDisplayList As String() Implements IFunctionArgument.RawDisplayList
        Get
            Dim l_Table As String(,) = GetTable()
            If l_Table Is Nothing Then
                Return New String() {}
            End If
            Dim l_List As New List(Of String)
            For i As Integer = 1 To l_Table.GetLength(0) - 1
                l_List.Add(HostData.Cell(l_Table, i, "Name"))
            Next
            Return l_List.ToArray()
        End Get
    End Property

    Private Function GetTable() As String(,)
        If m_Data Is Nothing OrElse String.IsNullOrEmpty(Edit) Then
            Return Nothing
        End If
        Return m_Data.GetTable(Edit)
    End Function

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(ID) Then
            Return """" & m_Value & """"
        End If
        Return ID & " " & Name & " = " & m_Value
    End Function

End Class
