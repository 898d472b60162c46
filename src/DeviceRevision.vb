' Accepts the device only when the first argument's IntValue is 2; any other value shows a
' translated invalid-revision message and returns False.
Imports System.Windows.Forms

Public Class DeviceRevision
    Public Shared Function CheckDeviceRevision (a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        If a_args IsNot Nothing AndAlso a_args.Length > 0 Then
            If a_args(0).IntValue = 2 Then
                Return True
            Else
                Dim err_transl As JALDETO.GUI.CJaldetoPrivateGUITranslator
                ' A new translator is built on each failing call.
                err_transl = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
                err_transl.AddDictionaryFile("DTMFunctions")
                err_transl.RunTranslation(a_env.Language)
                a_env.ShowMessage(err_transl.GetEntry("DEVICE_REVISON_INVALID_MSG"), err_transl.GetEntry("DEVICE_REVISION_INVALID"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            End If
        End If
        ' A Nothing or empty argument array also returns False, but shows no message.
        Return False
    End Function
End Class
