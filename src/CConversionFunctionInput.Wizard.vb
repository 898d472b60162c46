Imports System.Math

''' <summary>
''' Page logic of the conversion table input wizard (the communication part is in
''' CConversionFunctionInput.vb). Steps: 1 information, 2 conversion (volume, mass, linearisation,
''' volume flow) with its length and conversion units, 3 tank or flume form with its dimensions,
''' 4 the calculated table in grid and chart (editable), 5 information, 6 transfer to the device.
''' Arguments, after their marker arguments:
''' TEXT_START +n dictionary keys of the texts (see the *_TEXT_INDEX constants);
''' UNIT_START +1 length, +2 volume, +3 mass, +4 density, +5 volume flow unit table names;
''' DEVICE_UNITS_PARAMETERS_START +1..+4 the device's length, volume, mass, volume flow units (DeviceUnits);
''' COM_START +1 select conversion; COM_READ_START 4 per pair; COM_SPACIAL_START +1 conversion valid;
''' ERROR_TEXT_START +n dictionary keys of the messages; optional CURRENT_OUTPUT_START/_END.
''' </summary>
Partial Public Class CConversionFunctionInput

#Region " Wizard Constants "

  Private Const KEY_TEXT_START As String = "TEXT_START"
  Private Const KEY_UNIT_TABLE_DEFINITIONS_START As String = "UNIT_START"
  Private Const KEY_DEVICE_UNITS_START As String = "DEVICE_UNITS_PARAMETERS_START"
  Private Const KEY_ERROR_TEXT_START As String = "ERROR_TEXT_START"

  ''' <summary>
  ''' Offsets after TEXT_START. The constants the designer uses (14 to 28) are text offsets too.
  ''' </summary>
  Private Const HEADLINE_TEXT_INDEX As Integer = 1
  Private Const PAGE_1_INFO_LABEL_TEXT_INDEX As Integer = 2
  Private Const PAGE_2_LENGTH_UNIT_TEXT_INDEX As Integer = 3
  Private Const PAGE_2_CONVERSION_TEXT_INDEX As Integer = 4
  Private Const PAGE_2_CONVERSION_UNIT_TEXT_INDEX As Integer = 5
  Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX As Integer = 6
  Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX As Integer = 7
  Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX As Integer = 8
  Private Const PAGE_3_FORM_VERTICAL_CYLINDER_TEXT_INDEX As Integer = 9
  Private Const PAGE_3_FORM_HORIZONTAL_CYLINDER_TEXT_INDEX As Integer = 10
  Private Const PAGE_3_FORM_SPHERE_TEXT_INDEX As Integer = 11
  Private Const PAGE_3_FORM_RECTANGULAR_TEXT_INDEX As Integer = 12
  Private Const PAGE_3_FORM_LINEAR_TEXT_INDEX As Integer = 13
  Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX As Integer = 14
  Private Const PAGE_3_DENSITY_TEXT_INDEX As Integer = 15
  Private Const PAGE_3_DENSITY_UNIT_TEXT_INDEX As Integer = 16
  Private Const PAGE4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX As Integer = 17
  Private Const PAGE4_FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX As Integer = 18
  Private Const PAGE5_INFO_LABEL_TEXT_INDEX As Integer = 19
  Private Const PAGE6_INFO_LABEL_TEXT_INDEX As Integer = 20
  Private Const PAGE6_INFO_LABEL_COMMUNICATION_PROGRESS_TEXT_INDEX As Integer = 21
  Private Const PAGE4_BUTTON_EXPORT_INDEX As Integer = 22
  Private Const PAGE4_BUTTON_IMPORT_INDEX As Integer = 23
  Private Const PAGE4_INSERT_ROW_INDEX As Integer = 24
  Private Const PAGE4_DELETE_ROW_INDEX As Integer = 25
  Private Const TANKHEIGHT_HMAX_WARNING_INDEX As Integer = 26
  Private Const TANKHEIGHT_VOLUMEANDMASS_WARNING_INDEX As Integer = 27
  Private Const LAST_VALUE_WARNING_INDEX As Integer = 28
  ''' <summary>
  ''' Names of the six flume forms, in the order of enumHART_Linearization_Type.
  ''' </summary>
  Private Const PAGE_3_FORM_FIRST_FLUME_TEXT_INDEX As Integer = 29

  ''' <summary>
  ''' Offsets after UNIT_START (unit table names for AppEnvironment.GetRawTable).
  ''' </summary>
  Private Const LENGTH_UNIT_TABLE_NAME_INDEX As Integer = 1
  Private Const VOLUME_UNIT_TABLE_NAME_INDEX As Integer = 2
  Private Const MASS_UNIT_TABLE_NAME_INDEX As Integer = 3
  Private Const DENSITY_UNIT_TABLE_NAME_INDEX As Integer = 4
  Private Const VOLUME_FLOW_UNIT_TABLE_NAME_INDEX As Integer = 5

  ''' <summary>
  ''' Offsets after ERROR_TEXT_START, as in CConversionFunctionEdit, plus the dimension check.
  ''' </summary>
  Private Const ENTER_VALUE_GREATER_INDEX As Integer = 1
  Private Const ENTER_VALUE_LESS_INDEX As Integer = 2
  Private Const PRIVATE_DIALOGS_DISABLED_INDEX As Integer = 3
  Private Const DEVICE_NOT_CONNECTED_INDEX As Integer = 4
  Private Const ROW_NUMBER_INDEX As Integer = 5
  Private Const INCOMPLETE_DATA_SET_INDEX As Integer = 6
  Private Const LESS_THEN_ZERO_INDEX As Integer = 7
  Private Const AT_LEAST_TWO_DATA_SETS_INDEX As Integer = 8
  Private Const DIMENSION_NOT_POSITIVE_INDEX As Integer = 9

  Private Const MAX_CONVERSION_TABLE_SIZE As Integer = 50
  ''' <summary>
  ''' Number of pairs a tank or flume form is calculated with.
  ''' </summary>
  Private Const CALCULATED_TABLE_SIZE As Integer = 20

  Private Const FLEXGRID_NUMBER_COLUMN_INDEX As Integer = 0
  Private Const FLEXGRID_LEVEL_COLUMN_INDEX As Integer = 1
  Private Const FLEXGRID_CONVERSION_COLUMN_INDEX As Integer = 2

  ''' <summary>
  ''' Form codes held by the items of ComboBox_Page_3_Forms; a flume has FORM_FLUME_BASE plus
  ''' its enumHART_Linearization_Type value.
  ''' </summary>
  Private Const FORM_VERTICAL_CYLINDER As Integer = 0
  Private Const FORM_HORIZONTAL_CYLINDER As Integer = 1
  Private Const FORM_SPHERE As Integer = 2
  Private Const FORM_RECTANGULAR As Integer = 3
  Private Const FORM_LINEAR As Integer = 4
  Private Const FORM_FLUME_BASE As Integer = 100

#End Region ' Wizard Constants

#Region " Wizard Fields "

  Private m_DeviceUnits As New DeviceUnits
  Private m_LastVisiblePage As Integer = 0

#End Region ' Wizard Fields

#Region " Constructor "

  Public Sub New()
    InitializeComponent()
  End Sub

  Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
    MyBase.New(a_args, a_env)
    InitializeComponent()

    AddHandler Me.CommTransactionsFinished, AddressOf UserControl_CommTransactionsFinished
    AddHandler Me.CommTransactionsFinishedWithError, AddressOf UserControl_CommTransactionsFinishedWithError

    Translator.AddDictionaryFile("DTMFunctions")
    Translator.AddDictionaryFile("DTMDataModel")

    m_conversionTableHelper = New ConversionTableHelper(FunctionArguments, Me)
    ' The device's units preselect the unit lists.
    If SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_DEVICE_UNITS_START) >= 0 Then
      m_DeviceUnits.LoadUnits(FunctionArguments)
    End If
    m_KeepComunicating = True

    ' Grid: 50 data rows below the fixed header, column 0 numbers the rows.
    C1FlexGridPage4.Rows.Count = MAX_CONVERSION_TABLE_SIZE + C1FlexGridPage4.Rows.Fixed
    C1FlexGridPage4.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).StyleDisplay.BackColor = Color.LightGray
    For i As Integer = 1 To MAX_CONVERSION_TABLE_SIZE
      C1FlexGridPage4(i, FLEXGRID_NUMBER_COLUMN_INDEX) = i
    Next i

    warning_picture.Visible = False
    label_warnin_msg.Visible = False
    conversion_table_warning_img.Visible = False
    conversion_table_warning_label.Visible = False

    ' Fills the lists and selects their first entries (the device's units where known).
    Me.SetLanguage(AppEnvironment.Language)

    If ICommunication Is Nothing Then
      Me.Enabled = False
      a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
    End If
  End Sub

#End Region ' Constructor

#Region " Helpers "

  Private Function GetText(ByVal a_Index As Integer) As String
    Return Translator.GetEntry(FunctionArguments(SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_TEXT_START) + a_Index).Value)
  End Function

  Private Function GetErrorText(ByVal a_Index As Integer) As String
    Return Translator.GetEntry(FunctionArguments(SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START) + a_Index).Value)
  End Function

  Private Function GetUnitTableName(ByVal a_Index As Integer) As String
    Return FunctionArguments(SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START) + a_Index).Value
  End Function

  Private Sub ShowError(ByVal a_Text As String)
    AppEnvironment.ShowMessage(a_Text, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
  End Sub

  ''' <summary>
  ''' Fills a unit list from a host unit table: rows whose Name starts with "$" become items with
  ''' the translated name and the unit code. The unit a_PreferredUnit is selected, else the first.
  ''' </summary>
  Private Sub FillUnitComboBox(ByVal a_ComboBox As ComboBox, ByVal a_TableIndex As Integer, ByVal a_PreferredUnit As Integer)
    Dim l_Table As String(,) = AppEnvironment.GetRawTable(GetUnitTableName(a_TableIndex))
    Dim l_Selected As Integer = 0

    a_ComboBox.Items.Clear()
    For i As Integer = 1 To l_Table.GetUpperBound(0)
      Dim l_Name As String = l_Table(i, indexOfColumn(l_Table, "Name"))
      If l_Name.StartsWith("$") Then
        Dim l_Item As New ComboBoxItem
        l_Item.text = Translator.GetEntry(l_Name.Replace("$", ""))
        l_Item.arg = l_Item.text
        l_Item.value = CInt(l_Table(i, indexOfColumn(l_Table, "Value")))
        If l_Item.value = a_PreferredUnit Then
          l_Selected = a_ComboBox.Items.Count
        End If
        a_ComboBox.Items.Add(l_Item)
      End If
    Next i

    If a_ComboBox.Items.Count > 0 Then
      a_ComboBox.SelectedIndex = l_Selected
    End If
  End Sub

  Private Function SelectedValue(ByVal a_ComboBox As ComboBox) As Integer
    If a_ComboBox.SelectedItem Is Nothing Then
      Return -1
    End If
    Return DirectCast(a_ComboBox.SelectedItem, ComboBoxItem).value
  End Function

  Private Function SelectedText(ByVal a_ComboBox As ComboBox) As String
    If a_ComboBox.SelectedItem Is Nothing Then
      Return ""
    End If
    Return DirectCast(a_ComboBox.SelectedItem, ComboBoxItem).text
  End Function

  Private Function GetSelectedForm() As Integer
    Return SelectedValue(ComboBox_Page_3_Forms)
  End Function

  ''' <summary>
  ''' Number of rows holding both a level and a conversion value.
  ''' </summary>
  Private Function getDataPairNumber() As Integer
    Dim l_Count As Integer = 0
    For i As Integer = 1 To C1FlexGridPage4.Rows.Count - 1
      If Not IsNothing(C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX)) And Not IsNothing(C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then
        l_Count += 1
      End If
    Next i
    Return l_Count
  End Function

#End Region ' Helpers

#Region " Methods used by the communication part "

  ''' <summary>
  ''' The conversion chosen on page 2.
  ''' </summary>
  Private Function GetSelectedConversionType() As ConversionType
    Return DirectCast(ComboBoxPage_2_Conversion.SelectedItem, ConversionTypeComboBoxItem).conversionType
  End Function

  Private Sub ResetStateMashine()
    m_ComState = MyStateMachine.DoNothing
  End Sub

  ''' <summary>
  ''' First write of the transfer: the device's length unit and the unit of the chosen conversion
  ''' (linearisation uses the length unit only) get the units chosen on page 2.
  ''' </summary>
  Private Sub UpdateUnits()
    If Me.ICommunication Is Nothing Then
      CommunicationEndedIncorrect()
      Exit Sub
    End If

    m_ComState = MyStateMachine.UpdateNewUnits

    If SimpleHelpFunctions.ArgIndex(FunctionArguments, KEY_DEVICE_UNITS_START) < 0 Then
      ' No unit arguments given: nothing to write, the transfer goes on with the table.
      UserControl_CommTransactionsFinished()
      Exit Sub
    End If

    m_DeviceUnits.LoadUnits(FunctionArguments)
    Dim l_ConversionType As ConversionType = GetSelectedConversionType()
    Dim l_LengthUnit As IKS.DTM.PrivateFunctions.IFunctionArgument = m_DeviceUnits.GetParameterLenghtUnitToUpdate()
    l_LengthUnit.IntValue = SelectedValue(ComboBoxPage_2_LengthUnit)

    Dim l_Args() As IKS.DTM.PrivateFunctions.IFunctionArgument
    If l_ConversionType = ConversionType.Linearization Then
      l_Args = New IKS.DTM.PrivateFunctions.IFunctionArgument() {l_LengthUnit}
    Else
      Dim l_ConversionUnit As IKS.DTM.PrivateFunctions.IFunctionArgument = m_DeviceUnits.GetParameterConversionUnitsToUpdate(l_ConversionType)
      l_ConversionUnit.IntValue = SelectedValue(ComboBoxPage_2_ConversionUnit)
      l_Args = New IKS.DTM.PrivateFunctions.IFunctionArgument() {l_LengthUnit, l_ConversionUnit}
    End If

    If Not m_IsConnectionOpen Then
      Me.ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.None)
      m_IsConnectionOpen = True
    End If

    Me.WriteToDevice(l_Args)
  End Sub

  ''' <summary>
  ''' Starts the transfer of page 6: [helper read] → units → [helper reset] → type code → pairs →
  ''' [helper restore] → select conversion and valid flag → read of the whole device.
  ''' </summary>
  Private Sub StartTransfer()
    If Me.ICommunication Is Nothing Then
      ShowError(GetErrorText(DEVICE_NOT_CONNECTED_INDEX))
      Exit Sub
    End If

    LabelPage6_1_Info.Visible = False
    LabelPage6_1_CommunicationProgress.Visible = True
    ' 2 and 3 for units and type code, one per pair, then up to 100 for the device read.
    ProgressBarPage6_1.Minimum = 0
    ProgressBarPage6_1.Maximum = getDataPairNumber() + 3 + 100
    ProgressBarPage6_1.Value = 0
    ProgressBarPage6_1.Visible = True

    Me.BackButtonEnabled = False
    Me.NextButtonEnabled = False

    m_KeepComunicating = True
    ResetStateMashine()

    If m_conversionTableHelper.IsResetRequested() Then
      ' The helper's values are read first; its completion calls UpdateUnits.
      m_conversionTableHelper.ReadConversionHelpParams()
    Else
      UpdateUnits()
    End If
  End Sub

#End Region ' Methods used by the communication part

#Region " Language "

  Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
    MyBase.SetLanguage(a_strLanguage)

    If FunctionArguments Is Nothing Then
      Exit Sub
    End If

    Me.Caption = GetText(HEADLINE_TEXT_INDEX)
    LabelPage_1_Info.Text = GetText(PAGE_1_INFO_LABEL_TEXT_INDEX)
    LabelPage_2_LengthUnit.Text = GetText(PAGE_2_LENGTH_UNIT_TEXT_INDEX)
    LabelPage_2_Conversion.Text = GetText(PAGE_2_CONVERSION_TEXT_INDEX)
    LabelPage_2_ConversionUnit.Text = GetText(PAGE_2_CONVERSION_UNIT_TEXT_INDEX)
    LabelPage3_Density.Text = GetText(PAGE_3_DENSITY_TEXT_INDEX)
    LabelPage3_Density_UnitSelector.Text = GetText(PAGE_3_DENSITY_UNIT_TEXT_INDEX)
    LabelPage5_1_Info.Text = GetText(PAGE5_INFO_LABEL_TEXT_INDEX)
    LabelPage6_1_Info.Text = GetText(PAGE6_INFO_LABEL_TEXT_INDEX)
    LabelPage6_1_CommunicationProgress.Text = GetText(PAGE6_INFO_LABEL_COMMUNICATION_PROGRESS_TEXT_INDEX)
    ButtonPage4_Export.Text = GetText(PAGE4_BUTTON_EXPORT_INDEX)
    ButtonPage4_Import.Text = GetText(PAGE4_BUTTON_IMPORT_INDEX)
    ButtonPage4_InsertRow.Text = GetText(PAGE4_INSERT_ROW_INDEX)
    ButtonPage4_DeleteRow.Text = GetText(PAGE4_DELETE_ROW_INDEX)
    conversion_table_warning_label.Text = GetText(LAST_VALUE_WARNING_INDEX)

    ' The lists are rebuilt with the new texts; the selections are kept.
    Dim l_Conversion As Integer = ComboBoxPage_2_Conversion.SelectedIndex
    Dim l_ConversionUnit As Integer = SelectedValue(ComboBoxPage_2_ConversionUnit)
    Dim l_LengthUnit As Integer = SelectedValue(ComboBoxPage_2_LengthUnit)
    Dim l_DensityUnit As Integer = SelectedValue(ComboBoxPage3_DensityUnitSelector)
    Dim l_Form As Integer = ComboBox_Page_3_Forms.SelectedIndex

    If l_LengthUnit < 0 Then
      l_LengthUnit = m_DeviceUnits.DeviceLengthUnitId
    End If
    FillUnitComboBox(ComboBoxPage_2_LengthUnit, LENGTH_UNIT_TABLE_NAME_INDEX, l_LengthUnit)
    FillUnitComboBox(ComboBoxPage3_DensityUnitSelector, DENSITY_UNIT_TABLE_NAME_INDEX, l_DensityUnit)

    ComboBoxPage_2_Conversion.Items.Clear()
    ComboBoxPage_2_Conversion.Items.Add(New ConversionTypeComboBoxItem(ConversionType.Volume, GetText(PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX)))
    ComboBoxPage_2_Conversion.Items.Add(New ConversionTypeComboBoxItem(ConversionType.Mass, GetText(PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX)))
    ComboBoxPage_2_Conversion.Items.Add(New ConversionTypeComboBoxItem(ConversionType.Linearization, GetText(PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX)))
    ComboBoxPage_2_Conversion.Items.Add(New ConversionTypeComboBoxItem(ConversionType.VolumeFlow, GetText(PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX)))
    ' Selecting the conversion rebuilds the unit and form lists.
    ComboBoxPage_2_Conversion.SelectedIndex = Max(l_Conversion, 0)

    If l_ConversionUnit >= 0 Then
      For i As Integer = 0 To ComboBoxPage_2_ConversionUnit.Items.Count - 1
        If DirectCast(ComboBoxPage_2_ConversionUnit.Items(i), ComboBoxItem).value = l_ConversionUnit Then
          ComboBoxPage_2_ConversionUnit.SelectedIndex = i
        End If
      Next i
    End If
    If l_Form >= 0 And l_Form < ComboBox_Page_3_Forms.Items.Count Then
      ComboBox_Page_3_Forms.SelectedIndex = l_Form
    End If

    SetGridAndChartCaptions()
  End Sub

  ''' <summary>
  ''' The form list follows the conversion: tank forms for volume and mass, a linear form for
  ''' linearisation, the flumes for volume flow.
  ''' </summary>
  Private Sub FillFormsComboBox()
    ComboBox_Page_3_Forms.Items.Clear()

    Select Case GetSelectedConversionType()
      Case ConversionType.Volume, ConversionType.Mass
        AddForm(FORM_VERTICAL_CYLINDER, PAGE_3_FORM_VERTICAL_CYLINDER_TEXT_INDEX)
        AddForm(FORM_HORIZONTAL_CYLINDER, PAGE_3_FORM_HORIZONTAL_CYLINDER_TEXT_INDEX)
        AddForm(FORM_SPHERE, PAGE_3_FORM_SPHERE_TEXT_INDEX)
        AddForm(FORM_RECTANGULAR, PAGE_3_FORM_RECTANGULAR_TEXT_INDEX)
      Case ConversionType.Linearization
        AddForm(FORM_LINEAR, PAGE_3_FORM_LINEAR_TEXT_INDEX)
      Case ConversionType.VolumeFlow
        Dim l_Flumes() As enumHART_Linearization_Type = { _
          enumHART_Linearization_Type.fcPARSHALL_FLUME, enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME, _
          enumHART_Linearization_Type.fcMINING_FLUME, enumHART_Linearization_Type.fcVENTURI_FLUME, _
          enumHART_Linearization_Type.fcBEVIS_FLUME_1013, enumHART_Linearization_Type.fcOpenChannel}
        For i As Integer = 0 To l_Flumes.Length - 1
          AddForm(FORM_FLUME_BASE + CInt(l_Flumes(i)), PAGE_3_FORM_FIRST_FLUME_TEXT_INDEX + i)
        Next i
    End Select

    ComboBox_Page_3_Forms.SelectedIndex = 0
  End Sub

  Private Sub AddForm(ByVal a_Form As Integer, ByVal a_TextIndex As Integer)
    Dim l_Item As New ComboBoxItem
    l_Item.text = GetText(a_TextIndex)
    l_Item.arg = l_Item.text
    l_Item.value = a_Form
    ComboBox_Page_3_Forms.Items.Add(l_Item)
  End Sub

  ''' <summary>
  ''' Shows the dimension rows the selected form uses, with their symbols and units.
  ''' </summary>
  Private Sub ShowDimensionsOfForm()
    Dim l_Form As Integer = GetSelectedForm()
    Dim l_LengthUnit As String = SelectedText(ComboBoxPage_2_LengthUnit)
    Dim l_IsFlume As Boolean = (l_Form >= FORM_FLUME_BASE)
    Dim l_Flume As Integer = l_Form - FORM_FLUME_BASE

    ' Symbols: tanks use A, B and H, flumes the names of CFlowFormulaCalculation.
    ShowDimension(LabelPage3_A_or_hMax, TextBoxDoublePage3_A_or_hMax, LabelPage3_A_or_hMax_Unit, IIf(l_IsFlume, "hMax", "A").ToString, l_LengthUnit, True)
    ShowDimension(LabelPage3_B_or_b, TextBoxDoublePage3_B_or_b, LabelPage3_B_or_b_Unit, IIf(l_IsFlume, "b", "B").ToString, l_LengthUnit, _
                  l_Form = FORM_HORIZONTAL_CYLINDER Or l_Form = FORM_RECTANGULAR Or (l_IsFlume And l_Flume <> enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME))
    ShowDimension(LabelPage3_C_or_A, TextBoxDoublePage3_C_or_A, LabelPage3_C_or_A_Unit, "A", "", l_IsFlume And l_Flume = enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME)
    ShowDimension(LabelPage3_D_or_P, TextBoxDoublePage3_D_or_P, LabelPage3_D_or_P_Unit, "P", l_LengthUnit, _
                  l_IsFlume And l_Flume <> enumHART_Linearization_Type.fcPARSHALL_FLUME And l_Flume <> enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME)
    ShowDimension(LabelPage3_E_or_B, TextBoxDoublePage3_E_or_B, LabelPage3_E_or_B_Unit, "B", l_LengthUnit, _
                  l_IsFlume And l_Flume <> enumHART_Linearization_Type.fcPARSHALL_FLUME And l_Flume <> enumHART_Linearization_Type.fcSHORT_APPROACH_FLUME)
    ShowDimension(LabelPage3_F_or_L, TextBoxDoublePage3_F_or_L, LabelPage3_F_or_L_Unit, "L", l_LengthUnit, _
                  l_IsFlume And (l_Flume = enumHART_Linearization_Type.fcVENTURI_FLUME Or l_Flume = enumHART_Linearization_Type.fcBEVIS_FLUME_1013 Or l_Flume = enumHART_Linearization_Type.fcOpenChannel))
    ShowDimension(LabelPage3_R1_or_m, TextBoxDoublePage3_R1_or_m, LabelPage3_R1_or_m_Unit, "m", "", l_IsFlume And l_Flume = enumHART_Linearization_Type.fcBEVIS_FLUME_1013)
    ShowDimension(LabelPage3_R2_or_M, TextBoxDoublePage3_R2_or_M, LabelPage3_R2_or_M_Unit, "M", "", l_IsFlume And l_Flume = enumHART_Linearization_Type.fcBEVIS_FLUME_1013)
    ShowDimension(LabelPage3_H, TextBoxDoublePage3_H, LabelPage3_H_Unit, IIf(l_IsFlume, "h", "H").ToString, l_LengthUnit, True)

    ' The angle of the short approach flume is in degrees.
    LabelPage3_DegreeUnit.Text = "°"
    LabelPage3_DegreeUnit.Visible = TextBoxDoublePage3_C_or_A.Visible
    LabelPage3_DegreeUnit.BringToFront()
    ' Linearisation: A is the linearised value at the height H, in the conversion unit.
    If l_Form = FORM_LINEAR Then
      LabelPage3_A_or_hMax_Unit.Text = SelectedText(ComboBoxPage_2_ConversionUnit)
    End If

    Dim l_IsMass As Boolean = (GetSelectedConversionType() = ConversionType.Mass)
    LabelPage3_Density.Visible = l_IsMass
    TextBoxDoublePage3_Density.Visible = l_IsMass
    LabelPage3_DensityUnit.Visible = l_IsMass
    LabelPage3_Density_UnitSelector.Visible = l_IsMass
    ComboBoxPage3_DensityUnitSelector.Visible = l_IsMass
    LabelPage3_DensityUnit.Text = SelectedText(ComboBoxPage3_DensityUnitSelector)

    UpdatePage3Warning()
  End Sub

  Private Sub ShowDimension(ByVal a_Label As System.Windows.Forms.Label, ByVal a_TextBox As TextBoxDouble, ByVal a_Unit As System.Windows.Forms.Label, ByVal a_Symbol As String, ByVal a_UnitText As String, ByVal a_Visible As Boolean)
    a_Label.Text = a_Symbol
    a_Unit.Text = a_UnitText
    a_Label.Visible = a_Visible
    a_TextBox.Visible = a_Visible
    a_Unit.Visible = a_Visible
  End Sub

  ''' <summary>
  ''' Page 3 warns when the level range H goes beyond what the form covers: above hMax of a flume,
  ''' or above the diameter of a lying cylinder or a sphere.
  ''' </summary>
  Private Sub UpdatePage3Warning()
    Dim l_Form As Integer = GetSelectedForm()
    Dim l_H As Double = TextBoxDoublePage3_H.getDoubleValue()
    Dim l_A As Double = TextBoxDoublePage3_A_or_hMax.getDoubleValue()
    Dim l_Text As String = ""

    If l_Form >= FORM_FLUME_BASE And l_H > l_A Then
      l_Text = GetText(TANKHEIGHT_HMAX_WARNING_INDEX)
    ElseIf (l_Form = FORM_HORIZONTAL_CYLINDER Or l_Form = FORM_SPHERE) And l_H > l_A Then
      l_Text = GetText(TANKHEIGHT_VOLUMEANDMASS_WARNING_INDEX)
    End If

    label_warnin_msg.Text = l_Text
    label_warnin_msg.Visible = (l_Text <> "")
    warning_picture.Visible = (l_Text <> "")
  End Sub

  Private Sub SetGridAndChartCaptions()
    If ComboBoxPage_2_Conversion.SelectedItem Is Nothing Then
      Exit Sub
    End If

    Dim l_Level As String = GetText(PAGE4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX) + " [" + SelectedText(ComboBoxPage_2_LengthUnit) + "]"
    Dim l_Conversion As String = SelectedText(ComboBoxPage_2_Conversion) + " [" + SelectedText(ComboBoxPage_2_ConversionUnit) + "]"

    C1FlexGridPage4.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).Caption = GetText(PAGE4_FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX)
    C1FlexGridPage4.Cols(FLEXGRID_LEVEL_COLUMN_INDEX).Caption = l_Level
    C1FlexGridPage4.Cols(FLEXGRID_CONVERSION_COLUMN_INDEX).Caption = l_Conversion
    C1ChartPage4.ChartArea.AxisX.Text = l_Level
    C1ChartPage4.ChartArea.AxisY.Text = l_Conversion
  End Sub

