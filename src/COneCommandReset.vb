' Provides a control that, after a yes/no confirmation, writes one configured function argument to
' the device through the base class. The constructor loads translation dictionaries, creates the
' tooltip, applies the translated texts taken from the function arguments, and disables the
' control with a message when no communication object exists. A click moves the state field to
' PerformingReset and disables the button. The base class's transaction-finished or error event
' then re-enables the button and returns the state to WaitingForUserInput.
Option Explicit On
Option Strict On

Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports System.Windows.Forms

'''*************************************************************************************************
''' <summary>
'''     Herstellerspezifische Funktion zum Reset der Software
''' </summary>
'''*************************************************************************************************
<CLSCompliantAttribute(False)> _
Partial Public Class COneCommandReset
    Inherits CJaldetoAuxPrivateGUIComm

#Region "Aufzählungen"

    ''' <summary>
    ''' Two states: the button may be acted on, or a write is in flight and further clicks are
    ''' ignored.
    ''' </summary>
    Private Enum MyState
        WaitingForUserInput
        PerformingReset
    End Enum

#End Region '#Region "Aufzählungen"

#Region "Enumerationen"

    ''' <summary>
    ''' Read by the click handler and both transaction handlers. Only InitializeParameter,
    ''' AbortPendingEditSession and those transaction handlers change it.
    ''' </summary>
    Private m_MyState As MyState

#End Region '#Region "Enumerationen"

#Region "Membervariablen"

    ''' <summary>
    ''' Created in InitializeParameter, so it exists before SetLanguage first uses it.
    ''' </summary>
    Private m_Tooltip As ToolTip

#End Region '#Region "Membervariablen"

#Region "Konstanten"

    ''' <summary>
    ''' Indexes into FunctionArguments. SetLanguage reads indexes 0 to 3 without a length check, so
    ''' at least four arguments must be passed.
    ''' </summary>
    Private Const HEADLINE_TEXT_INDEX As Integer = 0
    Private Const RESET_FUNCTION_NAME_TEXT_INDEX As Integer = 1
    Private Const BUTTON_PERFORM_ACTION_TEXT_INDEX As Integer = 2
    Private Const MESSAGE_DEVICE_NOT_CONNECTED_INDEX As Integer = 3
    Private Const COMMUNICATION_ABORT_PARAMETER_INDEX As Integer = 4
    Private Const USER_QUESTION_REALLY_PERFORM As Integer = 5

    ''' <summary>
    ''' Index 5 is also read as the confirmation question in the click handler.
    ''' </summary>
    Private Const HELP_TEXT_INDEX As Integer = 5

#End Region '#Region "Konstanten"

#Region "Membervariablen"

    ''' <summary>
    ''' Filled by SetLanguage and shown by the constructor when no communication is available.
    ''' </summary>
    Private m_DeviceNotConnectedText As String = ""

#End Region '#Region "Membervariablen"

#Region "Konstruktor"

    '''*************************************************************************************************
    ''' <summary>
    '''     Standardkonstruktor.
    ''' </summary>
    '''*************************************************************************************************
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub 'New

    '''*************************************************************************************************
    ''' <summary>
    '''     Konstruktor.
    ''' </summary>
    ''' <param name="a_args">Funktionsargumente im Format
    '''         0: Titel
    '''         1: Text 1
    '''         2: Text 2
    '''         3: Text 3
    '''         4: Pfad zum Parameter
    ''' </param>
    ''' <param name="a_env">Die aktuelle Applicationsumgebung</param>
    '''*************************************************************************************************
    Public Sub New(ByVal a_args() As IFunctionArgument, _
                   ByVal a_env As IAppEnvironment)

        MyBase.New(a_args, a_env)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Dictionaries must be registered before SetLanguage so that Translator.GetEntry can
        ' resolve the argument values.
        Translator.AddDictionaryFile("DTMDataModel")
        Translator.AddDictionaryFile("DTMFunctions")

        'Initialisierung von Elementen
        InitializeParameter()

        ' Uebersetzung
        SetLanguage(AppEnvironment.Language)

        ' The order matters here: SetLanguage has already filled m_DeviceNotConnectedText, so the
        ' message shows translated text rather than the initial value.
        If ICommunication Is Nothing Then
            Me.Enabled = False
            a_env.ShowMessage(m_DeviceNotConnectedText, _
                "", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Asterisk, _
                MessageBoxDefaultButton.Button1)
        End If

    End Sub 'New

#End Region '#Region "Konstruktor"

