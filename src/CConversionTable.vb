''' <summary>
''' Holds a linearization table as two parallel Single arrays of measured and linearized distances,
''' plus a point count and a table-type flag. The constructor starts both arrays empty instead of
''' Nothing, so their Length can be read before any table is assigned. Nothing here ties
''' NumberOfPoints to the array lengths, and the setters store the given array references exactly as
''' passed.
''' </summary>
<Serializable()> _
Public Class CConversionTable

#Region "Constructor"

   Public Sub New()
       m_MeasuredDistance = New Single(-1) {}
       m_LinearizedDistance = New Single(-1) {}
   End Sub
#End Region

#Region "Public Properties"

   ''' <summary>
   ''' 0 if used D3 conversion table
   ''' 1 if used DEVCOM conversion table
   ''' </summary>
   Public Property ConvTableType() As Integer
       Get
           Return m_ConvTableType
       End Get
       Set(ByVal value As Integer)
           m_ConvTableType = value
       End Set
   End Property

   Public Property NumberOfPoints() As Integer
       Get
           Return m_NumOfPoints
       End Get
       Set(ByVal value As Integer)
           m_NumOfPoints = value
       End Set
   End Property

   Public Property MeasuredDistance() As Single()
       Get
           Return m_MeasuredDistance
       End Get
       Set(ByVal value As Single())
           m_MeasuredDistance = value
       End Set
   End Property

   Public Property LinearizedDistance() As Single()
       Get
           Return m_LinearizedDistance
       End Get
       Set(ByVal value As Single())
           m_LinearizedDistance = value
       End Set
   End Property

#End Region

#Region "protected Attributes"
   Private m_ConvTableType As Integer
   Private m_NumOfPoints As Integer
   Private m_MeasuredDistance As Single()
   Private m_LinearizedDistance As Single()
#End Region

End Class
