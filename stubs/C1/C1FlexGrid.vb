' Stand-in for the C1.Win.C1FlexGrid grid control (outside code that can't be had here).
' An editable grid on WinForms' DataGridView. Row 0 is the fixed header row (the DataGridView's
' column headers, holding the column captions); data rows 1..n are the DataGridView's rows 0..n-1.
' Cell values live in the grid's own store, so Item returns exactly what was written (Nothing
' for an empty cell) and a user edit stores the text entered.

Namespace Global.C1.Win.C1FlexGrid

    Public Enum AllowResizingEnum
        None
        Both
    End Enum

    Public Enum AllowSortingEnum
        None
        Free
    End Enum

    ''' <summary>A cell position, as passed with AfterEdit.</summary>
    Public Class RowColEventArgs
        Inherits EventArgs

        Private ReadOnly m_Row As Integer
        Private ReadOnly m_Col As Integer

        Public Sub New(ByVal a_Row As Integer, ByVal a_Col As Integer)
            m_Row = a_Row
            m_Col = a_Col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return m_Row
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Return m_Col
            End Get
        End Property
    End Class

    ''' <summary>Raised before a user edit is stored; Cancel keeps the editor open.</summary>
    Public Class ValidateEditEventArgs
        Inherits RowColEventArgs

        Public Cancel As Boolean = False

        Public Sub New(ByVal a_Row As Integer, ByVal a_Col As Integer)
            MyBase.New(a_Row, a_Col)
        End Sub
    End Class

    ''' <summary>Raised after the current cell changed.</summary>
    Public Class RangeEventArgs
        Inherits EventArgs
    End Class

    Public Class CellStyle
        Private ReadOnly m_Column As DataGridViewColumn

        Friend Sub New(ByVal a_Column As DataGridViewColumn)
            m_Column = a_Column
        End Sub

        Public Property BackColor() As Color
            Get
                Return m_Column.DefaultCellStyle.BackColor
            End Get
            Set(ByVal value As Color)
                m_Column.DefaultCellStyle.BackColor = value
            End Set
        End Property
    End Class

    Public Class Column
        Private ReadOnly m_Column As DataGridViewColumn

        Friend Sub New(ByVal a_Column As DataGridViewColumn)
            m_Column = a_Column
        End Sub

        ''' <summary>The header text, shown in the fixed row.</summary>
        Public Property Caption() As String
            Get
                Return m_Column.HeaderText
            End Get
            Set(ByVal value As String)
                m_Column.HeaderText = value
            End Set
        End Property

        Public ReadOnly Property StyleDisplay() As CellStyle
            Get
                Return New CellStyle(m_Column)
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly m_Owner As C1FlexGrid

        Friend Sub New(ByVal a_Owner As C1FlexGrid)
            m_Owner = a_Owner
        End Sub

        Default Public ReadOnly Property Item(ByVal a_Index As Integer) As Column
            Get
                Return New Column(m_Owner.View.Columns(a_Index))
            End Get
        End Property
    End Class

    ''' <summary>The rows; Count includes the fixed header row.</summary>
    Public Class RowCollection
        Private ReadOnly m_Owner As C1FlexGrid

        Friend Sub New(ByVal a_Owner As C1FlexGrid)
            m_Owner = a_Owner
        End Sub

        Public Property Count() As Integer
            Get
                Return m_Owner.DataRows.Count + Fixed
            End Get
            Set(ByVal value As Integer)
                m_Owner.SetDataRowCount(value - Fixed)
            End Set
        End Property

        ''' <summary>Number of fixed (header) rows at the top.</summary>
        Public ReadOnly Property Fixed() As Integer
            Get
                Return C1FlexGrid.FIXED_ROWS
            End Get
        End Property

        ''' <summary>Row height in pixels.</summary>
        Public Property DefaultSize() As Integer
            Get
                Return m_Owner.DefaultRowSize
            End Get
            Set(ByVal value As Integer)
                m_Owner.SetRowHeight(value)
            End Set
        End Property

        ''' <summary>Appends an empty row.</summary>
        Public Sub Add()
            m_Owner.SetDataRowCount(m_Owner.DataRows.Count + 1)
        End Sub

        ''' <summary>Removes a_Count rows from grid row a_Start on (a_Start counts the fixed row).</summary>
        Public Sub RemoveRange(ByVal a_Start As Integer, ByVal a_Count As Integer)
            m_Owner.RemoveDataRows(a_Start - Fixed, a_Count)
        End Sub
    End Class

    Public Class C1FlexGrid
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Friend Const FIXED_ROWS As Integer = 1
        Private Const DEFAULT_COLUMNS As Integer = 3

        Private WithEvents m_View As DataGridView
        Private ReadOnly m_DataRows As New List(Of Object())
        Private ReadOnly m_Rows As RowCollection
        Private ReadOnly m_Cols As ColumnCollection
        Private m_AllowResizing As AllowResizingEnum = AllowResizingEnum.Both
        Private m_AllowSorting As AllowSortingEnum = AllowSortingEnum.Free
        Private m_ExtendLastCol As Boolean = False
        Private m_ColumnInfo As String = ""
        Private m_DefaultRowSize As Integer
        Private m_StyleInfo As String = ""
        ' The edit in progress: set when ValidateEdit passed, holds the editor text to store.
        Private m_EditValidated As Boolean = False
        Private m_EditText As String = Nothing
        ' The position last reported by AfterRowColChange.
        Private m_LastRow As Integer = -1
        Private m_LastCol As Integer = -1

        ''' <summary>Raised before a user edit is stored; Editor.Text holds the text entered.</summary>
        Public Event ValidateEdit(ByVal sender As Object, ByVal e As ValidateEditEventArgs)
        ''' <summary>Raised after a user edit was stored.</summary>
        Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        ''' <summary>Raised after the current cell changed.</summary>
        Public Event AfterRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)

        Public Sub New()
            MyBase.New()
            m_Rows = New RowCollection(Me)
            m_Cols = New ColumnCollection(Me)
            m_View = New DataGridView()
            With m_View
                .Dock = DockStyle.Fill
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .RowHeadersVisible = False
                .ColumnHeadersVisible = True
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .MultiSelect = False
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                .BackgroundColor = SystemColors.Window
            End With
            SetColumnCount(DEFAULT_COLUMNS)
            SetRowHeight(m_View.RowTemplate.Height)
            Controls.Add(m_View)
        End Sub

        Friend ReadOnly Property View() As DataGridView
            Get
                Return m_View
            End Get
        End Property

        Friend ReadOnly Property DataRows() As List(Of Object())
            Get
                Return m_DataRows
            End Get
        End Property

#Region "Designer settings"
        Public Property AllowResizing() As AllowResizingEnum
            Get
                Return m_AllowResizing
            End Get
            Set(ByVal value As AllowResizingEnum)
                m_AllowResizing = value
                m_View.AllowUserToResizeColumns = (value <> AllowResizingEnum.None)
                m_View.AllowUserToResizeRows = (value <> AllowResizingEnum.None)
            End Set
        End Property

        Public Property AllowSorting() As AllowSortingEnum
            Get
                Return m_AllowSorting
            End Get
            Set(ByVal value As AllowSortingEnum)
                m_AllowSorting = value
                For Each l_Column As DataGridViewColumn In m_View.Columns
                    l_Column.SortMode = SortModeFor(value)
                Next
            End Set
        End Property

        Private Shared Function SortModeFor(ByVal a_Sorting As AllowSortingEnum) As DataGridViewColumnSortMode
            If a_Sorting = AllowSortingEnum.None Then Return DataGridViewColumnSortMode.NotSortable
            Return DataGridViewColumnSortMode.Automatic
        End Function

        ''' <summary>The last column fills the remaining width.</summary>
        Public Property ExtendLastCol() As Boolean
            Get
                Return m_ExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                m_ExtendLastCol = value
                ApplyExtendLastCol()
            End Set
        End Property

        Private Sub ApplyExtendLastCol()
            For i As Integer = 0 To m_View.Columns.Count - 1
                Dim l_Fill As Boolean = m_ExtendLastCol AndAlso i = m_View.Columns.Count - 1
                m_View.Columns(i).AutoSizeMode = CType(IIf(l_Fill, DataGridViewAutoSizeColumnMode.Fill, DataGridViewAutoSizeColumnMode.NotSet), DataGridViewAutoSizeColumnMode)
            Next
        End Sub

        ''' <summary>The saved column layout. Accepted and kept; the grid has three columns by default.</summary>
        Public Property ColumnInfo() As String
            Get
                Return m_ColumnInfo
            End Get
            Set(ByVal value As String)
                m_ColumnInfo = value
            End Set
        End Property

        ''' <summary>The saved cell styles. Accepted and kept; the default styles apply.</summary>
        Public Property StyleInfo() As String
            Get
                Return m_StyleInfo
            End Get
            Set(ByVal value As String)
                m_StyleInfo = value
            End Set
        End Property

        Public Property ScrollBars() As System.Windows.Forms.ScrollBars
            Get
                Return m_View.ScrollBars
            End Get
            Set(ByVal value As System.Windows.Forms.ScrollBars)
                m_View.ScrollBars = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
#End Region

#Region "Rows, columns, cells"
        Public ReadOnly Property Rows() As RowCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return m_Cols
            End Get
        End Property

        ''' <summary>
        ''' The cell value. Row 0 is the fixed row: its cells are the column captions. An empty
        ''' cell is Nothing.
        ''' </summary>
        Default Public Property Item(ByVal a_Row As Integer, ByVal a_Col As Integer) As Object
            Get
                If a_Row < FIXED_ROWS Then Return m_Cols(a_Col).Caption
                Return m_DataRows(a_Row - FIXED_ROWS)(a_Col)
            End Get
            Set(ByVal value As Object)
                If a_Row < FIXED_ROWS Then
                    m_Cols(a_Col).Caption = CStr(value)
                    Return
                End If
                m_DataRows(a_Row - FIXED_ROWS)(a_Col) = value
                ShowCell(a_Row - FIXED_ROWS, a_Col)
            End Set
        End Property

        ''' <summary>The current row (grid row, counting the fixed row), or -1.</summary>
        Public ReadOnly Property Row() As Integer
            Get
                If m_View.CurrentCell Is Nothing Then Return -1
                Return m_View.CurrentCell.RowIndex + FIXED_ROWS
            End Get
        End Property

        ''' <summary>The current column, or -1.</summary>
        Public ReadOnly Property Col() As Integer
            Get
                If m_View.CurrentCell Is Nothing Then Return -1
                Return m_View.CurrentCell.ColumnIndex
            End Get
        End Property

        ''' <summary>The active cell editor while a cell is being edited, else Nothing.</summary>
        Public ReadOnly Property Editor() As Control
            Get
                Return m_View.EditingControl
            End Get
        End Property

        ''' <summary>Puts the stored value of a data cell into the view, unless that cell is being edited.</summary>
        Private Sub ShowCell(ByVal a_DataRow As Integer, ByVal a_Col As Integer)
            If a_DataRow >= m_View.Rows.Count OrElse a_Col >= m_View.Columns.Count Then Return
            Dim l_Cell As DataGridViewCell = m_View.Rows(a_DataRow).Cells(a_Col)
            If l_Cell.IsInEditMode Then Return
            l_Cell.Value = m_DataRows(a_DataRow)(a_Col)
        End Sub

        Private Sub SetColumnCount(ByVal a_Count As Integer)
            While m_View.Columns.Count < a_Count
                Dim l_Column As New DataGridViewTextBoxColumn()
                l_Column.SortMode = SortModeFor(m_AllowSorting)
                ' An emptied cell reads back as Nothing, not DBNull.
                l_Column.DefaultCellStyle.DataSourceNullValue = Nothing
                m_View.Columns.Add(l_Column)
            End While
            ApplyExtendLastCol()
        End Sub

        Friend Sub SetDataRowCount(ByVal a_Count As Integer)
            a_Count = Math.Max(0, a_Count)
            If a_Count < m_DataRows.Count Then
                RemoveDataRows(a_Count, m_DataRows.Count - a_Count)
                Return
            End If
            Dim l_First As Integer = m_DataRows.Count
            While m_DataRows.Count < a_Count
                m_DataRows.Add(New Object(m_View.Columns.Count - 1) {})
            End While
            If a_Count > l_First Then m_View.Rows.Add(a_Count - l_First)
        End Sub

        Friend Sub RemoveDataRows(ByVal a_Start As Integer, ByVal a_Count As Integer)
            m_DataRows.RemoveRange(a_Start, a_Count)
            For i As Integer = 1 To a_Count
                m_View.Rows.RemoveAt(a_Start)
            Next
        End Sub

        Friend ReadOnly Property DefaultRowSize() As Integer
            Get
                Return m_DefaultRowSize
            End Get
        End Property

        ''' <summary>
        ''' Sets the row height. Rows are drawn at least as high as the font needs, so the text
        ''' stays readable where the font is larger than the height was chosen for.
        ''' </summary>
        Friend Sub SetRowHeight(ByVal a_Height As Integer)
            m_DefaultRowSize = a_Height
            Dim l_Height As Integer = Math.Max(a_Height, Font.Height + 5)
            m_View.RowTemplate.Height = l_Height
            For Each l_Row As DataGridViewRow In m_View.Rows
                l_Row.Height = l_Height
            Next
            ' The fixed row as high as the others.
            m_View.ColumnHeadersHeight = l_Height
        End Sub
#End Region

#Region "User edits"
        Private Sub m_View_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles m_View.CellValidating
            If Not m_View.IsCurrentCellInEditMode Then Return
            Dim l_Args As New ValidateEditEventArgs(e.RowIndex + FIXED_ROWS, e.ColumnIndex)
            RaiseEvent ValidateEdit(Me, l_Args)
            If l_Args.Cancel Then
                e.Cancel = True
                Return
            End If
            ' The handler may have changed or cleared the editor text: that is what gets stored.
            m_EditValidated = True
            If Editor IsNot Nothing Then m_EditText = Editor.Text Else m_EditText = CStr(e.FormattedValue)
        End Sub

        Private Sub m_View_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_View.CellEndEdit
            If Not m_EditValidated Then
                ' Edit cancelled: show the stored value again.
                ShowCell(e.RowIndex, e.ColumnIndex)
                Return
            End If
            m_EditValidated = False
            Dim l_Value As Object = Nothing
            If Not String.IsNullOrEmpty(m_EditText) Then l_Value = m_EditText
            m_EditText = Nothing
            m_DataRows(e.RowIndex)(e.ColumnIndex) = l_Value
            ShowCell(e.RowIndex, e.ColumnIndex)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(e.RowIndex + FIXED_ROWS, e.ColumnIndex))
        End Sub

        Private Sub m_View_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_View.CurrentCellChanged
            ' Rows removed or added around the cursor can move the current cell object without
            ' changing its position; only a new position counts.
            If Row = m_LastRow AndAlso Col = m_LastCol Then Return
            m_LastRow = Row
            m_LastCol = Col
            RaiseEvent AfterRowColChange(Me, New RangeEventArgs())
        End Sub
#End Region

    End Class

End Namespace