#Region "Methoden"

    '''*************************************************************************************************
    ''' <summary>
    '''     Button "PerformReset" aktivieren
    ''' </summary>
    '''*************************************************************************************************
    Private Sub EnableButton()
        ' Called when the user declines or when a write attempt ends.
        Me.Button1PerformReset.Enabled = True
    End Sub 'EnableButton

    '''*************************************************************************************************
    ''' <summary>
    '''     Button "PerformReset" deaktivieren
    ''' </summary>
    '''*************************************************************************************************
    Private Sub DisableButton()
        Me.Button1PerformReset.Enabled = False
    End Sub 'DisableButton

    '''*************************************************************************************************
    ''' <summary>
    '''     Initialierung von Textelementen, Parametern und Listen.
    ''' </summary>
    '''*************************************************************************************************
    Private Sub InitializeParameter()

        ' Both panels get the same style-guide background colour.
        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        m_MyState = MyState.WaitingForUserInput

        m_Tooltip = New ToolTip()

    End Sub 'InitializeParameter

    ''' <summary>
    ''' Replaces all visible texts from the argument values, so it can be called again on a language
    ''' change. It needs m_Tooltip to exist, which the constructor ensures by calling
    ''' InitializeParameter first.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Translator.GetEntry(FunctionArguments(HEADLINE_TEXT_INDEX).Value)
        Label1RestFunctionName.Text = Translator.GetEntry(FunctionArguments(RESET_FUNCTION_NAME_TEXT_INDEX).Value)
        m_DeviceNotConnectedText = Translator.GetEntry(FunctionArguments(MESSAGE_DEVICE_NOT_CONNECTED_INDEX).Value)
        Button1PerformReset.Text = Translator.GetEntry(FunctionArguments(BUTTON_PERFORM_ACTION_TEXT_INDEX).Value)

        ' Online-Hilfe
        If FunctionArguments.Length > HELP_TEXT_INDEX Then
            ' Clears earlier tooltips so that repeated language changes replace them instead of
            ' adding more.
            m_Tooltip.RemoveAll()
            ' The value is in milliseconds, so tooltips stay visible for 15 seconds.
            m_Tooltip.AutoPopDelay = 15000
            m_Tooltip.SetToolTip(Label1RestFunctionName, Translator.GetEntry(FunctionArguments(HELP_TEXT_INDEX).Value))
            m_Tooltip.SetToolTip(Button1PerformReset, Translator.GetEntry(FunctionArguments(HELP_TEXT_INDEX).Value))
        End If

    End Sub 'SetLanguage

#End Region '#Region "Methoden"

#Region "Eventhandler"

    '''*************************************************************************************************
    ''' <summary>
    '''     Löst Ausführung der Funktion aus
    ''' </summary>
    '''*************************************************************************************************
    Private Sub Button1PerformReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click
        ' While a write is in flight (PerformingReset), clicks do nothing.
        If m_MyState = MyState.WaitingForUserInput Then
            ' The button is disabled before the modal question, so it stays disabled if the user
            ' confirms and the write starts.
            DisableButton()
            If AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(USER_QUESTION_REALLY_PERFORM).Value), _
                "", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                AbortPendingEditSession()
            Else
                ' The state was not changed, so the control is ready for another attempt.
                EnableButton()
            End If
        End If
    End Sub 'Button1PerformReset_Click

    '''*************************************************************************************************
    ''' <summary>
    '''     Behandlung wenn Elemente non-aktiv werden sollen
    ''' </summary>
    '''*************************************************************************************************
    Private Sub OnUpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' Enablement follows AppEnvironment.Communication each time the base class finishes
        ' updating the external control.
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub 'OnUpdateDataToExternalControlFinished

#End Region 'region "Eventhandler"

#Region "Functional-Eventhandler"

    Private Sub AbortPendingEditSession()
        ' The state is set before writing, so the finished events can tell this write apart from
        ' other transactions.
        m_MyState = MyState.PerformingReset
        ' Arg(0) declares an array with upper bound 0, that is, exactly one element holding the
        ' argument at index 4.
        Dim arg(0) As IFunctionArgument
        arg(0) = FunctionArguments(COMMUNICATION_ABORT_PARAMETER_INDEX)
        WriteToDevice(arg)
    End Sub 'AbortPendingEditSession

    Private Sub OnCommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        ' On error the button is re-enabled only after this control's own write. The state is
        ' reset in every case, so an error always leaves the control accepting input.
        If m_MyState = MyState.PerformingReset Then
            EnableButton()
        End If
        m_MyState = MyState.WaitingForUserInput
    End Sub 'OnCommTransactionsFinishedWithError

    Private Sub OnCommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' A successful finish changes nothing unless this control started the write, so unrelated
        ' transactions leave the state and button untouched.
        If m_MyState = MyState.PerformingReset Then
            EnableButton()
            m_MyState = MyState.WaitingForUserInput
        End If
    End Sub

#End Region 'Functional-EventHandler

End Class 'COneCommandReset
