' Three trend views, for distance, linear level and level, each plot one measured length series
' over time in a CTrendCurve that is filled from the storage manager's CTrendData records. A full
' reload runs UpdateAllDataBegin to clear the curve, UpdateAllData once per stored index, then
' UpdateAllDataEnd to scale and label it. Live recording calls UpdateRecordingData for each new
' record, and navigation calls UpdateToSpecialData, UpdateToNextData or UpdateToPreviousData to
' move the position cursor. All plotted points share one unit code, which m_LastLengthUnit
' remembers, so a change of unit clears the curve and replots every record. CLevelLinValue also
' swaps the curve for a red notice label when the latest record's configuration does not qualify.
Option Explicit On 

Imports JALDETO.GUI
Imports CAnsiCFormatter

#Region " CDistanceValue "
''' <summary>
''' Trend for Distance.
''' </summary>
Public Class CDistanceValue
    Inherits CSensorTrend

    '=========================================================================
#Region " Constants "
    ''' <summary>
    ''' Key looked up in the translator by SetLanguage to get the displayed series name.
    ''' </summary>
    Private Const NAME_DISTANCE_VALUE As String = "Trend.Distance"
#End Region
    '=========================================================================

    '=========================================================================
#Region " Attribute "
    ''' <summary>
    ''' Unit code the points on the curve are currently expressed in. It starts at -1, so the first
    ''' live update never takes the same-unit branch and always rebuilds the curve from storage.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1
#End Region
    '=========================================================================

    '=========================================================================
#Region " Standard Functions "

#Region " Standard Initializtation "
    ''' <summary>
    ''' Standard initialization.
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        ' Trends(0) must be filled before the curve is constructed, because the CTrendCurve
        ' constructor receives the Trends array that describes its series.
        m_ControlName = "Distance"
        Me.Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Drawing.Color.Black
        Trends(0).Unit = "m"

        ' The curve is docked to fill this control, so it resizes with the view.
        m_TrendCtrl = New CTrendCurve(Me.Trends)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' "none" stays as the unit text until the first refresh with data replaces it with the
        ' text for a real unit code.
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub
#End Region

#Region " Set Config "
    ''' <summary>
    ''' Set color.
    ''' </summary>
    ''' <param name="a_TrendConfigCtrl">The control which holds the settings.</param>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        ' Copies the display settings from the settings control, then gives the line and the point
        ' symbols of series 0 the same distance colour; series 0 is the one curve set up in
        ' MyInitialize.
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues()
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.DistanceColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.DistanceColor
    End Sub
#End Region

#Region " ConfigControl "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " ConfigControl Name "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' This is the text of the tab in ConfigCtrl
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " Set Language "
    ''' <summary>
    ''' Sets language translated by a_Translator.
    ''' </summary>
    ''' <param name="a_Translator">The language translator.</param>
    Public Overrides Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        ' The translated name replaces the initial untranslated name and is pushed to the curve as
        ' the single series name. The axis text is reset to the same placeholder that every
        ' refresh writes.
        m_ControlName = a_Translator.GetEntry(NAME_DISTANCE_VALUE)
        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub
#End Region

#Region " Update All Data "
    ''' <summary>
    ''' Adds the record at index as one point. It is meant to be called for each index between
    ''' UpdateAllDataBegin and UpdateAllDataEnd, and the points stay in the order of those calls.
    ''' </summary>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        Dim targetUnit As Integer
        Dim trendData As CTrendData

        ' The target unit is taken from the latest record, so the latest record has to exist when
        ' this runs; it also matches the unit UpdateAllDataEnd writes to the axis.
        targetUnit = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.DistanceUnitCode
        trendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
        ' A gap in storage adds no point, so that index is simply missing from the curve.
        If trendData Is Nothing Then Return

        ' The stored value is converted from its own unit code to the target. For example, with
        ' records in units A, A and B and latest unit B, all three points are plotted in B.
        m_TrendCtrl.AddValues(trendData.TimeStamp, _
                              New Double() _
                              {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                              (trendData.MeasurementValues.DistanceUnitCode, targetUnit, trendData.MeasurementValues.DistanceValue)})
    End Sub
#End Region

#Region " Update All Data Begin "
    Public Overrides Sub UpdateAllDataBegin()
        ' Empties the curve so the following UpdateAllData calls rebuild it from scratch.
        m_TrendCtrl.Clear()
    End Sub
#End Region

#Region " Update All Data End "
    Public Overrides Sub UpdateAllDataEnd()
        ' Finishes a full reload by scaling the curve and labelling it with the latest record's
        ' unit, the same unit UpdateAllData converted to.
        Dim trendStartData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)

        ' With no latest record nothing is scaled, and m_LastLengthUnit keeps its previous value.
        If Not trendStartData Is Nothing Then
            Dim targetUnit As Integer
            targetUnit = trendStartData.MeasurementValues.DistanceUnitCode

            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = GetUnitText(targetUnit)
            m_TrendCtrl.YAxisText = "[UNIT]"
            ' Recording the unit lets the next UpdateRecordingData append directly, without a
            ' rebuild, while the unit stays the same.
            m_LastLengthUnit = targetUnit
        End If
    End Sub
#End Region

#Region " Update Recording Data "
    ''' <summary>
    ''' Adds the newest record during recording. Each call adds one point for the latest record, so
    ''' the curve keeps pace with storage only if this runs once per new record; a unit change
    ''' instead replots everything.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()
        Dim trendData As CTrendData
        Dim targetUnit As Integer

        ' While recording, the navigation cursor is cleared so only the growing curve is shown.
        m_TrendCtrl.ResetPositionCursor()

        If Not m_StorageManager.GetLatestData Is Nothing Then
            trendData = CType(m_StorageManager.GetLatestData, CTrendData)

            targetUnit = trendData.MeasurementValues.DistanceUnitCode

            ' Same unit as the plotted points: the new value can be appended as it is, with no
            ' conversion.
            If m_LastLengthUnit = targetUnit Then
                m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {trendData.MeasurementValues.DistanceValue})
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = GetUnitText(trendData.MeasurementValues.DistanceUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"
            Else
                ' The unit changed (or this is the first record seen): the old points are in the
                ' wrong unit, so the curve is emptied and refilled from index 0.
                m_TrendCtrl.Clear()
                ' Replots only when storage holds more records than the curve holds points. For
                ' example, latest index 9 means 10 records, so it refills if the curve reports
                ' fewer than 10.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    ' Indices 0 through the latest index are walked inclusively, converting each
                    ' record from its own unit to the latest record's unit.
                    For index As Integer = 0 To m_StorageManager.GetLatestDataIndex()
                        If Not m_StorageManager.GetDataByIndex(index) Is Nothing Then
                            Dim indexData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)

                            m_TrendCtrl.AddValues(indexData.TimeStamp, New Double() _
                                                  {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                                                  (indexData.MeasurementValues.DistanceUnitCode, targetUnit, indexData.MeasurementValues.DistanceValue)})
                        End If
                    Next

                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
            End If
            ' Remembers the latest unit even when the replot was skipped, so the next record in
            ' that unit is appended directly.
            m_LastLengthUnit = trendData.MeasurementValues.DistanceUnitCode
        End If
        ' Keeps the newest point in view after every live update, including when no latest record
        ' exists.
        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub
#End Region

#Region " Update To Special Data "
    ''' <summary>
    ''' Shows the record selected by the storage manager's current index. The curve is brought up to
    ''' date in that record's unit, and then the position cursor is placed on it.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()
        Dim targetUnit As Integer
        Dim trendData As CTrendData

        ' A current index of -1 means nothing is selected: the curve is emptied instead of being
        ' positioned.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()

            ' Reapplies the translated series name to the emptied curve, but only once a
            ' translator has been stored in m_Translator.
            If Not (m_Translator Is Nothing) Then
                Me.SetLanguage(m_Translator)
            End If
        Else
            ' If the selected record is missing, nothing changes, including the cursor and
            ' m_LastLengthUnit.
            If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
                targetUnit = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).MeasurementValues.DistanceUnitCode
                ' Points plotted in another unit are removed, so all records are added again in this unit.
                If m_LastLengthUnit <> targetUnit Then
                    m_TrendCtrl.Clear()
                End If
                ' Appends only when storage holds more records than the curve has points. For
                ' example, 7 points and latest index 9 give 10 > 7.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    ' Only records beyond those already on the curve are appended, which
                    ' assumes curve point i belongs to storage index i. Points already plotted
                    ' are in the selected record's unit, so they are not converted again.
                    Dim plottedCount As Integer = m_TrendCtrl.Count
                    ' Continuing the example, indices 7, 8 and 9 are appended and plottedCount
                    ' rises from 7 to 10, one step per point actually added.
                    For i As Integer = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex()
                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                            trendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                            If Not trendData Is Nothing Then
                                m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(trendData.MeasurementValues.DistanceUnitCode, targetUnit, trendData.MeasurementValues.DistanceValue)})
                                plottedCount += 1
                                ' Lets pending window messages run between points so the interface
                                ' keeps responding during a long replot; this is why the point
                                ' count is checked right after.
                                Application.DoEvents()
                                ' A handler that changed the curve meanwhile has left it in
                                ' its own state, which is kept.
                                If m_TrendCtrl.Count <> plottedCount Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    ' Scaling and unit text are set only when the loop completes without an early
                    ' exit.
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
                ' The cursor is placed by storage index, so it relies on the curve's point
                ' positions lining up with storage indices.
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

                ' Stored only after a full pass, so an early exit leaves the previous unit
                ' recorded.
                m_LastLengthUnit = targetUnit
            End If
        End If
    End Sub
