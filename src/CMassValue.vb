' Shows the stored mass measurements as one trend curve, or a red "value not available" label in
' its place when the latest record's configuration does not have ConversionType 6. Every plotted
' point is converted to the mass unit of the latest stored record, and m_LastMassUnit remembers
' which unit the curve is currently drawn in. UpdateAllDataBegin empties the chart, UpdateAllData
' appends one converted record per index, and UpdateAllDataEnd rescales and stores the unit.
' During recording, UpdateRecordingData either appends the newest value or, after a unit change,
' rebuilds the whole curve. The navigation methods re-check validity and move the position cursor.
Imports DALNOTEC.HART.DTMFunctions
Imports System.Drawing
Imports DTMDevice
Imports JALDETO.GUI
Imports JALDETO.GUI.CJaldetoPrivateGUITranslator

Public Class CMassValue
    Inherits CSensorTrend

    ''' <summary>
    ''' Translation key that SetLanguage looks up for the curve's legend name.
    ''' </summary>
    Private Const NAME_MASS_VALUE As String = "Trend.Mass"

    '######################################################
    ' Translation Strings
    '######################################################

    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"

    ''' <summary>
    ''' Unit code the curve is currently drawn in. The value -1 means no unit has been stored yet,
    ''' so the first UpdateRecordingData call takes the rebuild branch unless a record reports -1 as
    ''' its unit code.
    ''' </summary>
    Private m_LastMassUnit As Integer = -1

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub MyInitialize()

        ' The label is created before the chart, so it is centred against the control's size at
        ' this moment; HResize re-centres it later.
        InitializeLabel()

        m_ControlName = "Mass"

        ' A single trend entry. Its "kg" unit and the "none" unit text stand until
        ' UpdateAllDataEnd or a recording update sets the unit text from stored data.
        Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Color.Black
        Trends(0).Unit = "kg"

        ' The chart is built from the Trends array, so Trends(0) has to be filled before this
        ' line.
        m_TrendCtrl = New CTrendCurve(Trends)
        Me.Controls.Add(m_TrendCtrl)

        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"

    End Sub

    ''' <summary>
    ''' Copies the shared settings onto the chart. The mass colour goes to series 0, the only
    ''' series, for both its line and its point symbols.
    ''' </summary>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)

        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.MassColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.MassColor
    End Sub

    ''' <summary>
    ''' Builds the fixed 150 by 40 red-on-white label that SetValidState shows in place of the
    ''' chart.
    ''' </summary>
    Protected Sub InitializeLabel()
        Me.lbl_ValueNotValid = New Label
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        lbl_ValueNotValid.Size = New System.Drawing.Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        CenterLabel()
        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    ''' <summary>
    ''' The "/" operator yields Doubles here, which are converted to Integers for the Point. For a
    ''' 400 by 300 control, the label lands at (200 - 75, 150 - 20) = (125, 130).
    ''' </summary>
    Protected Sub CenterLabel()
        Me.lbl_ValueNotValid.Location = New Point((Me.Width / 2) - (Me.lbl_ValueNotValid.Width / 2), (Me.Height / 2) - (Me.lbl_ValueNotValid.Height / 2))
    End Sub

    ''' <summary>
    ''' The chart and the label are set from the same flag, so exactly one of them is visible.
    ''' </summary>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)

        m_TrendCtrl.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    ''' <summary>
    ''' Decides from the latest record whether mass can be shown, and only ConversionType 6 counts
    ''' as valid. A missing record returns True, so an empty store shows the empty chart rather than
    ''' the label.
    ''' </summary>
    Protected Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean

        If a_TrendData Is Nothing Then
            Return True
        End If

        If a_TrendData.FullConfiguration.ConversionType = 6 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' This trend exposes no config control or config control name of its own; chart settings come
    ''' in through SetConfig.
    ''' </summary>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property

    '######################################################
    ' SetLanguage
    '######################################################
    Public Overrides Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)

        ' Re-applies the translated texts. The curve name reaches the chart through SetTrendNames,
        ' and the axis text is reset to the same "[UNIT]" placeholder that every update path
        ' assigns.
        Me.lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)

        m_ControlName = a_Translator.GetEntry(NAME_MASS_VALUE)

        m_TrendCtrl.YAxisText = "[UNIT]"

        Dim trendNames As String() = {m_ControlName}
        m_TrendCtrl.SetTrendNames(trendNames)

    End Sub

    ''' <summary>
    ''' Appends the record at index, converted from its own mass unit to the latest record's unit so
    ''' that all points share one axis. Nothing is added when the validity check fails or the slot
    ''' is empty. Scaling and unit text are left to UpdateAllDataEnd.
    ''' </summary>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)

        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then

            Dim latestDataCasted As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
            Dim mLatestMassUnit As Integer = latestDataCasted.MeasurementValues.MassUnitCode

            Dim datatemp As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
            If datatemp Is Nothing Then Return
            Dim convertedMassValue As Double = UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(datatemp.MeasurementValues.MassUnitCode, mLatestMassUnit, datatemp.MeasurementValues.MassValue)

            m_TrendCtrl.AddValues(datatemp.TimeStamp, New Double() {convertedMassValue})

        End If

    End Sub

    ''' <summary>
    ''' Starts a full reload. The chart is cleared first so that the appends from UpdateAllData do
    ''' not pile onto old points; validity then decides between chart and label.
    ''' </summary>
    Public Overrides Sub UpdateAllDataBegin()

        m_TrendCtrl.Clear()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
        Else
            SetValidState(False)
        End If

    End Sub

    ''' <summary>
    ''' Rescales once after all the appends, then stores the latest record's unit, which is the unit
    ''' UpdateAllData converted to. This lets the next UpdateRecordingData append without
    ''' rebuilding. With no records, nothing changes.
    ''' </summary>
    Public Overrides Sub UpdateAllDataEnd()

        Dim latestDataCasted As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

        If Not latestDataCasted Is Nothing Then

            Dim latestMassUnit As Integer = latestDataCasted.MeasurementValues.MassUnitCode

            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = GetUnitText(latestMassUnit)
            m_TrendCtrl.YAxisText = "[UNIT]"
            m_LastMassUnit = latestMassUnit

        End If
    End Sub

    ''' <summary>
    ''' If the latest unit equals m_LastMassUnit, the curve is already in that unit and the newest
    ''' value is appended unconverted. Otherwise the curve is cleared and replotted from index 0
    ''' with every record converted. For example, with the curve in unit A and a record arriving in
    ''' unit B, records 0 through the latest index are redrawn in B and m_LastMassUnit becomes B.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()

        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            ' Recording follows the live end of the data, so any cursor left from browsing is
            ' removed.
            m_TrendCtrl.ResetPositionCursor()
            If Not m_StorageManager.GetLatestData() Is Nothing Then
                Dim latestDataCasted As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)

                Dim latestMassUnit As Integer = latestDataCasted.MeasurementValues.MassUnitCode

                If m_LastMassUnit = latestMassUnit Then
                    'only add the latest value 

                    m_TrendCtrl.AddValues(latestDataCasted.TimeStamp, New Double() {latestDataCasted.MeasurementValues.MassValue})

                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(latestDataCasted.MeasurementValues.MassUnitCode)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                Else

                    m_TrendCtrl.Clear()

                    'check if the latest value has not already been added
                    If (m_StorageManager.GetLatestDataIndex() + 1 > m_TrendCtrl.Count) Then
                        ' Empty storage slots are skipped, so the curve can hold fewer points than
                        ' storage has indices.
                        For i As Integer = 0 To m_StorageManager.GetLatestDataIndex
                            'loop through all data which have not been added already
                            If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                Dim actualData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                                Dim convertedMassValue As Double = UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(actualData.MeasurementValues.MassUnitCode, latestMassUnit, actualData.MeasurementValues.MassValue)

                                m_TrendCtrl.AddValues(actualData.TimeStamp, New Double() {convertedMassValue})
                            End If

                        Next

                        ' Rescaling runs once after the loop rather than once per point.
                        m_TrendCtrl.SetScale()
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(latestMassUnit)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                End If

                ' Stored after either branch, so the next call compares against the unit the curve
                ' now uses.
                m_LastMassUnit = latestDataCasted.MeasurementValues.MassUnitCode
            End If
            ' Keeps the newest value in view.
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            SetValidState(False)
        End If
    End Sub

    ''' <summary>
    ''' A current index of -1 clears the chart and restores the translated names. Otherwise the
    ''' curve is rebuilt only when storage holds more records than the chart has points, and then
    ''' the cursor is placed. For example, a latest index of 9 means 10 records: with 7 points
    ''' plotted the curve is rebuilt, and with 10 points only the cursor moves.
    ''' </summary>
    Public Overrides Sub UpdateToSpecialData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            If m_StorageManager.GetCurrentIndex() = -1 Then
                m_TrendCtrl.Clear()
                If Not Me.m_Translator Is Nothing Then
                    SetLanguage(Me.m_Translator)
                End If
                Exit Sub
            End If

            If Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex()) Is Nothing Then

                Dim latestDataCasted As CTrendData = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex()), CTrendData)
                Dim latestMassUnit As Integer = CType(m_StorageManager.GetLatestData(), CTrendData).MeasurementValues.MassUnitCode

                If m_StorageManager.GetLatestDataIndex() + 1 > m_TrendCtrl.Count Then

                    ' The series is rebuilt from index 0, so every point is in the latest
                    ' record's unit and no record is plotted twice.
                    m_TrendCtrl.Clear()
                    For i As Integer = 0 To m_StorageManager.GetLatestDataIndex
                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then

                            Dim dataTemp As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)

                            If Not dataTemp Is Nothing Then
                                ' Points are converted to the latest record's unit.
                                Dim convertedMassValue As Double = UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(dataTemp.MeasurementValues.MassUnitCode, latestMassUnit, dataTemp.MeasurementValues.MassValue)

                                m_TrendCtrl.AddValues(dataTemp.TimeStamp, New Double() {convertedMassValue})

                                ' A False result leaves the method at once, skipping rescaling,
                                ' cursor placement and the unit update, so m_LastMassUnit keeps
                                ' its old value.
                                If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                            End If
                        End If
                    Next

                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(latestMassUnit)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())

                ' Remembers the latest record's unit, which the series is now in.
                m_LastMassUnit = latestMassUnit
            End If
        Else
            SetValidState(False)
        End If
    End Sub

    ''' <summary>
    ''' Browsing does not reload the curve; validity is re-checked and only the cursor moves to the
    ''' current index.
    ''' </summary>
    Public Overrides Sub UpdateToNextData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        Else
            SetValidState(False)
        End If
    End Sub

    ''' <summary>
    ''' Behaves the same as UpdateToNextData, since the cursor position comes from the storage
    ''' manager's current index, not from a step direction.
    ''' </summary>
    Public Overrides Sub UpdateToPreviousData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
        Else
            SetValidState(False)
        End If
    End Sub


    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The label has an absolute location rather than docking, so it is re-centred on every resize.
    ''' </summary>
    Private Sub HResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        CenterLabel()
    End Sub

End Class
