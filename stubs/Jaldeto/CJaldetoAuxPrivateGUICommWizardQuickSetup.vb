' Stand-in for JALDETO.GUI.CJaldetoAuxPrivateGUICommWizardQuickSetup, the GUI framework's base of a
' quick setup wizard page (outside code that can't be had here).
Imports IKS.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' A device function control used as a page of the quick setup wizard. The host parameter
    ''' controls its subclass places bind themselves to their parameters by ParameterId.
    ''' </summary>
    Public Class CJaldetoAuxPrivateGUICommWizardQuickSetup
        Inherits CJaldetoAuxPrivateGUIComm

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
        End Sub

    End Class

End Namespace
