' Asks the user a translated yes/no question only when the first argument's integer value is 1 and
' the current action is a restart, and returns True only if they answer Yes. In every other case
' it returns True without asking.
Imports JALDETO.GUI


Public Class CWhgHandling
    Public Shared Function WHG_Handling(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean

        Dim l_bRetVal As Boolean

        If (a_args(0).IntValue = 1) AndAlso _
            (a_env.CurrentAction = IKS.DTM.PrivateFunctions.TCurrentAction.TActionRestart) Then

            Dim l_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
            l_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            l_Translator.AddDictionaryFile("DTMFunctions")
            l_Translator.RunTranslation(a_env.Language)

            ' Button2 makes No the default button, so pressing Enter declines and the function
            ' returns False.
            If a_env.ShowMessage(l_Translator.GetEntry("whg.msg_WhgDevice"), l_Translator.GetEntry("whg.cap_WhgDevice"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                l_bRetVal = True
            Else
                l_bRetVal = False
            End If
        Else
            l_bRetVal = True
        End If

        Return l_bRetVal

    End Function
End Class