#End Region

#Region " Update To Next Data "
    Public Overrides Sub UpdateToNextData()
        ' Only the cursor moves; the curve is not changed, so its points stay in whatever unit was
        ' last plotted.
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub
#End Region

#Region " Update To Previous Data "
    Public Overrides Sub UpdateToPreviousData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub
#End Region

#Region " Sensor Trend Data "
    ''' <summary>
    ''' Of the three trends here, only CLevel answers True.
    ''' </summary>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get

    End Property
#End Region

#End Region
    '=========================================================================
End Class
#End Region
'=========================================================================

#Region " CLevelLinVAlue "
''' <summary>
''' Trend for Level Lin.
''' </summary>
Public Class CLevelLinValue
    Inherits CSensorTrend

    '=========================================================================
#Region " Constants "
    ''' <summary>
    ''' Translator key for the series name.
    ''' </summary>
    Private Const NAME_LEVEL_LIN_VALUE As String = "Trend.LevelLin"

    ''' <summary>
    ''' Translator key for the text shown on the notice label when the curve is hidden.
    ''' </summary>
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
#End Region
    '=========================================================================

    '=========================================================================
#Region " Attribute "
    ''' <summary>
    ''' Unit code of the plotted points, starting at -1 so the first valid live update rebuilds the
    ''' curve. It is updated only while the data is valid.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1
#End Region
    '=========================================================================

    '=========================================================================
#Region " Standard Functions "

#Region " Standard Initializtation "
    ''' <summary>
    ''' Standard initialization.
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        ' The notice label is created and added before the curve. SetValidState later decides
        ' which of the two is visible.
        Me.InitializeLabel()

        m_ControlName = "Level"
        Me.Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Drawing.Color.Black
        Trends(0).Unit = "m"

        Me.m_TrendCtrl = New CTrendCurve(Me.Trends)
        Me.Controls.Add(Me.m_TrendCtrl)
        Me.m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub
#End Region

#Region " Set Config "
    ''' <summary>
    ''' Set color.
    ''' </summary>
    ''' <param name="a_TrendConfigCtrl">The control which holds the settings.</param>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        ' Copies the display settings and applies the linear-level colour to both the line and the
        ' symbols of series 0.
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues()
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.LevelLinColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.LevelLinColor
    End Sub
#End Region

#Region " Label "
    ''' <summary>
    ''' Initialize lables
    ''' </summary>
    Protected Sub InitializeLabel()
        ' Builds a fixed-size red-on-white label that stands in for the curve while the data does
        ' not qualify for plotting.
        Me.lbl_ValueNotValid = New Label()
        Me.lbl_ValueNotValid.ForeColor = Drawing.Color.Red
        Me.lbl_ValueNotValid.BackColor = Drawing.Color.White
        Me.lbl_ValueNotValid.AutoSize = False
        ' AutoSize is off so the 150 by 40 size holds whatever the translated text length;
        ' CenterLabel relies on this size.
        Me.lbl_ValueNotValid.Size = New System.Drawing.Size(150, 40)
        Me.lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        Me.lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        ' Centred against the control's size at creation time; HResize recentres it whenever the
        ' control is resized.
        Me.CenterLabel()
        Me.Controls.Add(Me.lbl_ValueNotValid)
    End Sub
