''' <summary>
''' This class served to receive data from the read command 48. Currently
''' no public function use this Data beside Simulation
''' Properties for current and past detailed Status.
''' </summary>
<Serializable()> _
Public Class CErrorData

#Region "Attributes"
    Private m_DetailedStatus As Integer()
    ''' <summary>
    ''' This stays Nothing until assigned, because no constructor sets it.
    ''' </summary>
    Private m_CMD_48_Bytes_0_to_5 As Byte()
#End Region

#Region "constructor"
    ''' <summary>
    ''' Starts with an empty array so addDetailedStatus can grow it without a Nothing check.
    ''' </summary>
    Public Sub New()
        m_DetailedStatus = New Integer(-1) {}
    End Sub

    ''' <summary>
    ''' Keeps the passed array itself. Passing Nothing makes a later addDetailedStatus fail.
    ''' </summary>
    Public Sub New(ByVal a_DetailedStatus As Integer())
        m_DetailedStatus = New Integer(-1) {}
        m_DetailedStatus = a_DetailedStatus
    End Sub

#End Region


#Region "Functions"

    Public Sub addDetailedStatus(ByVal a_Status As Integer)
        ' Grows the array by one and appends at the highest index. With 3 entries, ReDim
        ' Preserve to bound 3 gives 4 elements and the new status goes to index 3. Each call
        ' copies the whole array.
        ReDim Preserve m_DetailedStatus(m_DetailedStatus.Length)
        m_DetailedStatus(m_DetailedStatus.Length - 1) = a_Status
    End Sub

    ''' <summary>
    ''' This property stores the detailed Status. The first entry points to the Last status,
    ''' entry [1] to the before last error.
    ''' The max size of the array is determented by the number of bytes, a device send with the response for read command 48.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DetailedStatus() As Integer()
        Get
            Return m_DetailedStatus
        End Get
        Set(ByVal value As Integer())
            m_DetailedStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Save the Bytes from Command 48 byte 0 to 5
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CMD_48_Bytes_0_to_5() As Byte()
        Get
            Return m_CMD_48_Bytes_0_to_5
        End Get
        Set(ByVal value As Byte())
            m_CMD_48_Bytes_0_to_5 = value
        End Set
    End Property
#End Region
End Class
