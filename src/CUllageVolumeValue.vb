Imports C1.Win.C1Chart
Imports JALDETO.Buttons.Configuration
Imports System.Windows.Forms.Form

Imports IKS_TRENDING
'''<summary>
''' This class shows the measured tank ullage volume.
'''</summary>
'''<remarks></remarks>
Public Class CUllageVolumeValue
    Inherits CSensorTrend

#Region "Constructor"

    ''' <summary>
    ''' All child controls are built in MyInitialize; nothing is created here.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Private members"

    ' this string is defined in the language file
    Private Const NAME_ULLAGE_VOLUME_VALUE As String = "Trend.UllageVolume"

    ' this string is defined in the language file
    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"

#End Region

#Region "Overrides"

    ''<summary>
    '' Initialize the control. Also makes sure that pointers are NOT NULL
    '' </summary>
    ''<remarks></remarks>    
    Protected Overrides Sub MyInitialize()

        ' initialize label in case of error condition
        InitializeLabel()

        ' make a name for the trendcontrol
        m_ControlName = "Ullage Volume"

        ' instantiate the control
        Trends(0) = New CTrendCurve.TrendInfo()
        ' This is an untranslated placeholder. SetLanguage later passes the translated name to the
        ' curve through SetTrendNames.
        Trends(0).Name = m_ControlName ' get the translated name
        Trends(0).Color = Color.Black
        Trends(0).Unit = "m3"

        ' instantiate the control pointer
        m_TrendCtrl = New CTrendCurve(Trends)
        ' The notice label was added before this control, so it lies above the filled chart in
        ' z-order. Visibility is still switched explicitly by SetValidState.
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        ' This placeholder stays until a unit code has been read from a record.
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub


    ''<summary>
    '' Sets a new configuration in TrendControl.
    '' </summary>
    ''<remarks></remarks>     
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        ' Show no Marker

        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible

        ' change the color in trend ctrl
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.UllageVolumeColor
        ' SeriesList(0) is the only series, created from Trends(0). Symbol and line share one
        ' color so the value marks match the curve.
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.UllageVolumeColor
    End Sub
#End Region

#Region "help functions"

    ''<summary>
    '' Initializes the label for the case that the measured value is invalid.
    '' </summary>
    ''<remarks></remarks>    
    Protected Sub InitializeLabel()
        lbl_ValueNotValid = New Label()
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        lbl_ValueNotValid.AutoSize = False
        ' The fixed size with AutoSize off gives CenterLabel a known 150 by 40 box regardless of
        ' the text.
        lbl_ValueNotValid.Size = New Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        CenterLabel()
        Me.Controls.Add(lbl_ValueNotValid)
    End Sub

    ''<summary>
    '' Centers the label 'NO VALID VALUE".
    '' </summary>
    ''<remarks></remarks>    
    Protected Sub CenterLabel()
        ' CInt rounds halves to even. In a 400 by 300 panel the label sits at (125, 130), and a
        ' width of 401 gives 125.5, which becomes 126. A panel smaller than the label gives
        ' negative coordinates.
        lbl_ValueNotValid.Location = _
            New Point(CInt((Me.Width / 2) - (lbl_ValueNotValid.Width / 2)), CInt((Me.Height / 2) - (lbl_ValueNotValid.Height / 2)))
    End Sub

    ''<summary>
    '' Sets visibility of trend ctrl or label displaying "No valid value!"
    '' </summary>
    ''<remarks></remarks>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        m_TrendCtrl.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    ''<summary>
    '' Checks, if the volume value read from device memory is valid.
    '' </summary>
    ''<returns>'true' if volume value is valid.</returns>
    ''<remarks></remarks>
    Protected Function IsMeasuredValueValid(ByVal a_TrendData As CTrendData) As Boolean
        'Volume trend is only available for the matching tank conversion type
        If a_TrendData Is Nothing Then
            ' Before any record exists, the chart is shown instead of the notice.
            IsMeasuredValueValid = True
        Else
            ' Only conversion type 5 enables the ullage volume trend. The caller passes the latest
            ' record, whose setting applies to all stored points.
            If (a_TrendData.FullConfiguration.ConversionType = 5) Then
                IsMeasuredValueValid = True
            Else
                IsMeasuredValueValid = False
            End If
        End If
    End Function

