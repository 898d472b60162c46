' Provides the x-axis choice for an empty-spectrum display. A combo box switches between spectrum
' line numbers and distance in the current length unit, and a check box that is shown only for
' distance sets XAxisShowAllIndices. The owning display calls SetLanguage and SetUnit, and both
' rebuild the combo box. The resulting selection change writes the axis option and axis text back
' to the display and resets its scale.
Imports System.Windows.Forms
Public Class CEmptySpectrumDisplayConfig
	Inherits System.Windows.Forms.UserControl

	Private m_SpectrumCtrl As CEmptySpectrumDisplay
	Private m_UnitText As String = "m"
	Private m_CbxVal1 As String = "Val1"
	Private m_CbxVal2 As String = "Val2"

	Private Const NAME_BLOCK_NUMBER As String = "Trend.Spectrum.SpectrumLines"
	Private Const NAME_METERS As String = "Trend.Spectrum.ValueInMeters"
	Private Const NAME_X_AXIS As String = "Trend.Spectrum.XAxis"
	Private Const NAME_SHOW_ALL As String = "Trend.ShowAll"

	Private Const BLOCK_NUMBERS As Integer = 0
	Private Const VALUE_IN_METERS As Integer = 1

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' Only this constructor sets m_SpectrumCtrl, which both event handlers below write to.
	''' </summary>
	Public Sub New(ByVal a_SpectrumCtrl As CEmptySpectrumDisplay)
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		m_SpectrumCtrl = a_SpectrumCtrl
	End Sub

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
	''' Rebuilds the two entries while keeping the selected position, and selects the distance entry
	''' when nothing was selected before. In the second entry "[m]" is replaced by the unit in
	''' brackets, so "Distance [m]" with unit ft reads "Distance [ft]"; text without "[m]" stays
	''' unchanged.
	''' </summary>
	Private Sub CreateCombobox()
		'save current index in a variable
		Dim myIndex As Integer = cbx_XAxisSelection.SelectedIndex

		cbx_XAxisSelection.Items.Clear()
		cbx_XAxisSelection.Items.Add(m_CbxVal1)
		cbx_XAxisSelection.Items.Add(m_CbxVal2.Replace("[m]", "[" & m_UnitText & "]"))
		If myIndex = -1 Then
			myIndex = VALUE_IN_METERS
		End If
		' Assigning SelectedIndex raises SelectedIndexChanged when the index changes, which pushes
		' the axis settings to the display.
		cbx_XAxisSelection.SelectedIndex = myIndex
	End Sub

	Private Sub cbx_XAxisSelection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_XAxisSelection.SelectedIndexChanged
		Select Case cbx_XAxisSelection.SelectedIndex
			Case BLOCK_NUMBERS
				m_SpectrumCtrl.XAxisOption = CEmptySpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.SpectrumLines
				m_SpectrumCtrl.XAxisText = cbx_XAxisSelection.SelectedItem.ToString
				m_SpectrumCtrl.ResetScale()
				CheckBoxShowAll.Visible = False
				' If the box was checked, unchecking it raises CheckedChanged, so
				' XAxisShowAllIndices is also reset to False in line-number mode.
				CheckBoxShowAll.Checked = False
			Case VALUE_IN_METERS
				m_SpectrumCtrl.XAxisOption = CEmptySpectrumDisplayTwoWirePlatform.SpectrumXAxisOptions.LengthInMeters
				m_SpectrumCtrl.XAxisText = "[" & m_UnitText & "]"
				m_SpectrumCtrl.ResetScale()
				CheckBoxShowAll.Visible = True
		End Select
	End Sub

	Private Sub CheckBoxShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShowAll.CheckedChanged
		m_SpectrumCtrl.XAxisShowAllIndices = CheckBoxShowAll.Checked
	End Sub
End Class
