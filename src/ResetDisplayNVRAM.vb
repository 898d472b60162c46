Partial Public Class ResetDisplayNVRAM
    Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling

    ''' <summary>
    ''' String to be displayed in case we are waiting for an ALARM_EVENT/END_OF_INIT Frame
    ''' </summary>
    Private m_TextWaitingForDevice As String

    Private m_LabelOverallProgress As System.Windows.Forms.Label
    Private m_Progressbar As System.Windows.Forms.ProgressBar

    Private Const TRANSLATION_ID_OVERALL_PROGRESS As String = "Reset_NVRAM.OVERALL_PROGRESS"
    Private Const TRANSLATION_USER_QUESTION As String = "Reset_NVRAM.USER_QUESTION"

    Private Const LABEL_HEADLINE_POSITION_START_X As Int32 = 10
    Private Const LABEL_HEADLINE_POSITION_START_Y As Int32 = 10

    Private Const LABEL_HEADLINE_SIZE_X As Int32 = 200
    Private Const LABEL_HEADLINE_SIZE_Y As Int32 = 16

    'constants for progressbar
    Private Const LABEL_OVERALL_PROGRESS_POSITION_X As Int32 = 10
    ''' <summary>
    ''' The label and the progress bar share the same position in Panel2. The bar is 600 wide and
    ''' covers the label while a run is visible.
    ''' </summary>
    Private Const LABEL_OVERALL_PROGRESS_POSITION_Y As Int32 = 13
    Private Const LABEL_OVERALL_PROGRESS_SIZE_X As Int32 = 150
    Private Const LABEL_OVERALL_PROGRESS_SIZE_Y As Int32 = 16

    'constants for the progressbar
    Private Const PROGRESSBAR_POSITION_X As Int32 = 10
    Private Const PROGRESSBAR_POSITION_Y As Int32 = 13
    Private Const PROGRESSBAR_SIZE_X As Int32 = 600
    Private Const PROGRESSBAR_SIZY_Y As Int32 = 16

    Private Const LABEL_FUNCTION_POSITION_START_X As Int32 = 10
    Private Const Label_FUNCTION_SIZE_X As Int32 = 200
    Private Const Label_FUNCTION_SIZE_Y As Int32 = 16

    Private Const TEXTBOX_POSITION_START_X As Int32 = 230
    Private Const TEXTBOX_Size_X As Int32 = 93
    Private Const TEXTBOX_Size_Y As Int32 = 20

    Private Const LABEL_UNITS_POSITION_START_X As Int32 = 330
    Private Const LABEL_UNITS_SIZE_X As Int32 = 40
    Private Const LABEL_UNITS_SIZE_Y As Int32 = 16

    Private Const BUTTON_EXCECUTE_POSITION_START_X As Int32 = 400
    Private Const BUTTON_EXCECUTE_SIZE_X As Int32 = 130
    Private Const BUTTON_EXCECUTE_SIZE_Y As Int32 = 20

    Private Const FUNCTION_ARRAY_START_Y As Int32 = 65
    Private Const FUNCTION_ARRAY_GAP_X As Int32 = 28

    ''' <summary>
    ''' Represents the possible states of the private function
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum MyState
        ''' <summary>
        ''' States follow Initial, SetupCommunication, PerformingResetNVRAMFunction,
        ''' AbortCommunication, then back to Initial.
        ''' </summary>
        Initial = 0
        SetupCommunication = 1
        PerformingResetNVRAMFunction = 2
        AbortCommunication = 3
    End Enum

    Private m_MyState As MyState

    ''' <summary>
    ''' Represents the data passed to the private function via arguments
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure ArgData
        ''' <summary>
        ''' The field order matches the index order of FunctionArguments used in
        ''' InitializeParameter.
        ''' </summary>
        Dim headLine As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionLabel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionButton As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionCodeValue As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim doWaiting As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    Private m_ArgData As ArgData
    Private m_Functions As Collection = New Collection

#Region "Puclic Functions"

    ''' <summary>
    ''' Constructor - This constructor is called by the compiler's designer and uses the parameterless constructor.
    ''' Manual calls to this method are not expected.
    ''' </summary>
    ''' <remarks>
    ''' IMPORTNT NOTE
    ''' This method must not be modified. If you like to write your own initialization code, 
    ''' please use the constructor with the parameters (IFunctionArgument[] a_args, IAppEnvironment a_env)
    ''' </remarks>
    Public Sub New()
        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Constructor - Use this constructor for your initialization routines.
    ''' </summary>
    ''' <param name="a_args">The function's arguments</param>
    ''' <param name="a_env">The expected application environment</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Designer.
        InitializeComponent()

        'Initialize your variables and controls (e.g. dropdowns) here.
        'You may call the according methods defined this class.
        InitializeParameter()

        ' Do necessary initialization for translation and language support 
        Me.Translator.AddDictionaryFile("DTMFunctions")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' The dictionaries are added first so that GetEntry can resolve the ids.
        Me.SetLanguage(Me.AppEnvironment.Language)

    End Sub


    ''' <summary>
    ''' Supports runtime change languages
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' This needs InitializeParameter to have run, because m_ArgData and m_LabelOverallProgress
        ' are only set there.
        Me.LabelHeadline.Text = Me.Translator.GetEntry(Me.m_ArgData.headLine.Value)

        'Translates the units defined in the translation file (*.dic)
        Me.m_LabelOverallProgress.Text = Me.Translator.GetEntry(TRANSLATION_ID_OVERALL_PROGRESS)

        Me.Label1RestFunctionName.Text = Me.Translator.GetEntry(Me.m_ArgData.functionLabel.Value)
        Me.PerformResetNVRAMButton.Text = Me.Translator.GetEntry(Me.m_ArgData.functionButton.Value)
    End Sub

#End Region

#Region "Private Functions"

    Private Sub InitializeParameter()
        Me.Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        Me.m_MyState = MyState.Initial

        Me.m_Functions = New Collection

        ' The argument positions are fixed. At least 11 arguments are required, and fewer throws
        ' here.
        Me.m_ArgData.headLine = Me.FunctionArguments(0)
        Me.m_ArgData.functionScope = Me.FunctionArguments(1)
        Me.m_ArgData.functionChannel = Me.FunctionArguments(2)
        Me.m_ArgData.functionCode = Me.FunctionArguments(3)
        Me.m_ArgData.functionStep = Me.FunctionArguments(4)
        Me.m_ArgData.functionState = Me.FunctionArguments(5)
        Me.m_ArgData.functionTime = Me.FunctionArguments(6)
        Me.m_ArgData.functionLabel = Me.FunctionArguments(7)
        Me.m_ArgData.functionButton = Me.FunctionArguments(8)
        Me.m_ArgData.functionCodeValue = Me.FunctionArguments(9)
        Me.m_ArgData.doWaiting = Me.FunctionArguments(10)

        'Initialization of the overall progress
        Me.m_LabelOverallProgress = New System.Windows.Forms.Label
        Me.m_LabelOverallProgress.AutoSize = False
        Me.m_LabelOverallProgress.Location = New Point(LABEL_OVERALL_PROGRESS_POSITION_X, LABEL_OVERALL_PROGRESS_POSITION_Y)
        Me.m_LabelOverallProgress.Size = New System.Drawing.Size(LABEL_OVERALL_PROGRESS_SIZE_X, LABEL_OVERALL_PROGRESS_SIZE_Y)
        Me.Panel2.Controls.Add(Me.m_LabelOverallProgress)

        'Initialization of the progressbar
        Me.m_Progressbar = New System.Windows.Forms.ProgressBar
        Me.m_Progressbar.Location = New Point(PROGRESSBAR_POSITION_X, PROGRESSBAR_POSITION_Y)
        Me.m_Progressbar.Name = "ProgressBar1"
        Me.m_Progressbar.Size = New Size(PROGRESSBAR_SIZE_X, PROGRESSBAR_SIZY_Y)
        ' The bar's milestones are 100 when connected, 200 after the reset command, 200..299 while
        ' waiting and 400 after the abort.
        Me.m_Progressbar.Maximum = 400
        Me.m_Progressbar.Step = 1
        Me.m_Progressbar.Value = 0
        Me.m_Progressbar.TabIndex = 100
        Me.m_Progressbar.Visible = False
        Me.Panel2.Controls.Add(Me.m_Progressbar)
    End Sub

    ''' <summary>
    ''' Set the variables to init state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetStateToInitial()

        ' Hiding the bar and resetting it to 0 here means every path back to Initial leaves the
        ' panel ready for a new run.
        Me.m_Progressbar.Value = 0
        Me.m_Progressbar.Visible = False

        Me.m_MyState = MyState.Initial

        Me.PerformResetNVRAMButton.Enabled = True
    End Sub


    ''' <summary>
    ''' starts the Reset NVRAM function
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PerformResetHMI_NVRAM_Function()
        'initiate a synchrone function run
        Me.m_ArgData.functionScope.IntValue = 0
        Me.m_ArgData.functionChannel.IntValue = 250
        ' The code value taken from the arguments also decides whether the wait happens in
        ' CommTransactionsFinished_S.
        Me.m_ArgData.functionCode.IntValue = Me.m_ArgData.functionCodeValue.IntValue
        Me.m_ArgData.functionStep.IntValue = 1
        'Sets current state
        Me.m_MyState = MyState.PerformingResetNVRAMFunction

        ' Only scope, channel, code and step are written. The state is switched before the write.
        WriteToDevice(New IKS.DTM.PrivateFunctions.IFunctionArgument() {m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep})
    End Sub

    ''' <summary>
    ''' Handles the establishment of the function's communication
    ''' </summary>
    ''' <param name="status"></param>
    ''' <remarks></remarks>
    Private Sub FunctionDeviceControlCommunicationEstablished(ByVal status As Integer) Handles MyBase.DeviceControlCommunicationEstablished

        'If all is ok (status <= 1) -> do function
        If (Me.m_MyState = MyState.SetupCommunication) And (status <= 1) Then
            ' Any status of 1 or less, including negative values, counts as success.
            Me.m_Progressbar.Value = 100
            PerformResetHMI_NVRAM_Function()
            'If Error status = 2
        ElseIf (Me.m_MyState = MyState.SetupCommunication) And (status = 2) Then
            ' Statuses 2 and 3 return to Initial. Any other status above 1 leaves the state and
            ' the disabled button as they are.
            SetStateToInitial()
            'If Error status = 3
        ElseIf (Me.m_MyState = MyState.SetupCommunication) And (status = 3) Then
            SetStateToInitial()
        ElseIf (Me.m_MyState <> MyState.SetupCommunication) Then
            'Communication is not established in this state -> set it to Initial
            SetStateToInitial()
        End If

    End Sub

    ''' <summary>
    ''' Handles the abort of the function's communication
    ''' </summary>
    ''' <param name="status"></param>
    ''' <remarks></remarks>
    Private Sub FunctionDeviceControlCommunicationAbortd(ByVal status As Integer) Handles MyBase.DeviceControlCommunicationAbortd

        ' Only status 0 or 1 changes anything here. Other statuses leave the state at
        ' AbortCommunication.
        If (Me.m_MyState = MyState.AbortCommunication) Then
            'If all is ok (status = 0) -> complete the progress and start the timer
            If status = 0 Then

                Me.m_Progressbar.Value = 400
                ' Timer1 keeps its default 100 ms interval. The full bar stays visible for one
                ' tick before the reset.
                Me.Timer1.Start()
            End If

            'If Error status = 1
            If status = 1 Then
                SetStateToInitial()
            End If
        Else
            'Communication is not aborted in this state -> set it to Initial
            SetStateToInitial()
        End If

    End Sub

    ''' <summary>
    ''' Stops the timer and resets the function to its initial state
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' The timer is stopped first so the reset runs only once per completed run.
        Me.Timer1.Stop()
        SetStateToInitial()
    End Sub

    ''' <summary>
    ''' Click Event of the reset button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ButtonFunctionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PerformResetNVRAMButton.Click

        ' Both checks require Initial, so a click during a run does nothing.
        If (Me.m_MyState = MyState.Initial) And (Me.ICommunication Is Nothing) Then
            Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

        If (Me.m_MyState = MyState.Initial) And (Me.ICommunication IsNot Nothing) Then
            ' Inquire if Reset Disblay NVRAM shall be done
            Dim user_ans As DialogResult = Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(TRANSLATION_USER_QUESTION), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If user_ans = Windows.Forms.DialogResult.Yes Then ' user pressed Yes
                ' The button is disabled to block a second run. SetStateToInitial is the only
                ' place that enables it again.
                Me.PerformResetNVRAMButton.Enabled = False

                'Builds a device control -> It allows the establishment of a communication to do a function
                Me.m_MyState = MyState.SetupCommunication
                Me.m_Progressbar.Visible = True
                ' From here the run continues only through the communication events. Each of them
                ' returns to Initial when it arrives in an unexpected state.
                CreateDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles the CommTransactionsFinished_S event of the FunctionControlBase class. 
    ''' Depending on the current state new communication topics are started.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UserControl_CommTransactionsFinished_S() Handles MyBase.CommTransactionsFinished_S
        Dim retStatus As Integer

        'if the status inside the argument functionState is 255, the function is reset
        retStatus = Me.m_ArgData.functionState.IntValue
        ' A 255 in functionState resets the panel in any state. It is checked before the state
        ' test, so no abort is sent.
        If retStatus = 255 Then
            'reset the Variables
            Me.SetStateToInitial()
            Exit Sub
        End If

        'Reset has been executed -> abort the device control communication
        If Me.m_MyState = MyState.PerformingResetNVRAMFunction Then

            ' The state is set before the wait so that a reentrant CommTransactionsFinished_S does
            ' not repeat the abort.
            Me.m_MyState = MyState.AbortCommunication
            Me.m_Progressbar.Value = 200

            'Wait the given time before aborting the communication
            If m_ArgData.functionCodeValue.IntValue = 15 Then
                Dim timeStandingStill As Int32 = m_ArgData.doWaiting.IntValue
                Dim timeStep As Int32 = 50

                ' Waits on the UI thread in 50 ms steps and calls DoEvents so the bar repaints. A
                ' zero or negative doWaiting skips the wait. Events handled during DoEvents
                ' already see AbortCommunication, so a click does nothing.
                While timeStandingStill > 0
                    ' Maps elapsed wait time onto 199..299 of the bar. Example: doWaiting = 2000
                    ' gives 200 + 50 * (2 - 2) - 1 = 199 on the first pass, 249 with 1000 left,
                    ' and 296 with 50 left. The value always stays below 300.
                    Me.m_Progressbar.Value = CInt(200 + 100 / (m_ArgData.doWaiting.IntValue / 1000) * (m_ArgData.doWaiting.IntValue / 1000 - timeStandingStill / 1000) - 1)
                    System.Threading.Thread.Sleep(timeStep)
                    timeStandingStill -= timeStep
                    Application.DoEvents()
                End While

            End If

            'Initiate a new communication to abort the Special Function
            AbortDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
        End If

    End Sub

    ''' <summary>
    ''' Handles the CommTransactionsFinishedWithError_S event of the FunctionControlBase class.
    ''' In this event handler you may handle communication errors which may occur.
    ''' </summary>
    ''' <param name="a_args">The eventargs holding the communication item identifier, the corresponding command class, the response class and the error code</param>
    ''' <remarks></remarks>
    Private Sub UserControl_CommTransactionsFinishedWithError_S(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError_S

        'reset the Variables
        Me.SetStateToInitial()

    End Sub

#End Region

End Class
