' Plots the time between consecutive stored samples, in seconds, as a single-curve trend built on
' the CLoopCurrent base. Each point is the current sample's timestamp minus the timestamp at the
' previous index, and index 0 is plotted as 0. The same calculation runs per index in
' UpdateAllData during a bulk load, for the newest sample in UpdateRecordingData, and in a
' catch-up loop in UpdateToSpecialData. No config control is supplied, and SetConfig copies chart
' settings from the base config control.
Imports JALDETO.GUI
Imports ProcessValueContainer.Interfaces

Public Class RecordingTimeInterval
    Inherits CLoopCurrent


#Region "Override private methods"
    ''' <summary>
    ''' Builds the one-curve chart with the unit and axis caption fixed to seconds; these captions
    ''' are set again after each rescale.
    ''' </summary>
    Protected Overrides Sub MyInitialize()

        m_ControlName = "Recording Time Interval"

        Dim l_TrendInfo(0) As CTrendCurve.TrendInfo
        l_TrendInfo(0) = New CTrendCurve.TrendInfo
        l_TrendInfo(0).Name = m_ControlName
        l_TrendInfo(0).Color = System.Drawing.Color.Black
        l_TrendInfo(0).Unit = "s"
        m_TrendCtrl = New CTrendCurve(l_TrendInfo)

        ' Add this line if you use a configuration Cntrl
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        m_TrendCtrl.UnitText = "s"
        m_TrendCtrl.YAxisText = "s"

    End Sub

    ''' <summary>
    ''' Copies the visible count and the dot and legend settings, and colours both the line and the
    ''' symbols of the only series with the interval colour.
    ''' </summary>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CLoopCurrentConficCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible

        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = (a_TrendConfigCtrl.RecordingTimeIntervalColor)
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = (a_TrendConfigCtrl.RecordingTimeIntervalColor)

    End Sub
#End Region


#Region "Override public methods"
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

    ''' <summary>
    ''' The translated name becomes the only trend name; the axis caption stays the literal "s".
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)

        m_ControlName = a_Translator.GetEntry(RECORDING_TIME_INTERVAL)
        m_TrendCtrl.YAxisText = "s"

        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

#Region "Methods for updating the data"

    ' Neasted call
    Public Overloads Overrides Sub UpdateAllData(ByVal index As Integer)

        ' A missing sample adds no point.
        Dim l_CurrentTrendData As CTrendData = m_StorageManager.GetDataByIndex(index)
        If l_CurrentTrendData Is Nothing Then Return

        ' The first sample has no predecessor, so it is plotted as 0 s.
        If index <= 0 Then
            m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, New Double() {0.0})
            Return
        End If

        Dim l_PreviousTrendData As CTrendData = m_StorageManager.GetDataByIndex(index - 1)

        Dim l_LengthInMs As Double = 0
        If l_CurrentTrendData IsNot Nothing Then
            ' If the previous sample is Nothing, reading its TimeStamp throws, and the catch
            ' leaves the interval at 0. For example, samples 2.5 s apart give 2500 ms, plotted as
            ' 2.5.
            Try
                l_LengthInMs = (l_CurrentTrendData.TimeStamp - l_PreviousTrendData.TimeStamp).TotalMilliseconds
            Catch ex As Exception

            End Try
        End If


        'Add the value in sec 
        m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, _
                              New Double() {l_LengthInMs / 1000.0})

        ' Lets the UI process pending messages after each point of a bulk load.
        Application.DoEvents()
    End Sub

    Public Overrides Sub UpdateAllDataBegin()

        m_TrendCtrl.Clear()

    End Sub

    'Nested Call
    Public Overrides Sub UpdateAllDataEnd()

        ' Rescales once after the bulk load, then sets the seconds captions again after the
        ' autoscale.
        m_TrendCtrl.SetScale()
        m_TrendCtrl.AutoScale()
        m_TrendCtrl.UnitText = "s"
        m_TrendCtrl.YAxisText = "s"

    End Sub

    Public Overrides Sub UpdateRecordingData()

        m_TrendCtrl.ResetPositionCursor()
        If Not m_StorageManager.GetLatestData Is Nothing Then

            Dim l_CurrentTrendData As CTrendData = m_StorageManager.GetLatestData

            ' Same rule as UpdateAllData, applied to the newest index: index 0 plots 0 s, and
            ' later indices plot the gap to the index before.
            If m_StorageManager.GetLatestDataIndex() <= 0 Then
                m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, New Double() {0.0})
            Else
                Dim l_PreviousTrendData As CTrendData = m_StorageManager.GetDataByIndex(m_StorageManager.GetLatestDataIndex - 1)
                Dim l_LengthInMs As Double = 0
                Try
                    Dim l_Interval As TimeSpan = l_CurrentTrendData.TimeStamp - l_PreviousTrendData.TimeStamp
                    l_LengthInMs = l_Interval.TotalMilliseconds
                Catch ex As Exception

                End Try

                m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, New Double() {l_LengthInMs / 1000.0})

            End If

            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            m_TrendCtrl.UnitText = "s"
            m_TrendCtrl.YAxisText = "s"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()

    End Sub

    ' Nested call
    Public Overrides Sub UpdateToSpecialData()

        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendCtrl.Clear()
        Else

            ' The point count is taken as the next storage index to load, and indices from there
            ' up to the latest are appended.
            If m_StorageManager.GetLatestDataIndex + 1 > m_TrendCtrl.Count Then

                For i As Integer = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex

                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then

                        Dim l_CurrentTrendData As CTrendData = m_StorageManager.GetDataByIndex(i)

                        If i <= 0 Then
                            m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, New Double() {0.0})
                        Else
                            Dim l_PreviousTrendData As CTrendData = m_StorageManager.GetDataByIndex(i - 1)

                            Dim l_LengthInMs As Double = 0
                            If l_CurrentTrendData IsNot Nothing Then
                                Try
                                    l_LengthInMs = (l_CurrentTrendData.TimeStamp - l_PreviousTrendData.TimeStamp).TotalMilliseconds
                                Catch ex As Exception

                                End Try
                            End If


                            'Add the value in sec 
                            m_TrendCtrl.AddValues(l_CurrentTrendData.TimeStamp, _
                                                  New Double() {l_LengthInMs / 1000.0})

                            ' If DoEventsKeepsPoints returns False, the whole method ends here and
                            ' skips the rescale and the cursor move below.
                            If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                        End If

                    End If
                Next

                m_TrendCtrl.SetScale()
                m_TrendCtrl.AutoScale()
                m_TrendCtrl.UnitText = "s"
                m_TrendCtrl.YAxisText = "s"

            End If

            ' The cursor follows the current index whether or not new points were added.
            m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

        End If

    End Sub

    Public Overrides Sub UpdateToNextData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    Public Overrides Sub UpdateToPreviousData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

    End Sub

#End Region

    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region


    Private Const RECORDING_TIME_INTERVAL As String = "Trend.RecordingTimeInterval"

End Class