#End Region

#Region "implement abstract methods"

    ''<summary>
    '' Sets a reference to the config control.
    '' </summary>
    ''<remarks></remarks>       
    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            Return Nothing
        End Get
    End Property

    ''<summary>
    '' Returns the name of the ConfigControl
    '' </summary>
    ''<remarks></remarks>
    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property

    ''<summary>
    '' Set the language for the page.
    '' </summary>
    ''<remarks></remarks>    
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' translate label NO VALID VALUE
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)

        ' translate the control name
        m_ControlName = a_Translator.GetEntry(NAME_ULLAGE_VOLUME_VALUE)

        m_TrendCtrl.YAxisText = "[UNIT]"

        ' Only this call changes the curve's name; assigning m_ControlName alone does not.
        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    ''<summary>
    '' Handle changes of data - one record (non-special), first update
    '' </summary>
    ''<param name="index">Index of next trend record</param>
    ''<remarks></remarks>    
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        ' take only volume values which are in same unit than the unit of the latest trend data
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then

            ' get the unit code of our volume value
            Dim unitcode As Integer = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.UllageVolumeUnitCode

            If m_StorageManager.GetDataByIndex(index) Is Nothing Then Return
            'add values to trendcontrol.
            With CType(m_StorageManager.GetDataByIndex(index), CTrendData)
                ' Each record is converted from its own unit code into the unit of the latest
                ' record, so all points share one axis. For example, 2000 stored in l plots as 2
                ' when m3 is the latest unit.
                m_TrendCtrl.AddValues(.TimeStamp, _
                                      New Double() {UnitConversionForTrendControls.ConvertVolumeUnitToTargetUnit(.MeasurementValues.UllageVolumeUnitCode, unitcode, .MeasurementValues.UllageVolumeValue)})
            End With
        End If
    End Sub

    ''' <summary>
    ''' The -1 start value sends the first UpdateRecordingData into the rebuild branch, which loads
    ''' all stored history.
    ''' </summary>
    Private m_LastVolumeUnit As Int32 = -1

    ''<summary>
    '' Handle changes of data - start of special record, first update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateAllDataBegin()
        ' remove all values
        m_TrendCtrl.Clear()

        ' take only volume values which are in same unit than the unit of the latest trend data
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' Clearing happens before the check, so the notice never covers an old curve.
            SetValidState(True)
        Else
            SetValidState(False)
        End If
    End Sub

    ''<summary>
    '' Handle changes of data - end of special record, last update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateAllDataEnd()
        ' The conversion type is not checked here; scale and unit text are set even while the
        ' notice is shown.
        Dim latestData As CTrendData = CType(m_StorageManager.GetLatestData, CTrendData)
        ' Without a record, the unit text keeps its last value.
        If latestData Is Nothing Then Exit Sub

        ' get the unit code of the latest data
        Dim unitcode As Integer = latestData.MeasurementValues.UllageVolumeUnitCode

        ' set the scaling
        m_TrendCtrl.SetScale()

        ' autoscale
        m_TrendCtrl.AutoScale()

        ' This matches the target unit used by UpdateAllData for every point.
        m_TrendCtrl.UnitText = GetUnitText(unitcode)

        m_TrendCtrl.YAxisText = "[UNIT]"

        ' keep track on last volume unit
        m_LastVolumeUnit = unitcode
    End Sub

    ''<summary>
    '' Handle changes of data - new recording, last update
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateRecordingData()
        'We can only display volume as long as the tank conversion type allows it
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
                    ' take only volume values which are in same unit than the unit of the latest trend data
                    Dim unitcode As Integer = .MeasurementValues.UllageVolumeUnitCode
                    If m_LastVolumeUnit = unitcode Then
                        ' With the same unit as before, the value needs no conversion and is
                        ' appended as read.
                        m_TrendCtrl.AddValues(.TimeStamp, _
                                          New Double() {.MeasurementValues.UllageVolumeValue})

                        'set scale
                        m_TrendCtrl.SetScale()

                        ' autoscale
                        m_TrendCtrl.AutoScale()

                        m_TrendCtrl.UnitText = GetUnitText(.MeasurementValues.UllageVolumeUnitCode)
                        m_TrendCtrl.YAxisText = "[UNIT]"
                    Else ' clear all values, since a change in unit does not allow auto scaling of previous values.
                        ' A changed unit makes all charted points stale, so the curve is rebuilt
                        ' from storage in the new unit.
                        m_TrendCtrl.Clear()

                        ' add values so far....
                        If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then
                            Dim i As Integer
                            ' This covers indexes 0 to the latest inclusive, skipping empty slots.
                            For i = 0 To m_StorageManager.GetLatestDataIndex
                                ' improved version
                                If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then
                                    With CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                                        m_TrendCtrl.AddValues(.TimeStamp, _
                                                              New Double() {UnitConversionForTrendControls.ConvertVolumeUnitToTargetUnit(.MeasurementValues.UllageVolumeUnitCode, unitcode, .MeasurementValues.UllageVolumeValue)})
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

                    ' keep track on last volume unit
                    m_LastVolumeUnit = .MeasurementValues.UllageVolumeUnitCode
                End With
            End If

            'show the last entries if Scroll Bar is at end
            m_TrendCtrl.SetScrollbarToLastValue()
        Else
            ' No point is added, and m_LastVolumeUnit keeps its value.
            SetValidState(False)
        End If
    End Sub

    ''<summary>
    '' Handle changes of data while re-paging - first record of non-special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToSpecialData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            ' -1 means there is no current record. The chart is emptied, and only the translated
            ' texts are applied again.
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
                Dim unitcode As Integer = CType(m_StorageManager.GetLatestData, CTrendData).MeasurementValues.UllageVolumeUnitCode

                ' The target unit is that of the latest record, as for the points already charted.
                ' All records are added again from index 0, so a missing record is not
                ' followed by records plotted twice.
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
                                    New Double() {UnitConversionForTrendControls.ConvertVolumeUnitToTargetUnit(nextdata.MeasurementValues.UllageVolumeUnitCode, unitcode, nextdata.MeasurementValues.UllageVolumeValue)})
                                ' The window keeps processing messages while a long history is
                                ' added point by point.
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
                ' keep track on last volume unit
                m_LastVolumeUnit = unitcode
            End If
        Else
            ' volume values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If
    End Sub

    ''<summary>
    '' Handle changes of data while re-paging - next or previous record of special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToNextData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            ' Paging only moves the cursor; no data is added and the unit is not checked.
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            ' volume values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If

    End Sub

    ''<summary>
    '' Handle changes of data while re-paging - next or previous record of special record
    '' </summary>
    ''<remarks></remarks>
    Public Overrides Sub UpdateToPreviousData()
        If IsMeasuredValueValid(CType(m_StorageManager.GetLatestData, CTrendData)) Then
            ' sets the valid state --> the label NO VALID VALUE diappears and the
            ' trend control is visible
            SetValidState(True)

            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
        Else
            ' volume values are invalid --> show message
            ' and call it done.
            SetValidState(False)
            Exit Sub
        End If

    End Sub

    ''<summary>
    '' Push notification if this trend should be made visible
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
        ' The label has a fixed size inside a filling chart, so it is moved back to the center on
        ' every resize.
        CenterLabel()
    End Sub

#End Region

End Class