#End Region

#Region " Center Label "
    ''' <summary>
    ''' Centers lable.
    ''' </summary>
    Protected Sub CenterLabel()
        ' Offsets the label by half its own size from the control's centre. For example, with a
        ' 400 by 300 control and the 150 by 40 label, the location is (125, 130).
        Me.lbl_ValueNotValid.Location = New Point(CInt(Me.Width / 2 - Me.lbl_ValueNotValid.Width / 2), CInt(Me.Height / 2 - Me.lbl_ValueNotValid.Height / 2))
    End Sub
#End Region

#Region " Set Valid State "
    ''' <summary>
    ''' Resets visibility of label and valid curve.
    ''' </summary>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        ' Exactly one of the curve and the notice label is visible at a time.
        m_TrendCtrl.Visible = a_Valid
        Me.lbl_ValueNotValid.Visible = Not a_Valid
    End Sub
#End Region

#Region " Is Measured Value Valid "
    ''' <summary>
    ''' Check, if  measured value is valid.
    ''' </summary>
    ''' <param name="a_TrendData">Data that hold measured value of level lin.</param>
    Protected Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        ' Missing data counts as valid, so an empty storage still shows the curve rather than the
        ' notice.
        If a_TrendData Is Nothing Then
            Return True
        End If

        ' Only a ConversionType of 4 in the record's full configuration allows plotting; every
        ' other value shows the notice label instead.
        If a_TrendData.FullConfiguration.ConversionType = 4 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region " ConfigControl "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " ConfigControl Name "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' This is the text of the tab in ConfigCtrl
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " Set Language "
    ''' <summary>
    ''' Sets language translated by a_Translator.
    ''' </summary>
    ''' <param name="a_Translator">The language translator.</param>
    Public Overrides Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        ' Sets the notice text as well as the series name, since this view also owns the label.
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
        m_ControlName = a_Translator.GetEntry(NAME_LEVEL_LIN_VALUE)
        m_TrendCtrl.YAxisText = "[UNIT]"
        Me.m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub
