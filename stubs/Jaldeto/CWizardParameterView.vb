' Stand-in for JALDETO.GUI.CWizardParameterView, the GUI framework's quick setup wizard page that
' shows host parameter controls (outside code that can't be had here).
Imports IKS.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' A quick setup wizard page: argument 0 gives its headline (a key of the host's DTMDataModel
    ''' dictionary), InitializeParameterControls adds
    ''' the parameter controls. Before the wizard closes it, the host calls PrepareToBeClosed and
    ''' waits for ReadyToBeClosed.
    ''' </summary>
    Public Class CWizardParameterView
        Inherits CJaldetoAuxPrivateGUIComm

        Private Const HEADLINE_INDEX As Integer = 0
        Private Const HEADLINE_HEIGHT As Integer = 40
        ''' <summary>The host's dictionary, which holds the headline keys.</summary>
        Private Const HEADLINE_DICTIONARY As String = "DTMDataModel"

        ''' <summary>The parameter controls of the page, as the subclass registers them.</summary>
        Protected m_Dependencies As New CParameterDependencies()
        Private m_Headline As Label
        Private ReadOnly m_HeadlineTranslator As CJaldetoPrivateGUITranslator

        ''' <summary>Raised when the page may now be closed (OnReadyToBeClosed).</summary>
        Public Event ReadyToBeClosed As EventHandler

        Public Sub New()
            MyBase.New()
            m_HeadlineTranslator = New CJaldetoPrivateGUITranslator(Nothing)
            InitializeView()
        End Sub

        ''' <summary>Builds the page: the headline, then the parameter controls for the arguments.</summary>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            m_HeadlineTranslator = New CJaldetoPrivateGUITranslator(a_env, HEADLINE_DICTIONARY, False)
            InitializeView()
            InitializeParameterControls(a_args, a_env)
        End Sub

        Private Sub InitializeView()
            AutoScroll = True
            m_Headline = New Label()
            m_Headline.SetBounds(3, 3, 800, HEADLINE_HEIGHT - 6)
            m_Headline.TextAlign = ContentAlignment.MiddleLeft
            m_Headline.Font = New Font(m_Headline.Font.FontFamily, 11.0!, FontStyle.Bold)
            Controls.Add(m_Headline)
        End Sub

        ''' <summary>Adds the parameter controls of the arguments; the base page has none of its own.</summary>
        Public Overridable Sub InitializeParameterControls(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        End Sub

        ''' <summary>Translates, then shows the headline key of argument 0 in the language.</summary>
        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            m_HeadlineTranslator.RunTranslation(a_strLanguage)
            If FunctionArguments IsNot Nothing AndAlso FunctionArguments.Length > HEADLINE_INDEX AndAlso FunctionArguments(HEADLINE_INDEX) IsNot Nothing Then
                m_Headline.Text = m_HeadlineTranslator.GetEntry(FunctionArguments(HEADLINE_INDEX).Value)
            End If
        End Sub

        ''' <summary>The host is about to close the page; the base page has nothing to finish first.</summary>
        Public Overridable Sub PrepareToBeClosed()
            OnReadyToBeClosed()
        End Sub

        ''' <summary>Tells the host, on the GUI thread, that the page may now be closed.</summary>
        Protected Sub OnReadyToBeClosed()
            RunOnGUIThread(Sub() RaiseEvent ReadyToBeClosed(Me, EventArgs.Empty))
        End Sub

    End Class

    ''' <summary>The parameter controls a wizard page shows, with what each depends on.</summary>
    Public Class CParameterDependencies

        ''' <summary>
        ''' Registers a control; the three dependencies are not used by these pages (Nothing), so no
        ''' control depends on another and nothing is kept.
        ''' </summary>
        Public Sub Add(ByVal a_Control As Control, ByVal a_Dependency1 As Object, ByVal a_Dependency2 As Object, ByVal a_Dependency3 As Object)
        End Sub

    End Class

End Namespace
