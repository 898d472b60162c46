' Stand-in for CommonCtrls.Controls.CCurrentOutputSettings (outside control library that can't be had
' here): the chart of the 4-20 mA current output over the measuring range.
' x axis: the measured value from RangeMin to RangeMax; y axis: the current in mA. The current runs
' from CurrentMin at ScaleMin to CurrentMax at ScaleMax (CurrentMin > CurrentMax for a falling ramp)
' and stays at those ends outside the scale. The error current is drawn as a dashed line, the actual
' current as a marker on the curve.
Namespace Global.CommonCtrls.Controls

    Public Class CCurrentOutputSettings
        Inherits UserControl

        Private Const Y_AXIS_MIN As Double = 0.0
        Private Const Y_AXIS_MAX As Double = 22.0

        Private m_ActualCurrent As Double = -1
        Private m_ActualCurrentVisible As Boolean = False
        Private m_CurrentMin As Double = 4
        Private m_CurrentMax As Double = 20
        Private m_ErrorCurrent As Double = 3.6
        Private m_ErrorCurrentActive As Boolean = False
        Private m_ErrorCurrentText As String = "I Error"
        Private m_ErrorCurrentVisible As Boolean = True
        Private m_RangeMin As Double = 0
        Private m_RangeMax As Double = 100
        Private m_ScaleMin As Double = 0
        Private m_ScaleMax As Double = 100
        Private m_ScaleMinText As String = "Scale min."
        Private m_ScaleMaxText As String = "Scale max."
        Private m_ScaleLabelsVisible As Boolean = True
        Private m_TextXAxis As String = ""
        Private m_TextYAxis As String = ""
        Private m_TextXAxisAlignment As StringAlignment = StringAlignment.Center
        Private m_TextYAxisAlignment As StringAlignment = StringAlignment.Center
        Private m_TextYAxisHorizontal As Boolean = False

        Public Sub New()
            Me.DoubleBuffered = True
            Me.BackColor = Color.White
            Me.Size = New Size(540, 345)
        End Sub

