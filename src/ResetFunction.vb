' Runs one device reset function from a button through a four-state machine driven by
' communication events. A confirmed click opens device-control communication. A successful setup
' writes scope 0, channel 250, the configured function code and step 1. A finished transaction
' optionally waits and then aborts the communication, and a successful abort fills the progress
' bar and lets Timer1 return to the initial state. Unexpected events and errors also fall back
' through SetStateToInitial. The eleven function arguments are cached in m_ArgData once, and the
' same argument objects are both written and passed to the communication calls.
Imports System.Threading
Imports JALDETO.GUI
Imports JALDETO.GUI.Protocols.HART
Imports JALDETO.GUI.Controls

Public Class ResetFunction

    'NE112
    Private Const TRANSLATION_ID_OVERALL_PROGRESS As String = "Reset.OVERALL_PROGRESS"
    Private Const TRANSLATION_USER_QUESTION As String = "Reset.UserQuestion"

    ''' <summary>
    ''' Holds the function arguments by role. Scope, channel, code and step are overwritten before
    ''' each write. functionCodeValue is only read as the source of the code, and doWaiting holds a
    ''' wait in milliseconds.
    ''' </summary>
    Private Structure ArgData
        'args
        Public headLine As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        ''' <summary>
        ''' Checked after each finished transaction; a value of 255 ends the sequence.
        ''' </summary>
        Public functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionLabel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionButton As IKS.DTM.PrivateFunctions.IFunctionArgument

        Public functionCodeValue As IKS.DTM.PrivateFunctions.IFunctionArgument


        Public doWaiting As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure
    Private Enum MyState
        Initial = 0
        SetupCommunication = 1
        PerformingResetFunction = 2
        AbortCommunication = 3
    End Enum

    'prog bar
    Private Const LABEL_HEADLINE_POSITION_START_X As Integer = 10
    Private Const LABEL_HEADLINE_POSITION_START_Y As Integer = 10
    Private Const LABEL_HEADLINE_SIZE_X As Integer = 200
    Private Const LABEL_HEADLINE_SIZE_Y As Integer = 16
    Private Const LABEL_OVERALL_PROGRESS_POSITION_X As Integer = 10
    Private Const LABEL_OVERALL_PROGRESS_POSITION_Y As Integer = 13
    Private Const LABEL_OVERALL_PROGRESS_SIZE_X As Integer = 150
    Private Const LABEL_OVERALL_PROGRESS_SIZE_Y As Integer = 16
    Private Const PROGRESSBAR_POSITION_X As Integer = 10
    Private Const PROGRESSBAR_POSITION_Y As Integer = 13
    Private Const PROGRESSBAR_SIZE_X As Integer = 600
    Private Const PROGRESSBAR_SIZY_Y As Integer = 16
    'functions
    Private Const LABEL_FUNCTION_POSITION_START_X As Integer = 10
    Private Const Label_FUNCTION_SIZE_X As Integer = 200
    Private Const Label_FUNCTION_SIZE_Y As Integer = 16
    Private Const TEXTBOX_POSITION_START_X As Integer = 230
    Private Const TEXTBOX_Size_X As Integer = 93
    Private Const TEXTBOX_Size_Y As Integer = 20
    Private Const LABEL_UNITS_POSITION_START_X As Integer = 330
    Private Const LABEL_UNITS_SIZE_X As Integer = 40
    Private Const LABEL_UNITS_SIZE_Y As Integer = 16
    Private Const BUTTON_EXCECUTE_POSITION_START_X As Integer = 400
    Private Const BUTTON_EXCECUTE_SIZE_X As Integer = 130
    Private Const BUTTON_EXCECUTE_SIZE_Y As Integer = 20
    'start of the function rows. See System_Prog_OptiwaveXsoA as example
    Private Const FUNCTION_ARRAY_START_Y As Integer = 65
    Private Const FUNCTION_ARRAY_GAP_X As Integer = 28

    ''' <summary>
    ''' Tracks the step of the reset sequence; the communication event handlers compare it with the
    ''' step they expect and go back to Initial on a mismatch.
    ''' </summary>
    Private m_MyState As MyState
    Private m_ArgData As ArgData

    Private m_Functions As New Collection
    Private m_TextWaitingForDevice As String
    Private m_LabelOverallProgress As Label
    Private m_Progressbar As ProgressBar

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' constructor
    ''' Arguments: array of
    ''' HEADLINE = 0
    ''' FUNCTION_SCOPE = 1
    ''' FUNCTION_CHANNEL = 2
    ''' FUNCTION_CODE = 3
    ''' FUNCTION_STEP = 4
    ''' FUNCTION_STATE = 5
    ''' FUNCTION_TIME = 6
    ''' FUNCTION_LABEL = 7
    ''' FUNCTION_BUTTON = 8
    ''' RESET_FUNKTION_VALUE = 9
    ''' WAITING_TIME = 10
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Must run before SetLanguage, which reads m_ArgData and m_LabelOverallProgress, both set
        ' up there.
        InitializeParameter()
        ' Both dictionaries are registered before SetLanguage so the headline, label and button
        ' keys can be looked up.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        SetLanguage(AppEnvironment.Language)

    End Sub

    ''' <summary>
    ''' Initializes all parameter of this user-control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeParameter()
        Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION


        m_MyState = MyState.Initial
        m_FUnctions = New Collection

        m_ArgData.headLine = FunctionArguments(0)
        m_ArgData.functionScope = FunctionArguments(1)
        m_ArgData.functionChannel = FunctionArguments(2)
        m_ArgData.functionCode = FunctionArguments(3)
        m_ArgData.functionStep = FunctionArguments(4)
        m_ArgData.functionState = FunctionArguments(5)
        m_ArgData.functionTime = FunctionArguments(6)
        m_ArgData.functionLabel = FunctionArguments(7)
        m_ArgData.functionButton = FunctionArguments(8)
        m_ArgData.functionCodeValue = FunctionArguments(9)
        m_ArgData.doWaiting = FunctionArguments(10)

        'prog bar
        m_LabelOverallProgress = New Label
        m_LabelOverallProgress.AutoSize = False
        m_LabelOverallProgress.Location = New System.Drawing.Point(LABEL_OVERALL_PROGRESS_POSITION_X, LABEL_OVERALL_PROGRESS_POSITION_Y)
        m_LabelOverallProgress.Size = New System.Drawing.Size(LABEL_OVERALL_PROGRESS_SIZE_X, LABEL_OVERALL_PROGRESS_SIZE_Y)
        Panel2.Controls.Add(m_LabelOverallProgress)

        m_Progressbar = New ProgressBar()
        m_Progressbar.Location = New System.Drawing.Point(PROGRESSBAR_POSITION_X, PROGRESSBAR_POSITION_Y)
        m_Progressbar.Name = "ProgressBar1"
        m_Progressbar.Size = New System.Drawing.Size(PROGRESSBAR_SIZE_X, PROGRESSBAR_SIZY_Y)
        ' The bar runs from 0 to 400: 100 after setup, 200 after the write, and up to about 296
        ' during the wait. It reaches 400 on a successful abort.
        m_Progressbar.Maximum = 400
        m_Progressbar.Step = 1
        m_Progressbar.Value = 0
        m_Progressbar.TabIndex = 100
        ' The bar stays hidden until the user confirms a reset.
        m_Progressbar.Visible = False
        Panel2.Controls.Add(m_Progressbar)

    End Sub
    ''' <summary>
    ''' Translates all parameter of this user-control to the selected language out of HART devices dictionary file
    ''' </summary>
    ''' <param name="a_strLanguage">Selected language</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        LabelHeadline.Text = Translator.GetEntry(m_ArgData.headLine.Value)
        m_LabelOverallProgress.Text = Translator.GetEntry(TRANSLATION_ID_OVERALL_PROGRESS)
        Label1RestFunctionName.Text = Translator.GetEntry(m_ArgData.functionLabel.Value)
        Button1PerformReset.Text = Translator.GetEntry(m_ArgData.functionButton.Value)

    End Sub

    ''' <summary>
    ''' Common exit for success, cancellation and error paths; afterwards a new click can start the
    ''' sequence again.
    ''' </summary>
    Private Sub SetStateToInitial()
        m_Progressbar.Value = 0
        m_Progressbar.Visible = False
        m_MyState = MyState.Initial
        Button1PerformReset.Enabled = True
    End Sub

    Private Sub PerformResetFunction()

        ' These four argument objects are the ones passed to WriteToDevice below, so the values
        ' set here are what the device receives.
        m_ArgData.functionScope.IntValue = 0
        m_ArgData.functionChannel.IntValue = 250 'func-channel
        m_ArgData.functionCode.IntValue = m_ArgData.functionCodeValue.IntValue
        m_ArgData.functionStep.IntValue = 1

        ' The state is set before the write so the finish handler recognizes the completed
        ' transaction as the reset write.
        m_MyState = MyState.PerformingResetFunction

        WriteToDevice(New IKS.DTM.PrivateFunctions.IFunctionArgument() {m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep})
    End Sub

    Private Sub FunctionDeviceControlCommunicationEstablished(ByVal status As Integer) Handles Me.DeviceControlCommunicationEstablished

        ' Status 0 or 1 counts as success, 2 and 3 end the sequence, and any call outside
        ' SetupCommunication is treated as out of order.
        If (m_MyState = MyState.SetupCommunication) And (status <= 1) Then
            'successfull, now perform function and do next step in state machine: abort communication
            m_Progressbar.Value = 100
            PerformResetFunction()
        ElseIf (m_MyState = MyState.SetupCommunication) And (status = 2) Then
            'no lock: leave
            SetStateToInitial()
        ElseIf (m_MyState = MyState.SetupCommunication) And (status = 3) Then
            'failure
            SetStateToInitial()
        ElseIf Not (m_MyState = MyState.SetupCommunication) Then
            'something went wrong, abort!
            SetStateToInitial()
        End If

    End Sub
    Private Sub FunctionDeviceControlCommunicationAbortd(ByVal status As Integer) Handles Me.DeviceControlCommunicationAbortd
        ' Only an abort that follows the reset write is expected. Status 0 completes the sequence
        ' after a delay via Timer1, and status 1 ends it at once.
        If (m_MyState = MyState.AbortCommunication) Then
            If status = 0 Then
                m_Progressbar.Value = 400
                Timer1.Start()
            End If
            If (status = 1) Then
                Me.SetStateToInitial()

            End If
        Else
            'something went wrong, abort!
            SetStateToInitial()
        End If
    End Sub

    'timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopping first makes the tick one-shot, so the return to Initial happens once per
        ' successful run.
        Timer1.Stop()

        SetStateToInitial()
    End Sub

    Private Sub ButtonFunctionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click

        ' Both checks run in turn on one click. Without a communication object only the notice
        ' appears; with one, the confirmation is asked. In other states the click does nothing.
        If (m_MyState = MyState.Initial) And ICommunication Is Nothing Then
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        If (m_MyState = MyState.Initial) And Not ICommunication Is Nothing Then

            If AppEnvironment.ShowMessage(Translator.GetEntry(TRANSLATION_USER_QUESTION), _
                                          "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                'setup communication with device

                'prog bar
                Button1PerformReset.Enabled = False
                ' State is set before CreateDeviceControlCommunication so the established-event
                ' handler finds SetupCommunication.
                m_MyState = MyState.SetupCommunication
                m_Progressbar.Visible = True

                CreateDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
            End If


        End If
    End Sub

    Private Sub UserControl_CommTransactionsFinished_S() Handles Me.CommTransactionsFinished_S

        ' A function state of 255 ends the sequence whatever step is current.
        If m_ArgData.functionState.IntValue = 255 Then
            SetStateToInitial()
        Else
            'check if commtransaction sucessfull executed
            If m_MyState = MyState.PerformingResetFunction Then
                m_MyState = MyState.AbortCommunication
                m_Progressbar.Value = 200

                ' Only function code value 3 waits. The loop counts tx down from doWaiting in 50
                ' ms steps, so it runs about doWaiting/50 times and not at all for zero.
                If (m_ArgData.functionCodeValue.IntValue = 3) Then
                    Dim tx As Integer = m_ArgData.doWaiting.IntValue
                    While tx > 0
                        ' Simplifies to 199 + 100 * (doWaiting - tx) / doWaiting. With doWaiting =
                        ' 2000, tx = 2000 gives 199, tx = 1000 gives 249, and the last pass (tx =
                        ' 50) gives 296.5, which CInt rounds to 296.
                        m_Progressbar.Value = CInt(200 + (100 / (m_ArgData.doWaiting.IntValue / 1000) * (m_ArgData.doWaiting.IntValue / 1000 - tx / 1000)) - 1)
                        Thread.Sleep(50)
                        tx = tx - 50
                        ' Sleep blocks the UI thread, so DoEvents lets the form repaint the bar
                        ' between steps; the button is already disabled during the wait.
                        System.Windows.Forms.Application.DoEvents()
                    End While
                End If

                ' The result of the abort returns through the aborted-event handler, which now
                ' finds AbortCommunication.
                AbortDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
            End If
        End If

    End Sub

    Private Sub UserControl_CommTransactionsFinishedWithError_S(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError_S

        ' A failed transaction in any step drops back to Initial without showing a message.
        SetStateToInitial()

    End Sub

End Class
