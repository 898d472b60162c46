' TEMP, replaced on merge: placeholder for JALDETO.GUI.Controls.CWizardProgessBar, whose stand-in
' (for the GUI framework's wizard button bar, outside code that can't be had here) is written
' elsewhere in stubs/Controls/. It only holds what JALDETO.GUI.CWizardCtrl needs from the bar, so
' the wizard base compiles and runs until the real one is merged; then this file is deleted.
' What CWizardCtrl uses: NoOfSteps, CurrentStep, Next/Back/CancelButtonEnabled (read and write),
' the events NextButtonPressed/BackButtonPressed/CancelButtonPressed (EventHandler), the enum
' StateChangeTrigger (MoveNextButtonPresed, MoveBackButtonPresed, CancelButtonPresed, StepSet) and
' WizardProgressBarEventArg (New(newState), NewState, CanMove = True at first).

Namespace Global.JALDETO.GUI.Controls

    ''' <summary>Placeholder wizard bar: Back, Next and Cancel buttons and the step shown.</summary>
    Public Class CWizardProgessBar
        Inherits System.Windows.Forms.UserControl

        ''' <summary>What moved the wizard to a step.</summary>
        Public Enum StateChangeTrigger
            MoveNextButtonPresed
            MoveBackButtonPresed
            CancelButtonPresed
            StepSet
        End Enum

        ''' <summary>A move about to happen; CanMove = False stops it.</summary>
        Public Class WizardProgressBarEventArg
            Inherits EventArgs

            Private ReadOnly m_NewState As Integer

            Public Sub New(ByVal a_NewState As Integer)
                m_NewState = a_NewState
                CanMove = True
            End Sub

            Public ReadOnly Property NewState() As Integer
                Get
                    Return m_NewState
                End Get
            End Property

            Public Property CanMove As Boolean
        End Class

        Private ReadOnly m_BackButton As New Button
        Private ReadOnly m_NextButton As New Button
        Private ReadOnly m_CancelButton As New Button
        Private ReadOnly m_StepLabel As New Label
        Private m_NoOfSteps As Integer = 1
        Private m_CurrentStep As Integer = 1

        Public Event NextButtonPressed As EventHandler
        Public Event BackButtonPressed As EventHandler
        Public Event CancelButtonPressed As EventHandler

        Public Sub New()
            Height = 40
            m_StepLabel.SetBounds(8, 12, 120, 20)
            m_BackButton.Text = "< Back"
            m_NextButton.Text = "Next >"
            m_CancelButton.Text = "Cancel"
            For Each l_Button As Button In New Button() {m_BackButton, m_NextButton, m_CancelButton}
                l_Button.Size = New Size(80, 25)
                l_Button.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Next
            Controls.AddRange(New Control() {m_StepLabel, m_BackButton, m_NextButton, m_CancelButton})
            AddHandler m_NextButton.Click, Sub(s, e) RaiseEvent NextButtonPressed(Me, EventArgs.Empty)
            AddHandler m_BackButton.Click, Sub(s, e) RaiseEvent BackButtonPressed(Me, EventArgs.Empty)
            AddHandler m_CancelButton.Click, Sub(s, e) RaiseEvent CancelButtonPressed(Me, EventArgs.Empty)
            ShowStep()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            m_CancelButton.Location = New Point(Width - 88, 8)
            m_NextButton.Location = New Point(Width - 176, 8)
            m_BackButton.Location = New Point(Width - 260, 8)
        End Sub

        Public Property NoOfSteps() As Integer
            Get
                Return m_NoOfSteps
            End Get
            Set(ByVal value As Integer)
                m_NoOfSteps = value
                ShowStep()
            End Set
        End Property

        Public Property CurrentStep() As Integer
            Get
                Return m_CurrentStep
            End Get
            Set(ByVal value As Integer)
                m_CurrentStep = value
                ShowStep()
            End Set
        End Property

        Public Property NextButtonEnabled() As Boolean
            Get
                Return m_NextButton.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_NextButton.Enabled = value
            End Set
        End Property

        Public Property BackButtonEnabled() As Boolean
            Get
                Return m_BackButton.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_BackButton.Enabled = value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                Return m_CancelButton.Enabled
            End Get
            Set(ByVal value As Boolean)
                m_CancelButton.Enabled = value
            End Set
        End Property

        Private Sub ShowStep()
            m_StepLabel.Text = m_CurrentStep & " / " & m_NoOfSteps
            m_NextButton.Text = If(m_CurrentStep >= m_NoOfSteps, "Finish", "Next >")
        End Sub

    End Class

End Namespace
