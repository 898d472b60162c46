Option Strict Off
Option Explicit On

Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

Partial Public Class ClusterChecks

#Region "Constants"

	''' <summary>
	''' These are indices into FunctionArguments. The order of the passed arguments must match them.
	''' </summary>
	Const HEADLINE_TEXT As Integer = 0
	Const CLUSTER_CHECK_PRESENT_TEXT As Integer = 1
	Const CLUSTER_NUMBER_TEXT As Integer = 2
	Const PARAMETERS_TO_CHECK As Integer = 3
	Const READ_BUTTON_TEXT As Integer = 4

	Const SHOW_CLUSTER_NAME As Integer = 5
	Const CLUSTER_INFORMATION_PARAMETER As Integer = 6

#End Region

#Region "Members"

	''' <summary>
	''' Purpose of my State
	'''   changes:    
	'''     initial condition after call of the function
	'''     entry condition after reading from device
	'''     
	''' </summary>
	''' <remarks></remarks>

	Private Enum MyState

		''' <summary>
		''' The state changes to WaitingForUserInput only when a read completes or fails.
		''' </summary>
		InitialReadingCluster
		WaitingForUserInput
		ReReadingCluster

	End Enum

	Private m_MyState As MyState

	' Contains the link to the functions that are assigned to the tab
	Private Structure ArgData

		' Constant Arguments
		Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument

		Public m_LabelCluster As IKS.DTM.PrivateFunctions.IFunctionArgument
		Public m_LabelClusterNumber As IKS.DTM.PrivateFunctions.IFunctionArgument
		Public m_LabelParametersToCheck As IKS.DTM.PrivateFunctions.IFunctionArgument

		Public m_ButtonRead As IKS.DTM.PrivateFunctions.IFunctionArgument
		Public m_ClusterParameter As IKS.DTM.PrivateFunctions.IFunctionArgument

		Public m_ShowClusterName As IKS.DTM.PrivateFunctions.IFunctionArgument

	End Structure

	Private m_Arguments As ArgData

	' Texte fuer Boolean-Paramter
	Private Const TEXT_YES As String = "TXT_CLUSTER_CHECK_YES"
	Private Const TEXT_NO As String = "TXT_CLUSTER_CHECK_NO"

	''' <summary>
	''' These are filled by SetLanguage and are empty until it has run.
	''' </summary>
	Private yesJA_Txt, noNein_Txt As String

#End Region

#Region "Methods"

	Public Sub New()

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
		MyBase.New(a_args, a_env)


		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		' Add dictionary files to Translator
		Me.Translator.AddDictionaryFile("DTMFunctions")
		Me.Translator.AddDictionaryFile("DTMDataModel")

		' -1- Initialise Parameters
		InitializeParameter()

		' -2- set language
		SetLanguage(MyBase.AppEnvironment.Language)

		' The check is an exact string comparison. Any value other than "True" hides both
		' controls.
		If (a_args(SHOW_CLUSTER_NAME).Value = "True") Then
			Me.LabelClusterFailurePresent.Visible = True
			Me.TextBoxClusterFailurePresent.Visible = True
		Else
			Me.LabelClusterFailurePresent.Visible = False
			Me.TextBoxClusterFailurePresent.Visible = False
		End If

		' Returning here leaves the state at InitialReadingCluster, so the refresh button does
		' nothing until the panel is recreated.
		If MyBase.ICommunication Is Nothing Then
			a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
			Return
		End If

		Me.ReadInitialValues(a_args)

	End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
    End Sub

	''' <summary>
	''' This reads m_Arguments, so InitializeParameter must run before the first call.
	''' </summary>
	Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

		MyBase.SetLanguage(a_strLanguage)

		' Set Headline
		LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)

		LabelClusterFailurePresent.Text = Translator.GetEntry(m_Arguments.m_LabelCluster.Value)
		LabelClusterNumber.Text = Translator.GetEntry(m_Arguments.m_LabelClusterNumber.Value)
		LabelParametersToCheck.Text = Translator.GetEntry(m_Arguments.m_LabelParametersToCheck.Value)
		ButtonRefresh.Text = Translator.GetEntry(m_Arguments.m_ButtonRead.Value)

		yesJA_Txt = Translator.GetEntry(TEXT_YES)
		noNein_Txt = Translator.GetEntry(TEXT_NO)
	End Sub

	Private Sub InitializeParameter()

		' Set background color of the panels
		Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
		Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

		'Arguments Texte
		Me.m_Arguments.m_LabelHeadline = Me.FunctionArguments(HEADLINE_TEXT)
		Me.m_Arguments.m_LabelCluster = Me.FunctionArguments(CLUSTER_CHECK_PRESENT_TEXT)
		Me.m_Arguments.m_LabelClusterNumber = Me.FunctionArguments(CLUSTER_NUMBER_TEXT)
		Me.m_Arguments.m_LabelParametersToCheck = Me.FunctionArguments(PARAMETERS_TO_CHECK)
		Me.m_Arguments.m_ButtonRead = Me.FunctionArguments(READ_BUTTON_TEXT)
		Me.m_Arguments.m_ShowClusterName = Me.FunctionArguments(SHOW_CLUSTER_NAME)
		Me.m_Arguments.m_ClusterParameter = Me.FunctionArguments(CLUSTER_INFORMATION_PARAMETER)

	End Sub

	Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)

		Me.m_MyState = MyState.InitialReadingCluster
		Me.ReadFromDevice(New IFunctionArgument() {a_args(CLUSTER_INFORMATION_PARAMETER)})

	End Sub

	Public Sub DealWithCluster(ByVal clusterNumber_ As String)

		' find the start of this cluster
		Dim i As Integer = SimpleHelpFunctions.ArgIndex(FunctionArguments, "CLUSTER_CHECK_START")

		' The text box shows the parameter's current value. clusterNumber_ is used only to find
		' the block.
		Me.TextBoxClusterNumber.Text = Me.m_Arguments.m_ClusterParameter.Value
		Me.ListBoxParametersToCheck.Items.Clear()

		While i < Me.FunctionArguments.Length AndAlso Me.FunctionArguments(i).Value <> "CLUSTER_CHECK_END"

			' Each cluster block starts with a NEXT_CLUSTER or CLUSTER_CHECK_START marker followed
			' by the cluster number. The parameters to list begin four entries after the marker
			' and run until the next marker.
			If (Me.FunctionArguments(i).Value = "NEXT_CLUSTER" Or Me.FunctionArguments(i).Value = "CLUSTER_CHECK_START") And clusterNumber_ = Me.FunctionArguments(i + 1).Value Then
				' We have found our cluster
				i += 4
				Me.ListBoxParametersToCheck.Items.Clear()
				While Me.FunctionArguments(i).Value <> "NEXT_CLUSTER" And Me.FunctionArguments(i).Value <> "CLUSTER_CHECK_END"
					Me.ListBoxParametersToCheck.Items.Add(Me.FunctionArguments(i).HelpID & "  " & Me.FunctionArguments(i).Name)
					i += 1
				End While
			End If
			i += 1
		End While

	End Sub


	Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
		Me.RaiseUpdateDataEvent()
		' Only completions of reads started by this panel update the display. In
		' WaitingForUserInput any other transaction is ignored.
		If (m_MyState = MyState.InitialReadingCluster Or m_MyState = MyState.ReReadingCluster) Then
			' A value of 0 means no cluster check is pending. In that case the list is emptied
			' instead of looked up.
			If (m_Arguments.m_ClusterParameter.IntValue = 0) Then
				Me.TextBoxClusterNumber.Text = Me.m_Arguments.m_ClusterParameter.Value
				Me.TextBoxClusterFailurePresent.Text = noNein_Txt
				Me.ListBoxParametersToCheck.Items.Clear()
			Else
				Me.TextBoxClusterFailurePresent.Text = yesJA_Txt
				Me.DealWithCluster(Me.m_Arguments.m_ClusterParameter.Value)
			End If
			Me.m_MyState = MyState.WaitingForUserInput
		End If
	End Sub


    Private Sub UserControlLoop_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

		' The list is rebuilt from the current parameter value after every external update.
		Me.DealWithCluster(Me.m_Arguments.m_ClusterParameter.Value)

	End Sub

	Private Sub ButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click
		' Clicks are ignored while a read is pending, so no second read is started before the
		' first one finishes or fails.
		If (m_MyState = MyState.WaitingForUserInput) Then
			Me.m_MyState = MyState.ReReadingCluster
			Me.ReadFromDevice(New IFunctionArgument() {Me.m_Arguments.m_ClusterParameter})
		End If
	End Sub

	''' <summary>
	''' The state goes back to WaitingForUserInput so that the refresh button works again after a
	''' failed read.
	''' </summary>
	Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
		Dim msgText As String = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
		Dim msgTitel As String = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
		Me.AppEnvironment.ShowMessage(msgText, msgTitel, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
		' Fehler in der Kommunikation!! Momentan wird der Fehler nicht behandelt.

        ' Back to waiting for user input:
		m_MyState = MyState.WaitingForUserInput
	End Sub


#End Region

End Class