#End Region ' Language

#Region " Wizard Pages "

  Private Sub SetAllPagesInvisible()
    PanelPage1.Visible = False
    PanelPage2.Visible = False
    PanelPage3.Visible = False
    PanelPage4.Visible = False
    PanelPage5.Visible = False
    PanelPage6.Visible = False
  End Sub

  ''' <summary>
  ''' Shows the page of the step. Page 4 recalculates the table when it is entered from page 3;
  ''' page 5 needs a complete table of at least two pairs; page 6 starts the transfer.
  ''' </summary>
  Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
    MyBase.StateChanged(a_NewState, a_Trigger)

    Select Case a_NewState
      Case 1
        SetAllPagesInvisible()
        PanelPage1.Visible = True
      Case 2
        SetAllPagesInvisible()
        PanelPage2.Visible = True
      Case 3
        SetAllPagesInvisible()
        ShowDimensionsOfForm()
        PanelPage3.Visible = True
      Case 4
        If m_LastVisiblePage = 3 Then
          If Not CalculateTable() Then
            ' Back to the dimensions; setting CurrentStep shows page 3 again.
            MyBase.CurrentStep = 3
            Exit Sub
          End If
        End If
        SetAllPagesInvisible()
        PanelPage4.Visible = True
        SetGridAndChartCaptions()
        UploadFlexGridToChart()
      Case 5
        If m_LastVisiblePage = 4 And Not IsTableComplete() Then
          MyBase.CurrentStep = 4
          Exit Sub
        End If
        SetAllPagesInvisible()
        PanelPage5.Visible = True
      Case 6
        SetAllPagesInvisible()
        PanelPage6.Visible = True
        m_LastVisiblePage = a_NewState
        StartTransfer()
        Exit Sub
    End Select

    m_LastVisiblePage = a_NewState
  End Sub

  ''' <summary>
  ''' The table must hold at least two pairs, each row complete, with no gap before the last pair.
  ''' </summary>
  Private Function IsTableComplete() As Boolean
    Dim l_Pairs As Integer = getDataPairNumber()

    For i As Integer = 1 To C1FlexGridPage4.Rows.Count - 1
      Dim l_HasLevel As Boolean = Not IsNothing(C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX))
      Dim l_HasConversion As Boolean = Not IsNothing(C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX))
      If (l_HasLevel Xor l_HasConversion) Or (i <= l_Pairs And Not l_HasLevel) Then
        ShowError(GetErrorText(INCOMPLETE_DATA_SET_INDEX) + "     " + GetErrorText(ROW_NUMBER_INDEX) + ": " + i.ToString)
        Return False
      End If
    Next i

    If l_Pairs < 2 Then
      ShowError(GetErrorText(AT_LEAST_TWO_DATA_SETS_INDEX))
      Return False
    End If
    Return True
  End Function

#End Region ' Wizard Pages

#Region " Table Calculation "

  ''' <summary>
  ''' Calculates the table of the selected form into the grid: CALCULATED_TABLE_SIZE levels from
  ''' 0 to H. Tanks give the volume (or the mass with the density) in the conversion unit, the
  ''' linear form A * level / H, flumes the flow of CFlowFormulaCalculation. Returns False, with a
  ''' message, when a dimension the form uses is not above zero.
  ''' </summary>
  Private Function CalculateTable() As Boolean
    Dim l_Form As Integer = GetSelectedForm()
    Dim l_Inputs() As TextBoxDouble = {TextBoxDoublePage3_A_or_hMax, TextBoxDoublePage3_B_or_b, TextBoxDoublePage3_C_or_A, TextBoxDoublePage3_D_or_P, _
                                       TextBoxDoublePage3_E_or_B, TextBoxDoublePage3_F_or_L, TextBoxDoublePage3_R1_or_m, TextBoxDoublePage3_R2_or_M, _
                                       TextBoxDoublePage3_H, TextBoxDoublePage3_Density}
    For Each l_Input As TextBoxDouble In l_Inputs
      If l_Input.Visible And Not (l_Input.getDoubleValue() > 0) Then
        ShowError(GetErrorText(DIMENSION_NOT_POSITIVE_INDEX))
        Return False
      End If
    Next

    Dim l_LengthTable As String = GetUnitTableName(LENGTH_UNIT_TABLE_NAME_INDEX)
    Dim l_LengthUnit As Integer = SelectedValue(ComboBoxPage_2_LengthUnit)
    Dim l_ConversionUnit As Integer = SelectedValue(ComboBoxPage_2_ConversionUnit)
    Dim l_H As Double = TextBoxDoublePage3_H.getDoubleValue()
    Dim l_A As Double = TextBoxDoublePage3_A_or_hMax.getDoubleValue()
    Dim l_Levels(CALCULATED_TABLE_SIZE - 1) As Double
    Dim l_Values(CALCULATED_TABLE_SIZE - 1) As Double

    If l_Form >= FORM_FLUME_BASE Then
      Dim l_Table() As CConversionParameter = CFlowFormulaCalculation.CalculateFlowConversionTable(AppEnvironment, CALCULATED_TABLE_SIZE, l_Form - FORM_FLUME_BASE, _
          l_LengthTable, GetUnitTableName(VOLUME_FLOW_UNIT_TABLE_NAME_INDEX), l_LengthUnit, l_ConversionUnit, _
          l_H, TextBoxDoublePage3_B_or_b.getDoubleValue(), TextBoxDoublePage3_C_or_A.getDoubleValue(), TextBoxDoublePage3_D_or_P.getDoubleValue(), _
          TextBoxDoublePage3_E_or_B.getDoubleValue(), TextBoxDoublePage3_F_or_L.getDoubleValue(), TextBoxDoublePage3_R1_or_m.getDoubleValue(), _
          TextBoxDoublePage3_R2_or_M.getDoubleValue(), l_A)
      For i As Integer = 0 To CALCULATED_TABLE_SIZE - 1
        If l_Table(i) Is Nothing Then
          l_Levels(i) = Double.NaN
        Else
          l_Levels(i) = l_Table(i).Length
          l_Values(i) = l_Table(i).Conversion
        End If
      Next i
    Else
      ' Dimensions in the basic length unit (meter), so volumes come out in the basic volume unit.
      Dim l_AInMeter As Double = UnitConversion.GetCurrentValueInBasicUnit(AppEnvironment, l_LengthTable, l_A, l_LengthUnit)
      Dim l_BInMeter As Double = UnitConversion.GetCurrentValueInBasicUnit(AppEnvironment, l_LengthTable, TextBoxDoublePage3_B_or_b.getDoubleValue(), l_LengthUnit)
      Dim l_Density As Double = 0
      If GetSelectedConversionType() = ConversionType.Mass Then
        l_Density = UnitConversion.GetCurrentValueInBasicUnit(AppEnvironment, GetUnitTableName(DENSITY_UNIT_TABLE_NAME_INDEX), _
                                                             TextBoxDoublePage3_Density.getDoubleValue(), SelectedValue(ComboBoxPage3_DensityUnitSelector))
      End If

      For i As Integer = 0 To CALCULATED_TABLE_SIZE - 1
        Dim l_Level As Double = l_H * i / (CALCULATED_TABLE_SIZE - 1)
        l_Levels(i) = l_Level
        If l_Form = FORM_LINEAR Then
          l_Values(i) = l_A * l_Level / l_H
        Else
          Dim l_Volume As Double = TankVolume(l_Form, UnitConversion.GetCurrentValueInBasicUnit(AppEnvironment, l_LengthTable, l_Level, l_LengthUnit), l_AInMeter, l_BInMeter)
          If GetSelectedConversionType() = ConversionType.Mass Then
            l_Values(i) = UnitConversion.ConvertBasicValueInUserUnitValue(AppEnvironment, GetUnitTableName(MASS_UNIT_TABLE_NAME_INDEX), l_Volume * l_Density, l_ConversionUnit)
          Else
            l_Values(i) = UnitConversion.ConvertBasicValueInUserUnitValue(AppEnvironment, GetUnitTableName(VOLUME_UNIT_TABLE_NAME_INDEX), l_Volume, l_ConversionUnit)
          End If
        End If
      Next i
    End If

    ' The grid gets the pairs from row 1 on; the other rows are emptied.
    Dim l_Row As Integer = 1
    For i As Integer = 0 To CALCULATED_TABLE_SIZE - 1
      If Not Double.IsNaN(l_Levels(i)) Then
        C1FlexGridPage4(l_Row, FLEXGRID_LEVEL_COLUMN_INDEX) = l_Levels(i)
        C1FlexGridPage4(l_Row, FLEXGRID_CONVERSION_COLUMN_INDEX) = l_Values(i)
        l_Row += 1
      End If
    Next i
    For i As Integer = l_Row To C1FlexGridPage4.Rows.Count - 1
      C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
      C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
    Next i
    Return True
  End Function

  ''' <summary>
  ''' Filled volume of a tank form at the level a_Level (all lengths in one unit): a standing
  ''' cylinder of diameter A, a lying cylinder of diameter A and length B, a sphere of diameter A,
  ''' a box of width A and length B. Above the top of a lying cylinder or sphere it stays full.
  ''' </summary>
  Private Shared Function TankVolume(ByVal a_Form As Integer, ByVal a_Level As Double, ByVal a_A As Double, ByVal a_B As Double) As Double
    Dim r As Double = a_A / 2
    Dim h As Double = Min(a_Level, a_A)

    Select Case a_Form
      Case FORM_VERTICAL_CYLINDER
        Return PI * r * r * a_Level
      Case FORM_HORIZONTAL_CYLINDER
        Return a_B * (r * r * Acos((r - h) / r) - (r - h) * Sqrt(Max(2 * r * h - h * h, 0)))
      Case FORM_SPHERE
        Return PI * h * h * (3 * r - h) / 3
      Case FORM_RECTANGULAR
        Return a_A * a_B * a_Level
    End Select
    Return 0
  End Function

