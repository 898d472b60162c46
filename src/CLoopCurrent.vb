' Plots per-record process values from an IDataManager as trend graphs. CLoopCurrent draws loop
' current in mA, CMaxPeakAmplitude draws the square root of the maximum peak amplitude times a
' scaling factor in %, and CTemperature draws converter and sensor temperature converted into one
' common unit. Each class builds its own CTrendCurve in MyInitialize during construction.
' SetStorageManager must run before SetLanguage or any Update method, because those use the
' storage manager and the configuration panel it assigns. The host calls UpdateAllDataBegin, then
' UpdateAllData for each index, then UpdateAllDataEnd for a full load; UpdateRecordingData for
' live records; and the UpdateTo methods to move the position cursor.
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Drawing.Drawing2D
Imports ProcessValueContainer.Interfaces


Public Class CLoopCurrent
    Implements ITrendControl
    ''' <summary>
    ''' Translator keys looked up in SetLanguage to replace the English default texts.
    ''' </summary>
    Private Const NAME_LOOP_CURRENT As String = "Trend.LoopCurrent"
    Private Const NAME_CONFIGURATION As String = "Trend.TrendGraphsConfig"
    Private Const NAME_GROUP As String = "Trend.GroupNameTrendGraphs"

    ''' <summary>
    ''' Configuration panels keyed by the storage manager's InstanceID. The collection is Shared, so
    ''' every trend control with the same InstanceID uses one panel and its settings, for as long as
    ''' the process runs.
    ''' </summary>
    Public Shared ConfigCtrls As New Collection
    Protected m_GroupName As String = "Trend Graphs"


