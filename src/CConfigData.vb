''' <summary>
''' Holds a small set of device configuration values, covering the conversion function, measuring
''' mode, correction, antenna, reference and tank geometry, as plain read-write properties with no
''' validation or unit conversion. The nested eConversionFunction enum names four conversion codes
''' with gaps between them (4, 5, 6 and 10). Because its backing type is Integer, ConversionType
''' also accepts any other integer cast to the enum. A new instance starts with ConversionType 0,
''' which is none of the named members, and every other number also 0 until it is set. The class and
''' its enum are serializable, so an instance can be stored or transferred as a whole.
''' </summary>
<Serializable()> _
Public Class CConfigData

#Region "Public Properties"

    <Serializable()> _
    Public Enum eConversionFunction As Integer


        ''' <summary>
        ''' Level+Conversion in linearized level (g1 = OFF / g2 = CNV)
        ''' </summary>
        ''' <remarks></remarks>
        DDM_DV_LIN_LEVEL = 4


        ''' <summary>
        ''' Level+Conversion in Volume (g1 = OFF / g2 = CNV)
        ''' </summary>
        ''' <remarks></remarks>
        DDM_DV_CONV_VOLUME = 5


        ''' <summary>
        ''' Level+Conversion in Mass (g1 = OFF / g2 = CNV)
        ''' </summary>
        ''' <remarks></remarks>
        DDM_DV_CONV_MASS = 6


        ''' <summary>
        ''' Volume Flow Type A or B with conversions (g1 = CNV / g2 = CNV)
        ''' </summary>
        ''' <remarks></remarks>
        DDM_DV_CONV_VOLUME_FLOW = 10
    End Enum


#Region " Member"
    Private m_ConversionType As eConversionFunction
    Private m_MeasuringMode As Integer
    Private m_CorrectionOffset As Double
    Private m_CorrectionFactor As Double
    Private m_AntennaExtension As Double
    Private m_DistancePiece As Double
    Private m_ReferenceOffset As Double
    Private m_LengthUnit As Integer
    Private m_TankHeight As Double


#End Region 'Member

    Public Property ConversionType() As eConversionFunction
        Get
            Return m_ConversionType

        End Get
        Set(ByVal value As eConversionFunction)
            m_ConversionType = value
        End Set
    End Property

    Public Property MeasuringMode() As Integer
        Get
            Return m_MeasuringMode

        End Get
        Set(ByVal value As Integer)
            m_MeasuringMode = value
        End Set
    End Property

    Public Property CorrectionOffset() As Double
        Get
            Return m_CorrectionOffset

        End Get
        Set(ByVal value As Double)
            m_CorrectionOffset = value
        End Set
    End Property

    Public Property CorrectionFactor() As Double
        Get
            Return m_CorrectionFactor

        End Get
        Set(ByVal value As Double)
            m_CorrectionFactor = value
        End Set
    End Property

    Public Property AntennaExtension() As Double
        Get
            Return m_AntennaExtension

        End Get
        Set(ByVal value As Double)
            m_AntennaExtension = value
        End Set
    End Property

    Public Property DistancePiece() As Double
        Get
            Return m_DistancePiece

        End Get
        Set(ByVal value As Double)
            m_DistancePiece = value
        End Set
    End Property

    Public Property ReferenceOffset() As Double
        Get
            Return m_ReferenceOffset

        End Get
        Set(ByVal value As Double)
            m_ReferenceOffset = value
        End Set
    End Property

    Public Property LengthUnit() As Integer
        Get
            Return m_LengthUnit

        End Get
        Set(ByVal value As Integer)
            m_LengthUnit = value
        End Set
    End Property

    Public Property TankHeight() As Double
        Get
            Return m_TankHeight

        End Get
        Set(ByVal value As Double)
            m_TankHeight = value
        End Set
    End Property

#End Region 'Public Properties

End Class
