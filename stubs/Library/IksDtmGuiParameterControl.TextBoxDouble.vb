' Stand-in for IksDtmGuiParameterControl.TextBoxDouble (outside host GUI library that can't be had
' here): the number text box of the host's parameter controls. The code keeps these boxes in fields
' of the project's own TextBoxDouble type, so the stand-in is that text box under the host's name.
' Because it derives from a project type, this file is compiled into the library itself (see
' src/DALNOTECHARTDTMFunctionsPrFuncha.vbproj), not into Stubs.
Namespace Global.IksDtmGuiParameterControl

    Public Class TextBoxDouble
        Inherits Global.DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.TextBoxDouble

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
