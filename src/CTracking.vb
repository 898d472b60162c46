' Shows one storage's tracking analysis as a two-axis trend chart: the peak indices on group 0 and
' the plausibility and search range limits on group 1, converted from index to distance. Records
' come from the IDataManager given to SetStorageManager, so that call must come before any Update
' method and before SetLanguage. UpdateRecordingData appends live records and rebuilds the whole
' chart when the length unit changes. UpdateToSpecialData and the UpdateAllDataBegin,
' UpdateAllData, UpdateAllDataEnd batch fill the chart from stored history. After each fill,
' PerformManuallyScaleY aligns both Y axes through the same index-to-distance mapping. Chart
' settings come from a configuration control shared per storage instance.
Option Strict On
Option Explicit On

''' <summary>
''' Snapshot of one record's index-to-distance mapping: distance in DEFAULT_LENGTH_UNIT is factor *
''' index + offset, and LengthUnit is the unit code the result is converted into for display.
''' </summary>
Public Class TDistanceScaleParameter
    Public Property deviceCalculatedConversionOffset As Double
    Public Property deviceCalculatedConversionFactor As Double
    Public Property LengthUnit As Integer = 0
End Class
Public Class CTracking
    Inherits System.Windows.Forms.UserControl
    Implements ProcessValueContainer.Interfaces.ITrendControl

#Region "Designer"
    ''' <summary>
    ''' Shared, so a single collection serves every CTracking instance in the process.
    ''' </summary>
    Public Shared ConfigCtrls As Collection = New Collection

#End Region

    ''' <summary>
    ''' WithEvents lets m_ConfigCtrl_ConfigDataChanged follow whichever control SetStorageManager
    ''' assigns here. The field stays Nothing until SetStorageManager runs.
    ''' </summary>
    Private WithEvents m_ConfigCtrl As CLoopCurrentConficCtrl
    ''' <summary>
    ''' -1 marks that no unit has been drawn yet, so the first UpdateRecordingData takes the rebuild
    ''' branch unless the stored unit is itself -1.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1
#Region "Constants"
    ''' <summary>
    ''' Base unit that the linear index mapping yields and that GetIndexByDistance converts back
    ''' from before inverting it.
    ''' </summary>
    Private Const DEFAULT_LENGTH_UNIT As Integer = &H452D  'm
    Private Const NAME_TRACKING As String = "Trend.Tracking"
    Private Const NAME_CONFIGURATION As String = "Trend.TrendGraphsConfig"
    Private Const NAME_GROUP As String = "Trend.GroupNameTrendGraphs"

    'Tooptip Spectrum
    Private Const NAME_MAXIMUM_PEAK_INDEX As String = "Trend.Spectrum.Tooltip.MaximumPeakIndex"
    Private Const NAME_LAST_EVALU_PEAK As String = "Trend.Spectrum.Tooltip.LastEvaluPeak"
    Private Const NAME_MINIMUM_PLAUSIBILITY_WINDOW As String = "Trend.Spectrum.PlausWindowMin"
    Private Const NAME_MAXIMUM_PLAUSIBILITY_WINDOW As String = "Trend.Spectrum.PlausWindowMax"
    Private Const NAME_MINIMUM_SEARCH_RANGE As String = "Trend.Spectrum.SearchRangeMin"
    Private Const NAME_MAXIMUM_SEARCH_RANGE As String = "Trend.Spectrum.SearchRangeMax"
#End Region

#Region "Attributes"
    Protected m_GroupName As String = "Trend Graphs"
    Protected lbl_ValueNotValid As Label
    ''' <summary>
    ''' Group 0 carries the two peak-index series and group 1 the four range series, in the order
    ''' MyInitialize builds them.
    ''' </summary>
    Protected m_TrendCtrl As CTrendCurveTwoYAxis
    ''' <summary>
    ''' Source of every record the chart draws. It is set only by SetStorageManager, and all Update
    ''' methods dereference it.
    ''' </summary>
    Protected m_StorageManager As ProcessValueContainer.Interfaces.IDataManager
    Protected m_ControlName As String = "Tracking"


    ''' <summary>
    ''' English defaults that MyInitialize uses as initial series names. SetLanguage replaces them
    ''' with translated entries and pushes them back into the chart.
    ''' </summary>
    Private m_MaxPeakIndex As String = "Maximum peak index"
    Private m_LastEvaluatedPeak As String = "Last evaluated peak index"
    Private m_PlausRangeWindowMin As String = "Min. plausibility range"
    Private m_PlausRangeWindowMax As String = "Max. plausibility range"
    Private m_SearchRangeMin As String = "Min. search range"
    Private m_SearchRangeMax As String = "Max. search range"

    Private m_ConfigCtrlName As String = "Configuration"
    ''' <summary>
    ''' Kept so UpdateToSpecialData can reapply the texts after clearing an empty display. It stays
    ''' Nothing until SetLanguage is called.
    ''' </summary>
    Protected m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing
#End Region

#Region "Constructors/Destructors"

    ''' <summary>
    ''' MyInitialize runs from the constructor. A derived override therefore executes before the
    ''' derived class's own field initializers, because VB runs those only after the base
    ''' constructor returns.
    ''' </summary>
    Public Sub New()

        Me.InitializeComponent()
        Me.MyInitialize()

    End Sub
#End Region

    ''' <summary>
    ''' Array order fixes the series indices used later: group 0 index 0 is max peak and 1 is last
    ''' evaluated; group 1 indices 0 and 1 are the plausibility limits and 2 and 3 the search
    ''' limits. SetConfig and SetLanguage both depend on this order.
    ''' </summary>
    Protected Overridable Sub MyInitialize()
        Me.m_ControlName = "Tracking"
        ' VB arrays are declared by upper bound, so (1) gives two entries and (3) below gives
        ' four.
        Dim m_CtrlInfoDispayedValue(1) As CTrendCurveTwoYAxis.TrendInfo
        m_CtrlInfoDispayedValue(0) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoDispayedValue(0).Name = m_MaxPeakIndex
        m_CtrlInfoDispayedValue(0).Color = Color.Green
        m_CtrlInfoDispayedValue(0).Symbol = CType(14, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoDispayedValue(0).Unit = "Index"

        m_CtrlInfoDispayedValue(1) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoDispayedValue(1).Name = m_LastEvaluatedPeak
        m_CtrlInfoDispayedValue(1).Color = Color.Orange
        m_CtrlInfoDispayedValue(1).Symbol = CType(15, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoDispayedValue(1).Unit = "Index"

        Dim m_CtrlInfoLowRange(3) As CTrendCurveTwoYAxis.TrendInfo
        m_CtrlInfoLowRange(0) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoLowRange(0).Name = m_PlausRangeWindowMin
        m_CtrlInfoLowRange(0).Color = Color.Red
        m_CtrlInfoLowRange(0).Symbol = CType(11, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoLowRange(0).Unit = "m"

        m_CtrlInfoLowRange(1) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoLowRange(1).Name = m_PlausRangeWindowMax
        m_CtrlInfoLowRange(1).Color = Color.Red
        m_CtrlInfoLowRange(1).Symbol = CType(6, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoLowRange(1).Unit = "m"


        m_CtrlInfoLowRange(2) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoLowRange(2).Name = m_SearchRangeMin
        m_CtrlInfoLowRange(2).Color = Color.Blue
        m_CtrlInfoLowRange(2).Symbol = CType(13, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoLowRange(2).Unit = "m"

        m_CtrlInfoLowRange(3) = New CTrendCurveTwoYAxis.TrendInfo()
        m_CtrlInfoLowRange(3).Name = m_SearchRangeMax
        m_CtrlInfoLowRange(3).Color = Color.Blue
        m_CtrlInfoLowRange(3).Symbol = CType(10, C1.Win.C1Chart.SymbolShapeEnum)
        m_CtrlInfoLowRange(3).Unit = "m"

        ' The chart is created once here and docked to fill the control, so every later method
        ' assumes m_TrendCtrl is not Nothing.
        m_TrendCtrl = New CTrendCurveTwoYAxis(m_CtrlInfoDispayedValue, m_CtrlInfoLowRange)

        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = System.Windows.Forms.DockStyle.Fill

        ' Initial axis captions. SetLanguage and the update paths later overwrite these with
        ' placeholders and the record's unit text.
        m_TrendCtrl.UnitTextGroup0 = "Index"
        m_TrendCtrl.YAxisTextGroup0 = "Index"

        m_TrendCtrl.UnitTextGroup1 = "m"
        m_TrendCtrl.YAxisTextGroup1 = "m"
    End Sub

    ''' <summary>
    ''' The unit value packs two bytes. The high byte is the unit class and the low byte is the unit
    ''' code; bits above 16 are dropped. For example, &amp;H0102 splits into class 1 and code 2.
    ''' </summary>
    Protected Function GetUnitText(ByVal a_UnitCode As Integer) As String
        ' A fresh stub environment is passed on every call, so the unit lookup only ever sees the
        ' fixed answers MyAppEnvironment gives, such as the "eng" language.
        Dim myEnv As MIDETRA.DTM.PrivateFunctions.IAppEnvironment = New MyAppEnvironment
        Dim lngUnitCode As Integer = (a_UnitCode And 255)
        Dim lngUnitClass As Integer = (a_UnitCode And 65280) >> 8
        Return HART7.CSimulationUnits.GetUnitText(lngUnitClass, lngUnitCode, myEnv)
    End Function

    ''' <summary>
    ''' Copies visible count, marks, legend and series colours from the configuration control onto
    ''' the chart. It runs both when a storage is attached and whenever the control raises
    ''' ConfigDataChanged.
    ''' </summary>
    Protected Overridable Sub SetConfig(ByVal a_TrendConfigCtrl As CLoopCurrentConficCtrl)
        Me.m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        Me.m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        Me.m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible

        Me.m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.CColorPickerMaxPeakIndex.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.CColorPickerMaxPeakIndex.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(1).LineStyle.Color = a_TrendConfigCtrl.CColorPickerLastEvaluatedPeakIndex.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(1).SymbolStyle.Color = a_TrendConfigCtrl.CColorPickerLastEvaluatedPeakIndex.SelectedColor

        ' Both plausibility series take the plausibility colour. Series 2 and 3 of group 1, the
        ' search range, are not touched here and keep the blue set in MyInitialize.
        Me.m_TrendCtrl.Chart.ChartGroups(1).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.CColorPickerPlausibilityRange.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(1).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.CColorPickerPlausibilityRange.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(1).ChartData.SeriesList(1).LineStyle.Color = a_TrendConfigCtrl.CColorPickerPlausibilityRange.SelectedColor
        Me.m_TrendCtrl.Chart.ChartGroups(1).ChartData.SeriesList(1).SymbolStyle.Color = a_TrendConfigCtrl.CColorPickerPlausibilityRange.SelectedColor

    End Sub

    ''' <summary>
    ''' No configuration control, name or menu is exposed through the interface. The control in
    ''' m_ConfigCtrl is reachable only through the shared CLoopCurrent.ConfigCtrls collection.
    ''' </summary>
    Public Overridable ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControl
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ConfigControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControlName
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ControlName
        Get
            Return m_ControlName
        End Get
    End Property

    Public Function getMinSize() As System.Drawing.Size Implements ProcessValueContainer.Interfaces.ITrendControl.getMinSize
        ' Reports the UserControl's AutoScrollMinSize as the minimum size.
        Return AutoScrollMinSize
    End Function

    Public Overridable ReadOnly Property GroupName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' Must run after SetStorageManager, since the last step calls into m_ConfigCtrl, which is
    ''' Nothing before that. The axis captions become the "[UNIT]" placeholder until an update
    ''' writes real unit text.
    ''' </summary>
    Public Overridable Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ProcessValueContainer.Interfaces.ITrendControl.SetLanguage
        Me.m_Translator = a_Translator
        'GetText
        Me.m_GroupName = a_Translator.GetEntry(NAME_GROUP)
        Me.m_ControlName = a_Translator.GetEntry(NAME_TRACKING)
        Me.m_TrendCtrl.YAxisTextGroup0 = "[UNIT]"
        Me.m_TrendCtrl.YAxisTextGroup1 = "[UNIT]"

        Me.m_ConfigCtrlName = a_Translator.GetEntry(NAME_CONFIGURATION)

        Me.m_MaxPeakIndex = a_Translator.GetEntry(NAME_MAXIMUM_PEAK_INDEX)
        Me.m_LastEvaluatedPeak = a_Translator.GetEntry(NAME_LAST_EVALU_PEAK)
        Me.m_PlausRangeWindowMin = a_Translator.GetEntry(NAME_MINIMUM_PLAUSIBILITY_WINDOW)
        Me.m_PlausRangeWindowMax = a_Translator.GetEntry(NAME_MAXIMUM_PLAUSIBILITY_WINDOW)
        Me.m_SearchRangeMin = a_Translator.GetEntry(NAME_MINIMUM_SEARCH_RANGE)
        Me.m_SearchRangeMax = a_Translator.GetEntry(NAME_MAXIMUM_SEARCH_RANGE)

        ' Names are passed in the same order as the series were created, so each translated text
        ' lands on its own series.
        Me.m_TrendCtrl.SetTrendNamesGroup0(New String() {m_MaxPeakIndex, m_LastEvaluatedPeak})
        Me.m_TrendCtrl.SetTrendNamesGroup1(New String() {m_PlausRangeWindowMin, m_PlausRangeWindowMax, m_SearchRangeMin, m_SearchRangeMax})

        m_ConfigCtrl.SetLanguage(a_Translator)
    End Sub

    ''' <summary>
    ''' Configuration controls are cached in CLoopCurrent.ConfigCtrls keyed by the storage's
    ''' InstanceID. Every trend control attached to the same storage instance therefore shares one
    ''' control and one set of chart settings.
    ''' </summary>
    Public Sub SetStorageManager(ByVal myStorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements ProcessValueContainer.Interfaces.ITrendControl.SetStorageManager
        Me.m_StorageManager = myStorageManager
        'Refresh Configuration
        If CLoopCurrent.ConfigCtrls.Contains(Me.m_StorageManager.InstanceID) Then
            Me.m_ConfigCtrl = CType(CLoopCurrent.ConfigCtrls(Me.m_StorageManager.InstanceID), CLoopCurrentConficCtrl)
        Else
            Me.m_ConfigCtrl = New CLoopCurrentConficCtrl()
            CLoopCurrent.ConfigCtrls.Add(Me.m_ConfigCtrl, Me.m_StorageManager.InstanceID)
        End If

        ' Applies the settings at once, so the chart matches the shared control even when no
        ' change event follows.
        SetConfig(m_ConfigCtrl)
    End Sub
    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowConfigControlAtBeginning
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowYourselfAtBeginning
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Brings both axes onto one index range so a group 0 index and a group 1 distance at the same
    ''' height mean the same position. For example, ignoring unit conversion, with factor 0.5 and
    ''' offset 1, group 0 spanning 10..40 and group 1 spanning 4..16: group 1 maps to index 6..30,
    ''' so the range is 6..40 and the distance axis runs 4..21. Limits are read from a_TrendCtrl but
    ''' always written to m_TrendCtrl.
    ''' </summary>
    Private Sub PerformManuallyScaleY(ByVal a_DistanceScaleParameter As TDistanceScaleParameter, ByVal a_TrendCtrl As CTrendCurveTwoYAxis)
        Dim min0 = a_TrendCtrl.GetMinYGroup0ForAutoScaleY()
        Dim max0 = a_TrendCtrl.GetMaxYGroup0ForAutoScaleY()

        Dim min1 = a_TrendCtrl.GetMinYGroup1ForAutoScaleY()
        Dim max1 = a_TrendCtrl.GetMaxYGroup1ForAutoScaleY()
        'convert distance to index
        Dim min1InDex = GetIndexByDistance(a_DistanceScaleParameter, min1)
        Dim max1InDex = GetIndexByDistance(a_DistanceScaleParameter, max1)

        Dim min = System.Math.Min(min0, min1InDex)
        Dim Max = System.Math.Max(max0, max1InDex)

        m_TrendCtrl.ManuallyScaleY(min, Max, GetDistanceScale(a_DistanceScaleParameter, min), GetDistanceScale(a_DistanceScaleParameter, Max))
    End Sub

    ''' <summary>
    ''' Index to distance: the linear mapping gives a value in DEFAULT_LENGTH_UNIT, which is then
    ''' converted to the record's LengthUnit. For example, factor 0.01, offset 0.2 and index 100
    ''' give 1.2 before conversion.
    ''' </summary>
    Private Function GetDistanceScale(ByVal a_SpectrumData As TDistanceScaleParameter, ByVal a_Idx As Double) As Double
        Dim idxOfm As Double = a_SpectrumData.deviceCalculatedConversionFactor * a_Idx + a_SpectrumData.deviceCalculatedConversionOffset
        Return CSpectrumUnitConversion.ConvertValue(idxOfm, DEFAULT_LENGTH_UNIT, a_SpectrumData.LengthUnit)
    End Function

    ''' <summary>
    ''' Inverse of GetDistanceScale: converts back to DEFAULT_LENGTH_UNIT, then solves the linear
    ''' mapping for the index. A zero factor makes this Double division return infinity or NaN
    ''' rather than throw.
    ''' </summary>
    Private Function GetIndexByDistance(ByVal a_SpectrumData As TDistanceScaleParameter, ByVal a_DistanceValue As Double) As Double
        Dim idxOfm As Double = CSpectrumUnitConversion.ConvertValue(a_DistanceValue, a_SpectrumData.LengthUnit, DEFAULT_LENGTH_UNIT)
        Return ((idxOfm - a_SpectrumData.deviceCalculatedConversionOffset) / a_SpectrumData.deviceCalculatedConversionFactor)
    End Function


    ''' <summary>
    ''' Takes the factor and offset from the record's analysis data and the display unit from its
    ''' full configuration.
    ''' </summary>
    Private Function CreateDistanceScaleParameter(ByVal TrendData As CTrendData) As TDistanceScaleParameter
        Dim tmp As New TDistanceScaleParameter()
        tmp.deviceCalculatedConversionFactor = TrendData.AnalysisData.DeviceCalculatedConversionFactor
        tmp.deviceCalculatedConversionOffset = TrendData.AnalysisData.DeviceCalculatedConversionOffset
        tmp.LengthUnit = TrendData.FullConfiguration.LengthUnitCodeAndClass
        Return tmp
    End Function
    ''' <summary>
    ''' Live path. With an unchanged length unit it appends only the latest record. Otherwise it
    ''' clears the chart and replays the whole store so every point shows in the new unit. The unit
    ''' is remembered afterwards either way, and the view ends scrolled to the newest value.
    ''' </summary>
    Public Overridable Sub UpdateRecordingData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateRecordingData
        Me.m_TrendCtrl.ResetPositionCursor()

        If Not Me.m_StorageManager.GetLatestData Is Nothing Then
            Dim tmpTrendData As CTrendData = CType(Me.m_StorageManager.GetLatestData, CTrendData)
            Dim LengthUnitFromStorage As Integer = tmpTrendData.FullConfiguration.LengthUnitCodeAndClass

            ' Only when the unit matches the one last drawn can a single point be appended without
            ' mixing units on the distance axis.
            If m_LastLengthUnit = LengthUnitFromStorage Then
                Dim Data As CTrendData = CType(Me.m_StorageManager.GetLatestData, CTrendData)

                ' Peak indices are plotted raw. Only the group 1 range limits go through the
                ' distance conversion.
                Me.m_TrendCtrl.AddValuesGroup0(Data.TimeStamp, New Double() {Data.AnalysisData.MaximumPeakIndex, Data.AnalysisData.LastEvaluatedPeakIndex})

                Dim currentDistanceScale = CreateDistanceScaleParameter(Data)


                Me.m_TrendCtrl.AddValuesGroup1(Data.TimeStamp, New Double() {
                    GetDistanceScale(currentDistanceScale, Data.AnalysisData.PlausibilityRangeStartIndex),
                    GetDistanceScale(currentDistanceScale, Data.AnalysisData.PlausibilityRangeEndIndex),
                    GetDistanceScale(currentDistanceScale, Data.AnalysisData.SearchRangeStartIndex),
                    GetDistanceScale(currentDistanceScale, Data.AnalysisData.SearchRangeEndIndex)
                })

                ' Rescaling after every append keeps both axes aligned as the data range grows.
                PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)

                m_TrendCtrl.UnitTextGroup0 = "Index"
                m_TrendCtrl.YAxisTextGroup0 = "[Index]"

                ' This branch labels group 1 from MeasurementValues.DistanceUnitCode, while the
                ' rebuild branch and the other update paths label it from
                ' FullConfiguration.LengthUnitCodeAndClass.
                m_TrendCtrl.UnitTextGroup1 = GetUnitText(tmpTrendData.MeasurementValues.DistanceUnitCode)
                m_TrendCtrl.YAxisTextGroup1 = "[UNIT]"

                Me.m_TrendCtrl.SetScale()

            Else
                'Clear Display
                m_TrendCtrl.Clear()

                ' GetLatestDataIndex + 1 is the record count, so the replay runs only when the
                ' store holds more records than group 0 reports. Missing records are skipped.
                If Me.m_StorageManager.GetLatestDataIndex + 1 > Me.m_TrendCtrl.CountGroup0 Then
                    For ctr As Integer = 0 To Me.m_StorageManager.GetLatestDataIndex
                        If Not Me.m_StorageManager.GetDataByIndex(ctr) Is Nothing Then
                            Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(ctr), CTrendData)
                            Me.m_TrendCtrl.AddValuesGroup0(myCurrentData.TimeStamp, New Double() {myCurrentData.AnalysisData.MaximumPeakIndex, myCurrentData.AnalysisData.LastEvaluatedPeakIndex})

                            Dim currentDistanceScale = CreateDistanceScaleParameter(myCurrentData)

                            ' The axes are recomputed for every replayed record. Only the values
                            ' from the last pass remain.
                            PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)


                            m_TrendCtrl.UnitTextGroup0 = "Index"
                            m_TrendCtrl.YAxisTextGroup0 = "[Index]"
                        End If
                    Next

                    Me.m_TrendCtrl.SetScale() 'Beim alles Neu zeichnen
                End If
                ' Group 1 is replayed in a separate pass, driven by its own count check.
                If Me.m_StorageManager.GetLatestDataIndex + 1 > Me.m_TrendCtrl.CountGroup1 Then
                    For ctr As Integer = 0 To Me.m_StorageManager.GetLatestDataIndex
                        If Not Me.m_StorageManager.GetDataByIndex(ctr) Is Nothing Then
                            Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(ctr), CTrendData)
                            ' Every historical point is converted with the latest record's mapping
                            ' and unit, so the whole redrawn history appears in the current unit.
                            Dim lastData As CTrendData = CType(Me.m_StorageManager.GetLatestData(), CTrendData)

                            Dim currentDistanceScale = CreateDistanceScaleParameter(lastData)

                            Me.m_TrendCtrl.AddValuesGroup1(myCurrentData.TimeStamp, New Double() {
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeStartIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeEndIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeStartIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeEndIndex)
                            })


                            PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)

                            m_TrendCtrl.UnitTextGroup1 = GetUnitText(LengthUnitFromStorage)
                            m_TrendCtrl.YAxisTextGroup1 = "[UNIT]"
                        End If

                    Next

                    Me.m_TrendCtrl.SetScale()
                End If

            End If

            'Muss bei allem gemacht werden, damit die alte Grösse wieder weggelöscht wird
            m_LastLengthUnit = LengthUnitFromStorage
        End If

        'Scrollbar to last Value
        Me.m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' Navigation itself is done by the storage manager. This method and the next one only move the
    ''' chart cursor to the storage's current index.
    ''' </summary>
    Public Overridable Sub UpdateToNextData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToNextData
        Me.m_TrendCtrl.SetPositionCursor(Me.m_StorageManager.GetCurrentIndex())
    End Sub

    Public Overridable Sub UpdateToPreviousData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToPreviousData
        Me.m_TrendCtrl.SetPositionCursor(Me.m_StorageManager.GetCurrentIndex())
    End Sub

    ''' <summary>
    ''' Appends the record at index to both groups without rescaling. UpdateAllDataBegin clears
    ''' first and UpdateAllDataEnd scales and labels afterwards, so a full redraw is Begin, one call
    ''' per record, then End. The record at the storage's current index must exist, since its
    ''' configuration is read without a null check.
    ''' </summary>
    Public Sub UpdateAllData(ByVal index As Integer) Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllData
        Dim myCurrentDataFirst As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(Me.m_StorageManager.GetCurrentIndex), CTrendData)

        Dim LengthUnitFromStorage As Integer = myCurrentDataFirst.FullConfiguration.LengthUnitCodeAndClass

        Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(index), CTrendData)
        If Not myCurrentData Is Nothing Then
            Me.m_TrendCtrl.AddValuesGroup0(myCurrentData.TimeStamp, New Double() {myCurrentData.AnalysisData.MaximumPeakIndex, myCurrentData.AnalysisData.LastEvaluatedPeakIndex})
        End If

        If Not myCurrentData Is Nothing Then
            ' The distance conversion uses the current record's mapping for every appended point,
            ' not the mapping of the point being added.
            Dim lastData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(Me.m_StorageManager.GetCurrentIndex()), CTrendData)
            Dim currentDistanceScale = CreateDistanceScaleParameter(lastData)
            Me.m_TrendCtrl.AddValuesGroup1(myCurrentData.TimeStamp, New Double() {
                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeStartIndex),
                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeEndIndex),
                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeStartIndex),
                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeEndIndex)
            })
        End If

        ' Lets the UI repaint between per-record calls of a long batch.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Public Sub UpdateAllDataBegin() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataBegin
        ' Start of a batch redraw: empties both groups before UpdateAllData refills them.
        Me.m_TrendCtrl.Clear()
    End Sub

    Public Sub UpdateAllDataEnd() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataEnd
        ' Takes scale and unit labels from the latest stored record. If that record is missing,
        ' the chart keeps its previous scaling and captions.
        Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(Me.m_StorageManager.GetLatestDataIndex), CTrendData)
        If Not myCurrentData Is Nothing Then
            Dim LengthUnitFromStorage As Integer = myCurrentData.FullConfiguration.LengthUnitCodeAndClass

            Dim currentDistanceScale = CreateDistanceScaleParameter(myCurrentData)

            PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)
            m_TrendCtrl.UnitTextGroup0 = "Index"
            m_TrendCtrl.YAxisTextGroup0 = "[Index]"
            PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl) 'einmal zuwenig

            m_TrendCtrl.UnitTextGroup1 = GetUnitText(LengthUnitFromStorage)
            m_TrendCtrl.YAxisTextGroup1 = "[UNIT]"

            Me.m_TrendCtrl.SetScale()

        End If
    End Sub

    ''' <summary>
    ''' Fills the chart with any stored records not yet plotted, then moves the cursor to the
    ''' storage's current record. A current index of -1 means the store is empty.
    ''' </summary>
    Public Overridable Sub UpdateToSpecialData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToSpecialData
        If Me.m_StorageManager.GetCurrentIndex = (-1) Then
            'Empty because no data in Tree
            'Clear Display
            m_TrendCtrl.Clear()
            If Not Me.m_Translator Is Nothing Then
                ' Clearing leaves the chart without its translated texts, so they are reapplied
                ' when a translator was set earlier.
                Me.SetLanguage(Me.m_Translator)
            End If

        Else
            If Not Me.m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then

                Dim tmpTrendData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData)
                Dim LengthUnitFromStorage As Integer = tmpTrendData.FullConfiguration.LengthUnitCodeAndClass

                ' Incremental fill: the plotted count is used as the next store index, so records
                ' already drawn are not added again.
                If Me.m_StorageManager.GetLatestDataIndex + 1 > Me.m_TrendCtrl.CountGroup0 Then
                    For ctr As Integer = Me.m_TrendCtrl.CountGroup0 To Me.m_StorageManager.GetLatestDataIndex
                        If Not Me.m_StorageManager.GetDataByIndex(ctr) Is Nothing Then
                            Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(ctr), CTrendData)
                            If Not myCurrentData Is Nothing Then
                                Me.m_TrendCtrl.AddValuesGroup0(myCurrentData.TimeStamp, New Double() {myCurrentData.AnalysisData.MaximumPeakIndex, myCurrentData.AnalysisData.LastEvaluatedPeakIndex})

                                Dim currentDistanceScale = CreateDistanceScaleParameter(myCurrentData)

                                PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)
                                m_TrendCtrl.UnitTextGroup0 = "Index"
                                m_TrendCtrl.YAxisTextGroup0 = "[Index]"

                            End If
                        End If
                    Next

                    Me.m_TrendCtrl.SetScale()

                    System.Windows.Forms.Application.DoEvents()
                End If

                If Me.m_StorageManager.GetLatestDataIndex + 1 > Me.m_TrendCtrl.CountGroup1 Then
                    For ctr As Integer = Me.m_TrendCtrl.CountGroup1 To Me.m_StorageManager.GetLatestDataIndex
                        If Not Me.m_StorageManager.GetDataByIndex(ctr) Is Nothing Then
                            Dim myCurrentData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(ctr), CTrendData)


                            ' As in the other paths, group 1 points use the current record's
                            ' mapping, which matches the unit used for the label below.
                            Dim lastData As CTrendData = CType(Me.m_StorageManager.GetDataByIndex(Me.m_StorageManager.GetCurrentIndex()), CTrendData)
                            Dim currentDistanceScale = CreateDistanceScaleParameter(lastData)
                            Me.m_TrendCtrl.AddValuesGroup1(myCurrentData.TimeStamp, New Double() {
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeStartIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.PlausibilityRangeEndIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeStartIndex),
                                GetDistanceScale(currentDistanceScale, myCurrentData.AnalysisData.SearchRangeEndIndex)
                            })

                            PerformManuallyScaleY(currentDistanceScale, Me.m_TrendCtrl)

                            m_TrendCtrl.UnitTextGroup1 = GetUnitText(LengthUnitFromStorage)
                            m_TrendCtrl.YAxisTextGroup1 = "[UNIT]"

                            ' DoEvents can run other handlers that change the chart. If the group
                            ' 1 count moved meanwhile, the loop stops and returns without final
                            ' scaling, cursor placement or storing the unit.
                            Dim plottedCount As Integer = Me.m_TrendCtrl.CountGroup1
                            System.Windows.Forms.Application.DoEvents()
                            If Me.m_TrendCtrl.CountGroup1 <> plottedCount Then Exit Sub
                        End If
                    Next

                    Me.m_TrendCtrl.SetScale()

                    System.Windows.Forms.Application.DoEvents()
                End If

                ' The cursor is placed only after both groups are filled, so the current index has
                ' a plotted point.
                Me.m_TrendCtrl.SetPositionCursor(Me.m_StorageManager.GetCurrentIndex)
                'Muss bei allem gemacht werden, damit die alte Grösse wieder weggelöscht wird
                'Muss bei allem gemacht werden, damit die alte Grösse wieder weggelöscht wird

                m_LastLengthUnit = LengthUnitFromStorage
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any change in the shared configuration control is reapplied at once to this chart.
    ''' </summary>
    Private Sub m_ConfigCtrl_ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigCtrl.ConfigDataChanged
        SetConfig(m_ConfigCtrl)
    End Sub

    ''' <summary>
    ''' Default environment implementation which does nothing
    ''' </summary>
    ''' <remarks></remarks>
    Private Class MyAppEnvironment
        Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment

#Region "IAppEnvironment Members"

        ''' <summary>
        ''' Fixed answers for the unit lookup in GetUnitText: most members return Nothing, empty
        ''' text or zero.
        ''' </summary>
        Public ReadOnly Property ApplicationRemoteControl() As MIDETRA.DTM.PrivateFunctions.IApplicationRemoteControl Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ApplicationRemoteControl
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property AppPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppPath
            Get
                ' Directory of the assembly that contains this class.
                Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            End Get
        End Property

        Public ReadOnly Property AppropriateGuiLabel() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppropriateGuiLabel
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Communication() As MIDETRA.DTM.PrivateFunctions.ICommunication Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.Communication
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentAction() As MIDETRA.DTM.PrivateFunctions.TCurrentAction Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.CurrentAction
            Get
                Return 0
            End Get
        End Property

        Public Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetConfigValue
            Return Nothing
        End Function

        Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetObjectFromToken
            Return Nothing
        End Function

        Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As MIDETRA.DTM.PrivateFunctions.IPropertyStore Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetPropertyStore
            Return Nothing
        End Function

        Public ReadOnly Property Language() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.Language
            Get
                ' Whatever the unit lookup does with the language, it always sees "eng" here.
                Return "eng"
            End Get
        End Property

        Public ReadOnly Property OperationPhase() As MIDETRA.DTM.PrivateFunctions.TOperationPhase Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.OperationPhase
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
            Get
                Return True
            End Get
        End Property

        Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
            ' No dialog is shown; every caller gets DialogResult.None.
            Return Windows.Forms.DialogResult.None
        End Function

        Public ReadOnly Property SystemTag() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.SystemTag
            Get
                Return String.Empty
            End Get
        End Property

        Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As MIDETRA.DTM.PrivateFunctions.TSeverity) Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.TraceMessage
            'Nothing
        End Sub

        Public ReadOnly Property UserLevel() As Integer Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.UserLevel
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property VersionInformationName() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.VersionInformationName
            Get
                Return String.Empty
            End Get
        End Property

        Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetDictionaryText
            Return String.Empty
        End Function

        Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.GetRawTable
            Return Nothing
        End Function

        Public ReadOnly Property UserDataPath As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.UserDataPath
            Get
                ' Reading this path or AppDataPath below throws NotImplementedException, so a
                ' consumer that needs them fails with this environment.
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property AppDataPath As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppDataPath
            Get
                Throw New NotImplementedException
            End Get
        End Property

#End Region
    End Class
End Class
