' Runs a two-point calibration of a device's current output as a five-panel wizard. StateChanged
' reacts to the progress bar. Step 3 reads the device's function status and, if another function
' is active, writes the termination values and waits for it to end. It then starts device step 1
' and lets the user send a low value. Step 4 starts device step 2 for a high value, and step 5
' polls until the function ends and writes the reset values. Each method sets m_MyState before
' calling ReadFromDevice or WriteToDevice, and UserControl_CommTransactionsFinished dispatches on
' that state to the next method, so progress is driven by completion events and not by return
' values.
Imports DALNOTEC.HART.DTMFunctions
Imports JALDETO.HART.DTMFunctions

<CLSCompliant(False)> _
Partial Public Class TwoPointCalibrateCurrentOutForServiceSecondOut

Inherits JALDETO.GUI.CWizardCtrl

''' <summary>
''' Positions in the argument array given to the constructor. InitializeParameter reads each entry
''' by these indices, so the order must match the caller's array.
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
''' Translation keys for the panel texts. InitializeParameter copies them from argument values and
''' SetLanguage resolves them through the translator.
''' </summary>
Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 As String

Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 As String

Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 As String
Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE As String
Dim TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE As String

Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 As String
Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE As String
Dim TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE As String

Dim NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 As String

Private Const NAME_CAPTION_METHOD_RUNNING As String = "CAPTION_METHOD_RUNNING"
''' <summary>
''' Dictionary key for the Yes/No question that Close shows while m_MyState is not DoNothing.
''' </summary>
Private Const NAME_MESSAGE_METHOD_RUNNING As String = "MSG_METHOD_RUNNING_WITH_USER_QUESTION"

Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
''' <summary>
''' Location and size shared by both runtime text boxes, so the low and high boxes sit at the same
''' spot on their own panels.
''' </summary>
Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_X As Integer = 135
Private Const TEXTBOX_CURRENT_VALUE_POSITION_START_Y As Integer = 170

Private Const TEXTBOX_CURRENT_VALUE_Size_X As Integer = 120
Private Const TEXTBOX_CURRENT_VALUE_Size_Y As Integer = 19
''' <summary>
''' The wizard step shown before the current one, saved at the end of StateChanged. A return to step
''' 1 from step 3 or 4 is detected through it and redirected to step 5.
''' </summary>
Private m_PreviousState As Integer = 0

''' <summary>
''' Stages of the device conversation. The value stored before each read or write tells the
''' completion handler which method continues. DoNothing means idle, and the handler then ignores
''' completions.
''' </summary>
Private Enum MyStateMachine
    DoNothing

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

''' <summary>
''' Handles to the argument objects from the constructor's array. Methods set values on these
''' objects, pass them in arrays to ReadFromDevice or WriteToDevice, and test their values after a
''' transaction completes, so every stage works on the same objects.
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

Private m_Arguments As ArgData
Private m_MyState As MyStateMachine
''' <summary>
''' Counts polling waits. It is set to -1 only in CreateDeviceControlCommunication and is shared by
''' all three wait loops, so waits in the termination and abort phases add up. The sixth wait raises
''' it to 5, which exceeds MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION and ends in
''' ResetStateMashineWithError.
''' </summary>
Private m_StepsWaitedForFunctionTermination As Integer
''' <summary>
''' Mirrors AppEnvironment.PrivateDialogEnabled. When false, the Yes/No questions are skipped and
''' the code takes the same path as a Yes answer.
''' </summary>
Private m_PrivateDialogsAllowed As Boolean
Private m_StillRunningFunctionWarningText As String
''' <summary>
''' Created in InitializeParameter. Their text is sent unchanged as the low and high calibration
''' value.
''' </summary>
Public m_CurrentValueTextBoxForPanel3 As TextBoxDouble
Public m_CurrentValueTextBoxForPanel4 As TextBoxDouble

''' <summary>
''' Builds only the designer controls. m_Arguments, the text boxes and the translator keys stay
''' unset, and only the other constructor prepares them.
''' </summary>
Public Sub New()
    Me.InitializeComponent()
End Sub

