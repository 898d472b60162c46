' Edits a table of up to 50 level and conversion value pairs in a grid, draws it as a chart, and
' moves it between the grid, CSV files, loaded recording files and a connected device. Device
' traffic runs as a chain: each read or write request completes in CommTransactionsFinished, which
' checks the helper's CurrentState and then m_ComState to choose the next request, so every step
' sets m_ComState before it sends. m_UserAction records whether a table delete or a table write
' started the chain, so the shared helper completions know where to continue. Translated captions,
' unit tables and device variables are all reached by adding fixed offsets to the index ArgIndex
' returns for a key in FunctionArguments.
Imports System.ComponentModel
Imports MIDETRA.DTM.PrivateFunctions
Imports System.Globalization.CultureInfo

<CLSCompliant(False)> _
Partial Public Class CConversionFunctionEdit
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm
    Implements JALDETO.GUI.PrivateAUXiliaryFunctionGUI.IComunicationControl
#Region " Constants"

    ''' <summary>
    ''' Number of data rows the grid gets below its header. It also caps CSV import lines and sets
    ''' the range that the numbering, clearing and row-shifting loops walk.
    ''' </summary>
    Private Const MAX_CONVERSION_TABLE_SIZE As Integer = 50
    ''' <summary>
    ''' Three-decimal format for imported CSV values, which are stored in the grid as text; for
    ''' example 2.5 becomes "2.500" in a culture that uses a point.
    ''' </summary>
    Private Const FLEX_GRID_FORMAT As String = "{0:F3}"

    ''' <summary>
    ''' Open-dialog filter for the recording-file import; the first pair of entries offers .cfg
    ''' files and the second offers .dat files.
    ''' </summary>
    Private Const ANALYSIS_DATA_FILE_FILTER_LOAD As String = "Configuration data files (*.cfg)|*.cfg|" & "Analysis data files (*.dat)|*.dat"

    ''' <summary>
    ''' Passed to Translator as a dictionary key; the text itself is never shown.
    ''' </summary>
    Private Const DEVICE_NOT_CONNECTED As String = "msg_DeviceIsNotConnected"

    ''' <summary>
    ''' Shown untranslated through MessageBox when loading a recording file throws.
    ''' </summary>
    Private Const LOADING_ANALYSIS_DATA_FAILED As String = "Loading analysis data failed."
    Private Const ANALYSIS_DATA As String = "Analysis data"

#Region "Translation Indexes"

    ''' <summary>
    ''' Key whose position in FunctionArguments anchors the text offsets below. Offset n means the
    ''' argument at ArgIndex(FunctionArguments, KEY_TEXT_START) + n, and that argument's Value is
    ''' passed to Translator.GetEntry.
    ''' </summary>
    Private Const KEY_TEXT_START As String = "TEXT_START"

    Private Const FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX As Integer = 1
    Private Const FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX As Integer = 2
    Private Const NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX As Integer = 3
    Private Const NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX As Integer = 4
    Private Const NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX As Integer = 5
    Private Const NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX As Integer = 6
    Private Const CONVERSION_TEXT_INDEX As Integer = 7
    Private Const INFO_LABEL_COMMUNICATION_PROGRESS_TEXT_INDEX As Integer = 8
    Private Const INSERT_ROW_INDEX As Integer = 9
    Private Const DELETE_ROW_INDEX As Integer = 10
    Private Const READ_FROM_DEVICE_INDEX As Integer = 11
    Private Const WRITE_TO_DEVICE_INDEX As Integer = 12
    Private Const EXPORT_INDEX As Integer = 13
    Private Const IMPORT_INDEX As Integer = 14
    Private Const IMPORT_FILE_INDEX As Integer = 15
    Private Const IMPORT_FILE_BLOCK_INDEX As Integer = 16
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_READ_INDEX As Integer = 17
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_READ_INDEX As Integer = 18
    Private Const LOAD_SAVE_CAPTION_LOAD_RECORDED_DATA_INDEX As Integer = 19
    Private Const LOAD_SAVE_MESSAGE_LOAD_RECORDED_DATA_INDEX As Integer = 20
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_MESSAGE_INDEX As Integer = 21
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_CAPTION_INDEX As Integer = 22
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_WRITE_INDEX As Integer = 23
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_WRITE_INDEX As Integer = 24
    Private Const LOAD_SAVE_CAPTION_SAVE_RECORDED_DATA_INDEX As Integer = 25
    Private Const LOAD_SAVE_MESSAGE_SAVE_RECORDED_DATA_INDEX As Integer = 26
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXISTS_MESSAGE_INDEX As Integer = 27
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXIST_CAPTION_INDEX As Integer = 28
    Private Const REMOVE_TABLE_INDEX As Integer = 29
    Private Const REMOVE_TABLE_QUESTION As Integer = 30


#End Region


    ''' <summary>
    ''' Anchor for the unit table arguments; the Value of each offset's argument names a raw table
    ''' that SetUnitAndTexts reads.
    ''' </summary>
    Private Const KEY_UNIT_TABLE_DEFINITIONS_START As String = "UNIT_START"
    Private Const LENGTH_UNIT_TABLE_NAME_INDEX As Integer = 1
    Private Const VOLUME_UNIT_TABLE_NAME_INDEX As Integer = 2
    Private Const MASS_UNIT_TABLE_NAME_INDEX As Integer = 3
    Private Const DENSITY_UNIT_TABLE_NAME_INDEX As Integer = 4
    Private Const VOLUME_FLOW_UNIT_TABLE_NAME_INDEX As Integer = 5

    ''' <summary>
    ''' Anchor for two device variables. Offset 1 is the table variable code, from which reads take
    ''' the table type and into which writes put the delete value or the new table type. Offset 2 is
    ''' the number of pairs in use.
    ''' </summary>
    Private Const KEY_COMMUNICATIONINFORMATION_AND_WRITE_START As String = "COM_INFORMATION_AND_WRITE_START"
    Private Const CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX As Integer = 1
    Private Const NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX As Integer = 2

    ''' <summary>
    ''' Pair values lie in consecutive blocks of four arguments after COM_READ_START. Pair k uses
    ''' offsets 1 to 4 plus 4*(k-1), so pair 3 uses offsets 9 to 12. Writing fills the same blocks
    ''' that reading uses.
    ''' </summary>
    Private Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4
    Private Const KEY_COMMUNICATION_READ_START As String = "COM_READ_START"
    Private Const LENGTH_UNIT_INDEX As Integer = 1
    Private Const LENGTH_VALUE_INDEX As Integer = 2
    Private Const CONVERSION_UNIT_INDEX As Integer = 3
    Private Const CONVERSION_VALUE_INDEX As Integer = 4

    ''' <summary>
    ''' Anchor for the single argument read after a full read or write.
    ''' </summary>
    Private Const KEY_COMMUNICATION_SPECIAL_START As String = "COM_SPACIAL_START"
    Private Const CONVERSION_VALID_INDEX As Integer = 1

#Region "Messages"

    ''' <summary>
    ''' Anchor for validation message texts; each message joins one of these entries with the
    ''' ROW_NUMBER_INDEX text and the row number.
    ''' </summary>
    Private Const KEY_ERROR_TEXT_START As String = "ERROR_TEXT_START"
    Private Const ENTER_VALUE_GREATER_INDEX As Integer = 1
    Private Const ENTER_VALUE_LESS_INDEX As Integer = 2
    Private Const PRIVATE_DIALOGS_DISABLED_INDEX = 3
    Private Const DEVICE_NOT_CONNECTED_INDEX = 4
    Private Const ROW_NUMBER_INDEX = 5
    Private Const INCOMPLETE_DATA_SET_INDEX = 6
    Private Const LESS_THEN_ZERO_INDEX = 7
    Private Const AT_LEAST_TWO_DATA_SETS_INDEX = 8
#End Region


    ''' <summary>
    ''' Grid columns: 0 holds the fixed row number, 1 the level and 2 the conversion value. Row 0 is
    ''' the header and data rows start at 1.
    ''' </summary>
    Private Const FLEXGRID_NUMBER_COLUMN_INDEX As Integer = 0
    Private Const FLEXGRID_LEVEL_COLUMN_INDEX As Integer = 1
    Private Const FLEXGRID_CONVERSION_COLUMN_INDEX As Integer = 2

    ''' <summary>
    ''' Extensions appended to the fixed default file name used when private dialogs are disabled.
    ''' </summary>
    Private Const DEFAULT_FILE_TYPE_CFG As String = ".cfg"
    Private Const DEFAULT_FILE_TYPE_CSV As String = ".csv"

#End Region


#Region " Member Variables"

    ''' <summary>
    ''' True while this control holds a device connection it opened. Every open sets it, and each
    ''' end path closes the connection and clears it, so Close and the end handlers close only a
    ''' connection that is open.
    ''' </summary>
    Private m_IsConnectionOpen As Boolean = False

#End Region


#Region " Constructors"

    ''' <summary>
    ''' Designer-only constructor: it skips InitializeParameter, translation and the helper, so
    ''' m_conversionTableHelper stays Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows(TM) Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Order matters here. Controls must exist before InitializeParameter sizes the grid, and the
    ''' dictionaries must be added before SetLanguage looks up texts. The helper is built last, from
    ''' the same FunctionArguments.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, _
                      ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' This call is required by the Windows(TM) Form Designer.
        InitializeComponent()

        InitializeParameter()

        ' Add any initialization after the InitializeComponent() call.
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        Me.SetLanguage(AppEnvironment.Language)

        m_conversionTableHelper = New ConversionTableHelper(FunctionArguments, Me)

    End Sub

    ''' <summary>
    ''' Sizes the grid to the header plus 50 rows, greys the number column and numbers rows 1 to 50.
    ''' The editing, write and file buttons start disabled; ActivateButtons enables them later, when
    ''' a device read or write ends or a recording file loads.
    ''' </summary>
    Public Sub InitializeParameter()


        ' With one fixed header row this gives 51 rows, index 50 being the last data row. Later
        ' loops rely on Rows.Count - 1 being that last data row and on row i + 1 holding chart
        ' point i.
        Me.C1FlexGrid.Rows.Count = MAX_CONVERSION_TABLE_SIZE + C1FlexGrid.Rows.Fixed
        Me.C1FlexGrid.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).StyleDisplay.BackColor = Color.LightGray

        For i As Integer = 1 To MAX_CONVERSION_TABLE_SIZE
            Me.C1FlexGrid.Item(i, FLEXGRID_NUMBER_COLUMN_INDEX) = i
        Next i

        Me.ButtonInsertRow.Enabled = False
        Me.ButtonWrite.Enabled = False
        Me.ButtonDeleteRow.Enabled = False
        Me.Button_Export.Enabled = False
        Me.Button_Import.Enabled = False

    End Sub

