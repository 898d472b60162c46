Imports C1.Win.C1Chart
Imports JALDETO.Buttons.Configuration
Imports System.Windows.Forms.Form
Imports JALDETO.GUI

Imports IKS_TRENDING
''' <summary>
''' This class shows only the ullage mass value.
''' </summary>
''' <remarks></remarks>
Public Class CUllageMassValue
    Inherits CSensorTrend

#Region "Constructor"

    ''' <summary>
    ''' The constructor creates nothing; the label and the trend control exist only after
    ''' MyInitialize has run.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Private members"

    ' this string is defined in the language file
    Private Const NAME_ULLAGE_MASS_VALUE As String = "Trend.UllageMass"

    ' this string is defined in the language file
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"

#End Region

#Region "contained elements"

#End Region

#Region "Overrides"

    ''<summary>
    ''Initialize the control. Also makes sure that pointers are NOT NULL
    '' </summary>
    ''<remarks></remarks>
    Protected Overrides Sub MyInitialize()

        ' initialize label in case of error condition
        InitializeLabel()

        ' make a name for the trendcontrol
        m_ControlName = "Ullage Mass"

        ' instantiate the control
        Trends(0) = New CTrendCurve.TrendInfo()
        ' This English name is only a placeholder. The translated name reaches the curve later,
        ' through SetTrendNames in SetLanguage.
        Trends(0).Name = m_ControlName ' get the translated name
        Trends(0).Color = Color.Black
        Trends(0).Unit = "kg"

        ' instantiate the control pointer
        m_TrendCtrl = New CTrendCurve(Trends)
        ' The label was added to Controls first, so it stays above this docked chart in z-order.
        ' SetValidState still hides whichever of the two is not wanted.
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' "none" stays on the axis until a unit code is read, either in UpdateAllDataEnd or in one
        ' of the recording and paging updates.
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub


    ''<summary>
    ''Sets a new configuration in TrendControl.
    '' </summary>
    ''<remarks></remarks>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        ' Show no Marker

        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible

        ' change the color in trend ctrl
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.UllageMassColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.UllageMassColor
    End Sub
#End Region

#Region "help functions"

    ''<summary>
    ''Initializes the label for the case that the measured value is invalid.
    '' </summary>
    ''<remarks></remarks>
    Protected Sub InitializeLabel()
        lbl_ValueNotValid = New Label()
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        ' AutoSize is off and the size is fixed, so CenterLabel can rely on a 150 by 40 box
        ' whatever the length of the translated text.
        lbl_ValueNotValid.Size = New Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        CenterLabel()
        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    ''<summary>
    ''Centers the label 'NO VALID VALUE".
    '' </summary>
    ''<remarks></remarks>
    Protected Sub CenterLabel()
        ' Floating division is followed by CInt, which rounds halves to even. A 400 by 300 panel
        ' puts the label at (125, 130); at width 401 the X value of 125.5 becomes 126. A panel
        ' smaller than the label gives negative coordinates.
        lbl_ValueNotValid.Location = _
            New Point(CInt((Me.Width / 2) - (lbl_ValueNotValid.Width / 2)), CInt((Me.Height / 2) - (lbl_ValueNotValid.Height / 2)))
    End Sub

    ''<summary>
    ''Sets visibility of trend ctrl or label displaying "No valid value!"
    '' </summary>
    ''<remarks></remarks>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        m_TrendCtrl.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    ''<summary>
    ''Checks, if the mass value read from device memory is valid
    '' </summary>
    ''<param name="a_TrendData">a reference to the next trend data element</param>
    ''<returns>'true' if mass value is valid, else return 'false'</returns>
    ''<remarks></remarks>
    Protected Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        'Mass trend is only available for the matching tank conversion type.
        If a_TrendData Is Nothing Then
            ' Without any record the chart is shown rather than the notice.
            IsMeasuredValueValid = True
        Else
            ' Only conversion type 6 enables the mass trend. Callers pass the latest record, so
            ' its configuration decides for the whole stored history.
            If (a_TrendData.FullConfiguration.ConversionType = 6) Then
                IsMeasuredValueValid = True
            Else
                IsMeasuredValueValid = False
            End If
        End If
    End Function
#End Region

#Region "implement abstract methods"

    ''<summary>
    ''Sets a reference to the config control.
    '' </summary>
    ''<remarks></remarks>
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            ' Here we do NOT need a special trend config control, so we return nothing
            Return Nothing
        End Get
    End Property

    ''<summary>
    ''Returns the name of the ConfigControl
    '' </summary>
    ''<remarks></remarks>
    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            ' Here we do NOT need a special config control, so return nothing
            Return Nothing
        End Get
    End Property

    ''<summary>
    ''Set the language for the page.
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' translate label NO VALID VALUE
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)

        ' translate the control name
        m_ControlName = a_Translator.GetEntry(NAME_ULLAGE_MASS_VALUE)

        m_TrendCtrl.YAxisText = "[UNIT]"

        ' The translated name reaches the curve only through SetTrendNames; changing m_ControlName
        ' alone leaves the legend unchanged.
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    ''<summary>
    ''Handle changes of data - one record (non-special), first update
    '' </summary>
    ''<param name="index">Index of next trend record</param>
    ''<remarks></remarks>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        ' take only mass values which are in same unit than the unit of the latest trend data
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then

            m_TrendCtrl.ResetPositionCursor()

            ' get the unit code of our mass value
            Dim unitcode As Integer = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.UllageMassUnitCode

            If m_StorageManager.GetDataByIndex(index) Is Nothing Then Return
            'add values to trendcontrol.
            With CType(m_StorageManager.GetDataByIndex(index), CTrendData)
                ' Each record is converted from its own unit code to the unit of the latest
                ' record, so points recorded in another unit share one axis. For example, 500
                ' stored in g plots as 0.5 when kg is the latest unit.
                m_TrendCtrl.AddValues(.TimeStamp, _
                                      New Double() {UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(.MeasurementValues.UllageMassUnitCode, unitcode, .MeasurementValues.UllageMassValue)})
            End With
        End If
    End Sub

    ''' <summary>
    ''' This starts at -1, so the first UpdateRecordingData takes the rebuild branch and loads all
    ''' history instead of appending a single point.
    ''' </summary>
    Private m_LastMassUnit As Int32 = -1

    ''<summary>
    ''Handle changes of data - start of special record, first update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateAllDataBegin()
        ' remove all values
        m_TrendCtrl.Clear()
        ' take only mass values which are in same unit than the unit of the latest trend data
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' The chart is cleared before the check, so no stale curve remains behind the notice.
            SetValidState(True)
        Else
            SetValidState(False)
        End If

    End Sub

    ''<summary>
    ''Handle changes of data - end of special record, last update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateAllDataEnd()
        ' This path does not check the conversion type, so scaling and unit text are applied even
        ' while the notice is shown.
        Dim latestData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
        ' With no record the unit text keeps its previous value.
        If latestData Is Nothing Then Exit Sub

        ' get the unit code of the latest data
        Dim unitcode As Integer = latestData.MeasurementValues.UllageMassUnitCode

        ' set the scaling
        m_TrendCtrl.SetScale()

        ' autoscale
        m_TrendCtrl.AutoScale()

        ' This is the same target unit that UpdateAllData converted every point into.
        m_TrendCtrl.UnitText = GetUnitText(unitcode)

        m_TrendCtrl.YAxisText = "[UNIT]"

        ' keep track on last mass unit
        m_LastMassUnit = unitcode
    End Sub

    ''<summary>
    ''Handle changes of data - new recording, last update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateRecordingData()
        'We can only display mass as long as the tank conversion type allows it
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            ' show measured values
            ' get rid of false 'initial' scale
            m_TrendCtrl.ResetPositionCursor()

            ' add latest values to trend curve if there was a record yet
            If Not (m_StorageManager.GetLatestData Is Nothing) Then
                With CType(m_StorageManager.GetLatestData, CTrendData)
                    ' take only mass values which are in same unit than the unit of the latest trend data
                    Dim unitcode As Integer = .MeasurementValues.UllageMassUnitCode
                    ' With the unit unchanged, the new value is already in the displayed unit, so
                    ' it is added raw.
                    If m_LastMassUnit = unitcode Then
                        m_TrendCtrl.AddValues(.TimeStamp, _
                                          New Double() {.MeasurementValues.UllageMassValue})

                        'set scale
                        m_TrendCtrl.SetScale()

                        ' autoscale
                        m_TrendCtrl.AutoScale()

                        m_TrendCtrl.UnitText = GetUnitText(.MeasurementValues.UllageMassUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    Else ' clear all values, since a change in unit does not allow auto scaling of previous values.
                        ' After a unit change every charted point is in the old unit, so the curve
                        ' is rebuilt from storage in the new one.
                        m_TrendCtrl.Clear()

                        ' add values so far....
                        If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                            Dim i As Integer
                            ' This runs from index 0 to the latest index inclusive; empty slots
                            ' are skipped.
                            For i = 0 To m_StorageManager.GetLatestDataIndex
                                ' improved version
                                If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                    ' i is the index here
                                    With CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                                        m_TrendCtrl.AddValues(.TimeStamp, _
                                                                          New Double() {UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(.MeasurementValues.UllageMassUnitCode, unitcode, .MeasurementValues.UllageMassValue)})
                                    End With
                                End If
                            Next
                            'set scale
                            m_TrendCtrl.SetScale()

                            ' autoscale
                            m_TrendCtrl.AutoScale()

                            m_TrendCtrl.UnitText = GetUnitText(unitcode)

                            m_TrendCtrl.YAxisText = "[UNIT]"
                        End If
                    End If

                    ' keep track on last mass unit
                    m_LastMassUnit = .MeasurementValues.UllageMassUnitCode
                End With
            End If

            'show the last entries if Scroll Bar is at end
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            ' Nothing is added, and m_LastMassUnit is left as it was.
            SetValidState(False)
        End If
    End Sub

    ''<summary>
    ''Handle changes of data while re-paging - first record of non-special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToSpecialData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            ' An index of -1 means there is no current record. The chart is emptied, and only the
            ' translated texts are applied again.
            If m_StorageManager.GetCurrentIndex = -1 Then
                'not valid data reading -> clear all values
                m_TrendCtrl.Clear()
                If Not m_Translator Is Nothing Then
                    SetLanguage(m_Translator)
                    Exit Sub
                End If
            ElseIf Not m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex) Is Nothing Then
                ' add everything up to the actual position
                ' get unit code
                Dim unitcode As Integer = CType(m_StorageManager.GetDataByIndex(m_StorageManager.GetCurrentIndex), CTrendData).MeasurementValues.UllageMassUnitCode
                ' Points already charted in another unit are removed, so all records are added again in this unit.
                If m_LastMassUnit <> unitcode Then
                    m_TrendCtrl.Clear()
                End If

                ' Here the target unit comes from the record at the current position, not from the
                ' latest one. All records are added again from index 0, so a missing record is
                ' not followed by records plotted twice.
                If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                    Dim i As Integer
                    ' restore all values
                    m_TrendCtrl.Clear()
                    For i = 0 To m_StorageManager.GetLatestDataIndex

                        If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                            ' get next data
                            Dim nextdata As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                            If Not nextdata Is Nothing Then
                                'add values to trend ctrl
                                m_TrendCtrl.AddValues(nextdata.TimeStamp, _
                                    New Double() {UnitConversionForTrendControls.ConvertMassUnitToTargetUnit(nextdata.MeasurementValues.UllageMassUnitCode, unitcode, nextdata.MeasurementValues.UllageMassValue)})
                                ' This lets the window keep handling messages while a long history
                                ' is added point by point.
                                If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                            End If
                        End If
                    Next

                    ' set the scaling
                    m_TrendCtrl.SetScale()

                    ' autoscale
                    m_TrendCtrl.AutoScale()

                    ' set the unit
                    m_TrendCtrl.UnitText = GetUnitText(unitcode)
                    m_TrendCtrl.YAxisText = "[UNIT]"

                End If

                ' set cursor
                m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
                ' keep track on last mass unit
                m_LastMassUnit = unitcode
            End If
        Else
            ' mass values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If
    End Sub

    ''<summary>
    ''Handle changes of data while re-paging - next or previous record of special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToNextData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            ' Paging only moves the position cursor; no points are added and no unit is checked.
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            ' mass values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If

    End Sub

    ''<summary>
    ''Handle changes of data while re-paging - next or previous record of special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToPreviousData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            ' mass values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If

    End Sub

    ''<summary>
    ''Push notification if this trend should be made visible
    '' </summary>
    ''<remarks></remarks>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return (False) ' per default false. Derived classes 
            'might override this and return true!
        End Get
    End Property

#End Region

#Region "Event handlers"

    ''<summary>
    '' handle resize - centers the label
    '' </summary>
    ''<remarks></remarks>
    Private Sub HResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The chart fills the panel and the label has a fixed size, so the label must be moved on
        ' every resize to stay centered.
        CenterLabel()
    End Sub

#End Region

End Class
