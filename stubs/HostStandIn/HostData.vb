' Host stand-in: the one plain data file of the host stand-in (Data/HostData.txt): the device's
' parameters, the host's value and unit tables, the device's initial values, and per entry point the
' arguments in the order the code reads them.
'
' Format (a line starting with # is a comment):
'   [Parameters]              ID | Name | CommunicationItem | Unit | Edit (value table) | Value | Flags
'   [Table <name>]            first line the column names, then one row a line, cells split by ;
'   [Device]                  <communication item>=<value>   (items not given start from their parameter's Value)
'   [Job <EntryPoint>]        one argument a line: @<ID> a parameter, anything else literal text;
'   [Job <EntryPoint>#<variant>]   another argument list for the same entry point
Imports System.IO

Public Class HostData

    Public Class Parameter
        Public ID As String
        Public Name As String
        Public CommunicationItem As String
        Public Unit As String
        Public Edit As String
        Public Value As String
        Public Flags As Integer
    End Class

    Public ReadOnly Parameters As New Dictionary(Of String, Parameter)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Tables As New Dictionary(Of String, String(,))(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly DeviceValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Jobs As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Shared Function Load(ByVal a_Path As String) As HostData
        Dim l_Data As New HostData()
        Dim l_Section As String = ""
        Dim l_Rows As List(Of String()) = Nothing
        Dim l_TableName As String = Nothing
        For Each l_RawLine As String In File.ReadAllLines(a_Path)
            Dim l_Line As String = l_RawLine.TrimEnd()
            If l_Line.TrimStart().StartsWith("#") OrElse l_Line.Trim() = "" Then
                Continue For
            End If
            If l_Line.StartsWith("[") AndAlso l_Line.EndsWith("]") Then
                l_Data.EndTable(l_TableName, l_Rows)
                l_TableName = Nothing
                l_Section = l_Line.Substring(1, l_Line.Length - 2).Trim()
                If l_Section.StartsWith("Table ", StringComparison.OrdinalIgnoreCase) Then
                    l_TableName = l_Section.Substring(6).Trim()
                    l_Rows = New List(Of String())
                ElseIf l_Section.StartsWith("Job ", StringComparison.OrdinalIgnoreCase) Then
                    l_Data.Jobs(l_Section.Substring(4).Trim()) = New List(Of String)
                End If
                Continue For
            End If
            If l_TableName IsNot Nothing Then
                l_Rows.Add(l_Line.Split(";"c).Select(Function(c) c.Trim()).ToArray())
            ElseIf l_Section.Equals("Parameters", StringComparison.OrdinalIgnoreCase) Then
                Dim l_Cells As String() = l_Line.Split("|"c).Select(Function(c) c.Trim()).ToArray()
                Dim l_Par As New Parameter With {.ID = l_Cells(0), .Name = Cell(l_Cells, 1), .CommunicationItem = Cell(l_Cells, 2),
                                                 .Unit = Cell(l_Cells, 3), .Edit = Cell(l_Cells, 4), .Value = Cell(l_Cells, 5),
                                                 .Flags = If(Cell(l_Cells, 6) = "", 1, CInt(Cell(l_Cells, 6)))}
                l_Data.Parameters(l_Par.ID) = l_Par
            ElseIf l_Section.Equals("Device", StringComparison.OrdinalIgnoreCase) Then
                Dim l_Pos As Integer = l_Line.IndexOf("="c)
                l_Data.DeviceValues(l_Line.Substring(0, l_Pos).Trim()) = l_Line.Substring(l_Pos + 1).Trim()
            ElseIf l_Section.StartsWith("Job ", StringComparison.OrdinalIgnoreCase) Then
                l_Data.Jobs(l_Section.Substring(4).Trim()).Add(l_Line.Trim())
            End If
        Next
        l_Data.EndTable(l_TableName, l_Rows)
        Return l_Data
    End Function

    Private Shared Function Cell(ByVal a_Cells As String(), ByVal a_Index As Integer) As String
        Return If(a_Index < a_Cells.Length, a_Cells(a_Index), "")
    End Function

    Private Sub EndTable(ByVal a_Name As String, ByVal a_Rows As List(Of String()))
        If a_Name Is Nothing Then
            Return
        End If
        Dim l_Cols As Integer = a_Rows.Max(Function(r) r.Length)
        Dim l_Table(a_Rows.Count - 1, l_Cols - 1) As String
        For r As Integer = 0 To a_Rows.Count - 1
            For c As Integer = 0 To l_Cols - 1
                l_Table(r, c) = If(c < a_Rows(r).Length, a_Rows(r)(c), "")
            Next
        Next
        Tables(a_Name) = l_Table
    End Sub

    ''' <summary>A table by name, or Nothing.</summary>
    Public Function GetTable(ByVal a_Name As String) As String(,)
        Dim l_Table As String(,) = Nothing
        If a_Name IsNot Nothing AndAlso Tables.TryGetValue(a_Name, l_Table) Then
            Return l_Table
        End If
        Return Nothing
    End Function

    ''' <summary>The cell of a row in the column of that name (row 0 holds the names), or "".</summary>
    Public Shared Function Cell(ByVal a_Table As String(,), ByVal a_Row As Integer, ByVal a_Column As String) As String
        For c As Integer = 0 To a_Table.GetLength(1) - 1
            If String.Equals(a_Table(0, c), a_Column, StringComparison.OrdinalIgnoreCase) Then
                Return a_Table(a_Row, c)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The arguments of a job: one object per parameter ID (the same object where an ID comes twice),
    ''' literal text as it stands.
    ''' </summary>
    Public Function BuildArguments(ByVal a_Job As String, ByVal a_ByID As Dictionary(Of String, FunctionArgument)) As FunctionArgument()
        If Not Jobs.ContainsKey(a_Job) Then
            Throw New ArgumentException("The host data has no argument list for " & a_Job)
        End If
        Dim l_Args As New List(Of FunctionArgument)
        For Each l_Entry As String In Jobs(a_Job)
            If l_Entry.StartsWith("@") Then
                l_Args.Add(GetParameter(l_Entry.Substring(1).Trim(), a_ByID))
            Else
                l_Args.Add(New FunctionArgument(If(l_Entry.StartsWith("\"), l_Entry.Substring(1), l_Entry)))
            End If
        Next
        Return l_Args.ToArray()
    End Function

    ''' <summary>The argument object of a parameter, made once per run.</summary>
    Public Function GetParameter(ByVal a_ID As String, ByVal a_ByID As Dictionary(Of String, FunctionArgument)) As FunctionArgument
        If Not a_ByID.ContainsKey(a_ID) Then
            If Not Parameters.ContainsKey(a_ID) Then
                Throw New ArgumentException("The host data has no parameter " & a_ID)
            End If
            a_ByID(a_ID) = New FunctionArgument(Parameters(a_ID), Me)
        End If
        Return a_ByID(a_ID)
    End Function

End Class