#End Region
    ''' <summary>
    ''' Table type code taken from the device or a recording file. Codes 5, 6, 4 and 10 choose which
    ''' text entry and which unit table the captions use; any other code gives no type-specific
    ''' caption. EraseCurrentConversionTableAndActivateNewTable writes it back to the device.
    ''' </summary>
    Private m_ConversionTableType As Int32 = 0
    ''' <summary>
    ''' Maps unit codes to translated names, rebuilt by SetUnitAndTexts on each language or type
    ''' change. The level list always comes from the length table; the conversion list comes from
    ''' the table chosen by m_ConversionTableType.
    ''' </summary>
    Private m_Length_Unit_Collection As New CUnitCollection
    Private m_Conversion_Unit_Collection As New CUnitCollection

    ''' <summary>
    ''' Unit codes in force, taken from the first pair read from the device or from a recording
    ''' file's configuration block. Every pair block sent to the device carries them.
    ''' </summary>
    Private m_Length_Unit As Int32
    Private m_Conversion_Unit As Int32

    ''' <summary>
    ''' Rebuilds a unit collection from the raw table named by the argument at tableIndex. Row 0 is
    ''' not read as a unit; for each later row the "Value" column gives the code and the "Name"
    ''' column the name. Only names starting with "$" are kept: every "$" is stripped and the rest
    ''' is looked up in Translator, so a row with Name "$X" and Value "3" adds code 3 with the
    ''' translation of "X".
    ''' </summary>
    Public Sub SetUnitAndTexts(ByVal cJaldetoPrivateGUITranslator As JALDETO.GUI.CJaldetoPrivateGUITranslator, ByVal a_UnitCollection As CUnitCollection, ByVal tableIndex As Integer)

        Dim CurrentValueTable As String(,)
        Dim UnitNameTable As String
        Dim UnitName As String
        Dim UnitCode As String

        CurrentValueTable = AppEnvironment.GetRawTable(FunctionArguments(tableIndex).Value)

        ' Cleared first so a language change never leaves units in the previous language next to
        ' new ones.
        a_UnitCollection.clearUnits()

        For i_line As Integer = 1 To CurrentValueTable.GetUpperBound(0)

            UnitCode = CurrentValueTable(i_line, indexOfColumn(CurrentValueTable, "Value"))
            UnitNameTable = CurrentValueTable(i_line, indexOfColumn(CurrentValueTable, "Name"))

            If UnitNameTable.StartsWith("$") Then
                UnitName = Translator.GetEntry(UnitNameTable.Replace("$", ""))
                a_UnitCollection.addUnit(CInt(UnitCode), UnitName)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets the chart axis titles from the same texts and units as the grid headline. The X title
    ''' changes only when the level unit code has a name. The Y title changes only for the four
    ''' handled type codes; for any other code it keeps its previous text.
    ''' </summary>
    Public Sub SetLanguage_C1Chart(ByVal a_strLanguage As String)

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
        Dim strLevel As String = Translator.GetEntry(FunctionArguments(startindex + FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX).Value)
        Dim strConversion As String = ""

        If m_Length_Unit_Collection.getUnitTextByUnitCode(m_Length_Unit) <> "" Then
            C1Chart.ChartArea.AxisX.Text = (strLevel + " [" + m_Length_Unit_Collection.getUnitTextByUnitCode(m_Length_Unit) + "]")
        End If

        Select Case (m_ConversionTableType)
            Case 5
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX).Value)
            Case 6
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX).Value)
            Case 4
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX).Value)
            Case 10
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX).Value)
        End Select


        If strConversion <> "" Then

            C1Chart.ChartArea.AxisY.Text = (strConversion + " [" + m_Conversion_Unit_Collection.getUnitTextByUnitCode(m_Conversion_Unit) + "]")

        End If

    End Sub

    ''' <summary>
    ''' Fills the level unit list from the length unit table.
    ''' </summary>
    Public Sub SetLanguage_LengthUnit(ByVal a_strLanguage As String)

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START)

        SetUnitAndTexts(Translator, m_Length_Unit_Collection, startindex + LENGTH_UNIT_TABLE_NAME_INDEX)

    End Sub

    ''' <summary>
    ''' Picks the conversion unit table by type code; code 4 draws on the length unit table, so both
    ''' columns then share unit names. Must run after m_ConversionTableType changes and before the
    ''' headline or chart are relabelled, because both look up m_Conversion_Unit in this collection.
    ''' </summary>
    Private Sub SetLanguage_ConversionUnit(ByVal a_strLanguage As String)

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_UNIT_TABLE_DEFINITIONS_START)

        ' Cleared here too, so a type code outside the four cases leaves the list empty instead of
        ' holding the previous type's units.
        m_Conversion_Unit_Collection.clearUnits()

        Select Case (m_ConversionTableType)
            Case 5
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, startindex + VOLUME_UNIT_TABLE_NAME_INDEX)
            Case 6
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, startindex + MASS_UNIT_TABLE_NAME_INDEX)
            Case 4
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, startindex + LENGTH_UNIT_TABLE_NAME_INDEX)
            Case 10
                SetUnitAndTexts(Translator, m_Conversion_Unit_Collection, startindex + VOLUME_FLOW_UNIT_TABLE_NAME_INDEX)
        End Select
    End Sub

    ''' <summary>
    ''' Sets the captions of the level and conversion columns. With a known unit name the level
    ''' caption is the translated level text followed by the unit in brackets; otherwise it is the
    ''' level text alone. The conversion caption uses the type-specific text plus its unit, or the
    ''' generic conversion text when the type code is not handled.
    ''' </summary>
    Public Sub SetLanguage_FlexGrid_Headline(ByVal a_strLanguage As String)

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
        Dim strLevel As String = Translator.GetEntry(FunctionArguments(startindex + FLEX_GRID_HEADLINE_LEVEL_TEXT_INDEX).Value)
        Dim strConversion As String = ""

        If m_Length_Unit_Collection.getUnitTextByUnitCode(m_Length_Unit) <> "" Then
            Me.C1FlexGrid.Cols(FLEXGRID_LEVEL_COLUMN_INDEX).Caption = (strLevel + " [" + m_Length_Unit_Collection.getUnitTextByUnitCode(m_Length_Unit) + "]")
        Else
            Me.C1FlexGrid.Cols(FLEXGRID_LEVEL_COLUMN_INDEX).Caption = strLevel
        End If

        Select Case (m_ConversionTableType)
            Case 5
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_TEXT_INDEX).Value)
            Case 6
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_MASS_TEXT_INDEX).Value)
            Case 4
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_LINEARIZATION_TEXT_INDEX).Value)
            Case 10
                strConversion = Translator.GetEntry(FunctionArguments(startindex + NEW_CONVERSION_COMBOBOX_ELEMENT_VOLUME_FLOW_TEXT_INDEX).Value)
        End Select


        If strConversion <> "" Then

            Me.C1FlexGrid.Cols(FLEXGRID_CONVERSION_COLUMN_INDEX).Caption = (strConversion + " [" + m_Conversion_Unit_Collection.getUnitTextByUnitCode(m_Conversion_Unit) + "]")

        Else

            Me.C1FlexGrid.Cols(FLEXGRID_CONVERSION_COLUMN_INDEX).Caption() = Translator.GetEntry(FunctionArguments(startindex + CONVERSION_TEXT_INDEX).Value)

        End If

    End Sub

    ''' <summary>
    ''' Refreshes all translated texts. The two unit lists are rebuilt before
    ''' SetLanguage_FlexGrid_Headline and SetLanguage_C1Chart, because both read unit names from
    ''' them; reversing the order would label the columns and axes with stale or missing units.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)

        Me.C1FlexGrid.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).Caption = Translator.GetEntry(FunctionArguments(startindex + FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX).Value)
        Me.Label_CommunicationProgress.Text = Translator.GetEntry(FunctionArguments(startindex + INFO_LABEL_COMMUNICATION_PROGRESS_TEXT_INDEX).Value)

        SetLanguage_LengthUnit(a_strLanguage)
        SetLanguage_ConversionUnit(a_strLanguage)
        SetLanguage_FlexGrid_Headline(a_strLanguage)

        Me.ButtonRead.Text = Translator.GetEntry(FunctionArguments(startindex + READ_FROM_DEVICE_INDEX).Value)
        Me.ButtonWrite.Text = Translator.GetEntry(FunctionArguments(startindex + WRITE_TO_DEVICE_INDEX).Value)

        Me.ButtonInsertRow.Text = Translator.GetEntry(FunctionArguments(startindex + INSERT_ROW_INDEX).Value)
        Me.ButtonDeleteRow.Text = Translator.GetEntry(FunctionArguments(startindex + DELETE_ROW_INDEX).Value)

        Me.Button_Export.Text() = Translator.GetEntry(FunctionArguments(startindex + EXPORT_INDEX).Value)
        Me.Button_Import.Text() = Translator.GetEntry(FunctionArguments(startindex + IMPORT_INDEX).Value)

        Me.ButtonImportCfgDatFile.Text = Translator.GetEntry(FunctionArguments(startindex + IMPORT_FILE_INDEX).Value)
        Me.Label_Index.Text = Translator.GetEntry(FunctionArguments(startindex + IMPORT_FILE_BLOCK_INDEX).Value)

        Me.ButtonRemoveTable.Text = Translator.GetEntry(FunctionArguments(startindex + REMOVE_TABLE_INDEX).Value)

        SetLanguage_C1Chart(a_strLanguage)

    End Sub


#Region " Event Handlers"

