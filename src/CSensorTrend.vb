' Shows the sensor value held by a storage manager as a single-series trend curve, converted into
' one length unit and labelled with that unit's text. SetStorageManager must run before
' SetLanguage or any update call, because they read the config control and storage that it
' assigns. Config controls are shared through the static ConfigCtrls collection by storage
' instance ID, so every trend on the same storage sees the same settings. A full redraw runs
' UpdateAllDataBegin, then UpdateAllData for each index, then UpdateAllDataEnd; live recording
' uses UpdateRecordingData, and navigation uses the UpdateTo methods. m_LastLengthUnit carries the
' last drawn unit code between calls, and a different code clears the chart and re-adds samples
' converted to the new unit.
#Region "Imports"
Imports IKS.DTM.PrivateFunctions
Imports DALNOTEC.HART.DTMFunctions.HART7
Imports ProcessValueContainer.Interfaces
Imports TurboDataSet
#End Region

Partial Public Class CSensorTrend
    Inherits System.Windows.Forms.UserControl
    Implements ProcessValueContainer.Interfaces.ITrendControl

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent has to run before MyInitialize, which adds the trend curve to the
    ''' Controls collection that the designer code sets up.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MyInitialize()

    End Sub

#End Region

    ''' <summary>
    ''' Minimal environment, used here only by GetUnitText to look up unit names. Only AppPath,
    ''' Language, PrivateDialogEnabled and UserLevel return real values; every other member returns
    ''' Nothing or an empty string, or does nothing.
    ''' </summary>
    Private Class MyAppEnvironment
        Implements IKS.DTM.PrivateFunctions.IAppEnvironment

        #Region "properties which are never used by this specific trend"

        Public Sub New()
        End Sub

        Public ReadOnly Property ApplicationRemoteControl() As IKS.DTM.PrivateFunctions.IApplicationRemoteControl Implements IKS.DTM.PrivateFunctions.IAppEnvironment.ApplicationRemoteControl
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Directory that holds the executing assembly's file, taken from its Location.
        ''' </summary>
        Public ReadOnly Property AppPath() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.AppPath
            Get
                Return System.IO.Path.GetDirectoryName( _
                         System.Reflection.Assembly.GetExecutingAssembly().Location)
            End Get
        End Property

        Public ReadOnly Property AppropriateGuiLabel() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.AppropriateGuiLabel
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Communication() As IKS.DTM.PrivateFunctions.ICommunication Implements IKS.DTM.PrivateFunctions.IAppEnvironment.Communication
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CurrentAction() As IKS.DTM.PrivateFunctions.TCurrentAction Implements IKS.DTM.PrivateFunctions.IAppEnvironment.CurrentAction
            Get
                Return Nothing
            End Get
        End Property

        Public Function GetConfigValue(ByVal astrKey As String, ByVal aDefaultValue As Object) As Object Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetConfigValue
            Return Nothing
        End Function

        Public Function GetObjectFromToken(ByVal a_strToken As String) As Object Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetObjectFromToken
            Return Nothing
        End Function

        Public Function GetPropertyStore(ByVal a_strName As String, ByVal a_bPersistent As Boolean) As IKS.DTM.PrivateFunctions.IPropertyStore Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetPropertyStore
            Return Nothing
        End Function

        Public ReadOnly Property Language() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.Language
            Get
                ' The language is fixed, so GetUnitText's lookup gets "eng" whatever translator
                ' SetLanguage received.
                Return "eng"
            End Get
        End Property

        Public ReadOnly Property OperationPhase() As IKS.DTM.PrivateFunctions.TOperationPhase Implements IKS.DTM.PrivateFunctions.IAppEnvironment.OperationPhase
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IKS.DTM.PrivateFunctions.IAppEnvironment.PrivateDialogEnabled
            Get
                Return True
            End Get
        End Property

        Public Function ShowMessage(ByVal a_strMessage As String, ByVal a_strCaption As String, ByVal a_buttons As System.Windows.Forms.MessageBoxButtons, ByVal a_Icon As System.Windows.Forms.MessageBoxIcon, ByVal a_defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult Implements IKS.DTM.PrivateFunctions.IAppEnvironment.ShowMessage
            ' No dialog is shown; callers always get DialogResult.None.
            Return Windows.Forms.DialogResult.None

        End Function

        Public ReadOnly Property SystemTag() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.SystemTag
            Get
                Return String.Empty
            End Get
        End Property

        Public Sub TraceMessage(ByVal a_strMessage As String, ByVal a_severity As IKS.DTM.PrivateFunctions.TSeverity) Implements IKS.DTM.PrivateFunctions.IAppEnvironment.TraceMessage
        End Sub

        Public ReadOnly Property UserLevel() As Integer Implements IKS.DTM.PrivateFunctions.IAppEnvironment.UserLevel
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property VersionInformationName() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.VersionInformationName
            Get
                Return String.Empty
            End Get
        End Property

        Public Function GetDictionaryText(ByVal a_strKey As String) As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetDictionaryText
            Return String.Empty
        End Function

        Public Function GetRawTable(ByVal a_strTableName As String) As String(,) Implements IKS.DTM.PrivateFunctions.IAppEnvironment.GetRawTable
            Return Nothing
        End Function

        Public ReadOnly Property UserDataPath() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.UserDataPath
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property AppDataPath() As String Implements IKS.DTM.PrivateFunctions.IAppEnvironment.AppDataPath
            Get
                Return String.Empty
            End Get
        End Property

#End Region

    End Class

#Region "declarations"
    ''' <summary>
    ''' Static, so the entries outlive each control. The key is the storage manager's InstanceID,
    ''' and this class only ever adds entries, never removes them.
    ''' </summary>
    Public Shared ConfigCtrls As New Collection

    'to make this function language independent we always go always the same entries
    Private Const NAME_SENSOR As String = "Trend.SensorValue" 'code as index for translation
    Private Const NAME_CONFIGURATION As String = "Trend.DeviceVariableConfig" 'code as index for translation
    Private Const NAME_GROUP As String = "Trend.GroupNameDeviceVariables" 'code as index for translation

    ''' <summary>
    ''' English defaults, replaced by translated text once SetLanguage runs.
    ''' </summary>
    Protected m_GroupName As String = "Device Variables"

    Protected lbl_ValueNotValid As Label
    Protected m_TrendCtrl As CTrendCurve
    Protected m_StorageManager As IDataManager
    Protected m_ControlName As String = "Sensor Value"


    Private m_ConfigCtrlName As String = "Configuration"
    ''' <summary>
    ''' WithEvents wires ConfigDataChanged to the handler below. Because the instance may be shared,
    ''' a settings change reapplies to every trend holding it.
    ''' </summary>
    Private WithEvents m_ConfigCtrl As CDeviceVariablesConfigCtrl
    Protected m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing
    ''' <summary>
    ''' One-element array: the single sensor series handed to the CTrendCurve constructor.
    ''' </summary>
    Protected Trends(0) As CTrendCurve.TrendInfo
    ''' <summary>
    ''' Starts at -1, so for any other unit code the first comparison in UpdateRecordingData or
    ''' UpdateToSpecialData counts as a unit change, unless UpdateAllDataEnd has already stored a
    ''' code.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1 'need to handle the length unit changed during measurement

#End Region

    ''' <summary>
    ''' Builds the one black series. The unit "m" and the UnitText "none" are placeholders until an
    ''' update sets the real unit text.
    ''' </summary>
    Protected Overridable Sub MyInitialize()

        Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Color.Black
        Trends(0).Unit = "m"
        m_TrendCtrl = New CTrendCurve(Trends)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none" 'don't know yet, needs to be translated too
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

    Protected Function GetUnitText(ByVal a_UnitCode As Integer) As String
        ' A new environment is made on each call; it only serves to supply the fixed language and
        ' paths to CSimulationUnits.
        Dim lAppEnv As IKS.DTM.PrivateFunctions.IAppEnvironment = New MyAppEnvironment
        Dim unitCode As Integer
        ' The unit code packs two bytes: the high byte goes in as the first argument and the low
        ' byte as unitCode. For example, &H0A2F gives 10 and 47.
        unitCode = a_UnitCode And &HFF
        Return CSimulationUnits.GetUnitText((a_UnitCode And &HFF00) >> 8, unitCode, lAppEnv)
    End Function

    ''' <summary>
    ''' Copies the config control's settings onto the chart. Only series 0 is coloured, for both the
    ''' line and the dot symbol, which fits the single entry in Trends.
    ''' </summary>
    Protected Overridable Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.SensorValueColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.SensorValueColor

    End Sub

    
    ''' <summary>
    ''' Nothing until SetStorageManager has picked or created the config control.
    ''' </summary>
    Public Overridable ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ITrendControl.ConfigControl
        Get
            Return m_ConfigCtrl
        End Get
    End Property

    Public Overridable ReadOnly Property ConfigControlName() As String Implements ITrendControl.ConfigControlName
        Get
            Return m_ConfigCtrlName
        End Get
    End Property
    
    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ITrendControl.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property
    
    Public ReadOnly Property ControlName() As String Implements ITrendControl.ControlName
        Get
            Return m_ControlName
        End Get
    End Property
    
    Public Function getMinSize() As System.Drawing.Size Implements ITrendControl.GetMinSize
        Return Me.AutoScrollMinSize
    End Function

    Public Overridable ReadOnly Property GroupName() As String Implements ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' The translator is kept so that UpdateToSpecialData can reapply it after clearing the chart.
    ''' The series name is renamed in the chart itself, and the config control gets the same
    ''' translator, which needs SetStorageManager to have run.
    ''' </summary>
    Public Overridable Overloads Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
        m_Translator = a_Translator
        m_GroupName = a_Translator.GetEntry(NAME_GROUP)
        m_ControlName = a_Translator.GetEntry(NAME_SENSOR)
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
        m_ConfigCtrlName = a_Translator.GetEntry(NAME_CONFIGURATION)
        m_ConfigCtrl.SetLanguage(a_Translator)
    End Sub

    ''' <summary>
    ''' Reuses the config control already registered for this storage instance, or creates and
    ''' registers one, then applies its settings right away so the chart matches it.
    ''' </summary>
    Public Sub SetStorageManager(ByVal myStorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements ITrendControl.SetStorageManager
        m_StorageManager = myStorageManager 'dataStorage
        If ConfigCtrls.Contains(m_StorageManager.InstanceID) Then
            m_ConfigCtrl = ConfigCtrls.Item(m_StorageManager.InstanceID)
        Else
            m_ConfigCtrl = New CDeviceVariablesConfigCtrl
            ConfigCtrls.Add(m_ConfigCtrl, m_StorageManager.InstanceID)
        End If
        SetConfig(m_ConfigCtrl)
    End Sub

    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ITrendControl.ShowConfigControlAtBeginning
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ITrendControl.ShowYourselfAtBeginning
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Adds one sample during a full redraw, converted from its own unit code to the unit of the
    ''' latest sample. For example, if sample 3 was stored in one length unit and the latest in
    ''' another, sample 3 is drawn in the latest one, so the whole rebuilt curve shares one unit.
    ''' </summary>
    Public Overridable Sub UpdateAllData(ByVal index As Integer) Implements ITrendControl.UpdateAllData
        Dim MyTrendDataType As CTrendData

        Dim LastUnitCode As Integer

        ' Callers must only use this while storage holds data, because the latest sample is used
        ' without a Nothing check.
        Dim latestData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
        LastUnitCode = latestData.MeasurementValues.SensorValueUnitCode
        MyTrendDataType = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
        ' An empty slot at this index is skipped and leaves no point.
        If MyTrendDataType Is Nothing Then Return
        ' set all data only if we expect the Storage Manager supplies new values
        m_TrendCtrl.AddValues(MyTrendDataType.TimeStamp, _
            UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(MyTrendDataType.MeasurementValues.SensorValueUnitCode, LastUnitCode, MyTrendDataType.MeasurementValues.SensorValue))

    End Sub

    Private Sub m_ConfigCtrl_ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigCtrl.ConfigDataChanged
        SetConfig(m_ConfigCtrl)
    End Sub

    ''' <summary>
    ''' Starts a full redraw; UpdateAllData calls then refill the chart from index 0.
    ''' </summary>
    Public Overridable Sub UpdateAllDataBegin() Implements ITrendControl.UpdateAllDataBegin
        m_TrendCtrl.Clear()
    End Sub

    ''' <summary>
    ''' Closes a full redraw by rescaling and labelling with the latest sample's unit. It records
    ''' that unit so that later recording updates append without rebuilding while the unit stays the
    ''' same. With no data stored, nothing changes.
    ''' </summary>
    Public Overridable Sub UpdateAllDataEnd() Implements ITrendControl.UpdateAllDataEnd
        Dim lastData As CTrendData
        Dim lastUnitCode As Integer

        lastData = CType(m_StorageManager.GetLatestData, CTrendData)
        If Not lastData Is Nothing Then
            lastUnitCode = lastData.MeasurementValues.SensorValueUnitCode
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = GetUnitText(lastUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
            m_LastLengthUnit = lastUnitCode
        End If

    End Sub

    ''' <summary>
    ''' Called while recording. It appends the newest sample if the unit has not changed, or
    ''' rebuilds in the new unit if it has, and always ends by scrolling to the last value.
    ''' </summary>
    Public Overridable Sub UpdateRecordingData() Implements ITrendControl.UpdateRecordingData
        Dim index As Integer
        m_TrendCtrl.ResetPositionCursor()
        If Not m_StorageManager.GetLatestData Is Nothing Then
            Dim latestData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
            Dim LastUnitCode As Integer
            LastUnitCode = latestData.MeasurementValues.SensorValueUnitCode
            ' Same unit as the points already drawn, so the new value is added as stored, without
            ' conversion.
            If (m_LastLengthUnit = LastUnitCode) Then

                m_TrendCtrl.AddValues(latestData.TimeStamp, _
                    latestData.MeasurementValues.SensorValue)
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = GetUnitText(latestData.MeasurementValues.SensorValueUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"

            Else
                ' The unit changed, so the old points in the former unit are dropped.
                m_TrendCtrl.Clear()
                ' Compares the number of stored samples with the chart's point count; for example,
                ' latest index 4 means 5 samples. Every sample from 0 to 4 is then re-added,
                ' converted to the new unit.
                If (m_StorageManager.GetLatestDataIndex + 1) > (m_TrendCtrl.Count) Then
                    'If the length unit changed reinitialize the trend control with the old data's and the current length unit
                    For index = 0 To m_StorageManager.GetLatestDataIndex
                        If Not m_StorageManager.GetDataByIndex(index) Is Nothing Then
                            Dim MyTrendDataType As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
                            m_TrendCtrl.AddValues(MyTrendDataType.TimeStamp, _
                                UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(MyTrendDataType.MeasurementValues.SensorValueUnitCode, LastUnitCode, MyTrendDataType.MeasurementValues.SensorValue))
                        End If
                    Next
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(LastUnitCode)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If

            End If
            ' Recorded in every case, so the next call only rebuilds if the unit changes again.
            m_LastLengthUnit = latestData.MeasurementValues.SensorValueUnitCode
        End If
        ' Runs even when storage is empty.
        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    ''' <summary>
    ''' Adds no data; it only moves the cursor to the index the storage manager now reports as
    ''' current. UpdateToPreviousData does the same.
    ''' </summary>
    Public Overridable Sub UpdateToNextData() Implements ITrendControl.UpdateToNextData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    Public Overridable Sub UpdateToPreviousData() Implements ITrendControl.UpdateToPreviousData
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    ''' <summary>
    ''' Shows the sample the storage manager has selected. It adds any stored samples the chart
    ''' lacks, converted to the selected sample's unit, and places the cursor on that sample.
    ''' </summary>
    Public Overridable Sub UpdateToSpecialData() Implements ITrendControl.UpdateToSpecialData
        Dim LastUnitCode As Integer

        ' A current index of -1 means no selection. The chart is emptied, and SetLanguage restores
        ' the series name and axis text if a translator is known.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()
            If Not m_Translator Is Nothing Then SetLanguage(m_Translator)
            Exit Sub
        End If
        ' If the selected slot is empty, nothing changes: not the chart, not the cursor, and not
        ' m_LastLengthUnit.
        If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
            LastUnitCode = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).MeasurementValues.SensorValueUnitCode
            ' Points already on the chart are kept while their unit matches; otherwise the chart is
            ' cleared. Only indices from Count up to the latest index are added, converted to the
            ' unit of the selected sample.
            If m_LastLengthUnit <> LastUnitCode Then
                m_TrendCtrl.Clear()
                If Not m_Translator Is Nothing Then SetLanguage(m_Translator)
            End If
            If (m_StorageManager.GetLatestDataIndex + 1) > (m_TrendCtrl.Count) Then
                'If the length unit changed reinitialize the trend control with the old data's and the current length unit
                Dim i As Integer
                ' Starts at the chart's current count. For example, with 3 points drawn and latest
                ' index 5, only indices 3, 4 and 5 are added; after a Clear, all of them are.
                For i = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex
                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                        Dim MyTrendDataType As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                        If (Not MyTrendDataType Is Nothing) Then
                            m_TrendCtrl.AddValues(MyTrendDataType.TimeStamp, _
                            UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(MyTrendDataType.MeasurementValues.SensorValueUnitCode, LastUnitCode, MyTrendDataType.MeasurementValues.SensorValue))
                            ' DoEvents lets other UI events, including further update calls, run
                            ' inside this loop. A call that changed the chart meanwhile has left
                            ' it in its own state, which is kept.
                            If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                        End If
                    End If
                Next
                ' Scale and unit text are only refreshed when points were added in this pass.
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = GetUnitText(LastUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"

            End If
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
            ' Stored only when the loop finished or nothing needed adding, so an early exit from
            ' the loop leaves the previous unit in place.
            m_LastLengthUnit = LastUnitCode

        End If

    End Sub

End Class
