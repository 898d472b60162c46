''' <summary>
''' Settings panel for CTimeSignalDisplay. It holds only the X axis group box and has no selection
''' list or show-all option.
''' </summary>
Public Class CTimeSignalDisplayConfig
    Private m_SpectrumCtrl As CTimeSignalDisplay

    Private m_UnitText As String = "m"
    Private m_CbxVal1 As String = "Val1"
    Private m_CbxVal2 As String = "Val2"


    Private Const NAME_BLOCK_NUMBER As String = "Trend.Spectrum.SpectrumLines"
    Private Const NAME_METERS As String = "Trend.Spectrum.ValueInMeters"
    Private Const NAME_X_AXIS As String = "Trend.Spectrum.XAxis"

    Private Const BLOCK_NUMBERS As Integer = 0
    Private Const VALUE_IN_METERS As Integer = 1

    ''' <summary>
    ''' Initialisiert das Objekt für die DesignTime
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Initialisiert das Objekt für die RunTime
    ''' </summary>
    ''' <param name="a_SpectrumCtrl">Konfigurierendes spectrum</param>
    Public Sub New(ByVal a_SpectrumCtrl As CTimeSignalDisplay)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_SpectrumCtrl = a_SpectrumCtrl

    End Sub

    ''' <summary>
    ''' Only the group box title is shown; the two entry texts are stored in fields.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        m_CbxVal1 = a_Translator.GetEntry(NAME_BLOCK_NUMBER)
        m_CbxVal2 = a_Translator.GetEntry(NAME_METERS)
        gbx_XAxis.Text = a_Translator.GetEntry(NAME_X_AXIS)
    End Sub

    ''' <summary>
    ''' Only stores the unit. Nothing is rebuilt or passed to the display here, unlike
    ''' CSpectrumDisplayConfig.SetUnit.
    ''' </summary>
    Public Sub SetUnit(ByVal a_UnitText As String)
        m_UnitText = a_UnitText
    End Sub
End Class
