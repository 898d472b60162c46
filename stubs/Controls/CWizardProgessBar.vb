' Stand-in for JALDETO.GUI.Controls.CWizardProgessBar (outside GUI framework that can't be had here;
' the spelling is as in the code): the navigation bar of a wizard. It shows the steps (done, current,
' to come) and the Back / Next / Cancel buttons.
'
' How a wizard uses it:
' - NoOfSteps and CurrentStep (1-based) set what is shown. Setting CurrentStep raises no event: the
'   owner that sets it decides what follows.
' - Next raises CanMoveNext; unless a handler sets CanMove = False, the bar moves one step on and
'   raises StateChanged(new step, MoveNextButtonPresed). On the last step Next raises FinishPressed.
' - Back moves one step back and raises StateChanged(new step, MoveBackButtonPresed). Cancel
'   raises CancelPressed.
Namespace Global.JALDETO.GUI.Controls

    Public Class CWizardProgessBar
        Inherits UserControl

        ''' <summary>What caused a change of the current step.</summary>
        Public Enum StateChangeTrigger
            MoveNextButtonPresed
            MoveBackButtonPresed
            StateSetByProgram
        End Enum

        ''' <summary>Handed to the CanMoveNext handlers; CanMove = False keeps the current step.</summary>
        Public Class WizardProgressBarEventArg
            Inherits EventArgs

            Private m_NewState As Integer
            Private m_CanMove As Boolean = True

            Friend Sub New(ByVal a_NewState As Integer)
                m_NewState = a_NewState
            End Sub

            ''' <summary>The step the wizard is about to move to.</summary>
            Public ReadOnly Property NewState() As Integer
                Get
                    Return m_NewState
                End Get
            End Property

            Public Property CanMove() As Boolean
                Get
                    Return m_CanMove
                End Get
                Set(ByVal value As Boolean)
                    m_CanMove = value
                End Set
            End Property
        End Class

        Public Event CanMoveNext(ByVal sender As Object, ByVal e As WizardProgressBarEventArg)
        Public Event StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As StateChangeTrigger)
        Public Event FinishPressed As EventHandler
        Public Event CancelPressed As EventHandler

        Private Const BUTTON_WIDTH As Integer = 80
        Private Const BUTTON_HEIGHT As Integer = 24
        Private Const BUTTON_GAP As Integer = 8
        Private Const MARKER_SIZE As Integer = 12

        Private WithEvents m_ButtonBack As Button
        Private WithEvents m_ButtonNext As Button
        Private WithEvents m_ButtonCancel As Button

        Private m_NoOfSteps As Integer = 1
        Private m_CurrentStep As Integer = 1

        Public Sub New()
            Me.DoubleBuffered = True
            Me.BackColor = Color.FromArgb(203, 225, 241)
            Me.Height = 40

            m_ButtonBack = New Button()
            m_ButtonBack.Text = "< Back"
            m_ButtonNext = New Button()
            m_ButtonNext.Text = "Next >"
            m_ButtonCancel = New Button()
            m_ButtonCancel.Text = "Cancel"
            For Each l_Button As Button In New Button() {m_ButtonBack, m_ButtonNext, m_ButtonCancel}
                l_Button.Size = New Size(BUTTON_WIDTH, BUTTON_HEIGHT)
                l_Button.Anchor = AnchorStyles.Right Or AnchorStyles.Top
                l_Button.BackColor = SystemColors.Control
                Me.Controls.Add(l_Button)
            Next
            LayoutButtons()
            UpdateButtons()
        End Sub

#Region "Properties"

        Public Property NoOfSteps() As Integer
            Get
                Return m_NoOfSteps
            End Get
            Set(ByVal value As Integer)
                m_NoOfSteps = Math.Max(1, value)
                If m_CurrentStep > m_NoOfSteps Then
                    m_CurrentStep = m_NoOfSteps
                End If
                UpdateButtons()
                Invalidate()
            End Set
        End Property

        ''' <summary>The step shown, 1 to NoOfSteps. Setting it raises no event.</summary>
        Public Property CurrentStep() As Integer
            Get
                Return m_CurrentStep
            End Get
            Set(ByVal value As Integer)
                m_CurrentStep = Math.Max(1, Math.Min(value, m_NoOfSteps))
                UpdateButtons()
                Invalidate()
            End Set
        End Property

        Public Property NextButtonEnabled() As Boolean
            Get
                Return m_ButtonNext.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_ButtonNext.Enabled = value
            End Set
        End Property

        Public Property BackButtonEnabled() As Boolean
            Get
                Return m_ButtonBack.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_ButtonBack.Enabled = value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                Return m_ButtonCancel.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_ButtonCancel.Enabled = value
            End Set
        End Property