#End Region

#Region " Update All Data "
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        ' Validity is judged on the latest record, not on the record at index, so a full reload
        ' plots all records or none.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Dim targetUnit As Integer
            Dim trendData As CTrendData

            ' As in the distance trend, points are converted to the latest record's unit, and that
            ' latest record has to exist here.
            targetUnit = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.LevelLinUnitCode
            trendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
            If trendData Is Nothing Then Return

            Me.m_TrendCtrl.AddValues(trendData.TimeStamp, _
                                  New Double() _
                                  {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                                  (trendData.MeasurementValues.LevelLinUnitCode, targetUnit, trendData.MeasurementValues.LevelLinValue)})
        End If
    End Sub
#End Region

#Region " Update All Data Begin "
    Public Overrides Sub UpdateAllDataBegin()
        Me.m_TrendCtrl.Clear()
        ' Chooses the curve or the notice once for the whole reload, from the latest record.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Me.SetValidState(True)
        Else
            Me.SetValidState(False)
        End If
    End Sub
#End Region

#Region " Update All Data End "
    Public Overrides Sub UpdateAllDataEnd()
        Dim trendStartData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)

        If Not trendStartData Is Nothing Then
            Dim targetUnit As Integer
            targetUnit = trendStartData.MeasurementValues.LevelLinUnitCode

            Me.m_TrendCtrl.SetScale()
            Me.m_TrendCtrl.AutoScale()
            Me.m_TrendCtrl.UnitText = Me.GetUnitText(targetUnit)
            Me.m_TrendCtrl.YAxisText = "[UNIT]"
            ' The scale and unit text are still set, but the unit is remembered only for valid
            ' data, so live recording after an invalid reload starts with a rebuild.
            If Me.IsMeasuredValueValid(trendStartData) Then m_LastLengthUnit = targetUnit
        End If
    End Sub
