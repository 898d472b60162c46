''' <summary>
''' Lets the user pick how a CSpectrumDisplay labels its x axis: by spectrum line number or by
''' length in the current unit. SetLanguage and SetUnit store the captions and unit, then rebuild
''' the combo box. Rebuilding re-selects an index, which raises SelectedIndexChanged. That handler
''' pushes the axis option, axis text and a scale reset to the display. It also shows the show-all
''' check box only in length mode, and that box's state is forwarded to the display. The handlers
''' use the display given to the second constructor, so the parameterless one is only for the
''' designer.
''' </summary>
Public Class CSpectrumDisplayConfig
    Private m_SpectrumCtrl As CSpectrumDisplay

    ''' <summary>
    ''' The unit text is put into the second combo entry and into the length-mode axis caption.
    ''' </summary>
    Private m_UnitText As String = "m"
    Private m_CbxVal1 As String = "Val1"
    Private m_CbxVal2 As String = "Val2"


    Private Const NAME_BLOCK_NUMBER As String = "Trend.Spectrum.SpectrumLines"
    Private Const NAME_METERS As String = "Trend.Spectrum.ValueInMeters"
    Private Const NAME_X_AXIS As String = "Trend.Spectrum.XAxis"
    Private Const NAME_SHOW_ALL As String = "Trend.ShowAll"

    ''' <summary>
    ''' These are item positions in the combo box, so they must match the Add order in
    ''' CreateCombobox.
    ''' </summary>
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
    Public Sub New(ByVal a_SpectrumCtrl As CSpectrumDisplay)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_SpectrumCtrl = a_SpectrumCtrl

    End Sub

    ''' <summary>
    ''' The captions must be stored before CreateCombobox runs, because it builds its items from
    ''' them.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        m_CbxVal1 = a_Translator.GetEntry(NAME_BLOCK_NUMBER)
        m_CbxVal2 = a_Translator.GetEntry(NAME_METERS)
        CheckBoxShowAll.Text = a_Translator.GetEntry(NAME_SHOW_ALL)
        CreateCombobox()
        gbx_XAxis.Text = a_Translator.GetEntry(NAME_X_AXIS)
    End Sub

    Public Sub SetUnit(ByVal a_UnitText As String)
        m_UnitText = a_UnitText
        CreateCombobox()

    End Sub

    ''' <summary>
    ''' The current index is kept across Items.Clear so that a language or unit change leaves the
    ''' chosen mode selected. On the first build the index is -1, so length mode is chosen. In the
    ''' second entry only the literal "[m]" is replaced: with unit "ft", "Value [m]" becomes "Value
    ''' [ft]".
    ''' </summary>
    Private Sub CreateCombobox()
        Dim l_SelectedIndex As Integer = cbx_XAxisSelection.SelectedIndex

        cbx_XAxisSelection.Items.Clear()
        cbx_XAxisSelection.Items.Add(m_CbxVal1)
        cbx_XAxisSelection.Items.Add(m_CbxVal2.Replace("[m]", "[" & m_UnitText & "]"))

        If l_SelectedIndex = -1 Then
            l_SelectedIndex = VALUE_IN_METERS
        End If

        cbx_XAxisSelection.SelectedIndex = l_SelectedIndex
    End Sub

    Private Sub cbx_XAxisSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_XAxisSelection.SelectedIndexChanged
        Select Case cbx_XAxisSelection.SelectedIndex
            Case BLOCK_NUMBERS
                m_SpectrumCtrl.XAxisOption = CEmptySpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.SpectrumLines
                m_SpectrumCtrl.XAxisText = cbx_XAxisSelection.SelectedItem.ToString
                m_SpectrumCtrl.ResetScale()

                ' Unchecking raises CheckedChanged when the box was checked, which also turns off
                ' XAxisShowAllIndices on the display.
                CheckBoxShowAll.Visible = False
                CheckBoxShowAll.Checked = False
            Case VALUE_IN_METERS
                m_SpectrumCtrl.XAxisOption = CEmptySpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.LengthInMeters
                m_SpectrumCtrl.XAxisText = "[" & m_UnitText & "]"
                m_SpectrumCtrl.ResetScale()

                CheckBoxShowAll.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' Forwards the check state to the display. The box is reachable only in length mode.
    ''' </summary>
    Private Sub CheckBoxShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShowAll.CheckedChanged

        m_SpectrumCtrl.XAxisShowAllIndices = CheckBoxShowAll.Checked

    End Sub

End Class
