' Plots the linear distance measurement as one trend curve over the storage manager's records, and
' swaps it for a red notice label when the latest record's conversion type does not qualify. Bulk
' reloads run through UpdateAllDataBegin, UpdateAllData per index and UpdateAllDataEnd. Recording
' appends one value per call, and the special, next and previous updates move a position cursor.
' m_LastLengthUnit carries the plotted unit between calls, so a unit change triggers a full replot
' with converted values.
Imports JALDETO.TOOLS

Public Class CDistanceLinValue
    Inherits CSensorTrend

    'Some names had to be changed because the names of the trend controls have been reused!

    Public Sub New()
        MyBase.New()
    End Sub


    ' constants
    Private Const NAME_DISTANCE_VALUE As String = "Trend.DistanceLin"
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"


    ''' <summary>
    ''' Unit code of the values on the curve; the recording and special paths compare it with the
    ''' reference record's unit to choose between appending and a converted replot. It is -1 until a
    ''' real code is stored.
    ''' </summary>
    Private m_LastLengthUnit As Integer = -1

    ''' <summary>
    ''' Builds the notice label first, then a single black trend curve docked to fill the control;
    ''' SetValidState later shows exactly one of the two.
    ''' </summary>
    Protected Overrides Sub MyInitialize()

        InitializeLabel()

        m_ControlName = "Distance Lin."
        Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Color.Black
        Trends(0).Unit = "m" 'this is just a default setting. It needs to be changed later (language)

        m_TrendCtrl = New CTrendCurve(Trends)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"

    End Sub

    ''' <summary>
    ''' Copies the shared display settings and gives both the line and the point marks of series 0,
    ''' the only curve, the configured distance color.
    ''' </summary>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.DistanceLinColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.DistanceLinColor
    End Sub

    ''' <summary>
    ''' Fixed 150 by 40 red-on-white box whose text comes from SetLanguage; it is centred now and
    ''' again on every resize by HResize.
    ''' </summary>
    Protected Sub InitializeLabel()
        lbl_ValueNotValid = New Label()
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        lbl_ValueNotValid.Size = New Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        Me.CenterLabel()
        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    Protected Sub CenterLabel()
        ' Centres the label in the control: a 400 by 300 control and the 150 by 40 label give the
        ' location 125, 130.
        lbl_ValueNotValid.Location = New Point(CInt((Me.Width / 2) - (lbl_ValueNotValid.Width / 2)), CInt((Me.Height / 2) - (lbl_ValueNotValid.Height / 2)))
    End Sub

    ''' <summary>
    ''' Shows exactly one of the chart and the notice label, never both.
    ''' </summary>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        m_TrendCtrl.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub


    ''' <summary>
    ''' Returns True for a missing record, so an empty store still shows the chart, and otherwise
    ''' only for conversion type VCT_AD_TRANS_AV_CL; callers pass the latest record, so one check
    ''' governs the whole plot.
    ''' </summary>
    Protected Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        If a_TrendData Is Nothing Then
            Return True
        End If

        If (a_TrendData.FullConfiguration.ConversionType = Global.DeviceIoManagerInterface.TVariableConversionType.VCT_AD_TRANS_AV_CL) Then
            Return True
        Else
            Return False
        End If
    End Function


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

    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        MyBase.SetLanguage(a_Translator)

        ' The translated name replaces the "Distance Lin." default from MyInitialize and reaches
        ' the curve through SetTrendNames.
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)

        m_ControlName = a_Translator.GetEntry(NAME_DISTANCE_VALUE)

        m_TrendCtrl.YAxisText = "[UNIT]"
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    ''' <summary> Add specific interlock block data to trends </summary>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        ' Called once per stored index during a bulk reload; each value is converted from its own
        ' unit code into the latest record's unit, so a mixed history is drawn on one scale, and a
        ' missing record is skipped.
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            Dim l_LatestUnitCode As Integer
            l_LatestUnitCode = CType(m_StorageManager.GetLatestData(), CTrendData).MeasurementValues.DistanceLinUnitCode

            Dim TrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
            If TrendData Is Nothing Then Return
            m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(TrendData.MeasurementValues.DistanceLinUnitCode, l_LatestUnitCode, TrendData.MeasurementValues.DistanceLinValue)})
        End If
    End Sub

    Public Overrides Sub UpdateAllDataBegin()
        ' Clearing here lets the values UpdateAllData adds start on an empty curve; the validity
        ' check picks chart or label for the whole reload.
        m_TrendCtrl.Clear()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
        Else
            SetValidState(False)
        End If
    End Sub
    Public Overrides Sub UpdateAllDataEnd()
        Dim l_TrendData As CTrendData
        l_TrendData = CType(m_StorageManager.GetLatestData, CTrendData)
        If (l_TrendData IsNot Nothing) Then
            Dim l_LatestUnitCode As Integer
            l_LatestUnitCode = l_TrendData.MeasurementValues.DistanceLinUnitCode
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = GetUnitText(l_LatestUnitCode)
            m_TrendCtrl.YAxisText = "[UNIT]"
            ' Remembering the unit lets the next UpdateRecordingData append without conversion
            ' while the unit stays the same.
            m_LastLengthUnit = l_LatestUnitCode
        End If
    End Sub

    Public Overrides Sub UpdateRecordingData()
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.ResetPositionCursor()
            If Not m_StorageManager.GetLatestData() Is Nothing Then 'Protection againts Frameworkissue
                Dim LatestTrendData As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
                Dim LatestUnitCode As Integer
                LatestUnitCode = LatestTrendData.MeasurementValues.DistanceLinUnitCode
                ' The latest value is appended raw only when its unit matches the unit already
                ' plotted; otherwise the whole history is redrawn in the new unit.
                If m_LastLengthUnit = LatestUnitCode Then
                    'No change of length unit -> no conversion needed
                    m_TrendCtrl.AddValues(LatestTrendData.TimeStamp, New Double() {LatestTrendData.MeasurementValues.DistanceLinValue})
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(LatestTrendData.MeasurementValues.DistanceLinUnitCode)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                Else
                    ' Unit was changed -> convert unit
                    m_TrendCtrl.Clear()
                    ' Rebuilds only when the store holds more records than the curve counts: a
                    ' latest index of 9 means 10 records, so a rebuild happens whenever Count is
                    ' below 10.
                    If m_StorageManager.GetLatestDataIndex() + 1 > m_TrendCtrl.Count Then ' Protection for framework lag
                        For i As Integer = 0 To m_StorageManager.GetLatestDataIndex()
                            If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                Dim TrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                                m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(TrendData.MeasurementValues.DistanceLinUnitCode, LatestUnitCode, TrendData.MeasurementValues.DistanceLinValue)})
                            End If
                        Next
                        m_TrendCtrl.SetScale()
                        m_TrendCtrl.AutoScale()
                        m_TrendCtrl.UnitText = GetUnitText(LatestUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    End If
                End If
                ' Stored even when the rebuild was skipped, so the next call compares against the
                ' newest unit.
                m_LastLengthUnit = LatestTrendData.MeasurementValues.DistanceLinUnitCode
            End If
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        If Me.IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            If m_StorageManager.GetCurrentIndex = -1 Then 'Live =-1
                ' In live mode the curve is emptied and the language reapplied, which restores the
                ' translated trend name.
                m_TrendCtrl.Clear()
                If Not m_Translator Is Nothing Then
                    Call SetLanguage(m_Translator)
                End If
            ElseIf Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex()) Is Nothing Then 'Protection againts Frameworkissue
                Dim LatestUnitCode As Integer
                ' Here the reference unit comes from the record at the current index, not the
                ' latest record, and every replotted value is converted into it.
                LatestUnitCode = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex()), CTrendData).MeasurementValues.DistanceLinUnitCode
                If m_LastLengthUnit <> LatestUnitCode Then
                    m_TrendCtrl.Clear()
                End If
                If m_StorageManager.GetLatestDataIndex() + 1 > m_TrendCtrl.Count Then ' Protection for framework lag
                    ' Adds all records again from index 0, so a missing record is not followed
                    ' by records plotted twice.
                    m_TrendCtrl.Clear()
                    For i As Integer = 0 To m_StorageManager.GetLatestDataIndex()
                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                            Dim TrendData As CTrendData
                            TrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                            If Not TrendData Is Nothing Then
                                m_TrendCtrl.AddValues(TrendData.TimeStamp, New Double() {UnitConversionForTrendControls.ConvertLengthUnitToTargetUnit(TrendData.MeasurementValues.DistanceLinUnitCode, LatestUnitCode, TrendData.MeasurementValues.DistanceLinValue)})
                                ' A False result leaves the method at once, skipping scaling, the
                                ' cursor move and the unit update, so m_LastLengthUnit keeps its
                                ' old value.
                                If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                            End If
                        End If
                    Next
                    m_TrendCtrl.SetScale()
                    m_TrendCtrl.AutoScale()
                    m_TrendCtrl.UnitText = GetUnitText(LatestUnitCode)
                    m_TrendCtrl.YAxisText = "[UNIT]"
                End If
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
                m_LastLengthUnit = LatestUnitCode

            End If
        Else
            SetValidState(False)
        End If

    End Sub

    ''' <summary>
    ''' Stepping only moves the position cursor to the current index; the curve is not redrawn, for
    ''' next and previous alike.
    ''' </summary>
    Public Overrides Sub UpdateToNextData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides Sub UpdateToPreviousData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData(), CTrendData)) Then
            SetValidState(True)
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            SetValidState(False)
        End If
    End Sub

    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub HResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        CenterLabel()
    End Sub

End Class