#Region "Private Functions"

    ''' <summary>
    ''' Empties the grid by removing all 50 data rows and adding 50 fresh ones, renumbering column 0
    ''' because the new rows carry no numbers. The CSV import, device read and recording-block
    ''' switch all call it, then fill from row 1 on an empty table.
    ''' </summary>
    Private Sub ClearFlexGrid()

        Me.C1FlexGrid.Rows.RemoveRange(1, MAX_CONVERSION_TABLE_SIZE)

        For i As Integer = 1 To MAX_CONVERSION_TABLE_SIZE

            Me.C1FlexGrid.Rows.Add()
            Me.C1FlexGrid.Item(i, FLEXGRID_NUMBER_COLUMN_INDEX) = i

        Next i

    End Sub

    ''' <summary>
    ''' Copies the grid into the chart's first series: grid row r+1 becomes point r, with the level
    ''' as X and the conversion as Y. An empty cell becomes NaN, so a row with a gap keeps its
    ''' position instead of shifting later points. Cells are converted to Double implicitly, so the
    ''' text the CSV import stores is parsed in the current culture. The axis titles are re-applied
    ''' at the end.
    ''' </summary>
    Private Sub UploadFlexGridToChart()

        Dim i As Integer

        ' One slot per data row: Rows.Count - 1 slots, which is 50 with the usual 51 rows.
        Dim DataTable(0 To Me.C1FlexGrid.Rows.Count - 2) As Double

        Dim Series As C1.Win.C1Chart.ChartDataSeries = C1Chart.ChartGroups(0).ChartData.SeriesList(0)

        For i = 0 To Me.C1FlexGrid.Rows.Count - 2

            If Not IsNothing(Me.C1FlexGrid.Item(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)) Then
                DataTable(i) = Me.C1FlexGrid.Item(i + 1, FLEXGRID_LEVEL_COLUMN_INDEX)
            Else
                DataTable(i) = Double.NaN
            End If

        Next i
        Series.X.CopyDataIn(DataTable)


        ' The same array is refilled with conversion values after the X data has been passed to
        ' the chart.
        For i = 0 To Me.C1FlexGrid.Rows.Count - 2

            If Not IsNothing(Me.C1FlexGrid.Item(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then

                DataTable(i) = Me.C1FlexGrid.Item(i + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)

            Else

                DataTable(i) = Double.NaN

            End If

        Next i

        Series.Y.CopyDataIn(DataTable)

        SetLanguage_C1Chart(AppEnvironment.Language)

    End Sub

#End Region


#Region "Private Function for Importing and Exporting A Conversion Table from/into a File."

    ''' <summary>
    ''' Imports a CSV table into the grid. With private dialogs the user picks a file; otherwise the
    ''' fixed default file in the Personal folder is used after an information box and a Yes/No
    ''' confirmation, and a missing file ends with a notice. The first line is skipped as a header,
    ''' and up to 50 following lines are read as level;conversion pairs.
    ''' </summary>
    Private Sub ButtonPage4_Import_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Import.Click

        Dim filename As String = ""
        Dim conversionTableStream As System.IO.FileStream = Nothing
        Dim currRow As Integer
        Dim ImportIndex As Integer = 0

        If (AppEnvironment.PrivateDialogEnabled) Then
            ' Configure open file dialog box.
            OpenFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

            OpenFileDialog1.DefaultExt = "csv"
            OpenFileDialog1.Title = " Conversion Table"
            OpenFileDialog1.AddExtension = True

            OpenFileDialog1.Filter = "CSV files (*.csv)|*.csv"

            ' Show open file dialog box.
            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                filename = OpenFileDialog1.FileName
            End If
        Else
            ' Without private dialogs the path is fixed: the Personal folder plus this name plus
            ' .csv. The export and the recording import build their default paths from the same
            ' name.
            Dim defaultfilename As String = "Default"

            defaultfilename = "Senator2480"

            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
            ' Get the default file path and file names
            Dim defaultFilePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), defaultfilename & DEFAULT_FILE_TYPE_CSV)

            'open the messagebox with the 
            Dim MsgPage5_LoadMessageBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_READ_INDEX).Value)
            Dim MsgPage5_LoadCaptionBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_READ_INDEX).Value)

            MsgPage5_LoadMessageBeforeAsk = MsgPage5_LoadMessageBeforeAsk + defaultFilePath

            AppEnvironment.ShowMessage(MsgPage5_LoadMessageBeforeAsk, MsgPage5_LoadCaptionBeforeAsk, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Dim MsgPage5_LoadCaptionParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_CAPTION_LOAD_RECORDED_DATA_INDEX).Value)
            Dim MsgPage5_LoadMessageParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_MESSAGE_LOAD_RECORDED_DATA_INDEX).Value)

            Dim result2 As DialogResult = AppEnvironment.ShowMessage(MsgPage5_LoadMessageParameter, MsgPage5_LoadCaptionParameter, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result2 <> DialogResult.Yes Then
                Return
            End If

            'check if file exists
            If Not IO.File.Exists(defaultFilePath) Then
                Dim MsgPage5_LoadMessageAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_MESSAGE_INDEX).Value)
                Dim MsgPage5_LoadCaptionAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_CAPTION_INDEX).Value)
                AppEnvironment.ShowMessage(MsgPage5_LoadMessageAfterAsk, MsgPage5_LoadCaptionAfterAsk, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                Return
            End If
            filename = defaultFilePath
        End If
        ' Any exception while opening, reading or parsing ends the import with no message; rows
        ' already written stay in the grid.
        Try
            ' A cancelled dialog leaves filename empty, which File.Exists rejects, so the grid is
            ' then not cleared.
            If filename IsNot Nothing And IO.File.Exists(filename) Then
                conversionTableStream = IO.File.OpenRead(filename)
                ' An empty file leaves the grid untouched; only a non-empty file clears the grid
                ' before reading.
                If CInt(conversionTableStream.Length) > 0 Then
                    ClearFlexGrid()
                    Dim objReader As New System.IO.StreamReader(filename)
                    objReader.ReadLine()

                    objReader.Peek()
                    Dim conversionTableStrings() As String
                    ' Stops at the end of the file or after 50 data lines, whichever comes first.
                    ' ImportIndex is also the grid row being written.
                    While objReader.Peek <> -1 And ImportIndex < MAX_CONVERSION_TABLE_SIZE

                        Dim line As String = objReader.ReadLine
                        ImportIndex = ImportIndex + 1

                        ' Each line needs at least two ';'-separated fields. A shorter line throws
                        ' when field 1 is read, and the import ends in the catch with the earlier
                        ' rows kept.
                        conversionTableStrings = line.Split(";"c)

                        ' Both '.' and ',' become the current culture's currency decimal separator
                        ' before CDbl, so "2.5" and "2,5" read alike. The export writes with the
                        ' current culture, so either file style reads back.
                        conversionTableStrings(0) = conversionTableStrings(0).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
                        conversionTableStrings(0) = conversionTableStrings(0).Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)

                        conversionTableStrings(1) = conversionTableStrings(1).Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
                        conversionTableStrings(1) = conversionTableStrings(1).Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)

                        currRow = ImportIndex

                        If Not IsNothing(conversionTableStrings(0)) Then
                            ' Stored as formatted text, not as a number; later reads convert it
                            ' back with CDbl or by implicit conversion in the current culture.
                            Me.C1FlexGrid.Item(currRow, FLEXGRID_LEVEL_COLUMN_INDEX) = String.Format(FLEX_GRID_FORMAT, CDbl(conversionTableStrings(0)))
                        End If

                        If Not IsNothing(conversionTableStrings(1)) Then
                            Me.C1FlexGrid.Item(currRow, FLEXGRID_CONVERSION_COLUMN_INDEX) = String.Format(FLEX_GRID_FORMAT, CDbl(conversionTableStrings(1)))
                        End If

                        ' From the second line on, a row fails if its level or conversion is below
                        ' the row above, or negative. A failing row is cleared and the import
                        ' stops, keeping the rows above it. Equal neighbours pass because the test
                        ' is strictly less-than; levels 0, 5, 3 keep rows 1 and 2 and drop row 3.
                        If ImportIndex > 1 Then
                            If ((CDbl(Me.C1FlexGrid.Item(currRow, FLEXGRID_LEVEL_COLUMN_INDEX)) < CDbl(Me.C1FlexGrid.Item(currRow - 1, FLEXGRID_LEVEL_COLUMN_INDEX))) Or (CDbl(Me.C1FlexGrid.Item(currRow, FLEXGRID_LEVEL_COLUMN_INDEX)) < 0)) Then
                                Me.C1FlexGrid.Item(ImportIndex, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
                                Me.C1FlexGrid.Item(ImportIndex, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
                                Return
                            ElseIf ((CDbl(Me.C1FlexGrid.Item(currRow, FLEXGRID_CONVERSION_COLUMN_INDEX)) < CDbl(Me.C1FlexGrid.Item(currRow - 1, FLEXGRID_CONVERSION_COLUMN_INDEX))) Or (CDbl(Me.C1FlexGrid.Item(currRow, FLEXGRID_CONVERSION_COLUMN_INDEX)) < 0)) Then
                                Me.C1FlexGrid.Item(ImportIndex, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
                                Me.C1FlexGrid.Item(ImportIndex, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing
                                Return
                            End If
                        End If

                        ' The chart is refreshed after each accepted row, so it shows the partial
                        ' table if a later row stops the import.
                        UploadFlexGridToChart()

                    End While

                    objReader.Close()

                End If
            End If

            conversionTableStream.Close()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid to CSV: a "Level;Conversion" header, then one line for each row whose two
    ''' cells are both filled. Without private dialogs the fixed default path is used after
    ''' confirmation, and an existing file must be confirmed again before it is replaced.
    ''' </summary>
    Private Sub Button_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Export.Click

        Dim filename As String = ""

        If (AppEnvironment.PrivateDialogEnabled) Then

            ' Configure save file dialog box.
            SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

            SaveFileDialog1.DefaultExt = "csv"
            SaveFileDialog1.Title = "Export Conversion Table"
            SaveFileDialog1.AddExtension = True

            SaveFileDialog1.Filter = "CSV files (*.csv)|*.csv"

            ' Show save file dialog box.
            If SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Return
            End If

            filename = SaveFileDialog1.FileName
        Else
            Dim defaultfilename As String = "Default"

            defaultfilename = "Senator2480"

            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
            ' Get the default file path and file names
            Dim defaultFilePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), defaultfilename & DEFAULT_FILE_TYPE_CSV)


            'open the messagebox with the 
            Dim MsgPage5_SaveMessageBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_WRITE_INDEX).Value)
            Dim MsgPage5_SaveCaptionBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_WRITE_INDEX).Value)
            MsgPage5_SaveMessageBeforeAsk = MsgPage5_SaveMessageBeforeAsk & defaultFilePath
            AppEnvironment.ShowMessage(MsgPage5_SaveMessageBeforeAsk, MsgPage5_SaveCaptionBeforeAsk, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Dim MsgPage5_SaveCaptionParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_CAPTION_SAVE_RECORDED_DATA_INDEX).Value)
            Dim MsgPage5_SaveMessageParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_MESSAGE_SAVE_RECORDED_DATA_INDEX).Value)

            Dim result2 As DialogResult = AppEnvironment.ShowMessage(MsgPage5_SaveMessageParameter, MsgPage5_SaveCaptionParameter, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result2 <> DialogResult.Yes Then
                Return
            End If

            'check if file exists
            If IO.File.Exists(defaultFilePath) Then
                Dim MsgPage5_SaveMessageAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXISTS_MESSAGE_INDEX).Value)
                Dim MsgPage5_SaveCaptionAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXIST_CAPTION_INDEX).Value)
                Dim result1 As DialogResult = AppEnvironment.ShowMessage(MsgPage5_SaveMessageAfterAsk, MsgPage5_SaveCaptionAfterAsk, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If result1 <> DialogResult.Yes Then
                    Return
                End If

                filename = defaultFilePath
            Else
                filename = defaultFilePath
            End If
        End If
        Try

            ' An existing file is deleted first because OpenOrCreate below does not truncate, so
            ' old content past the new end would remain. A failed delete is ignored and writing
            ' still proceeds.
            If IO.File.Exists(filename) Then
                Try
                    IO.File.Delete(filename)
                Catch ex As Exception
                End Try
            End If

            ' The array starts with two slots. Each pair fills the last slot and then grows the
            ' array by one, so it always ends with one unfilled slot. With two pairs it holds the
            ' header, pair 1, pair 2 and an empty entry, which is written as a trailing blank
            ' line.
            Dim strArr(1) As String

            strArr(0) = "Level;Conversion"

            Dim Index As Integer
            For Index = 0 To Me.C1FlexGrid.Rows.Count - 2

                If Not IsNothing(Me.C1FlexGrid.Item(Index + 1, FLEXGRID_LEVEL_COLUMN_INDEX)) And Not IsNothing(Me.C1FlexGrid.Item(Index + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)) Then
                    ' CDbl followed by ToString formats with the current culture, so the decimal
                    ' mark can be ','; the import accepts both marks.
                    Dim strLevel As String = CDbl(Me.C1FlexGrid.Item(Index + 1, FLEXGRID_LEVEL_COLUMN_INDEX)).ToString
                    Dim strConversion As String = CDbl(Me.C1FlexGrid.Item(Index + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)).ToString

                    strArr(strArr.Length - 1) = (strLevel + ";" + strConversion)
                    ReDim Preserve strArr(strArr.Length)
                End If

            Next

            Dim FileExportStream As New IO.FileStream(filename, IO.FileMode.OpenOrCreate)
            Dim file As New IO.StreamWriter(FileExportStream)

            For lineIndex As Integer = 0 To strArr.Length - 1
                file.WriteLine(strArr(lineIndex))
            Next lineIndex

            file.Close()
            FileExportStream.Close()

        Catch ex As Exception
            ' Errors in creating or writing the file are reported with the exception's own text.
            AppEnvironment.ShowMessage(ex.Message, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

    End Sub

#End Region


#Region "Private Functions for Handling the Flexgrid"

    ''' <summary>
    ''' Opens an empty row at a_RowIndex by copying each row one row down, from the second-to-last
    ''' data row up to a_RowIndex. It walks bottom-up so no value is overwritten before it is
    ''' copied, and the last data row's old content is lost. With 50 data rows, inserting at 3 moves
    ''' rows 3 to 49 into rows 4 to 50 and empties row 3.
    ''' </summary>
    Private Sub InsertRowToTable(ByVal a_RowIndex As Integer)

        For row As Integer = Me.C1FlexGrid.Rows.Count - 2 To a_RowIndex Step -1

            Me.C1FlexGrid.Item(row + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = Me.C1FlexGrid.Item(row, FLEXGRID_LEVEL_COLUMN_INDEX)
            Me.C1FlexGrid.Item(row + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = Me.C1FlexGrid.Item(row, FLEXGRID_CONVERSION_COLUMN_INDEX)

        Next row

        Me.C1FlexGrid.Item(a_RowIndex, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
        Me.C1FlexGrid.Item(a_RowIndex, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing

    End Sub

    ''' <summary>
    ''' Closes the gap at a_RowIndex by copying each following row up by one, then empties the last
    ''' data row. Deleting row 3 moves rows 4 to 50 into rows 3 to 49 and clears row 50. Only
    ''' columns 1 and 2 move; the row numbers stay.
    ''' </summary>
    Private Sub DeleteRowFromTable(ByVal a_RowIndex As Integer)


        For row As Integer = a_RowIndex To Me.C1FlexGrid.Rows.Count - 2

            Me.C1FlexGrid.Item(row, FLEXGRID_LEVEL_COLUMN_INDEX) = Me.C1FlexGrid.Item(row + 1, FLEXGRID_LEVEL_COLUMN_INDEX)
            Me.C1FlexGrid.Item(row, FLEXGRID_CONVERSION_COLUMN_INDEX) = Me.C1FlexGrid.Item(row + 1, FLEXGRID_CONVERSION_COLUMN_INDEX)

        Next row

        Me.C1FlexGrid.Item(Me.C1FlexGrid.Rows.Count() - 1, FLEXGRID_LEVEL_COLUMN_INDEX) = Nothing
        Me.C1FlexGrid.Item(Me.C1FlexGrid.Rows.Count() - 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = Nothing

    End Sub

#End Region


#Region " Validating EventHanlders"

    ''' <summary>
    ''' Checks a typed value before the grid takes it, comparing only within the edited column; text
    ''' that Double.TryParse rejects in the current culture is not checked. From row 3 on, the value
    ''' must exceed every filled cell above it. On any row but the last it must be below every
    ''' filled cell beneath it. It must not be negative. A breach shows a message and blanks both
    ''' the cell and the editor text instead of cancelling the edit, and one entry can raise several
    ''' messages.
    ''' </summary>
    Private Sub C1FlexGrid_ValidateEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles C1FlexGrid.ValidateEdit

        Dim Value As Double

        If Not IsNothing(Me.C1FlexGrid.Editor.Text) Then

            If Double.TryParse(Me.C1FlexGrid.Editor.Text, Value) Then

                ' Starts at -1 so that an empty region above accepts any non-negative value;
                ' MinFoundValue likewise starts at Double.MaxValue, so an empty region below
                ' accepts anything.
                Dim MaxFoundValue As Double = -1
                Dim MinFoundValue As Double

                If e.Row > 0 And e.Row < Me.C1FlexGrid.Rows.Count() Then

                    Dim Index As Integer

                    For Index = 1 To e.Row - 1

                        If Not IsNothing(Me.C1FlexGrid.Item(Index, e.Col)) Then

                            Dim ValueInGrid As Double
                            ValueInGrid = Me.C1FlexGrid.Item(Index, e.Col)

                            If ValueInGrid > MaxFoundValue Then

                                MaxFoundValue = ValueInGrid

                            End If

                        End If

                    Next Index


                    MinFoundValue = Double.MaxValue

                    If e.Row > 0 And e.Row < Me.C1FlexGrid.Rows.Count() Then

                        For Index = e.Row + 1 To Me.C1FlexGrid.Rows.Count() - 1

                            If Not IsNothing(Me.C1FlexGrid.Item(Index, e.Col)) Then

                                Dim ValueInGrid As Double

                                ValueInGrid = Me.C1FlexGrid.Item(Index, e.Col)

                                If ValueInGrid < MinFoundValue Then

                                    MinFoundValue = ValueInGrid

                                End If

                            End If

                        Next Index

                    End If


                    ' Suppose rows 1 to 3 hold 0, 10 and 20. Entering 5 in row 3 fails here, since
                    ' 10 >= 5. Entering 25 in row 2 skips this test, because row 2 is never
                    ' compared with the rows above, but fails the next one, since 20 <= 25.
                    If (e.Row > 2) Then

                        If (MaxFoundValue >= Value) Then

                            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + ENTER_VALUE_GREATER_INDEX).Value) + " " + MaxFoundValue.ToString + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + e.Row.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            Me.C1FlexGrid.Item(e.Row, e.Col) = Nothing
                            Me.C1FlexGrid.Editor.Text = Nothing

                        End If

                    End If

                    ' Rows.Count - 2 is the second-to-last data row, so the last row, which has
                    ' nothing below it, is never compared downward.
                    If (e.Row <= Me.C1FlexGrid.Rows.Count() - 2) Then

                        If (MinFoundValue <= Value) Then

                            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)

                            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + ENTER_VALUE_LESS_INDEX).Value) + " " + MinFoundValue.ToString + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + e.Row.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                            Me.C1FlexGrid.Item(e.Row, e.Col) = Nothing
                            Me.C1FlexGrid.Editor.Text = Nothing

                        End If

                    End If

                    If (Value < 0) Then

                        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)

                        AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + LESS_THEN_ZERO_INDEX).Value) + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + e.Row.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        Me.C1FlexGrid.Item(e.Row, e.Col) = Nothing
                        Me.C1FlexGrid.Editor.Text = Nothing

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Refreshes the chart after every edit, including one that the validation blanked.
    ''' </summary>
    Private Sub C1FlexGrid_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexGrid.AfterEdit

        Me.UploadFlexGridToChart()

    End Sub


    ''' <summary>
    ''' Also refreshes the chart on every move of the current cell.
    ''' </summary>
    Private Sub C1FlexGrid_AfterRowColChange(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles C1FlexGrid.AfterRowColChange

        Me.UploadFlexGridToChart()

    End Sub

#End Region


#Region "Button EventHandler"

    ''' <summary>
    ''' Starts a device read; without a communication object it only shows the not-connected
    ''' message. The buttons stay disabled until one of the read-end methods enables them again.
    ''' </summary>
    Private Sub ButtonRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRead.Click

        If (ICommunication Is Nothing) Then
            AppEnvironment.ShowMessage(Translator.GetEntry(DEVICE_NOT_CONNECTED), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return
        End If

        DeactivateButtons()

        Me.Start_Communication_Reading()

    End Sub

    ''' <summary>
    ''' Writes the grid only when it holds at least two full pairs, levels and conversions rise from
    ''' row to row, and no row is half-filled or negative. VB And evaluates all three checks, so
    ''' each one can show its own message in the same click.
    ''' </summary>
    Private Sub ButtonWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonWrite.Click

        If (ICommunication Is Nothing) Then
            AppEnvironment.ShowMessage(Translator.GetEntry(DEVICE_NOT_CONNECTED), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return
        End If

        If getDataPairNumber() >= 2 And AreAllDataPairsValid() And ArePairsEachValid() Then

            DeactivateButtons()

            Me.StartNewTable()

        End If

    End Sub

    ''' <summary>
    ''' Inserts at the grid's current row. ActivateButtons then enables every action, whatever the
    ''' state was before.
    ''' </summary>
    Private Sub ButtonInsertPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInsertRow.Click

        DeactivateButtons()

        InsertRowToTable(Me.C1FlexGrid.Row)

        UploadFlexGridToChart()

        ActivateButtons()

    End Sub

    Private Sub ButtonDeletePoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDeleteRow.Click

        DeactivateButtons()

        DeleteRowFromTable(Me.C1FlexGrid.Row)

        UploadFlexGridToChart()

        ActivateButtons()

    End Sub

    ''' <summary>
    ''' Loads a recording file and shows its first linearization table. With private dialogs any
    ''' result except Cancel takes the chosen name; otherwise the fixed default .cfg path is
    ''' confirmed the same way as in the CSV import. The block selector and time stamp appear only
    ''' when the file holds more than one table.
    ''' </summary>
    Private Sub ButtonImportCfgDatFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImportCfgDatFile.Click

        Dim filename As String = Nothing

        If (AppEnvironment.PrivateDialogEnabled) Then
            Dim OpenFileDialog1 As New OpenFileDialog
            Dim DefaultDirForAnalysisData As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

            OpenFileDialog1.Filter = ANALYSIS_DATA_FILE_FILTER_LOAD
            OpenFileDialog1.InitialDirectory = DefaultDirForAnalysisData

            Dim result As DialogResult = OpenFileDialog1.ShowDialog()

            If result <> DialogResult.Cancel Then

                filename = OpenFileDialog1.FileName

            End If

        Else
            Dim defaultfilename As String = "Default"

            defaultfilename = "Senator2480"

            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)
            ' Get the default file path and file names
            Dim defaultFilePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), defaultfilename & DEFAULT_FILE_TYPE_CFG)


            'open the messagebox with the 
            Dim MsgPage5_LoadMessageBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_READ_INDEX).Value)
            Dim MsgPage5_LoadCaptionBeforeAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_READ_INDEX).Value)
            MsgPage5_LoadMessageBeforeAsk = MsgPage5_LoadMessageBeforeAsk & defaultFilePath
            AppEnvironment.ShowMessage(MsgPage5_LoadMessageBeforeAsk, MsgPage5_LoadCaptionBeforeAsk, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            Dim MsgPage5_LoadCaptionParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_CAPTION_LOAD_RECORDED_DATA_INDEX).Value)
            Dim MsgPage5_LoadMessageParameter As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_MESSAGE_LOAD_RECORDED_DATA_INDEX).Value)

            Dim result2 As DialogResult = AppEnvironment.ShowMessage(MsgPage5_LoadMessageParameter, MsgPage5_LoadCaptionParameter, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If result2 <> DialogResult.Yes Then
                Return
            End If

            'check if file exists
            If Not IO.File.Exists(defaultFilePath) Then
                Dim MsgPage5_LoadMessageAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_MESSAGE_INDEX).Value)
                Dim MsgPage5_LoadCaptionAfterAsk As String = Translator.GetEntry(FunctionArguments(startindex + LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_CAPTION_INDEX).Value)
                AppEnvironment.ShowMessage(MsgPage5_LoadMessageAfterAsk, MsgPage5_LoadCaptionAfterAsk, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                Return
            End If

            filename = defaultFilePath
        End If


        If filename IsNot Nothing Then

            Try

                m_ImportFile = New COW7400RecordingFileTrend

                m_ImportFile.Load(filename)

                If (m_ImportFile.LinearizationTables.Length > 1) Then

                    Me.Label_Index.Visible = True
                    Me.NumericUpDownConversion.Visible = True
                    Me.lbl_TimeStampConversion.Visible = True

                Else

                    Me.Label_Index.Visible = False
                    Me.NumericUpDownConversion.Visible = False
                    Me.lbl_TimeStampConversion.Visible = False

                End If


                'copy the Laegth and Conversion unit:
                ClearFlexGrid()

                ' Grid rows 1 to NumberOfPoints receive MeasuredDistance as the level and
                ' LinearizedDistance as the conversion. The type and units come from the first
                ' table and first configuration block, and the unit list and headline are
                ' refreshed before filling so the captions match.
                m_MaximumValuePairsToRead = m_ImportFile.LinearizationTables(0).NumberOfPoints
                m_ConversionTableType = m_ImportFile.LinearizationTables(0).ConvTableType

                m_ConversionTableType = m_ImportFile.LinearizationTables(0).ConvTableType

                m_Conversion_Unit = m_ImportFile.ConfigurationBlocks((0)).ConversionUnitClassUnitCode
                m_Length_Unit = m_ImportFile.ConfigurationBlocks((0)).LengthUnitClassUnitCode

                SetLanguage_ConversionUnit(AppEnvironment.Language)
                SetLanguage_FlexGrid_Headline(AppEnvironment.Language)

                For index As Integer = 0 To m_MaximumValuePairsToRead - 1

                    Me.C1FlexGrid.Item(index + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = m_ImportFile.LinearizationTables((0)).MeasuredDistance(index)
                    Me.C1FlexGrid.Item(index + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = m_ImportFile.LinearizationTables((0)).LinearizedDistance(index)

                Next index

                UploadFlexGridToChart()

                ' The selector runs from 1 to the number of configuration blocks and starts at 1.
                ' Setting Value raises ValueChanged only if it was not already 1, in which case
                ' that handler reloads block 1.
                Me.NumericUpDownConversion.Minimum = 1
                Me.NumericUpDownConversion.Maximum = m_ImportFile.ConfigurationBlocks.Length
                Me.NumericUpDownConversion.Value = 1

                ' After a successful load every button, Write included, is enabled, so the loaded
                ' table can be sent to the device with its type and units.
                ActivateButtons()

            Catch ex As Exception

                MessageBox.Show(LOADING_ANALYSIS_DATA_FAILED, ANALYSIS_DATA, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Shows the table of the selected block: spinner value v maps to index v-1 in both
    ''' LinearizationTables and ConfigurationBlocks, so the two arrays are treated as parallel. The
    ''' guard checks the LinearizationTables length, while the spinner's maximum came from
    ''' ConfigurationBlocks. For example, value 2 loads table 1, with units from block 1, and shows
    ''' its time stamp.
    ''' </summary>
    Private Sub NumericUpDownConversion_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownConversion.ValueChanged
        Dim i As Integer
        i = Convert.ToInt32(NumericUpDownConversion.Value - 1)
        If (i >= 0 And i <= m_ImportFile.LinearizationTables.Length - 1) Then

            ClearFlexGrid()

            Me.lbl_TimeStampConversion.Text = m_ImportFile.LinearizationTables(i).TimeStamp.ToString()
            Me.m_MaximumValuePairsToRead = m_ImportFile.LinearizationTables(i).NumberOfPoints
            Me.m_ConversionTableType = m_ImportFile.LinearizationTables(i).ConvTableType
            Me.m_ConversionTableType = m_ImportFile.LinearizationTables(i).ConvTableType

            Me.m_Conversion_Unit = m_ImportFile.ConfigurationBlocks(i).ConversionUnitClassUnitCode
            Me.m_Length_Unit = m_ImportFile.ConfigurationBlocks(i).LengthUnitClassUnitCode

            SetLanguage_ConversionUnit(AppEnvironment.Language)
            SetLanguage_FlexGrid_Headline(AppEnvironment.Language)

            For Index As Integer = 0 To m_MaximumValuePairsToRead - 1


                If (m_ImportFile.LinearizationTables((i)) IsNot Nothing) Then
                    Me.C1FlexGrid.Item(Index + 1, FLEXGRID_LEVEL_COLUMN_INDEX) = m_ImportFile.LinearizationTables((i)).MeasuredDistance(Index)
                End If

                If (m_ImportFile.LinearizationTables((i)) IsNot Nothing) Then
                    Me.C1FlexGrid.Item(Index + 1, FLEXGRID_CONVERSION_COLUMN_INDEX) = m_ImportFile.LinearizationTables((i)).LinearizedDistance(Index)
                End If

                ' The chart is redrawn after every pair, so loading n points redraws it n times.
                Call Me.UploadFlexGridToChart()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closes any connection this control left open, then runs the base close; it returns True in
    ''' every case.
    ''' </summary>
    Public Overrides Function Close() As Boolean

        If (Me.m_IsConnectionOpen) Then
            ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If
        MyBase.Close()
        Return True

    End Function
    ''' <summary>
    ''' Deletes the device's current table after a Yes, and m_UserAction = DeleteTable steers the
    ''' completion handler. With a helper reset requested the chain is helper read, helper reset,
    ''' delete command, helper restore, and only the restore's completion enables this button again.
    ''' Otherwise only the delete command runs, and its completion enables the button.
    ''' </summary>
    Private Sub ButtonRemoveTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveTable.Click

        Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_TEXT_START)

        Me.C1FlexGrid.Cols(FLEXGRID_NUMBER_COLUMN_INDEX).Caption = Translator.GetEntry(FunctionArguments(startindex + FLEX_GRID_HEADLINE_NUMBER_TEXT_INDEX).Value)

        Dim result As DialogResult = AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + REMOVE_TABLE_QUESTION).Value), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

        If result = DialogResult.Yes Then

            m_UserAction = UserAction.DeleteTable

            Me.ButtonRemoveTable.Enabled = False

            If (m_conversionTableHelper.IsResetRequested) Then

                Me.m_conversionTableHelper.ReadConversionHelpParams()

            Else

                DeleteCurrentConversionTable()

            End If

        End If

    End Sub
