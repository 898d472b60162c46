' Stand-in for CommonCtrls.CErrorTrend (outside control library that can't be had here): the trend of
' diagnostic events. One row per event (label on the left), one column per recorded sample; a cell
' is filled in the colour of the event's NE 107 category while the event is active. A scroll bar
' moves through the samples when more are stored than shown; a position cursor marks one sample.
Namespace Global.CommonCtrls

    Public Class CErrorTrend
        Inherits UserControl

        ''' <summary>NE 107 category of an event.</summary>
        Public Enum TErrorType
            FAILURE
            FUNCTION_CHECK
            OUT_OF_SPECIFICATION
            MAINT_REQUIRED
            INFORMATION
        End Enum

        ''' <summary>One event row: its text and category.</summary>
        Public Structure TDiagnosisInformation
            Public Text As String
            Public ErrorType As TErrorType
        End Structure

        Private Const LABEL_COLUMN_WIDTH As Integer = 220
        Private Const TIME_AXIS_HEIGHT As Integer = 20
        Private Const MIN_CELL_WIDTH As Integer = 3

        Private m_Diagnosis() As TDiagnosisInformation
        Private m_Labels() As String
        Private ReadOnly m_TimeStamps As New List(Of Date)
        Private ReadOnly m_Flags As New List(Of Boolean())
        Private m_NoOfVisibleValues As Integer = -1
        Private m_FirstVisible As Integer = 0
        Private m_Cursor As Integer = -1

        Private WithEvents m_ScrollBar As HScrollBar

        Public Sub New(ByVal a_Diagnosis() As TDiagnosisInformation)
            m_Diagnosis = If(a_Diagnosis, New TDiagnosisInformation() {})
            ReDim m_Labels(m_Diagnosis.Length - 1)
            For i As Integer = 0 To m_Diagnosis.Length - 1
                m_Labels(i) = m_Diagnosis(i).Text
            Next
            Me.DoubleBuffered = True
            Me.BackColor = Color.White
            m_ScrollBar = New HScrollBar()
            m_ScrollBar.Dock = DockStyle.Bottom
            Me.Controls.Add(m_ScrollBar)
            UpdateScrollBar()
        End Sub

#Region "Data"

        ''' <summary>The texts of the rows, in row order (missing ones keep their text).</summary>
        Public Sub SetLabelTexts(ByVal a_Texts() As String)
            If a_Texts Is Nothing Then
                Return
            End If
            For i As Integer = 0 To Math.Min(a_Texts.Length, m_Labels.Length) - 1
                m_Labels(i) = a_Texts(i)
            Next
            Invalidate()
        End Sub

        ''' <summary>Appends a sample: per row, whether the event was active. a_Refresh: redraw now.</summary>
        Public Sub AddValues(ByVal a_TimeStamp As Date, ByVal a_Flags() As Boolean, ByVal a_Refresh As Boolean)
            Dim l_Flags(m_Diagnosis.Length - 1) As Boolean
            If a_Flags IsNot Nothing Then
                Array.Copy(a_Flags, l_Flags, Math.Min(a_Flags.Length, l_Flags.Length))
            End If
            m_TimeStamps.Add(a_TimeStamp)
            m_Flags.Add(l_Flags)
            If a_Refresh Then
                UpdateScrollBar()
                Invalidate()
            End If
        End Sub

        ''' <summary>Removes every sample.</summary>
        Public Sub Clear()
            m_TimeStamps.Clear()
            m_Flags.Clear()
            m_FirstVisible = 0
            m_Cursor = -1
            UpdateScrollBar()
            Invalidate()
        End Sub

        ''' <summary>Number of samples stored.</summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return m_Flags.Count
            End Get
        End Property

        ''' <summary>Samples shown at once; -1 (or less than 1) = all.</summary>
        Public Property NoOfVisibleValues() As Integer
            Get
                Return m_NoOfVisibleValues
            End Get
            Set(ByVal value As Integer)
                m_NoOfVisibleValues = value
                SetScale()
            End Set
        End Property

#End Region

#Region "Scale and cursor"

        ''' <summary>Fits the view to the samples: the last ones shown, the scroll bar set for the rest.</summary>
        Public Sub SetScale()
            m_FirstVisible = Math.Max(0, m_Flags.Count - VisibleCount())
            UpdateScrollBar()
            Invalidate()
        End Sub

        ''' <summary>Scrolls so that the last sample is in view.</summary>
        Public Sub SetScrollbarToLastValue()
            m_FirstVisible = Math.Max(0, m_Flags.Count - VisibleCount())
            UpdateScrollBar()
            Invalidate()
        End Sub

        ''' <summary>Marks the sample a_Index (scrolling it into view).</summary>
        Public Sub SetPositionCursor(ByVal a_Index As Integer)
            If a_Index < 0 OrElse a_Index >= m_Flags.Count Then
                m_Cursor = -1
            Else
                m_Cursor = a_Index
                Dim l_Visible As Integer = VisibleCount()
                If m_Cursor < m_FirstVisible Then
                    m_FirstVisible = m_Cursor
                ElseIf m_Cursor >= m_FirstVisible + l_Visible Then
                    m_FirstVisible = m_Cursor - l_Visible + 1
                End If
                UpdateScrollBar()
            End If
            Invalidate()
        End Sub

        ''' <summary>Removes the position cursor.</summary>
        Public Sub ResetPositionCursor()
            m_Cursor = -1
            Invalidate()
        End Sub

        Private Function PlotRectangle() As Rectangle
            Dim l_Height As Integer = Me.ClientSize.Height - m_ScrollBar.Height - TIME_AXIS_HEIGHT
            Return New Rectangle(LABEL_COLUMN_WIDTH, 0, Math.Max(1, Me.ClientSize.Width - LABEL_COLUMN_WIDTH - 1), Math.Max(1, l_Height))
        End Function

        ''' <summary>Samples that fit the plot (limited by NoOfVisibleValues).</summary>
        Private Function VisibleCount() As Integer
            Dim l_Fit As Integer = Math.Max(1, PlotRectangle().Width \ MIN_CELL_WIDTH)
            If m_NoOfVisibleValues > 0 Then
                Return Math.Min(m_NoOfVisibleValues, l_Fit)
            End If
            Return Math.Max(1, Math.Min(Math.Max(m_Flags.Count, 1), l_Fit))
        End Function

        Private Sub UpdateScrollBar()
            Dim l_Visible As Integer = VisibleCount()
            Dim l_MaxFirst As Integer = Math.Max(0, m_Flags.Count - l_Visible)
            m_FirstVisible = Math.Max(0, Math.Min(m_FirstVisible, l_MaxFirst))
            m_ScrollBar.Minimum = 0
            m_ScrollBar.LargeChange = l_Visible
            m_ScrollBar.SmallChange = 1
            m_ScrollBar.Maximum = l_MaxFirst + l_Visible - 1
            m_ScrollBar.Value = m_FirstVisible
            m_ScrollBar.Enabled = l_MaxFirst > 0
        End Sub

        Private Sub m_ScrollBar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_ScrollBar.Scroll
            m_FirstVisible = e.NewValue
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If m_ScrollBar IsNot Nothing Then
                UpdateScrollBar()
            End If
            Invalidate()
        End Sub

