#Region "Imports D3-Namespace"
#End Region 'Imports

''' <summary>
''' Helper class to store all important value as a member of the communication.
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class CMeasurementData

#Region "public Properties"


   ''' <summary>
   ''' Plain holder for values read from the device. Nothing here converts units or checks ranges,
   ''' so a value is only meaningful together with its matching unit code property. All values
   ''' start at 0 until assigned, which looks the same as a real reading of 0.
   ''' </summary>
   Public Property SensorValue As Double
       Get
           Return m_SensorValue
       End Get
       Set(value As Double)
           m_SensorValue = value
       End Set
   End Property
   ''' <summary>
   ''' read command 28: First quantitiy of the first function ( see DD)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property SensorValueUnitCode As Integer
       Get
           Return m_SensorValueUnit
       End Get
       Set(value As Integer)
           m_SensorValueUnit = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd  3: Level/Level/linearized value ( see DD)
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property LevelValue As Double
       Get
           Return m_LevelValue
       End Get
       Set(value As Double)
           m_LevelValue = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3: Unit code of real and measured level
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property LevelUnitCode As Integer
       Get
           Return m_LevelUnit
       End Get
       Set(value As Integer)
           m_LevelUnit = value
       End Set
   End Property

   ''' <summary>
   ''' Distance keeps its own unit code, independent of LevelUnitCode. The two may differ, so check
   ''' both codes before combining the values.
   ''' </summary>
   Public Property DistanceValue As Double
       Get
           Return m_DistanceValue
       End Get
       Set(value As Double)
           m_DistanceValue = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3: Unit code of real and measured level
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property DistanceUnitCode As Integer
       Get
           Return m_DistanceUnit
       End Get
       Set(value As Integer)
           m_DistanceUnit = value
       End Set
   End Property

   ''' <summary>
   ''' Reflection follows the same pattern as the others: a Double value plus a separate Integer
   ''' unit code. The code is stored as received, with no lookup against known codes in this class.
   ''' </summary>
   Public Property ReflectionValue As Double
       Get
           Return m_ReflectionValue
       End Get

       Set(value As Double)
           m_ReflectionValue = value
       End Set
   End Property

   Public Property ReflectionUnitCode As Integer
       Get
           Return m_ReflectionUnit
       End Get
       Set(value As Integer)
           m_ReflectionUnit = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 3: Linearized level measured
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property LevelLinValue As Double
       Get
           ' LevelValue, LevelLinValue and DistanceLinValue are separate fields. Setting one
           ' never updates the others, so any relation between them has to come from the values
           ' assigned.
           Return m_LevelLinValue
       End Get
       Set(value As Double)
           m_LevelLinValue = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3: Unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property LevelLinUnitCode As Integer
       Get
           Return m_LevelLinUnit
       End Get
       Set(value As Integer)
           m_LevelLinUnit = value
       End Set
   End Property

   ''' <summary>
   ''' read cm 3: calculated volume value
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property VolumeValue As Double
       Get
           ' VolumeValue and UllageVolumeValue are stored independently, and nothing here checks
           ' that they add up to any total.
           Return m_VolumeValue
       End Get
       Set(value As Double)
           m_VolumeValue = value
       End Set
   End Property


   ''' <summary>
   ''' read cmd 3: Volume unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property VolumeUnitCode As Integer
       Get
           Return m_VolumeUnit
       End Get
       Set(value As Integer)
           m_VolumeUnit = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3: calculated mass
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property MassValue As Double
       Get
           Return m_MassValue
       End Get
       Set(value As Double)
           m_MassValue = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3: mass unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property MassUnitCode As Integer
       Get
           Return m_MassUnit
       End Get
       Set(value As Integer)
           m_MassUnit = value
       End Set
   End Property

   ''' <summary>
   ''' rcmd 3: linearized level distance
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property DistanceLinValue As Double
       Get
           Return m_DistanceLinValue
       End Get
       Set(value As Double)
           m_DistanceLinValue = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 3: Linearized distance unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property DistanceLinUnitCode As Integer
       Get
           Return m_DistanceLinUnit
       End Get
       Set(value As Integer)
           m_DistanceLinUnit = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 3: ullage volume
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property UllageVolumeValue As Double
       Get
           Return m_UllageVolumeValue
       End Get
       Set(value As Double)
           m_UllageVolumeValue = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 3: volume unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property UllageVolumeUnitCode As Integer
       Get
           Return m_UllageVolumeUnit
       End Get
       Set(value As Integer)
           m_UllageVolumeUnit = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 3: Ullage mass
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property UllageMassValue As Double
       Get
           Return m_UllageMassValue
       End Get
       Set(value As Double)
           m_UllageMassValue = value
       End Set
   End Property
   ''' <summary>
   ''' read cmd 3 Ullage mass unit code
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property UllageMassUnitCode As Integer
       Get
           Return m_UllageMassUnit
       End Get
       Set(value As Integer)
           m_UllageMassUnit = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd 2: current 1 
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property Current As Double
       Get
           ' Current has no unit-code partner in this class, so its unit is not recorded with the
           ' value.
           Return m_Current
       End Get
       Set(value As Double)
           m_Current = value
       End Set
   End Property

   ''' <summary>
   ''' read cmd  3: % range level
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   Public Property PercentRange As Double
       Get
           ' Like Current, PercentRange carries no unit code. A value never assigned reads 0, the
           ' same as a real 0 % reading.
           Return m_PercentRange
       End Get
       Set(value As Double)
           m_PercentRange = value
       End Set
   End Property

   ''' <summary>
   ''' Read CMD 3  returns sensor temeperature
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property SensorTemperature As Double
       Get
           ' Neither temperature has a unit-code property, so the unit it was read in is not kept
           ' here.
           Return m_SensorTemperature
       End Get
       Set(value As Double)
           m_SensorTemperature = value
       End Set
   End Property

   ''' <summary>
   ''' ReadCM 3
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property ConverterTemperature As Double
       Get
           Return m_ConverterTemperature
       End Get
       Set(value As Double)
           m_ConverterTemperature = value
       End Set
   End Property


   ''' <summary>
   ''' Seems not to be used yet. Reserverd for na later implementation.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property VolumeFlowUnit As Integer
       Get
           Return m_VolumeFlowUnit
       End Get
       Set(value As Integer)
           m_VolumeFlowUnit = value
       End Set
   End Property

   ''' <summary>
   ''' Seems not to be used yet. Reserverd for na later implementation.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Property VolumeFlow As Double
       Get
           Return m_VolumeFlow
       End Get
       Set(value As Double)
           m_VolumeFlow = value
       End Set
   End Property

#End Region


#Region " Protected Attributes"
   ''' <summary>
   ''' This field is declared apart from the others but serialized the same way, since field-based
   ''' serialization includes every instance field regardless of region.
   ''' </summary>
   Private m_VolumeFlow As Double
#End Region

#Region "private attributes"
   ''' <summary>
   ''' With &lt;Serializable()&gt;, field-based serializers write these private fields by name and
   ''' type. Renaming, retyping or removing one changes the stored form and can break reading data
   ''' saved earlier.
   ''' </summary>
   Private m_SensorValue As Double
   Private m_SensorValueUnit As Integer
   Private m_LevelValue As Double
   Private m_LevelUnit As Integer
   Private m_DistanceValue As Double
   Private m_DistanceUnit As Integer
   Private m_ReflectionValue As Double
   Private m_ReflectionUnit As Integer
   Private m_LevelLinValue As Double
   Private m_LevelLinUnit As Integer
   Private m_VolumeValue As Double
   Private m_VolumeUnit As Integer
   Private m_MassValue As Double
   Private m_MassUnit As Integer
   Private m_DistanceLinValue As Double
   Private m_DistanceLinUnit As Integer
   Private m_UllageVolumeValue As Double
   Private m_UllageVolumeUnit As Integer
   Private m_UllageMassValue As Double
   Private m_UllageMassUnit As Integer
   Private m_Current As Double
   Private m_PercentRange As Double
   Private m_SensorTemperature As Double
   Private m_ConverterTemperature As Double
   Private m_VolumeFlowUnit As Integer
#End Region 'Protected Attributes


End Class