#End Region

#Region " Update Recording Data "
    Public Overrides Sub UpdateRecordingData()
        ' Each live update re-checks the latest record, so the view can switch between curve and
        ' notice while recording.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Me.SetValidState(True)

            Dim trendData As CTrendData
            Dim targetUnit As Integer

            m_TrendCtrl.ResetPositionCursor()

            If Not m_StorageManager.GetLatestData Is Nothing Then
                trendData = CType(m_StorageManager.GetLatestData, CTrendData)

                targetUnit = trendData.MeasurementValues.LevelLinUnitCode

                If m_LastLengthUnit = targetUnit Then
                    m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {trendData.MeasurementValues.LevelLinValue})
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(trendData.MeasurementValues.LevelLinUnitCode)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                Else
                    m_TrendCtrl.Clear()
                    If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                        For index As Integer = 0 To m_StorageManager.GetLatestDataIndex()
                            If Not m_StorageManager.GetDataByIndex(index) Is Nothing Then
                                Dim indexData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)

                                m_TrendCtrl.AddValues(indexData.TimeStamp, New Double() _
                                                      {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                                                      (indexData.MeasurementValues.LevelLinUnitCode, targetUnit, indexData.MeasurementValues.LevelLinValue)})
                            End If
                        Next

                        m_TrendCtrl.SetScale()
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                End If
                m_LastLengthUnit = trendData.MeasurementValues.LevelLinUnitCode
            End If
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            ' Only visibility changes: the points and m_LastLengthUnit are kept, ready for when
            ' valid data returns.
            Me.SetValidState(False)
        End If
    End Sub
#End Region

#Region " Update To Special Data "
    Public Overrides Sub UpdateToSpecialData()
        ' Navigation is also gated on the latest record, not on the selected one.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Me.SetValidState(True)

            Dim targetUnit As Integer
            Dim trendData As CTrendData

            ' Nothing is selected: the curve is cleared and the names are re-translated.
            If m_StorageManager.GetCurrentIndex = -1 Then
                m_TrendCtrl.Clear()

                If Not (m_Translator Is Nothing) Then
                    Me.SetLanguage(m_Translator)
                End If
            Else
                If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
                    targetUnit = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).MeasurementValues.LevelLinUnitCode
                    ' Points plotted in another unit are removed, so all records are added again in this unit.
                    If m_LastLengthUnit <> targetUnit Then
                        m_TrendCtrl.Clear()
                    End If
                    ' Appends only the records past the curve's point count; for example, 4 points
                    ' and latest index 5 append indices 4 and 5.
                    If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                        ' Appends only the records not yet plotted; earlier points are already in
                        ' this unit.
                        Dim plottedCount As Integer = m_TrendCtrl.Count
                        ' The loop starts at the current point count, so points already plotted
                        ' are reused rather than added twice.
                        For i As Integer = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex()
                            If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                trendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                                If Not trendData Is Nothing Then
                                    m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(trendData.MeasurementValues.LevelLinUnitCode, targetUnit, trendData.MeasurementValues.LevelLinValue)})
                                    plottedCount += 1
                                    Application.DoEvents()
                                    ' A handler that changed the curve meanwhile has left it in
                                    ' its own state, which is kept.
                                    If m_TrendCtrl.Count <> plottedCount Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next

                        m_TrendCtrl.SetScale()
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                    ' The cursor is set by storage index on the curve that has just been
                    ' completed.
                    m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

                    m_LastLengthUnit = targetUnit
                End If
            End If
        Else
            ' Invalid data hides the curve and leaves its contents and cursor as they were.
            Me.SetValidState(False)
        End If
    End Sub
#End Region

#Region " Update To Next Data "
    Public Overrides Sub UpdateToNextData()
        ' Toggles the curve or the notice first, then moves the cursor only when the curve is
        ' shown.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Me.SetValidState(True)

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            Me.SetValidState(False)
        End If
    End Sub
#End Region

#Region " Update To Previous Data "
    Public Overrides Sub UpdateToPreviousData()
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) = True Then
            Me.SetValidState(True)

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            Me.SetValidState(False)
        End If
    End Sub
