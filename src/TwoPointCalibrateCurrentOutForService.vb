' Runs a two-point calibration of a device current output as wizard pages. Page 3 starts a device
' function step and lets the user send the low-point value, page 4 does the same for the high
' point, and page 5 ends the function. Every device read or write is issued with m_MyState set to
' the step that should follow. UserControl_CommTransactionsFinished dispatches on that state when
' the transaction completes, so each sequence advances one callback at a time. Before step 1 the
' code reads the function status and, if another function is active, asks for or forces its
' termination and polls until the device is idle.
Option Strict On
<System.CLSCompliant(False)> _
Public Class TwoPointCalibrateCurrentOutForService
    Inherits JALDETO.GUI.CWizardCtrl

    ''' <summary>
    ''' Positions of each entry in FunctionArguments. Index 0 is a translation key for the caption,
    ''' 1 to 7 are the device parameters read and written during calibration, and 8 to 17 are
    ''' translation keys for the page texts and the failure message.
    ''' </summary>
    Private Const TEXT_HEADLINE_INDEX As Integer = 0
    Private Const PARAMETER_FUNCTION_SCOPE_INDEX As Integer = 1
    Private Const PARAMETER_FUNCTION_CHANNEL_INDEX As Integer = 2
    Private Const PARAMETER_FUNCTION_CODE_INDEX As Integer = 3
    Private Const PARAMETER_FUNCTION_STEP_INDEX As Integer = 4
    Private Const PARAMETER_FUNCTION_STATE_INDEX As Integer = 5
    Private Const PARAMETER_REMAINING_TIME_INDEX As Integer = 6
    Private Const PARAMETER_USER_INPUT_CURRENT_OUTPUT_VALUE_INDEX As Integer = 7

    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP0_INDEX As Integer = 8
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP1_INDEX As Integer = 9
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_INDEX As Integer = 10
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE_INDEX As Integer = 11
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE_INDEX As Integer = 12
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_INDEX As Integer = 13
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE As Integer = 14
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE_INDEX As Integer = 15
    Private Const TEXT_CURRENT_OUTPUT_CALIBRATION_STEP4_INDEX As Integer = 16
    Private Const TEXT_DEVICE_FUNCTION_FAILED_INDEX As Integer = 17

    ''' <summary>
    ''' Translation keys that InitializeParameter reads from FunctionArguments and SetLanguage
    ''' resolves into label and button texts.
    ''' </summary>
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE As String
    Private TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE As String
    Private TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE As String
    Private NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 As String

    Private Const NAME_CAPTION_METHOD_RUNNING As String = "CAPTION_METHOD_RUNNING"
    Private Const NAME_MESSAGE_METHOD_RUNNING As String = "MSG_METHOD_RUNNING_WITH_USER_QUESTION"

    ''' <summary>
    ''' Limit on re-reads while the device reports a function still busy. The counter starts at -1,
    ''' so five re-reads are issued and the sixth wait exceeds the limit and resets the wizard.
    ''' </summary>
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4

    ''' <summary>
    ''' Both value textboxes use this spot, one on Panel3 and one on Panel4; StateChanged shows only
    ''' one panel at a time.
    ''' </summary>
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_X As Integer = 135
    Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_Y As Integer = 170
    Private Const TEXTBOX_CURRENT_VALUE_Size_X As Integer = 120
    Private Const TEXTBOX_CURRENT_VALUE_Size_Y As Integer = 19

    ''' <summary>
    ''' References to the parameter objects taken from FunctionArguments. The device sequences set
    ''' their IntValue before writes and inspect them after a read completes.
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public userInputCurrentOutputValue As IKS.DTM.PrivateFunctions.IFunctionArgument

    End Structure

    ''' <summary>
    ''' Wizard step shown before the current one. StateChanged uses a value of 3 or 4 to forward an
    ''' arrival at step 1 on to the abort page, and the user's No answer clears it to 0 so the reset
    ''' lands on page 1.
    ''' </summary>
    Private m_PreviousState As Integer = 0

    Private m_Arguments As ArgData


    ''' <summary>
    ''' Each value names what the pending device transaction is for. It is set just before
    ''' ReadFromDevice or WriteToDevice and read by the completion handler. DoNothing means no
    ''' sequence is pending, which also lets Close skip its question.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing = 0
        CreateCommunication_CheckFunctionRunning
        CreateCommunication_TerminatingRunningFunction
        CreateCommunication_WaitingForFunctionTermination
        DeviceFunctionStep1
        WaitingForUserInputCalibrationLow
        SendingUserInputCalibrationLow
        CanDoUserInputAgainCalibrationLow
        DeviceFunctionStep2
        WaitingForUserInputCalibrationHigh
        SendingUserInputCalibrationHigh
        CanDoUserInputAgainCalibrationHigh
        AbortCommunication_WaitingForFunctionTermination
        AbortCommunication_ResettingFunctionStep
        AbortCommunication_PerformingResetFunctionStep
        AbortCommunication_WaitingForResetFunctionStep
    End Enum

    Private m_MyState As MyStateMachine
    ''' <summary>
    ''' Shared by all three busy-wait loops. Only CreateDeviceControlCommunication sets it back to
    ''' -1, so waits in the abort sequence add to the count the create sequence already used.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer
    ''' <summary>
    ''' Copied from the environment's PrivateDialogEnabled. When False the code never asks the user:
    ''' it terminates a running function and closes without a question.
    ''' </summary>
    Private m_PrivateDialogsAllowed As Boolean
    Private m_StillRunningFunctionWarningText As String

    ''' <summary>
    ''' Values sent as the low and high calibration points. They are created in code, and each is
    ''' refilled with its default whenever its page is entered.
    ''' </summary>
    Public m_CurrentValueTextBoxForPanel3 As TextBoxDouble
    Public m_CurrentValueTextBoxForPanel4 As TextBoxDouble

    Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' InitializeParameter must run before SetLanguage, because SetLanguage translates the keys
    ''' that InitializeParameter reads from the arguments.
    ''' </summary>
    Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        InitializeComponent()

        Me.Translator.AddDictionaryFile("DTMFunctions")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        Me.InitializeParameter(a_env)

        Me.SetLanguage(Me.AppEnvironment.Language)

        m_PrivateDialogsAllowed = False
        SetPrivateDialogBehaviour()
    End Sub
    Private Sub SetPrivateDialogBehaviour()
        If Me.AppEnvironment.PrivateDialogEnabled Then
            m_PrivateDialogsAllowed = True
        Else
            m_PrivateDialogsAllowed = False
        End If
    End Sub
    ''' <summary>
    ''' Adds the two value textboxes and binds the argument slots and text keys by their fixed
    ''' indices. It enables Next only when a communication object exists; without one it warns the
    ''' user.
    ''' </summary>
    Public Sub InitializeParameter(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        m_CurrentValueTextBoxForPanel3 = New TextBoxDouble
        m_CurrentValueTextBoxForPanel3.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel3.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel3.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel3.TabIndex = 4
        m_CurrentValueTextBoxForPanel3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel3.Controls.Add(m_CurrentValueTextBoxForPanel3)

        m_CurrentValueTextBoxForPanel4 = New TextBoxDouble
        m_CurrentValueTextBoxForPanel4.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
        m_CurrentValueTextBoxForPanel4.Name = "TextBox2"
        m_CurrentValueTextBoxForPanel4.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
        m_CurrentValueTextBoxForPanel4.TabIndex = 4
        m_CurrentValueTextBoxForPanel4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Panel4.Controls.Add(m_CurrentValueTextBoxForPanel4)

        m_Arguments.m_LabelHeadline = Me.FunctionArguments(TEXT_HEADLINE_INDEX)
        m_Arguments.functionScope = Me.FunctionArguments(PARAMETER_FUNCTION_SCOPE_INDEX)
        m_Arguments.functionChannel = Me.FunctionArguments(PARAMETER_FUNCTION_CHANNEL_INDEX)
        m_Arguments.functionCode = Me.FunctionArguments(PARAMETER_FUNCTION_CODE_INDEX)
        m_Arguments.functionStep = Me.FunctionArguments(PARAMETER_FUNCTION_STEP_INDEX)
        m_Arguments.functionState = Me.FunctionArguments(PARAMETER_FUNCTION_STATE_INDEX)
        m_Arguments.functionTime = Me.FunctionArguments(PARAMETER_REMAINING_TIME_INDEX)
        m_Arguments.userInputCurrentOutputValue = Me.FunctionArguments(PARAMETER_USER_INPUT_CURRENT_OUTPUT_VALUE_INDEX)

        NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP0_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP1_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE_INDEX).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE).Value
        TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE_INDEX).Value
        NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 = Me.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP4_INDEX).Value

        Me.m_MyState = MyStateMachine.DoNothing
        If (Me.ICommunication Is Nothing) Then
            Me.NextButtonEnabled = False
            ' Sets the base language first so the warning text below is translated; the class's
            ' own SetLanguage runs only after this method returns.
            MyBase.SetLanguage(Me.AppEnvironment.Language)
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Else
            Me.NextButtonEnabled = True
        End If
    End Sub


    ''' <summary>
    ''' Resolves every stored key through the translator, so calling it again re-translates all
    ''' pages, including the warning shown when a function is still running.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        m_StillRunningFunctionWarningText = Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")

        Caption = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)
        Label1ForPanel1.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP0)
        Label1ForPanel2.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP1)
        Label1ForPanel3.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2)
        Label2ForPanel3.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE)
        Button1ForPanel3.Text = Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE)
        Label1ForPanel4.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3)
        Label2ForPanel4.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE)
        Button1ForPanel4.Text = Translator.GetEntry(TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE)
        Label1ForPanel5.Text = Translator.GetEntry(NAME_CURRENT_OUTPUT_CALIBRATION_STEP4)
    End Sub

    ''' <summary>
    ''' Puts the wizard back to step 1. Together with StateChanged's step-1 case, this sends a user
    ''' on page 3 or 4 to the abort page.
    ''' </summary>
    Private Sub ResetStateMashine()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub

    Private Sub ResetStateMashineWithError()
        m_MyState = MyStateMachine.DoNothing
        Me.CurrentStep = 1
    End Sub

    ''' <summary>
    ''' Called on each page change. It shows only that page's panel and sets which buttons may be
    ''' pressed while the page's device work runs.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        MyBase.StateChanged(a_NewState, a_Trigger)

        Select Case a_NewState
            Case 1
                ' Pages 3 and 4 disable Back, so arriving at step 1 right after them means a
                ' reset. The code then goes to page 5 so the device function is ended. Exit Sub
                ' leaves m_PreviousState unchanged.
                If m_PreviousState = 3 Or m_PreviousState = 4 Then
                    Me.NextButtonEnabled = True
                    Me.CurrentStep = 5
                    Exit Sub
                Else
                    Panel1.Visible = True
                    Panel2.Visible = False
                    Panel3.Visible = False
                    Panel4.Visible = False
                    Panel5.Visible = False
                    Me.BackButtonEnabled = False
                    Me.NextButtonEnabled = True
                    Me.CancelButtonEnabled = True
                    m_MyState = MyStateMachine.DoNothing
                End If
            Case 2
                Panel1.Visible = False
                Panel2.Visible = True
                Panel3.Visible = False
                Panel4.Visible = False
                Panel5.Visible = False
                Me.BackButtonEnabled = True
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
            Case 3
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = True
                Panel4.Visible = False
                Panel5.Visible = False
                ' All buttons stay off until the device confirms step 1. The completion handler
                ' then re-enables the Set button and Cancel, and enables Next only after a value
                ' has been sent.
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Button1ForPanel3.Enabled = False
                ' Default low-point value, restored each time the page is entered.
                m_CurrentValueTextBoxForPanel3.Text = "4.0"
                Me.CreateDeviceControlCommunication()
            Case 4
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = False
                Panel4.Visible = True
                Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                Button1ForPanel4.Enabled = False
                m_CurrentValueTextBoxForPanel4.Text = "20.0"
                CalibrateCurrentOutputStep2()
            Case 5
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = False
                Panel4.Visible = False
                Panel5.Visible = True
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = False
                Me.CancelButtonEnabled = False
                ' Next and Cancel stay off until AbortCommunication_WaitingForResetFunctionStep
                ' finds the function no longer busy.
                Me.AbortDeviceControlCommunication()
        End Select
        m_PreviousState = a_NewState
    End Sub
    ''' <summary>
    ''' Acts only from DoNothing, so it starts nothing while a sequence is pending. It reads the six
    ''' status parameters, and the completion handler then calls
    ''' CreateCommunication_CheckIfFunctionRunning.
    ''' </summary>
    Public Sub CreateDeviceControlCommunication()
        Select Case m_MyState
            Case MyStateMachine.DoNothing
                ' Starts this run's busy-wait count at -1; see
                ' MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION.
                m_StepsWaitedForFunctionTermination = -1
                If (Me.ICommunication Is Nothing) Then
                    Me.ResetStateMashine()
                    Exit Sub
                Else
                    Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
                    args(0) = m_Arguments.functionScope
                    args(1) = m_Arguments.functionChannel
                    args(2) = m_Arguments.functionCode
                    args(3) = m_Arguments.functionStep
                    args(4) = m_Arguments.functionState
                    args(5) = m_Arguments.functionTime
                    m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning
                    Me.ReadFromDevice(args)
                End If
        End Select
    End Sub
    Private Sub CreateCommunication_CheckIfFunctionRunning()
        ' The device counts as idle only when code, scope and step read 251, channel reads 250 and
        ' state reads 0. These are the values the abort methods write; anything else means another
        ' function is active.
        If (m_Arguments.functionCode.IntValue = 251) And _
        (m_Arguments.functionScope.IntValue = 251) And _
        (m_Arguments.functionStep.IntValue = 251) And _
        (m_Arguments.functionChannel.IntValue = 250) And _
        (m_Arguments.functionState.IntValue = 0) Then
            CalibrateCurrentOutputStep1()
        ElseIf m_PrivateDialogsAllowed Then
            ' Yes terminates the running function and continues. No resets the wizard with
            ' m_PreviousState cleared, so the step-1 redirect to page 5 does not fire and the
            ' other function is left as it is.
            Dim result As DialogResult = Me.AppEnvironment.ShowMessage(m_StillRunningFunctionWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result = DialogResult.Yes Then
                CreateCommunication_AbortRunningFunction()
            End If
            If result = DialogResult.No Then
                m_PreviousState = 0
                Me.ResetStateMashineWithError()
                Exit Sub
            End If
        Else
            CreateCommunication_AbortRunningFunction()
        End If
    End Sub
    ''' <summary>
    ''' Writes the idle values for code, scope, step and channel, but not state. The completion
    ''' handler then re-reads the status to see whether termination has finished.
    ''' </summary>
    Private Sub CreateCommunication_AbortRunningFunction()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionCode
            args(1) = m_Arguments.functionScope
            args(2) = m_Arguments.functionStep
            args(3) = m_Arguments.functionChannel
            m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
            Me.WriteToDevice(args)
        End If
    End Sub

    ''' <summary>
    ''' Reads status, including functionState and functionTime, so that
    ''' CreateCommunication_WaitForFunctionTerminating can decide whether to wait.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionTime
            args(4) = m_Arguments.functionState
            args(5) = m_Arguments.functionTime
            m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
            Me.ReadFromDevice(args)
        End If
    End Sub

    Private Sub CreateCommunication_WaitForFunctionTerminating()
        ' State 3 with a positive remaining time means the function is still terminating. The code
        ' waits that time plus 1 ms, rounded up to whole 50 ms slices, then reads again. Example:
        ' 0.12 s gives 121 ms, which runs three slices, 150 ms.
        If (m_Arguments.functionState.IntValue = 3) And (m_Arguments.functionTime.DoubleValue > 0) Then
            Dim delayMs As Integer = Convert.ToInt32((m_Arguments.functionTime.DoubleValue * 1000) + 1)
            Do While delayMs > 0
                System.Threading.Thread.Sleep(50)
                delayMs -= 50
                ' Keeps the window responsive while the UI thread waits; other events, including
                ' clicks, can run during the loop.
                System.Windows.Forms.Application.DoEvents()
            Loop
            m_StepsWaitedForFunctionTermination += 1
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashineWithError()
                Exit Sub
            End If
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf m_Arguments.functionState.IntValue = 0 Then
            CalibrateCurrentOutputStep1()
        Else
            Me.ResetStateMashineWithError()
        End If
    End Sub
    ''' <summary>
    ''' Writes scope 3, channel 0, code 31 and step 1 to start the low-point step. Once the write
    ''' completes, the handler enables the Set button on page 3.
    ''' </summary>
    Private Sub CalibrateCurrentOutputStep1()
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 0
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 1
        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionStep
            m_MyState = MyStateMachine.DeviceFunctionStep1
            Me.WriteToDevice(args)
        End If
    End Sub

    ''' <summary>
    ''' Sends the textbox text, as typed, as the argument's Value. The click handler allows this
    ''' again after a send completes, so the user can adjust and resend.
    ''' </summary>
    Private Sub SendUserInputCalibrationLow()
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel3.Text
        Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue
        m_MyState = MyStateMachine.SendingUserInputCalibrationLow
        Me.WriteToDevice(args)
    End Sub
    ''' <summary>
    ''' High-point counterpart of SendUserInputCalibrationLow, using the page 4 textbox.
    ''' </summary>
    Private Sub SendUserInputCalibrationHigh()
        m_Arguments.userInputCurrentOutputValue.Value = m_CurrentValueTextBoxForPanel4.Text
        Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        args(0) = m_Arguments.userInputCurrentOutputValue
        m_MyState = MyStateMachine.SendingUserInputCalibrationHigh
        Me.WriteToDevice(args)
    End Sub
    ''' <summary>
    ''' Same parameters as step 1 except step 2. Page 4 calls it directly, so there is no fresh
    ''' check for another running function.
    ''' </summary>
    Private Sub CalibrateCurrentOutputStep2()
        m_Arguments.functionScope.IntValue = 3
        m_Arguments.functionChannel.IntValue = 0
        m_Arguments.functionCode.IntValue = 31
        m_Arguments.functionStep.IntValue = 2
        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionStep
            m_MyState = MyStateMachine.DeviceFunctionStep2
            Me.WriteToDevice(args)
        End If
    End Sub

    ''' <summary>
    ''' Entry point for page 5. It reads status and waits while the function is busy, then writes
    ''' the idle values and polls until the reset is no longer busy.
    ''' </summary>
    Public Sub AbortDeviceControlCommunication()
        AbortCommunication_CheckIfFunctionIsRunning()
    End Sub

    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionTime
            args(4) = m_Arguments.functionState
            args(5) = m_Arguments.functionTime
            m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
            Me.ReadFromDevice(args)
        End If
    End Sub

    Private Sub AbortCommunication_WaitingForFunctionTermination()
        ' Any state other than busy with time left goes straight on to the reset. That includes
        ' state 255, for which the completion handler has already shown the failure message.
        If (m_Arguments.functionState.IntValue = 3) And (m_Arguments.functionTime.DoubleValue > 0) Then
            Dim delayMs As Integer = Convert.ToInt32((m_Arguments.functionTime.DoubleValue * 1000) + 1)
            Do While delayMs > 0
                System.Threading.Thread.Sleep(50)
                delayMs -= 50
                System.Windows.Forms.Application.DoEvents()
            Loop
            m_StepsWaitedForFunctionTermination += 1
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashineWithError()
                Exit Sub
            End If
            AbortCommunication_CheckIfFunctionIsRunning()
        Else
            m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep
            AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    ''' <summary>
    ''' Writes the same idle values as CreateCommunication_AbortRunningFunction, but the completion
    ''' leads into the abort sequence's own polling.
    ''' </summary>
    Private Sub AbortCommunication_ResetFunctionStep()
        m_Arguments.functionCode.IntValue = 251
        m_Arguments.functionScope.IntValue = 251
        m_Arguments.functionStep.IntValue = 251
        m_Arguments.functionChannel.IntValue = 250

        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionCode
            args(1) = m_Arguments.functionScope
            args(2) = m_Arguments.functionStep
            args(3) = m_Arguments.functionChannel
            m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
            Me.WriteToDevice(args)
        End If
    End Sub

    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        If (m_Arguments.functionState.IntValue = 3) And (m_Arguments.functionTime.DoubleValue > 0) Then
            Dim delayMs As Integer = Convert.ToInt32((m_Arguments.functionTime.DoubleValue * 1000) + 1)
            Do While delayMs > 0
                System.Threading.Thread.Sleep(50)
                delayMs -= 50
                System.Windows.Forms.Application.DoEvents()
            Loop
            m_StepsWaitedForFunctionTermination += 1
            If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashineWithError()
                Exit Sub
            End If
            AbortCommunication_CheckFunctionResetState()
        Else
            ' Sequence done: DoNothing lets Close proceed without asking, and Next and Cancel
            ' become available on the final page.
            m_MyState = MyStateMachine.DoNothing
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        End If
    End Sub

    Private Sub AbortCommunication_CheckFunctionResetState()
        If (Me.ICommunication Is Nothing) Then
            Me.ResetStateMashine()
            Exit Sub
        Else
            Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            args(0) = m_Arguments.functionScope
            args(1) = m_Arguments.functionChannel
            args(2) = m_Arguments.functionCode
            args(3) = m_Arguments.functionStep
            args(4) = m_Arguments.functionState
            args(5) = m_Arguments.functionTime
            m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
            Me.ReadFromDevice(args)
        End If
    End Sub
    ''' <summary>
    ''' Every read or write issued above ends here, and m_MyState says which method continues the
    ''' sequence. Completions that arrive in DoNothing are ignored.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_MyState = MyStateMachine.DoNothing Then
            Exit Sub
        End If
        ' State 255 is singled out in only two cases. During the first check it goes to the
        ' running-function handling and returns at once. During the abort read it first shows the
        ' failure text, then falls through to the normal branch below.
        If m_Arguments.functionState.IntValue = 255 Then
            If (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning) Then
                CreateCommunication_CheckIfFunctionRunning()
                Exit Sub
            ElseIf (m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination) Then
                Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(Me.FunctionArguments(TEXT_DEVICE_FUNCTION_FAILED_INDEX).Value), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        End If
        If (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning) Then
            CreateCommunication_CheckIfFunctionRunning()
        ElseIf (m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction) Then
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf (m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination) Then
            CreateCommunication_WaitForFunctionTerminating()
        ElseIf (m_MyState = MyStateMachine.DeviceFunctionStep1) Then
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow
            Button1ForPanel3.Enabled = True
            Me.CancelButtonEnabled = True
        ElseIf (m_MyState = MyStateMachine.SendingUserInputCalibrationLow) Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        ElseIf (m_MyState = MyStateMachine.DeviceFunctionStep2) Then
            m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh
            Button1ForPanel4.Enabled = True
            Me.CancelButtonEnabled = True
        ElseIf (m_MyState = MyStateMachine.SendingUserInputCalibrationHigh) Then
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True

        ElseIf (m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination) Then
            AbortCommunication_WaitingForFunctionTermination()
        ElseIf (m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep) Then
            AbortCommunication_WaitingForResetFunctionStep()
        ElseIf (m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep) Then
            AbortCommunication_CheckFunctionResetState()
        End If
    End Sub

    ''' <summary>
    ''' Any failed transaction abandons the sequence; only a failure on the first status read shows
    ''' a connection message. The reset returns to step 1, and from page 3 or 4 the step-1 case
    ''' forwards to page 5.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        If (m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning) Then
            Dim message As String = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
            Dim caption As String = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
            Me.AppEnvironment.ShowMessage(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
        Me.ResetStateMashineWithError()
    End Sub

    ''' <summary>
    ''' The state check makes clicks do nothing while a write is pending or before step 1 is
    ''' confirmed.
    ''' </summary>
    Private Sub Button1ForPanel3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1ForPanel3.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow Or _
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow Then
            SendUserInputCalibrationLow()
        End If
    End Sub

    Private Sub Button1ForPanel4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1ForPanel4.Click
        If m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh Or _
            m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh Then
            SendUserInputCalibrationHigh()
        End If
    End Sub

    ''' <summary>
    ''' Returns whether the control closed. With a sequence pending and private dialogs on, the user
    ''' decides, and No returns False to keep the control open. This method issues no abort write
    ''' itself.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If Not m_MyState = MyStateMachine.DoNothing Then
            Dim messageMethodRunning As String = Translator.GetEntry(NAME_MESSAGE_METHOD_RUNNING)
            If m_PrivateDialogsAllowed Then
                Dim result As DialogResult = Me.AppEnvironment.ShowMessage(messageMethodRunning, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Yes Then
                    MyBase.Close()
                    Return True
                Else
                    Return False
                End If
            Else
                MyBase.Close()
                Return True
            End If
        Else
            MyBase.Close()
            Return True
        End If
    End Function

End Class
