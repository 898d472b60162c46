Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports JALDETO.GUI.CImagesAndPictures
Imports C1.Win.C1Chart
Imports IKS.DTM.PrivateFunctions
Imports IKS.COMMON.CommonTranslator

Imports System.Math

''' <summary>
''' Four-step wizard. Device access goes through ReadFromDevice and WriteToDevice, and
''' UserControl_CommTransactionsFinished advances m_ComState one step per completed transaction.
''' </summary>
<CLSCompliant(False)> _
Public Class CConversionFunctionInputWet
    Inherits CWizardCtrl
    Implements IComunicationControl

    ''' <summary>
    ''' Read chain: ReadingTableInformation, then ReadDataPairs once per pair, then
    ''' UpdateConversionValidAfterReading. Send chain: SendingData,
    ''' UpdateConversionValidAfterWriting, ReReadingTableInformation. DoNothing means no transaction
    ''' runs, and the starting methods check for it.
    ''' </summary>
    Private Enum MyStateMachine
        DoNothing = 0
        ReadingTableInformation = 1
        ReadDataPairs = 2
        UpdateConversionValidAfterReading = 3
        ActivateTable = 4
        ReadingInitialValues = 5
        SendingData = 6
        ReReadingTableInformation = 7
        UpdateConversionValidAfterWriting = 8
    End Enum

    '#######################################################################
    '# CONST VALUES
    '#######################################################################

    ' define the relative position of the UGA_LENGTH_UNIT combobox defintions
    ' starting from the "UNIT_START" key to the begin of the definitions
    Private Const LENGTH_UNIT_INITIAL_INDEX As Integer = 0

    ' define maximum values
    Private Const MAX_CONVERSION_TABLE_SIZE As Integer = 50

    '#######################################################################
    ' define the relative position of GUI texts definition
    ' within the m_args construct
    ' These values neededto be changed if the COM definitions will be changed
    '#######################################################################

    Private Const KEY_TEXT_START = "TEXT_START"
    ''' <summary>
    ''' Offsets added to the position ArgIndex returns for KEY_TEXT_START, with 1 the first entry
    ''' after the key. Changing an offset changes which text every page shows.
    ''' </summary>
    Private Const HEADLINE_TEXT_INDEX As Integer = 1
    Private Const PAGE_1_INFO_LABEL_TEXT_INDEX As Integer = 2
    Private Const PAGE_2_INFO_LABEL_TEXT_INDEX As Integer = 3
    Private Const PAGE_2_NEW_TABLE_SELECTION_TEXT_INDEX As Integer = 4
    Private Const PAGE_2_EDIT_TABLE_SELECTION_TEXT_INDEX As Integer = 5
    Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX As Integer = 6
    Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX As Integer = 7
    Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX As Integer = 8
    Private Const PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX As Integer = 9
    Private Const PAGE_3_SELECT_LENGTH_UNIT_INDEX As Integer = 10
    Private Const PAGE_3_SELECT_CONVERSION_FUNCTION_INDEX As Integer = 11
    Private Const PAGE_3_SELECT_CONVERSION_UNIT_INDEX As Integer = 12
    Private Const PAGE_4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX As Integer = 13
    Private Const PAGE_4_FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX As Integer = 14
    Private Const CONVERSION_TEXT_INDEX As Integer = 15
    Private Const PAGE_4_EXPORT_INDEX As Integer = 16
    Private Const PAGE_4_ADD_ADDITIONAL_POINT_INDEX As Integer = 17

    '#######################################################################
    '# define the arguments for inputs / outputs for communication functions
    '#######################################################################

    ' define the relative position of the definitions
    ' starting from the "UNIT_START" key to the begin of the definitions
    Private Const KEY_UNIT_TABLE_DEFINITIONS_START = "UNIT_START"
    ''' <summary>
    ''' Position after UNIT_START of each unit table name passed to GetRawTable; the length table
    ''' also serves linearisation.
    ''' </summary>
    Private Const LENGTH_UNIT_TABLE_NAME_INDEX As Integer = 1
    Private Const VOLUME_UNIT_TABLE_NAME_INDEX As Integer = 2
    Private Const MASS_UNIT_TABLE_NAME_INDEX As Integer = 3
    Private Const VOLUME_FLOW_UNIT_TABLE_NAME_INDEX As Integer = 4

    ' define the relative position of the definitions 
    '  for the COM_WRITE for Business Logic
    ' starting from the "COM_WRITE_START" key to the begin of the definitions
    Private Const KEY_COMMUNICATION_WRITE_START = "COM_WRITE_START"
    ''' <summary>
    ''' Offsets after COM_WRITE_START. Entries 1 and 2 are read for table information; 3 to 7 serve
    ''' sending a point.
    ''' </summary>
    Private Const CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX As Integer = 1
    Private Const NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX As Integer = 2
    Private Const TABLE_INDEX As Integer = 3
    Private Const SENSOR_VALUE_UNIT_CLASS_AND_CODE As Integer = 4
    Private Const SENSOR_VALUE As Integer = 5
    Private Const ADJUSTEED_SENSOR_VALUE_UNIT_CLASS_AND_CODE As Integer = 6
    Private Const ADJUSTED_SENSOR_VALUE As Integer = 7

    ' define the relative position of the definitions
    '  for the COM_READ for Business Logic
    ' starting from the "COM_READ_START" key to the begin of the definitions
    Private Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4

    ''' <summary>
    ''' Positions inside the first block of SIZE_OF_COMMUNICATION_READ_BLOCK entries; pair n adds 4
    ''' * (n - 1). Example: the conversion value of pair 2 is at key + 4 + 4 = key + 8.
    ''' </summary>
    Private Const KEY_COMMUNICATION_READ_START = "COM_READ_START"
    Private Const LENGTH_UNIT_INDEX As Integer = 1
    Private Const LENGTH_VALUE_INDEX As Integer = 2
    Private Const CONVERSION_UNIT_INDEX As Integer = 3
    Private Const CONVERSION_VALUE_INDEX As Integer = 4

    ' define the relative position of the definitions
    '  for the COM_READ for Business Logic
    ' starting from the "COM_SPACIAL_START" key to the begin of the definitions
    Private Const KEY_COMMUNICATION_SPECIAL_PARAMETER = "COM_SPACIAL_START"
    ''' <summary>
    ''' Offsets after COM_SPACIAL_START; CONVERSION_VALID_INDEX is read after the table read and
    ''' after each write.
    ''' </summary>
    Private Const LENGTH_UINIT_INDEX As Integer = 1
    Private Const CONVERSION_VALID_INDEX As Integer = 2
    Private Const DEVICE_TYPE_INDEX As Integer = 3

    ' define the relative start position of the definitions
    ' for the error text
    Private Const KEY_ERROR_TEXT_START As String = "ERROR_TEXT_START"
    Private Const MAXIMUM_NUMBER_OF_ENTRIES_REACHED As Integer = 1
    Private Const PRIVATE_DIALOGS_DISABLED_INDEX As Integer = 2

    ' define the relative index of the different contents for the Flexgrid
    ' starting at 0 (= AppEnvironment.GetRawTable index)
    ' (COLUMN0 = Headline of the conversion column)
    Private Const FLEXGRID_NUMBER_COLUMN_INDEX As Integer = 0
    Private Const FLEXGRID_LEVEL_COLUMN_INDEX As Integer = 1
    Private Const FLEXGRID_CONVERSION_COLUMN_INDEX As Integer = 2

    ''' <summary>
    ''' 0 until a page is shown; drives the page 3 and page 4 routing in StateChanged.
    ''' </summary>
    Private m_LastVisiblePage As Integer = 0 ' shows the number of the last visible page 
    Private m_IsConnectionOpen As Boolean = False  ' flag that avoids double open of the connection

    ''' <summary>
    ''' Re-evaluated after each data update; the control stays disabled while no communication
    ''' exists.
    ''' </summary>
    Private Sub CConversionFunctionInputWet_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        If AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub

    Private m_args() As IFunctionArgument
    Private m_ConversionTableType As Integer = 0

    Private m_Length_Unit_Collection As New CUnitCollection
    Private m_Conversion_Unit_Collection As New CUnitCollection

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)

        ' This call is required by the Windows Form Designer.
        MyBase.New(a_args, a_env)
        InitializeComponent()

        m_args = a_args

        InitializeParameterBeforeLanguage()

        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")

        ' SetLanguage runs before InitializeParameterAfterLanguage so the conversion items exist
        ' when that method selects index 0; the dictionaries are added first for the lookups it
        ' makes.
        Me.SetLanguage(AppEnvironment.Language)

        InitializeParameterAfterLanguage()

        ' The helper is used by StateChanged and the transaction handlers. The parameterless
        ' constructor leaves it and m_args unset.
        m_conversionTableHelper = New ConversionTableHelper(FunctionArguments, Me)

        If ICommunication Is Nothing Then
            Me.Enabled = False

            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", _
                       MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

    End Sub

    Private Sub ActivateButtons(ByVal status As Boolean)
        ButtonPage4_AddPoint.Enabled = status
    End Sub

    ' allways recalculates the chart values to ensured consistency of the system
    Private Sub UploadFlexGridToChart()
        ' Rebuilds every chart point from the grid on each call rather than patching single
        ' points.
        Dim i As Integer

        ' for each grid point recalculate the value
        Dim myCoordValues(C1FlexGridPage4.Rows.Count - 2) As Double
        Dim dataSerie As ChartDataSeries = C1ChartPage4.ChartGroups(0).ChartData.SeriesList(0)

        ' ------------- Update X Values of the Chart ----------------
        ' update X values of the chart
        ' copy in the coordinates
        For i = 0 To C1FlexGridPage4.Rows.Count - 2 Step 1
            ' if a new value is the NULLString then clear the chart
            If IsNothing(C1FlexGridPage4.Item(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)) = False Then
                ' CDbl assumes the cell holds a number.
                myCoordValues(i) = CDbl(C1FlexGridPage4.Item(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX))
            Else
                myCoordValues(i) = Double.NaN
            End If
        Next i

        dataSerie.X.CopyDataIn(myCoordValues)

        ' ------------- Update Y Values of the Chart ----------------
        ' update Y values of the chart
        ' too update the chart copy in the coordinates
        For i = 0 To C1FlexGridPage4.Rows.Count - 2 Step 1
            ' if a new value is the NULLString then clear the chart
            If IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) = False Then
                myCoordValues(i) = CDbl(C1FlexGridPage4.Item(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX))
            Else
                myCoordValues(i) = Double.NaN
            End If
        Next i

        dataSerie.Y.CopyDataIn(myCoordValues)

        SetLanguage_C1Chart(AppEnvironment.Language)

    End Sub

    Private Sub ClearFlexGrid()

        ' delete everything 
        ' If you remove all fixed rows the scroll bars will not show 
        C1FlexGridPage4.Rows.RemoveRange(1, MAX_CONVERSION_TABLE_SIZE)
        ' recreate the empty table values
        Dim i As Integer
        For i = 1 To MAX_CONVERSION_TABLE_SIZE Step 1
            C1FlexGridPage4.Rows.Add()
            C1FlexGridPage4(i, FLEXGRID_NUMBER_COLUMN_INDEX) = i
        Next i

    End Sub

    Private Function getDataPairNumber() As Integer
        getDataPairNumber = 0
        ' Counts rows where both level and conversion cells are set; rows holding only one value
        ' are not counted.
        For i As Integer = 1 To C1FlexGridPage4.Rows.Count - 1 Step 1
            If (IsNothing(C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX)) = False) And _
            (IsNothing(C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX)) = False) Then
                getDataPairNumber = getDataPairNumber + 1
            End If
        Next
    End Function

    Private Sub ComboBoxPage_2_Conversion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxPage_3_Conversion.SelectedIndexChanged
        SetLanguage_ComboBoxPage_3_ConversionUnit(AppEnvironment.Language)
        ComboBoxPage_3_ConversionUnit.SelectedIndex = 0
        ' The volume flow entry starts on the third unit instead of the first.
        If ComboBoxPage_3_Conversion.SelectedIndex = 3 Then
            ComboBoxPage_3_ConversionUnit.SelectedIndex = 2
        End If
    End Sub

    Private Sub ComboBoxPage_2_ConversionUnit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxPage_3_ConversionUnit.SelectedIndexChanged
        Dim myComboBox As ComboBox = CType(sender, ComboBox)
    End Sub

    Private Sub ButtonPage4_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPage4_Export.Click

        Dim filename As String = ""

        If AppEnvironment.PrivateDialogEnabled = True Then
            Try
                With SaveFileDialog1
                    .InitialDirectory = AppEnvironment.AppPath
                    .DefaultExt = "csv"

                    ' Add the filters and a file extension
                    .Title = "Export Conversion Table"
                    .AddExtension = True
                    .Filter = "CSV files (*.csv)|*.csv"

                    ' Show the save file dialog
                    If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                        filename = SaveFileDialog1.FileName

                        ' check if file exists and delete it
                        If System.IO.File.Exists(filename) = True Then
                            Try
                                System.IO.File.Delete(filename)
                            Catch ex As Exception
                            End Try
                        End If

                        '-- create the file
                        Dim myS_List(1) As String

                        ' myS_List always has one spare slot at the end: each complete row writes
                        ' into the last slot and then grows the array by one. Example: three pairs
                        ' give five lines, namely the header, three rows and an empty last line.
                        myS_List(0) = "Level;Conversion"
                        ' create the export table
                        ' attention there is one invisible row at the beginn of the table
                        For i As Integer = 0 To C1FlexGridPage4.Rows.Count - 2
                            If (IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)) = False) And _
                                (IsNothing(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) = False) Then
                                ' ToString uses the current culture, so the decimal separator
                                ' follows the user's settings; ";" keeps the columns apart even
                                ' where that separator is a comma.
                                Dim mylevel As String = CDbl(C1FlexGridPage4(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)).ToString
                                Dim mycon As String = CDbl(C1FlexGridPage4(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)).ToString
                                myS_List(myS_List.Length - 1) = mylevel + ";" + mycon
                                ReDim Preserve myS_List(myS_List.Length)
                            End If
                        Next i

                        '-- write the file
                        Dim myFS As New System.IO.FileStream(filename, System.IO.FileMode.OpenOrCreate)
                        Dim myFileStreamWriter As New System.IO.StreamWriter(myFS)

                        '-- write every line
                        For i As Integer = 0 To myS_List.Length - 1
                            myFileStreamWriter.WriteLine(myS_List(i))
                        Next

                        myFileStreamWriter.Close()
                        myFS.Close()

                    End If

                End With

            Catch ex As Exception
                AppEnvironment.ShowMessage(ex.Message, "ConversionFunctionInputWet", _
                           MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try
        Else
            ' Export runs only with private dialogs enabled; otherwise the translated text at
            ' ERROR_TEXT_START + 2 is shown.
            Dim errortextIndex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)

            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(errortextIndex + PRIVATE_DIALOGS_DISABLED_INDEX).Value), "ConversionFunctionInputWet", _
                       MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

    End Sub

    Public Overrides Function Close() As Boolean
        ' Closes only a connection this control opened.
        If m_IsConnectionOpen Then
            If Not ICommunication Is Nothing Then
                ICommunication.closeConnection()
            End If
            m_IsConnectionOpen = False
        End If

        MyBase.Close()
        Return True

    End Function

#Region "Language Handling"


    Private Sub SetComboboxTexts(ByVal a_Translator As CJaldetoPrivateGUITranslator, ByVal a_Combobox As ComboBox, ByVal tableIndex As Integer)
        Dim i As Integer
        Dim myUnitText As String
        Dim mySelectedValue As String
        Dim mySelectedName As String

        Dim myTable As String(,) = AppEnvironment.GetRawTable(m_args(tableIndex).Value)

        a_Combobox.Items.Clear()

        ' Row 0 is skipped. Only names beginning with "$" become items, with the "$" removed
        ' before translation. Value must be an integer string or CInt throws.
        For i = 1 To myTable.GetUpperBound(0) Step 1
            mySelectedValue = myTable(i, indexOfColumn(myTable, "Value"))
            mySelectedName = myTable(i, indexOfColumn(myTable, "Name"))

            myUnitText = ""

            ' get the unit text
            If mySelectedName.StartsWith("$") Then
                myUnitText = Translator.GetEntry(mySelectedName.Replace("$", ""))
                Dim myItem As New ComboBoxItem
                myItem.arg = myUnitText
                myItem.value = CInt(mySelectedValue)
                myItem.text = myUnitText
                a_Combobox.Items.Add(myItem)
            End If
        Next i
    End Sub

    Private Sub SetLanguage_ComboBoxPage_3_Conversion(ByVal a_strLanguage As String)
        ' some values must/may be filtered by the device type and the role of the functional block
        Dim myGuiTextIndex As Integer = ArgIndex(m_args, KEY_TEXT_START)
        Dim mySpecialParameterIndex As Integer = ArgIndex(m_args, KEY_COMMUNICATION_SPECIAL_PARAMETER)

        Dim myDeviceType As Integer = 0

        ComboBoxPage_3_Conversion.Items.Clear()

        Dim myItem_Value250 As New ComboBoxItem
        myItem_Value250.arg = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX).Value)
        myItem_Value250.value = 0
        myItem_Value250.text = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX).Value)

        Dim myItem_Value251 As New ComboBoxItem
        myItem_Value251.arg = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX).Value)
        myItem_Value251.value = 1
        myItem_Value251.text = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX).Value)

        Dim myItem_Value252 As New ComboBoxItem
        myItem_Value252.arg = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX).Value)
        myItem_Value252.value = 2
        myItem_Value252.text = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX).Value)

        ComboBoxPage_3_Conversion.Items.Add(myItem_Value250)
        ComboBoxPage_3_Conversion.Items.Add(myItem_Value251)
        ComboBoxPage_3_Conversion.Items.Add(myItem_Value252)

        myDeviceType = m_args(mySpecialParameterIndex + DEVICE_TYPE_INDEX).IntValue
        '' Set 4..6 equals Liquid-GWR Liquid-TW Liquid-PW
        '' Set 0..1 equals Device Search
        Select Case myDeviceType
            ' Only these device types get the volume flow entry; for others the list has three
            ' items and index 3 cannot be selected.
            Case 4, 5, 0, 1, 6
                Dim myItem As New ComboBoxItem
                myItem.arg = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX).Value)
                myItem.value = 3
                myItem.text = Translator.GetEntry(m_args(myGuiTextIndex + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX).Value)
                ComboBoxPage_3_Conversion.Items.Add(myItem)
        End Select
    End Sub

    Private Sub SetLanguage_ComboBoxPage_3_ConversionUnit(ByVal a_strLanguage As String)
        ' define the Unit table text from combobox to the GUI
        Dim myGuiConversionTypeTextIndex As Integer = ArgIndex(m_args, KEY_UNIT_TABLE_DEFINITIONS_START)

        ComboBoxPage_3_ConversionUnit.Items.Clear()

        Select Case ComboBoxPage_3_Conversion.SelectedIndex
            Case 0
                SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myGuiConversionTypeTextIndex + VOLUME_UNIT_TABLE_NAME_INDEX)
            Case 1
                SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myGuiConversionTypeTextIndex + MASS_UNIT_TABLE_NAME_INDEX)
            Case 2
                SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myGuiConversionTypeTextIndex + LENGTH_UNIT_TABLE_NAME_INDEX)
            Case 3
                SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myGuiConversionTypeTextIndex + VOLUME_FLOW_UNIT_TABLE_NAME_INDEX)
        End Select
    End Sub

    Public Sub SetLanguagePage2(ByVal a_strLanguage As String)
        Dim ParameterStartGuiIndexPage2 As Integer = ArgIndex(m_args, KEY_TEXT_START)

        LabelPage_2_Info.Text = Translator.GetEntry(m_args(ParameterStartGuiIndexPage2 + PAGE_2_INFO_LABEL_TEXT_INDEX).Value)
        RadioButton_NewTable.Text = Translator.GetEntry(m_args(ParameterStartGuiIndexPage2 + PAGE_2_NEW_TABLE_SELECTION_TEXT_INDEX).Value)
        RadioButton_EditTable.Text = Translator.GetEntry(m_args(ParameterStartGuiIndexPage2 + PAGE_2_EDIT_TABLE_SELECTION_TEXT_INDEX).Value)
    End Sub

    Public Sub SetLanguagePage1(ByVal a_strLanguage As String)
        Dim ParameterStartGuiIndexPage2 As Integer = ArgIndex(m_args, KEY_TEXT_START)

        LabelPage_1_Info.Text = Translator.GetEntry(m_args(ParameterStartGuiIndexPage2 + PAGE_1_INFO_LABEL_TEXT_INDEX).Value)
    End Sub

    Private Function getLengthUnitNameByValueHART(ByVal a_ValueHART As String) As String
        Dim i As Integer

        ' get the index of the predefined values / names at the "UNIT_START" key position of m_args 
        ' caution : This Key is also used for the level tables !!
        Dim myUnitTableIndex As Integer = ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START)

        ' get the table for the length base unit
        ' and define the column for Value and unit
        Dim myUnitTable As String(,) = AppEnvironment.GetRawTable(FunctionArguments(myUnitTableIndex + LENGTH_UNIT_TABLE_NAME_INDEX).Value)

        For i = 1 To myUnitTable.GetUpperBound(0) Step 1

            ' if the value of the table is defined
            '   return the name of the unit
            If a_ValueHART = myUnitTable(i, indexOfColumn(myUnitTable, "Value")) Then
                Return myUnitTable(i, indexOfColumn(myUnitTable, "Name"))
            End If

        Next i
        Return ""
    End Function

    Private Sub SetLanguage_ConversionInput()
        LabelPage4Conversion.Text = CType(ComboBoxPage_3_Conversion.SelectedItem, ComboBoxItem).text
        Label_Page4_ConversionUnit.Text = CType(ComboBoxPage_3_ConversionUnit.SelectedItem, ComboBoxItem).text
    End Sub

    Private Sub SetLanguage_FlexGridPage4_Headline_New_Table(ByVal a_strLanguage As String)
        ' write the text to the datagrid
        If m_LengthUnit <> 0 And ComboBoxPage_3_Conversion.SelectedItem IsNot Nothing And ComboBoxPage_3_ConversionUnit.SelectedItem IsNot Nothing Then

            SetLanguage_ConversionInput()

            ' Set the language of the Geaders
            Dim ParameterStartGuiIndexPage4 As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)

            Dim mst As String = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX).Value)

            C1FlexGridPage4.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).Caption = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX).Value)

            C1FlexGridPage4.Cols(FLEXGRID_LEVEL_COLUMN_INDEX).Caption = mst + " [" + m_Length_Unit_Collection.getUnitTextByUnitCode(m_LengthUnit) + "]"

            C1FlexGridPage4.Cols(FLEXGRID_CONVERSION_COLUMN_INDEX).Caption = CType(ComboBoxPage_3_Conversion.SelectedItem, ComboBoxItem).text + " [" + CType(ComboBoxPage_3_ConversionUnit.SelectedItem, ComboBoxItem).text + "]"
        End If
    End Sub

    Public Sub SetLanguage_C1Chart(ByVal a_strLanguage As String)

        Dim ParameterStartGuiIndexPage4 As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)

        Dim mst As String = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX).Value)

        ' set the C1 Chart laguage
        If m_Length_Unit_Collection.getUnitTextByUnitCode(m_LengthUnit) <> "" Then
            C1ChartPage4.ChartArea.AxisX.Text = mst + " [" + m_Length_Unit_Collection.getUnitTextByUnitCode(m_LengthUnit) + "]"
        End If

        Dim msc As String = ""

        Select Case m_ConversionTableType
            Case 5 ' volume
                msc = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX).Value)
            Case 6 ' mass
                msc = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX).Value)
            Case 4 ' linearisation
                msc = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX).Value)
            Case 10 ' Volume flow
                msc = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_2_NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX).Value)
        End Select

        If msc <> "" Then
            ' Needs a selected conversion unit.
            C1ChartPage4.ChartArea.AxisY.Text = msc + " [" + CType(ComboBoxPage_3_ConversionUnit.SelectedItem, ComboBoxItem).text + "]"
        End If

    End Sub

    Public Sub SetUnitAndTexts(ByVal a_Translator As CJaldetoPrivateGUITranslator, ByVal a_UnitCollection As CUnitCollection, ByVal tableIndex As Integer)
        Dim myTable As String(,) = AppEnvironment.GetRawTable(FunctionArguments(tableIndex).Value)
        Dim i As Integer
        Dim myUnitText As String

        a_UnitCollection.clearUnits()

        For i = 1 To myTable.GetUpperBound(0) Step 1
            Dim strvalue As String = myTable(i, indexOfColumn(myTable, "Value"))
            Dim strName As String = myTable(i, indexOfColumn(myTable, "Name"))

            ' get the unit text
            If strName.StartsWith("$") Then
                myUnitText = Translator.GetEntry(strName.Replace("$", ""))
                a_UnitCollection.addUnit(CInt(strvalue), myUnitText)
            End If
        Next i
    End Sub

    Public Sub SetLanguage_LengthUnit(ByVal a_strLanguage As String)

        ' define the Unit table text from combobox to the GUI
        Dim mylengthUnitTableIndex As Integer = ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START)
        SetUnitAndTexts(Translator, m_Length_Unit_Collection, mylengthUnitTableIndex + LENGTH_UNIT_TABLE_NAME_INDEX)

    End Sub

    Private Sub SetLanguage_ConversionUnit(ByVal a_strLanguage As String)

        ' define the Unit table text from combobox to the GUI
        Dim myConversionUnitTableIndex As Integer = ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START)
        m_Conversion_Unit_Collection.clearUnits()

        Select Case m_ConversionTableType
            Case 5 ' volume
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, myConversionUnitTableIndex + VOLUME_UNIT_TABLE_NAME_INDEX)
            Case 6 ' mass
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, myConversionUnitTableIndex + MASS_UNIT_TABLE_NAME_INDEX)
            Case 4 ' linearisation
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, myConversionUnitTableIndex + LENGTH_UNIT_TABLE_NAME_INDEX)
            Case 10
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, myConversionUnitTableIndex + VOLUME_FLOW_UNIT_TABLE_NAME_INDEX)
            ' Codes 7, 8 and 9, and the initial 0, leave the collection empty.
            Case 7, 8, 9
        End Select

    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        SetLanguagePage1(a_strLanguage)
        SetLanguagePage2(a_strLanguage)

        SetLanguage_LengthUnit(a_strLanguage)

        SetLanguage_ConversionUnit(a_strLanguage)

        ' we neeed to store them here because they get changed while 
        ' the next commands
        Dim myIndex_1 As Integer = ComboBoxPage_3_Conversion.SelectedIndex
        Dim myIndex_2 As Integer = ComboBoxPage_3_ConversionUnit.SelectedIndex

        ' the value must be defined before the Language command can be executed
        SetLanguage_ComboBoxPage_3_Conversion(a_strLanguage)

        SetLanguage_ComboBoxPage_3_ConversionUnit(a_strLanguage)

        ' Conversion is restored first because its change handler rebuilds the unit list and
        ' resets the unit selection, which the next line then overwrites. On the first call from
        ' the constructor both indices are -1.
        ComboBoxPage_3_Conversion.SelectedIndex = myIndex_1
        ComboBoxPage_3_ConversionUnit.SelectedIndex = myIndex_2

        ' Set the conversion table parameters 
        Dim ParameterStartGuiIndexPage4 As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)

        LabelPage_3_Conversion.Text = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_3_SELECT_CONVERSION_FUNCTION_INDEX).Value)
        LabelPage_3_ConversionUnit.Text = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_3_SELECT_CONVERSION_UNIT_INDEX).Value)

        Me.Caption = Translator.GetEntry(m_args(ParameterStartGuiIndexPage4 + HEADLINE_TEXT_INDEX).Value)

        ' set the language of the "export" text
        ButtonPage4_Export.Text = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_EXPORT_INDEX).Value)

        ' set the language of the colums of the FlexGrid and C1Chart
        If RadioButton_NewTable.Checked = True Then
            Me.SetLanguage_FlexGridPage4_Headline_New_Table(a_strLanguage)
        End If

        ButtonPage4_AddPoint.Text = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_ADD_ADDITIONAL_POINT_INDEX).Value)

    End Sub

#End Region

#Region "State Machine Page Handling"

    Private Sub setAllPagesInvisible()
        PanelPage1.Visible = False
        PanelPage2.Visible = False
        PanelPage3.Visible = False
        PanelPage4.Visible = False
    End Sub

    ''' <summary>
    ''' Steps: 1 information, 2 new or edit choice, 3 type and unit, 4 grid and chart. Editing a
    ''' device table never shows page 3.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        MyBase.StateChanged(a_NewState, a_Trigger)

        Select Case a_NewState
            Case 1 ' jump to Information Page
                setAllPagesInvisible()
                PanelPage1.Visible = True
                m_LastVisiblePage = a_NewState
            Case 2 ' jump to Select Page
                setAllPagesInvisible()
                PanelPage2.Visible = True
                m_LastVisiblePage = a_NewState
            Case 3 ' jump to select Type Page
                ' depending on the state you wer before select the
                ' start of the communication progress
                If m_LastVisiblePage = 2 Then
                    ' is the actual selected table new ?
                    ' yes we don't need to read the table
                    If RadioButton_NewTable.Checked = True Then
                        ' prepare the conversion table define page (PAGE3)
                        setAllPagesInvisible()
                        PanelPage3.Visible = True
                        m_LastVisiblePage = a_NewState
                    Else
                        ' no we get the data from the device
                        ' jump to Page 4
                        MyBase.CurrentStep = 4
                        m_LastVisiblePage = 4
                    End If
                ElseIf m_LastVisiblePage = 4 Then
                    ' on the last page from page 4 we will continue on the first input page
                    ' is the actual selected table new ?
                    ' yes we don't need to read the table
                    If RadioButton_NewTable.Checked = True Then
                        ' prepare the conversion table define page (PAGE3)
                        setAllPagesInvisible()
                        PanelPage3.Visible = True
                        m_LastVisiblePage = a_NewState
                    Else
                        ' the table is read from the device
                        ' jump back to Page 2
                        MyBase.CurrentStep = 2
                        m_LastVisiblePage = 2
                    End If
                End If
            Case 4
                setAllPagesInvisible()
                PanelPage4.Visible = True

                ' New-table path: page 4 is entered from page 3, and the device table is erased
                ' and reactivated with the chosen type before points are added.
                If m_LastVisiblePage = 3 Then
                    'lock everything until the device table is accessible
                    ActivateButtons(False)

                    ' Must run before the erase, which writes m_ConversionTableType to the device.
                    PreparePage4PreviousPage3()
                    ' EraseCurrentConversionTableAndActivateNewTable only writes from DoNothing,
                    ' so any leftover state is cleared first.
                    Me.m_ComState = MyStateMachine.DoNothing
                    If m_conversionTableHelper.IsResetRequested() Then
                        ' Conversion table is reset by this DTM
                        ' we need to get back the paramteres
                        m_conversionTableHelper.ReadConversionHelpParams()
                    Else
                        '-- Clear the current level data
                        ' This needs to be done before the other state aciton is taken.
                        EraseCurrentConversionTableAndActivateNewTable()
                    End If

                    ' reset and configure process bar
                    If RadioButton_NewTable.Checked = True Then
                        ProgressBar_Page4.Visible = False
                        'progress bar settings are applied in function ReadTableInformation()
                        SetLanguage_FlexGridPage4_Headline_New_Table(AppEnvironment.Language)

                    End If

                End If

                ' Edit path: reading starts only when the device table was chosen.
                If m_LastVisiblePage = 2 Then
                    'lock everything until the device table is accessible
                    ActivateButtons(False)

                    If RadioButton_EditTable.Checked = True Then
                        Start_Communication_Reading()
                    End If

                End If

                ' Both branches above test the previous page, so this is updated last.
                m_LastVisiblePage = a_NewState

        End Select

    End Sub

    Private Sub PreparePage4PreviousPage3()
        'translate selected combobox entry in conversion table type, which will be used later in the program flow
        Select Case ComboBoxPage_3_Conversion.SelectedIndex
            ' Combobox position to device table code: 0 to 5 volume, 1 to 6 mass, 2 to 4
            ' linearisation, 3 to 10 volume flow. The reverse mapping in
            ' UserControl_CommTransactionsFinished, the cases in SetLanguage_ConversionUnit and
            ' SetLanguage_C1Chart, and the item order in SetLanguage_ComboBoxPage_3_Conversion
            ' must stay in step with this.
            Case 0
                m_ConversionTableType = 5
            Case 1
                m_ConversionTableType = 6
            Case 2
                m_ConversionTableType = 4
            Case 3
                m_ConversionTableType = 10
        End Select
    End Sub

    Private Sub ResetStateMashine()
        m_ComState = MyStateMachine.DoNothing
    End Sub

    Private Sub Start_Communication_Reading()
        ' lock the WIZARD control buttons to avoid undefined values during communication
        ProgressBar_Page4.Visible = True
        ' Locked until one of the end handlers re-enables them.
        ProgressBar.NextButtonEnabled = False
        ProgressBar.CancelButtonEnabled = False
        ProgressBar.BackButtonEnabled = False

        ' delete all values from the Chart
        ClearFlexGrid()

        ReadTableInformation()

    End Sub

    ''' <summary>
    ''' 1-based pair number equal to the grid row.
    ''' </summary>
    Private m_ComReadStep As Integer = 0

#End Region

    Private m_NewDataPairTableIndex As Integer = 0
    Private m_NewSensorValue As Double = 0
    Private m_NewAdjustedSensorValue As Double = 0
    Private m_LengthUnit As Integer = 0

    Private m_conversionTableHelper As ConversionTableHelper = Nothing


#Region "Communication State Handling"

    'see how many valid entries the user wants to see in the table
    Private m_MaximumValuePairsToRead As Integer = 0

    ''' <summary>
    ''' Unlocks the wizard and closes the connection; the grid keeps whatever was read so far.
    ''' </summary>
    Private Sub CommunicationReadEndedIncorrect()

        ProgressBar_Page4.Visible = False

        ' clean the sate machine
        ResetStateMashine()

        ' unlock the WIZARD control buttons
        ProgressBar.NextButtonEnabled = True
        ProgressBar.CancelButtonEnabled = True
        ProgressBar.BackButtonEnabled = True

        If m_IsConnectionOpen = True Then
            ' close the connection
            ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

    End Sub

    Private Sub CommunicationReadEndedCorrect()

        ProgressBar_Page4.Visible = False

        'enable buttons, if maximum number of values to read is valid
        If (m_MaximumValuePairsToRead > 0) Then
            ActivateButtons(True)
        End If

        ' update the chart and the headings
        ' on the page
        If m_ComState = MyStateMachine.UpdateConversionValidAfterReading Then
            SetLanguage_FlexGridPage4_Headline_New_Table(AppEnvironment.Language)
            UploadFlexGridToChart()
        End If

        ' unlock the WIZARD control buttons
        ProgressBar.NextButtonEnabled = True
        ProgressBar.CancelButtonEnabled = True
        ProgressBar.BackButtonEnabled = True

        ' clean the sate machine
        ResetStateMashine()

        If m_IsConnectionOpen = True Then
            ' close the connection
            ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If
    End Sub

    ' on error refresh the initial values
    Private Sub ReadInitialParameter()
        If m_ComState = MyStateMachine.ReadingInitialValues Then
            Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_PARAMETER)
            Dim arg(0) As IFunctionArgument
            ' The result is handled in the ReadingInitialValues branch.
            arg(0) = FunctionArguments(myParameterStartIndex + LENGTH_UINIT_INDEX)
            ReadFromDevice(arg)
        Else
            'no an error
            m_ComState = MyStateMachine.DoNothing
        End If
    End Sub

    Private Sub ReadTableInformation()
        Dim myParameterStartIndex As Integer

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        ' Only starts from DoNothing, so a second start during a running transaction is ignored.
        If m_ComState = MyStateMachine.DoNothing Then
            m_ComState = MyStateMachine.ReadingTableInformation

            myParameterStartIndex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)
            Dim arg(1) As IFunctionArgument
            arg(0) = FunctionArguments(myParameterStartIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)
            arg(1) = FunctionArguments(myParameterStartIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX)

            ' Opened only once; every end-of-transaction path closes it and clears the flag.
            If Not m_IsConnectionOpen Then
                ICommunication.openConnection(TValidateType.FULL)
                m_IsConnectionOpen = True
            End If

            ReadFromDevice(arg)

        End If
    End Sub

    Private Sub ReReadTableInformation()
        Dim myParameterStartIndex As Integer

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        ' Reuses the connection opened for the send.
        If m_ComState = MyStateMachine.ReReadingTableInformation Then
            myParameterStartIndex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)
            Dim arg(1) As IFunctionArgument
            arg(0) = FunctionArguments(myParameterStartIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)
            arg(1) = FunctionArguments(myParameterStartIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX)

            ReadFromDevice(arg)
        End If

    End Sub

    Private Sub UpdateSelectConversionParameterAndConversionValidReading()

        m_ComState = MyStateMachine.UpdateConversionValidAfterReading

        Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_PARAMETER)

        Dim arg(0) As IFunctionArgument
        arg(0) = FunctionArguments(myParameterStartIndex + CONVERSION_VALID_INDEX)

        ReadFromDevice(arg)

    End Sub

    Private Sub ReadDataPairs()

        If ICommunication Is Nothing Then
            CommunicationReadEndedIncorrect()
            Return
        End If

        ' m_ComReadStep runs from 1 to m_MaximumValuePairsToRead, one device read per pair. With a
        ' count of 0 no pair is read and the chain goes straight to the conversion-valid read.
        If m_ComReadStep > m_MaximumValuePairsToRead Then
            'all values are read, edit flag to valid and read from device
            UpdateSelectConversionParameterAndConversionValidReading()
            Return
        End If

        SetLanguage_FlexGridPage4_Headline_New_Table(AppEnvironment.Language)

        If m_ComState = MyStateMachine.ReadDataPairs Then

            Dim arg(SIZE_OF_COMMUNICATION_READ_BLOCK - 1) As IFunctionArgument

            Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_READ_START)

            ' Each data pair owns a block of four arguments after COM_READ_START: length unit,
            ' length value, conversion unit, conversion value. Pair n starts at key + 1 + 4 * (n -
            ' 1); for n = 3 that is key + 9 to key + 12.
            arg(0) = FunctionArguments(myParameterStartIndex + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            arg(1) = FunctionArguments(myParameterStartIndex + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            arg(2) = FunctionArguments(myParameterStartIndex + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            arg(3) = FunctionArguments(myParameterStartIndex + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))

            ReadFromDevice(arg)

        End If

    End Sub

    Private Sub EraseCurrentConversionTableAndActivateNewTable()
        Dim myParameterStartIndex As Integer

        If ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        If m_ComState = MyStateMachine.DoNothing Then
            m_ComState = MyStateMachine.ActivateTable

            'lock the WIZARD control buttons to avoid undefined values during communication
            ProgressBar.NextButtonEnabled = False
            ProgressBar.CancelButtonEnabled = False
            ProgressBar.BackButtonEnabled = False

            myParameterStartIndex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)
            ' The chosen table type is written as the device variable code.
            FunctionArguments(myParameterStartIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue = m_ConversionTableType
            Dim arg(0) As IFunctionArgument
            arg(0) = FunctionArguments(myParameterStartIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)

            WriteToDevice(arg)

        End If
    End Sub

    Private Sub CommunicationWriteEndedCorrect()

        If m_IsConnectionOpen = True Then
            ' close the connection
            ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

        ResetStateMashine()

        'unlock the WIZARD control buttons
        ProgressBar.NextButtonEnabled = True
        ProgressBar.CancelButtonEnabled = True
        ProgressBar.BackButtonEnabled = True

    End Sub

    Private Sub UpdateSelectConversionParameterAndConversionValidWriting()

        m_ComState = MyStateMachine.UpdateConversionValidAfterWriting

        Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_PARAMETER)

        Dim arg(0) As IFunctionArgument
        arg(0) = FunctionArguments(myParameterStartIndex + CONVERSION_VALID_INDEX)

        ReadFromDevice(arg)

    End Sub

    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' The helper's Read state is checked before m_ComState, so a helper read completion never
        ' advances the local state machine.
        If m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Read Then
            m_ComState = MyStateMachine.DoNothing
            m_conversionTableHelper.EndRead()
            m_conversionTableHelper.ResetConversionHelpParams()
            Return

        ElseIf m_ComState = MyStateMachine.ReadingTableInformation Then
            ' Read Information
            Dim myParameterStartIndex As Integer

            ' Set before ReadDataPairs, which only issues a read while the state is ReadDataPairs.
            m_ComState = MyStateMachine.ReadDataPairs

            myParameterStartIndex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)

            ' if everything is fine read the data from the device
            ' we know the table index and the number of pairs
            m_MaximumValuePairsToRead = FunctionArguments(myParameterStartIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).IntValue

            ' Baseline for the re-read after each sent point; a larger count later means a point
            ' was added.
            m_PreviousTableSize = m_MaximumValuePairsToRead

            ' Maximum is count + 1 because Value starts at 1 and is set to m_ComReadStep after
            ' each pair. Example: 5 pairs give values 1, 2, ... 6, so the bar is full after the
            ' last pair.
            ProgressBar_Page4.Maximum = m_MaximumValuePairsToRead + 1
            ProgressBar_Page4.Step = 1
            ProgressBar_Page4.Value = 1

            m_ComReadStep = 1

            m_ConversionTableType = FunctionArguments(myParameterStartIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue

            ' the conversion function code is selected, not the conversion table type
            Select Case m_ConversionTableType
                ' Reverse of PreparePage4PreviousPage3; other codes leave the selection unchanged.
                ' Setting SelectedIndex also rebuilds the unit list through the change handler.
                Case 4  ' Linearisation
                    ComboBoxPage_3_Conversion.SelectedIndex = 2
                Case 5  ' Volume
                    ComboBoxPage_3_Conversion.SelectedIndex = 0
                Case 6  ' Mass
                    ComboBoxPage_3_Conversion.SelectedIndex = 1
                Case 10 ' Volume Flow
                    ComboBoxPage_3_Conversion.SelectedIndex = 3
            End Select

            RaiseUpdateDataEvent()

            'start reading the data pairs. The unit is not yet known, but will be read after the number of data pairs are read
            ReadDataPairs()

        ElseIf m_ComState = MyStateMachine.ReadDataPairs Then
            'the value which is currently in the communication buffer of the DTM is not erased by the DCS, therefore read it here
            Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_READ_START)

            ' Units are taken from the first pair only; later pairs are assumed to use the same
            ' length and conversion units.
            If m_ComReadStep = 1 Then
                'set pointer to unit table, depending on conversion type
                Dim myUnitTableIndex As Integer = ArgIndex(m_args, KEY_UNIT_TABLE_DEFINITIONS_START)
                Dim myConversionUnitTableIndex As Integer = 0
                Select Case m_ConversionTableType
                    Case 4  ' Linearisation
                        SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myUnitTableIndex + LENGTH_UNIT_TABLE_NAME_INDEX)
                        myConversionUnitTableIndex = myUnitTableIndex + LENGTH_UNIT_TABLE_NAME_INDEX
                    Case 5  ' Volume
                        SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myUnitTableIndex + VOLUME_UNIT_TABLE_NAME_INDEX)
                        myConversionUnitTableIndex = myUnitTableIndex + VOLUME_UNIT_TABLE_NAME_INDEX
                    Case 6  ' Mass
                        SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myUnitTableIndex + MASS_UNIT_TABLE_NAME_INDEX)
                        myConversionUnitTableIndex = myUnitTableIndex + MASS_UNIT_TABLE_NAME_INDEX
                    Case 10 ' Volume Flow
                        SetComboboxTexts(Translator, ComboBoxPage_3_ConversionUnit, myUnitTableIndex + VOLUME_FLOW_UNIT_TABLE_NAME_INDEX)
                        myConversionUnitTableIndex = myUnitTableIndex + VOLUME_FLOW_UNIT_TABLE_NAME_INDEX
                End Select
                'go through table and search the unit which was read from device. Finally set combobox to this value
                Dim myUnitTable As String(,) = AppEnvironment.GetRawTable(m_args(myConversionUnitTableIndex).Value)
                For i As Integer = 1 To myUnitTable.GetUpperBound(0) Step 1
                    ' Same block arithmetic as in ReadDataPairs, with the conversion unit at
                    ' offset 3 of the block. SelectedIndex = i - 1 lines up with the combobox only
                    ' while every table row has a "$" name, since SetComboboxTexts skips the
                    ' others. With several matching rows the last one wins.
                    If CInt(myUnitTable(i, indexOfColumn(myUnitTable, "Value"))) = FunctionArguments(myParameterStartIndex + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).IntValue Then
                        ComboBoxPage_3_ConversionUnit.SelectedIndex = i - 1
                    End If
                Next i
                ' Length unit used for grid caption and chart axis, which are written only while
                ' it is non-zero.
                m_LengthUnit = FunctionArguments(myParameterStartIndex + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).IntValue
            End If

            ' Grid row equals pair number, row 0 being the header.
            C1FlexGridPage4(m_ComReadStep, FLEXGRID_LEVEL_COLUMN_INDEX) = FunctionArguments(myParameterStartIndex + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).DoubleValue
            C1FlexGridPage4(m_ComReadStep, FLEXGRID_CONVERSION_COLUMN_INDEX) = FunctionArguments(myParameterStartIndex + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).DoubleValue


            m_ComReadStep += 1

            ProgressBar_Page4.Value = m_ComReadStep

            ReadDataPairs()

        ElseIf m_ComState = MyStateMachine.UpdateConversionValidAfterReading Then
            ' all data are transferred set Valid state and terminate
            RaiseUpdateDataEvent()
            CommunicationReadEndedCorrect()
            Return

        ElseIf m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Reset Then
            m_ComState = MyStateMachine.DoNothing
            m_conversionTableHelper.EndWrite()
            EraseCurrentConversionTableAndActivateNewTable()
            Return
        ElseIf m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Restore Then
            m_conversionTableHelper.EndWrite()
            m_ComState = MyStateMachine.ReadingInitialValues
            ReadInitialParameter()
            Return
        ElseIf m_ComState = MyStateMachine.ActivateTable Then
            m_ComState = MyStateMachine.DoNothing
            m_conversionTableHelper.RestoreConversionHelpParams()
            Return

        ElseIf m_ComState = MyStateMachine.ReadingInitialValues Then
            Dim myLengthUnitIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_PARAMETER)
            ' Same entry ReadInitialParameter reads, offset 1 after COM_SPACIAL_START.
            m_LengthUnit = FunctionArguments(myLengthUnitIndex + LENGTH_UINIT_INDEX).IntValue

            SetLanguage_FlexGridPage4_Headline_New_Table(AppEnvironment.Language)
            SetLanguage_C1Chart(AppEnvironment.Language)

            ' clean the sate machine
            ResetStateMashine()

            ' unlock the WIZARD control buttons
            ProgressBar.NextButtonEnabled = True
            ProgressBar.CancelButtonEnabled = True
            ProgressBar.BackButtonEnabled = True

            'unlock the buttons of the page
            ActivateButtons(True)
            Return

        ElseIf m_ComState = MyStateMachine.SendingData Then
            ' Add Point with the new reading
            Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)
            ' These come from the second argument array of CreateNewEntry and hold the table index
            ' and values the device reports for the sent point.
            m_NewDataPairTableIndex = FunctionArguments(myParameterStartIndex + TABLE_INDEX).IntValue
            m_NewSensorValue = FunctionArguments(myParameterStartIndex + SENSOR_VALUE).DoubleValue
            m_NewAdjustedSensorValue = FunctionArguments(myParameterStartIndex + ADJUSTED_SENSOR_VALUE).DoubleValue
            UpdateSelectConversionParameterAndConversionValidWriting()
            Return

        ElseIf m_ComState = MyStateMachine.UpdateConversionValidAfterWriting Then
            ' After the write the table count is read again to learn whether the point was added
            ' or replaced.
            m_ComState = MyStateMachine.ReReadingTableInformation
            ReReadTableInformation()
            Return

        ElseIf m_ComState = MyStateMachine.ReReadingTableInformation Then
            ' Read Information
            Dim myParameterStartIndex As Integer = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)

            ' if everything is fine read the data from the device
            ' we know the table index
            Dim nextTableSize As Integer = FunctionArguments(myParameterStartIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).IntValue

            ' The device count decides between insert and overwrite. A count above the one seen
            ' before means the device inserted the pair at m_NewDataPairTableIndex, so the rows
            ' below it move down one. Any other count means that row was overwritten in place.
            Select Case nextTableSize
                Case Is > m_PreviousTableSize
                    'A point was added
                    For i As Integer = MAX_CONVERSION_TABLE_SIZE To m_NewDataPairTableIndex + 1 Step -1
                        C1FlexGridPage4(i, FLEXGRID_LEVEL_COLUMN_INDEX) = C1FlexGridPage4(i - 1, FLEXGRID_LEVEL_COLUMN_INDEX)
                        C1FlexGridPage4(i, FLEXGRID_CONVERSION_COLUMN_INDEX) = C1FlexGridPage4(i - 1, FLEXGRID_CONVERSION_COLUMN_INDEX)
                    Next i
                    C1FlexGridPage4(m_NewDataPairTableIndex + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = m_NewSensorValue
                    C1FlexGridPage4(m_NewDataPairTableIndex + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = m_NewAdjustedSensorValue
                    UploadFlexGridToChart()
                Case Else
                    'An point was changed
                    C1FlexGridPage4(m_NewDataPairTableIndex + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = m_NewSensorValue
                    C1FlexGridPage4(m_NewDataPairTableIndex + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = m_NewAdjustedSensorValue
                    UploadFlexGridToChart()
            End Select
            m_PreviousTableSize = nextTableSize

            RaiseUpdateDataEvent()

            CommunicationWriteEndedCorrect()

        End If
    End Sub

    ''' <summary>
    ''' Starts at -1 so any count the device reports is larger; without a prior table read, the
    ''' first send takes the insert branch.
    ''' </summary>
    Private m_PreviousTableSize As Integer = -1

    Private Sub UserControl_CommTransactionsFinishedWithError() Handles Me.CommTransactionsFinishedWithError
        ' if the connection was opened and a error occured close it
        If m_IsConnectionOpen = True Then
            ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

        ' reset the sate machine
        ResetStateMashine()

        ' unlock the WIZARD control buttons after a ending
        ProgressBar.NextButtonEnabled = True
        ProgressBar.CancelButtonEnabled = True
        ProgressBar.BackButtonEnabled = True

        m_ComState = MyStateMachine.DoNothing

    End Sub

    Private m_ComState As MyStateMachine = MyStateMachine.DoNothing 'set state of state machine

#End Region


#Region "Flex Grid and Chart Add Points/Initial Setup"

    Private Sub ButtonPage4_AddPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPage4_AddPoint.Click

        ' Clicks during a running transaction are ignored.
        If m_ComState <> MyStateMachine.DoNothing Then
            Exit Sub
        End If

        ' The 50-point limit counts complete pairs in the grid, not the device count.
        If getDataPairNumber() < MAX_CONVERSION_TABLE_SIZE Then
            CreateNewEntry()
        Else
            'show error message
            Dim errortextIndex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)

            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(errortextIndex + MAXIMUM_NUMBER_OF_ENTRIES_REACHED).Value), "", _
                       MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    'Sends the new data pair to the device.
    Private Sub CreateNewEntry()
        Dim myParameterStartIndex As Integer
        Dim arg(1) As IFunctionArgument

        If ICommunication Is Nothing Then
            m_ComState = MyStateMachine.DoNothing
            Return
        End If

        If m_ComState = MyStateMachine.DoNothing Then
            ' lock the WIZARD control buttons to avoid undefined values during communication
            ProgressBar.NextButtonEnabled = False
            ProgressBar.CancelButtonEnabled = False
            ProgressBar.BackButtonEnabled = False

            m_ComState = MyStateMachine.SendingData

            myParameterStartIndex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_WRITE_START)

            ' set values to be written to device
            FunctionArguments(myParameterStartIndex + ADJUSTEED_SENSOR_VALUE_UNIT_CLASS_AND_CODE).IntValue = CType(ComboBoxPage_3_ConversionUnit.SelectedItem, ComboBoxItem).value
            FunctionArguments(myParameterStartIndex + ADJUSTED_SENSOR_VALUE).DoubleValue = TextBoxDoubleConversionValue.getDoubleValue()

            arg(0) = FunctionArguments(myParameterStartIndex + ADJUSTEED_SENSOR_VALUE_UNIT_CLASS_AND_CODE)
            arg(1) = FunctionArguments(myParameterStartIndex + ADJUSTED_SENSOR_VALUE)

            ' arg holds the two values set above; arg1 lists the table index and sensor values
            ' that the SendingData branch reads back after the transaction.
            Dim arg1(4) As IFunctionArgument
            arg1(0) = FunctionArguments(myParameterStartIndex + TABLE_INDEX)
            arg1(1) = FunctionArguments(myParameterStartIndex + SENSOR_VALUE_UNIT_CLASS_AND_CODE)
            arg1(2) = FunctionArguments(myParameterStartIndex + SENSOR_VALUE)
            arg1(3) = FunctionArguments(myParameterStartIndex + ADJUSTEED_SENSOR_VALUE_UNIT_CLASS_AND_CODE)
            arg1(4) = FunctionArguments(myParameterStartIndex + ADJUSTED_SENSOR_VALUE)

            ' check if the connection is open
            ' if not open open it
            If Not m_IsConnectionOpen Then
                ICommunication.openConnection(TValidateType.FULL)
                m_IsConnectionOpen = True
            End If

            ReadFromDevice(arg, arg1)

        End If
    End Sub

#End Region


#Region "Implmentation of IComunicationConsumer"

    Public Sub ReadArguments(ByVal args() As IFunctionArgument) Implements IComunicationControl.ReadArguments

        ReadFromDevice(args)

    End Sub

    Public Sub WriteArguments(ByVal args() As IFunctionArgument) Implements IComunicationControl.WriteArguments
        WriteToDevice(args)

    End Sub

    Private Function OpenCommunication() As Boolean Implements IComunicationControl.OpenCommunication

        ' True when already open; False only when there is no communication object.
        OpenCommunication = True
        If Not m_IsConnectionOpen Then
            If ICommunication Is Nothing Then
                ResetStateMashine()
                OpenCommunication = False
            Else
                ICommunication.openConnection(TValidateType.FULL)
                m_IsConnectionOpen = True
            End If
        End If

    End Function

#End Region

#Region "Initilisation of the user interface"

    Private Sub InitializeParameterBeforeLanguage()

        RadioButton_EditTable.Checked = False
        RadioButton_NewTable.Checked = True

        ' prepare the FlexGrid
        ' maximal number of rows shows 50 the additional fixed row at the headline
        ' the table starts with row number 1 not with 0
        C1FlexGridPage4.Rows.Count = MAX_CONVERSION_TABLE_SIZE + C1FlexGridPage4.Rows.Fixed

        ' show the number colum in different color
        C1FlexGridPage4.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).StyleDisplay.BackColor = Color.LightGray

        ' create the empty table values
        Dim i As Integer
        For i = 1 To MAX_CONVERSION_TABLE_SIZE Step 1
            C1FlexGridPage4(i, FLEXGRID_NUMBER_COLUMN_INDEX) = i
        Next i

    End Sub

    Private Sub InitializeParameterAfterLanguage()

        ' Fires the conversion change handler, which fills the unit list and selects its first
        ' entry.
        ComboBoxPage_3_Conversion.SelectedIndex = 0
        ComboBoxPage_3_ConversionUnit.SelectedIndex = 0

        ' Set the language of the Geaders
        Dim ParameterStartGuiIndexPage4 As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
        C1FlexGridPage4.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).Caption = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX).Value)

        Dim mst As String = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + PAGE_4_FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX).Value)
        C1FlexGridPage4.Cols(FLEXGRID_LEVEL_COLUMN_INDEX).Caption = mst

        C1FlexGridPage4.Cols(FLEXGRID_CONVERSION_COLUMN_INDEX).Caption = Translator.GetEntry(FunctionArguments(ParameterStartGuiIndexPage4 + CONVERSION_TEXT_INDEX).Value)

    End Sub

    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size

        Dim preferredSize As System.Drawing.Size

        ' Height: 800 Breite: 1024
        preferredSize = New Size(1024, 800)

        ' Other steps keep 1024 x 800.
        If Me.CurrentStep = 4 Then

            If Not C1FlexGridPage4 Is Nothing Then

                Dim height As Integer

                ' Worked numbers with the designer values: (51 + 1) * 17 = 884, so the height is
                ' HeadlineHeight + 880 + 92 + the wizard bar height.
                height = (C1FlexGridPage4.Rows.Count + 1) * C1FlexGridPage4.Rows.DefaultSize
                preferredSize.Height = HeadlineHeight + (height - 4) + PanelPage4ButtomSpace.Height + ProgressBar.Height
                ' 315 + 125 + 884 + 30 = 1354: the chart area gets a width equal to the grid
                ' height.
                preferredSize.Width = C1FlexGridPage4.Width + PanelBetweenGridAndChart.Width + height + 30
            End If

        End If

        Return preferredSize
    End Function

#End Region

End Class