#End Region ' Table Calculation

#Region " Grid and Chart "

  ''' <summary>
  ''' Redraws the chart from the grid and shows the last-value warning when the table ends below
  ''' the height H of page 3.
  ''' </summary>
  Private Sub UploadFlexGridToChart()
    Dim l_Count As Integer = C1FlexGridPage4.Rows.Count - 1
    Dim l_X(l_Count - 1) As Double
    Dim l_Y(l_Count - 1) As Double
    Dim l_LastLevel As Double = Double.NaN

    For i As Integer = 0 To l_Count - 1
      If IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)) Then
        l_X(i) = Double.NaN
      Else
        l_X(i) = CDbl(C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX))
        If Not IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then
          l_LastLevel = l_X(i)
        End If
      End If
      If IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then
        l_Y(i) = Double.NaN
      Else
        l_Y(i) = CDbl(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX))
      End If
    Next i

    Dim l_Series As C1.Win.C1Chart.ChartDataSeries = C1ChartPage4.ChartGroups(0).ChartData.SeriesList(0)
    l_Series.X.CopyDataIn(l_X)
    l_Series.Y.CopyDataIn(l_Y)

    Dim l_Warning As Boolean = Not Double.IsNaN(l_LastLevel) And l_LastLevel < TextBoxDoublePage3_H.getDoubleValue()
    conversion_table_warning_label.Visible = l_Warning
    conversion_table_warning_img.Visible = l_Warning
  End Sub

  ''' <summary>
  ''' Refuses a value that is negative or that does not rise against the rows above and below
  ''' in its column (rules of CConversionFunctionEdit): the cell and the editor are cleared.
  ''' </summary>
  Private Sub C1FlexGridPage4_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles C1FlexGridPage4.ValidateEdit
    Dim l_Value As Double

    If IsNothing(C1FlexGridPage4.Editor.Text) OrElse Not Double.TryParse(C1FlexGridPage4.Editor.Text, l_Value) Then
      Exit Sub
    End If
    If e.Row < 1 Or e.Row >= C1FlexGridPage4.Rows.Count Then
      Exit Sub
    End If

    Dim l_Message As String = ""
    If l_Value < 0 Then
      l_Message = GetErrorText(LESS_THEN_ZERO_INDEX)
    Else
      For i As Integer = 1 To e.Row - 1
        If Not IsNothing(C1FlexGridPage4(i, e.Col)) AndAlso CDbl(C1FlexGridPage4(i, e.Col)) >= l_Value Then
          l_Message = GetErrorText(ENTER_VALUE_GREATER_INDEX) + " " + CDbl(C1FlexGridPage4(i, e.Col)).ToString
        End If
      Next i
      For i As Integer = C1FlexGridPage4.Rows.Count - 1 To e.Row + 1 Step -1
        If l_Message = "" AndAlso Not IsNothing(C1FlexGridPage4(i, e.Col)) AndAlso CDbl(C1FlexGridPage4(i, e.Col)) <= l_Value Then
          l_Message = GetErrorText(ENTER_VALUE_LESS_INDEX) + " " + CDbl(C1FlexGridPage4(i, e.Col)).ToString
        End If
      Next i
    End If

    If l_Message <> "" Then
      ShowError(l_Message + "     " + GetErrorText(ROW_NUMBER_INDEX) + ": " + e.Row.ToString)
      C1FlexGridPage4(e.Row, e.Col) = Nothing
      C1FlexGridPage4.Editor.Text = Nothing
    End If
  End Sub

  Private Sub C1FlexGridPage4_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexGridPage4.AfterEdit
    UploadFlexGridToChart()
  End Sub

  Private Sub C1FlexGridPage4_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles C1FlexGridPage4.AfterRowColChange
    UploadFlexGridToChart()
  End Sub

  ''' <summary>
  ''' Inserts an empty row at the current row; the rows below move down and row 50 drops out.
  ''' </summary>
  Private Sub ButtonPage4_InsertRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage4_InsertRow.Click
    Dim l_Row As Integer = C1FlexGridPage4.Row
    If l_Row < 1 Then
      Exit Sub
    End If
    For i As Integer = C1FlexGridPage4.Rows.Count - 2 To l_Row Step -1
      C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX)
      C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX)
    Next i
    C1FlexGridPage4(l_Row, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
    C1FlexGridPage4(l_Row, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
    UploadFlexGridToChart()
  End Sub

  ''' <summary>
  ''' Deletes the current row; the rows below move up and row 50 is emptied.
  ''' </summary>
  Private Sub ButtonPage4_DeleteRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage4_DeleteRow.Click
    Dim l_Row As Integer = C1FlexGridPage4.Row
    If l_Row < 1 Then
      Exit Sub
    End If
    For i As Integer = l_Row To C1FlexGridPage4.Rows.Count - 2
      C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX) = C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)
      C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX) = C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)
    Next i
    C1FlexGridPage4(C1FlexGridPage4.Rows.Count - 1, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
    C1FlexGridPage4(C1FlexGridPage4.Rows.Count - 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
    UploadFlexGridToChart()
  End Sub

  ''' <summary>
  ''' Writes the filled pairs to the CSV file chosen in the save dialog: a "Level;Conversion"
  ''' header and one "level;conversion" line per pair (as the Wet wizard's export).
  ''' </summary>
  Private Sub ButtonPage4_Export_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage4_Export.Click
    If Not AppEnvironment.PrivateDialogEnabled Then
      ShowError(GetErrorText(PRIVATE_DIALOGS_DISABLED_INDEX))
      Exit Sub
    End If
    SaveFileDialogPage4.Filter = "CSV files (*.csv)|*.csv"
    If SaveFileDialogPage4.ShowDialog() <> DialogResult.OK Then
      Exit Sub
    End If

    Dim l_Lines As New List(Of String)
    l_Lines.Add("Level;Conversion")
    For i As Integer = 1 To C1FlexGridPage4.Rows.Count - 1
      If Not IsNothing(C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX)) And Not IsNothing(C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then
        l_Lines.Add(CDbl(C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX)).ToString + ";" + CDbl(C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX)).ToString)
      End If
    Next i
    System.IO.File.WriteAllLines(SaveFileDialogPage4.FileName, l_Lines)
  End Sub

  ''' <summary>
  ''' Reads such a file, chosen in the open dialog, into the grid (as the Edit screen's import) and
  ''' redraws the chart: the header is skipped, at most 50 pairs are read, and the import stops at
  ''' a line without two numbers or with a value that is negative or lower than the one before.
  ''' </summary>
  Private Sub ButtonPage4_Import_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage4_Import.Click
    If Not AppEnvironment.PrivateDialogEnabled Then
      ShowError(GetErrorText(PRIVATE_DIALOGS_DISABLED_INDEX))
      Exit Sub
    End If
    OpenFileDialog1.Filter = "CSV files (*.csv)|*.csv"
    If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
      Exit Sub
    End If

    Try
      Dim l_Lines() As String = System.IO.File.ReadAllLines(OpenFileDialog1.FileName)
      For i As Integer = 1 To C1FlexGridPage4.Rows.Count - 1
        C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
        C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
      Next i
      For i As Integer = 1 To Min(l_Lines.Length - 1, MAX_CONVERSION_TABLE_SIZE)
        ' "," or "." as the decimal separator.
        Dim l_Cells() As String = l_Lines(i).Replace(",", ".").Split(";"c)
        Dim l_Level As Double = Double.Parse(l_Cells(0), Globalization.CultureInfo.InvariantCulture)
        Dim l_Value As Double = Double.Parse(l_Cells(1), Globalization.CultureInfo.InvariantCulture)
        If l_Level < 0 Or l_Value < 0 OrElse (i > 1 AndAlso (l_Level < CDbl(C1FlexGridPage4(i - 1, FLEXGRID_LEVEL_COLUMN_INDEX)) Or l_Value < CDbl(C1FlexGridPage4(i - 1, FLEXGRID_CONVERSION_COLUMN_INDEX)))) Then
          Exit For
        End If
        C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX) = l_Level
        C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX) = l_Value
      Next i
    Catch ex As Exception
      ' An unreadable file or line ends the import, as in the Edit screen.
    End Try
    UploadFlexGridToChart()
  End Sub

#End Region ' Grid and Chart

#Region " Page Event Handlers "

  Private Sub ComboBoxPage_2_Conversion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxPage_2_Conversion.SelectedIndexChanged
    If ComboBoxPage_2_Conversion.SelectedItem Is Nothing Then
      Exit Sub
    End If

    ' The unit list of the conversion, with the device's unit preselected.
    Select Case GetSelectedConversionType()
      Case ConversionType.Volume
        FillUnitComboBox(ComboBoxPage_2_ConversionUnit, VOLUME_UNIT_TABLE_NAME_INDEX, m_DeviceUnits.DeviceVolumeUnitId)
      Case ConversionType.Mass
        FillUnitComboBox(ComboBoxPage_2_ConversionUnit, MASS_UNIT_TABLE_NAME_INDEX, m_DeviceUnits.DeviceMassUnitId)
      Case ConversionType.Linearization
        FillUnitComboBox(ComboBoxPage_2_ConversionUnit, LENGTH_UNIT_TABLE_NAME_INDEX, m_DeviceUnits.DeviceLengthUnitId)
      Case ConversionType.VolumeFlow
        FillUnitComboBox(ComboBoxPage_2_ConversionUnit, VOLUME_FLOW_UNIT_TABLE_NAME_INDEX, m_DeviceUnits.DeviceVolumeFlowUnitId)
    End Select

    FillFormsComboBox()
    SetGridAndChartCaptions()
  End Sub

  Private Sub ComboBoxPage_2_ConversionUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxPage_2_ConversionUnit.SelectedIndexChanged
    SetGridAndChartCaptions()
  End Sub

  Private Sub ComboBoxPage_2_LengthUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxPage_2_LengthUnit.SelectedIndexChanged
    SetGridAndChartCaptions()
  End Sub

  Private Sub ComboBox_Page_3_Forms_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_Page_3_Forms.SelectedIndexChanged
    If ComboBox_Page_3_Forms.SelectedItem Is Nothing Then
      Exit Sub
    End If
    ShowDimensionsOfForm()
  End Sub

  Private Sub ComboBoxPage3_DensityUnitSelector_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxPage3_DensityUnitSelector.SelectedIndexChanged
    LabelPage3_DensityUnit.Text = SelectedText(ComboBoxPage3_DensityUnitSelector)
  End Sub

  ''' <summary>
  ''' The "&gt;&gt;" and "&lt;&lt;" buttons of page 3 step through the forms.
  ''' </summary>
  Private Sub ButtonPage3_Next_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage3_Next.Click
    If ComboBox_Page_3_Forms.SelectedIndex < ComboBox_Page_3_Forms.Items.Count - 1 Then
      ComboBox_Page_3_Forms.SelectedIndex += 1
    End If
  End Sub

  Private Sub ButtonPage3_Previous_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPage3_Previous.Click
    If ComboBox_Page_3_Forms.SelectedIndex > 0 Then
      ComboBox_Page_3_Forms.SelectedIndex -= 1
    End If
  End Sub

  Private Sub TextBoxDoublePage3_H_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxDoublePage3_H.TextChanged, TextBoxDoublePage3_A_or_hMax.TextChanged
    If ComboBox_Page_3_Forms.SelectedItem IsNot Nothing Then
      UpdatePage3Warning()
    End If
  End Sub

#End Region ' Page Event Handlers

End Class
