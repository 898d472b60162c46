' Runs a state machine that takes control of a device's private function channel, in one of two
' flows. The create flow checks whether a function is already running, stops it if needed, and
' then reports that communication is established. The abort flow stops a running function and
' resets its step. Each step stores the next state in m_MyStateMachineStatus and then starts a
' ReadFromDevice or WriteToDevice on the base class. When the base raises
' CommTransactionsFinished, the handler dispatches on that state to the next step, with every step
' sharing the six arguments in m_CommunicationHeader and the wait counter. Outcomes reach callers
' through DeviceControlCommunicationEstablished and DeviceControlCommunicationAbortd, and base
' transaction events are forwarded as the _S events only while no sequence is active.
<CLSCompliant(False)> _
Partial Public Class CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' DoNothing (0) is the idle state; both public entry points do nothing unless the machine is
    ''' in it, and every terminal path returns here through ResetStateMashine.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing = 0
        ''' <summary>
        ''' The create states run in this order: read the header, write the stop packet if a
        ''' function is busy, read again, then wait until the device stops reporting the busy state.
        ''' </summary>
        CreateCommunication_CheckFunctionRunning
        CreateCommunication_TerminatingRunningFunction
        CreateCommunication_WaitingForFunctionTermination
        ''' <summary>
        ''' The abort states first wait for a busy function, then write the reset packet, read it
        ''' back, and wait until the device no longer reports state 3 with a positive time.
        ''' </summary>
        AbortCommunication_WaitingForFunctionTermination
        AbortCommunication_ResettingFunctionStep
        AbortCommunication_PerformingResetFunctionStep
        AbortCommunication_WaitingForResetFunctionStep
    End Enum

    ''' <summary>
    ''' Read requests send all six arguments in the order scope, channel, code, step, state, time,
    ''' while stop and reset writes send only code, scope, step and channel, in that order.
    ''' </summary>
    Private Structure CommunicationHeader
        Dim functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionState As IKS.DTM.PrivateFunctions.IFunctionArgument
        Dim functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    ''' <summary>
    ''' Assigned only in SetLanguage, so the prompt shown for a busy function depends on SetLanguage
    ''' having run.
    ''' </summary>
    Private stillRunningFunctionWarningText As String

    Private m_MyStateMachineStatus As MyStateMachine

    Private m_CommunicationHeader As CommunicationHeader

    ''' <summary>
    ''' Starts at -1 for each sequence and grows by one after every sleep; with the limit of 4 a
    ''' flow may sleep five times and ends with status 3 after the sixth sleep. It is not reset
    ''' between the two waiting phases of the abort flow, so they share one budget.
    ''' </summary>
    Private m_StepsWaitedForFunctionTermination As Integer
    Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4

    ''' <summary>
    ''' Stays False after the parameterless constructor, so in that case a busy function is stopped
    ''' without asking the user.
    ''' </summary>
    Private m_privateDialogsAllowed As Boolean

    ''' <summary>
    ''' Status values raised here: 0 no function was running, 1 the stopped function reached state
    ''' 0, 2 the user declined to stop it, 3 wait limit, unexpected state or a transaction error.
    ''' </summary>
    Public Event DeviceControlCommunicationEstablished(ByVal status As Integer)
    ''' <summary>
    ''' Raised only with 0, when the abort flow's read-back no longer shows a busy function.
    ''' </summary>
    Public Event DeviceControlCommunicationAbortd(ByVal status As Integer)

    Public Sub New()
        InitializeComponent()
        Me.m_MyStateMachineStatus = MyStateMachine.DoNothing
    End Sub

    ''' <summary>
    ''' SetPrivateDialogBehaviour reads MyBase.AppEnvironment, so it must run after MyBase.New has
    ''' received a_env.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        InitializeComponent()
        Me.m_MyStateMachineStatus = MyStateMachine.DoNothing
        Me.m_privateDialogsAllowed = False
        Me.SetPrivateDialogBehaviour()
    End Sub

    ''' <summary>
    ''' Calls the base first so the translator is set for the new language before the prompt text is
    ''' looked up.
    ''' </summary>
    Public Overloads Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        ' call base class:
        MyBase.SetLanguage(a_strLanguage)

        ' set language for basic methods:
        Me.stillRunningFunctionWarningText = Me.Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")
    End Sub

    ''' <summary>
    ''' Copies the environment's PrivateDialogEnabled flag; called only from the argument
    ''' constructor.
    ''' </summary>
    Private Sub SetPrivateDialogBehaviour()

        If (MyBase.AppEnvironment.PrivateDialogEnabled = True) Then
            Me.m_privateDialogsAllowed = True
        Else
            Me.m_privateDialogsAllowed = False
        End If

    End Sub

    ''' <summary>
    ''' Returning to DoNothing is what lets the public entry points accept a new sequence; the
    ''' header and wait counter keep their values until the next entry.
    ''' </summary>
    Private Sub ResetStateMashine()
        Me.m_MyStateMachineStatus = MyStateMachine.DoNothing
    End Sub


    Public Sub CreateDeviceControlCommunication(ByVal functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                                ByVal functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                                ByVal functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                                ByVal functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                                ByVal functionState As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                                ByVal functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument)

        Dim Function_Step() As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' A call made while a sequence is active is ignored, so the header of a running sequence
        ' is never overwritten.
        If Me.m_MyStateMachineStatus = MyStateMachine.DoNothing Then

            ' -1 so that the first sleep brings the counter to 0; see the field for the resulting
            ' limit.
            Me.m_StepsWaitedForFunctionTermination = -1

            Me.m_CommunicationHeader.functionScope = functionScope
            Me.m_CommunicationHeader.functionChannel = functionChannel

            Me.m_CommunicationHeader.functionCode = functionCode
            Me.m_CommunicationHeader.functionStep = functionStep
            Me.m_CommunicationHeader.functionState = functionState
            Me.m_CommunicationHeader.functionTime = functionTime

            ' ReDim(5) gives six slots, indexes 0 to 5.
            ReDim Function_Step(5)

            Function_Step(0) = Me.m_CommunicationHeader.functionScope
            Function_Step(1) = Me.m_CommunicationHeader.functionChannel
            Function_Step(2) = Me.m_CommunicationHeader.functionCode
            Function_Step(3) = Me.m_CommunicationHeader.functionStep
            Function_Step(4) = Me.m_CommunicationHeader.functionState
            Function_Step(5) = Me.m_CommunicationHeader.functionTime


            ' The state is set before the read starts, so the CommTransactionsFinished handler
            ' finds CreateCommunication_CheckFunctionRunning when this read completes.
            Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning
            Me.ReadFromDevice(Function_Step)

        End If

    End Sub

    ''' <summary>
    ''' Runs when the first read completes; the checks below rely on that read having set the values
    ''' of the header's arguments.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionRunning() 'If another function is runing you want to abbort that function
        ' The device counts as idle only when code, scope and step read 251, channel reads 250 and
        ' state reads 0, the same pattern the stop packet writes; any other combination is treated
        ' as a running function.
        If m_CommunicationHeader.functionCode.IntValue = 251 And m_CommunicationHeader.functionScope.IntValue = 251 And m_CommunicationHeader.functionStep.IntValue = 251 And m_CommunicationHeader.functionChannel.IntValue = 250 And m_CommunicationHeader.functionState.IntValue = 0 Then
            'Esto es caso en que no se esta ejecutando ninguna funcion, por lo "que se va a poder llamar a la funcion que quiera el usuario"
            Me.ResetStateMashine()
            RaiseEvent DeviceControlCommunicationEstablished(0)
            Exit Sub
        End If

        ' With dialogs allowed, Yes stops the function and No ends the sequence with status 2;
        ' without dialogs the function is always stopped.
        If Me.m_privateDialogsAllowed = True Then
            Dim userAnswer As System.Windows.Forms.DialogResult


            userAnswer = Me.AppEnvironment.ShowMessage(Me.stillRunningFunctionWarningText, "", Windows.Forms.MessageBoxButtons.YesNo, _
                                                                Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button1)

            If userAnswer = Windows.Forms.DialogResult.Yes Then
                Me.CreateCommunication_AbortRunningFunction()
            End If

            If userAnswer = Windows.Forms.DialogResult.No Then
                Me.ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(2)
            End If
        Else
            Me.CreateCommunication_AbortRunningFunction()
        End If

    End Sub

    Private Sub CreateCommunication_AbortRunningFunction()
        Dim currentFunctionPackage(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

        ' The stop packet overwrites code, scope, step and channel with the idle pattern, leaving
        ' state and time untouched; the later re-read sends these changed values.
        Me.m_CommunicationHeader.functionCode.IntValue = 251
        Me.m_CommunicationHeader.functionScope.IntValue = 251
        Me.m_CommunicationHeader.functionStep.IntValue = 251
        Me.m_CommunicationHeader.functionChannel.IntValue = 250

        ' On this path the machine returns to idle and no event is raised.
        If Me.ICommunication Is Nothing Then
            Me.ResetStateMashine()
            Exit Sub
        End If

        currentFunctionPackage(0) = Me.m_CommunicationHeader.functionCode
        currentFunctionPackage(1) = Me.m_CommunicationHeader.functionScope
        currentFunctionPackage(2) = Me.m_CommunicationHeader.functionStep
        currentFunctionPackage(3) = Me.m_CommunicationHeader.functionChannel

        ' When the write finishes, the handler calls
        ' CreateCommunication_CheckIfFunctionTerminatingRunning to read the header again.
        Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction
        Me.WriteToDevice(currentFunctionPackage)
    End Sub

    ''' <summary>
    ''' Re-reads all six arguments so CreateCommunication_WaitForFunctionTerminating can inspect the
    ''' new state and time; it is also re-entered after each wait.
    ''' </summary>
    Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()

        If Me.ICommunication Is Nothing Then
            Me.ResetStateMashine()
            Exit Sub
        End If

        Dim Function_Step(5) As IKS.DTM.PrivateFunctions.IFunctionArgument

        Function_Step(0) = Me.m_CommunicationHeader.functionScope
        Function_Step(1) = Me.m_CommunicationHeader.functionChannel
        Function_Step(2) = Me.m_CommunicationHeader.functionCode
        Function_Step(3) = Me.m_CommunicationHeader.functionStep
        Function_Step(4) = Me.m_CommunicationHeader.functionState
        Function_Step(5) = Me.m_CommunicationHeader.functionTime

        Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(Function_Step)
    End Sub

    Private Sub CreateCommunication_WaitForFunctionTerminating()
        ' State 3 with a positive time counts as busy, and the reported time, multiplied by 1000,
        ' sets the wait in milliseconds. Example: 0.4 gives 401 ms, which the loop covers in nine
        ' 50 ms slices, about 450 ms, with window messages pumped between slices.
        If Me.m_CommunicationHeader.functionState.IntValue = 3 And Me.m_CommunicationHeader.functionTime.DoubleValue > 0 Then
            ' --> wait
            Dim sleepTime As Integer = System.Convert.ToInt32(Me.m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)

            Do While sleepTime > 0
                System.Threading.Thread.Sleep(50)
                sleepTime = sleepTime - 50
                System.Windows.Forms.Application.DoEvents()
            Loop

            Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1
            ' Checked after sleeping, so the final wait is slept in full before status 3 is
            ' raised.
            If Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(3) 'se esta ejecutan una funcion y me sale del estado por eso retarno 3, que tenga algun tipo de error
                Exit Sub
            End If

            ' Loops by issuing another read; its completion returns here through the
            ' CreateCommunication_WaitingForFunctionTermination state.
            Me.CreateCommunication_CheckIfFunctionTerminatingRunning()

        ElseIf Me.m_CommunicationHeader.functionState.IntValue = 0 Then
            ' State 0 after the stop means the function ended, reported as 1; any other state,
            ' including 3 with no positive time, ends with 3.
            Me.ResetStateMashine()
            RaiseEvent DeviceControlCommunicationEstablished(1)

        Else
            Me.ResetStateMashine()
            RaiseEvent DeviceControlCommunicationEstablished(3)

        End If

    End Sub

    Public Sub AbortDeviceControlCommunication(ByVal functionScope As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                               ByVal functionChannel As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                               ByVal functionCode As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                               ByVal functionStep As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                               ByVal functionState As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                                               ByVal functionTime As IKS.DTM.PrivateFunctions.IFunctionArgument)
        ' Ignored unless idle; a missing communication object ends the call before the header is
        ' stored, and no event is raised.
        If Me.m_MyStateMachineStatus = MyStateMachine.DoNothing Then

            Me.m_StepsWaitedForFunctionTermination = -1

            If Me.ICommunication Is Nothing Then
                Me.ResetStateMashine()
                Exit Sub
            End If

            Me.m_CommunicationHeader.functionScope = functionScope
            Me.m_CommunicationHeader.functionChannel = functionChannel
            Me.m_CommunicationHeader.functionCode = functionCode
            Me.m_CommunicationHeader.functionStep = functionStep
            Me.m_CommunicationHeader.functionState = functionState
            Me.m_CommunicationHeader.functionTime = functionTime

            ' Unlike the create flow, the first step is a read with no prior stop write, and any
            ' answer that is not busy leads to the reset write.
            Me.AbortCommunication_CheckIfFunctionIsRunning()
        End If

    End Sub

    ''' <summary>
    ''' Also re-entered after each wait in AbortCommunication_WaitingForFunctionTermination.
    ''' </summary>
    Private Sub AbortCommunication_CheckIfFunctionIsRunning()
        If Me.ICommunication Is Nothing Then
            Me.ResetStateMashine()
            Exit Sub
        End If

        Dim Function_Step(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        Function_Step(0) = Me.m_CommunicationHeader.functionScope
        Function_Step(1) = Me.m_CommunicationHeader.functionChannel
        Function_Step(2) = Me.m_CommunicationHeader.functionCode
        Function_Step(3) = Me.m_CommunicationHeader.functionStep
        Function_Step(4) = Me.m_CommunicationHeader.functionState
        Function_Step(5) = Me.m_CommunicationHeader.functionTime

        Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
        Me.ReadFromDevice(Function_Step)
    End Sub

    Private Sub AbortCommunication_WaitingForFunctionTermination()
        ' Same busy test and sleep as CreateCommunication_WaitForFunctionTerminating; its wait
        ' limit raises DeviceControlCommunicationEstablished(3), not the abort event.
        If Me.m_CommunicationHeader.functionState.IntValue = 3 And Me.m_CommunicationHeader.functionTime.DoubleValue > 0 Then
            'Sleep for the time limit reported by the function
            Dim sleepTime As Integer = System.Convert.ToInt32(Me.m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)

            Do While sleepTime > 0
                System.Threading.Thread.Sleep(50)
                sleepTime = sleepTime - 50
                Windows.Forms.Application.DoEvents()
            Loop

            Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1

            If Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(3)
                Exit Sub
            End If

            'We come to check the state of the function
            Me.AbortCommunication_CheckIfFunctionIsRunning()
        Else
            'function no longer waiting, change the status to reset FunctionStep
            Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep
            ' Any answer other than busy moves on to the reset write, so in this flow a device
            ' state alone never produces status 3.
            Me.AbortCommunication_ResetFunctionStep()
        End If
    End Sub

    Private Sub AbortCommunication_ResetFunctionStep()
        Dim currentFunctionPacket(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
        ' Writes the same idle pattern as the create flow's stop packet.
        Me.m_CommunicationHeader.functionCode.IntValue = 251
        Me.m_CommunicationHeader.functionScope.IntValue = 251
        Me.m_CommunicationHeader.functionStep.IntValue = 251
        Me.m_CommunicationHeader.functionChannel.IntValue = 250

        If Me.ICommunication Is Nothing Then Me.ResetStateMashine() : Exit Sub

        currentFunctionPacket(0) = Me.m_CommunicationHeader.functionCode
        currentFunctionPacket(1) = Me.m_CommunicationHeader.functionScope
        currentFunctionPacket(2) = Me.m_CommunicationHeader.functionStep
        currentFunctionPacket(3) = Me.m_CommunicationHeader.functionChannel

        ' When the write completes, the handler sends control to
        ' AbortCommunication_CheckFunctionResetState for a read-back.
        Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
        Me.WriteToDevice(currentFunctionPacket)
    End Sub

    ''' <summary>
    ''' Read-back after the reset write, and again after each wait in
    ''' AbortCommunication_WaitingForResetFunctionStep.
    ''' </summary>
    Private Sub AbortCommunication_CheckFunctionResetState() 'Between state 5 and 6
        Dim Function_Step(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        If Me.ICommunication Is Nothing Then Me.ResetStateMashine() : Exit Sub
        Function_Step(0) = Me.m_CommunicationHeader.functionScope
        Function_Step(1) = Me.m_CommunicationHeader.functionChannel
        Function_Step(2) = Me.m_CommunicationHeader.functionCode
        Function_Step(3) = Me.m_CommunicationHeader.functionStep
        Function_Step(4) = Me.m_CommunicationHeader.functionState
        Function_Step(5) = Me.m_CommunicationHeader.functionTime

        Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
        Me.ReadFromDevice(Function_Step)
    End Sub

    Private Sub AbortCommunication_WaitingForResetFunctionStep()
        Dim sleepTime As Integer
        ' Uses the shared wait counter, so waits already taken in
        ' AbortCommunication_WaitingForFunctionTermination count against the same limit.
        If Me.m_CommunicationHeader.functionState.IntValue = 3 And Me.m_CommunicationHeader.functionTime.DoubleValue > 0 Then
            'Sleep
            sleepTime = System.Convert.ToInt32(Me.m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)

            Do While sleepTime > 0
                System.Threading.Thread.Sleep(50)
                sleepTime = sleepTime - 50
                System.Windows.Forms.Application.DoEvents()
            Loop

            Me.m_StepsWaitedForFunctionTermination = Me.m_StepsWaitedForFunctionTermination + 1

            If Me.m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                Me.ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(3)
                Exit Sub
            End If

            Me.AbortCommunication_CheckFunctionResetState()

        Else 'function no longer waiting, time to finish the status machine
            ' The only place DeviceControlCommunicationAbortd is raised.
            Me.ResetStateMashine()
            RaiseEvent DeviceControlCommunicationAbortd(0)

        End If
    End Sub

    Private Sub UserControlLoop_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' The state names the step whose transaction just completed, so each branch calls the
        ' method that evaluates that result or issues the next transaction. Every branch leaves
        ' the sub, so the machine's own reads and writes never raise CommTransactionsFinished_S.
        If Me.m_MyStateMachineStatus <> MyStateMachine.DoNothing Then
            ' A state value of 255 leads to the same check as any other value in this state.
            If m_CommunicationHeader.functionState.IntValue = 255 AndAlso m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                Me.CreateCommunication_CheckIfFunctionRunning()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                Me.CreateCommunication_CheckIfFunctionRunning()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
                Me.CreateCommunication_CheckIfFunctionTerminatingRunning()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                Me.CreateCommunication_WaitForFunctionTerminating()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                Me.AbortCommunication_WaitingForFunctionTermination()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                Me.AbortCommunication_WaitingForResetFunctionStep()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
                Me.AbortCommunication_CheckFunctionResetState()
                Exit Sub
            ElseIf Me.m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                Me.AbortCommunication_CheckFunctionResetState()
                Exit Sub
            End If
        End If

        'state machine idle: raise the regular NOT private finished event
        If Me.m_MyStateMachineStatus = MyStateMachine.DoNothing Then
            ' Only completions that arrive while the machine is idle are forwarded to outside
            ' listeners.
            RaiseEvent CommTransactionsFinished_S()
        End If

    End Sub

    ''' <summary>
    ''' A transaction error during any sequence, abort flow included, ends it with
    ''' DeviceControlCommunicationEstablished(3); errors while idle are forwarded as
    ''' CommTransactionsFinishedWithError_S.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        ' error occured during state machanism ?
        If Me.m_MyStateMachineStatus <> MyStateMachine.DoNothing Then
            ' reset state machine
            Me.ResetStateMashine()
            RaiseEvent DeviceControlCommunicationEstablished(3)
        Else
            ' otherwise raise our regular private error
            RaiseEvent CommTransactionsFinishedWithError_S(a_args)
        End If
    End Sub

    ''' <summary>
    ''' Shadows keeps these events apart from same-named base members; they carry only the traffic
    ''' the state machine does not consume.
    ''' </summary>
    Public Shadows Event CommTransactionsFinished_S()
    Public Shadows Event CommTransactionsFinishedWithError_S(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs)

End Class
