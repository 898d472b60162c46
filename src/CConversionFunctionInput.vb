' Drives a wizard page that writes a conversion table to a device and then reads the device back,
' as a chain of asynchronous transactions. Each finished transaction lands in
' UserControl_CommTransactionsFinished, which checks the conversion table helper's state and then
' m_ComState to start the next step: activate the table type, write one grid row per transaction,
' read back the selected conversion, then read the whole device. The connection is opened on first
' need and closed by whichever ending routine runs. m_IsConnectionOpen keeps that open and close
' to once each.
#Region " Imports "

Imports IksDtmGuiParameterControl

Imports IKS
Imports IKS.DTM.PrivateFunctions

Imports ProcessValueContainer

#End Region


Partial Public Class CConversionFunctionInput
  Inherits JALDETO.GUI.CWizardCtrl
  Implements IComunicationControl


#Region " Private Constants "

  ''' <summary>
  ''' Marker argument names looked up with ArgIndex; the arguments actually sent sit right after
  ''' each marker in FunctionArguments.
  ''' </summary>
  Private Const KEY_COMMUNICATION_START As String = "COM_START"
  Private Const KEY_COMMUNICATION_READ_START As String = "COM_READ_START"
  Private Const KEY_COMMUNICATION_SPECIAL_START As String = "COM_SPACIAL_START"

#End Region ' Private Constants

#Region " Fields "

  ''' <summary>
  ''' Last percentage reported by the read-all callback, so the progress bar can be moved by the
  ''' difference; reset to 0 before each read-all.
  ''' </summary>
  Private prevReadAllProgressPercent As Integer

  ''' <summary>
  ''' Transaction currently in flight; the completion handler uses it to choose the next step, and
  ''' DoNothing means no chain step is pending.
  ''' </summary>
  Private m_ComState As MyStateMachine
  ''' <summary>
  ''' Grid row being written; set to 1 after activation and advanced after each completed pair until
  ''' it passes Rows.Count - 1.
  ''' </summary>
  Private m_ConversionTableCommunicationStep As Integer
  ''' <summary>
  ''' When cleared, the next completed activation or pair write ends the run as successful and sets
  ''' this back to True, so it stops only one run.
  ''' </summary>
  Private m_KeepComunicating As Boolean
  ''' <summary>
  ''' Set when this control opens the connection, cleared when it closes it, so the end routines and
  ''' Close never close twice.
  ''' </summary>
  Private m_IsConnectionOpen As Boolean

#Region " Conversion table De/Serialization "

  Private m_conversionTableHelper As ConversionTableHelper

#End Region ' Conversion table De/Serialization

#End Region ' Fields

#Region " Controls "

  Friend WithEvents PanelBetweenGridAndChart As System.Windows.Forms.Panel
  Friend WithEvents LabelPage6_1_Info As System.Windows.Forms.Label
  Friend WithEvents ProgressBarPage6_1 As System.Windows.Forms.ProgressBar
  Friend WithEvents LabelPage6_1_CommunicationProgress As System.Windows.Forms.Label

#End Region ' Controls

  Private Enum MyStateMachine
    DoNothing = 0
    UpdateNewUnits
    ActivateTable
    SendDataPairs
    UpdateSelectConversionAndConversionValid
    ReadAll
    ReadCurrentOutput
    UpdatingDataModel
  End Enum


