''' <summary>
''' Last page of a wizard: one step that shows what its arguments give it and lets the wizard
''' finish. The first argument's value is the dictionary key of the headline; the values of the
''' others are the keys of the lines of the page's text, shown one per line.
''' </summary>
Public Class CFinishPage

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        SetLanguage(AppEnvironment.Language)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        If FunctionArguments Is Nothing OrElse FunctionArguments.Length = 0 Then
            Exit Sub
        End If

        Me.Caption = Translator.GetEntry(FunctionArguments(0).Value)

        Dim l_Text As New System.Text.StringBuilder
        For i As Integer = 1 To FunctionArguments.Length - 1
            If i > 1 Then
                l_Text.Append(vbCrLf)
            End If
            l_Text.Append(Translator.GetEntry(FunctionArguments(i).Value))
        Next i
        LabelFinishInfo.Text = l_Text.ToString()
    End Sub

    ''' <summary>
    ''' The only step: nothing to go back to, Next finishes.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        MyBase.StateChanged(a_NewState, a_Trigger)

        PanelFinish.Visible = True
        Me.BackButtonEnabled = False
        Me.NextButtonEnabled = True
    End Sub

End Class
