''' <summary>
''' Holds identifying device data: the firmware version and serial number as strings, and the device
''' type as a byte. These are plain read-write properties with no parsing or checks. Strings stay
''' Nothing and the type stays 0 until they are set, and the class is serializable.
''' </summary>
<Serializable()> _
Public Class CHeaderInfo

#Region "Public Properties"

    Public Property FirmWareversion() As String
        Get
            Return m_FirmwareVersion
        End Get
        Set(ByVal value As String)
            m_FirmwareVersion = value
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return m_SerialNumber
        End Get
        Set(ByVal value As String)
            m_SerialNumber = value
        End Set
    End Property

    Public Property DeviceType() As Byte
        Get
            Return m_DeviceType
        End Get
        Set(ByVal value As Byte)
            m_DeviceType = value
        End Set
    End Property

#End Region 'Public Properties

#Region "Private Member"

    Private m_FirmwareVersion As String

    Private m_SerialNumber As String

    Private m_DeviceType As Byte

#End Region 'Private Member

End Class