#End Region

#Region " Sensor Trend Data "
    ''' <summary>
    ''' Returns a fixed False, like the distance trend.
    ''' </summary>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region " Resize "
    ''' <summary>
    ''' Centers label when form is resized.
    ''' </summary>
    ''' <param name="sender">Sender of event.</param>
    ''' <param name="e">Standard eventargs.</param>
    Private Sub HResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the notice label centred as the view changes size.
        Me.CenterLabel()
    End Sub
#End Region

#End Region
    '=========================================================================
End Class
#End Region
'=========================================================================

#Region " CLevel "
''' <summary>
''' Trend for level.
''' </summary>
Public Class CLevel
    Inherits CSensorTrend

    '=========================================================================
#Region " Constants "
    ''' <summary>
    ''' Translator key for the level series name.
    ''' </summary>
    Private Const NAME_LEVEL As String = "Trend.Level"
#End Region
    '=========================================================================

    '=========================================================================
#Region " Attribute "
    ''' <summary>
    ''' Unit code of the plotted level points. It starts at -1, so the first live update always
    ''' rebuilds from storage.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1

#End Region
    '=========================================================================

    '=========================================================================
#Region " Standard Functions "

#Region " Standard Initializtation "
    ''' <summary>
    ''' Standard initialization.
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        ' Fills the single series description before the curve is built from it; "m" is only the
        ' initial unit entry.
        m_ControlName = "Level"
        Me.Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Drawing.Color.Black
        Trends(0).Unit = "m"

        Me.m_TrendCtrl = New CTrendCurve(Me.Trends)
        Me.Controls.Add(Me.m_TrendCtrl)
        Me.m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub
#End Region

#Region " Set Config "
    ''' <summary>
    ''' Set color.
    ''' </summary>
    ''' <param name="a_TrendConfigCtrl">The control which holds the settings.</param>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        ' Copies the display settings and gives both line and symbols of series 0 the level
        ' colour.
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues()
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.LevelColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.LevelColor
    End Sub
#End Region

#Region " ConfigControl "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " ConfigControl Name "
    ''' <summary>
    ''' Storage of trend is deactivated.
    ''' This is the text of the tab in ConfigCtrl
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region " Set Language "
    ''' <summary>
    ''' Sets language translated by a_Translator.
    ''' </summary>
    ''' <param name="a_Translator">The language translator.</param>
    Public Overrides Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        ' Replaces the untranslated name with the translated one and resets the axis placeholder
        ' text.
        m_ControlName = a_Translator.GetEntry(NAME_LEVEL)
        m_TrendCtrl.YAxisText = "[UNIT]"
        Me.m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub
#End Region

#Region " Update All Data "
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        Dim targetUnit As Integer
        Dim trendData As CTrendData

        ' Converts every point to the latest record's unit. The latest record must exist; a
        ' missing record at index is skipped.
        targetUnit = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.LevelUnitCode
        trendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
        If trendData Is Nothing Then Return

        Me.m_TrendCtrl.AddValues(trendData.TimeStamp, _
                              New Double() _
                              {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                              (trendData.MeasurementValues.LevelUnitCode, targetUnit, trendData.MeasurementValues.LevelValue)})
    End Sub
#End Region

#Region " Update All Data Begin "
    Public Overrides Sub UpdateAllDataBegin()
        ' Clears the curve ahead of the per-index UpdateAllData calls.
        Me.m_TrendCtrl.Clear()
    End Sub
#End Region

#Region " Update All Data End "
    Public Overrides Sub UpdateAllDataEnd()
        ' Labels the reloaded curve with the latest record's unit, the unit UpdateAllData
        ' converted every point to.
        Dim trendStartData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)

        If Not trendStartData Is Nothing Then
            Dim targetUnit As Integer
            targetUnit = trendStartData.MeasurementValues.LevelUnitCode

            Me.m_TrendCtrl.SetScale()
            Me.m_TrendCtrl.AutoScale()
            Me.m_TrendCtrl.UnitText = Me.GetUnitText(targetUnit)
            Me.m_TrendCtrl.YAxisText = "[UNIT]"
            ' Lets the next live update append directly while the unit is unchanged.
            m_LastLengthUnit = targetUnit
        End If
    End Sub