#Region "Klasse MyAppEnvironment"
    ''' <summary>
    ''' Fixed environment handed to the unit-text lookup in GetUnitText. Most members return
    ''' Nothing, empty text, zero or a constant, SetConfigValue and TraceMessage do nothing, and
    ''' UserDataPath and AppDataPath throw NotImplementedException when read.
    ''' </summary>
    Private Class MyAppEnvironment
        Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment

        Public ReadOnly Property ApplicationRemoteControl() As MIDETRA.DTM.PrivateFunctions.IApplicationRemoteControl Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ApplicationRemoteControl
            Get
                Return Nothing
            End Get
        End Property


        Public ReadOnly Property AppPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppPath
            Get
                ' Directory of the assembly that contains this code, not of the host executable.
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
                ' Zero converted to the enum type, i.e. the enum member whose value is 0.
                Return CType(0, MIDETRA.DTM.PrivateFunctions.TCurrentAction)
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
                ' Language code that the unit-text lookup receives.
                Return "eng"
            End Get
        End Property

        Public ReadOnly Property OperationPhase() As MIDETRA.DTM.PrivateFunctions.TOperationPhase Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.OperationPhase
            Get
                Return CType(0, MIDETRA.DTM.PrivateFunctions.TOperationPhase)
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
            Get
                Return True
            End Get
        End Property

        Public Sub SetConfigValue(ByVal astrKey As String, ByVal aValue As Object)

        End Sub

        Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
            Return System.Windows.Forms.DialogResult.None
        End Function

        Public ReadOnly Property SystemTag() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.SystemTag
            Get
                Return String.Empty
            End Get
        End Property

        Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As MIDETRA.DTM.PrivateFunctions.TSeverity) Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.TraceMessage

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

        Public ReadOnly Property UserDataPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.UserDataPath
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public ReadOnly Property AppDataPath() As String Implements MIDETRA.DTM.PrivateFunctions.IAppEnvironment.AppDataPath
            Get
                Throw New NotImplementedException
            End Get
        End Property
    End Class
#End Region

    Protected m_TrendCtrl As CTrendCurve
    Protected m_StorageManager As IDataManager

    Protected m_ControlName As String = "Loop Current"
    Private m_ConfigCtrlName As String = "Configuration"
    Private WithEvents m_ConfigCtrl As CLoopCurrentConficCtrl
    Protected m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing

    ''' <summary>
    ''' Splits a 16-bit code into a class in the high byte and a unit in the low byte before the
    ''' lookup. For example, &amp;H0203 gives class 2 and unit 3. A new environment object is
    ''' created on each call.
    ''' </summary>
    Protected Function GetUnitText(ByVal a_UnitCode As Integer) As String
        Dim appEnv As MIDETRA.DTM.PrivateFunctions.IAppEnvironment
        appEnv = New MyAppEnvironment()
        Dim ClassCode As Integer = (a_UnitCode And &HFF00) >> 8
        Dim UnitCode As Integer = a_UnitCode And &HFF
        Return HART7.CSimulationUnits.GetUnitText(ClassCode, UnitCode, appEnv)
    End Function

    ''' <summary>
    ''' MyInitialize is overridable, so each derived class builds its own chart here. In VB, a
    ''' derived class's field initializers run only after this base constructor returns.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyInitialize()
    End Sub

    ''' <summary>
    ''' Builds a one-series chart named after the control, drawn in black with unit "mA", and docks
    ''' it to fill the control.
    ''' </summary>
    Protected Overridable Sub MyInitialize()
        m_ControlName = "Loop Current"

        Dim TrendInfos(0) As CTrendCurve.TrendInfo
        TrendInfos(0) = New CTrendCurve.TrendInfo
        TrendInfos(0).Name = m_ControlName
        TrendInfos(0).Color = Color.Black
        TrendInfos(0).Unit = "mA"

        m_TrendCtrl = New CTrendCurve(TrendInfos)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[mA]"
        m_TrendCtrl.LegendVisible = True
    End Sub

    ''' <summary>
    ''' Copies the panel's visible-value count, mark and legend visibility onto the chart. It
    ''' colours line and marks of series 0 with the loop-current colour. Runs from SetStorageManager
    ''' and again on every ConfigDataChanged event.
    ''' </summary>
    Protected Overridable Sub SetConfig(ByVal a_TrendConfigCtrl As CLoopCurrentConficCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.CurrentOut1Color
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.CurrentOut1Color
    End Sub

    ''' <summary>
    ''' Returns Nothing until SetStorageManager has assigned the panel.
    ''' </summary>
    Public Overridable ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControl
        Get
            Return m_ConfigCtrl
        End Get
    End Property

    Public Overridable ReadOnly Property ConfigControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControlName
        Get
            Return m_ConfigCtrlName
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

    ''' <summary>
    ''' Reports the inherited auto-scroll minimum size as the control's minimum size.
    ''' </summary>
    Public Function getMinSize() As System.Drawing.Size Implements ProcessValueContainer.Interfaces.ITrendControl.getMinSize
        Return MyBase.AutoScrollMinSize
    End Function

    Public Overridable ReadOnly Property GroupName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' m_ConfigCtrl is assigned only in SetStorageManager, so that call has to come first. The
    ''' y-axis text is set to the literal "[UNIT]"; later data updates replace it with "[mA]".
    ''' </summary>
    Public Overridable Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
        m_Translator = a_Translator
        m_GroupName = a_Translator.GetEntry(NAME_GROUP)
        m_ControlName = a_Translator.GetEntry(NAME_LOOP_CURRENT)
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
        m_ConfigCtrlName = a_Translator.GetEntry(NAME_CONFIGURATION)
        m_ConfigCtrl.SetLanguage(a_Translator)
    End Sub

    ''' <summary>
    ''' The first control for an InstanceID creates and registers the panel. Later controls with
    ''' that InstanceID reuse it, so they share its settings, and each control's WithEvents handler
    ''' reacts to its changes. The current settings are applied at once, before any data arrives.
    ''' </summary>
    Public Sub SetStorageManager(ByVal myStorageManager As IDataManager) Implements ProcessValueContainer.Interfaces.ITrendControl.SetStorageManager
        m_StorageManager = myStorageManager

        ' The storage manager must not be Nothing, because its InstanceID is read here.
        If ConfigCtrls.Contains(m_StorageManager.InstanceID) Then
            m_ConfigCtrl = CType(ConfigCtrls.Item(m_StorageManager.InstanceID), CLoopCurrentConficCtrl)
        Else
            m_ConfigCtrl = New CLoopCurrentConficCtrl
            ConfigCtrls.Add(m_ConfigCtrl, m_StorageManager.InstanceID, Nothing, Nothing)
        End If
        SetConfig(m_ConfigCtrl)
    End Sub

    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowConfigControlAtBeginning
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowYourselfAtBeginning
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Appends only the newest record, rescales, and scrolls to the end. The cursor is reset first
    ''' so that it no longer marks an older point while recording. The scroll to the last value
    ''' happens even when no record exists yet.
    ''' </summary>
    Public Overridable Sub UpdateRecordingData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateRecordingData
        m_TrendCtrl.ResetPositionCursor()

        If (Not m_StorageManager.GetLatestData() Is Nothing) Then

            ' The latest data is assumed to be a CTrendData.
            Dim TD As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
            m_TrendCtrl.AddValues(TD.TimeStamp, _
                                  New Double() {TD.MeasurementValues.Current})
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = "mA"
            m_TrendCtrl.YAxisText = "[mA]"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' The storage manager has already moved its current index, so the cursor follows it.
    ''' </summary>
    Public Overridable Sub UpdateToNextData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToNextData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End Sub

    Public Overridable Sub UpdateToPreviousData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToPreviousData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End Sub

    ''' <summary>
    ''' Appends one record between UpdateAllDataBegin and UpdateAllDataEnd. An index that yields
    ''' Nothing adds no point, so chart point positions can differ from storage indices.
    ''' </summary>
    Public Overridable Sub UpdateAllData(ByVal index As Integer) Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllData

        Dim Data As Object
        Dim TD As CTrendData
        Data = m_StorageManager.GetDataByIndex(index)
        If Not Data Is Nothing Then
            TD = CType(Data, CTrendData)
            If Not TD Is Nothing Then
                m_TrendCtrl.AddValues(TD.TimeStamp, _
                                      New Double() {TD.MeasurementValues.Current})
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the chart before a full reload, so the reload does not add points on top of older
    ''' ones.
    ''' </summary>
    Public Overridable Sub UpdateAllDataBegin() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataBegin
        m_TrendCtrl.Clear()
    End Sub

    ''' <summary>
    ''' Scaling and unit texts are set once, after all points of the reload are in.
    ''' </summary>
    Public Overridable Sub UpdateAllDataEnd() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateAllDataEnd
        m_TrendCtrl.SetScale()
        m_TrendCtrl.AutoScale()
        m_TrendCtrl.UnitText = "mA"
        m_TrendCtrl.YAxisText = "[mA]"
    End Sub

    Public Overridable Sub UpdateToSpecialData() Implements ProcessValueContainer.Interfaces.ITrendControl.UpdateToSpecialData
        ' A current index of -1 means no record is selected, so the chart is emptied and the
        ' cursor is not set.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()
            Return
        End If
        ' All records are loaded again from index 0, so a missing record is not followed by
        ' records plotted twice.
        If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
            Dim TD As CTrendData
            m_TrendCtrl.Clear()
            For i = 0 To m_StorageManager.GetLatestDataIndex
                If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                    TD = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                    If Not TD Is Nothing Then
                        m_TrendCtrl.AddValues(TD.TimeStamp, _
                                              New Double() {TD.MeasurementValues.Current})
                        ' When DoEventsKeepsPoints returns False, the method leaves at once,
                        ' skipping scaling, unit texts and the cursor.
                        If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                    End If
                End If
            Next
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = "mA"
            m_TrendCtrl.YAxisText = "[mA]"
        End If
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    ''' <summary>
    ''' Re-applies the shared panel's settings whenever the panel reports a change.
    ''' </summary>
    Private Sub m_ConfigCtrl_ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigCtrl.ConfigDataChanged
        SetConfig(m_ConfigCtrl)
    End Sub
End Class

    ''' <summary>
    ''' Same data flow as CLoopCurrent, but plots one derived amplitude value in percent and is
    ''' hidden at start.
    ''' </summary>
    Public Class CMaxPeakAmplitude
        Inherits CLoopCurrent
        Private Const MAX_PEAK_AMPLITUDE As String = "Trend.MaxPeakAmplitude"

        ''' <summary>
        ''' Unlike the base version, this one leaves legend visibility unchanged; SetConfig sets it
        ''' later from the panel.
        ''' </summary>
        Protected Overrides Sub MyInitialize()
            m_ControlName = "Max Peak Amplitude"

            Dim TrendInfos(0) As CTrendCurve.TrendInfo
            TrendInfos(0) = New CTrendCurve.TrendInfo
            TrendInfos(0).Name = m_ControlName
            TrendInfos(0).Color = Color.Black
            TrendInfos(0).Unit = "%"

            m_TrendCtrl = New CTrendCurve(TrendInfos)
            Me.Controls.Add(m_TrendCtrl)
            m_TrendCtrl.Dock = DockStyle.Fill
            m_TrendCtrl.UnitText = "%"
            m_TrendCtrl.YAxisText = "[%]"
        End Sub

        ''' <summary>
        ''' Same as the base version except that series 0 takes the maximum-peak-amplitude colour.
        ''' </summary>
        Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CLoopCurrentConficCtrl)
            m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
            m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
            m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.MaxPeakAmplitudeColor
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.MaxPeakAmplitudeColor
        End Sub

        ''' <summary>
        ''' Exposes no configuration panel to the host. The inherited SetStorageManager still
        ''' assigns the shared panel, and its change event still drives SetConfig.
        ''' </summary>
        Public Overrides ReadOnly Property ConfigControl() As UserControl
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigControlName() As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The base call sets the group name, the configuration name and the panel language. The
        ''' overrides after it replace the control name, axis text and series name set there.
        ''' </summary>
        Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
            MyBase.SetLanguage(a_Translator)
            m_ControlName = a_Translator.GetEntry(MAX_PEAK_AMPLITUDE)
            m_TrendCtrl.YAxisText = "[%]"
            m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
        End Sub

        ''' <summary>
        ''' Plotted value = Sqrt(MaximumPeakAmplitude) * AmplitudeScalingFactor, using each record's
        ''' own scaling factor. For example, an amplitude of 400 with factor 0.5 gives 20 * 0.5 =
        ''' 10.
        ''' </summary>
        Public Overrides Sub UpdateAllData(ByVal index As Integer)
            Dim CurData As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
            Dim TD As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
            If Not TD Is Nothing Then
                m_TrendCtrl.AddValues(TD.TimeStamp, _
                                      New Double() {System.Math.Sqrt(TD.AnalysisData.MaximumPeakAmplitude) * TD.FullConfiguration.AmplitudeScalingFactor})
            End If
        End Sub

        Public Overrides Sub UpdateAllDataBegin()
            m_TrendCtrl.Clear()
        End Sub

        Public Overrides Sub UpdateAllDataEnd()
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = "%"
            m_TrendCtrl.YAxisText = "[%]"
        End Sub

        ''' <summary>
        ''' Live counterpart of UpdateAllData, using the same amplitude formula on the newest
        ''' record.
        ''' </summary>
        Public Overrides Sub UpdateRecordingData()
            m_TrendCtrl.ResetPositionCursor()
            If Not m_StorageManager.GetLatestData Is Nothing Then
                Dim TD As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
                m_TrendCtrl.AddValues(TD.TimeStamp, _
                                      New Double() {System.Math.Sqrt(TD.AnalysisData.MaximumPeakAmplitude) * TD.FullConfiguration.AmplitudeScalingFactor})
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = "%"
                m_TrendCtrl.YAxisText = "[%]"
            End If
            m_TrendCtrl.SetScrollbarToLastValue()
        End Sub

        ''' <summary>
        ''' Same rebuild rule as the base UpdateToSpecialData: clear on index -1, otherwise reload
        ''' from index 0 when the store has more records than the chart has points. The values use
        ''' the amplitude formula.
        ''' </summary>
        Public Overrides Sub UpdateToSpecialData()
            If m_StorageManager.GetCurrentIndex = -1 Then
                m_TrendCtrl.Clear()
                Return
            End If
            If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                Dim TD As CTrendData
                m_TrendCtrl.Clear()
                For i = 0 To m_StorageManager.GetLatestDataIndex
                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                        TD = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                        If Not TD Is Nothing Then
                            m_TrendCtrl.AddValues(TD.TimeStamp, _
                                                  New Double() {System.Math.Sqrt(TD.AnalysisData.MaximumPeakAmplitude) * TD.FullConfiguration.AmplitudeScalingFactor})
                            ' A False result ends the method early, before scaling and the cursor
                            ' update.
                            If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                        End If
                    End If
                Next
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = "%"
                m_TrendCtrl.YAxisText = "[%]"
            End If
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        End Sub

        Public Overrides Sub UpdateToNextData()
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        End Sub

        Public Overrides Sub UpdateToPreviousData()
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        End Sub

        ''' <summary>
        ''' This graph starts hidden, while the base loop-current graph starts shown.
        ''' </summary>
        Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Plots converter and sensor temperature as two series. Each record's values are converted
    ''' into a single target unit, taken from the latest or the selected record. Whenever that unit
    ''' changes, the chart is rebuilt.
    ''' </summary>
    Public Class CTemperature
        Inherits CLoopCurrent

        Private Const TEMPERATURE As String = "Trend.Temperature"
        ''' <summary>
        ''' Redeclared because the base constant of the same name is Private and not visible here.
        ''' </summary>
        Private Const NAME_GROUP As String = "Trend.GroupNameTrendGraphs"
        Private Const CONVERTER_TEMPERATURE As String = "Trends.ConverterTemperature"
        Private Const SENSOR_TEMPERATURE As String = "Trends.SensorTemperature"

        ''' <summary>
        ''' Series names, later replaced by translations in SetLanguage.
        ''' </summary>
        Private m_ConverterTemperature As String = "Converter Temperature"
        Private m_SensorTemperature As String = "Sensor Temperature"

        ''' <summary>
        ''' Unit text of the points now on the chart. Comparing it with a record's unit decides
        ''' between appending a point and rebuilding the chart.
        ''' </summary>
        Private m_LastTemperatureUnit As String = "°C"

        Protected Overrides Sub MyInitialize()
            m_ControlName = "Temperature"
            ' These assignments are needed because this method runs inside the base constructor,
            ' before this class's field initializers; without them the series names would be
            ' Nothing.
            m_ConverterTemperature = "Converter Temperature"
            m_SensorTemperature = "Sensor Temperature"

            ' Index 0 is converter temperature and index 1 is sensor temperature. AddValues
            ' arrays, SetConfig series indices and SetTrendNames all rely on this order.
            Dim TrendInfos(1) As CTrendCurve.TrendInfo
            TrendInfos(0) = New CTrendCurve.TrendInfo
            TrendInfos(0).Name = m_ConverterTemperature
            TrendInfos(0).Color = Color.Orange
            TrendInfos(0).Unit = ""

            TrendInfos(1) = New CTrendCurve.TrendInfo
            TrendInfos(1).Name = m_SensorTemperature
            TrendInfos(1).Color = Color.Red
            TrendInfos(1).Unit = ""

            m_TrendCtrl = New CTrendCurve(TrendInfos)
            Me.Controls.Add(m_TrendCtrl)
            m_TrendCtrl.Dock = DockStyle.Fill
            m_TrendCtrl.UnitText = ""
            m_TrendCtrl.YAxisText = ""
        End Sub

        ''' <summary>
        ''' Series 0 takes the converter colour and series 1 the sensor colour, for both line and
        ''' marks.
        ''' </summary>
        Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CLoopCurrentConficCtrl)
            m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
            m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
            m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.ConverterTemperatureColor
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.ConverterTemperatureColor
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(1).LineStyle.Color = a_TrendConfigCtrl.SensorTemperatureColor
            m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(1).SymbolStyle.Color = a_TrendConfigCtrl.SensorTemperatureColor
        End Sub

        Public Overrides ReadOnly Property ConfigControl() As UserControl
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigControlName() As String
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
            ' Does not call the base, so the configuration name and panel language are not set
            ' here.
            m_GroupName = a_Translator.GetEntry(NAME_GROUP)
            m_ControlName = a_Translator.GetEntry(TEMPERATURE)
            m_ConverterTemperature = a_Translator.GetEntry(CONVERTER_TEMPERATURE)
            m_SensorTemperature = a_Translator.GetEntry(SENSOR_TEMPERATURE)
            m_TrendCtrl.YAxisText = "[UNIT]"
            ' Names are passed in series order: converter first, then sensor.
            m_TrendCtrl.SetTrendNames(New String() {m_ConverterTemperature, m_SensorTemperature})
        End Sub

        Public Overrides Sub UpdateAllData(ByVal index As Integer)
            ' The target unit comes from the latest record's length unit. GetLatestData must
            ' therefore return a CTrendData here, even when the record at the index is missing.
            Dim currunit As String = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(CType(m_StorageManager.GetLatestData, CTrendData).FullConfiguration.LengthUnitCodeAndClass)
            Dim TD As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
            If Not TD Is Nothing Then
                ' Each record is converted from the unit derived from its own length unit into the
                ' target unit, so a history with mixed units is drawn on one scale.
                m_TrendCtrl.AddValues(TD.TimeStamp, _
                                      New Double() {UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass), currunit, TD.MeasurementValues.ConverterTemperature),
                                       UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass), currunit, TD.MeasurementValues.SensorTemperature)})
            End If
        End Sub

        Public Overrides Sub UpdateAllDataBegin()
            m_TrendCtrl.Clear()
        End Sub

        Public Overrides Sub UpdateAllDataEnd()
            ' With no latest record, the chart keeps its points but gets no scaling or unit
            ' update.
            Dim latestdata As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
            If Not latestdata Is Nothing Then
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(latestdata.FullConfiguration.LengthUnitCodeAndClass)
                m_TrendCtrl.YAxisText = "[UNIT]"
                ' Records the unit now shown, so that UpdateRecordingData can detect a change.
                m_LastTemperatureUnit = m_TrendCtrl.UnitText
            End If
        End Sub

        Public Overrides Sub UpdateRecordingData()
            m_TrendCtrl.ResetPositionCursor()
            If Not m_StorageManager.GetLatestData Is Nothing Then
                Dim TD As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
                Dim currunit As String = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass)
                ' Unchanged unit: the newest values are appended as they are, since they are
                ' already in the shown unit. A changed unit, for example from °C to the unit of a
                ' record whose length unit is imperial, clears the chart and redraws every stored
                ' record converted into the new unit.
                If currunit = m_LastTemperatureUnit Then
                    m_TrendCtrl.AddValues(TD.TimeStamp, _
                                          New Double() {TD.MeasurementValues.ConverterTemperature, TD.MeasurementValues.SensorTemperature})
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                Else
                    m_TrendCtrl.Clear()
                    Dim TD2 As CTrendData
                    If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                        For i = 0 To m_StorageManager.GetLatestDataIndex
                            If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                TD2 = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                                m_TrendCtrl.AddValues(TD2.TimeStamp, _
                                                        New Double() {UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD2.FullConfiguration.LengthUnitCodeAndClass), currunit, TD2.MeasurementValues.ConverterTemperature),
                                                          UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD2.FullConfiguration.LengthUnitCodeAndClass), currunit, TD2.MeasurementValues.SensorTemperature)})
                            End If
                        Next
                        Dim LatestTD As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
                        m_TrendCtrl.SetScale()
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(LatestTD.FullConfiguration.LengthUnitCodeAndClass)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                End If
                ' The new unit is stored in both branches, so the next record is compared against
                ' it.
                m_LastTemperatureUnit = currunit
            End If

            m_TrendCtrl.SetScrollbarToLastValue()
        End Sub

        ''' <summary>
        ''' The target unit comes from the selected record (current index), not from the latest one.
        ''' If the selected record is Nothing, the method does nothing: the chart, the cursor and
        ''' the stored unit stay as they are.
        ''' </summary>
        Public Overrides Sub UpdateToSpecialData()
            If m_StorageManager.GetCurrentIndex = -1 Then
                m_TrendCtrl.Clear()
                Return
            End If

            Dim currunit As String
            If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
                currunit = UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).FullConfiguration.LengthUnitCodeAndClass)


                ' A unit change clears the chart, so the point count drops below the record count
                ' and the rebuild below is forced.
                If m_LastTemperatureUnit <> currunit Then
                    m_TrendCtrl.Clear()
                End If
                ' Without a unit change, the rebuild happens only when the store holds more
                ' records than the chart has points. Otherwise only the cursor moves.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    Dim TD As CTrendData
                    ' All points are added again from index 0 in the selected record's unit, so
                    ' none keeps another unit and none is plotted twice.
                    m_TrendCtrl.Clear()
                    For i = 0 To m_StorageManager.GetLatestDataIndex

                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                            TD = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                            If Not TD Is Nothing Then
                                m_TrendCtrl.AddValues(TD.TimeStamp, _
                                  New Double() {UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass), currunit, TD.MeasurementValues.ConverterTemperature), _
                                                UnitConversionForTrendControls.ConvertTemperatureUnitDerrivedFromImperialAndMetricLength(UnitConversionForTrendControls.GetTemperatureUnitTextFromLengthUnit(TD.FullConfiguration.LengthUnitCodeAndClass), currunit, TD.MeasurementValues.SensorTemperature)})
                                ' Scale and unit text are updated after each appended point, and
                                ' the unit text is the unit the values were converted into.
                                m_TrendCtrl.AutoScale()
                                m_TrendCtrl.UnitText = currunit
                                m_TrendCtrl.YAxisText = "[UNIT]"
                                ' An early exit here also skips the cursor update and the
                                ' stored-unit update, so the next call compares against the
                                ' previous unit.
                                If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                            End If
                        End If
                    Next


                End If
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
                ' Remembers the unit now shown for the next comparison here and in
                ' UpdateRecordingData.
                m_LastTemperatureUnit = currunit
            End If

        End Sub

        Public Overrides Sub UpdateToNextData()
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        End Sub

        Public Overrides Sub UpdateToPreviousData()
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        End Sub
        ''' <summary>
        ''' Starts hidden, like CMaxPeakAmplitude.
        ''' </summary>
        Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