#Region "Properties"

        ''' <summary>The current now flowing (mA); shown with ActualCurrentVisible.</summary>
        Public Property ActualCurrent() As Double
            Get
                Return m_ActualCurrent
            End Get
            Set(ByVal value As Double)
                m_ActualCurrent = value
                Invalidate()
            End Set
        End Property

        Public Property ActualCurrentVisible() As Boolean
            Get
                Return m_ActualCurrentVisible
            End Get
            Set(ByVal value As Boolean)
                m_ActualCurrentVisible = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The current at ScaleMin (mA).</summary>
        Public Property CurrentMin() As Double
            Get
                Return m_CurrentMin
            End Get
            Set(ByVal value As Double)
                m_CurrentMin = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The current at ScaleMax (mA).</summary>
        Public Property CurrentMax() As Double
            Get
                Return m_CurrentMax
            End Get
            Set(ByVal value As Double)
                m_CurrentMax = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The current output on an error (mA).</summary>
        Public Property ErrorCurrent() As Double
            Get
                Return m_ErrorCurrent
            End Get
            Set(ByVal value As Double)
                m_ErrorCurrent = value
                Invalidate()
            End Set
        End Property

        ''' <summary>True: the output is at the error current now (the line is drawn red and bold).</summary>
        Public Property ErrorCurrentActive() As Boolean
            Get
                Return m_ErrorCurrentActive
            End Get
            Set(ByVal value As Boolean)
                m_ErrorCurrentActive = value
                Invalidate()
            End Set
        End Property

        Public Property ErrorCurrentText() As String
            Get
                Return m_ErrorCurrentText
            End Get
            Set(ByVal value As String)
                m_ErrorCurrentText = value
                Invalidate()
            End Set
        End Property

        Public Property ErrorCurrentVisible() As Boolean
            Get
                Return m_ErrorCurrentVisible
            End Get
            Set(ByVal value As Boolean)
                m_ErrorCurrentVisible = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Start of the x axis.</summary>
        Public Property RangeMin() As Double
            Get
                Return m_RangeMin
            End Get
            Set(ByVal value As Double)
                m_RangeMin = value
                Invalidate()
            End Set
        End Property

        ''' <summary>End of the x axis.</summary>
        Public Property RangeMax() As Double
            Get
                Return m_RangeMax
            End Get
            Set(ByVal value As Double)
                m_RangeMax = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The measured value mapped to CurrentMin.</summary>
        Public Property ScaleMin() As Double
            Get
                Return m_ScaleMin
            End Get
            Set(ByVal value As Double)
                m_ScaleMin = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The measured value mapped to CurrentMax.</summary>
        Public Property ScaleMax() As Double
            Get
                Return m_ScaleMax
            End Get
            Set(ByVal value As Double)
                m_ScaleMax = value
                Invalidate()
            End Set
        End Property

        Public Property ScaleMinText() As String
            Get
                Return m_ScaleMinText
            End Get
            Set(ByVal value As String)
                m_ScaleMinText = value
                Invalidate()
            End Set
        End Property

        Public Property ScaleMaxText() As String
            Get
                Return m_ScaleMaxText
            End Get
            Set(ByVal value As String)
                m_ScaleMaxText = value
                Invalidate()
            End Set
        End Property

        ''' <summary>True: the scale ends are marked and labelled with ScaleMinText / ScaleMaxText.</summary>
        Public Property ScaleLabelsVisible() As Boolean
            Get
                Return m_ScaleLabelsVisible
            End Get
            Set(ByVal value As Boolean)
                m_ScaleLabelsVisible = value
                Invalidate()
            End Set
        End Property

        Public Property TextXAxis() As String
            Get
                Return m_TextXAxis
            End Get
            Set(ByVal value As String)
                m_TextXAxis = value
                Invalidate()
            End Set
        End Property

        Public Property TextXAxisAlignment() As StringAlignment
            Get
                Return m_TextXAxisAlignment
            End Get
            Set(ByVal value As StringAlignment)
                m_TextXAxisAlignment = value
                Invalidate()
            End Set
        End Property

        Public Property TextYAxis() As String
            Get
                Return m_TextYAxis
            End Get
            Set(ByVal value As String)
                m_TextYAxis = value
                Invalidate()
            End Set
        End Property

        Public Property TextYAxisAlignment() As StringAlignment
            Get
                Return m_TextYAxisAlignment
            End Get
            Set(ByVal value As StringAlignment)
                m_TextYAxisAlignment = value
                Invalidate()
            End Set
        End Property

        ''' <summary>True: the y axis text is written horizontally, else turned upwards.</summary>
        Public Property TextYAxisHorizontal() As Boolean
            Get
                Return m_TextYAxisHorizontal
            End Get
            Set(ByVal value As Boolean)
                m_TextYAxisHorizontal = value
                Invalidate()
            End Set
        End Property

#End Region

#Region "Drawing"

        ''' <summary>The output current for a measured value.</summary>
        Private Function CurrentAt(ByVal a_Value As Double) As Double
            Dim l_Span As Double = m_ScaleMax - m_ScaleMin
            If l_Span = 0 Then
                Return m_CurrentMin
            End If
            Dim l_Fraction As Double = Math.Max(0.0, Math.Min(1.0, (a_Value - m_ScaleMin) / l_Span))
            Return m_CurrentMin + l_Fraction * (m_CurrentMax - m_CurrentMin)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim l_G As Graphics = e.Graphics
            l_G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim l_FontHeight As Integer = Me.Font.Height

            Dim l_Plot As New Rectangle(50, 15 + l_FontHeight, Math.Max(10, Me.ClientSize.Width - 80), Math.Max(10, Me.ClientSize.Height - 55 - 2 * l_FontHeight))
            Dim l_XMin As Double = m_RangeMin
            Dim l_XMax As Double = If(m_RangeMax = m_RangeMin, m_RangeMin + 1, m_RangeMax)

            Dim l_ToX As Func(Of Double, Single) = Function(a_Value As Double) CSng(l_Plot.Left + (a_Value - l_XMin) / (l_XMax - l_XMin) * l_Plot.Width)
            Dim l_ToY As Func(Of Double, Single) = Function(a_Current As Double) CSng(l_Plot.Bottom - (a_Current - Y_AXIS_MIN) / (Y_AXIS_MAX - Y_AXIS_MIN) * l_Plot.Height)

            ' Grid and y labels every 4 mA.
            Using l_GridPen As New Pen(Color.Gainsboro)
                For l_mA As Integer = 0 To CInt(Y_AXIS_MAX) Step 4
                    Dim l_Y As Single = l_ToY(l_mA)
                    l_G.DrawLine(l_GridPen, l_Plot.Left, l_Y, l_Plot.Right, l_Y)
                    Dim l_Label As String = l_mA.ToString()
                    Dim l_Size As Size = TextRenderer.MeasureText(l_Label, Me.Font)
                    TextRenderer.DrawText(l_G, l_Label, Me.Font, New Point(l_Plot.Left - l_Size.Width - 4, CInt(l_Y) - l_Size.Height \ 2), Me.ForeColor)
                Next
            End Using
            l_G.DrawRectangle(Pens.Gray, l_Plot)

            ' x labels at the range ends.
            TextRenderer.DrawText(l_G, l_XMin.ToString("G6"), Me.Font, New Point(l_Plot.Left, l_Plot.Bottom + 3), Me.ForeColor)
            Dim l_MaxText As String = l_XMax.ToString("G6")
            TextRenderer.DrawText(l_G, l_MaxText, Me.Font, New Point(l_Plot.Right - TextRenderer.MeasureText(l_MaxText, Me.Font).Width, l_Plot.Bottom + 3), Me.ForeColor)

            ' Scale ends.
            If m_ScaleLabelsVisible Then
                Using l_ScalePen As New Pen(Color.DimGray)
                    l_ScalePen.DashStyle = Drawing2D.DashStyle.Dot
                    For Each l_Pair As KeyValuePair(Of Double, String) In New KeyValuePair(Of Double, String)() {
                            New KeyValuePair(Of Double, String)(m_ScaleMin, m_ScaleMinText),
                            New KeyValuePair(Of Double, String)(m_ScaleMax, m_ScaleMaxText)}
                        Dim l_X As Single = l_ToX(l_Pair.Key)
                        If l_X < l_Plot.Left OrElse l_X > l_Plot.Right Then
                            Continue For
                        End If
                        l_G.DrawLine(l_ScalePen, l_X, l_Plot.Top, l_X, l_Plot.Bottom)
                        Dim l_Text As String = If(l_Pair.Value, "")
                        Dim l_Size As Size = TextRenderer.MeasureText(l_Text, Me.Font)
                        TextRenderer.DrawText(l_G, l_Text, Me.Font, New Point(CInt(l_X) - l_Size.Width \ 2, l_Plot.Top - l_Size.Height - 1), Me.ForeColor)
                    Next
                End Using
            End If

            ' Error current.
            If m_ErrorCurrentVisible Then
                Using l_ErrorPen As New Pen(If(m_ErrorCurrentActive, Color.Red, Color.OrangeRed), If(m_ErrorCurrentActive, 2.5F, 1.5F))
                    l_ErrorPen.DashStyle = Drawing2D.DashStyle.Dash
                    Dim l_Y As Single = l_ToY(m_ErrorCurrent)
                    l_G.DrawLine(l_ErrorPen, l_Plot.Left, l_Y, l_Plot.Right, l_Y)
                    TextRenderer.DrawText(l_G, If(m_ErrorCurrentText, "") & " (" & m_ErrorCurrent.ToString("0.0#") & " mA)", Me.Font, New Point(l_Plot.Left + 4, CInt(l_Y) + 2), l_ErrorPen.Color)
                End Using
            End If

            ' The current curve: flat before ScaleMin, ramp, flat after ScaleMax (in x order).
            Dim l_Points As New List(Of PointF)
            Dim l_Corners As New List(Of Double) From {l_XMin, l_XMax}
            For Each l_Corner As Double In New Double() {m_ScaleMin, m_ScaleMax}
                If l_Corner > Math.Min(l_XMin, l_XMax) AndAlso l_Corner < Math.Max(l_XMin, l_XMax) Then
                    l_Corners.Add(l_Corner)
                End If
            Next
            l_Corners.Sort()
            For Each l_X As Double In l_Corners
                l_Points.Add(New PointF(l_ToX(l_X), l_ToY(CurrentAt(l_X))))
            Next
            Using l_CurvePen As New Pen(Color.SteelBlue, 2.0F)
                l_G.DrawLines(l_CurvePen, l_Points.ToArray())
            End Using

            ' Actual current.
            If m_ActualCurrentVisible AndAlso m_ActualCurrent >= 0 Then
                Dim l_Y As Single = l_ToY(m_ActualCurrent)
                Using l_ActualPen As New Pen(Color.ForestGreen, 1.5F)
                    l_G.DrawLine(l_ActualPen, l_Plot.Left, l_Y, l_Plot.Right, l_Y)
                End Using
                TextRenderer.DrawText(l_G, m_ActualCurrent.ToString("0.00") & " mA", Me.Font, New Point(l_Plot.Right - 70, CInt(l_Y) - l_FontHeight - 1), Color.ForestGreen)
            End If

            ' Axis texts.
            Using l_Format As New StringFormat()
                l_Format.Alignment = m_TextXAxisAlignment
                l_G.DrawString(If(m_TextXAxis, ""), Me.Font, Brushes.Black, New RectangleF(l_Plot.Left, l_Plot.Bottom + l_FontHeight + 4, l_Plot.Width, l_FontHeight + 2), l_Format)
            End Using
            Using l_Format As New StringFormat()
                l_Format.Alignment = m_TextYAxisAlignment
                If m_TextYAxisHorizontal Then
                    ' Written above the y axis; Far = at the top of the axis.
                    Dim l_Text As String = If(m_TextYAxis, "")
                    l_G.DrawString(l_Text, Me.Font, Brushes.Black, New PointF(2, 1))
                Else
                    Dim l_State As Drawing2D.GraphicsState = l_G.Save()
                    l_G.TranslateTransform(2, l_Plot.Bottom)
                    l_G.RotateTransform(-90)
                    l_G.DrawString(If(m_TextYAxis, ""), Me.Font, Brushes.Black, New RectangleF(0, 0, l_Plot.Height, l_FontHeight + 2), l_Format)
                    l_G.Restore(l_State)
                End If
            End Using
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

#End Region

    End Class

End Namespace
