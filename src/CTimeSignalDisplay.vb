' Draws the raw ADC samples of the data manager's current record in the inherited chart. When no
' record exists it clears the chart. When the record lacks a time signal it hides the chart behind
' a centered red label. All navigation calls redraw whichever record is current. SetStorageManager
' must come before any update, because every update path reads m_DataManager. SetLanguage supplies
' the label text, the bracketed axis captions and the names that ControlName and GroupName return.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart.Extended
Imports ProcessValueContainer.Interfaces
Imports JALDETO.GUI

Partial Public Class CTimeSignalDisplay
    Inherits CTimeSignalDisplayTwoWirePlatform
    Implements ProcessValueContainer.Interfaces.ITrendControl

    ''' <summary>
    ''' This label is built in code rather than by the designer and swaps visibility with Chart1.
    ''' </summary>
    Protected lbl_ValueNotValid As Label

    ' Prozessvaluecontrainer
    Private m_DataManager As IDataManager

    ''' <summary>
    ''' Holds the untranslated key until SetLanguage replaces it with its translation.
    ''' </summary>
    Private m_ControlName As String = NAME_SPECTRUM
    Private m_GroupName As String = "Spectra"

    ''' <summary>
    ''' A value of -1 means no record has been drawn yet. It takes the record's unit code whenever
    ''' that code differs.
    ''' </summary>
    Private m_PreviousUnitCode As Integer = -1


    Protected Const NAME_VALUE_NOT_AVAILABLE As String = "Trend.ValueNotAvailable"
    Private Const NAME_X_AXIS_SAMPLE_NUMBER As String = "Trend.TimeSignal.SampleNumber"
    Private Const NAME_Y_AXIS_ADC_VALUE As String = "Trend.TimeSignal.ADC_Value"
    Private Const NAME_GROUP As String = "Trend.GroupNameSpectrum"
    Private Const NAME_SPECTRUM As String = "Trend.Spectrum.TimeSignal"

    Private Const ADDITIONAL_DISTANCE_VALUE As Double = 0.3

    ''' <summary>
    ''' InitializeLabel runs after InitializeComponent so that the control's size, used for
    ''' centering, is already set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeLabel()
    End Sub

    Protected Sub CenterLabel()
        ' For a 400x300 control and the 150x40 label, the label's top left is (125, 130).
        lbl_ValueNotValid.Location = New System.Drawing.Point(CInt(Me.Width / 2 - lbl_ValueNotValid.Width / 2), CInt(Me.Height / 2 - lbl_ValueNotValid.Height / 2))
    End Sub

    ''' <summary>
    ''' The label is re-centered on every call because the control may have been resized since the
    ''' label was created.
    ''' </summary>
    Protected Sub SetValidState(ByVal a_Valid As Boolean)
        CenterLabel()
        Chart1.Visible = a_Valid
        lbl_ValueNotValid.Visible = Not a_Valid
    End Sub

    Protected Sub InitializeLabel()
        lbl_ValueNotValid = New Label
        lbl_ValueNotValid.ForeColor = Color.Red
        lbl_ValueNotValid.BackColor = Color.White
        ' AutoSize is off so that the fixed 150x40 size used by CenterLabel holds for any text.
        lbl_ValueNotValid.AutoSize = False
        lbl_ValueNotValid.Size = New System.Drawing.Size(150, 40)
        lbl_ValueNotValid.BorderStyle = BorderStyle.FixedSingle
        lbl_ValueNotValid.TextAlign = ContentAlignment.MiddleCenter
        CenterLabel()
        Controls.Add(lbl_ValueNotValid)
    End Sub


    ''' <summary>
    ''' Draws the time signal
    ''' </summary>
    Public Sub SetTimeSignalData()
        Dim ltmpObj As Object
        Dim lTrendData As CTrendData

        ' A current index of -1 means the manager holds no record.
        If m_DataManager.GetCurrentIndex = -1 Then
            'There is no valid data
            ClearChart(False)
            Return
        End If
        ltmpObj = m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex)

        If (ltmpObj IsNot Nothing) Then

            ' This conversion from Object raises InvalidCastException if the stored record is not
            ' a CTrendData.
            lTrendData = ltmpObj
            ' AndAlso stops at the first missing part, so no member of a null object is read.
            If (lTrendData IsNot Nothing) AndAlso (lTrendData.AnalysisData IsNot Nothing) AndAlso (lTrendData.AnalysisData.getTimeSignalAsUInt16 IsNot Nothing) Then
                SetValidState(True)
                lbl_TimeStamp.Text = lTrendData.TimeStamp.ToString
                DrawTimeSignal(GetSpectrum(lTrendData.AnalysisData))

                If (m_PreviousUnitCode <> lTrendData.FullConfiguration.LengthUnitCodeAndClass) Then
                    m_PreviousUnitCode = lTrendData.FullConfiguration.LengthUnitCodeAndClass
                End If
            Else
                SetValidState(False)
            End If


        Else
            ClearChart(False)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the record's UInt16 samples in the structure that DrawTimeSignal takes.
    ''' </summary>
    Private Function GetSpectrum(ByVal a_AnalysisData As CAnalysisData) As TTimeSignalDataTwoWirePlatform
        Dim l_TimeSignal As TTimeSignalDataTwoWirePlatform

        l_TimeSignal = New TTimeSignalDataTwoWirePlatform
        l_TimeSignal.sigField = a_AnalysisData.getTimeSignalAsUInt16

        Return l_TimeSignal
    End Function

    ''' <summary>
    ''' Must be called before any Update method, since they all read the manager.
    ''' </summary>
    Public Sub SetStorageManager(ByVal mySorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements ProcessValueContainer.Interfaces.ITrend.SetStorageManager
        m_DataManager = mySorageManager
    End Sub


    ''' <summary>
    ''' Returns no configuration control.
    ''' </summary>
    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ProcessValueContainer.Interfaces.ITrend.ConfigControl
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ProcessValueContainer.Interfaces.ITrend.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ControlName() As String Implements ProcessValueContainer.Interfaces.ITrend.ControlName
        Get
            Return m_ControlName
        End Get
    End Property

    ''' <summary>
    ''' The minimum size is whatever size the control currently has.
    ''' </summary>
    Public Function getMinSize() As Size Implements ProcessValueContainer.Interfaces.ITrend.getMinSize
        Return Size
    End Function

    Public ReadOnly Property GroupName() As String Implements ProcessValueContainer.Interfaces.ITrend.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' The axis captions are wrapped in brackets, for example "[Sample number]".
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
        lbl_ValueNotValid.Text = a_Translator.GetEntry(NAME_VALUE_NOT_AVAILABLE)
        m_ControlName = a_Translator.GetEntry(NAME_SPECTRUM)
        XAxisText = "[" & a_Translator.GetEntry(NAME_X_AXIS_SAMPLE_NUMBER) & "]"
        YAxisText = "[" & a_Translator.GetEntry(NAME_Y_AXIS_ADC_VALUE) & "]"
        m_GroupName = a_Translator.GetEntry(NAME_GROUP)
    End Sub

    ''' <summary>
    ''' All navigation updates redraw the current index; moving the index is left to the data
    ''' manager.
    ''' </summary>
    Public Sub UpdateRecordingData() Implements ProcessValueContainer.Interfaces.ITrend.UpdateRecordingData
        SetTimeSignalData()
    End Sub

    Public Sub UpdateToNextData() Implements ProcessValueContainer.Interfaces.ITrend.UpdateToNextData
        SetTimeSignalData()
    End Sub

    Public Sub UpdateToPreviousData() Implements ProcessValueContainer.Interfaces.ITrend.UpdateToPreviousData
        SetTimeSignalData()
    End Sub

    ''' <summary>
    ''' Per-index calls in a bulk update do nothing, because drawing happens once in
    ''' UpdateAllDataEnd.
    ''' </summary>
    Public Sub UpdateAllData(ByVal index As Integer) Implements ProcessValueContainer.Interfaces.ITrend.UpdateAllData
    End Sub

    ''' <summary>
    ''' The chart is cleared at the start of a bulk update.
    ''' </summary>
    Public Sub UpdateAllDataBegin() Implements ProcessValueContainer.Interfaces.ITrend.UpdateAllDataBegin
        ClearChart(True)
    End Sub

    ''' <summary>
    ''' Repeats the drawing of SetTimeSignalData without its early -1 check, so on index -1 the
    ''' result depends on what GetDataByIndex returns.
    ''' </summary>
    Public Sub UpdateAllDataEnd() Implements ProcessValueContainer.Interfaces.ITrend.UpdateAllDataEnd
        Dim ltmpObj As Object
        Dim lTrendData As CTrendData
        ltmpObj = m_DataManager.GetDataByIndex(m_DataManager.GetCurrentIndex)

        If (ltmpObj IsNot Nothing) Then

            lTrendData = ltmpObj
            If (lTrendData IsNot Nothing) AndAlso (lTrendData.AnalysisData IsNot Nothing) AndAlso (lTrendData.AnalysisData.getTimeSignalAsUInt16 IsNot Nothing) Then
                SetValidState(True)
                lbl_TimeStamp.Text = lTrendData.TimeStamp.ToString
                DrawTimeSignal(GetSpectrum(lTrendData.AnalysisData))

                If (m_PreviousUnitCode <> lTrendData.FullConfiguration.LengthUnitCodeAndClass) Then
                    m_PreviousUnitCode = lTrendData.FullConfiguration.LengthUnitCodeAndClass
                End If
            Else
                SetValidState(False)
            End If


        Else
            ClearChart(False)
        End If
    End Sub

    Public Sub UpdateToSpecialData() Implements ProcessValueContainer.Interfaces.ITrend.UpdateToSpecialData
        ' Clears the chart with True instead of False when there is no real record, as in
        ' UpdateAllDataBegin.
        If m_DataManager.GetCurrentIndex = -1 Then
            ' It is only a virtual data record
            ClearChart(True)
            Return
        End If

        SetTimeSignalData()

        ' For printing. update all labels.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The control is not shown at start, nor is a config control.
    ''' </summary>
    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowConfigControlAtBeginning
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ProcessValueContainer.Interfaces.ITrendControl.ShowYourselfAtBeginning
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ConfigControlName() As String Implements ProcessValueContainer.Interfaces.ITrendControl.ConfigControlName
        Get
            Return Nothing
        End Get
    End Property
End Class
