' TEMP, replaced on merge: placeholder for JALDETO.GUI.Controls.CWizardProgessBar, the stand-in for
' the GUI framework's wizard button bar (outside code that can't be had here), which is written in
' stubs/Controls/CWizardProgessBar.vb on another branch. It has only the part of that bar's members
' that JALDETO.GUI.CWizardCtrl uses, with the same names and signatures, so that the wizard base
' compiles until the merge; delete this file then.

Namespace Global.JALDETO.GUI.Controls

    Public Class CWizardProgessBar
        Inherits UserControl

        Public Enum StateChangeTrigger
            MoveNextButtonPresed
            MoveBackButtonPresed
            StateSetByProgram
        End Enum

        Public Class WizardProgressBarEventArg
            Inherits EventArgs

            Private ReadOnly m_NewState As Integer

            Public Sub New(ByVal a_OldState As Integer, ByVal a_NewState As Integer, ByVal a_Trigger As StateChangeTrigger)
                m_NewState = a_NewState
                CanMove = True
            End Sub

            Public ReadOnly Property NewState() As Integer
                Get
                    Return m_NewState
                End Get
            End Property

            Public Property CanMove() As Boolean
        End Class

        Public Event CanMoveNext(ByVal sender As Object, ByVal e As WizardProgressBarEventArg)
        Public Event StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As StateChangeTrigger)
        Public Event FinishPressed As EventHandler
        Public Event CancelPressed As EventHandler

        Private WithEvents m_ButtonBack As New Button With {.Text = "< Back", .Left = 0}
        Private WithEvents m_ButtonNext As New Button With {.Text = "Next >", .Left = 80}
        Private WithEvents m_ButtonCancel As New Button With {.Text = "Cancel", .Left = 160}

        Public Sub New()
            Height = 40
            Controls.AddRange(New Control() {m_ButtonBack, m_ButtonNext, m_ButtonCancel})
        End Sub

        Public Property NoOfSteps() As Integer = 1
        Public Property CurrentStep() As Integer = 1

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

        Private Sub m_ButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonNext.Click
            If CurrentStep >= NoOfSteps Then
                RaiseEvent FinishPressed(Me, EventArgs.Empty)
                Return
            End If
            Dim l_Arg As New WizardProgressBarEventArg(CurrentStep, CurrentStep + 1, StateChangeTrigger.MoveNextButtonPresed)
            RaiseEvent CanMoveNext(Me, l_Arg)
            If l_Arg.CanMove Then
                CurrentStep += 1
                RaiseEvent StateChanged(CurrentStep, StateChangeTrigger.MoveNextButtonPresed)
            End If
        End Sub

        Private Sub m_ButtonBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonBack.Click
            If CurrentStep > 1 Then
                CurrentStep -= 1
                RaiseEvent StateChanged(CurrentStep, StateChangeTrigger.MoveBackButtonPresed)
            End If
        End Sub

        Private Sub m_ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonCancel.Click
            RaiseEvent CancelPressed(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
