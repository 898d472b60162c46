Imports JALDETO.GUI
Imports JALDETO.Component
Imports PvcProject.AnalysisFunctions
Imports System.Windows.Forms
Imports ProcessValueContainer
Imports ProcessValueContainer.Component

Public Class CReflectionValue
    Inherits CSensorTrend

    Private Const NAME_REFLECTION_VALUE As String = "Trend.Reflection"


    ''' <summary>
    ''' One trend only, so Trends(0) and series 0 are the whole chart.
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

    Protected Overrides Sub SetConfig(ByVal a_TrendConfigCtrl As CDeviceVariablesConfigCtrl)
        m_TrendCtrl.NoOfVisibleValues = a_TrendConfigCtrl.NoOfVisibleValues
        m_TrendCtrl.ShowDot = a_TrendConfigCtrl.ValueMarksVisible
        m_TrendCtrl.LegendVisible = a_TrendConfigCtrl.LegendVisible
        ' Series 0 is the single reflection trend created in MyInitialize.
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

    Public Overrides Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)

        m_ControlName = a_Translator.GetEntry(NAME_REFLECTION_VALUE)
        m_TrendCtrl.YAxisText = "[UNIT]"

        m_TrendCtrl.SetTrendNames(New String() {m_ControlName})
    End Sub

    ''' <summary>
    ''' Requires a CTrendData at index; the result is used without a Nothing check.
    ''' </summary>
    Public Overrides Sub UpdateAllData(ByVal index As Integer)
        Dim aTrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(index), CTrendData)
        m_TrendCtrl.AddValues(aTrendData.TimeStamp, New Double() {aTrendData.MeasurementValues.ReflectionValue})
    End Sub

    Public Overrides Sub UpdateAllDataBegin()
        m_TrendCtrl.Clear()
    End Sub

    Public Overrides Sub UpdateAllDataEnd()
        m_TrendCtrl.SetScale()
        m_TrendCtrl.AutoScale()
        'Manual Changes
        m_TrendCtrl.UnitText = "%"
        m_TrendCtrl.YAxisText = "[UNIT]"
    End Sub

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

        ' Runs even when no latest record exists, so the view always jumps to the end while
        ' recording.
        m_TrendCtrl.SetScrollbarToLastValue()
    End Sub

    Public Overrides Sub UpdateToSpecialData()
        If m_StorageManager.GetCurrentIndex() = -1 Then
            m_TrendCtrl.Clear()
            Exit Sub
        End If
        ' Appends only records past those already plotted. For example, with Count 7 and latest
        ' index 9, indices 7 to 9 are added.
        If m_StorageManager.GetLatestDataIndex() + 1 > m_TrendCtrl.Count Then
            'nur neue Values hinzufuegen
            For i As Integer = m_TrendCtrl.Count To m_StorageManager.GetLatestDataIndex()
                ' Missing records are skipped rather than plotted.
                If m_StorageManager.GetDataByIndex(i) Is Nothing = False Then
                    Dim aTrendData As CTrendData = CType(m_StorageManager.GetDataByIndex(i), CTrendData)
                    If Not aTrendData Is Nothing Then
                        m_TrendCtrl.AddValues(aTrendData.TimeStamp, New Double() {aTrendData.MeasurementValues.ReflectionValue})
                        ' DoEvents keeps the UI responsive during long appends, but it lets other
                        ' handlers run in between.
                        Application.DoEvents()
                    End If
                End If
            Next
            m_TrendCtrl.SetScale()
            m_TrendCtrl.AutoScale()
            'Manual Changes
            m_TrendCtrl.UnitText = "%"
            m_TrendCtrl.YAxisText = "[UNIT]"
        End If
        ' The cursor position is the storage index, which assumes one plotted point per stored
        ' record.
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End Sub

    Public Overrides Sub UpdateToNextData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End Sub

    Public Overrides Sub UpdateToPreviousData()
        m_TrendCtrl.SetPositionCursor(m_StorageManager.GetCurrentIndex())
    End Sub

    ''' <summary>
    ''' The reflection trend stays hidden until selected.
    ''' </summary>
    Public Overrides ReadOnly Property ShowYourselfAtBeginning() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