#End Region


#End Region


#Region " Override Functions"

    ''' <summary>
    ''' Makes the control tall enough for every grid row plus one more row's height, the bottom
    ''' panel and 15 more. With 51 rows and a default row size of 20 this gives 52 * 20 = 1040, plus
    ''' the panel height, plus 15.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
        Dim preferredSize = MyBase.GetPreferredSize(proposedSize)
        If Not C1FlexGrid Is Nothing Then
            preferredSize.Height = (C1FlexGrid.Rows.Count + 1) * C1FlexGrid.Rows.DefaultSize + PanelButtomSpace.Height + 15
        End If
        Return preferredSize
    End Function

#End Region


#Region " IComunicationControl Implementation"

    ''' <summary>
    ''' Interface entry point; its completion arrives in the same CommTransactionsFinished handler
    ''' and is dispatched on whatever m_ComState holds at that moment.
    ''' </summary>
    Public Sub ReadArguments(ByVal args() As IFunctionArgument) Implements JALDETO.GUI.PrivateAUXiliaryFunctionGUI.IComunicationControl.ReadArguments
        ReadFromDevice(args)
    End Sub

    Public Sub WriteArguments(ByVal args() As IFunctionArgument) Implements JALDETO.GUI.PrivateAUXiliaryFunctionGUI.IComunicationControl.WriteArguments
        WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Opens the connection only once; further calls while it is open return True without
    ''' reopening. Without a communication object it resets the state machine and returns False.
    ''' </summary>
    Private Function IComunicationControl_OpenCommunication() As Boolean Implements JALDETO.GUI.PrivateAUXiliaryFunctionGUI.IComunicationControl.OpenCommunication
        Dim success = True
        If (Not m_IsConnectionOpen) Then
            If ICommunication Is Nothing Then
                ResetStateMashine()
                success = False
            Else
                ICommunication.openConnection()
                m_IsConnectionOpen = True
            End If
        End If
        Return success
    End Function

