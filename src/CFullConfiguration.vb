''' <summary>
''' Holds a complete device configuration snapshot as plain read-write properties, covering tags,
''' unit codes, both current outputs, tank and antenna geometry, measuring mode and expert
''' correction settings. No setter validates ranges or units, so the meters, dB and seconds named in
''' the property comments are not enforced. The correction values come as separate offset and factor
''' pairs (base, Ext, Mid and Manual) that are stored independently. The empty constructor leaves
''' strings at Nothing and numbers at 0. TankHeight and the correction and geometry values are
''' Single here but Double in CConfigData, so copying from that class narrows them.
''' </summary>
<Serializable()>
Public Class CFullConfiguration

   #Region "Protected Attributes"
       Private m_Tag As String
       Private m_LongTag As String
       Private m_LengthUnitCodeAndClass As Integer
       Private m_VolumeUnitCodeAndClass As Integer
       Private m_MassUnitCodeAndClass As Integer
       Private m_ConversionType As Integer
       Private m_ConversionClassAndUnitCode As Integer
       Private m_HMI_Language As Integer
       Private m_CurrentOut1Function As Integer
       Private m_CurrentOut1Range As Integer
       Private m_CurrentOut1Error As Integer
       Private m_CurrentOut1ErrorDelay As Integer
       Private m_CurrentOut2Function As Integer
       Private m_CurrentOut2Range As Integer
       Private m_CurrentOut2Error As Integer
       Private m_CurrentOut2ErrorDelay As Integer
       Private m_CurrentOut1MaxScale As Single
       Private m_CurrentOut1MinScale As Single
       Private m_CurrentOut2MaxScale As Single
       Private m_CurrentOut2MinScale As Single
       Private m_TankHeight As Single
       Private m_TankType As Integer
       Private m_StillwellDiameter As Single
       Private m_StillwellHeight As Single
       Private m_ReferenceOffset As Single
       Private m_TankBottomOffset As Single
       Private m_BlockingDistance As Single
       Private m_AntennaType As Integer
       Private m_AntennaExtension As Single
       Private m_DistancePiece As Single
       Private m_MeasuringMode As Integer
       Private m_ProductEpsilonR As Single
       Private m_GasPhaseEpsilonR As Single
       Private m_TrackingVelocity As Single
       Private m_TimeConstant As Single
       Private m_MultipleReflectionEnabled As Integer
       Private m_EmptySpectrumEnabled As Integer
       Private m_OverfillDetectionEnabled As Integer
       'Expert Function 1
       Private m_OverfillDetectionThreshold As Single
       Private m_MinimumPeakRequired As Single
       Private m_MinimumPlausibilityWindow As Single
       Private m_CorrectionOffset As Single
       Private m_CorrectionFactor As Single
       Private m_CorrectionOffsetExt As Single
       Private m_CorrectionFactorExt As Single
       Private m_CorrectionOffsetMid As Single
       Private m_CorrectionFactorMid As Single
       Private m_CorrectionOffsetManual As Single
       Private m_CorrectionFactorManual As Single
       Private m_SilEnabled As Byte
       Private m_WhgEnabled As Byte
       Private m_AmplitudeScalingFactor As Single
       Private m_NumberOfSubBands As UInt16
       Private m_NumberOfPoints As UInt16
       Private m_HighPassFilterType As UInt16
   #End Region

   Public Sub New()
       End Sub

   #Region "Public Properties"

       'ANALOG OUTPUT PROPERTIES
       '##############################################################################
   Public Property Tag() As String
           Get
               Return m_Tag
           End Get
           Set(ByVal value As String)
               m_Tag = value
           End Set
       End Property

       Public Property LongTag() As String
           Get
               Return m_LongTag
           End Get
           Set(ByVal value As String)
               m_LongTag = value
           End Set
       End Property
   Public Property ConversionType() As Integer
       Get
           Return m_ConversionType
       End Get
       Set(ByVal value As Integer)
           m_ConversionType = value
       End Set
   End Property

   ''' <summary>
   ''' Value passed from the UI a) for settings and b) as the set value (without unit. Units can be retrieved directly from the DD)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property LengthUnitCodeAndClass() As Integer
           Get
               Return m_LengthUnitCodeAndClass
           End Get
           Set(ByVal value As Integer)
           m_LengthUnitCodeAndClass = value
       End Set
       End Property

       ''' <summary>
       ''' Defines the linearized conversion unit level (with actual unit class)
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property ConversionClassAndUnitCode() As Integer
           Get
               Return m_ConversionClassAndUnitCode
           End Get
           Set(ByVal value As Integer)
               m_ConversionClassAndUnitCode = value
       End Set
       End Property

       ''' <summary>
       ''' Current selected language ID (actual checked)
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property HMI_Language() As Integer
           Get
               Return m_HMI_Language
           End Get
           Set(ByVal value As Integer)
               m_HMI_Language = value
       End Set
       End Property

       Public Property CurrentOut1Function() As Integer
           Get
               Return m_CurrentOut1Function
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut1Function = value
       End Set
       End Property

       Public Property CurrentOut1Range() As Integer
           Get
               Return m_CurrentOut1Range
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut1Range = value
       End Set
       End Property

       Public Property CurrentOut1ErrorDelay() As Integer
           Get
               Return m_CurrentOut1ErrorDelay
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut1ErrorDelay = value
       End Set
       End Property

       Public Property CurrentOut1Error() As Integer
           Get
               Return m_CurrentOut1Error
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut1Error = value
       End Set
       End Property

   Public Property CurrentOut2Function() As Integer
       Get
           Return m_CurrentOut2Function
       End Get
       Set(ByVal value As Integer)
           m_CurrentOut2Function = value
       End Set
   End Property

   ''' <summary>
   ''' current range mode (4-20mA..)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CurrentOut2Range() As Integer
           Get
               Return m_CurrentOut2Range
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut2Range = value
       End Set
       End Property

   ''' <summary>
   ''' Error mode (low, high)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CurrentOut2Error() As Integer
       Get
               Return m_CurrentOut2Error
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut2Error = value
       End Set
       End Property

   ''' <summary>
   ''' Error delay (1..990)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CurrentOut2ErrorDelay() As Integer
       Get
               Return m_CurrentOut2ErrorDelay
           End Get
           Set(ByVal value As Integer)
           m_CurrentOut2ErrorDelay = value
       End Set
       End Property

       ''' <summary>
       ''' ready writen by the UI (but not stored in the Memory
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property CurrentOut1MaxScale() As Single
           Get
               Return m_CurrentOut1MaxScale
           End Get
           Set(ByVal value As Single)
           m_CurrentOut1MaxScale = value
       End Set
       End Property

   ''' <summary>
   ''' Minimum value for the current output mapping (also ready from the UI, but currently not used by the DTM)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CurrentOut1MinScale() As Single
           Get
               Return m_CurrentOut1MinScale
           End Get
           Set(ByVal value As Single)
           m_CurrentOut1MinScale = value
       End Set
       End Property

       Public Property CurrentOut2MaxScale() As Single
           Get
               Return m_CurrentOut2MaxScale
           End Get
           Set(ByVal value As Single)
           m_CurrentOut2MaxScale = value
       End Set
       End Property

       Public Property CurrentOut2MinScale() As Single
           Get
               Return m_CurrentOut2MinScale
           End Get
           Set(ByVal value As Single)
           m_CurrentOut2MinScale = value
       End Set
       End Property

       'TANK AND MEAS. CONFIGURATION PROPERTIES

       ''' <summary>
       ''' in meter
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property TankHeight() As Single
           Get
               Return m_TankHeight
           End Get
           Set(ByVal value As Single)
           m_TankHeight = value
       End Set
       End Property

       Public Property TankType() As Integer
           Get
               Return m_TankType
           End Get
           Set(ByVal value As Integer)
           m_TankType = value
       End Set
       End Property

   ''' <summary>
   ''' in meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property StillwellDiameter() As Single
           Get
               Return m_StillwellDiameter
           End Get
           Set(ByVal value As Single)
           m_StillwellDiameter = value
       End Set
       End Property

   ''' <summary>
   ''' in meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property StillwellHeight() As Single
           Get
               Return m_StillwellHeight
           End Get
           Set(ByVal value As Single)
           m_StillwellHeight = value
       End Set
       End Property

       ''' <summary>
       ''' in meter
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property ReferenceOffset() As Single
           Get
               Return m_ReferenceOffset
           End Get
           Set(ByVal value As Single)
           m_ReferenceOffset = value
       End Set
       End Property

   ''' <summary>
   ''' in meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property TankBottomOffset() As Single
           Get
               Return m_TankBottomOffset
           End Get
           Set(ByVal value As Single)
           m_TankBottomOffset = value
       End Set
       End Property

   ''' <summary>
   ''' In meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property BlockingDistance() As Single
           Get
               Return m_BlockingDistance
           End Get
           Set(ByVal value As Single)
           m_BlockingDistance = value
       End Set
       End Property

       Public Property AntennaType() As Integer
           Get
               Return m_AntennaType
           End Get
           Set(ByVal value As Integer)
           m_AntennaType = value
       End Set
       End Property

   ''' <summary>
   ''' in meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property AntennaExtension() As Single
           Get
               Return m_AntennaExtension
           End Get
           Set(ByVal value As Single)
           m_AntennaExtension = value
       End Set
       End Property

   ''' <summary>
   ''' in meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property DistancePiece() As Single
           Get
               Return m_DistancePiece
           End Get
           Set(ByVal value As Single)
           m_DistancePiece = value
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

       'EXPERT CONFIGURATION PROPERTIES

       ''' <summary>
       ''' typical 2.1
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property ProductEpsilonR() As Single
           Get
               Return m_ProductEpsilonR
           End Get
           Set(ByVal value As Single)
           m_ProductEpsilonR = value
       End Set
       End Property

       ''' <summary>
       ''' typical 1.0
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property GasPhaseEpsilonR() As Single
           Get
               Return m_GasPhaseEpsilonR
           End Get
           Set(ByVal value As Single)
           m_GasPhaseEpsilonR = value
       End Set
       End Property

       ''' <summary>
       ''' in m/min
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
   Public Property TrackingVelocity() As Single
           Get
               Return m_TrackingVelocity
           End Get
           Set(ByVal value As Single)
           m_TrackingVelocity = value
       End Set
       End Property

       ''' <summary>
       ''' in seconds (0..100)
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property TimeConstant() As Single
           Get
               Return m_TimeConstant
           End Get
           Set(ByVal value As Single)
           m_TimeConstant = value
       End Set
       End Property

       Public Property MultipleReflectionEnabled() As Integer
           Get
               Return m_MultipleReflectionEnabled
           End Get
           Set(ByVal value As Integer)
           m_MultipleReflectionEnabled = value
       End Set
       End Property
       Public Property EmptySpectrumEnabled() As Integer
           Get
               Return m_EmptySpectrumEnabled
           End Get
           Set(ByVal value As Integer)
           m_EmptySpectrumEnabled = value
       End Set
       End Property
       Public Property OverfillDetectionEnabled() As Integer
           Get
               Return m_OverfillDetectionEnabled
           End Get
           Set(ByVal value As Integer)
           m_OverfillDetectionEnabled = value
       End Set
       End Property

   'EXPERT FUNCTION 1 PROPERTIES

   ''' <summary>
   ''' in Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property OverfillDetectionThreshold() As Single
           Get
               Return m_OverfillDetectionThreshold
           End Get
           Set(ByVal value As Single)
           m_OverfillDetectionThreshold = value
       End Set
       End Property

   ''' <summary>
   ''' in dB
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property MinimumPeakRequired() As Single
           Get
               Return m_MinimumPeakRequired
           End Get
           Set(ByVal value As Single)
           m_MinimumPeakRequired = value
       End Set
       End Property

   ''' <summary>
   ''' In Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property MinimumPlausibilityWindow() As Single
           Get
               Return m_MinimumPlausibilityWindow
           End Get
           Set(ByVal value As Single)
           m_MinimumPlausibilityWindow = value
       End Set
       End Property

   ''' <summary>
   ''' In Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CorrectionOffset() As Single
           Get
               Return m_CorrectionOffset
           End Get
           Set(ByVal value As Single)
           m_CorrectionOffset = value
       End Set
       End Property

       Public Property CorrectionFactor() As Single
           Get
               Return m_CorrectionFactor
           End Get
           Set(ByVal value As Single)
           m_CorrectionFactor = value
       End Set
       End Property

   ''' <summary>
   ''' In Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CorrectionOffsetExt() As Single
           Get
               Return m_CorrectionOffsetExt
           End Get
           Set(ByVal value As Single)
           m_CorrectionOffsetExt = value
       End Set
       End Property

       Public Property CorrectionFactorExt() As Single
           Get
               Return m_CorrectionFactorExt
           End Get
           Set(ByVal value As Single)
           m_CorrectionFactorExt = value
       End Set
       End Property

   ''' <summary>
   ''' In Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CorrectionOffsetMid() As Single
           Get
               Return m_CorrectionOffsetMid
           End Get
           Set(ByVal value As Single)
           m_CorrectionOffsetMid = value
       End Set
       End Property

       Public Property CorrectionFactorMid() As Single
           Get
               Return m_CorrectionFactorMid
           End Get
           Set(ByVal value As Single)
           m_CorrectionFactorMid = value
       End Set
       End Property


   ''' <summary>
   ''' In Meter
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property CorrectionOffsetManual() As Single
       Get
           Return m_CorrectionOffsetManual
       End Get
       Set(ByVal value As Single)
           m_CorrectionOffsetManual = value
       End Set
   End Property

       Public Property CorrectionFactorManual() As Single
           Get
               Return m_CorrectionFactorManual
           End Get
           Set(ByVal value As Single)
           m_CorrectionFactorManual = value
       End Set
       End Property

       Public Property SilEnabled() As Byte
           Get
               Return m_SilEnabled
           End Get
           Set(ByVal value As Byte)
           m_SilEnabled = value
       End Set
       End Property

       Public Property WhgEnabled() As Byte
           Get
               Return m_WhgEnabled
           End Get
           Set(ByVal value As Byte)
           m_WhgEnabled = value
       End Set
       End Property

       Public Property AmplitudeScalingFactor() As Single
           Get
               Return m_AmplitudeScalingFactor
           End Get
           Set(ByVal value As Single)
           m_AmplitudeScalingFactor = value
       End Set
       End Property

       Public Property NumberOfSubBAnds() As UInt16
           Get
               Return m_NumberOfSubBands
           End Get
           Set(ByVal value As UInt16)
           m_NumberOfSubBands = value
       End Set
       End Property

       Public Property NumberOfPoints() As UInt16
           Get
               Return m_NumberOfPoints
           End Get
           Set(ByVal value As UInt16)
           m_NumberOfPoints = value
       End Set
       End Property

   Public Property HighPassFilterType() As UInt16
       Get
           Return m_HighPassFilterType
       End Get
       Set(ByVal value As UInt16)
           m_HighPassFilterType = value
       End Set
   End Property

#End Region

End Class
