''' <summary>
''' Config panel for a CCorrectedSpectrumDisplay that switches the display's x axis between spectrum
''' line numbers and length in the current unit. The display passes itself in through the
''' constructor and later calls SetLanguage and SetUnit, each of which rebuilds the two-item combo
''' box while keeping the selected index. Changing the selection writes the axis option and text to
''' the display and resets its scale; the show-all check box applies only to the length axis.
''' </summary>
Public Class CCorrectedSpectrumDisplayConfig

#Region "Constants"
    Private Const NAME_BLOCK_NUMBER As String = "Trend.Spectrum.SpectrumLines"
    Private Const NAME_METERS As String = "Trend.Spectrum.ValueInMeters"
    Private Const NAME_X_AXIS As String = "Trend.Spectrum.XAxis"
    Private Const NAME_SHOW_ALL As String = "Trend.ShowAll"

    Private Const BLOCK_NUMBERS As Integer = 0
    Private Const VALUE_IN_METERS As Integer = 1
#End Region

#Region " Private Variables "

    Private m_SpectrumCtrl As CCorrectedSpectrumDisplay
    ''' <summary>
    ''' Unit name put in place of "[m]" in the second combo entry and in the length axis text; stays
    ''' "m" until SetUnit is called.
    ''' </summary>
    Private m_UnitText As String = "m"
    Private m_CbxVal1 As String = "Val1"
    Private m_CbxVal2 As String = "Val2"

#End Region

    ''' <summary>
    ''' m_SpectrumCtrl stays Nothing here, while the event handlers write to it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal a_SpectrumCtrl As CCorrectedSpectrumDisplay)
        MyBase.New()
        InitializeComponent()
        m_SpectrumCtrl = a_SpectrumCtrl
    End Sub

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        m_CbxVal1 = a_Translator.GetEntry(NAME_BLOCK_NUMBER)
        m_CbxVal2 = a_Translator.GetEntry(NAME_METERS)
        CheckBoxShowAll.Text = a_Translator.GetEntry(NAME_SHOW_ALL)
        Me.CreateCombobox()

        gbx_XAxis.Text = a_Translator.GetEntry(NAME_X_AXIS)
    End Sub

    Public Sub SetUnit(ByVal a_UnitText As String)
        m_UnitText = a_UnitText
        CreateCombobox()
    End Sub

    ''' <summary>
    ''' Keeps the previous selection across rebuilds, and with none (-1), as on the first build,
    ''' picks the length entry; setting SelectedIndex after the clear raises SelectedIndexChanged,
    ''' so each rebuild reapplies the axis settings and resets the scale.
    ''' </summary>
    Private Sub CreateCombobox()

        Dim lSelectedIndex As Integer = cbx_XAxisSelection.SelectedIndex
        cbx_XAxisSelection.Items.Clear()
        cbx_XAxisSelection.Items.Add(m_CbxVal1)
        ' An entry containing "[m]" with unit ft shows "[ft]" there instead; a translation without
        ' "[m]" keeps its text unchanged.
        cbx_XAxisSelection.Items.Add(m_CbxVal2.Replace("[m]", "[" + m_UnitText + "]"))
        If lSelectedIndex = -1 Then
            lSelectedIndex = VALUE_IN_METERS
        End If
        cbx_XAxisSelection.SelectedIndex = lSelectedIndex
    End Sub

    Private Sub cbx_XAxisSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_XAxisSelection.SelectedIndexChanged
        Select Case cbx_XAxisSelection.SelectedIndex
            ' Unchecking the hidden check box also runs its handler, which turns
            ' XAxisShowAllIndices off.
            Case BLOCK_NUMBERS
                m_SpectrumCtrl.XAxisOption = CSpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.SpectrumLines
                m_SpectrumCtrl.XAxisText = cbx_XAxisSelection.SelectedItem.ToString
                m_SpectrumCtrl.ResetScale()
                CheckBoxShowAll.Visible = False 'property not used when show all spectrum lines is active
                CheckBoxShowAll.Checked = False 'property is reseted

            Case VALUE_IN_METERS
                m_SpectrumCtrl.XAxisOption = CSpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.LengthInMeters
                m_SpectrumCtrl.XAxisText = "[" + m_UnitText + "]"
                m_SpectrumCtrl.ResetScale()
                CheckBoxShowAll.Visible = True 'property is used when length in meters is active
        End Select
    End Sub

    Private Sub CheckBoxShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShowAll.CheckedChanged
        m_SpectrumCtrl.XAxisShowAllIndices = CheckBoxShowAll.Checked
    End Sub

End Class