#End Region


#Region " Communication Stuff"

    'State Information
    Private Enum MyStateMachine
        ''' <summary>
        ''' Steps of the device chain. A read runs ReadingTableInformation, then ReadDataPairs once
        ''' per pair, then UpdateSelectConversionAndConversionValidAfterReading. A write runs
        ''' ActivateTable, then SendDataPairs once per pair, then
        ''' UpdateSelectConversionAndConversionValidAfterWriting. DeleteTable is a single command,
        ''' and the methods that start a chain run only from DoNothing.
        ''' </summary>
        DoNothing = 0
        ReadingTableInformation = 1
        ReadDataPairs = 2
        UpdateSelectConversionAndConversionValidAfterReading = 3
        DeleteTable = 4
        ActivateTable = 5
        SendDataPairs = 6
        UpdateSelectConversionAndConversionValidAfterWriting = 7

    End Enum

    Private Enum UserAction
        ''' <summary>
        ''' Which button started the chain. Only the helper completions consult it, to pick the next
        ''' step, along with the restore that ends a delete.
        ''' </summary>
        None = 0
        DeleteTable = 1
        WriteNewTable = 2
    End Enum

#Region "Communication Variables"

    ''' <summary>
    ''' Current step of the chain, set before each request so that its completion lands in the
    ''' matching branch.
    ''' </summary>
    Private m_ComState As MyStateMachine

    'Conversion Table Variables
    Private m_MaximumValuePairsToRead As Integer = 0
    ''' <summary>
    ''' The 1-based grid row, and pair block, to send next; the completion handler advances it.
    ''' </summary>
    Private m_ComWriteStep As Integer = 0
    ''' <summary>
    ''' The 1-based pair number to read next. It is also the grid row that pair fills and the
    ''' progress value after it arrives.
    ''' </summary>
    Private m_ComReadStep As Integer = 0

    ''' <summary>
    ''' The last loaded recording file; the block selector reads from it.
    ''' </summary>
    Private m_ImportFile As COW7400RecordingFileTrend

    ''' <summary>
    ''' Created in the constructor. Its IsResetRequested decides whether reads, deletes and writes
    ''' are wrapped in helper read, reset and restore steps, and the completion handler tests its
    ''' CurrentState before m_ComState.
    ''' </summary>
    Private m_conversionTableHelper As ConversionTableHelper = Nothing