#Region " Private Methods "
  ''' <summary>
  ''' Acts only when the state is DoNothing, so a call while a chain is running is ignored. Without
  ''' a communication object the state machine is reset and nothing is sent.
  ''' </summary>
  Private Sub EraseTableAndActivateNewTable()
    If Me.ICommunication Is Nothing Then
      Me.ResetStateMashine()
      Exit Sub
    End If

    If m_ComState = MyStateMachine.DoNothing Then
      m_ComState = MyStateMachine.ActivateTable

      Dim indexStart As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, KEY_COMMUNICATION_START)

      Dim ct As ConversionType = GetSelectedConversionType()
      ' The argument after COM_START gets one code per conversion type; a type not listed here
      ' keeps whatever value the argument already had.
      Select Case (ct)
        Case ConversionType.Volume
          Me.FunctionArguments(indexStart + 1).IntValue = 5
        Case ConversionType.Mass
          Me.FunctionArguments(indexStart + 1).IntValue = 6
        Case ConversionType.Linearization
          Me.FunctionArguments(indexStart + 1).IntValue = 4
        Case ConversionType.VolumeFlow
          Me.FunctionArguments(indexStart + 1).IntValue = 10
      End Select
      Me.RaiseUpdateDataEvent()

      Dim args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument

      args(0) = Me.FunctionArguments(indexStart + 1)
      ' The connection may already be open from an earlier step, so it is opened only once.
      If Not m_IsConnectionOpen Then
        Me.ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.None)
        m_IsConnectionOpen = True
      End If

      Me.WriteToDevice(args)
    End If
  End Sub

  ''' <summary>
  ''' Error ending: restores the wizard buttons and closes the connection, but unlike the success
  ''' ending leaves the labels as they are.
  ''' </summary>
  Private Sub CommunicationEndedIncorrect()
    Me.ProgressBarPage6_1.Visible = False
    Me.BackButtonEnabled = True
    Me.NextButtonEnabled = True
    Me.ResetStateMashine()
    If m_IsConnectionOpen Then
      Me.ICommunication.closeConnection()
      m_IsConnectionOpen = False
    End If
  End Sub

  ''' <summary>
  ''' Success ending: also shows the info label and hides the progress label.
  ''' </summary>
  Private Sub CommunicationEndedCorrect()
    Me.ProgressBarPage6_1.Visible = False
    Me.BackButtonEnabled = True
    Me.NextButtonEnabled = True
    Me.ResetStateMashine()

    Me.LabelPage6_1_Info.Visible = True
    Me.LabelPage6_1_CommunicationProgress.Visible = False

    If m_IsConnectionOpen Then
      Me.ICommunication.closeConnection()
      m_IsConnectionOpen = False
    End If
  End Sub

  ''' <summary>
  ''' Moves the bar by the change since the last report: reports of 30 then 70 add 30 then 40. A
  ''' report of 0 moves nothing. At 100 or more the completion handler is called directly, which in
  ''' the ReadAll state finishes the chain. Any non-empty error message aborts instead.
  ''' </summary>
  Private Sub ReadAllDelegate(ByVal a_nProgressPercent As Integer, ByVal a_strErrorMsg As String)
    If (String.IsNullOrEmpty(a_strErrorMsg) = True) Then
      If (a_nProgressPercent > 0) Then
        Me.ProgressBarPage6_1.Value += (a_nProgressPercent - prevReadAllProgressPercent)
        prevReadAllProgressPercent = a_nProgressPercent
      End If

      If (a_nProgressPercent >= 100) Then
        Me.UserControl_CommTransactionsFinished()
      End If
    Else
      Me.CommunicationEndedIncorrect()
    End If
  End Sub

  Private Sub PerformReadAll()
    ' Set before the null check so the completion handler, reached through ReadAllDelegate, takes
    ' the ReadAll branch.
    m_ComState = MyStateMachine.ReadAll
    If Me.ICommunication Is Nothing Then
      CommunicationEndedIncorrect()
      Exit Sub
    End If

    Me.prevReadAllProgressPercent = 0
    Me.ICommunication.readCompleteDeviceAsync(New IKS.DTM.PrivateFunctions.ProgressDelegate(AddressOf ReadAllDelegate))
  End Sub


  ''' <summary>
  ''' Reads back the argument after COM_START and the one after COM_SPACIAL_START; its completion
  ''' continues with PerformReadAll.
  ''' </summary>
  Private Sub UpdateSelectConversionParameterAndConversionValid()
    m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValid

    Dim indexStart As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, KEY_COMMUNICATION_START)
    Dim indexStartSpecial As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, KEY_COMMUNICATION_SPECIAL_START)

    Dim args(1) As IKS.DTM.PrivateFunctions.IFunctionArgument
    ' Befehl12.Select Conversion
    args(0) = Me.FunctionArguments(indexStart + 1)
    args(1) = Me.FunctionArguments(indexStartSpecial + 1)

    Me.ReadFromDevice(args)
  End Sub

  Private Sub SendDataPairsEnds()
    m_ComState = MyStateMachine.DoNothing

    ' With a reset pending, the helper parameters are restored instead. That write completes in
    ' the Restore branch, which then runs this same read-back.
    If (m_conversionTableHelper.IsResetRequested() = True) Then
      m_conversionTableHelper.RestoreConversionHelpParams()
    Else
      'read and update SelectConversion and ConversionValid
      UpdateSelectConversionParameterAndConversionValid()
    End If
  End Sub

  Private Sub SendDataPairs()
    If Me.ICommunication Is Nothing Then
      CommunicationEndedIncorrect()
      Exit Sub
    End If

    ' Row 0 is never sent: with Rows.Count = 4, rows 1, 2 and 3 are written and step 4 ends the
    ' table.
    If m_ConversionTableCommunicationStep > Me.C1FlexGridPage4.Rows.Count - 1 Then
      SendDataPairsEnds()
    Else
      Dim x1 As Object = Me.C1FlexGridPage4.Item(m_ConversionTableCommunicationStep, FLEXGRID_LEVEL_COLUMN_INDEX)
      Dim y1 As Object = Me.C1FlexGridPage4.Item(m_ConversionTableCommunicationStep, FLEXGRID_CONVERSION_COLUMN_INDEX)

      ' A missing level or conversion cell ends the table early, exactly as if every row had been
      ' sent.
      If Not (x1 Is Nothing) And Not (y1 Is Nothing) Then
        If m_ComState = MyStateMachine.SendDataPairs Then
          Dim indexStart As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, KEY_COMMUNICATION_READ_START)

          ' Each row owns four consecutive arguments after COM_READ_START: step 1 uses
          ' indexStart+1 to +4, step 2 uses +5 to +8. The units come from the page 2 combo boxes
          ' and the values from the grid.
          Me.FunctionArguments(indexStart + 1 + 4 * (m_ConversionTableCommunicationStep - 1)).IntValue = DirectCast(Me.ComboBoxPage_2_LengthUnit.SelectedItem, ComboBoxItem).value
          Me.FunctionArguments(indexStart + 2 + 4 * (m_ConversionTableCommunicationStep - 1)).DoubleValue = CType(Me.C1FlexGridPage4.Item(m_ConversionTableCommunicationStep, FLEXGRID_LEVEL_COLUMN_INDEX), Double)
          Me.FunctionArguments(indexStart + 3 + 4 * (m_ConversionTableCommunicationStep - 1)).IntValue = DirectCast(Me.ComboBoxPage_2_ConversionUnit.SelectedItem, ComboBoxItem).value
          Me.FunctionArguments(indexStart + 4 + 4 * (m_ConversionTableCommunicationStep - 1)).DoubleValue = CType(Me.C1FlexGridPage4.Item(m_ConversionTableCommunicationStep, FLEXGRID_CONVERSION_COLUMN_INDEX), Double)

          Dim args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
          args(0) = Me.FunctionArguments(indexStart + 1 + 4 * (m_ConversionTableCommunicationStep - 1))
          args(1) = Me.FunctionArguments(indexStart + 2 + 4 * (m_ConversionTableCommunicationStep - 1))
          args(2) = Me.FunctionArguments(indexStart + 3 + 4 * (m_ConversionTableCommunicationStep - 1))
          args(3) = Me.FunctionArguments(indexStart + 4 + 4 * (m_ConversionTableCommunicationStep - 1))
          Me.WriteToDevice(args)
        End If
      Else
        SendDataPairsEnds()
      End If
    End If
  End Sub