''' <summary>
''' The order matters. The dictionaries must be loaded before InitializeParameter, which may show a
''' translated message, and SetLanguage reads m_Arguments and the key fields that
''' InitializeParameter fills.
''' </summary>
Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    MyBase.New(a_args, a_env)
    Me.InitializeComponent()

    Me.Translator.AddDictionaryFile("DTMFunctions")
    Me.Translator.AddDictionaryFile("DTMDataModel")

    Me.InitializeParameter(a_env)

    Me.SetLanguage(Me.AppEnvironment.Language)

    Me.m_PrivateDialogsAllowed = False
    Me.SetPrivateDialogBehaviour()
End Sub

Private Sub SetPrivateDialogBehaviour()
    If (MyBase.AppEnvironment.PrivateDialogEnabled) Then
        Me.m_PrivateDialogsAllowed = True
    Else
        Me.m_PrivateDialogsAllowed = False
    End If
End Sub

Public Sub InitializeParameter(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

    ' Panel3 and Panel4 each get their own TextBoxDouble, for the low and the high value. Both
    ' reuse the same name and tab index.
    m_CurrentValueTextBoxForPanel3 = New TextBoxDouble
    ' 
    ' TextBox2 
    ' 
    m_CurrentValueTextBoxForPanel3.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
    m_CurrentValueTextBoxForPanel3.Name = "TextBox2"
    m_CurrentValueTextBoxForPanel3.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
    m_CurrentValueTextBoxForPanel3.TabIndex = 4
    m_CurrentValueTextBoxForPanel3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Panel3.Controls.Add(m_CurrentValueTextBoxForPanel3)

    m_CurrentValueTextBoxForPanel4 = New TextBoxDouble
    ' 
    ' TextBox2 
    ' 
    m_CurrentValueTextBoxForPanel4.Location = New System.Drawing.Point(TEXTBOX_CURRENT_VALUE_POSITION_START_X, TEXTBOX_CURRENT_VALUE_POSITION_START_Y)
    m_CurrentValueTextBoxForPanel4.Name = "TextBox2"
    m_CurrentValueTextBoxForPanel4.Size = New System.Drawing.Size(TEXTBOX_CURRENT_VALUE_Size_X, TEXTBOX_CURRENT_VALUE_Size_Y)
    m_CurrentValueTextBoxForPanel4.TabIndex = 4
    Me.m_CurrentValueTextBoxForPanel4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Panel4.Controls.Add(m_CurrentValueTextBoxForPanel4)

    ' Entries 0 to 7 are kept as live argument objects. Entries 8 to 16 only supply translation
    ' keys, copied below as strings. Entry 17 is read later, when the device reports a failure.
    m_Arguments.m_LabelHeadline = MyBase.FunctionArguments(TEXT_HEADLINE_INDEX)
    m_Arguments.functionScope = MyBase.FunctionArguments(PARAMETER_FUNCTION_SCOPE_INDEX)
    m_Arguments.functionChannel = MyBase.FunctionArguments(PARAMETER_FUNCTION_CHANNEL_INDEX)
    m_Arguments.functionCode = MyBase.FunctionArguments(PARAMETER_FUNCTION_CODE_INDEX)
    m_Arguments.functionStep = MyBase.FunctionArguments(PARAMETER_FUNCTION_STEP_INDEX)
    m_Arguments.functionState = MyBase.FunctionArguments(PARAMETER_FUNCTION_STATE_INDEX)
    m_Arguments.functionTime = MyBase.FunctionArguments(PARAMETER_REMAINING_TIME_INDEX)

    m_Arguments.userInputCurrentOutputValue = MyBase.FunctionArguments(PARAMETER_USER_INPUT_CURRENT_OUTPUT_VALUE_INDEX)


    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP0 = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP0_INDEX).Value
    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP1 = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP1_INDEX).Value

    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP2 = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_INDEX).Value
    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE_INDEX).Value
    Me.TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE_INDEX).Value

    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP3 = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_INDEX).Value
    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE).Value
    Me.TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE_INDEX).Value

    Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP4 = MyBase.FunctionArguments(TEXT_CURRENT_OUTPUT_CALIBRATION_STEP4_INDEX).Value

    Me.m_MyState = MyStateMachine.DoNothing


    ' With no communication, Next is disabled and the user is told the device is not connected.
    ' m_MyState was already set to DoNothing above, so nothing stays pending.
    If Me.ICommunication Is Nothing Then
        Me.NextButtonEnabled = False
        MyBase.SetLanguage(Me.AppEnvironment.Language)
        a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation, _
        Windows.Forms.MessageBoxDefaultButton.Button1)
        Exit Sub
    Else
        Me.NextButtonEnabled = True
    End If
End Sub

''' <summary>
''' Resolves every stored key through the translator. Because it dereferences
''' m_Arguments.m_LabelHeadline and the NAME_ fields, it can only run after InitializeParameter has
''' filled them.
''' </summary>
Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
    MyBase.SetLanguage(a_strLanguage)

    Me.m_StillRunningFunctionWarningText = Me.Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")
    Me.Caption = Me.Translator.GetEntry(Me.m_Arguments.m_LabelHeadline.Value)

    Me.Label1ForPanel1.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP0)
    Me.Label1ForPanel2.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP1)
    Me.Label1ForPanel3.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP2)
    Me.Label2ForPanel3.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP2_CURRENT_VALUE)
    Me.Button1ForPanel3.Text = Me.Translator.GetEntry(Me.TXT_CURRENT_OUTPUT_CALIBRATION_STEP2_SET_VALUE)

    Me.Label1ForPanel4.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP3)
    Me.Label2ForPanel4.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP3_CURRENT_VALUE)
    Me.Button1ForPanel4.Text = Me.Translator.GetEntry(Me.TXT_CURRENT_OUTPUT_CALIBRATION_STEP3_SET_VALUE)

    Me.Label1ForPanel5.Text = Me.Translator.GetEntry(Me.NAME_CURRENT_OUTPUT_CALIBRATION_STEP4)

