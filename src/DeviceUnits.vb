Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Reads the device's length, volume, mass and volume-flow unit arguments. These follow a
''' marker argument named DEVICE_UNITS_PARAMETERS_START, in that order.
''' </summary>
Public Class DeviceUnits
    ''' <summary>
    ''' LoadUnits searches the argument list for an argument matching this marker text. Every unit
    ''' argument is then found by counting forward from that argument's position.
    ''' </summary>
    Private Const DEVICE_UNITS_PARAMETERS_START As String = "DEVICE_UNITS_PARAMETERS_START"
    ''' <summary>
    ''' These are offsets from the marker argument. The argument list must place the four unit
    ''' arguments directly after the marker, in this order.
    ''' </summary>
    Private Const DEVICE_UNIT_LENGTH_INDEX As Integer = 1
    ''' <summary>
    ''' The offsets are fixed. Any argument placed between the marker and the unit arguments shifts
    ''' every read by one, so each unit would pick up its neighbour's argument.
    ''' </summary>
    Private Const DEVICE_UNIT_VOLUME_INDEX As Integer = 2
    Private Const DEVICE_UNIT_MASS_INDEX As Integer = 3
    Private Const DEVICE_UNIT_VOLUMEFLOW_INDEX As Integer = 4

    ''' <summary>
    ''' Holds -1 until LoadUnits stores the marker's position. For example, if the marker sits at
    ''' position 5, the length, volume, mass and volume-flow arguments are read from positions 6, 7,
    ''' 8 and 9.
    ''' </summary>
    Private Device_Units_Start_Index As Integer = -1
    ''' <summary>
    ''' Stays Nothing until LoadUnits runs. Any getter called before that indexes Nothing and raises
    ''' a NullReferenceException.
    ''' </summary>
    Private FunctionArguments As IFunctionArgument() = Nothing

    ''' <summary>
    ''' Each label is copied from an argument's Name when LoadUnits runs. It does not follow later
    ''' changes made to that argument object.
    ''' </summary>
    Private m_deviceLenghtLabel As String
    Private m_deviceVolumeLabel As String
    Private m_deviceVolumeFlowLabel As String
    Private m_deviceMassLabel As String
    Private m_deviceLiniarizationLabel As String

    ''' <summary>
    ''' Unit ids are copied from each argument's IntValue at load time. Like the labels, they are
    ''' refreshed only by calling LoadUnits again.
    ''' </summary>
    Private m_deviceLengthUnitId As Integer
    Private m_deviceVolumeUnitId As Integer
    Private m_deviceMassUnitId As Integer
    Private m_deviceVolumeFlowUnitId As Integer

    ''' <summary>
    ''' The setters are private and only LoadUnits assigns them, so outside code can read these
    ''' values but never change them.
    ''' </summary>
    Public Property DeviceLenghtLabel As String
        Get
            Return m_deviceLenghtLabel
        End Get
        Private Set(ByVal value As String)
            m_deviceLenghtLabel = value
        End Set
    End Property

    Public Property DeviceVolumeLabel As String
        Get
            Return m_deviceVolumeLabel
        End Get
        Private Set(ByVal value As String)
            m_deviceVolumeLabel = value
        End Set
    End Property

    Public Property DeviceVolumeFlowLabel As String
        Get
            Return m_deviceVolumeFlowLabel
        End Get
        Private Set(ByVal value As String)
            m_deviceVolumeFlowLabel = value
        End Set
    End Property

    Public Property DeviceMassLabel As String
        Get
            Return m_deviceMassLabel
        End Get
        Private Set(ByVal value As String)
            m_deviceMassLabel = value
        End Set
    End Property

    Public Property DeviceLiniarizationLabel As String
        Get
            Return m_deviceLiniarizationLabel
        End Get
        Private Set(ByVal value As String)
            m_deviceLiniarizationLabel = value
        End Set
    End Property

    Public Property DeviceLengthUnitId As Integer
        Get
            Return m_deviceLengthUnitId
        End Get
        Private Set(ByVal value As Integer)
            m_deviceLengthUnitId = value
        End Set
    End Property

    Public Property DeviceVolumeUnitId As Integer
        Get
            Return m_deviceVolumeUnitId
        End Get
        Private Set(ByVal value As Integer)
            m_deviceVolumeUnitId = value
        End Set
    End Property

    Public Property DeviceMassUnitId As Integer
        Get
            Return m_deviceMassUnitId
        End Get
        Private Set(ByVal value As Integer)
            m_deviceMassUnitId = value
        End Set
    End Property

    Public Property DeviceVolumeFlowUnitId As Integer
        Get
            Return m_deviceVolumeFlowUnitId
        End Get
        Private Set(ByVal value As Integer)
            m_deviceVolumeFlowUnitId = value
        End Set
    End Property

    ''' <summary>
    ''' The marker needs at least four arguments after it. Otherwise the indexing below raises
    ''' IndexOutOfRangeException partway through, and the properties assigned before that point keep
    ''' their new values.
    ''' </summary>
    Public Sub LoadUnits(ByRef arguments As IFunctionArgument())
        ' The array reference is kept, so the getters below return the same argument objects
        ' the caller passed in. Every getter needs LoadUnits to have run first.
        FunctionArguments = arguments
        Device_Units_Start_Index = SimpleHelpFunctions.ArgIndex(FunctionArguments, DEVICE_UNITS_PARAMETERS_START)

        ' For each unit, the argument's IntValue is stored as the unit id and its Name as the
        ' label.
        DeviceLengthUnitId = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_LENGTH_INDEX).IntValue
        DeviceLenghtLabel = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_LENGTH_INDEX).Name

        DeviceVolumeUnitId = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUME_INDEX).IntValue
        DeviceVolumeLabel = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUME_INDEX).Name

        DeviceMassUnitId = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_MASS_INDEX).IntValue
        DeviceMassLabel = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_MASS_INDEX).Name

        DeviceVolumeFlowUnitId = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUMEFLOW_INDEX).IntValue
        DeviceVolumeFlowLabel = FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUMEFLOW_INDEX).Name
    End Sub

    ''' <summary>
    ''' Returns the argument object itself, so a caller can update the length unit in place.
    ''' DeviceLengthUnitId and DeviceLenghtLabel keep their loaded values until LoadUnits is called
    ''' again.
    ''' </summary>
    Public Function GetParameterLenghtUnitToUpdate() As IFunctionArgument
        Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_LENGTH_INDEX)
    End Function

    ''' <summary>
    ''' Maps each conversion type to its offset from the marker and hands back the live argument
    ''' object, so changes the caller makes land in the array passed to LoadUnits.
    ''' </summary>
    Public Function GetParameterConversionUnitsToUpdate(ByVal cnvType As ConversionType) As IFunctionArgument
        Select Case cnvType
            Case ConversionType.Volume
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUME_INDEX)
            Case ConversionType.Mass
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_MASS_INDEX)
            Case ConversionType.VolumeFlow
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUMEFLOW_INDEX)
            Case ConversionType.Linearization
                ' Linearization shares the length unit argument.
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_LENGTH_INDEX)
            ' Any other conversion type returns Nothing.
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Uses the same type-to-offset mapping as GetParameterConversionUnitsToUpdate. Both Select
    ''' blocks pick the same argument for each type, so adding a type to one and not the other makes
    ''' the label and the updated argument disagree.
    ''' </summary>
    Public Function GetConversionUnitLabel(ByVal cnvType As ConversionType) As String
        Select Case cnvType
            Case ConversionType.Volume
                ' This returns the argument's HelpID, not the Name held by the Device...Label
                ' properties.
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUME_INDEX).HelpID
            Case ConversionType.Mass
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_MASS_INDEX).HelpID
            Case ConversionType.VolumeFlow
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_VOLUMEFLOW_INDEX).HelpID
            ' As in GetParameterConversionUnitsToUpdate, Linearization reads the length argument
            ' at offset 1, so its label is the length argument's HelpID.
            Case ConversionType.Linearization
                Return FunctionArguments(Device_Units_Start_Index + DEVICE_UNIT_LENGTH_INDEX).HelpID
            Case Else
                ' Callers receive Nothing for any conversion type not listed above, so the result
                ' needs a check before use.
                Return Nothing
        End Select
    End Function

End Class
