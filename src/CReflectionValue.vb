' A sensor trend that plots one curve, the reflection value of each stored record, against its
' time stamp. Bulk loading and UpdateToSpecialData add a point per record and put the storage
' index of each missing record in m_SkippedIndices, so the plotted count plus the skipped count
' tells how many storage indices are already handled. PlottedPosition uses the same list to turn
' the manager's current storage index into a point position for the cursor. The list is cleared
' whenever the curve is, in UpdateAllDataBegin and in the -1 branch of UpdateToSpecialData.
Imports JALDETO.GUI
Imports JALDETO.Component
Imports PvcProject.AnalysisFunctions
Imports System.Windows.Forms
Imports ProcessValueContainer
Imports ProcessValueContainer.Component
Imports System.Collections.Generic

Public Class CReflectionValue
    Inherits CSensorTrend

    Private Const NAME_REFLECTION_VALUE As String = "Trend.Reflection"

    ' Storage indices of missing records that were skipped since the last clear.
    Private m_SkippedIndices As New List(Of Integer)

    ''' <summary>
    ''' Example: skipped indices 2 and 5 with index 6 give position 4; a skipped index equal to the
    ''' argument is not subtracted.
    ''' </summary>
    Private Function PlottedPosition(ByVal a_Index As Integer) As Integer
        Dim position As Integer = a_Index
        For Each skipped As Integer In m_SkippedIndices
            If skipped < a_Index Then position -= 1
        Next
        Return position
    End Function


    ''' <summary>
    ''' Builds the single trend with unit text "none"; UpdateAllDataEnd and the later update paths
    ''' set it to "%".
    ''' </summary>
    Protected Overrides Sub MyInitialize()
        m_ControlName = "Reflection"

        Trends(0) = New CTrendCurve.TrendInfo
        Trends(0).Name = m_ControlName
        Trends(0).Color = Color.Black
        Trends(0).Unit = ""
        m_TrendCtrl = New CTrendCurve(Trends)
        Me.Controls.Add(m_TrendCtrl)
        m_TrendCtrl.Dock = DockStyle.Fill
        m_TrendCtrl.UnitText = "none"
        m_TrendCtrl.YAxisText = "[UNIT]"

    End Sub

    ''' <summary>
    ''' Only series 0 is recoloured, line and markers alike, because this trend has one curve.
    ''' </summary>
    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Color = a_TrendConfigCtrl.ReflectionColor
        m_TrendCtrl.Chart.ChartGroups(0).ChartData.SeriesList(0).SymbolStyle.Color = a_TrendConfigCtrl.ReflectionColor
    End Sub

    Public Overrides ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        Get
            'No config control for this trend
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property ConfigControlName() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The y-axis text stays the "[UNIT]" placeholder; only the trend name is translated.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)

        m_ControlName = a_Translator.GetEntry(NAME_REFLECTION_VALUE)
        m_TrendCtrl.YAxisText = "[UNIT]"

        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    ''' <summary>
    ''' A missing record adds no point and is counted as skipped.
    ''' </summary>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        ' CType of Nothing gives Nothing, so a missing record reaches the test below instead of
        ' failing in the cast.
        Dim aTrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
        If aTrendData Is Nothing Then
            m_SkippedIndices.Add(index)
            Exit Sub
        End If
        m_TrendCtrl.AddValues(aTrendData.TimeStamp, New Double() {aTrendData.MeasurementValues.ReflectionValue})
    End Sub

    Public Overrides Sub UpdateAllDataBegin()
        m_TrendCtrl.Clear()
        m_SkippedIndices.Clear()
    End Sub

    Public Overrides Sub UpdateAllDataEnd()
        m_TrendCtrl.SetScale()
        m_TrendCtrl.AutoScale()
        'Manual Changes
        m_TrendCtrl.UnitText = "%"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

    ''' <summary>
    ''' Appends the latest record without touching m_SkippedIndices, then moves the scrollbar to the
    ''' last value.
    ''' </summary>
    Public Overrides Sub UpdateRecordingData()
        m_TrendCtrl.ResetPositionCursor()
        If (m_StorageManager.GetLatestData() Is Nothing) = False Then
            Dim aTrendData As CTrendData = CType(m_StorageManager.GetLatestData(), CTrendData)
            m_TrendCtrl.AddValues(aTrendData.TimeStamp, New Double() {aTrendData.MeasurementValues.ReflectionValue})
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            'Manual Changes
            m_TrendCtrl.UnitText = "%"
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If

        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        If m_StorageManager.GetCurrentIndex() = -1 Then
            m_TrendCtrl.Clear()
            m_SkippedIndices.Clear()
            Exit Sub
        End If
        ' Appends only records past those already plotted or skipped. For example, with Count 7 and latest
        ' index 9, indices 7 to 9 are added.
        Dim handledCount As Integer = m_TrendCtrl.Count + m_SkippedIndices.Count
        ' When the latest index is below the handled count nothing is added, but the cursor below
        ' still moves.
        If m_StorageManager.GetLatestDataIndex() + 1 > handledCount Then
            'nur neue Values hinzufuegen
            For i As Integer = handledCount To m_StorageManager.GetLatestDataIndex()
                If m_StorageManager.GetDataByIndex(i) Is Nothing = False Then
                    Dim aTrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                    If Not aTrendData Is Nothing Then
                        m_TrendCtrl.AddValues(aTrendData.TimeStamp, New Double() {aTrendData.MeasurementValues.ReflectionValue})
                        ' When DoEventsKeepsPoints returns False the method returns at once,
                        ' skipping the rescale and the cursor update.
                        If Not m_TrendCtrl.DoEventsKeepsPoints() Then Exit Sub
                    End If
                Else
                    ' Recording the skip keeps handledCount in step with storage indices for the
                    ' next call.
                    m_SkippedIndices.Add(i)
                End If
            Next
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            'Manual Changes
            m_TrendCtrl.UnitText = "%"
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If
        ' The cursor position is the storage index less the skipped records before it.
        m_TrendCtrl.SetPositionCursor(PlottedPosition(m_StorageManager.GetCurrentIndex()))
    End Sub

    ''' <summary>
    ''' Next and previous only move the cursor; they add no points.
    ''' </summary>
    Public Overrides Sub UpdateToNextData()
        m_TrendCtrl.SetPositionCursor(PlottedPosition(m_StorageManager.GetCurrentIndex()))
    End Sub

    Public Overrides Sub UpdateToPreviousData()
        m_TrendCtrl.SetPositionCursor(PlottedPosition(m_StorageManager.GetCurrentIndex()))
    End Sub

    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