#End Region

#Region "Buttons"

        Private Sub m_ButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonNext.Click
            If m_CurrentStep >= m_NoOfSteps Then
                RaiseEvent FinishPressed(Me, EventArgs.Empty)
                Return
            End If
            MoveTo(m_CurrentStep + 1, StateChangeTrigger.MoveNextButtonPresed)
        End Sub

        Private Sub m_ButtonBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonBack.Click
            If m_CurrentStep <= 1 Then
                Return
            End If
            MoveTo(m_CurrentStep - 1, StateChangeTrigger.MoveBackButtonPresed)
        End Sub

        Private Sub m_ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonCancel.Click
            RaiseEvent CancelPressed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Asks the handlers, then moves and reports the new step.</summary>
        Private Sub MoveTo(ByVal a_NewStep As Integer, ByVal a_Trigger As StateChangeTrigger)
            Dim l_Arg As New WizardProgressBarEventArg(a_NewStep)
            If a_Trigger = StateChangeTrigger.MoveNextButtonPresed Then
                RaiseEvent CanMoveNext(Me, l_Arg)
            End If
            If Not l_Arg.CanMove Then
                Return
            End If
            Me.CurrentStep = a_NewStep
            RaiseEvent StateChanged(m_CurrentStep, a_Trigger)
        End Sub

        Private Sub UpdateButtons()
            If m_ButtonNext Is Nothing Then
                Return
            End If
            m_ButtonNext.Text = If(m_CurrentStep >= m_NoOfSteps, "Finish", "Next >")
        End Sub

        Private Sub LayoutButtons()
            Dim l_Top As Integer = Math.Max(0, (Me.ClientSize.Height - BUTTON_HEIGHT) \ 2)
            Dim l_X As Integer = Me.ClientSize.Width - BUTTON_GAP - BUTTON_WIDTH
            m_ButtonCancel.Location = New Point(l_X, l_Top)
            l_X -= BUTTON_GAP * 2 + BUTTON_WIDTH
            m_ButtonNext.Location = New Point(l_X, l_Top)
            l_X -= BUTTON_GAP + BUTTON_WIDTH
            m_ButtonBack.Location = New Point(l_X, l_Top)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If m_ButtonCancel IsNot Nothing Then
                LayoutButtons()
            End If
            Invalidate()
        End Sub

#End Region

#Region "Drawing"

        ''' <summary>
        ''' The step markers run from the left: done steps filled, the current one filled and ringed,
        ''' the steps to come hollow; "Step n / N" follows them.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim l_G As Graphics = e.Graphics
            l_G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim l_Y As Integer = (Me.ClientSize.Height - MARKER_SIZE) \ 2
            Dim l_X As Integer = 10
            Dim l_Available As Integer = m_ButtonBack.Left - 20
            Dim l_Pitch As Integer = MARKER_SIZE + 8
            If m_NoOfSteps > 1 AndAlso l_Pitch * m_NoOfSteps > l_Available - 80 Then
                l_Pitch = Math.Max(MARKER_SIZE + 1, (l_Available - 80) \ m_NoOfSteps)
            End If
            Using l_DoneBrush As New SolidBrush(Color.SteelBlue), l_Pen As New Pen(Color.SteelBlue, 1.5F), l_CurrentPen As New Pen(Color.Navy, 2.5F)
                For i As Integer = 1 To m_NoOfSteps
                    Dim l_Rect As New Rectangle(l_X + (i - 1) * l_Pitch, l_Y, MARKER_SIZE, MARKER_SIZE)
                    If i <= m_CurrentStep Then
                        l_G.FillEllipse(l_DoneBrush, l_Rect)
                    Else
                        l_G.DrawEllipse(l_Pen, l_Rect)
                    End If
                    If i = m_CurrentStep Then
                        l_Rect.Inflate(2, 2)
                        l_G.DrawEllipse(l_CurrentPen, l_Rect)
                    End If
                Next
            End Using
            Dim l_Text As String = String.Format("{0} / {1}", m_CurrentStep, m_NoOfSteps)
            TextRenderer.DrawText(l_G, l_Text, Me.Font, New Point(l_X + m_NoOfSteps * l_Pitch + 6, (Me.ClientSize.Height - Me.Font.Height) \ 2), Me.ForeColor)
        End Sub

#End Region

    End Class

End Namespace