End Sub

''' <summary>
''' Returns the state machine to idle and moves the wizard back to step 1.
''' </summary>
Private Sub ResetStateMashine()
    Me.m_MyState = MyStateMachine.DoNothing
    MyBase.CurrentStep = 1
End Sub

Private Sub ResetStateMashineWithError()
    Me.m_MyState = MyStateMachine.DoNothing
    Me.CurrentStep = 1
End Sub

''' <summary>
''' Maps each wizard step to one visible panel and a set of buttons. Steps 3, 4 and 5 also start
''' device communication and disable every navigation button, and the completion handlers turn
''' Cancel and Next back on.
''' </summary>
Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
    MyBase.StateChanged(a_NewState, a_Trigger)

    Select Case a_NewState
        Case 1 'State 1 was selected
            ' Arriving at step 1 from step 3 or 4 is turned into a jump to step 5, so the abort
            ' sequence runs there. Exit Sub skips the update of m_PreviousState at the end.
            If Me.m_PreviousState = 3 Or Me.m_PreviousState = 4 Then
                Me.NextButtonEnabled = True
                Me.CurrentStep = 5
                Exit Sub
            Else
                Me.Panel1.Visible = True
                Me.Panel2.Visible = False
                Me.Panel3.Visible = False
                Me.Panel4.Visible = False
                Me.Panel5.Visible = False
                Me.BackButtonEnabled = False
                Me.NextButtonEnabled = True
                Me.CancelButtonEnabled = True
                Me.m_MyState = MyStateMachine.DoNothing
            End If

        Case 2 'State 2 was selected
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            Me.Panel5.Visible = False
            Me.BackButtonEnabled = True
            Me.NextButtonEnabled = True
            Me.CancelButtonEnabled = True
        Case 3 'State 3 was selected
            Me.Panel1.Visible = False
            Me.Panel2.Visible = False
            Me.Panel3.Visible = True
            Me.Panel4.Visible = False
            Me.Panel5.Visible = False
            Me.BackButtonEnabled = False
            Me.NextButtonEnabled = False
            Me.CancelButtonEnabled = False

            Me.Button1ForPanel3.Enabled = False
            ' Prefills the low point. It is only sent when Button1ForPanel3 is clicked, and that
            ' button is enabled only after the device confirms step 1.
            Me.m_CurrentValueTextBoxForPanel3.Text = "4.0" ' Low Level in mA

            'Next action is starting communication to verify if the requested function is already running
            CreateDeviceControlCommunication()
        Case 4 'State 4 was selected
            Me.Panel1.Visible = False
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = True
            Me.Panel5.Visible = False
            Me.BackButtonEnabled = False
            Me.NextButtonEnabled = False
            Me.CancelButtonEnabled = False

            Me.Button1ForPanel4.Enabled = False
            Me.m_CurrentValueTextBoxForPanel4.Text = "20.0" ' High Level in mA

            ' Unlike step 3, there is no running-function check first; the step 2 write is made
            ' whatever m_MyState currently holds.
            CalibrateCurrentOutputStep2()

        Case 5
            Me.Panel1.Visible = False
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            Me.Panel5.Visible = True
            Me.BackButtonEnabled = False
            Me.NextButtonEnabled = False
            Me.CancelButtonEnabled = False
            ' Reads the status, waits while the device reports it is busy, writes the reset
            ' values, polls until the device is idle, and then re-enables Next and Cancel.
            AbortDeviceControlCommunication()

    End Select
    Me.m_PreviousState = a_NewState
