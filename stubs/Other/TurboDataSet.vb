' Stand-in for SAMSON.TurboDataSet (outside data library that can't be had here): a set of named
' tables read from an XML data file (System.Data.DataSet underneath), and their cells as text.
Namespace Global.SAMSON.TurboDataSet

    ''' <summary>A set of named tables read from an XML file.</summary>
    Public Class CTurboDataSet

        Private m_DataSet As New DataSet()

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reads the tables of the XML file. A file that is missing or can't be read throws (the
        ''' exception of the read). "\" and "/" in the path both work as separators.
        ''' </summary>
        Public Sub readXml(ByVal a_Path As String)
            Dim l_Path As String = a_Path.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
            Dim l_DataSet As New DataSet()
            l_DataSet.ReadXml(l_Path)
            m_DataSet = l_DataSet
        End Sub

        ''' <summary>The table of that name, or Nothing when the file has none.</summary>
        Public Function getTable(ByVal a_Name As String) As CTurboDataTable
            If Not m_DataSet.Tables.Contains(a_Name) Then
                Return Nothing
            End If
            Return New CTurboDataTable(m_DataSet.Tables(a_Name))
        End Function

    End Class

    ''' <summary>One table: rows and named columns, cells as text.</summary>
    Public Class CTurboDataTable

        Private m_Table As DataTable

        Friend Sub New(ByVal a_Table As DataTable)
            m_Table = a_Table
        End Sub

        Public ReadOnly Property getRowCount() As Integer
            Get
                Return m_Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property getColumnCount() As Integer
            Get
                Return m_Table.Columns.Count
            End Get
        End Property

        Public Function getColumnName(ByVal a_Index As Integer) As String
            Return m_Table.Columns(a_Index).ColumnName
        End Function

        ''' <summary>The cell as text; an empty cell gives "". An unknown column or row throws.</summary>
        Public Function getItem(ByVal a_ColumnName As String, ByVal a_Row As Integer) As String
            Dim l_Value As Object = m_Table.Rows(a_Row)(a_ColumnName)
            If l_Value Is Nothing OrElse TypeOf l_Value Is DBNull Then
                Return ""
            End If
            Return CStr(l_Value)
        End Function

    End Class

End Namespace

' The same data library under its other namespace name: CViewCurrentOutputSettings keeps a field
' of this type (unused).
Namespace Global.IXRIRIO.TurboDataSet

    ''' <summary>A table of the data library (see SAMSON.TurboDataSet.CTurboDataTable).</summary>
    Public Class CTurboDataTable
        Inherits Global.SAMSON.TurboDataSet.CTurboDataTable

        Friend Sub New(ByVal a_Table As DataTable)
            MyBase.New(a_Table)
        End Sub

    End Class

End Namespace
