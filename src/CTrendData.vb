''' <summary>
''' Bundles one recording's data objects with a timestamp and, at construction, derives a corrected
''' spectrum by subtracting the empty spectrum line by line from the analysis spectrum. The
''' constructor stores the references and then calls CreateCorrectedSpectrum, which reads the stored
''' empty spectrum, analysis data and configuration, so those fields must be set first. After
''' construction every member is read-only.
''' </summary>
<Serializable()> _
Public Class CTrendData

    Private m_MeasurementData As CMeasurementData
    Private m_EmptySpectrumData As CEmptySpectrumData
    Private m_AnalysisData As CAnalysisData
    ''' <summary>
    ''' The only field computed here; it stays Nothing when either the empty spectrum or the
    ''' analysis data is missing.
    ''' </summary>
    Private m_CorrectedSpectrum As CCorrectedSpectrum
    Private m_FullConfiguration As CFullConfiguration
    Private m_ConversionTableData As CConversionTable
    Private m_HeaderInfo As CHeaderInfo
    Private m_ErrorData As CErrorData
    Private m_TimeStamp As Date


    Public Sub New(ByVal a_MeasurementData As CMeasurementData, ByVal a_EmptySpectrumData As CEmptySpectrumData, ByVal a_AnalysisData As CAnalysisData, ByVal a_FullConfiguration As CFullConfiguration, ByVal a_ConversionTableData As CConversionTable, ByVal a_HeaderInfo As CHeaderInfo, ByVal a_ErrorData As CErrorData, ByVal a_TimeStamp As Date)
        Me.m_MeasurementData = a_MeasurementData
        Me.m_EmptySpectrumData = a_EmptySpectrumData
        Me.m_AnalysisData = a_AnalysisData
        Me.m_FullConfiguration = a_FullConfiguration
        Me.m_ConversionTableData = a_ConversionTableData
        Me.m_HeaderInfo = a_HeaderInfo
        Me.m_ErrorData = a_ErrorData

        ' Must follow the assignments above because CreateCorrectedSpectrum reads those fields; it
        ' does not use the timestamp.
        CreateCorrectedSpectrum()


        Me.m_TimeStamp = a_TimeStamp


    End Sub

    Private Sub CreateCorrectedSpectrum()
        If Me.m_EmptySpectrumData IsNot Nothing And Me.m_AnalysisData IsNot Nothing Then
            Dim minimumLength As Integer = Integer.MaxValue
            If Me.m_EmptySpectrumData.EmptySpectrumLong.Length < minimumLength Then
                minimumLength = Me.m_EmptySpectrumData.EmptySpectrumLong.Length
            End If
            If Me.m_AnalysisData.SpectrumLong.Length < minimumLength Then
                minimumLength = Me.m_AnalysisData.SpectrumLong.Length
            End If

            ' The result always has the analysis spectrum's length, whatever the empty spectrum's
            ' length.
            Me.m_CorrectedSpectrum = New CCorrectedSpectrum(Me.m_AnalysisData.SpectrumLong.Length)

            For i As Integer = 0 To Me.m_AnalysisData.SpectrumLong.Length - 1
                Dim actualValue As Long = 0
                If i < minimumLength Then
                    actualValue = Me.m_AnalysisData.SpectrumLong(i) - Me.m_EmptySpectrumData.EmptySpectrumLong(i)
                    ' Negative differences are clamped: an analysis value of 80 minus an empty
                    ' value of 100 gives 0, not -20.
                    If actualValue < 0 Then
                        actualValue = 0
                    End If
                Else
                    actualValue = Me.m_AnalysisData.SpectrumLong(i)
                End If


                If Me.m_FullConfiguration IsNot Nothing Then    'Knowledge of the FullConfiguration is needed to determine, if empty spectrum correction is enabled
                    ' A value of 0 stores the raw analysis line; any other value, or a missing
                    ' configuration, stores the subtracted value.
                    If Me.m_FullConfiguration.EmptySpectrumEnabled = 0 Then
                        Me.m_CorrectedSpectrum.addSpectrumLineAtIndex(Me.m_AnalysisData.SpectrumLong(i), i)
                    Else
                        Me.m_CorrectedSpectrum.addSpectrumLineAtIndex(actualValue, i)
                    End If
                Else
                    Me.m_CorrectedSpectrum.addSpectrumLineAtIndex(actualValue, i)
                End If

            Next

        End If

    End Sub

    Public ReadOnly Property MeasurementValues() As CMeasurementData
        Get
            Return Me.m_MeasurementData
        End Get
    End Property

    Public ReadOnly Property EmptySpectrumData() As CEmptySpectrumData
        Get
            Return Me.m_EmptySpectrumData
        End Get
    End Property

    Public ReadOnly Property AnalysisData() As CAnalysisData
        Get
            Return Me.m_AnalysisData
        End Get
    End Property

    Public ReadOnly Property CorrectedSpectrum() As CCorrectedSpectrum
        Get
            Return Me.m_CorrectedSpectrum
        End Get
    End Property

    Public ReadOnly Property FullConfiguration() As CFullConfiguration
        Get
            Return Me.m_FullConfiguration
        End Get
    End Property

    Public ReadOnly Property ConversionTableData() As CConversionTable
        Get
            Return Me.m_ConversionTableData
        End Get
    End Property

    Public ReadOnly Property HeaderInfo() As CHeaderInfo
        Get
            Return Me.m_HeaderInfo
        End Get
    End Property
    Public ReadOnly Property ErrorData() As CErrorData
        Get
            Return Me.m_ErrorData
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As Date
        Get
            Return Me.m_TimeStamp
        End Get
    End Property

End Class