End Sub


''' <summary>
''' Acts only when idle, so re-entering step 3 during a conversation starts nothing new. It reads
''' scope, channel, code, step, state and time in one transaction, and the completion handler then
''' calls CreateCommunication_CheckIfFunctionRunning.
''' </summary>
Public Sub CreateDeviceControlCommunication()
    If Me.m_MyState = MyStateMachine.DoNothing Then
        Me.m_StepsWaitedForFunctionTermination = -1
        If Me.ICommunication Is Nothing Then
            ResetStateMashine()
            Exit Sub
        End If
        Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

        args(0) = Me.m_Arguments.functionScope
        args(1) = Me.m_Arguments.functionChannel
        args(2) = Me.m_Arguments.functionCode
        args(3) = Me.m_Arguments.functionStep
        args(4) = Me.m_Arguments.functionState
        args(5) = Me.m_Arguments.functionTime
        Me.m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning
        ReadFromDevice(args)
    End If
End Sub

Private Sub CreateCommunication_CheckIfFunctionRunning()
    ' The idle pattern is code, scope and step 251, channel 250 and state 0, matching the values
    ' the termination write sets. Any other combination counts as another function still active.
    ' For example, state 3 with code 33 leads to the question, or straight to termination when
    ' private dialogs are off.
    If (Me.m_Arguments.functionCode.IntValue = 251) And (Me.m_Arguments.functionScope.IntValue = 251) And (Me.m_Arguments.functionStep.IntValue = 251) And (Me.m_Arguments.functionChannel.IntValue = 250) And (Me.m_Arguments.functionState.IntValue = 0) Then
        CalibrateCurrentOutputStep1()
    Else
        If Me.m_PrivateDialogsAllowed Then
            Dim result As Windows.Forms.DialogResult = Me.AppEnvironment.ShowMessage(Me.m_StillRunningFunctionWarningText, "", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button1)
            If (result = Windows.Forms.DialogResult.Yes) Then
                CreateCommunication_AbortRunningFunction()
            End If
            If (result = Windows.Forms.DialogResult.No) Then
                ' m_PreviousState is cleared before going back to step 1, so StateChanged shows
                ' panel 1 instead of taking the jump to step 5 reserved for leaving steps 3 and 4.
                Me.m_PreviousState = 0
                ResetStateMashineWithError()
                Exit Sub
            End If
        Else
            CreateCommunication_AbortRunningFunction()
        End If
    End If
End Sub

Private Sub CreateCommunication_AbortRunningFunction()
    ' The termination values are stored on the shared objects before the write. The same objects
    ' are then used by the following status read and by the idle check.
    Me.m_Arguments.functionCode.IntValue = 251
    Me.m_Arguments.functionScope.IntValue = 251
    Me.m_Arguments.functionStep.IntValue = 251
    Me.m_Arguments.functionChannel.IntValue = 250
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If
    Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.functionCode
    args(1) = Me.m_Arguments.functionScope
    args(2) = Me.m_Arguments.functionStep
    args(3) = Me.m_Arguments.functionChannel
    Me.m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction
    WriteToDevice(args)
End Sub

Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If

    ' functionTime fills both slot 3 and slot 5, and functionStep is not among the items read
    ' here. The completion handler continues with CreateCommunication_WaitForFunctionTerminating.
    Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

    args(0) = Me.m_Arguments.functionScope
    args(1) = Me.m_Arguments.functionChannel
    args(2) = Me.m_Arguments.functionCode
    args(3) = Me.m_Arguments.functionTime
    args(4) = Me.m_Arguments.functionState
    args(5) = Me.m_Arguments.functionTime
    Me.m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
    ReadFromDevice(args)
End Sub

Private Sub CreateCommunication_WaitForFunctionTerminating()
    ' State 3 with a positive remaining time means wait, then read again. For example, 2.5 s gives
    ' 2501 ms, so the loop sleeps 51 times for 50 ms. DoEvents keeps the window processing
    ' messages between the sleeps.
    If (Me.m_Arguments.functionState.IntValue = 3) And (Me.m_Arguments.functionTime.DoubleValue > 0) Then
        Dim time As Integer = Convert.ToInt32(Me.m_Arguments.functionTime.DoubleValue * 1000 + 1)
        While (time > 0)
            System.Threading.Thread.Sleep(50)
            time = time - 50
            System.Windows.Forms.Application.DoEvents()
        End While
        Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1
        If (Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
            Me.ResetStateMashineWithError()
            Exit Sub
        End If
        CreateCommunication_CheckIfFunctionTerminatingRunning()
    ElseIf (Me.m_Arguments.functionState.IntValue = 0) Then
        CalibrateCurrentOutputStep1()
    Else
        Me.ResetStateMashineWithError()
    End If
End Sub

''' <summary>
''' Writes scope 3, channel 0, code 33 and step 1. On completion the handler moves to
''' WaitingForUserInputCalibrationLow and enables the Panel3 button.
''' </summary>
Private Sub CalibrateCurrentOutputStep1()

    Me.m_Arguments.functionScope.IntValue = 3 ' 3 = Device
    Me.m_Arguments.functionChannel.IntValue = 0
    Me.m_Arguments.functionCode.IntValue = 33 '(&H21 Service Mode Other)
    Me.m_Arguments.functionStep.IntValue = 1  ' Step 1 = CalibrateTwoPointCurrentOutputLow
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If
    Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.functionScope
    args(1) = Me.m_Arguments.functionChannel
    args(2) = Me.m_Arguments.functionCode
    args(3) = Me.m_Arguments.functionStep
    Me.m_MyState = MyStateMachine.DeviceFunctionStep1
    WriteToDevice(args)
End Sub

''' <summary>
''' The box text is assigned to the argument's Value without conversion in this method. When the
''' write completes, Next is enabled and the state allows the user to send again.
''' </summary>
Private Sub SendUserInputCalibrationLow()

    Me.m_Arguments.userInputCurrentOutputValue.Value = Me.m_CurrentValueTextBoxForPanel3.Text
    Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.userInputCurrentOutputValue
    Me.m_MyState = MyStateMachine.SendingUserInputCalibrationLow
    WriteToDevice(args)
End Sub

''' <summary>
''' The same as the low send, but it uses the Panel4 box. Completion sets
''' CanDoUserInputAgainCalibrationHigh and enables Next.
''' </summary>
Private Sub SendUserInputCalibrationHigh()

    Me.m_Arguments.userInputCurrentOutputValue.Value = Me.m_CurrentValueTextBoxForPanel4.Text
    Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.userInputCurrentOutputValue
    Me.m_MyState = MyStateMachine.SendingUserInputCalibrationHigh
    WriteToDevice(args)
End Sub


''' <summary>
''' The same write as step 1 except functionStep is 2. Completion enables Button1ForPanel4 for the
''' high value.
''' </summary>
Private Sub CalibrateCurrentOutputStep2()

    Me.m_Arguments.functionScope.IntValue = 3 ' 3 = Device
    Me.m_Arguments.functionChannel.IntValue = 0
    Me.m_Arguments.functionCode.IntValue = 33 '(&H21 Service Mode Other)
    Me.m_Arguments.functionStep.IntValue = 2  ' Step 2 = CalibrateTwoPointCurrentOutputHigh
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If
    Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.functionScope
    args(1) = Me.m_Arguments.functionChannel
    args(2) = Me.m_Arguments.functionCode
    args(3) = Me.m_Arguments.functionStep
    Me.m_MyState = MyStateMachine.DeviceFunctionStep2
    WriteToDevice(args)
End Sub

Public Sub AbortDeviceControlCommunication()
    AbortCommunication_CheckIfFunctionIsRunning()
End Sub

''' <summary>
''' Uses the same slot layout as the termination read. The completion handler then calls
''' AbortCommunication_WaitingForFunctionTermination.
''' </summary>
Private Sub AbortCommunication_CheckIfFunctionIsRunning()
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If

    Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.functionScope
    args(1) = Me.m_Arguments.functionChannel
    args(2) = Me.m_Arguments.functionCode
    args(3) = Me.m_Arguments.functionTime
    args(4) = Me.m_Arguments.functionState
    args(5) = Me.m_Arguments.functionTime
    Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
    ReadFromDevice(args)
End Sub

''' <summary>
''' Keeps waiting and reading while the device reports state 3 with time left. Any other answer,
''' including the failure state 255 after its message, leads to the reset write.
''' ResettingFunctionStep holds only until AbortCommunication_ResetFunctionStep sets
''' PerformingResetFunctionStep.
''' </summary>
Private Sub AbortCommunication_WaitingForFunctionTermination()
    If (Me.m_Arguments.functionState.IntValue = 3) And (Me.m_Arguments.functionTime.DoubleValue > 0) Then
        Dim time As Integer = Convert.ToInt32(Me.m_Arguments.functionTime.DoubleValue * 1000 + 1)
        While (time > 0)
            System.Threading.Thread.Sleep(50)
            time = time - 50
            System.Windows.Forms.Application.DoEvents()
        End While
        Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1
        If (Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
            Me.ResetStateMashineWithError()
            Exit Sub
        End If
        AbortCommunication_CheckIfFunctionIsRunning()
    Else
        Me.m_MyState = MyStateMachine.AbortCommunication_ResettingFunctionStep
        AbortCommunication_ResetFunctionStep()
    End If
End Sub

''' <summary>
''' Writes the same idle pattern checked in CreateCommunication_CheckIfFunctionRunning. Its
''' completion triggers AbortCommunication_CheckFunctionResetState, which reads the status back.
''' </summary>
Private Sub AbortCommunication_ResetFunctionStep()
    Me.m_Arguments.functionCode.IntValue = 251
    Me.m_Arguments.functionScope.IntValue = 251
    Me.m_Arguments.functionStep.IntValue = 251
    Me.m_Arguments.functionChannel.IntValue = 250
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If
    Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
    args(0) = Me.m_Arguments.functionCode
    args(1) = Me.m_Arguments.functionScope
    args(2) = Me.m_Arguments.functionStep
    args(3) = Me.m_Arguments.functionChannel
    Me.m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
    WriteToDevice(args)
End Sub

''' <summary>
''' The final poll. Once the device no longer reports state 3 with time left, the machine goes idle
''' and Next and Cancel are enabled, which is the only way the user leaves step 5 normally.
''' </summary>
Private Sub AbortCommunication_WaitingForResetFunctionStep()
    If (Me.m_Arguments.functionState.IntValue = 3) And (Me.m_Arguments.functionTime.DoubleValue > 0) Then
        Dim time As Integer = Convert.ToInt32(Me.m_Arguments.functionTime.DoubleValue * 1000 + 1)
        While (time > 0)
            System.Threading.Thread.Sleep(50)
            time = time - 50
            System.Windows.Forms.Application.DoEvents()
        End While
        Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1
        If (Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION) Then
            Me.ResetStateMashineWithError()
            Exit Sub
        End If
        AbortCommunication_CheckFunctionResetState()
    Else
        Me.m_MyState = MyStateMachine.DoNothing
        MyBase.NextButtonEnabled = True
        MyBase.CancelButtonEnabled = True
    End If
End Sub

Private Sub AbortCommunication_CheckFunctionResetState()
    If Me.ICommunication Is Nothing Then
        ResetStateMashine()
        Exit Sub
    End If

    Dim args(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

    args(0) = Me.m_Arguments.functionScope
    args(1) = Me.m_Arguments.functionChannel
    args(2) = Me.m_Arguments.functionCode
    args(3) = Me.m_Arguments.functionStep
    args(4) = Me.m_Arguments.functionState
    args(5) = Me.m_Arguments.functionTime
    Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
    ReadFromDevice(args)
End Sub


''' <summary>
''' Ignores completions while idle. Failure state 255 is handled first: during the first status read
''' it runs the check directly, and during the abort read it shows the failure message and then
''' falls through to the normal dispatch.
''' </summary>
Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
    If Not Me.m_MyState = MyStateMachine.DoNothing Then

        If Me.m_Arguments.functionState.IntValue = 255 Then
            If Me.m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                CreateCommunication_CheckIfFunctionRunning()
                Exit Sub
            ElseIf Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                ' The message key comes from argument 17 and is translated. Dispatch then
                ' continues to AbortCommunication_WaitingForFunctionTermination, which with state
                ' 255 goes straight to the reset write.
                MyBase.AppEnvironment.ShowMessage(Me.Translator.GetEntry(MyBase.FunctionArguments(TEXT_DEVICE_FUNCTION_FAILED_INDEX).Value), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk, _
                Windows.Forms.MessageBoxDefaultButton.Button1)
            End If
        End If

        If Me.m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
            CreateCommunication_CheckIfFunctionRunning()
        ElseIf Me.m_MyState = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
            CreateCommunication_CheckIfFunctionTerminatingRunning()
        ElseIf Me.m_MyState = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
            CreateCommunication_WaitForFunctionTerminating()
        ElseIf Me.m_MyState = MyStateMachine.DeviceFunctionStep1 Then
            Me.m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow
            Me.Button1ForPanel3.Enabled = True
            MyBase.CancelButtonEnabled = True
        ElseIf Me.m_MyState = MyStateMachine.SendingUserInputCalibrationLow Then
            Me.m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow
            MyBase.NextButtonEnabled = True
            MyBase.CancelButtonEnabled = True
        ElseIf Me.m_MyState = MyStateMachine.DeviceFunctionStep2 Then
            Me.m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh
            Me.Button1ForPanel4.Enabled = True
            MyBase.CancelButtonEnabled = True
        ElseIf Me.m_MyState = MyStateMachine.SendingUserInputCalibrationHigh Then
            Me.m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh
            MyBase.NextButtonEnabled = True
            MyBase.CancelButtonEnabled = True
        ElseIf Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
            AbortCommunication_WaitingForFunctionTermination()
        ElseIf Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            AbortCommunication_WaitingForResetFunctionStep()
        ElseIf Me.m_MyState = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
            AbortCommunication_CheckFunctionResetState()
        ElseIf Me.m_MyState = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
            AbortCommunication_CheckFunctionResetState()
        End If
    End If
