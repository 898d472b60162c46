' Stand-in for JALDETO.GUI.Controls.CJaldetoValueBar (outside GUI framework that can't be had here):
' a horizontal bar showing Value on the scale ScaleMin..ScaleMax, with the scale ends written below.
' With ScaleFixed = False the scale widens to take a value outside it.
Namespace Global.JALDETO.GUI.Controls

    Public Class CJaldetoValueBar
        Inherits UserControl

        Private m_BarColor As Color = Color.Blue
        Private m_ScaleFixed As Boolean = True
        Private m_ScaleMin As Double = 0.0
        Private m_ScaleMax As Double = 100.0
        Private m_Value As Double = 0.0

        Public Sub New()
            Me.DoubleBuffered = True
            Me.BackColor = Color.White
            Me.Size = New Size(300, 40)
        End Sub

        Public Property BarColor() As Color
            Get
                Return m_BarColor
            End Get
            Set(ByVal value As Color)
                m_BarColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>False: a value outside the scale widens the scale.</summary>
        Public Property ScaleFixed() As Boolean
            Get
                Return m_ScaleFixed
            End Get
            Set(ByVal value As Boolean)
                m_ScaleFixed = value
                FitScale()
                Invalidate()
            End Set
        End Property

        Public Property ScaleMin() As Double
            Get
                Return m_ScaleMin
            End Get
            Set(ByVal value As Double)
                m_ScaleMin = value
                FitScale()
                Invalidate()
            End Set
        End Property

        Public Property ScaleMax() As Double
            Get
                Return m_ScaleMax
            End Get
            Set(ByVal value As Double)
                m_ScaleMax = value
                FitScale()
                Invalidate()
            End Set
        End Property

        Public Property Value() As Double
            Get
                Return m_Value
            End Get
            Set(ByVal value As Double)
                m_Value = value
                FitScale()
                Invalidate()
            End Set
        End Property

        Private Sub FitScale()
            If m_ScaleFixed OrElse Double.IsNaN(m_Value) OrElse Double.IsInfinity(m_Value) Then
                Return
            End If
            If m_Value < Math.Min(m_ScaleMin, m_ScaleMax) Then
                m_ScaleMin = m_Value
            ElseIf m_Value > Math.Max(m_ScaleMin, m_ScaleMax) Then
                m_ScaleMax = m_Value
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim l_G As Graphics = e.Graphics
            Dim l_TextHeight As Integer = Me.Font.Height
            Dim l_BarRect As New Rectangle(2, 2, Math.Max(1, Me.ClientSize.Width - 5), Math.Max(4, Me.ClientSize.Height - l_TextHeight - 6))

            Dim l_Span As Double = m_ScaleMax - m_ScaleMin
            Dim l_Fraction As Double = 0.0
            If l_Span <> 0 AndAlso Not Double.IsNaN(m_Value) Then
                l_Fraction = Math.Max(0.0, Math.Min(1.0, (m_Value - m_ScaleMin) / l_Span))
            End If
            Dim l_FillWidth As Integer = CInt(l_BarRect.Width * l_Fraction)
            Using l_Brush As New SolidBrush(m_BarColor)
                l_G.FillRectangle(l_Brush, l_BarRect.X, l_BarRect.Y, l_FillWidth, l_BarRect.Height)
            End Using
            l_G.DrawRectangle(Pens.Gray, l_BarRect)

            ' Ticks at 0, 25, 50, 75, 100 % and the scale ends below the bar.
            For i As Integer = 0 To 4
                Dim l_X As Integer = l_BarRect.X + l_BarRect.Width * i \ 4
                l_G.DrawLine(Pens.Gray, l_X, l_BarRect.Bottom, l_X, l_BarRect.Bottom + 3)
            Next
            Dim l_TextTop As Integer = l_BarRect.Bottom + 3
            TextRenderer.DrawText(l_G, m_ScaleMin.ToString("G6"), Me.Font, New Point(l_BarRect.X, l_TextTop), Me.ForeColor)
            Dim l_MaxText As String = m_ScaleMax.ToString("G6")
            Dim l_MaxSize As Size = TextRenderer.MeasureText(l_MaxText, Me.Font)
            TextRenderer.DrawText(l_G, l_MaxText, Me.Font, New Point(l_BarRect.Right - l_MaxSize.Width, l_TextTop), Me.ForeColor)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

    End Class

End Namespace
