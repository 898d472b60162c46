' Stand-in for JALDETO.GUI.PrivateAUXiliaryFunctionGUI.IComunicationControl (outside GUI framework that
' can't be had here; the spelling is as in the code): a view that lets a helper (the project's
' ConversionTableHelper) read and write argument groups through the view's device communication.
Namespace Global.JALDETO.GUI.PrivateAUXiliaryFunctionGUI

    Public Interface IComunicationControl

        ''' <summary>Reads the arguments' values from the device (into the same argument objects).</summary>
        Sub ReadArguments(ByVal args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument)

        ''' <summary>Writes the arguments' values to the device.</summary>
        Sub WriteArguments(ByVal args() As Global.IKS.DTM.PrivateFunctions.IFunctionArgument)

        ''' <summary>Opens the connection once; False when there is no communication.</summary>
        Function OpenCommunication() As Boolean

    End Interface

End Namespace