End Sub

''' <summary>
''' Any failed transaction returns the machine to idle at step 1. Only a failure of the first status
''' read shows the connection message.
''' </summary>
Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
    If Me.m_MyState = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
        Dim strName As String = MyBase.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
        Dim strCaption As String = MyBase.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
        MyBase.AppEnvironment.ShowMessage(strName, strCaption, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk, _
                Windows.Forms.MessageBoxDefaultButton.Button1)
    End If
    ResetStateMashineWithError()
End Sub

Private Sub Button1ForPanel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel3.Click
    ' Clicks count only after the device has confirmed step 1. While a send is pending the state
    ' is SendingUserInputCalibrationLow, so extra clicks send nothing.
    If Me.m_MyState = MyStateMachine.WaitingForUserInputCalibrationLow Or Me.m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationLow Then
        SendUserInputCalibrationLow()
    End If
End Sub

Private Sub Button1ForPanel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ForPanel4.Click
    ' The same guard for the high value. Repeated sends are allowed once the previous write has
    ' completed.
    If Me.m_MyState = MyStateMachine.WaitingForUserInputCalibrationHigh Or Me.m_MyState = MyStateMachine.CanDoUserInputAgainCalibrationHigh Then
        SendUserInputCalibrationHigh()
    End If
End Sub

''' <summary>
''' While a conversation is pending, Close asks the user when private dialogs are allowed, and a No
''' answer keeps the wizard open by returning False. Closing does not start the abort sequence.
''' </summary>
Public Overrides Function Close() As Boolean
    If Not Me.m_MyState = MyStateMachine.DoNothing Then
        Dim strMsg As String = Me.Translator.GetEntry(Me.NAME_MESSAGE_METHOD_RUNNING)
        If Me.m_PrivateDialogsAllowed Then
            Dim result As Windows.Forms.DialogResult = Me.AppEnvironment.ShowMessage(strMsg, "", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button1)
            If result = Windows.Forms.DialogResult.Yes Then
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