#Region "UserAction - What user triggered"
    Private m_UserAction As UserAction = UserAction.None
#End Region

#End Region

#Region " Open Box, Communication Private functions"

    ''' <summary>
    ''' Disables every action while a change or device transaction runs, so no second chain can
    ''' start while m_ComState is busy.
    ''' </summary>
    Private Sub DeactivateButtons()

        Me.ButtonRemoveTable.Enabled = False
        Me.ButtonRead.Enabled = False
        Me.ButtonWrite.Enabled = False
        Me.ButtonInsertRow.Enabled = False
        Me.ButtonDeleteRow.Enabled = False
        Me.Button_Export.Enabled = False
        Me.Button_Import.Enabled = False
        Me.ButtonImportCfgDatFile.Enabled = False

    End Sub


    ''' <summary>
    ''' Enables every action, including Write and the row buttons that start disabled. Called at the
    ''' end of device chains and after row edits or a recording load.
    ''' </summary>
    Private Sub ActivateButtons()

        Me.ButtonRemoveTable.Enabled = True
        Me.ButtonRead.Enabled = True
        Me.ButtonWrite.Enabled = True
        Me.ButtonInsertRow.Enabled = True
        Me.ButtonDeleteRow.Enabled = True
        Me.Button_Export.Enabled = True
        Me.Button_Import.Enabled = True
        Me.ButtonImportCfgDatFile.Enabled = True

    End Sub

#End Region