#End Region ' Private Methods

#Region " Event Handlers "

  ''' <summary>
  ''' Branch order matters: a helper Read state wins over everything, then UpdateNewUnits, then
  ''' helper Reset and Restore, and only then the table-writing states in m_ComState.
  ''' </summary>
  Private Sub UserControl_CommTransactionsFinished()
    If m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Read Then
      m_ComState = MyStateMachine.DoNothing

      m_conversionTableHelper.EndRead()
      UpdateUnits()
    ElseIf m_ComState = MyStateMachine.UpdateNewUnits Then
      Me.ProgressBarPage6_1.Value = 2
      m_ComState = MyStateMachine.DoNothing

      ' A pending reset first resets the helper parameters; that write returns in the Reset
      ' branch, which then activates the table.
      If (m_conversionTableHelper.IsResetRequested() = True) Then
        m_conversionTableHelper.ResetConversionHelpParams()
      Else
        EraseTableAndActivateNewTable()
      End If
    ElseIf m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Reset Then
      m_ComState = MyStateMachine.DoNothing
      m_conversionTableHelper.EndWrite()

      EraseTableAndActivateNewTable()
    ElseIf m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Restore Then
      m_ComState = MyStateMachine.DoNothing
      m_conversionTableHelper.EndWrite()

      'read and update SelectConversion and ConversionValid
      UpdateSelectConversionParameterAndConversionValid()
    Else
      ' Activation done: start with grid row 1 and bar value 3.
      If m_ComState = MyStateMachine.ActivateTable Then
        m_ConversionTableCommunicationStep = 1
        m_ComState = MyStateMachine.SendDataPairs
        Me.ProgressBarPage6_1.Value = 3
        If m_KeepComunicating Then
          SendDataPairs()
        Else
          CommunicationEndedCorrect()
          m_KeepComunicating = True
        End If
      ElseIf m_ComState = MyStateMachine.SendDataPairs Then
        ' The bar follows the row just written: after row 1 it stays 3, after row 2 it becomes 4.
        Me.ProgressBarPage6_1.Value = m_ConversionTableCommunicationStep + 2
        m_ConversionTableCommunicationStep += 1
        m_ComState = MyStateMachine.SendDataPairs
        If m_KeepComunicating Then
          SendDataPairs()
        Else
          CommunicationEndedCorrect()
          m_KeepComunicating = True
        End If
      ElseIf m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValid Then
        PerformReadAll()
      ElseIf (m_ComState = MyStateMachine.ReadAll) Then
        ' Whole-device read finished: the data model is told to refresh before the run is closed
        ' as successful.
        m_ComState = MyStateMachine.UpdatingDataModel
        Me.RaiseUpdateDataEvent()

        CommunicationEndedCorrect()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Any failed transaction aborts the whole chain and closes the connection.
  ''' </summary>
  Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs)
    CommunicationEndedIncorrect()
  End Sub


#End Region ' Event Handlers

#Region " Overrides "

  ''' <summary>
  ''' Returns True whatever the base Close returns.
  ''' </summary>
  Public Overrides Function Close() As Boolean
    If m_IsConnectionOpen Then
      Me.ICommunication.closeConnection()
      m_IsConnectionOpen = False
    End If

    MyBase.Close()
    Return True
  End Function

  Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
    Dim newSize As New Size(1024, 800)

    ' Only step 4 with its grid is sized to content; every other case keeps 1024 by 800.
    If Me.CurrentStep = 4 AndAlso Not Me.C1FlexGridPage4 Is Nothing Then
      Dim borderAndParamAndRangeSelectionWidth As Integer = 30
      ' Example: 10 rows at a default height of 20 give (10 + 1) * 20 = 220, which is used both
      ' for height and as extra width.
      Dim gridHeight As Integer = ((Me.C1FlexGridPage4.Rows.Count + 1) * Me.C1FlexGridPage4.Rows.DefaultSize)
      newSize.Height = Me.HeadlineHeight + (gridHeight - 4) + Me.PanelPage4ButtomSpace.Height + Me.ProgressBar.Height
      newSize.Width = Me.C1FlexGridPage4.Width + Me.PanelBetweenGridAndChart.Width + gridHeight + borderAndParamAndRangeSelectionWidth
    End If
    Return newSize
  End Function


#End Region ' Overrides

#Region " IComunicationControl implemetation "

#Region " IComunicationControl method implementation "
  Public Sub ReadArguments(ByVal args() As IKS.DTM.PrivateFunctions.IFunctionArgument) Implements IComunicationControl.ReadArguments
    Me.ReadFromDevice(args)
  End Sub

  Public Sub WriteArguments(ByVal args() As IKS.DTM.PrivateFunctions.IFunctionArgument) Implements IComunicationControl.WriteArguments
    Me.WriteToDevice(args)
  End Sub

  ''' <summary>
  ''' Reports success when the connection is already open or opens now; fails only when there is no
  ''' communication object, after resetting the state machine.
  ''' </summary>
  Private Function OpenCommunication() As Boolean Implements IComunicationControl.OpenCommunication
    Dim success As Boolean = True

    If Not m_IsConnectionOpen Then
      If Me.ICommunication Is Nothing Then
        Me.ResetStateMashine()
        success = False
      Else
        Me.ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.None)

        m_IsConnectionOpen = True
      End If
    End If

    Return success
  End Function

#End Region ' IComunicationControl method implementation
#End Region ' IComunicationControl implemetation

End Class