#End Region

#Region "Drawing"

        Private Shared Function CategoryColor(ByVal a_Type As TErrorType) As Color
            Select Case a_Type
                Case TErrorType.FAILURE
                    Return Color.Red
                Case TErrorType.FUNCTION_CHECK
                    Return Color.Orange
                Case TErrorType.OUT_OF_SPECIFICATION
                    Return Color.Gold
                Case TErrorType.MAINT_REQUIRED
                    Return Color.RoyalBlue
                Case Else
                    Return Color.LightSlateGray
            End Select
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim l_G As Graphics = e.Graphics
            Dim l_Plot As Rectangle = PlotRectangle()
            Dim l_Rows As Integer = m_Diagnosis.Length
            If l_Rows = 0 Then
                l_G.DrawRectangle(Pens.Gray, l_Plot)
                Return
            End If
            Dim l_RowHeight As Single = CSng(l_Plot.Height) / l_Rows
            Dim l_Visible As Integer = VisibleCount()
            Dim l_CellWidth As Single = CSng(l_Plot.Width) / l_Visible

            For l_Row As Integer = 0 To l_Rows - 1
                Dim l_Top As Single = l_Plot.Top + l_Row * l_RowHeight
                If l_Row Mod 2 = 1 Then
                    l_G.FillRectangle(Brushes.WhiteSmoke, l_Plot.Left, l_Top, l_Plot.Width, l_RowHeight)
                End If
                ' Category mark and label.
                Using l_Brush As New SolidBrush(CategoryColor(m_Diagnosis(l_Row).ErrorType))
                    l_G.FillRectangle(l_Brush, 2, l_Top + 2, 8, Math.Max(1.0F, l_RowHeight - 4))
                    TextRenderer.DrawText(l_G, If(m_Labels(l_Row), ""), Me.Font, New Rectangle(14, CInt(l_Top), LABEL_COLUMN_WIDTH - 16, CInt(Math.Ceiling(l_RowHeight))), Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.Left)
                    ' Active cells.
                    For l_Column As Integer = 0 To l_Visible - 1
                        Dim l_Index As Integer = m_FirstVisible + l_Column
                        If l_Index >= m_Flags.Count Then
                            Exit For
                        End If
                        If m_Flags(l_Index)(l_Row) Then
                            l_G.FillRectangle(l_Brush, l_Plot.Left + l_Column * l_CellWidth, l_Top + 1, Math.Max(1.0F, l_CellWidth), Math.Max(1.0F, l_RowHeight - 2))
                        End If
                    Next
                End Using
            Next
            l_G.DrawRectangle(Pens.Gray, l_Plot)

            ' Time of the first and last sample in view.
            If m_Flags.Count > 0 Then
                Dim l_Last As Integer = Math.Min(m_Flags.Count, m_FirstVisible + l_Visible) - 1
                TextRenderer.DrawText(l_G, m_TimeStamps(m_FirstVisible).ToString("G"), Me.Font, New Point(l_Plot.Left, l_Plot.Bottom + 2), Me.ForeColor)
                Dim l_LastText As String = m_TimeStamps(l_Last).ToString("G")
                TextRenderer.DrawText(l_G, l_LastText, Me.Font, New Point(l_Plot.Right - TextRenderer.MeasureText(l_LastText, Me.Font).Width, l_Plot.Bottom + 2), Me.ForeColor)
            End If

            ' Position cursor.
            If m_Cursor >= m_FirstVisible AndAlso m_Cursor < m_FirstVisible + l_Visible Then
                Dim l_X As Single = l_Plot.Left + (m_Cursor - m_FirstVisible + 0.5F) * l_CellWidth
                Using l_CursorPen As New Pen(Color.Black, 1.5F)
                    l_G.DrawLine(l_CursorPen, l_X, l_Plot.Top, l_X, l_Plot.Bottom)
                End Using
            End If
        End Sub

#End Region

    End Class

End Namespace
