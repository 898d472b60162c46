' Shows NE107 diagnosis events as an error trend chart that plugs into the trend host through
' ITrendControl. The constructor reads the event list from a definition in the assembly's folder,
' classifies each event by its category byte and builds the CErrorTrend chart.
' GetDiagnosisStatusFlags turns each stored sample's detailed status words into one on/off flag
' per event, and the flags are appended to the chart. Samples arrive one at a time while
' recording, or in bulk between UpdateAllDataBegin and UpdateAllDataEnd. The point count plus
' m_SkippedSamples tracks how far storage has been loaded, so both paths that clear the chart also
' zero the counter.
Imports JALDETO.GUI
Imports ProcessValueContainer.Interfaces
Imports CommonCtrls

Public Class ErrorTracking
    Implements ITrendControl

#Region "Private data"
    ''' <summary>
    ''' Chart control created in MyInitialize with one row per event; all data and cursor calls are
    ''' forwarded to it.
    ''' </summary>
    Private m_TrendControl As CErrorTrend

#Region "Interfaces"
    Private m_StorageManager As ProcessValueContainer.Interfaces.IDataManager
#End Region

    Private m_Translator As CJaldetoPrivateGUITranslator = Nothing
    ''' <summary>
    ''' Default captions, shown until SetLanguage replaces them with translated entries.
    ''' </summary>
    Private m_GroupName As String = "Trend Graphs"
    Private m_ControlName As String = "Error Tracking"
    Private m_ConfigCtrlName As String = "Configuration"

    Private m_ErrorViewInitialized As Boolean = False

    ' Storage samples that were Nothing and added no point since the chart was last cleared.
    Private m_SkippedSamples As Integer = 0

    ''' <summary>
    ''' Event list (names, groups, bit numbers, categories) read once in MyInitialize; its index
    ''' order fixes the row order of the chart and of every flag array.
    ''' </summary>
    Private m_EventInformation As CErrorEventInformation = Nothing
    Private m_NE107Information As CErrorTrendNE107 = Nothing

#End Region

#Region "Private WithEvents"
    ''' <summary>
    ''' Created in MyInitialize; its ConfigDataChanged event feeds the visible value count into the
    ''' chart.
    ''' </summary>
    Private WithEvents m_ConfigControl As ErrorTrackingConfigCtrl = Nothing
#End Region

    ''' <summary>
    ''' Bit positions within an event's one-byte error category; BitArray numbers bits from the
    ''' least significant, so bit 7 is the top bit.
    ''' </summary>
    Private Const FAILURE_BIT_INDEX As Integer = 7
    Private Const FUNCTION_CHECK_BIT_INDEX As Integer = 4
    Private Const OUT_OF_SPECIFICATION_BIT_INDEX As Integer = 5
    Private Const MAINTENANCE_REQUIRED_BIT_INDEX As Integer = 2
    Private Const INFORMATION_BIT_INDEX As Integer = 0

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyInitialize()

    End Sub

#Region "ITrendControl"

#Region "General methods and properties"
    Private Sub MyInitialize()

        '------------------------------------------------------------------------------------------------------
        '                                   Error Groups
        '------------------------------------------------------------------------------------------------------
        'Create Error Event Information
        m_NE107Information = New CErrorTrendNE107(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "NE107_EVENT_GROUPS")
        'Get all available event names and their status bitfield index 0 -31
        m_EventInformation = m_NE107Information.GetNe107EventNames()

        ' One diagnosis entry per event, indexed the same as m_EventInformation.
        Dim l_Diagnosis(m_EventInformation.GetSize() - 1) As CErrorTrend.TDiagnosisInformation

        For i As Integer = 0 To l_Diagnosis.Length - 1
            l_Diagnosis(i).Text = m_EventInformation.GetEventName(i)
            ' The category byte goes into a one-element array because BitArray is built from a
            ' byte array.
            Dim l_StatusByte(0) As Byte
            l_StatusByte(0) = m_EventInformation.GetErrorCategory(i)
            Dim l_StatusBitArray As New System.Collections.BitArray(l_StatusByte)

            ' The checks run from failure to information and each match overwrites the last, so
            ' the lowest category bit that is set wins: a category of &H84 (bits 7 and 2) ends as
            ' MAINT_REQUIRED. With none of the five bits set, the entry keeps its default
            ' ErrorType.
            If l_StatusBitArray.Get(FAILURE_BIT_INDEX) Then
                l_Diagnosis(i).ErrorType = CErrorTrend.TErrorType.FAILURE
            End If
            If l_StatusBitArray.Get(FUNCTION_CHECK_BIT_INDEX) Then
                l_Diagnosis(i).ErrorType = CErrorTrend.TErrorType.FUNCTION_CHECK
            End If
            If l_StatusBitArray.Get(OUT_OF_SPECIFICATION_BIT_INDEX) Then
                l_Diagnosis(i).ErrorType = CErrorTrend.TErrorType.OUT_OF_SPECIFICATION
            End If
            If l_StatusBitArray.Get(MAINTENANCE_REQUIRED_BIT_INDEX) Then
                l_Diagnosis(i).ErrorType = CErrorTrend.TErrorType.MAINT_REQUIRED
            End If
            If l_StatusBitArray.Get(INFORMATION_BIT_INDEX) Then
                l_Diagnosis(i).ErrorType = CErrorTrend.TErrorType.INFORMATION

            End If

        Next

        ' The config control must exist before SetLanguage is called, since SetLanguage forwards
        ' the translator to it.
        m_ConfigControl = New ErrorTrackingConfigCtrl

        m_TrendControl = New CErrorTrend(l_Diagnosis)

        Me.Controls.Add(m_TrendControl)
        m_TrendControl.Dock = DockStyle.Fill

    End Sub

    ''' <summary>
    ''' Returns one flag per event, in event order, so the array lines up with the chart rows built
    ''' in MyInitialize. For each event, the status word of its group is taken from DetailedStatus
    ''' and turned into bytes, and the bit at the event's number is read.
    ''' </summary>
    Private Function GetDiagnosisStatusFlags(ByVal a_ErrorData As CErrorData) As Boolean()

        Dim l_DiagnosisInformation(m_EventInformation.GetSize() - 1) As Boolean

        For i As Integer = 0 To m_EventInformation.GetSize() - 1

            Dim l_BitIndex As Integer = m_EventInformation.GetEventNumber(i)
            Dim l_StatusWord As Byte() = CByteArrayHelperRecordingFile.Int32ToByteArray(a_ErrorData.DetailedStatus(m_EventInformation.GetEventGroupNumber(i)))
            ' Reversing the bytes changes which byte supplies bits 0 to 7, since BitArray takes
            ' bit 0 from the lowest bit of the first byte and continues through the later bytes.
            Array.Reverse(l_StatusWord)

            Dim l_StatusBitArray As New System.Collections.BitArray(l_StatusWord)
            If l_StatusBitArray.Get(l_BitIndex) Then
                l_DiagnosisInformation(i) = True
            Else
                l_DiagnosisInformation(i) = False
            End If


        Next

        Return l_DiagnosisInformation


    End Function

    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ITrendControl.ConfigControl
        Get
            Return m_ConfigControl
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

    Public Function getMinSize() As System.Drawing.Size Implements ITrendControl.getMinSize
        ' Reports the control's current size as its minimum size.
        Return MyBase.Size
    End Function

    Public ReadOnly Property GroupName() As String Implements ITrendControl.GroupName
        Get
            Return m_GroupName
        End Get
    End Property

    ''' <summary>
    ''' Needs the event list and the config control from MyInitialize, and is called again after
    ''' each chart clear so the labels are put back.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage
        m_Translator = a_Translator
        m_GroupName = m_Translator.GetEntry(ErrorTracking.NAME_GROUP)
        m_ControlName = m_Translator.GetEntry(ErrorTracking.NAME_ERROR_TREND)

        If Not m_EventInformation Is Nothing Then

            Dim l_Names(m_EventInformation.GetSize() - 1) As String

            For i As Integer = 0 To m_EventInformation.GetSize() - 1
                ' Any '$' characters are removed from an event name before it is used as a
                ' translation key.
                l_Names(i) = m_Translator.GetEntry(m_EventInformation.GetEventName(i).Replace("$", ""))
            Next

            m_TrendControl.SetLabelTexts(l_Names)
        End If

        m_ConfigCtrlName = a_Translator.GetEntry(NAME_CONFIGURATION)
        m_ConfigControl.SetLanguage(a_Translator)
    End Sub

    Public Sub SetStorageManager(ByVal myStorageManager As ProcessValueContainer.Interfaces.IDataManager) Implements IBaseControl.SetStorageManager
        m_StorageManager = myStorageManager
    End Sub


    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements ITrendControl.ShowConfigControlAtBeginning
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements ITrendControl.ShowYourselfAtBeginning
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Update Data"

    Public Sub UpdateRecordingData() Implements ITrendControl.UpdateRecordingData

        m_TrendControl.ResetPositionCursor()

        ' A Nothing latest sample adds no point, but when storage already holds an index it is
        ' counted as skipped, so UpdateToSpecialData still starts its catch-up at the right
        ' storage index.
        If Not m_StorageManager.GetLatestData Is Nothing Then
            Dim l_TrendData As CTrendData
            l_TrendData = m_StorageManager.GetLatestData
            m_TrendControl.AddValues(l_TrendData.TimeStamp, GetDiagnosisStatusFlags(l_TrendData.ErrorData), True)

        ElseIf m_StorageManager.GetLatestDataIndex >= 0 Then
            m_SkippedSamples += 1
        End If

        m_TrendControl.SetScrollbarToLastValue()

    End Sub

    Public Sub UpdateToNextData() Implements ITrendControl.UpdateToNextData
        ' Only moves the cursor; stepping forward or back loads no data.
        m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    Public Sub UpdateToPreviousData() Implements ITrendControl.UpdateToPreviousData
        m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex)
    End Sub

    ''' <summary>
    ''' Called once per storage index between UpdateAllDataBegin and UpdateAllDataEnd; a missing
    ''' sample is counted as skipped, so count plus skipped keeps matching the next index.
    ''' </summary>
    Public Sub UpdateAllData(ByVal index As Integer) Implements ITrendControl.UpdateAllData

        Dim l_TrendData As CTrendData = m_StorageManager.GetDataByIndex(index)
        If Not l_TrendData Is Nothing Then
            Dim l_DiagnosisInformation As Boolean() = GetDiagnosisStatusFlags(l_TrendData.ErrorData)
            m_TrendControl.AddValues(l_TrendData.TimeStamp, l_DiagnosisInformation, False)
        Else
            m_SkippedSamples += 1
        End If


    End Sub

    ''' <summary>
    ''' Starts a bulk reload: it empties the chart, zeroes the skip counter that must stay in step
    ''' with it, and sets the translated event labels again when a translator is present.
    ''' </summary>
    Public Sub UpdateAllDataBegin() Implements ITrendControl.UpdateAllDataBegin
        m_TrendControl.Clear()
        m_SkippedSamples = 0
        If m_Translator IsNot Nothing Then
            Me.SetLanguage(Me.m_Translator)
        End If
    End Sub

    Public Sub UpdateAllDataEnd() Implements ITrendControl.UpdateAllDataEnd

        ' After a bulk load, the cursor goes to the newest stored sample and the chart is
        ' rescaled.
        m_TrendControl.SetPositionCursor(m_StorageManager.GetLatestDataIndex)
        m_TrendControl.SetScale()

    End Sub

    ' Nested call (UpdateCurrentData)
    Public Sub UpdateToSpecialData() Implements ITrendControl.UpdateToSpecialData

        ' A current index of -1 resets the view the same way UpdateAllDataBegin does.
        If m_StorageManager.GetCurrentIndex = -1 Then
            m_TrendControl.Clear()
            m_SkippedSamples = 0
            If m_Translator IsNot Nothing Then
                Me.SetLanguage(Me.m_Translator)
            End If

        Else

            ' The point count plus the skipped samples stands for the next storage index to load:
            ' with 10 points and a latest index of 14, indices 10 to 14 are appended.
            If m_StorageManager.GetLatestDataIndex + 1 > m_TrendControl.Count + m_SkippedSamples Then
                For i As Integer = m_TrendControl.Count + m_SkippedSamples To m_StorageManager.GetLatestDataIndex

                    If Not m_StorageManager.GetDataByIndex(i) Is Nothing Then

                        Dim l_TrendData As CTrendData = m_StorageManager.GetDataByIndex(i)
                        Dim l_DiagnosisInformation As Boolean() = GetDiagnosisStatusFlags(l_TrendData.ErrorData)
                        m_TrendControl.AddValues(l_TrendData.TimeStamp, l_DiagnosisInformation, True)

                    Else
                        ' Counting the empty index keeps later calls from reading it again.
                        m_SkippedSamples += 1
                    End If
                Next
            End If

            m_TrendControl.SetPositionCursor(m_StorageManager.GetCurrentIndex)

        End If

    End Sub

#End Region

    ' Interface property
    Public ReadOnly Property ConfigControlName() As String Implements ITrendControl.ConfigControlName
        Get
            Return m_ConfigCtrlName
        End Get
    End Property

#End Region

    ''' <summary>
    ''' NoOfVisibleValues is -1 when Show All is checked, otherwise the numeric field's value.
    ''' </summary>
    Private Sub m_ConfigCtrl_ConfigDataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ConfigControl.ConfigDataChanged
        m_TrendControl.NoOfVisibleValues = Me.m_ConfigControl.NoOfVisibleValues
    End Sub

    ''' <summary>
    ''' Translation keys used by SetLanguage.
    ''' </summary>
    Private Const NAME_GROUP As String = "Trend.GroupNameTrendGraphs"
    Private Const NAME_ERROR_TREND As String = "Trend.ErrorTrackingControlName"
    Private Const NAME_CONFIGURATION As String = "Trend.ErrorTrackingConfig"

End Class