#End Region

#Region " Update Recording Data "
    Public Overrides Sub UpdateRecordingData()
        Dim trendData As CTrendData
        Dim targetUnit As Integer

        ' Live mode drops the navigation cursor.
        m_TrendCtrl.ResetPositionCursor()

        If Not m_StorageManager.GetLatestData Is Nothing Then
            trendData = CType(m_StorageManager.GetLatestData, CTrendData)

            targetUnit = trendData.MeasurementValues.LevelUnitCode

            ' Unit unchanged since the last plot: the raw level value is appended without
            ' conversion.
            If m_LastLengthUnit = targetUnit Then
                m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {trendData.MeasurementValues.LevelValue})
                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = GetUnitText(trendData.MeasurementValues.LevelUnitCode)
                m_TrendCtrl.YAxisText = "[UNIT]"
            Else
                m_TrendCtrl.Clear()
                ' After the clear, the curve is refilled only if storage holds more records than
                ' the curve reports points.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    For index As Integer = 0 To m_StorageManager.GetLatestDataIndex()
                        If Not m_StorageManager.GetDataByIndex(index) Is Nothing Then
                            Dim indexData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)


                            ' Records that fail the conversion to CTrendData give Nothing here and
                            ' are skipped, leaving no point for that index.
                            If Not indexData Is Nothing Then
                                m_TrendCtrl.AddValues(indexData.TimeStamp, New Double() _
                                                      {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit _
                                                      (indexData.MeasurementValues.LevelUnitCode, targetUnit, indexData.MeasurementValues.LevelValue)})
                            End If
                        End If
                    Next

                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
            End If
            ' The latest unit is kept whether or not a rebuild happened.
            m_LastLengthUnit = trendData.MeasurementValues.LevelUnitCode
        End If
        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub
#End Region

#Region " Update To Special Data "
    ''' <summary>
    ''' Positions the view on the selected record, first replotting every point in that record's
    ''' unit if it differs from the plotted one.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()
        Dim targetUnit As Integer
        Dim trendData As CTrendData

        ' -1 means no selection: the curve is emptied and the translated name is restored if a
        ' translator is set.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()

            If Not (m_Translator Is Nothing) Then
                Me.SetLanguage(m_Translator)
            End If
        Else
            If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
                targetUnit = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).MeasurementValues.LevelUnitCode
                ' Points plotted in another unit are removed, so all records are added again in this unit.
                If m_LastLengthUnit <> targetUnit Then
                    m_TrendCtrl.Clear()
                End If
                ' When the curve already holds a point for every record, only the cursor and unit
                ' bookkeeping below run.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    ' Appends only records past the current point count, and points already on
                    ' the curve are already in this unit.
                    Dim plottedCount As Integer = m_TrendCtrl.Count
                    ' Unlike the other two trends, this loop has no second check for Nothing after
                    ' the conversion to CTrendData.
                    For i As Integer = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex()
                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                            trendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                            m_TrendCtrl.AddValues(trendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(trendData.MeasurementValues.LevelUnitCode, targetUnit, trendData.MeasurementValues.LevelValue)})
                            plottedCount += 1
                            Application.DoEvents()
                            ' A handler that changed the curve meanwhile has left it in its own
                            ' state, which is kept.
                            If m_TrendCtrl.Count <> plottedCount Then
                                Exit Sub
                            End If
                        End If
                    Next

                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(targetUnit)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
                ' Moves the cursor to the selected storage index on the curve.
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

                m_LastLengthUnit = targetUnit
            End If
        End If
    End Sub
#End Region

#Region " Update To Next Data "
    Public Overrides Sub UpdateToNextData()
        ' Stepping forward only moves the cursor to the new current index.
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub
#End Region

#Region " Update To Previous Data "
    Public Overrides Sub UpdateToPreviousData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub
#End Region

#Region " Sensor Trend Data "
    ''' <summary>
    ''' Answers True; this is the only one of the three trends here that does.
    ''' </summary>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#End Region
    '=========================================================================
End Class
#End Region
'=========================================================================
