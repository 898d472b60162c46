' Device stand-in: the transmitter's simulation of its device variables (the device can't be had
' here), as far as the simulation screens need it. A device variable is selected by the code in
' SimDeviceVariable (the request of the simulation commands). The write that carries SimCommand
' starts (1) or stops (0) the simulation of the selected variable; its state is kept in the device
' value SimVariableStatus_<code>: 128 while simulated, 0 after, and the simulated value in
' SimVariableValue_<code>. Reads of the selected variable's unit, classification, limits and
' properties are answered from the device's values of that variable (<item>_<code>), the
' properties with bit &H80 set while it is simulated.

''' <summary>The simulation of the device variables.</summary>
Public Class DeviceSimulation
    Implements IDeviceBehaviour

    Private Const ITEM_DEVICE_VARIABLE As String = "SimDeviceVariable"
    Private Const ITEM_COMMAND As String = "SimCommand"
    Private Const ITEM_VALUE As String = "SimValue"
    Private Const ITEM_PROPERTIES As String = "SimProperties"
    Private Const PREFIX_STATUS As String = "SimVariableStatus_"
    Private Const PREFIX_VALUE As String = "SimVariableValue_"
    Private Const STATUS_SIMULATED As Integer = &H80

    ''' <summary>The items answered from the selected variable's own values.</summary>
    Private Shared ReadOnly s_VariableItems As String() = {"SimUnit", "SimClassification", "SimUpperLimit", "SimLowerLimit"}

    ''' <summary>The code of the selected device variable.</summary>
    Private Shared Function SelectedVariable(ByVal a_Device As DeviceStandIn) As Integer
        Return CInt(FunctionArgument.ToDouble(a_Device.Item(ITEM_DEVICE_VARIABLE)))
    End Function

    ''' <summary>Whether a device variable is simulated.</summary>
    Public Shared Function IsSimulated(ByVal a_Device As DeviceStandIn, ByVal a_Code As Integer) As Boolean
        Return FunctionArgument.ToDouble(a_Device.Item(PREFIX_STATUS & a_Code)) = STATUS_SIMULATED
    End Function

    ''' <summary>A write with a simulation command starts or stops the selected variable's simulation.</summary>
    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items() As String, ByVal a_Values() As String) Implements IDeviceBehaviour.AfterWrite
        Dim l_Command As Integer = Array.FindIndex(a_Items, Function(i) String.Equals(i, ITEM_COMMAND, StringComparison.OrdinalIgnoreCase))
        If l_Command < 0 Then
            Return
        End If
        Dim l_Code As Integer = SelectedVariable(a_Device)
        If FunctionArgument.ToDouble(a_Values(l_Command)) = 1 Then
            a_Device.Item(PREFIX_STATUS & l_Code) = CStr(STATUS_SIMULATED)
            a_Device.Item(PREFIX_VALUE & l_Code) = a_Device.Item(ITEM_VALUE)
        Else
            a_Device.Item(PREFIX_STATUS & l_Code) = "0"
        End If
    End Sub

    ''' <summary>The selected variable's values go into the items read for it.</summary>
    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        Dim l_Code As Integer = SelectedVariable(a_Device)
        If String.Equals(a_Item, ITEM_PROPERTIES, StringComparison.OrdinalIgnoreCase) Then
            Dim l_Properties As Integer = CInt(FunctionArgument.ToDouble(a_Device.Item(ITEM_PROPERTIES & "_" & l_Code))) And Not STATUS_SIMULATED
            If IsSimulated(a_Device, l_Code) Then
                l_Properties = l_Properties Or STATUS_SIMULATED
            End If
            a_Device.Item(ITEM_PROPERTIES) = CStr(l_Properties)
        ElseIf s_VariableItems.Contains(a_Item, StringComparer.OrdinalIgnoreCase) AndAlso a_Device.HasItem(a_Item & "_" & l_Code) Then
            a_Device.Item(a_Item) = a_Device.Item(a_Item & "_" & l_Code)
        End If
        Return 0
    End Function

End Class