#Region "Communication - Read Table from device."

    ''' <summary>
    ''' Begins a read: shows progress and clears the grid. With a helper reset requested the helper
    ''' reads first, and its completion then calls ReadTableInformation; otherwise the table
    ''' information is read at once.
    ''' </summary>
    Private Sub Start_Communication_Reading()

        ProgressBar1.Visible = True
        Label_CommunicationProgress.Visible = True

        Me.ClearFlexGrid()

        If (m_conversionTableHelper.IsResetRequested) Then

            m_conversionTableHelper.ReadConversionHelpParams()

        Else

            ReadTableInformation()

        End If

    End Sub

    ''' <summary>
    ''' Ends a read that could not continue: hides progress, resets the state, closes an open
    ''' connection and enables all buttons.
    ''' </summary>
    Private Sub CommunicationReadEndedIncorrect()
        ProgressBar1.Visible = False
        Label_CommunicationProgress.Visible = False

        ResetStateMashine()

        If m_IsConnectionOpen Then
            Me.ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

        ActivateButtons()

    End Sub

    ''' <summary>
    ''' Finishes a read. The chart is redrawn only when the chain reached the final flag read, so
    ''' the redraw is skipped when the error handler calls this at an earlier step. With
    ''' m_MaximumValuePairsToRead at 1 or more all buttons are enabled; at 0 only Read and the
    ''' recording import come back.
    ''' </summary>
    Private Sub CommunicationReadEndedCorrect()
        ProgressBar1.Visible = False
        Label_CommunicationProgress.Visible = False

        If (Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterReading) Then
            UploadFlexGridToChart()
        End If

        If (m_MaximumValuePairsToRead >= 1) Then
            ActivateButtons()
        Else
            ButtonRead.Enabled = True
            ButtonImportCfgDatFile.Enabled = True
        End If

        ResetStateMashine()

        If m_IsConnectionOpen Then
            Me.ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

    End Sub

    ''' <summary>
    ''' Reads the table variable code and the pair count, opening the connection if needed. It runs
    ''' only from DoNothing, so a call during another step does nothing; without a communication
    ''' object it only resets the state.
    ''' </summary>
    Private Sub ReadTableInformation()

        If (Me.ICommunication Is Nothing) Then
            ResetStateMashine()
            Return
        End If

        If (Me.m_ComState = MyStateMachine.DoNothing) Then

            m_ComState = MyStateMachine.ReadingTableInformation

            Dim startindex As Int32
            startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATIONINFORMATION_AND_WRITE_START)
            Dim Args(1) As IFunctionArgument

            'Read Communication Type 
            Args(0) = FunctionArguments(startindex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)
            'Read Number of PrimaryMeasurementVariableValue
            Args(1) = FunctionArguments(startindex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX)

            If Not m_IsConnectionOpen Then
                Me.ICommunication.openConnection()
                m_IsConnectionOpen = True
            End If

            Me.ReadFromDevice(Args)

        End If

    End Sub

    ''' <summary>
    ''' Last read step: reads the single flag argument; its completion raises the data update and
    ''' ends the read.
    ''' </summary>
    Private Sub UpdateSelectConversionParameterAndConversionValidReading()

        Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterReading

        Dim startindex As Int32
        startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_START)

        Dim Args(0) As IFunctionArgument
        Args(0) = FunctionArguments(startindex + CONVERSION_VALID_INDEX)

        Me.ReadFromDevice(Args)

    End Sub

    ''' <summary>
    ''' Requests the next pair. Once m_ComReadStep passes m_MaximumValuePairsToRead it moves on to
    ''' the flag read; with a count of 0 that happens on the first call, and the grid stays empty.
    ''' </summary>
    Private Sub ReadDataPairs()

        If (Me.ICommunication Is Nothing) Then

            Me.CommunicationReadEndedIncorrect()

            Return
        End If

        If (Me.m_ComReadStep > m_MaximumValuePairsToRead) Then

            Me.UpdateSelectConversionParameterAndConversionValidReading()

            Return
        End If

        If (Me.m_ComState = MyStateMachine.ReadDataPairs) Then
            Dim Args(3) As IFunctionArgument
            Dim startindex As Int32
            startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_READ_START)

            ' The block for pair k starts 4*(k-1) past the anchor; for k = 2 the four arguments
            ' sit at offsets 5 to 8.
            Args(0) = FunctionArguments(startindex + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            Args(1) = FunctionArguments(startindex + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            Args(2) = FunctionArguments(startindex + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            Args(3) = FunctionArguments(startindex + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))

            Me.ReadFromDevice(Args)

        End If

    End Sub
#End Region


#Region "Communication - Write Table into device."

    ''' <summary>
    ''' Counts rows with both cells filled anywhere in the grid, and shows the at-least-two message
    ''' when the count is below 2.
    ''' </summary>
    Private Function getDataPairNumber() As Integer

        Dim number As Integer = 0

        For count As Integer = 1 To Me.C1FlexGrid.Rows.Count - 1

            If (Not IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_LEVEL_COLUMN_INDEX)) And Not IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_CONVERSION_COLUMN_INDEX))) Then
                number = number + 1
            End If

        Next count

        If number < 2 Then

            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + AT_LEAST_TWO_DATA_SETS_INDEX).Value), "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        End If

        Return number

    End Function

    ''' <summary>
    ''' Checks each row on its own: a row with exactly one filled cell, or with a negative value,
    ''' fails. Every row is checked and each problem gets its own message before the result is
    ''' returned.
    ''' </summary>
    Private Function ArePairsEachValid() As Boolean

        Dim isValid As Boolean = True

        For count As Integer = 1 To Me.C1FlexGrid.Rows.Count - 1

            Dim isLevelEmpty As Boolean = IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_LEVEL_COLUMN_INDEX))
            Dim isConversionEmpty As Boolean = IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_CONVERSION_COLUMN_INDEX))

            If isLevelEmpty <> isConversionEmpty Then

                isValid = False
                Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + INCOMPLETE_DATA_SET_INDEX).Value) + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + count.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            End If

            ' AndAlso keeps CDbl from running on an empty cell.
            If Not isLevelEmpty AndAlso CDbl(Me.C1FlexGrid.Item(count, FLEXGRID_LEVEL_COLUMN_INDEX)) < 0 Then

                isValid = False
                Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + LESS_THEN_ZERO_INDEX).Value) + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + count.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            End If

            If Not isConversionEmpty AndAlso CDbl(Me.C1FlexGrid.Item(count, FLEXGRID_CONVERSION_COLUMN_INDEX)) < 0 Then

                isValid = False
                Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + LESS_THEN_ZERO_INDEX).Value) + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + count.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            End If

        Next count

        Return isValid

    End Function

    ''' <summary>
    ''' Requires levels and conversions to rise strictly down the grid. For each row from 2 it keeps
    ''' the maximum over all earlier filled level cells, and likewise for conversions. A filled row
    ''' that is not above that maximum fails with a message, and checking stops there. Empty rows
    ''' are skipped, so levels 0, empty, 5 pass while 0, 5, 5 fail at row 3.
    ''' </summary>
    Private Function AreAllDataPairsValid() As Boolean

        Dim MaxLevelValue As Double = -1
        Dim MaxConversionValue As Double = -1

        For row As Integer = 2 To Me.C1FlexGrid.Rows.Count - 1

            If Not IsNothing(Me.C1FlexGrid.Item(row - 1, FLEXGRID_LEVEL_COLUMN_INDEX)) Then

                Dim PreviousLevel As Double = CDbl(Me.C1FlexGrid.Item(row - 1, FLEXGRID_LEVEL_COLUMN_INDEX))

                If PreviousLevel > MaxLevelValue Then
                    MaxLevelValue = PreviousLevel
                End If

            End If

            If Not IsNothing(Me.C1FlexGrid.Item(row, FLEXGRID_LEVEL_COLUMN_INDEX)) AndAlso CDbl(Me.C1FlexGrid.Item(row, FLEXGRID_LEVEL_COLUMN_INDEX)) <= MaxLevelValue Then

                Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + ENTER_VALUE_GREATER_INDEX).Value) + " " + MaxLevelValue.ToString + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + row.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return False

            End If

            ' The conversion maximum is updated and tested only for rows whose level cell is
            ' filled.
            If Not IsNothing(Me.C1FlexGrid.Item(row - 1, FLEXGRID_LEVEL_COLUMN_INDEX)) Then

                Dim PreviousConversion As Double = CDbl(Me.C1FlexGrid.Item(row - 1, FLEXGRID_CONVERSION_COLUMN_INDEX))

                If PreviousConversion > MaxConversionValue Then
                    MaxConversionValue = PreviousConversion
                End If

            End If

            If Not IsNothing(Me.C1FlexGrid.Item(row, FLEXGRID_LEVEL_COLUMN_INDEX)) AndAlso CDbl(Me.C1FlexGrid.Item(row, FLEXGRID_CONVERSION_COLUMN_INDEX)) <= MaxConversionValue Then

                Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
                AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + ENTER_VALUE_GREATER_INDEX).Value) + " " + MaxConversionValue.ToString + "     " + Translator.GetEntry(FunctionArguments(startindex + ROW_NUMBER_INDEX).Value) + ": " + row.ToString, "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Return False

            End If

        Next row

        Return True

    End Function

    ''' <summary>
    ''' Same count as getDataPairNumber; StartNewTable uses it to size the write progress bar.
    ''' </summary>
    Private Function getValidDataPairNumber() As Integer

        Dim number As Integer = 0

        For count As Integer = 1 To Me.C1FlexGrid.Rows.Count - 1

            If (Not IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_LEVEL_COLUMN_INDEX)) And Not IsNothing(Me.C1FlexGrid.Item(count, FLEXGRID_CONVERSION_COLUMN_INDEX))) Then
                number = number + 1
            End If

        Next count

        If number < 2 Then

            Dim startindex As Integer = ArgIndex(FunctionArguments, KEY_ERROR_TEXT_START)
            AppEnvironment.ShowMessage(Translator.GetEntry(FunctionArguments(startindex + AT_LEAST_TWO_DATA_SETS_INDEX).Value), "Conversion Table", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        End If

        Return number

    End Function

    ''' <summary>
    ''' Starts a write. Progress runs from 0 to pairs + 2: activation sets it to 2 and each sent
    ''' pair k sets it to k + 2, so 3 pairs end at 5. With a reset requested the helper resets first
    ''' and its completion calls EraseCurrentConversionTableAndActivateNewTable; otherwise
    ''' activation starts at once.
    ''' </summary>
    Private Sub StartNewTable()

        m_UserAction = UserAction.WriteNewTable

        ProgressBar1.Visible = True
        Label_CommunicationProgress.Visible = True

        ProgressBar1.Maximum() = (getValidDataPairNumber() + 2)
        ProgressBar1.Step() = 1
        ProgressBar1.Value = 0

        If (m_conversionTableHelper.IsResetRequested) Then

            m_conversionTableHelper.ResetConversionHelpParams()

        Else

            EraseCurrentConversionTableAndActivateNewTable()

        End If

    End Sub

    ''' <summary>
    ''' Sends the delete value in the table variable code argument, opening the connection if
    ''' needed, and runs only from DoNothing. Its completion, in state DeleteTable, either starts a
    ''' helper restore or enables the remove button again.
    ''' </summary>
    Private Sub DeleteCurrentConversionTable()

        If (ICommunication Is Nothing) Then
            ResetStateMashine()
            Return
        End If

        If (Me.m_ComState = MyStateMachine.DoNothing) Then

            m_ComState = MyStateMachine.DeleteTable

            Dim startindex As Integer
            startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATIONINFORMATION_AND_WRITE_START)

            'Communication variable Table Action
            FunctionArguments(startindex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue = 5  'Delete table
            Dim Args(0) As IFunctionArgument
            Args(0) = FunctionArguments(startindex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)

            If Not m_IsConnectionOpen Then
                Me.ICommunication.openConnection()
                m_IsConnectionOpen = True
            End If

            Me.WriteToDevice(Args)

        End If

    End Sub

    ''' <summary>
    ''' Activates a new table by writing m_ConversionTableType into the table variable code
    ''' argument; its completion starts sending pairs from grid row 1. The type is whatever the last
    ''' device read or recording load set, or 0 if neither has happened.
    ''' </summary>
    Private Sub EraseCurrentConversionTableAndActivateNewTable()

        If (ICommunication Is Nothing) Then
            ResetStateMashine()
            Return
        End If

        If (Me.m_ComState = MyStateMachine.DoNothing) Then

            Me.m_ComState = MyStateMachine.ActivateTable

            Dim startindex As Int32
            startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATIONINFORMATION_AND_WRITE_START)

            FunctionArguments(startindex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue = Me.m_ConversionTableType
            Dim Args(0) As IFunctionArgument
            Args(0) = FunctionArguments(startindex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)

            If Not m_IsConnectionOpen Then
                Me.ICommunication.openConnection()
                m_IsConnectionOpen = True
            End If

            Me.WriteToDevice(Args)

        End If

    End Sub

    ''' <summary>
    ''' Ends a failed write with the same cleanup as the read end paths, and enables all buttons.
    ''' </summary>
    Private Sub CommunicationWriteEndedIncorrect()

        ProgressBar1.Visible = False
        Label_CommunicationProgress.Visible = False

        ResetStateMashine()

        If m_IsConnectionOpen Then
            Me.ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

        ActivateButtons()

    End Sub

    Private Sub CommunicationWriteEndedCorrect()

        ProgressBar1.Visible = False
        Label_CommunicationProgress.Visible = False

        ResetStateMashine()

        If m_IsConnectionOpen Then
            Me.ICommunication.closeConnection()
            m_IsConnectionOpen = False
        End If

        ActivateButtons()

    End Sub

    ''' <summary>
    ''' Final write step: reads the flag argument back; its completion raises the data update and
    ''' ends the write.
    ''' </summary>
    Private Sub UpdateSelectConversionParameterAndConversionValidWriting()

        Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterWriting

        Dim startindex As Int32
        startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_SPECIAL_START)

        Dim Args(0) As IFunctionArgument
        Args(0) = FunctionArguments(startindex + CONVERSION_VALID_INDEX)

        Me.ReadFromDevice(Args)

    End Sub

    ''' <summary>
    ''' Called when sending stops, and sets DoNothing first. With a helper reset requested, the
    ''' restore's completion later triggers the flag read; otherwise the flag is read at once.
    ''' </summary>
    Private Sub EndSendDataPairs()

        m_ComState = MyStateMachine.DoNothing

        If (m_conversionTableHelper.IsResetRequested) Then

            m_conversionTableHelper.RestoreConversionHelpParams()

        Else

            UpdateSelectConversionParameterAndConversionValidWriting()

        End If

    End Sub

    ''' <summary>
    ''' Sends grid row m_ComWriteStep as one pair block, storing units and values in the same
    ''' arguments that reading uses. Sending ends after the last data row or at the first row with
    ''' an empty cell, so pairs below a gap are not sent. With filled rows 1, 2 and 4, only rows 1
    ''' and 2 are sent.
    ''' </summary>
    Private Sub SendDataPairs()

        If (Me.ICommunication Is Nothing) Then

            CommunicationWriteEndedIncorrect()

            Return
        End If

        If (Me.m_ComWriteStep > (Me.C1FlexGrid.Rows.Count() - 1)) Then

            EndSendDataPairs()

            Return
        End If

        Dim Value1 As Object = Me.C1FlexGrid.Item(m_ComWriteStep, FLEXGRID_LEVEL_COLUMN_INDEX)
        Dim Value2 As Object = Me.C1FlexGrid.Item(m_ComWriteStep, FLEXGRID_CONVERSION_COLUMN_INDEX)

        If Value1 IsNot Nothing And Value2 IsNot Nothing Then

            If (Me.m_ComState = MyStateMachine.SendDataPairs) Then

                Dim startindex As Int32
                startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATION_READ_START)

                ' Every pair carries the current length and conversion unit codes, so all sent
                ' pairs share the units last read or loaded.
                Me.FunctionArguments(startindex + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1)).IntValue = m_Length_Unit
                Me.FunctionArguments(startindex + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1)).DoubleValue = Me.C1FlexGrid.Item(m_ComWriteStep, FLEXGRID_LEVEL_COLUMN_INDEX)
                Me.FunctionArguments(startindex + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1)).IntValue = m_Conversion_Unit
                Me.FunctionArguments(startindex + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1)).DoubleValue = Me.C1FlexGrid.Item(m_ComWriteStep, FLEXGRID_CONVERSION_COLUMN_INDEX)

                Dim Args(3) As IFunctionArgument
                Args(0) = FunctionArguments(startindex + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1))
                Args(1) = FunctionArguments(startindex + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1))
                Args(2) = FunctionArguments(startindex + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1))
                Args(3) = FunctionArguments(startindex + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComWriteStep - 1))

                Me.WriteToDevice(Args)

            End If

        Else

            EndSendDataPairs()

        End If

    End Sub

#End Region

#Region " Start Communication Functions"

    ''' <summary>
    ''' Returns to idle by clearing both the step and the user action, which lets the start methods
    ''' run again.
    ''' </summary>
    Private Sub ResetStateMashine()

        m_ComState = MyStateMachine.DoNothing
        m_UserAction = UserAction.None

    End Sub

#End Region

#Region "Asycronous Communication Functions"

    ''' <summary>
    ''' The single completion handler for every device request. Helper states are tested first:
    ''' while the helper reports Read, Reset or Restore, every completion is treated as the
    ''' helper's, and m_UserAction chooses what follows. Otherwise m_ComState names the step that
    ''' just finished, and each branch stores its results and sends the next request.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished

        If (Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Read) Then

            ' After a helper read, a delete request goes on to a helper reset; any other request
            ' continues with the normal table read.
            Me.m_ComState = MyStateMachine.DoNothing
            Me.m_conversionTableHelper.EndRead()

            If (Me.m_UserAction = UserAction.DeleteTable) Then

                Me.m_conversionTableHelper.ResetConversionHelpParams()

            Else

                ReadTableInformation()

            End If

        ElseIf (Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Reset) Then

            ' After a helper reset, the pending user action goes ahead: either the delete command
            ' or the table activation.
            Me.m_ComState = MyStateMachine.DoNothing
            Me.m_conversionTableHelper.EndWrite()

            If m_UserAction = UserAction.DeleteTable Then

                DeleteCurrentConversionTable()

            ElseIf (m_UserAction = UserAction.WriteNewTable) Then

                EraseCurrentConversionTableAndActivateNewTable()

            End If

        ElseIf (Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Restore) Then

            ' After a helper restore, a delete finishes here, while a write still needs the flag
            ' read.
            Me.m_ComState = MyStateMachine.DoNothing

            Me.m_conversionTableHelper.EndWrite()

            If (Me.m_UserAction = UserAction.DeleteTable) Then
                Me.ButtonRemoveTable.Enabled = True
                Me.ResetStateMashine()
            End If

            If (Me.m_UserAction = UserAction.WriteNewTable) Then
                UpdateSelectConversionParameterAndConversionValidWriting()
            End If

        Else

            ' Read the table information in order to get the number of data pairs
            ' Selected constant defines what value should be read from the device
            If (Me.m_ComState = MyStateMachine.ReadingTableInformation) Then

                ' The pair count and the table type arrive together. The progress bar spans count
                ' + 1 and starts at 1, and each received pair moves it to the next read step. The
                ' conversion unit list is rebuilt for the new type before the first pair sets the
                ' headline.
                Me.m_ComState = MyStateMachine.ReadDataPairs
                Dim startindex As Integer
                startindex = ArgIndex(FunctionArguments, KEY_COMMUNICATIONINFORMATION_AND_WRITE_START)

                Me.m_MaximumValuePairsToRead = FunctionArguments(startindex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).IntValue
                Me.ProgressBar1.Maximum = (Me.m_MaximumValuePairsToRead + 1)

                Me.ProgressBar1.Step = 1
                Me.ProgressBar1.Value = 1

                Me.m_ComReadStep = 1

                ' Read the Table Type
                ' Selected constant defines what value should be read from the device
                Dim startIndex_Conversion As Integer
                startIndex_Conversion = ArgIndex(FunctionArguments, KEY_COMMUNICATIONINFORMATION_AND_WRITE_START)
                Me.m_ConversionTableType = Me.FunctionArguments(startIndex_Conversion + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue

                ' Set up the EU into the corresponding Header of the Flexgrid
                Me.SetLanguage_ConversionUnit(Me.AppEnvironment.Language)

                RaiseUpdateDataEvent()

                Me.ReadDataPairs()

            ElseIf (Me.m_ComState = MyStateMachine.ReadDataPairs) Then

                Dim startIndex_readvalues As Integer
                startIndex_readvalues = ArgIndex(FunctionArguments, KEY_COMMUNICATION_READ_START)

                ' Units are taken only from the first pair's block; the unit codes in later blocks
                ' are not read.
                If (Me.m_ComReadStep = 1) Then

                    Me.m_Length_Unit = Me.FunctionArguments(startIndex_readvalues + LENGTH_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (Me.m_ComReadStep - 1)).IntValue
                    Me.m_Conversion_Unit = Me.FunctionArguments(startIndex_readvalues + CONVERSION_UNIT_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (Me.m_ComReadStep - 1)).IntValue
                    Me.SetLanguage_FlexGrid_Headline(AppEnvironment.Language)

                End If

                Me.C1FlexGrid.Item(m_ComReadStep, FLEXGRID_LEVEL_COLUMN_INDEX) = Me.FunctionArguments(startIndex_readvalues + LENGTH_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (Me.m_ComReadStep - 1)).DoubleValue
                Me.C1FlexGrid.Item(m_ComReadStep, FLEXGRID_CONVERSION_COLUMN_INDEX) = Me.FunctionArguments(startIndex_readvalues + CONVERSION_VALUE_INDEX + SIZE_OF_COMMUNICATION_READ_BLOCK * (Me.m_ComReadStep - 1)).DoubleValue

                Me.m_ComReadStep += 1
                Me.ProgressBar1.Value = Me.m_ComReadStep

                Me.ReadDataPairs()

            ElseIf (m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterReading) Then

                ' Receiving Conversion Valid State and read the value out of the device
                Me.RaiseUpdateDataEvent()
                Me.CommunicationReadEndedCorrect()

            ElseIf (Me.m_ComState = MyStateMachine.ActivateTable) Then

                ' Activation is done: sending starts at grid row 1 with progress at 2.
                Me.m_ComWriteStep = 1
                Me.m_ComState = MyStateMachine.SendDataPairs
                Me.ProgressBar1.Value = 2
                Me.SendDataPairs()

            ElseIf (Me.m_ComState = MyStateMachine.SendDataPairs) Then

                Me.ProgressBar1.Value = (Me.m_ComWriteStep + 2)

                Me.m_ComWriteStep += 1
                Me.m_ComState = MyStateMachine.SendDataPairs
                Me.SendDataPairs()

            ElseIf (Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterWriting) Then

                Me.RaiseUpdateDataEvent()
                Me.CommunicationWriteEndedCorrect()

            ElseIf (Me.m_ComState = MyStateMachine.DeleteTable) Then

                ' With a helper reset requested the delete is followed by a helper restore;
                ' otherwise the delete ends here.
                If (Me.m_conversionTableHelper.IsResetRequested) Then

                    Me.m_ComState = MyStateMachine.DoNothing
                    Me.m_conversionTableHelper.RestoreConversionHelpParams()

                Else

                    Me.ButtonRemoveTable.Enabled = True
                    Me.ResetStateMashine()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' A failure in any read step, or in a helper read, goes through CommunicationReadEndedCorrect.
    ''' That hides progress, resets the state, closes the connection and enables buttons according
    ''' to the pair count. The chart is redrawn only if the failure came at the flag read.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        If (Me.m_ComState = MyStateMachine.ReadingTableInformation _
            Or Me.m_ComState = MyStateMachine.ReadDataPairs _
            Or Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterReading _
            Or Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Read) Then

            Me.CommunicationReadEndedCorrect()

        End If

        ' The two checks are independent. A failure during activation, sending, the final flag
        ' read, the delete command, or a helper reset or restore ends the write and enables all
        ' buttons.
        If (Me.m_ComState = MyStateMachine.ActivateTable _
                   Or Me.m_ComState = MyStateMachine.SendDataPairs _
                   Or Me.m_ComState = MyStateMachine.DeleteTable _
                   Or Me.m_ComState = MyStateMachine.UpdateSelectConversionAndConversionValidAfterWriting _
                   Or Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Restore _
                   Or Me.m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Reset) Then

            Me.CommunicationWriteEndedIncorrect()

        End If

    End Sub

#End Region

#End Region

End Class
