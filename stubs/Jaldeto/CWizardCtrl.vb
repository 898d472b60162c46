' Stand-in for JALDETO.GUI.CWizardCtrl, the GUI framework's step wizard base (outside code that
' can't be had here).
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI.Controls

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' A device function control shown as a wizard: a headline with the Caption on top, the
    ''' subclass's pages in the middle and the wizard bar (Back, Next, Cancel) at the bottom. Steps
    ''' run from 1 to NoOfSteps.
    ''' </summary>
    ''' <remarks>
    ''' The bar moves the wizard on Next (after OnCanMoveNext) and Back. Next on the last step finishes
    ''' the pass: after OnCanMoveNext the wizard goes back to step 1, still as a Next press. Cancel goes
    ''' back to step 1. Setting CurrentStep moves the wizard too (even to the step it is on). Every
    ''' move calls StateChanged with the new step and what caused it.
    ''' </remarks>
    Public Class CWizardCtrl
        Inherits CJaldetoAuxPrivateGUIComm

        Private Const HEADLINE_HEIGHT As Integer = 35

        Private m_Headline As Label
        Private WithEvents m_ProgressBar As CWizardProgessBar
        Private m_CurrentStep As Integer = 1
        Private m_NoOfSteps As Integer = 1

        Public Sub New()
            MyBase.New()
            InitializeWizard()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            InitializeWizard()
        End Sub

        Private Sub InitializeWizard()
            m_Headline = New Label()
            m_Headline.Dock = DockStyle.Top
            m_Headline.Height = HEADLINE_HEIGHT
            m_Headline.TextAlign = ContentAlignment.MiddleLeft
            m_Headline.Padding = New Padding(8, 0, 0, 0)
            m_Headline.Font = New Font(m_Headline.Font.FontFamily, 11.0!, FontStyle.Bold)
            m_ProgressBar = New CWizardProgessBar()
            m_ProgressBar.Dock = DockStyle.Bottom
            m_ProgressBar.NoOfSteps = m_NoOfSteps
            m_ProgressBar.CurrentStep = m_CurrentStep
            Controls.Add(m_Headline)
            Controls.Add(m_ProgressBar)
        End Sub

        ''' <summary>Keeps headline and bar docked first, so pages docked Fill take the space between.</summary>
        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If m_ProgressBar IsNot Nothing AndAlso e.Control IsNot m_ProgressBar AndAlso e.Control IsNot m_Headline Then
                m_Headline.SendToBack()
                m_ProgressBar.SendToBack()
            End If
        End Sub

        ''' <summary>The wizard's headline text.</summary>
        Public Property Caption() As String
            Get
                Return m_Headline.Text
            End Get
            Set(ByVal value As String)
                m_Headline.Text = value
            End Set
        End Property

        ''' <summary>Pixel height of the headline area.</summary>
        Public ReadOnly Property HeadlineHeight() As Integer
            Get
                Return m_Headline.Height
            End Get
        End Property

        ''' <summary>The wizard bar with its buttons.</summary>
        Public ReadOnly Property ProgressBar() As CWizardProgessBar
            Get
                Return m_ProgressBar
            End Get
        End Property

        ''' <summary>Number of steps; it may change while the wizard runs.</summary>
        Public Property NoOfSteps() As Integer
            Get
                Return m_NoOfSteps
            End Get
            Set(ByVal value As Integer)
                m_NoOfSteps = value
                m_ProgressBar.NoOfSteps = value
            End Set
        End Property

        ''' <summary>The step shown. Setting it moves the wizard there and calls StateChanged.</summary>
        Public Property CurrentStep() As Integer
            Get
                Return m_CurrentStep
            End Get
            Set(ByVal value As Integer)
                MoveTo(value, CWizardProgessBar.StateChangeTrigger.StateSetByProgram)
            End Set
        End Property

        Public Property NextButtonEnabled() As Boolean
            Get
                Return m_ProgressBar.NextButtonEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ProgressBar.NextButtonEnabled = value
            End Set
        End Property

        Public Property BackButtonEnabled() As Boolean
            Get
                Return m_ProgressBar.BackButtonEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ProgressBar.BackButtonEnabled = value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                Return m_ProgressBar.CancelButtonEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ProgressBar.CancelButtonEnabled = value
            End Set
        End Property

        ''' <summary>Called on every move, after CurrentStep holds the new step; subclasses show the page.</summary>
        Protected Overridable Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As CWizardProgessBar.StateChangeTrigger)
        End Sub

        ''' <summary>Called before a Next move; setting arg.CanMove = False stops it.</summary>
        Protected Overridable Sub OnCanMoveNext(ByRef arg As CWizardProgessBar.WizardProgressBarEventArg)
        End Sub

        Private Sub MoveTo(ByVal a_NewStep As Integer, ByVal a_Trigger As CWizardProgessBar.StateChangeTrigger)
            m_CurrentStep = a_NewStep
            m_ProgressBar.CurrentStep = a_NewStep
            StateChanged(a_NewStep, a_Trigger)
        End Sub

        Private Sub OnProgressBarCanMoveNext(ByVal sender As Object, ByVal e As CWizardProgessBar.WizardProgressBarEventArg) Handles m_ProgressBar.CanMoveNext
            OnCanMoveNext(e)
        End Sub

        ''' <summary>The bar has moved by Next or Back.</summary>
        Private Sub OnProgressBarStateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As CWizardProgessBar.StateChangeTrigger) Handles m_ProgressBar.StateChanged
            m_CurrentStep = a_NewState
            StateChanged(a_NewState, a_Trigger)
        End Sub

        ''' <summary>Next on the last step: the pass is done, the wizard starts again at step 1.</summary>
        Private Sub OnProgressBarFinishPressed(ByVal sender As Object, ByVal e As EventArgs) Handles m_ProgressBar.FinishPressed
            Dim l_Arg As New CWizardProgessBar.WizardProgressBarEventArg(1)
            OnCanMoveNext(l_Arg)
            If l_Arg.CanMove Then
                MoveTo(1, CWizardProgessBar.StateChangeTrigger.MoveNextButtonPresed)
            End If
        End Sub

        Private Sub OnProgressBarCancelPressed(ByVal sender As Object, ByVal e As EventArgs) Handles m_ProgressBar.CancelPressed
            MoveTo(1, CWizardProgessBar.StateChangeTrigger.StateSetByProgram)
        End Sub

    End Class

End Namespace
