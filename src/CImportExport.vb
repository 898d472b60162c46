' Runs a wizard that either exports a connected device's configuration, conversion table and empty
' spectrum into a recording file, or imports them from a .cfg file or a linked set of .dat files
' back into the function arguments and the device. The wizard's step changes drive the work.
' Device traffic is a chain of single transactions: each completion arrives in
' CommTransactionsFinished, which dispatches on m_ComState (and on the conversion table helper's
' state first) to start the next one. Empty spectrum transfers run through separate block transfer
' objects under an interlock, and closing is refused while one is in progress.
Imports JALDETO.GUI.Controls.CWizardProgessBar
Imports JALDETO.TOOLS.TurboDataSet
Imports JALDETO.HART.Types
Imports JALDETO.GUI


Imports JALDETO.DATACONTAINER.Types.ProcessValueContainer
Imports DALNOTEC.HART.DTMFunctions.OW7400RecordingFile
Imports DALNOTEC.HART.DTMFunctions.PrFunc_PV

Imports InterlockBlockDataTransfer
Imports DALNOTEC.HART.InterlockBlockDataTransfer


''' <summary>
''' Wizard page built on the wizard base control. It implements IComunicationControl so that reads,
''' writes and opening the connection can also be requested through that interface; those requests
''' use the same ReadFromDevice, WriteToDevice and connection flag as the rest of this class.
''' </summary>
Public Class CImportExport
    Inherits JALDETO.GUI.CWizardCtrl
    Implements IComunicationControl

    ''' <summary>
    ''' Chosen in step 2 from the open dialog's filter index, or forced to cfg when the fixed file
    ''' path is used. LoadConfigData returns False for notSelected, which sends the wizard back to
    ''' step 1.
    ''' </summary>
    Private Enum ImportFileType
        notSelected = 0
        cfg = 1
        dat = 2
    End Enum

    ''' <summary>
    ''' Only one device operation is tracked at a time. CommTransactionsFinished decides what to do
    ''' next from this value, most Start methods act only from DoNothing, and IsCloseAllowed refuses
    ''' to close during the two empty spectrum states.
    ''' </summary>
    Private Enum MyStateMachine
        ' ***         Initial status
        DoNothing

        ' ***         Reading standard parameter
        ReadingStandardParameter
        WritingStandardParameter

        ' ***         Reading conversion table
        ReadingTableInformation
        ''' <summary>
        ''' Kept across many transactions: each finished read in this state stores one pair and
        ''' requests the next, until the step counter passes the pair count.
        ''' </summary>
        ReadDataPairs

        ' ***         Write conversion table
        ActivateTable
        ''' <summary>
        ''' Like ReadDataPairs, but for writing: each finished write advances m_ComWriteStep and
        ''' sends the next pair.
        ''' </summary>
        SendDataPairs

        ' ***         Empty spectrum
        ReadEmptySpectrum
        ''' <summary>
        ''' Set just before the block transfer write starts and cleared by its success or error
        ''' handler, so Close is refused for the whole transfer.
        ''' </summary>
        WriteEmptySpectrum
    End Enum


    ''' <summary>
    ''' Zero-based indices into the loaded file's block lists, copied from the three spinners (value
    ''' minus one) on entering step 4, before DoImport, SendDataPairs and DoImportEmptySpectrum read
    ''' them.
    ''' </summary>
    Dim m_ConfigurationBlockIndex As Integer = 0
    Dim m_LinearisationBlockIndex As Integer = 0
    Dim m_EmptySpectrumBlockIndex As Integer = 0

    ''' <summary>
    ''' True when the environment has a communication object. Set in MyInitialize and updated by the
    ''' data update handler; it decides whether the conversion table and empty spectrum options
    ''' carry the online-only suffix and whether an export reads from the device at all.
    ''' </summary>
    Dim m_IsConnected As Boolean = False

    ''' <summary>
    ''' Taken from the first function argument during initialization and not reassigned afterwards.
    ''' </summary>
    Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument

    ''' <summary>
    ''' Name passed to every StartOperation and EndOperation call of the interlock manager, so
    ''' starts and ends refer to the same operation.
    ''' </summary>
    Private Const INTERLOCK_BDT_CONTROL_NAME As String = "InterlockBDTImportExportName"

    Private Const DEFAULT_DATE As String = "12.1.2014"


#Region "const strings"

    ''' <summary>
    ''' Assigned to NoOfSteps whenever either radio button changes: import runs through steps 1 to
    ''' 4, export through 1 to 3.
    ''' </summary>
    Private Const NO_OF_STEPS_IMPORT As Integer = 4
    Private Const NO_OF_STEPS_EXPORT As Integer = 3

#Region "Translation"

    ' --->
    ' --->     All entry names for the translator
    ' --->

    ' ***     Step 1
    Private Const NAME_IMPORT_EXPORT As String = "LBL_ImportExport"
    Private Const NAME_START_TEXT As String = "IE_StartText"
    Private Const NAME_IMPORT_INFO As String = "IE_ImportInfo"
    Private Const NAME_EXPORT_INFO As String = "IE_ExportInfo"


    ' private dialog stuff
    Private Const LOAD_SAVE_VALUE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_WRITE As String = "LoadSave.PrivateDialogsNotAllowedMessageWrite"
    ''' <summary>
    ''' This key and the following LoadSave keys are only used when private dialogs are disabled,
    ''' for the messages around the fixed file path in the Personal folder.
    ''' </summary>
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_WRITE As String = "LoadSave.PrivateDialogsNotAllowedCaptionWrite"

    Private Const LOAD_SAVE_CAPTION_SAVE_RECORDED_DATA As String = "LoadSave.CaptionSaveRecordData"
    Private Const LOAD_SAVE_MESSAGE_SAVE_RECORDED_DATA As String = "LoadSave.MessageSaveRecorededData"
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXISTS_MESSAGE As String = "LoadSave.PrivateDialogsNotAllowedFileExistsMessage"
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXIST_CAPTION As String = "LoadSave.PrivateDialogsNotAllowedFileExistCaption"

    Private Const LOAD_SAVE_CONTAINER_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_READ As String = "LoadSave.PrivateDialogsNotAllowedMessageRead"
    Private Const LOAD_SAVE_CONTAINER_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_READ As String = "LoadSave.PrivateDialogsNotAllowedCaptionRead"

    Private Const LOAD_SAVE_CAPTION_LOAD_RECORDED_DATA As String = "LoadSave.CaptionLoadRecordedData"
    Private Const LOAD_SAVE_MESSAGE_LOAD_RECORDED_DATA As String = "LoadSave.MessageLoadRecordedData"
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_MESSAGE As String = "LoadSave.PrivateDialogsNotAllowedFIleNotExistsMessage"
    Private Const LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_CAPTION As String = "LoadSave.PrivateDialogsNotAllowedFileNotExistsCaption"

    ''' <summary>
    ''' Appended to a checkbox caption when the selected block is missing or its IsValidBlock is
    ''' False; the checkbox then stays disabled and unchecked.
    ''' </summary>
    Private Const NAME_INVALIDBLOCKDATA As String = "LBL_InvalidBlockData"

    ''' <summary>
    ''' Appended to the conversion table and empty spectrum captions while there is no
    ''' communication, because both can only be written to a device.
    ''' </summary>
    Private Const NAME_ONLINE_ONLY As String = "LBL_OnlineOnly"


    Private Const NAME_IMPORT As String = "LBL_Import"
    Private Const NAME_EXPORT As String = "LBL_Export"

    Private Const NAME_WITH_EMPTY_SPECTRUM As String = "IE_WithEmptySpectrum"


    Private Const NAME_EXPORT_FILE_INFO As String = "IE_ExportFileInfo"
    Private Const NAME_FILE_ID As String = "IE_FileID"
    Private Const NAME_DEVICE_DESCRIPTION As String = "IE_DeviceDescr"
    Private Const NAME_FILE_COMMENT As String = "IE_FileComment"

    Private Const NAME_ENTER_COMMENT As String = "IE_ExportFileComment"

    Private Const NAME_PRESS_FINISH_FOR_EXPORT As String = "IE_PressFinishForExport"
    ' ***     Step 2
    Private Const NAME_SELECT_DATA_GROUP As String = "IE_SelectData"
    Private Const NAME_CONFIG_DATA As String = "IE_ConfigData"
    Private Const NAME_CONVERSION_TABLE_DATA As String = "IE_ConversionTableData"
    Private Const NAME_CEMPTY_SPECTRUM_DATA As String = "E__EmptySpectrumData"
    Private Const NAME_SERVICE_DATA As String = "IE_ServiceData"

    Private Const NAME_ENTER_SERVICE_PASSWORD As String = "IE_EnterServicePassword"
    Private Const NAME_PRESS_NEXT_TO_CONTINUE As String = "IE_PressNextToContinue"
    ' ***     Step 3
    Private Const NAME_IMPORT_FILE_INFO As String = "IE_ImportFileInfo"
    Private Const NAME_COMMENT_BLOCK As String = "IE_ImportCommentBlock"
    Private Const NAME_PRESS_FINISH_FOR_IMPORT As String = "IE_PressFinishForImport"

    ' *** Messages
    Private Const NAME_INVALID_FILE_FORMAT As String = "MSG_InvalidFileFormat"

    ' *** Conversion Table progress
    Private Const NAME_CONVERSION_TABLE_PROGRESS As String = "IE_ConversionTableProgress"
    ' *** Empty spectrum progress
    Private Const NAME_EMPTY_SPECTRUM_PROGRESS As String = "IE_EmptySpectrumProgress"
    'Method finished
    Private Const NAME_METHOD_FINISHED As String = "IE_MethodFinish"

    'block -->
    Private Const NAME_Block As String = "IE_Block"

#End Region

    ''' <summary>
    ''' The order matters: step 2 treats filter index 1 as .cfg and every other index as .dat.
    ''' </summary>
    Private Const CFG_DATA_FILE_FILTER_IMPORT = "Configuration data files (*.cfg)|*.cfg|Analysis data files (*.dat)|*.dat"
    ''' <summary>
    ''' Export only offers .cfg, so exported files are always loaded back through the single file
    ''' path of LoadConfigData.
    ''' </summary>
    Private Const CFG_DATA_FILE_FILTER_EXPORT = "Configuration data files (*.cfg)|*.cfg"


#Region "Parameter ID"

    ''' <summary>
    ''' Parameter IDs. GetParamById compares each number's string form with the ID of each function
    ''' argument, so every ID used here must exist among the supplied arguments.
    ''' </summary>
    Private Const ID_FIRMWARE_VERSION As Integer = 1000603
    Private Const ID_SERIAL_NUMBER As Integer = 833
    Private Const ID_DEVICE_TYPE As Integer = 1000710

    Private Const ID_TAG As Integer = 1710
    Private Const ID_LONG_TAG As Integer = 1901

    Private Const ID_LENGTH_UNIT_CLASS_UNIT_CODE As Integer = 1862
    Private Const ID_VOLUME_UNIT_CLASS_UNIT_CODE As Integer = 546
    Private Const ID_MASS_UNIT_CLASS_UNIT_CODE As Integer = 558
    Private Const ID_VOLUME_FLOW_UNIT_CLASS_UNIT_CODE As Integer = 1000845
    ''' <summary>
    ''' Written only during import. The export side instead copies the code from the length, volume,
    ''' mass or volume flow unit parameter that matches the conversion table type.
    ''' </summary>
    Private Const ID_CONVERSION_UNIT_CLASS_UNIT_CODE As Integer = 1000328

    Private Const ID_HMI_LANGUAGE As Integer = 1155

    Private Const ID_CURRENT_OUT_1_FUNCTION As Integer = 1863
    Private Const ID_CURRENT_OUT_1_RANGE As Integer = 2105
    Private Const ID_CURRENT_OUT_1_ERROR As Integer = 1866
    Private Const ID_CURRENT_OUT_1_ERROR_DELAY As Integer = 2070

    Private Const ID_CURRENT_OUT_2_FUNCTION As Integer = 2066
    Private Const ID_CURRENT_OUT_2_RANGE As Integer = 2106
    Private Const ID_CURRENT_OUT_2_ERROR As Integer = 2060
    Private Const ID_CURRENT_OUT_2_ERROR_DELAY As Integer = 2071

    Private Const ID_CURRENT_OUT_1_MAX_SCALE As Integer = 1865
    Private Const ID_CURRENT_OUT_1_MIN_SCALE As Integer = 1864

    Private Const ID_CURRENT_OUT_2_MAX_SCALE As Integer = 2059
    Private Const ID_CURRENT_OUT_2_MIN_SCALE As Integer = 2058

    Private Const ID_TANK_HEIGHT As Integer = 1711
    Private Const ID_TANK_TYPE As Integer = 1858
    Private Const ID_STILLWELL_DIAMETER As Integer = 1859
    Private Const ID_STILLWELL_HEIGHT As Integer = 1857

    Private Const ID_REFERENCE_OFFSET As Integer = 1689
    Private Const ID_TANK_BOTTOM_OFFSET As Integer = 1688

    Private Const ID_BLOCKING_DISTANCE As Integer = 1652
    Private Const ID_ANTENNA_TYPE As Integer = 2019
    Private Const ID_ANTENNA_EXTENSION As Integer = 1655
    Private Const ID_DISTANCE_PIECE As Integer = 1654
    Private Const ID_MEASURING_MODE As Integer = 1660
    Private Const ID_PRODUCT_EPSILON_R As Integer = 1659
    Private Const ID_GAS_PHASE_EPSILON_R As Integer = 2077
    Private Const ID_TRACKING_VELOCITY As Integer = 1658
    Private Const ID_TIME_CONSTANT As Integer = 249

    Private Const ID_MULTIPLE_REFLECTION_ENABLE As Integer = 1662
    Private Const ID_EMPTY_SPECTRUM_ENABLE As Integer = 1664
    Private Const ID_OVERFILL_DETECTION_ENABLE As Integer = 1661
    Private Const ID_OVERFILL_DETECTION_THRESHOLD As Integer = 2076
    Private Const ID_MINIMUM_PEAK_REQUIRED As Integer = 2082
    Private Const ID_MINIMUM_PLAUSIBILITY_WINDOW As Integer = 2083

    Private Const ID_CORRECTION_OFFSET As Integer = 2023
    Private Const ID_CORRECTION_FACTOR As Integer = 2022

    Private Const ID_CORRECTION_OFFSET_EXT As Integer = 1000661
    Private Const ID_CORRECTION_FACTOR_EXT As Integer = 1000665
    Private Const ID_CORRECTION_OFFSET_MID As Integer = 1000734
    Private Const ID_CORRECTION_FACTOR_MID As Integer = 1000735

    Private Const ID_CORRECTION_OFFSET_MANUAL As Integer = 1000797
    Private Const ID_CORRECTION_FACTOR_MANUAL As Integer = 1000798

    Private Const ID_SIL_ENABLED As Integer = 625
    Private Const ID_WHG_ENABLED As Integer = 2001
    Private Const ID_AMPLITUDE_SCALING_FACTOR As Integer = 1000748

    Private Const ID_NUMBER_OF_SUB_BANDS As Integer = 1000711
    Private Const ID_NUMBER_OF_POINTS As Integer = 1000712
    Private Const ID_HIGH_PASS_FILTER_TYPE As Integer = 1000713


    Private Const ID_DEVICE_NAME As Integer = 831


    Private Const ID_V_NUMBER As Integer = 504
    Private Const ID_ELECTRONIC_REVISION As Integer = 509
    Private Const ID_ELECTRONIC_SERIAL_NUMBER As Integer = 1165
    Private Const ID_PRODUCTION_DATE As Integer = 828
    Private Const ID_CALIBRATION_DATE As Integer = 829

    ''' <summary>
    ''' Read during export to choose which unit parameter supplies the conversion unit, and written
    ''' during import with the type derived by getConversionType.
    ''' </summary>
    Private Const ID_CONVERSION_TABLE_TYPE As Integer = 2097
    Private Const ID_CONVERSION_TABLE_DEVICE_VARIABLE_CODE As Integer = 1000335
    Private Const ID_NUMBER_OF_CONVERSION_VALUE_PAIRS_IN_USE As Integer = 1000336
    Private Const ID_CONVERSION_TABLE_ENTRY_TABLE_INDEX As Integer = 1000343
    Private Const ID_CONVERSION_TABLE_ENTRY_SENSOR_VALUE_UNIT_CLASS_AND_CODE As Integer = 1000345
    Private Const ID_CONVERSION_TABLE_ENTRY_SENSOR_VALUE As Integer = 1000346
    Private Const ID_CONVERSION_TABLE_ENTRY_ADJUSTED_SENSOR_VALUE_UNIT_CLASS_AND_CODE As Integer = 1000347
    Private Const ID_CONVERSION_TABLE_ENTRY_ADJUSTED_SENSOR_VALUE As Integer = 1000348

    ''' <summary>
    ''' Set to 1 by DoImport whenever configuration data is imported.
    ''' </summary>
    Private Const ID_CONVERSION_VALID As Integer = 1000685

#End Region

#Region "Conversion table reading/writing"

    ''' <summary>
    ''' The stride of the per-pair argument groups after COM_READ_START.
    ''' </summary>
    Private Const SIZE_OF_COMMUNICATION_READ_BLOCK As Integer = 4

    Private Const ID_FIRST_CONVERSION_TABLE_SENSOR_UNIT As Integer = 1000350
    Private Const ID_FIRST_SENSOR_VALUE As Integer = 1000351
    Private Const ID_FIRST_CONVERSION_UNIT As Integer = 1000352
    Private Const ID_FIRST_CONVERSION_VALUE As Integer = 1000353


#End Region

    ''' <summary>
    ''' Written back during import only when the configuration block has version 2 data.
    ''' </summary>
    Private Const ID_TBM_ENABLED = 1000881
    Private Const ID_TBM_ENLARGEMENT = 1000882


#Region "Conversion Table"

    ''' <summary>
    ''' Name of the argument after which the read pairs follow in groups of
    ''' SIZE_OF_COMMUNICATION_READ_BLOCK. Pair step 3 uses the arguments at offsets 1+4*2=9 to
    ''' 4+4*2=12 after it.
    ''' </summary>
    Private Const CONVERSION_TABLE_READ_START_INDEX = "COM_READ_START"
    ''' <summary>
    ''' Name of the argument after which the table information arguments follow; the index constants
    ''' below are offsets from it.
    ''' </summary>
    Private Const CONVERSION_TABLE_INFORMATION_INDEX = "CONV_TABLE_INFO"

    ''' <summary>
    ''' Offsets relative to the CONV_TABLE_INFO argument: 1 and 2 are read when exporting, 1 is
    ''' written to activate a table, 3 to 7 carry one pair when importing.
    ''' </summary>
    Private Const CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX = 1
    Private Const NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX = 2
    Private Const TABLE_INDEX_INDEX = 3
    Private Const SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX = 4
    Private Const SENSOR_VALUE_INDEX = 5
    Private Const ADJUSTED_SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX = 6
    Private Const ADJUSTED_SENSOR_VALUE_INDEX = 7

#End Region


#End Region

    ''' <summary>
    ''' Used as progress bar maximum for the empty spectrum. Reading uses 270, so the final
    ''' assignment of 270 fills the bar; writing uses 271 so that the success handler's 271 is still
    ''' in range.
    ''' </summary>
    Private Const MAX_BYTES_IN_EMPTY_SPECTRUM_BLOCK_TRANSFER As Integer = 270

    ''' <summary>
    ''' Captured once when the control is created, so every block of an export carries the same
    ''' timestamp, however long the wizard stays open.
    ''' </summary>
    Private m_CurrentTime As DateTime = DateTime.Now
    Private m_ExportFile As COW7400RecordingFile
    Private m_ConversionTable As CRecordingFileLinTable
    Private m_EmptySpectrum As CRecordingFileEmptySpectrumData
    Private m_CommentBlock As CRecordingFileCommentData

    ''' <summary>
    ''' Set in step 2 from a dialog or the fixed path; it stays Nothing when the choice is
    ''' cancelled, and the export branch then returns to step 1.
    ''' </summary>
    Private m_FileName As String = String.Empty

    Private m_ConfigData As Globals.ConfigData
    ''' <summary>
    ''' The loaded import file, merged from all linked files for .dat. It stays Nothing until step 2
    ''' loads a file, which is why the spinner and update handlers test it before use.
    ''' </summary>
    Private m_ConfigDataProp As COW7400RecordingFile
    Private m_ImportFileType As ImportFileType = CImportExport.ImportFileType.notSelected
    Private m_SetServiceAccess As Boolean = False

    ''' <summary>
    ''' On export this is the type read from the device; on import it is the type of the selected
    ''' table block (0 when the file has none), which EraseCurrentConversionTableAndActivateNewTable
    ''' writes to the device.
    ''' </summary>
    Private m_ConversionTableType As Byte
    ''' <summary>
    ''' Pair count read from the device during export; being a Byte, it holds 0 to 255.
    ''' </summary>
    Private m_MaximumValuePairsToRead As Byte  'Ist gelesen
    ''' <summary>
    ''' Pair count of the selected table block that SendDataPairs writes during import.
    ''' </summary>
    Private m_MaximumValuePairsToWrite As Byte  'soll rüberschrieben werden

    ''' <summary>
    ''' One-based counters: step n handles pair index n-1, and a step greater than the pair count
    ''' ends the loop.
    ''' </summary>
    Private m_ComWriteStep As Integer
    Private m_ComReadStep As Integer

    ''' <summary>
    ''' Units taken from the imported configuration block and sent with every written pair.
    ''' </summary>
    Private m_SensorValueUnit As Integer
    ''' <summary>
    ''' Filled pair by pair while exporting; re-dimensioned to the read pair count once the table
    ''' information is known.
    ''' </summary>
    Private m_SensorValue As Single()
    Private m_ConversionValueUnit As Integer
    Private m_ConversionValue As Single()

    ''' <summary>
    ''' Empty spectrum bytes delivered by the block transfer read; Export_Empty_Spectrum builds the
    ''' file block from them, and they stay Nothing if no read completed.
    ''' </summary>
    Private m_BlockTransferData As Byte()
    ''' <summary>
    ''' Declared WithEvents so that the handlers further down receive sequence, progress step and
    ''' error events from both transfer objects.
    ''' </summary>
    Friend WithEvents m_BlockTransferRead As CBlockTransfer
    Friend WithEvents m_BlockTransferWrite As CBlockTransferWrite
    Private m_ComState As MyStateMachine

#Region "Initialzation"
    ''' <summary>
    ''' Construction order matters. MyInitialize needs the function arguments that the base
    ''' constructor has stored, the second SetLanguage runs after m_IsConnected is known, and the
    ''' conversion table helper is created last, so nothing called from MyInitialize may use it.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        ' *****
        ' ***** my own initialization
        MyInitialize()

        ' **** initialize language
        SetLanguage(MyBase.AppEnvironment.Language)

        'create the helper object for the conversion table read/writing
        m_conversionTableHelper = New ConversionTableHelper(FunctionArguments, Me)

    End Sub

    ''' <summary>
    ''' Extension appended to the fixed file name used when private dialogs are not allowed.
    ''' </summary>
    Private Const DEFAULT_FILE_TYPE As String = ".cfg"
    ''' <summary>
    ''' ArgIndex finds this argument, and the argument INTERLOCK_GV positions after it is handed to
    ''' the interlock manager factory.
    ''' </summary>
    Private Const KEY_CFG_PARAMETER As String = "CFG_PARAMETER"
    Private Const INTERLOCK_GV As Integer = 65

    Private m_conversionTableHelper As ConversionTableHelper = Nothing
#End Region

#Region "My Initialization"

    ''' <summary>
    ''' Set once a connection has been opened through this control, so ReadTableInformation,
    ''' EraseCurrentConversionTableAndActivateNewTable and OpenCommunication do not open a second
    ''' one.
    ''' </summary>
    Private m_IsConnectionOpen As Boolean = False


    ''' <summary>
    ''' Sets up the first page, the block transfer objects and the interlock manager, and fixes the
    ''' options by whether communication exists. The constructor calls it before the conversion
    ''' table helper exists.
    ''' </summary>
    Public Sub MyInitialize()

        '------- GUI ---------

        '********** headline object
        'initialize handling of pointer to headline object
        'initialization has to be done only here - it is realized by a pointer!!
        m_LabelHeadline = MyBase.FunctionArguments(0)


        ' Fills the export identification and description fields from the device type parameter,
        ' so the device type argument must already be present.
        CheckDeviceType()

        '' *** Limitations to prevent that more characters can be inserted than visible
        tbx_FileCommentExport.MaxLength = 32

        ' *** Make first step visible
        pnl_Step1.Visible = True
        ' Only the first panel is shown; the communication progress panel is left as the designer
        ' set it until SetAllPanelsInvisible runs.
        pnl_Step3_Export.Visible = False
        pnl_Step2_Import.Visible = False
        pnl_Step3_Import.Visible = False


        ' **** spezielles translation file
        MyBase.Translator.AddDictionaryFile("DTMFunctions")
        ' **** initialization of language  ' we initialize it also here for dynamically created content
        SetLanguage(MyBase.AppEnvironment.Language)

        ' Starts the wizard at the import/export choice.
        MyBase.CurrentStep = 1

        '-----------------

        'new code for block transfer
        m_BlockTransferRead = New CBlockTransfer(MyBase.ICommunication)
        ' Both transfer objects use the control's communication interface; the read side is
        ' limited to segments of 32.
        m_BlockTransferWrite = New CBlockTransferWrite(MyBase.ICommunication)

        m_BlockTransferRead.SegmentLength = 32

        ' The argument passed is found by offset from the CFG_PARAMETER argument, so the argument
        ' list must contain that key.
        interlockBDTManager = InterlockManagerFactory.CreateIntsance(InterlockBusType.MainBus, MyBase.AppEnvironment, Me, MyBase.Translator, FunctionArguments(ArgIndex(FunctionArguments, KEY_CFG_PARAMETER) + INTERLOCK_GV))

        ' if there is no communication -> only import
        If (MyBase.AppEnvironment.Communication Is Nothing) Then
            ' Without communication only import is possible, and the device-bound options are
            ' switched off; m_IsConnected was still False when SetLanguage ran above, so the
            ' captions were given the online-only suffix.
            rgb_Export.Checked = False
            rgb_Import.Checked = True
            cbx_Conversion_Table.Enabled = False
            cbx_Conversion_Table.Checked = False
            cbx_Empty_Spectrum.Enabled = False
            cbx_Empty_Spectrum.Checked = False

            m_IsConnected = False
        Else
            ' With communication the export radio and both device-bound options are enabled;
            ' m_IsConnected becomes True before the constructor calls SetLanguage again, which
            ' rebuilds the captions without the suffix.
            rgb_Export.Enabled = True
            cbx_Conversion_Table.Enabled = True
            cbx_Empty_Spectrum.Enabled = True

            m_IsConnected = True
        End If

    End Sub

    ''' <summary>
    ''' Maps device type 0 to 6 to fixed identification and description texts for the export page;
    ''' other values leave the boxes as they are. StateChanged calls this on every step change
    ''' before DoExport, so an export writes these texts for types 0 to 6.
    ''' </summary>
    Private Sub CheckDeviceType()

        Select Case CByte(GetParamById(ID_DEVICE_TYPE).IntValue)
            Case 0
                tbx_FileIdentificationExport.Text = "RAD 24G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 24C"
            Case 1
                tbx_FileIdentificationExport.Text = "RAD 80G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 80L"

            Case 2
                tbx_FileIdentificationExport.Text = "RAD 24G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 24S"
            Case 3
                tbx_FileIdentificationExport.Text = "RAD 80G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 80P"

            Case 4
                tbx_FileIdentificationExport.Text = "RAD 80G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 80H"

            Case 5
                tbx_FileIdentificationExport.Text = "RAD 24G DAT2.00"
                tbx_DeviceDescriptionExport.Text = "Senator 24L"

            Case 6
                tbx_FileIdentificationExport.Text = "RAD 24G DAT2.00"
                tbx_DeviceDescriptionExport.Text = ""
        End Select

    End Sub

    ''' <summary>
    ''' Turns a conversion unit class/code into a conversion table type by range. The four ranges
    ''' cover every integer, so the initial 0 is never returned: 17000 gives 10, 17500 gives 5,
    ''' 18000 gives 4 and 18176 or more gives 6. DoImport then writes the code into the unit
    ''' parameter for that type, with the same type-to-unit pairing ExportConfigBlock uses.
    ''' </summary>
    Private Function getConversionType(ByVal a_ConversionUnitClassUnitCode As Integer) As Integer
        Dim l_convTableType As Integer = 0

        If (a_ConversionUnitClassUnitCode < 17408) Then
            l_convTableType = 10
        End If

        If (a_ConversionUnitClassUnitCode >= 17408 And a_ConversionUnitClassUnitCode < 17664) Then
            'volumefaktor & volume flow need the volume flow conversion table
            l_convTableType = 5
        End If

        If (a_ConversionUnitClassUnitCode >= 17664 And a_ConversionUnitClassUnitCode < 18176) Then
            l_convTableType = 4
        End If

        If (a_ConversionUnitClassUnitCode >= 18176) Then
            l_convTableType = 6
        End If

        Return l_convTableType
    End Function

    ''' <summary>
    ''' Compares full paths: the base gets a trailing separator, so a directory C:\rec does not
    ''' match C:\rec2\a.dat. GetFullPath resolves "..", so with base C:\rec a link "..\x\a.dat"
    ''' becomes C:\x\a.dat and fails the test. An empty directory means the current directory. The
    ''' comparison ignores case.
    ''' </summary>
    Private Function IsPathInsideDirectory(ByVal a_Path As String, ByVal a_Directory As String) As Boolean
        Dim l_base As String = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(a_Directory), ".", a_Directory))
        If Not l_base.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            l_base = l_base & System.IO.Path.DirectorySeparatorChar
        End If
        Dim l_full As String = System.IO.Path.GetFullPath(a_Path)
        Return l_full.StartsWith(l_base, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Exact, case-sensitive string equality on each entry, so two paths count as the same file
    ''' only when spelled identically.
    ''' </summary>
    Private Function ListContainsString(ByRef a_List As ArrayList, ByRef a_String As String) As Boolean
        For Each l_String As String In a_List
            If (l_String.Equals(a_String)) Then
                Return True
            End If
        Next l_String

        Return False
    End Function

    ''' <summary>
    ''' Loads the import file into m_ConfigDataProp and returns True on success. Any exception is
    ''' shown to the user and turns into False, which step 2 answers by returning to step 1.
    ''' </summary>
    Private Function LoadConfigData() As Boolean
        Try
            ' A .cfg file is loaded by the recording file constructor in one go.
            If (m_ImportFileType = ImportFileType.cfg) Then
                ' *** A .cfg file can only contain the complete config of one device
                m_ConfigDataProp = New COW7400RecordingFile(m_FileName, MyBase.AppEnvironment)
                Return True

            ElseIf (m_ImportFileType = ImportFileType.dat) Then
                ' *** .dat files are container files and can contain the complete config of several devices
                Dim l_container As New COW7400RecordingFile(MyBase.AppEnvironment)
                Dim l_containerList As New ArrayList
                Dim l_configPackageList() As CFullConfiguration = {}
                Dim l_emptySpectrumList() As CEmptySpectrumData = {}
                Dim l_convTableList() As CConversionTable = {}
                Dim l_measDataList() As CMeasurementData = {}
                Dim l_analysisList() As CAnalysisData = {}
                Dim l_errorDataList() As CErrorData = {}
                Dim l_CurrentTimeList() As DateTime = {}

                ' l_filesDone holds every path ever queued, so each path is loaded at most once
                ' and files that link to each other in a cycle still end the loop.
                Dim l_filesTodo As New ArrayList
                Dim l_filesDone As New ArrayList


                ' *** Load recursively "link blocks" and the main file
                l_filesTodo.Add(m_FileName)
                l_filesDone.Add(m_FileName)

                ' Link file names are combined with the main file's directory, not with the
                ' directory of the file that contains the link.
                Dim l_directory As String = System.IO.Path.GetDirectoryName(m_FileName)

                ' Breadth-first walk: take the first queued path, load it, then queue its links
                ' that have not been seen. A Load failure leaves the loop and ends in the Catch
                ' below.
                While l_filesTodo.Count <> 0
                    l_container = New COW7400RecordingFile(MyBase.AppEnvironment)
                    l_container.Load(l_filesTodo.Item(0))
                    l_filesTodo.RemoveAt(0)

                    ' Every loaded file is kept so its blocks can be merged after sorting.
                    l_containerList.Add(l_container)

                    ' *** Check if link block has to be loaded
                    For l_ix As Integer = 0 To l_container.LinkBlocks.Length - 1
                        ' *** Add filename to filesTodo if it was never added to filesTodo AND not was already loaded

                        Dim l_newPath As String = System.IO.Path.Combine(l_directory, l_container.LinkBlocks(l_ix).Filename)

                        ' *** Linked files are only taken from the directory of the main file
                        If (Not IsPathInsideDirectory(l_newPath, l_directory)) Then
                            Continue For
                        End If

                        ' Only paths not seen before are queued; l_filesDone is updated at once so
                        ' a link appearing twice in one file is queued once.
                        If (Not ListContainsString(l_filesDone, l_newPath)) Then
                            l_filesTodo.Add(l_newPath)
                            l_filesDone.Add(l_newPath)
                        End If
                    Next
                End While
                ' Both path lists are only needed for the walk.
                l_filesTodo.Clear()
                l_filesDone.Clear()

                ' *** Sort config blocks by date
                l_containerList.Sort(New COW7400RecordingFileComparer())

                ' After the comparer has sorted the files, their blocks are appended in that
                ' order, so the spinner numbers in step 2 count blocks in sorted file order.
                Dim l_fullContainer As New COW7400RecordingFile(MyBase.AppEnvironment)
                Dim l_conft As COW7400RecordingFile
                Dim l_counter As Integer = 0

                ' *** write every Packet together to one File and create header for complete file
                For Each l_conft In l_containerList
                    ' Only the first file after sorting supplies the header, which step 3 shows as
                    ' description and comment.
                    If l_counter = 0 Then
                        l_fullContainer.AddHeaderBlock(l_conft.HeaderBlock)
                    End If

                    ' Each block kind is appended file by file; blocks within a file keep their
                    ' order.
                    For i = 0 To l_conft.ConfigurationBlocks.Length - 1
                        l_fullContainer.AddConfigBlock(l_conft.ConfigurationBlocks(i))
                    Next

                    For i = 0 To l_conft.ConvTables.Length - 1
                        l_fullContainer.AddConvTable(l_conft.ConvTables(i))
                    Next

                    For i = 0 To l_conft.EmptySpectrumDataBlocks.Length - 1
                        l_fullContainer.AddEmptySpecDataBlock(l_conft.EmptySpectrumDataBlocks(i))
                    Next

                    For i = 0 To l_conft.AnalysisDataBlocks.Length - 1
                        l_fullContainer.AddAnalysisBlock(l_conft.AnalysisDataBlocks(i))
                    Next

                    For i = 0 To l_conft.ExtendedBlocks.Length - 1
                        l_fullContainer.AddExtendedBlock(l_conft.ExtendedBlocks(i))
                    Next

                    For i = 0 To l_conft.CommentBlocks.Length - 1
                        l_fullContainer.AddCommentBlock(l_conft.CommentBlocks(i))
                    Next

                    l_counter = l_counter + 1
                Next

                ' The per-file objects are no longer needed once their blocks sit in the merged
                ' container.
                l_containerList.Clear()

                ' The merged container replaces any file loaded earlier.
                m_ConfigDataProp = l_fullContainer

                Return True
            End If

        Catch ex As Exception
            ' The exception text is shown as an information message.
            MyBase.AppEnvironment.ShowMessage(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End Try
        ' Reached only when no file type was selected.
        Return False
    End Function

    ''' <summary>
    ''' Builds the export header from the text boxes and device parameters, then runs the chain
    ''' ExportConfigBlock, Export_Conversion_Table, Export_Empty_Spectrum, Export_Comment_Block and
    ''' Export_SaveFile, each calling the next as its last step. Each step traces and rethrows, so a
    ''' failure stops the rest and, as saving comes last, no file is written.
    ''' </summary>
    Private Sub DoExport()
        Try
            m_ExportFile = New COW7400RecordingFile(MyBase.AppEnvironment)
            m_ExportFile.HeaderBlock.Identification = tbx_FileIdentificationExport.Text
            m_ExportFile.HeaderBlock.Description = tbx_DeviceDescriptionExport.Text
            m_ExportFile.HeaderBlock.Comment = tbx_FileCommentExport.Text

            ' Firmware version and serial number are copied as the parameters' string values.
            m_ExportFile.HeaderBlock.FirmwareVersion = GetParamById(ID_FIRMWARE_VERSION).Value
            m_ExportFile.HeaderBlock.SerialNumber = GetParamById(ID_SERIAL_NUMBER).Value

            m_ExportFile.HeaderBlock.DeviceType = GetParamById(ID_DEVICE_TYPE).IntValue
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("DoExport --> {0}{1}", Environment.NewLine, ex.Message), TSeverity.trcError)
            Throw ex
        End Try
        ' Runs outside the Try, so its own handler traces any failure under its own name.
        ExportConfigBlock(m_CurrentTime)
    End Sub

    ''' <summary>
    ''' Copies every configuration parameter into one configuration block with the shared timestamp,
    ''' then continues the export chain. Doubles are narrowed to Single and enumerations to Byte as
    ''' the block fields need.
    ''' </summary>
    Private Sub ExportConfigBlock(ByRef CurrentTime As DateTime)

        Dim l_Conft As New CRecordingFileConfigData()
        Try
            l_Conft.TimeStamp = CurrentTime

            l_Conft.TAG = GetParamById(ID_TAG).Value
            l_Conft.LongTAG = GetParamById(ID_LONG_TAG).Value

            l_Conft.LengthUnitClassUnitCode = GetParamById(ID_LENGTH_UNIT_CLASS_UNIT_CODE).IntValue

            ' Types 4, 5, 6 and 10 pick the unit parameter matching the table type, for example 5
            ' takes the volume unit; any other type leaves the block's conversion unit at its
            ' default.
            Select Case CByte(GetParamById(ID_CONVERSION_TABLE_TYPE).IntValue)
                Case 4
                    l_Conft.ConversionUnitClassUnitCode = GetParamById(ID_LENGTH_UNIT_CLASS_UNIT_CODE).IntValue
                Case 5
                    l_Conft.ConversionUnitClassUnitCode = GetParamById(ID_VOLUME_UNIT_CLASS_UNIT_CODE).IntValue
                Case 6
                    l_Conft.ConversionUnitClassUnitCode = GetParamById(ID_MASS_UNIT_CLASS_UNIT_CODE).IntValue
                Case 10
                    l_Conft.ConversionUnitClassUnitCode = GetParamById(ID_VOLUME_FLOW_UNIT_CLASS_UNIT_CODE).IntValue
            End Select

            l_Conft.HMILanguage = GetParamById(ID_HMI_LANGUAGE).IntValue

            l_Conft.CurrentOut1Function = GetParamById(ID_CURRENT_OUT_1_FUNCTION).IntValue
            l_Conft.CurrentOut1Range = GetParamById(ID_CURRENT_OUT_1_RANGE).IntValue
            l_Conft.CurrentOut1Error = GetParamById(ID_CURRENT_OUT_1_ERROR).IntValue
            l_Conft.CurrentOut1ErrorDelay = GetParamById(ID_CURRENT_OUT_1_ERROR_DELAY).IntValue

            l_Conft.CurrentOut2Function = GetParamById(ID_CURRENT_OUT_2_FUNCTION).IntValue
            l_Conft.CurrentOut2Range = GetParamById(ID_CURRENT_OUT_2_RANGE).IntValue
            l_Conft.CurrentOut2Error = GetParamById(ID_CURRENT_OUT_2_ERROR).IntValue
            l_Conft.CurrentOut2ErrorDelay = GetParamById(ID_CURRENT_OUT_2_ERROR_DELAY).IntValue

            l_Conft.CurrentOut1MaxScale = CType(GetParamById(ID_CURRENT_OUT_1_MAX_SCALE).DoubleValue, Single)
            l_Conft.CurrentOut1MinScale = CType(GetParamById(ID_CURRENT_OUT_1_MIN_SCALE).DoubleValue, Single)

            l_Conft.CurrentOut2MaxScale = CType(GetParamById(ID_CURRENT_OUT_2_MAX_SCALE).DoubleValue, Single)
            l_Conft.CurrentOut2MinScale = CType(GetParamById(ID_CURRENT_OUT_2_MIN_SCALE).DoubleValue, Single)

            l_Conft.TankHeight = CType(GetParamById(ID_TANK_HEIGHT).DoubleValue, Single)
            l_Conft.TankType = CType(GetParamById(ID_TANK_TYPE).IntValue, Byte)

            l_Conft.StillwellDiameter = CType(GetParamById(ID_STILLWELL_DIAMETER).DoubleValue, Single)
            l_Conft.StillwellHight = CType(GetParamById(ID_STILLWELL_HEIGHT).DoubleValue, Single)

            l_Conft.ReferenceOffset = CType(GetParamById(ID_REFERENCE_OFFSET).DoubleValue, Single)
            l_Conft.TankBottomOffset = CType(GetParamById(ID_TANK_BOTTOM_OFFSET).DoubleValue, Single)

            l_Conft.BlockingDistance = CType(GetParamById(ID_BLOCKING_DISTANCE).DoubleValue, Single)
            l_Conft.AntennaType = CType(GetParamById(ID_ANTENNA_TYPE).IntValue, Byte)

            l_Conft.AntennaExtension = CType(GetParamById(ID_ANTENNA_EXTENSION).DoubleValue, Single)
            l_Conft.DistancePiece = CType(GetParamById(ID_DISTANCE_PIECE).DoubleValue, Single)
            l_Conft.MeasuringMode = CType(GetParamById(ID_MEASURING_MODE).IntValue, Byte)
            l_Conft.ProductEpsilonR = CType(GetParamById(ID_PRODUCT_EPSILON_R).DoubleValue, Single)
            l_Conft.GasPhaseEpsilonR = CType(GetParamById(ID_GAS_PHASE_EPSILON_R).DoubleValue, Single)
            l_Conft.TrackingVelocity = CType(GetParamById(ID_TRACKING_VELOCITY).DoubleValue, Single)
            l_Conft.TimeConstant = CType(GetParamById(ID_TIME_CONSTANT).DoubleValue, Single)

            l_Conft.MultipleReflectionEnable = CType(GetParamById(ID_MULTIPLE_REFLECTION_ENABLE).IntValue, Byte)
            l_Conft.EmptySpectrumEnable = CType(GetParamById(ID_EMPTY_SPECTRUM_ENABLE).IntValue, Byte)
            l_Conft.OverfillDetectionEnable = CType(GetParamById(ID_OVERFILL_DETECTION_ENABLE).IntValue, Byte)
            l_Conft.OverfillDetectionThreshold = CType(GetParamById(ID_OVERFILL_DETECTION_THRESHOLD).DoubleValue, Single)
            l_Conft.MinimumPeakRequired = CType(GetParamById(ID_MINIMUM_PEAK_REQUIRED).DoubleValue, Single)
            l_Conft.MinimumPlausibilityWindow = CType(GetParamById(ID_MINIMUM_PLAUSIBILITY_WINDOW).DoubleValue, Single)

            l_Conft.CorrectionOffset = CType(GetParamById(ID_CORRECTION_OFFSET).DoubleValue, Single)
            l_Conft.CorrectionFactor = CType(GetParamById(ID_CORRECTION_FACTOR).DoubleValue, Single)

            l_Conft.CorrectionOffsetExt = CType(GetParamById(ID_CORRECTION_OFFSET_EXT).DoubleValue, Single)
            l_Conft.CorrectionFactorExt = CType(GetParamById(ID_CORRECTION_FACTOR_EXT).DoubleValue, Single)
            l_Conft.CorrectionOffsetMid = CType(GetParamById(ID_CORRECTION_OFFSET_MID).DoubleValue, Single)
            l_Conft.CorrectionFactorMid = CType(GetParamById(ID_CORRECTION_FACTOR_MID).DoubleValue, Single)

            l_Conft.CorrectionOffsetManual = CType(GetParamById(ID_CORRECTION_OFFSET_MANUAL).DoubleValue, Single)
            l_Conft.CorrectionFactorManual = CType(GetParamById(ID_CORRECTION_FACTOR_MANUAL).DoubleValue, Single)

            l_Conft.SilEnabled = CType(GetParamById(ID_SIL_ENABLED).IntValue, Byte)

            l_Conft.WhgEnabled = CType(GetParamById(ID_WHG_ENABLED).IntValue, Byte)

            l_Conft.AmplitudeScalingFactor = CType(GetParamById(ID_AMPLITUDE_SCALING_FACTOR).DoubleValue, Single)

            l_Conft.NumberOfSubBands = GetParamById(ID_NUMBER_OF_SUB_BANDS).IntValue
            l_Conft.NumberOfPoints = GetParamById(ID_NUMBER_OF_POINTS).IntValue
            l_Conft.HighPassFilterType = GetParamById(ID_HIGH_PASS_FILTER_TYPE).IntValue

            ' Identification fields are copied as strings, except the electronic serial number,
            ' which is an integer.
            l_Conft.VNumber = GetParamById(ID_V_NUMBER).Value
            l_Conft.ElectronicRevision = GetParamById(ID_ELECTRONIC_REVISION).Value
            l_Conft.ElectronicSerial = GetParamById(ID_ELECTRONIC_SERIAL_NUMBER).IntValue
            l_Conft.ProductionDate = GetParamById(ID_PRODUCTION_DATE).Value
            l_Conft.CalibrationDate = GetParamById(ID_CALIBRATION_DATE).Value

            l_Conft.TBMEnabled = GetParamById(ID_TBM_ENABLED).IntValue
            l_Conft.TBMEnlargement = CType(GetParamById(ID_TBM_ENLARGEMENT).DoubleValue, Single)

            ' The block is added only after every field was read; a missing parameter throws
            ' before this point.
            m_ExportFile.AddConfigBlock(l_Conft)
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("ExportConfigBlock --> {0}{1}{2}StackTrace:{3}", Environment.NewLine, ex.Message, Environment.NewLine, ex.StackTrace), TSeverity.trcError)
            ' The second trace lists all function arguments, to show which ID was absent or held a
            ' bad value.
            MyBase.AppEnvironment.TraceMessage(String.Format("Arguments:{0}{1}", Environment.NewLine, Me.ToArgumentsDebugString), TSeverity.trcError)
            Throw ex
        End Try

        Export_Conversion_Table(CurrentTime)
    End Sub

    ''' <summary>
    ''' One line per argument with ID and value; AppendLine plus the extra NewLine leaves a blank
    ''' line between entries.
    ''' </summary>
    Private Function ToArgumentsDebugString() As String
        Dim l_sb As New System.Text.StringBuilder
        For Each l_arg In MyBase.FunctionArguments
            l_sb.AppendLine(String.Format("ID:{0}, Value:{1}{2}", l_arg.ID, l_arg.Value, Environment.NewLine))
        Next
        Return l_sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the table block from what the device read left behind: table type, read pair count
    ''' and the two value arrays. If no table was read in this session, these are type 0, zero pairs
    ''' and arrays that are still Nothing.
    ''' </summary>
    Private Sub Export_Conversion_Table(ByRef CurrentTime As DateTime)
        Dim l_Conversion_type As Byte
        Dim l_maximumValuePairs As Byte

        l_Conversion_type = m_ConversionTableType
        l_maximumValuePairs = m_MaximumValuePairsToRead

        Try
            m_ConversionTable = New CRecordingFileLinTable(l_Conversion_type, l_maximumValuePairs, m_SensorValue, m_ConversionValue)

            m_ConversionTable.TimeStamp = CurrentTime
            m_ExportFile.AddConvTable(m_ConversionTable)
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("Export_Conversion_Table --> {0}{1}", Environment.NewLine, ex.Message), TSeverity.trcError)
            Throw ex
        End Try

        Export_Empty_Spectrum()
    End Sub

    ''' <summary>
    ''' Builds the empty spectrum block from the bytes the block transfer read delivered; after an
    ''' export without a completed read, m_BlockTransferData is still Nothing.
    ''' </summary>
    Private Sub Export_Empty_Spectrum()
        Try

            ' *** Create data and add it to the recording file

            m_EmptySpectrum = New CRecordingFileEmptySpectrumData(m_BlockTransferData, True)
            ' Uses the shared m_CurrentTime field, which holds the same value as the parameter
            ' passed down the chain.
            m_EmptySpectrum.TimeStamp = m_CurrentTime
            m_ExportFile.AddEmptySpecDataBlock(m_EmptySpectrum)
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("Export_Empty_Spectrum --> {0}{1}", Environment.NewLine, ex.Message), TSeverity.trcError)
            Throw ex
        End Try
        Export_Comment_Block()
    End Sub

    ''' <summary>
    ''' The comment block holds the longer comment text; the header comment (at most 32 characters)
    ''' was set in DoExport.
    ''' </summary>
    Private Sub Export_Comment_Block()
        Try
            ' *** Create data and add it to the recording file
            m_CommentBlock = New CRecordingFileCommentData(tbx_EnterCommentExport.Text)
            m_CommentBlock.TimeStamp = m_CurrentTime
            m_ExportFile.AddCommentBlock(m_CommentBlock)
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("Export_Comment_Block --> {0}{1}", Environment.NewLine, ex.Message), TSeverity.trcError)
            Throw ex
        End Try
        Export_SaveFile()
    End Sub

    ''' <summary>
    ''' Writes everything to the path chosen in step 2; it is the only step of the chain that
    ''' touches the file system.
    ''' </summary>
    Private Sub Export_SaveFile()
        Try
            ' *** Save file
            m_ExportFile.Save(m_FileName)
        Catch ex As Exception
            MyBase.AppEnvironment.TraceMessage(String.Format("Export_SaveFile --> {0}{1}", Environment.NewLine, ex.Message), TSeverity.trcError)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected configuration block into the function arguments when configuration
    ''' import is checked, and in every case prepares the table type, pair count and units that the
    ''' table write uses. It ends with RaiseUpdateDataEvent so the arguments that were changed are
    ''' propagated.
    ''' </summary>
    Private Sub DoImport()
        Dim l_ConfigBlock As CRecordingFileConfigData
        Dim l_ConversionTable As CRecordingFileLinTable

        ' Both file types share this path; with notSelected only the update event is raised.
        If (m_ImportFileType = ImportFileType.cfg Or m_ImportFileType = ImportFileType.dat) Then
            ' The indices were set from the spinners when step 4 was entered.
            l_ConfigBlock = m_ConfigDataProp.GetConfigBlock(m_ConfigurationBlockIndex)
            l_ConversionTable = m_ConfigDataProp.GetConversionBlock(m_LinearisationBlockIndex)

            'only if config data checked, write parameter (data to Procvalcont)
            If (cbx_ConfigurationDataImport.Checked) Then

                ' Header fields come from the merged file header, which for .dat files is the
                ' first file after sorting.
                GetParamById(ID_SERIAL_NUMBER).Value = m_ConfigDataProp.HeaderBlock.SerialNumber
                GetParamById(ID_FIRMWARE_VERSION).Value = m_ConfigDataProp.HeaderBlock.FirmwareVersion

                ' Device type 0 to 6 sets a fixed device name; other types leave the name
                ' unchanged.
                Select Case m_ConfigDataProp.HeaderBlock.DeviceType
                    Case 0
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 24C"

                    Case 1
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 80L"

                    Case 2
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 24S"

                    Case 3
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 80P"

                    Case 4
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 80H"

                    Case 5
                        GetParamById(ID_DEVICE_NAME).Value = "Senator 24L"

                    Case 6
                        GetParamById(ID_DEVICE_NAME).Value = ""
                End Select


                ' *** Only dat-files and newest cfg-files have have these fields
                If (l_ConfigBlock.m_version2DataExists = True) Then
                    ' Only written when the block carries version 2 data, so older files keep the
                    ' current values of these parameters.
                    GetParamById(ID_V_NUMBER).Value = l_ConfigBlock.VNumber
                    GetParamById(ID_ELECTRONIC_REVISION).Value = l_ConfigBlock.ElectronicRevision
                    GetParamById(ID_ELECTRONIC_SERIAL_NUMBER).Value = l_ConfigBlock.ElectronicSerial.ToString()
                    GetParamById(ID_PRODUCTION_DATE).Value = l_ConfigBlock.ProductionDate
                    GetParamById(ID_CALIBRATION_DATE).Value = l_ConfigBlock.CalibrationDate

                    GetParamById(ID_TBM_ENABLED).IntValue = l_ConfigBlock.TBMEnabled
                    GetParamById(ID_TBM_ENLARGEMENT).DoubleValue = l_ConfigBlock.TBMEnlargement

                End If

                ' Device type is taken from the header, not from the configuration block.
                GetParamById(ID_DEVICE_TYPE).IntValue = m_ConfigDataProp.HeaderBlock.DeviceType

                GetParamById(ID_TAG).Value = l_ConfigBlock.TAG
                GetParamById(ID_LONG_TAG).Value = l_ConfigBlock.LongTAG

                GetParamById(ID_LENGTH_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.LengthUnitClassUnitCode
                GetParamById(ID_CONVERSION_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.ConversionUnitClassUnitCode

                Dim l_convTableType As Integer
                ' Example: a conversion code of 17500 gives type 5, so the code is also written to
                ' the volume unit parameter below.
                l_convTableType = getConversionType(l_ConfigBlock.ConversionUnitClassUnitCode)
                GetParamById(ID_CONVERSION_TABLE_TYPE).IntValue = l_convTableType
                ' Marks the conversion setting as valid after every configuration import.
                GetParamById(ID_CONVERSION_VALID).IntValue = 1

                Select Case l_convTableType
                    Case 4
                        GetParamById(ID_LENGTH_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.ConversionUnitClassUnitCode
                    Case 5
                        GetParamById(ID_VOLUME_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.ConversionUnitClassUnitCode
                    Case 6
                        GetParamById(ID_MASS_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.ConversionUnitClassUnitCode
                    Case 10
                        GetParamById(ID_VOLUME_FLOW_UNIT_CLASS_UNIT_CODE).IntValue = l_ConfigBlock.ConversionUnitClassUnitCode
                End Select


                ' ArgIndex finds the length unit combobox argument; the imported length unit goes
                ' into the argument right after it, and the conversion below gets the arguments
                ' from that combobox to the end.
                Dim l_ArgIndex As Integer = ArgIndex(FunctionArguments, "COMBOBOX_LengthUnit_#CMI_1762_CMI#_1762")
                FunctionArguments(l_ArgIndex + 1).IntValue = l_ConfigBlock.LengthUnitClassUnitCode  ' *** to convert the complete product from meters to feet for the active length unit

                ' Upper bound Length - index - 1 gives exactly one slot per copied argument: with
                ' 100 arguments and the combobox at 40, slots 0 to 59 receive arguments 40 to 99.
                Dim l_Args(FunctionArguments.Length - l_ArgIndex - 1) As IKS.DTM.PrivateFunctions.IFunctionArgument

                Dim l_Cnt As Integer = 0

                For i As Integer = l_ArgIndex To FunctionArguments.Length - 1
                    l_Args(l_Cnt) = FunctionArguments(i)
                    l_Cnt = l_Cnt + 1
                Next
                ' Runs before the distance and scale values below are assigned, so it works on
                ' what the arguments hold at this moment, and the imported values written
                ' afterwards are not passed through it.
                CUnitConversionWithTrackingVelocity.DoSimpleUnitConversionWithVelocity(l_Args, MyBase.AppEnvironment)

                GetParamById(ID_HMI_LANGUAGE).IntValue = l_ConfigBlock.HMILanguage

                GetParamById(ID_CURRENT_OUT_1_FUNCTION).IntValue = l_ConfigBlock.CurrentOut1Function
                GetParamById(ID_CURRENT_OUT_1_RANGE).IntValue = l_ConfigBlock.CurrentOut1Range
                GetParamById(ID_CURRENT_OUT_1_ERROR).IntValue = l_ConfigBlock.CurrentOut1Error
                GetParamById(ID_CURRENT_OUT_1_ERROR_DELAY).IntValue = l_ConfigBlock.CurrentOut1ErrorDelay

                GetParamById(ID_CURRENT_OUT_2_FUNCTION).IntValue = l_ConfigBlock.CurrentOut2Function
                GetParamById(ID_CURRENT_OUT_2_RANGE).IntValue = l_ConfigBlock.CurrentOut2Range
                GetParamById(ID_CURRENT_OUT_2_ERROR).IntValue = l_ConfigBlock.CurrentOut2Error
                GetParamById(ID_CURRENT_OUT_2_ERROR_DELAY).IntValue = l_ConfigBlock.CurrentOut2ErrorDelay

                GetParamById(ID_CURRENT_OUT_1_MAX_SCALE).DoubleValue = l_ConfigBlock.CurrentOut1MaxScale
                GetParamById(ID_CURRENT_OUT_1_MIN_SCALE).DoubleValue = l_ConfigBlock.CurrentOut1MinScale

                GetParamById(ID_CURRENT_OUT_2_MAX_SCALE).DoubleValue = l_ConfigBlock.CurrentOut2MaxScale
                GetParamById(ID_CURRENT_OUT_2_MIN_SCALE).DoubleValue = l_ConfigBlock.CurrentOut2MinScale

                GetParamById(ID_TANK_HEIGHT).DoubleValue = l_ConfigBlock.TankHeight
                GetParamById(ID_TANK_TYPE).IntValue = l_ConfigBlock.TankType

                GetParamById(ID_STILLWELL_DIAMETER).DoubleValue = l_ConfigBlock.StillwellDiameter
                GetParamById(ID_STILLWELL_HEIGHT).DoubleValue = l_ConfigBlock.StillwellHight

                GetParamById(ID_REFERENCE_OFFSET).DoubleValue = l_ConfigBlock.ReferenceOffset
                GetParamById(ID_TANK_BOTTOM_OFFSET).DoubleValue = l_ConfigBlock.TankBottomOffset

                GetParamById(ID_BLOCKING_DISTANCE).DoubleValue = l_ConfigBlock.BlockingDistance
                GetParamById(ID_ANTENNA_TYPE).IntValue = l_ConfigBlock.AntennaType
                GetParamById(ID_ANTENNA_EXTENSION).DoubleValue = l_ConfigBlock.AntennaExtension

                GetParamById(ID_DISTANCE_PIECE).DoubleValue = l_ConfigBlock.DistancePiece
                GetParamById(ID_MEASURING_MODE).IntValue = l_ConfigBlock.MeasuringMode
                GetParamById(ID_PRODUCT_EPSILON_R).DoubleValue = l_ConfigBlock.ProductEpsilonR
                GetParamById(ID_GAS_PHASE_EPSILON_R).DoubleValue = l_ConfigBlock.GasPhaseEpsilonR

                GetParamById(ID_TRACKING_VELOCITY).DoubleValue = l_ConfigBlock.TrackingVelocity

                GetParamById(ID_TIME_CONSTANT).DoubleValue = l_ConfigBlock.TimeConstant

                GetParamById(ID_MULTIPLE_REFLECTION_ENABLE).IntValue = l_ConfigBlock.MultipleReflectionEnable
                GetParamById(ID_EMPTY_SPECTRUM_ENABLE).IntValue = l_ConfigBlock.EmptySpectrumEnable
                GetParamById(ID_OVERFILL_DETECTION_ENABLE).IntValue = l_ConfigBlock.OverfillDetectionEnable
                GetParamById(ID_OVERFILL_DETECTION_THRESHOLD).DoubleValue = l_ConfigBlock.OverfillDetectionThreshold
                GetParamById(ID_MINIMUM_PEAK_REQUIRED).DoubleValue = l_ConfigBlock.MinimumPeakRequired
                GetParamById(ID_MINIMUM_PLAUSIBILITY_WINDOW).DoubleValue = l_ConfigBlock.MinimumPlausibilityWindow

                GetParamById(ID_CORRECTION_OFFSET).DoubleValue = l_ConfigBlock.CorrectionOffset
                GetParamById(ID_CORRECTION_FACTOR).DoubleValue = l_ConfigBlock.CorrectionFactor

                GetParamById(ID_CORRECTION_OFFSET_EXT).DoubleValue = l_ConfigBlock.CorrectionOffsetExt
                GetParamById(ID_CORRECTION_FACTOR_EXT).DoubleValue = l_ConfigBlock.CorrectionFactorExt

                GetParamById(ID_CORRECTION_OFFSET_MID).DoubleValue = l_ConfigBlock.CorrectionOffsetMid
                GetParamById(ID_CORRECTION_FACTOR_MID).DoubleValue = l_ConfigBlock.CorrectionFactorMid

                GetParamById(ID_CORRECTION_OFFSET_MANUAL).DoubleValue = l_ConfigBlock.CorrectionOffsetManual
                GetParamById(ID_CORRECTION_FACTOR_MANUAL).DoubleValue = l_ConfigBlock.CorrectionFactorManual

                GetParamById(ID_SIL_ENABLED).IntValue = l_ConfigBlock.SilEnabled
                GetParamById(ID_WHG_ENABLED).IntValue = l_ConfigBlock.WhgEnabled

                GetParamById(ID_AMPLITUDE_SCALING_FACTOR).DoubleValue = l_ConfigBlock.AmplitudeScalingFactor

                ' Zero unless the selected file has a table block, in which case the table's point
                ' count is used.
                GetParamById(ID_NUMBER_OF_CONVERSION_VALUE_PAIRS_IN_USE).IntValue = 0
                If Not (l_ConversionTable Is Nothing) Then
                    GetParamById(ID_NUMBER_OF_CONVERSION_VALUE_PAIRS_IN_USE).IntValue = l_ConversionTable.NumberOfPoints

                End If

                GetParamById(ID_NUMBER_OF_SUB_BANDS).IntValue = l_ConfigBlock.NumberOfSubBands
                GetParamById(ID_NUMBER_OF_POINTS).IntValue = l_ConfigBlock.NumberOfPoints
                GetParamById(ID_HIGH_PASS_FILTER_TYPE).IntValue = l_ConfigBlock.HighPassFilterType
            End If

            'Make selection for retrieving the imported data from the right CRecordFileLinTable block
            Dim l_readStartIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_READ_START_INDEX)



            ' Set whether or not configuration import is checked, because the conversion table
            ' write needs them; with no table block both are 0.
            If Not l_ConversionTable Is Nothing Then
                m_MaximumValuePairsToWrite = l_ConversionTable.NumberOfPoints
                m_ConversionTableType = l_ConversionTable.ConvTableType
            Else
                m_MaximumValuePairsToWrite = 0
                m_ConversionTableType = 0
            End If

            'Here all retrieved data from table entry (sensor value unit, sensor value, conversion value unit, conversion value) will be written
            m_SensorValueUnit = l_ConfigBlock.LengthUnitClassUnitCode
            ' Pair units come from the configuration block, not from the table block, and are sent
            ' unchanged with every pair.
            m_ConversionValueUnit = l_ConfigBlock.ConversionUnitClassUnitCode


        End If


        ' *** update all GetParamById	content argument objects to non dangling state
        RaiseUpdateDataEvent()

    End Sub

    ''' <summary>
    ''' Writes the selected empty spectrum block to the device by block transfer, but only when it
    ''' exists and is valid. Entering WriteEmptySpectrum blocks Close until SequenceSendSuccessful
    ''' or CommErrorWriteOccured resets the state.
    ''' </summary>
    Private Sub DoImportEmptySpectrum()
        Dim l_EmptySpectrum As CRecordingFileEmptySpectrumData

        l_EmptySpectrum = m_ConfigDataProp.GetEmptySpectrumBlock(m_EmptySpectrumBlockIndex)

        If Not l_EmptySpectrum Is Nothing Then
            If l_EmptySpectrum.IsValidBlock = True Then
                ' Maximum is one above the byte count so the success handler's value fits.
                PB_EmptySpectrum.Maximum = MAX_BYTES_IN_EMPTY_SPECTRUM_BLOCK_TRANSFER + 1
                m_ComState = MyStateMachine.WriteEmptySpectrum
                m_BlockTransferWrite.WriteSequence(134, l_EmptySpectrum.GetByteArrayToWriteToDevice, Globals.ALL_POSSIBLE_PORTS)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Linear search comparing each argument ID with the number's string form; the first match wins
    ''' and Nothing comes back when none matches. Callers use the result directly, so an ID absent
    ''' from the arguments fails at the call site.
    ''' </summary>
    Private Function GetParamById(ByVal a_ID As Integer) As IKS.DTM.PrivateFunctions.IFunctionArgument
        For i As Integer = 0 To MyBase.FunctionArguments.Length - 1
            If MyBase.FunctionArguments(i).ID = a_ID.ToString() Then
                Return MyBase.FunctionArguments(i)
            End If
        Next

        Return Nothing
    End Function
#End Region


    ''' <summary>
    ''' sets the language of the UserControl
    ''' </summary>
    ''' <param name="a_strLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        ' The base class updates its own texts first; the rest reads entries from the translator,
        ' which needs the dictionary file that MyInitialize adds.
        MyBase.SetLanguage(a_strLanguage)


        '' *** caption
        MyBase.Caption = MyBase.Translator.GetEntry(NAME_IMPORT_EXPORT)


        '     ' ***----------------- Step 1 ----------------
        lbl_StartText.Text = MyBase.Translator.GetEntry(NAME_START_TEXT)
        lbl_ImportInfo.Text = MyBase.Translator.GetEntry(NAME_IMPORT_INFO)
        lbl_ExportInfo.Text = MyBase.Translator.GetEntry(NAME_EXPORT_INFO)
        rgb_Import.Text = MyBase.Translator.GetEntry(NAME_IMPORT)
        rgb_Export.Text = MyBase.Translator.GetEntry(NAME_EXPORT)

        '    ' ***----------------- Step 2 Export----------------
        lbl_Step2ExportDescription.Text = MyBase.Translator.GetEntry(NAME_EXPORT_FILE_INFO)
        lbl_FileIdentificationExport.Text = MyBase.Translator.GetEntry(NAME_FILE_ID)
        lbl_DeviceDescriptionExport.Text = MyBase.Translator.GetEntry(NAME_DEVICE_DESCRIPTION)
        lbl_FileCommentExport.Text = MyBase.Translator.GetEntry(NAME_FILE_COMMENT)

        lbl_EnterCommentExport.Text = MyBase.Translator.GetEntry(NAME_ENTER_COMMENT)


        lbl_PressFinishExport.Text = MyBase.Translator.GetEntry(NAME_PRESS_FINISH_FOR_EXPORT)

        '     ' ***----------------- Step 2 Import----------------

        lbl_SelectDataGroupImport.Text = MyBase.Translator.GetEntry(NAME_SELECT_DATA_GROUP)
        cbx_ConfigurationDataImport.Text = MyBase.Translator.GetEntry(NAME_CONFIG_DATA)
        cbx_Conversion_Table.Text = MyBase.Translator.GetEntry(NAME_CONVERSION_TABLE_DATA)
        ' The caption is rebuilt from the translator first, so repeated calls add the suffix at
        ' most once.
        If (Not m_IsConnected) Then
            cbx_Conversion_Table.Text = cbx_Conversion_Table.Text + " " + MyBase.Translator.GetEntry(NAME_ONLINE_ONLY)
        End If

        cbx_Empty_Spectrum.Text = MyBase.Translator.GetEntry(NAME_CEMPTY_SPECTRUM_DATA)
        If (Not m_IsConnected) Then
            cbx_Empty_Spectrum.Text = cbx_Empty_Spectrum.Text + " " + MyBase.Translator.GetEntry(NAME_ONLINE_ONLY)
        End If

        lbl_PressNextImport.Text = MyBase.Translator.GetEntry(NAME_PRESS_NEXT_TO_CONTINUE)

        ' Progress labels for the communication panel, shared by export reading and import
        ' writing.
        lbl_ConversionTableProgress.Text = MyBase.Translator.GetEntry(NAME_CONVERSION_TABLE_PROGRESS)

        Label_Empty_Spectrum_Progress.Text = MyBase.Translator.GetEntry(NAME_EMPTY_SPECTRUM_PROGRESS)
        lbl_MethodFinishedExport.Text = MyBase.Translator.GetEntry(NAME_PRESS_NEXT_TO_CONTINUE)

        ' ***----------------- Step 3  Import----------------
        lbl_CheckHeaderImport.Text = MyBase.Translator.GetEntry(NAME_IMPORT_FILE_INFO)

        lbl_DeviceDescriptionImport.Text = MyBase.Translator.GetEntry(NAME_DEVICE_DESCRIPTION)
        lbl_FileCommentImport.Text = MyBase.Translator.GetEntry(NAME_FILE_COMMENT)

        lbl_CommentBlockImport.Text = MyBase.Translator.GetEntry(NAME_COMMENT_BLOCK)

        lbl_PressFinishImport.Text = MyBase.Translator.GetEntry(NAME_PRESS_FINISH_FOR_IMPORT)
        lbl_MethodFinishedImport.Text = MyBase.Translator.GetEntry(NAME_METHOD_FINISHED)

        '****** part of labels in progress page
        lbl_SelectIndexConfiguration.Text = MyBase.Translator.GetEntry(NAME_Block)
        lbl_SelectIndexConversion.Text = MyBase.Translator.GetEntry(NAME_Block)
        lbl_SelectIndexEmptySpectrum.Text = MyBase.Translator.GetEntry(NAME_Block)
    End Sub

#Region "Code for UI management"

    ''' <summary>
    ''' Hide all panels
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetAllPanelsInvisible()
        pnl_Step1.Visible = False
        pnl_Step3_Export.Visible = False
        pnl_Step2_Import.Visible = False
        pnl_Step2_CommunicationProgress.Visible = False
        pnl_Step3_Import.Visible = False
    End Sub
    ''' <summary>
    ''' invisible state needed where a method/measurement has to been executed
    ''' </summary>
    ''' <param name="a_Visible">visible state of all Button control of the pannel</param>
    ''' <remarks></remarks>
    Public Sub SetWizzardButtons(ByVal a_Visible As Boolean)
        ' All three buttons are turned off while the device is being read or written, and turned
        ' back on by every end and error path.
        MyBase.BackButtonEnabled = a_Visible
        MyBase.NextButtonEnabled = a_Visible
        MyBase.CancelButtonEnabled = a_Visible
    End Sub

    ''' <summary>
    ''' On import with empty spectrum checked, the move into state 3 is held back: the interlocked
    ''' block transfer operation starts first, and interlockBDTManager_OnInterlockDone moves the
    ''' wizard on if it may continue.
    ''' </summary>
    Protected Overrides Sub OnCanMoveNext(ByRef arg As JALDETO.GUI.Controls.CWizardProgessBar.WizardProgressBarEventArg)
        MyBase.OnCanMoveNext(arg)

        'if not stopped before then ->no block data transfer will be needed
        'only exclude of communication process it is not in step 3 of import pages (because the import page wizard control starts with step 2)
        '3 because when clicking next in step 2, move to the method start page -->
        If (cbx_Empty_Spectrum.Checked) Then
            If (rgb_Import.Checked) Then
                If (arg.NewState = 3) Then
                    'start block data transfer
                    interlockBDTManager.StartOperation(INTERLOCK_BDT_CONTROL_NAME)
                    ' Cancels this move; the wizard only advances later from the interlock
                    ' callback.
                    arg.CanMove = False
                    Exit Sub
                End If 'state 3 is executing the method

            End If
        End If

    End Sub

    ''' <summary>
    ''' Carries out each wizard step. Step 1 also completes an export, step 2 chooses and loads the
    ''' file or starts the export read, step 3 shows the result or the file header, and step 4
    ''' writes the import.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal a_NewState As Integer, ByVal a_Trigger As JALDETO.GUI.Controls.CWizardProgessBar.StateChangeTrigger)
        ' The finished labels are hidden on every step change and shown again only by the
        ' completion handlers.
        lbl_MethodFinishedImport.Visible = False
        lbl_MethodFinishedExport.Visible = False

        ' Re-fills the export identification fields on every step change.
        CheckDeviceType()

        Select Case a_NewState
            ' Step 1 is reached both at the start and after finishing or cancelling.
            Case Is = 1 'Choose import or export


                MyBase.NextButtonEnabled = True
                MyBase.BackButtonEnabled = True

                ' *** Recording data, check if we have to update metadata
                If (a_Trigger = StateChangeTrigger.MoveNextButtonPresed) Then
                    ' Reaching step 1 through the Next button with export selected writes the
                    ' export file, from the values read during step 2.
                    If (rgb_Export.Checked) Then
                        DoExport()
                    End If
                End If

                ' Reset each time the wizard returns to the first page.
                m_SetServiceAccess = False

                SetAllPanelsInvisible()

                pnl_Step1.Visible = True
                SetWizzardButtons(True)

            ' Step 2 handles only forward moves; coming back to it sends the wizard to step 1, so
            ' every run chooses its file again.
            Case Is = 2 'Import any thing or Communication if export is checked and show progress
                If (a_Trigger = StateChangeTrigger.MoveNextButtonPresed) Then
                    ' Cleared first so the export branch can tell below whether a file was chosen.
                    m_FileName = Nothing
                    ' Decides between the file dialogs and the fixed path in the Personal folder.
                    Dim usePrivateDialog As Boolean = MyBase.AppEnvironment.PrivateDialogEnabled
                    If (rgb_Export.Checked = True) Then

                        ' Export writes .cfg only; cancelling returns to step 1.
                        If (usePrivateDialog) Then
                            Dim l_dlgLoad As New System.Windows.Forms.SaveFileDialog
                            l_dlgLoad.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                            l_dlgLoad.Filter = CFG_DATA_FILE_FILTER_EXPORT

                            If (l_dlgLoad.ShowDialog = DialogResult.OK) Then
                                m_FileName = l_dlgLoad.FileName
                            Else
                                ' *** Go to first step
                                MyBase.CurrentStep = 1
                                Exit Sub
                            End If
                        Else
                            ' Without private dialogs a fixed name is used; the first assignment
                            ' is replaced at once.
                            Dim fileName As String = "Default"
                            fileName = "Obsatix"


                            ' The fixed path is the Personal folder plus that name plus ".cfg",
                            ' the same path the import branch reads.
                            Dim saveFileName As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), fileName + DEFAULT_FILE_TYPE)

                            '// show a message box
                            Dim message As String = MyBase.Translator.GetEntry(LOAD_SAVE_VALUE_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_WRITE)
                            Dim captionText As String = MyBase.Translator.GetEntry(LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_WRITE)
                            ' The message names the full path so the user knows where the file
                            ' will go.
                            message = message & saveFileName
                            MyBase.AppEnvironment.ShowMessage(message, captionText, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)


                            '/// Ask user if he want to save the currently recorded data before overwriting these data
                            captionText = MyBase.Translator.GetEntry(LOAD_SAVE_CAPTION_SAVE_RECORDED_DATA)
                            message = MyBase.Translator.GetEntry(LOAD_SAVE_MESSAGE_SAVE_RECORDED_DATA)
                            Dim res As DialogResult
                            ' Answering No abandons the export and returns to step 1.
                            res = MyBase.AppEnvironment.ShowMessage(message, captionText, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                            If (res = DialogResult.Yes) Then
                                ' *** File exists
                                If (IO.File.Exists(saveFileName)) Then
                                    ' *** Ask if file should be overwritten
                                    Dim l_res As DialogResult
                                    Dim l_message As String = MyBase.Translator.GetEntry(LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXISTS_MESSAGE)
                                    Dim l_captionText As String = MyBase.Translator.GetEntry(LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_EXIST_CAPTION)
                                    l_res = MyBase.AppEnvironment.ShowMessage(l_message, l_captionText, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                                    ' An existing file is only replaced after a second
                                    ' confirmation.
                                    If (l_res = DialogResult.Yes) Then
                                        m_FileName = saveFileName
                                    Else
                                        ' *** Go to first step
                                        MyBase.CurrentStep = 1
                                        Exit Sub
                                    End If
                                Else
                                    ' *** No file, save to this one
                                    m_FileName = saveFileName
                                End If
                            Else
                                ' *** Go to first step
                                MyBase.CurrentStep = 1
                                Exit Sub
                            End If
                        End If

                        ' Export continues only with a file name.
                        If Not m_FileName Is Nothing Then
                            ' Online, the device is read first (table type, table information,
                            ' pairs, empty spectrum), with the buttons off until the last transfer
                            ' ends.
                            If (m_IsConnected) Then
                                ' *** Make second step visible
                                SetAllPanelsInvisible()
                                pnl_Step2_CommunicationProgress.Visible = True
                                PB_ConversionTable.Value = 0
                                PB_EmptySpectrum.Value = 0
                                lbl_ConversionTableProgress.Visible = True
                                PB_ConversionTable.Visible = True

                                Label_Empty_Spectrum_Progress.Visible = True
                                PB_EmptySpectrum.Visible = True

                                SetWizzardButtons(False)

                                ' The reading starts once the interlock reports back in
                                ' interlockBDTManager_OnInterlockDone.
                                interlockBDTManager.StartOperation(INTERLOCK_BDT_CONTROL_NAME)
                            Else
                                ' Offline, no device data is read and the wizard goes straight to
                                ' step 3.
                                MyBase.CurrentStep = 3
                            End If
                        Else
                            MyBase.CurrentStep = 1
                        End If

                    Else 'rgb_Import is selected
                        ' Import offers .cfg and .dat; cancelling returns to step 1.
                        If (usePrivateDialog) Then
                            Dim l_dlgLoad As New System.Windows.Forms.OpenFileDialog
                            l_dlgLoad.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)

                            l_dlgLoad.Filter = CFG_DATA_FILE_FILTER_IMPORT

                            If (l_dlgLoad.ShowDialog = DialogResult.OK) Then
                                pnl_Step2_Import.Visible = True

                                ' FilterIndex counts from 1, and 1 is the .cfg entry of
                                ' CFG_DATA_FILE_FILTER_IMPORT.
                                If l_dlgLoad.FilterIndex = 1 Then
                                    m_ImportFileType = ImportFileType.cfg
                                    m_FileName = l_dlgLoad.FileName
                                Else
                                    m_ImportFileType = ImportFileType.dat
                                    m_FileName = l_dlgLoad.FileName
                                End If
                            Else
                                ' *** Go to first step
                                MyBase.CurrentStep = 1
                                Exit Sub
                            End If

                        Else
                            Dim fileName As String = "Default"
                            fileName = "Obsatix"
                            ' The fixed path is always read as a single .cfg file.
                            m_ImportFileType = ImportFileType.cfg

                            Dim saveFileName As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), fileName + DEFAULT_FILE_TYPE)


                            '// show a message box
                            Dim message As String = MyBase.Translator.GetEntry(LOAD_SAVE_CONTAINER_PRIVATE_DIALOGS_NOT_ALLOWED_MESSAGE_READ)
                            Dim captionText As String = MyBase.Translator.GetEntry(LOAD_SAVE_CONTAINER_PRIVATE_DIALOGS_NOT_ALLOWED_CAPTION_READ)
                            message = message & saveFileName

                            MyBase.AppEnvironment.ShowMessage(message, captionText, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)


                            '/// Ask user if he wants to load the recorded data
                            captionText = MyBase.Translator.GetEntry(LOAD_SAVE_CAPTION_LOAD_RECORDED_DATA)
                            message = MyBase.Translator.GetEntry(LOAD_SAVE_MESSAGE_LOAD_RECORDED_DATA)
                            Dim res As DialogResult
                            res = MyBase.AppEnvironment.ShowMessage(message, captionText, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                            If (res = DialogResult.Yes) Then
                                ' *** File doesn't exists
                                If (Not IO.File.Exists(saveFileName)) Then
                                    ' A missing fixed file is reported and the wizard returns to
                                    ' step 1.
                                    Dim l_message As String = MyBase.Translator.GetEntry(LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_MESSAGE)
                                    Dim l_captionText As String = MyBase.Translator.GetEntry(LOAD_SAVE_PRIVATE_DIALOGS_NOT_ALLOWED_FILE_NOT_EXIST_CAPTION)
                                    MyBase.AppEnvironment.ShowMessage(l_message, l_captionText, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                                    ' *** Go to first step
                                    MyBase.CurrentStep = 1
                                    Exit Sub
                                Else
                                    ' *** File exists, load this one
                                    m_FileName = saveFileName
                                End If
                            Else
                                ' *** Go to first step
                                MyBase.CurrentStep = 1
                                Exit Sub
                            End If
                        End If


                        ' A load failure was already shown by LoadConfigData.
                        If Not LoadConfigData() Then
                            ' *** Go to first step
                            MyBase.CurrentStep = 1
                            Exit Sub
                        End If

                        ' The spinners count blocks from 1; the conversion and empty spectrum
                        ' spinners keep a range of 1 to 1 even when the file has none of those
                        ' blocks.
                        NumericUpDownConfiguration.Minimum = 1
                        NumericUpDownConfiguration.Maximum = m_ConfigDataProp.ConfigurationBlocks.Length
                        NumericUpDownConfiguration.Value = 1

                        NumericUpDownConversion.Minimum = 1
                        NumericUpDownConversion.Maximum = Math.Max(1, m_ConfigDataProp.ConvTables.Length)
                        NumericUpDownConversion.Value = 1

                        NumericUpDownEmptySpectrum.Minimum = 1
                        NumericUpDownEmptySpectrum.Maximum = Math.Max(1, m_ConfigDataProp.EmptySpectrumDataBlocks.Length)
                        NumericUpDownEmptySpectrum.Value = 1

                        ' Called directly because setting Value to 1 raises ValueChanged only when
                        ' the value changes, and the checkboxes must reflect the newly loaded
                        ' file.
                        NumericUpDownConfiguration_ValueChanged(Nothing, Nothing)
                        NumericUpDownConversion_ValueChanged(Nothing, Nothing)
                        NumericUpDownEmptySpectrum_ValueChanged(Nothing, Nothing)
                        SetAllPanelsInvisible()
                        pnl_Step2_Import.Visible = True
                        ' Any state left from an earlier run is cleared before the import is
                        ' written.
                        ResetStateMashine()
                    End If
                Else

                    ' Moving back into step 2 goes straight to step 1.
                    MyBase.CurrentStep = 1
                End If

            ' Export shows its final page; import shows the header description, header comment and
            ' first comment block of the loaded file.
            Case Is = 3 ' show import status or 

                If (rgb_Export.Checked) Then
                    ' *** Make third step visible
                    SetAllPanelsInvisible()
                    pnl_Step3_Export.Visible = True
                Else
                    PB_ConversionTable.Value = 0
                    PB_EmptySpectrum.Value = 0
                    pnl_Step3_Export.Visible = True
                    SetAllPanelsInvisible()
                    pnl_Step3_Import.Visible = True

                    ' The header is the first file's header after sorting when several files were
                    ' merged.
                    tbx_DeviceDescriptionImport.Text = m_ConfigDataProp.HeaderBlock.Description
                    tbx_FileCommentImport.Text = m_ConfigDataProp.HeaderBlock.Comment

                    ' Only the first comment block is shown, even when merged files supplied
                    ' several.
                    If m_ConfigDataProp.CommentBlocks.Length > 0 Then
                        tbx_CommentBlockImport.Text = m_ConfigDataProp.CommentBlocks(0).CommentValue
                    Else
                        tbx_CommentBlockImport.Text = ""
                    End If

                End If


            ' Import is carried out here; for export this state is never reached because export
            ' has three steps.
            Case Is = 4
                ' *** Import of data is already done in previous step

                If (Not rgb_Export.Checked) Then
                    ' Converted to zero-based indices before DoImport reads them.
                    m_ConfigurationBlockIndex = NumericUpDownConfiguration.Value - 1
                    m_LinearisationBlockIndex = NumericUpDownConversion.Value - 1
                    m_EmptySpectrumBlockIndex = NumericUpDownEmptySpectrum.Value - 1
                    ' *** Make third step visible
                    SetAllPanelsInvisible()

                    ' Parameters are written before any device transfer starts, so the table units
                    ' and pair count are ready.
                    DoImport()

                    pnl_Step2_CommunicationProgress.Visible = True

                    ' *** Start conversion table progress bar
                    If (cbx_Conversion_Table.Checked = True And cbx_Empty_Spectrum.Checked = True) Then
                        lbl_ConversionTableProgress.Visible = True
                        PB_ConversionTable.Visible = True
                        Label_Empty_Spectrum_Progress.Visible = True
                        PB_EmptySpectrum.Visible = True
                        SetWizzardButtons(False)
                        Start_Importing_Writing_Conversion_Table()
                        ' *** Empty spectrum data will be send after successful conversion table data transfer
                    End If

                    ' Table only: the empty spectrum progress controls are hidden.
                    If (cbx_Conversion_Table.Checked = True And cbx_Empty_Spectrum.Checked = False) Then

                        lbl_ConversionTableProgress.Visible = True
                        PB_ConversionTable.Visible = True

                        Label_Empty_Spectrum_Progress.Visible = False
                        PB_EmptySpectrum.Visible = False
                        SetWizzardButtons(False)
                        Start_Importing_Writing_Conversion_Table()

                    End If


                    ' Spectrum only: no table transaction is started, the block transfer write
                    ' begins at once.
                    If (cbx_Conversion_Table.Checked = False And cbx_Empty_Spectrum.Checked = True) Then
                        lbl_ConversionTableProgress.Visible = False
                        PB_ConversionTable.Visible = False
                        Label_Empty_Spectrum_Progress.Visible = True
                        PB_EmptySpectrum.Visible = True
                        SetWizzardButtons(False)
                        DoImportEmptySpectrum()
                    End If


                    ' Nothing to send to the device, so after the parameters the wizard returns to
                    ' step 1.
                    If (cbx_Conversion_Table.Checked = False And cbx_Empty_Spectrum.Checked = False) Then
                        lbl_ConversionTableProgress.Visible = False
                        PB_ConversionTable.Visible = False

                        Label_Empty_Spectrum_Progress.Visible = True
                        PB_EmptySpectrum.Visible = True


                        MyBase.CurrentStep = 1
                    End If

                End If

        End Select
    End Sub
#End Region

#Region "Code for Import/Export handling"

#Region "TransferToHandling"
    ''' <summary>
    ''' Runs after data has been passed to external controls. It rechecks whether communication
    ''' exists and, only when that changed, rebuilds the three block selections, which also resets
    ''' their checkboxes to the validity of the selected blocks.
    ''' </summary>
    Private Sub CImportExport_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        Dim l_isConnected As Boolean
        l_isConnected = False


        If MyBase.AppEnvironment.Communication Is Nothing Then
            l_isConnected = False
        Else
            l_isConnected = True
        End If

        If m_IsConnected <> l_isConnected Then
            Me.m_IsConnected = l_isConnected

            Dim selectedConfigBlock As CRecordingFileConfigData = Nothing
            Dim confConfigBlockCount As Integer = 0
            If Not m_ConfigDataProp Is Nothing Then
                ' The spinner values are one-based; the blocks are indexed from 0.
                selectedConfigBlock = m_ConfigDataProp.GetConfigBlock(CInt(NumericUpDownConfiguration.Value - 1))
                confConfigBlockCount = m_ConfigDataProp.ConfigurationBlocks.Length
            End If
            UpdateConfigurationCtrls(selectedConfigBlock, confConfigBlockCount)


            Dim conversionTableBlockCount As Integer = 0
            Dim selectedConversionTableBlock As CRecordingFileLinTable = Nothing
            If Not m_ConfigDataProp Is Nothing Then
                selectedConversionTableBlock = m_ConfigDataProp.GetConversionBlock(CInt(NumericUpDownConversion.Value - 1))
                conversionTableBlockCount = m_ConfigDataProp.ConvTables.Length
            End If
            UpdateConversionTableCtrls(selectedConversionTableBlock, conversionTableBlockCount)

            Dim selectedEmptySpectrumBlock As CRecordingFileEmptySpectrumData = Nothing
            Dim emptySpectrumBlockCount As Integer = 0
            If Not m_ConfigDataProp Is Nothing Then
                selectedEmptySpectrumBlock = m_ConfigDataProp.GetEmptySpectrumBlock(CInt(NumericUpDownEmptySpectrum.Value - 1))
                emptySpectrumBlockCount = m_ConfigDataProp.EmptySpectrumDataBlocks.Length
            End If
            UpdateEmptySpectrumCtrls(selectedEmptySpectrumBlock, emptySpectrumBlockCount)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Both radio buttons share this handler, so the step count follows whichever is checked after
    ''' either changes.
    ''' </summary>
    Private Sub rgb_Import_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rgb_Export.CheckedChanged, rgb_Import.CheckedChanged
        If (rgb_Export.Checked) Then
            MyBase.NoOfSteps = NO_OF_STEPS_EXPORT
        Else
            MyBase.NoOfSteps = NO_OF_STEPS_IMPORT
        End If
    End Sub

#Region "Prepare Configuration block(step 2)"
    ''' <summary>
    ''' Resets the configuration checkbox to disabled and unchecked, then enables and checks it only
    ''' for a valid block. Unlike the other two groups this does not depend on the connection; the
    ''' spinner, timestamp and block label appear only when there is more than one block.
    ''' </summary>
    Private Sub UpdateConfigurationCtrls(ByVal selectedConfigBlock As CRecordingFileConfigData, ByVal configBlockCount As Integer)
        lbl_TimeStampConfiguration.Enabled = False
        cbx_ConfigurationDataImport.Enabled = False
        cbx_ConfigurationDataImport.Checked = False
        cbx_ConfigurationDataImport.Text = Translator.GetEntry(NAME_CONFIG_DATA)
        lbl_TimeStampConfiguration.Visible = False
        NumericUpDownConfiguration.Visible = False
        lbl_SelectIndexConfiguration.Visible = False

        If selectedConfigBlock Is Nothing OrElse Not selectedConfigBlock.IsValidBlock Then
            cbx_ConfigurationDataImport.Text = cbx_ConfigurationDataImport.Text & " " & Translator.GetEntry(NAME_INVALIDBLOCKDATA)
        Else
            cbx_ConfigurationDataImport.Enabled = True
            cbx_ConfigurationDataImport.Checked = True
            lbl_TimeStampConfiguration.Enabled = True
            lbl_TimeStampConfiguration.Text = selectedConfigBlock.TimeStamp.ToString

            If configBlockCount > 1 Then
                lbl_TimeStampConfiguration.Visible = True
                NumericUpDownConfiguration.Visible = True
                lbl_SelectIndexConfiguration.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also called directly from step 2 with Nothing arguments; neither argument is used.
    ''' </summary>
    Private Sub NumericUpDownConfiguration_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownConfiguration.ValueChanged
        Dim selectedConfigBlock As CRecordingFileConfigData = Nothing
        Dim configBlockCount As Integer = 0
        If Not m_ConfigDataProp Is Nothing Then
            selectedConfigBlock = m_ConfigDataProp.GetConfigBlock(CInt(NumericUpDownConfiguration.Value - 1))
            configBlockCount = m_ConfigDataProp.ConfigurationBlocks.Length
        End If

        UpdateConfigurationCtrls(selectedConfigBlock, configBlockCount)
    End Sub
#End Region

#Region "Prepare Conversation table ( step 2)"
    ''' <summary>
    ''' Same reset-then-enable pattern as the configuration group, but offline the option always
    ''' stays off with the online-only suffix, whatever the file contains.
    ''' </summary>
    Private Sub UpdateConversionTableCtrls(ByVal selectedConversionTableBlock As CRecordingFileLinTable, ByVal conversionTableBlockCount As Integer)
        lbl_TimeStamp_Conversion.Enabled = False
        cbx_Conversion_Table.Enabled = False
        cbx_Conversion_Table.Checked = False
        cbx_Conversion_Table.Text = Translator.GetEntry(NAME_CONVERSION_TABLE_DATA)
        lbl_TimeStamp_Conversion.Visible = False
        NumericUpDownConversion.Visible = False
        lbl_SelectIndexConversion.Visible = False


        If Not m_IsConnected Then
            cbx_Conversion_Table.Text = cbx_Conversion_Table.Text & " " & Translator.GetEntry(NAME_ONLINE_ONLY)
        Else
            If selectedConversionTableBlock Is Nothing OrElse Not selectedConversionTableBlock.IsValidBlock Then
                cbx_Conversion_Table.Text = cbx_Conversion_Table.Text & " " & Translator.GetEntry(NAME_INVALIDBLOCKDATA)
            Else
                cbx_Conversion_Table.Enabled = True
                cbx_Conversion_Table.Checked = True
                lbl_TimeStamp_Conversion.Enabled = True
                lbl_TimeStamp_Conversion.Text = selectedConversionTableBlock.TimeStamp.ToString

                If conversionTableBlockCount > 1 Then
                    lbl_TimeStamp_Conversion.Visible = True
                    NumericUpDownConversion.Visible = True
                    lbl_SelectIndexConversion.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the selected table block whenever the spinner moves, and once directly after
    ''' loading.
    ''' </summary>
    Private Sub NumericUpDownConversion_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownConversion.ValueChanged
        Dim l_conversionTableBlockCount As Integer = 0
        Dim selectedConversionTableBlock As CRecordingFileLinTable = Nothing
        If Not m_ConfigDataProp Is Nothing Then
            selectedConversionTableBlock = m_ConfigDataProp.GetConversionBlock(CInt(NumericUpDownConversion.Value - 1))
            l_conversionTableBlockCount = m_ConfigDataProp.ConvTables.Length
        End If
        UpdateConversionTableCtrls(selectedConversionTableBlock, l_conversionTableBlockCount)
    End Sub
#End Region

#Region "Prepare empty spectrum ( step 2)"
    ''' <summary>
    ''' Same pattern for the empty spectrum: offline it stays disabled, online it is enabled and
    ''' checked only for a valid selected block.
    ''' </summary>
    Private Sub UpdateEmptySpectrumCtrls(ByVal selectedEmptySpectrumBlock As CRecordingFileEmptySpectrumData, ByVal emptySpectrumBlockCount As Integer)
        lbl_TimeStampEmptySpectrum.Enabled = False
        cbx_Empty_Spectrum.Enabled = False
        cbx_Empty_Spectrum.Checked = False
        cbx_Empty_Spectrum.Text = Translator.GetEntry(NAME_CEMPTY_SPECTRUM_DATA)
        lbl_TimeStampEmptySpectrum.Visible = False
        lbl_SelectIndexEmptySpectrum.Visible = False
        NumericUpDownEmptySpectrum.Visible = False

        If Not m_IsConnected Then
            cbx_Empty_Spectrum.Text = cbx_Empty_Spectrum.Text & " " & Translator.GetEntry(NAME_ONLINE_ONLY)
        Else
            If selectedEmptySpectrumBlock Is Nothing OrElse Not selectedEmptySpectrumBlock.IsValidBlock Then
                cbx_Empty_Spectrum.Text = cbx_Empty_Spectrum.Text & " " & Translator.GetEntry(NAME_INVALIDBLOCKDATA)
            Else
                cbx_Empty_Spectrum.Enabled = True
                cbx_Empty_Spectrum.Checked = True
                lbl_TimeStampEmptySpectrum.Enabled = True
                lbl_TimeStampEmptySpectrum.Text = selectedEmptySpectrumBlock.TimeStamp.ToString

                If emptySpectrumBlockCount > 1 Then

                    lbl_TimeStampEmptySpectrum.Visible = True
                    NumericUpDownEmptySpectrum.Visible = True
                    lbl_SelectIndexEmptySpectrum.Visible = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the selected empty spectrum block whenever the spinner moves, and once after
    ''' loading.
    ''' </summary>
    Private Sub NumericUpDownEmptySpectrum_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownEmptySpectrum.ValueChanged
        Dim selectedEmptySpectrumBlock As CRecordingFileEmptySpectrumData = Nothing
        Dim emptySpectrumBlockCount As Integer = 0
        If Not m_ConfigDataProp Is Nothing Then
            selectedEmptySpectrumBlock = m_ConfigDataProp.GetEmptySpectrumBlock(CInt(NumericUpDownEmptySpectrum.Value - 1))
            emptySpectrumBlockCount = m_ConfigDataProp.EmptySpectrumDataBlocks.Length
        End If
        UpdateEmptySpectrumCtrls(selectedEmptySpectrumBlock, emptySpectrumBlockCount)
    End Sub

#End Region

#End Region

#Region "Actions for communication with DD"

#Region "Reading standard parameter"
    ''' <summary>
    ''' First read of the export sequence. It is ignored unless the state machine is idle, and it is
    ''' reset when there is no communication; the completion goes to the ReadingStandardParameter
    ''' branch of CommTransactionsFinished.
    ''' </summary>
    Private Sub Start_ReadingStandardParameter(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        If MyBase.ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        If m_ComState = MyStateMachine.DoNothing Then
            m_ComState = MyStateMachine.ReadingStandardParameter

            ReadFromDevice(a_args)
        End If
    End Sub

    ''' <summary>
    ''' Returning to DoNothing lets the next Start method run and allows Close again.
    ''' </summary>
    Private Sub ResetStateMashine()
        m_ComState = MyStateMachine.DoNothing
    End Sub

#End Region

#Region "Exporting - read conversion table "
    ''' <summary>
    ''' Called after the standard parameter read has finished; it closes the current connection
    ''' before starting the table information read.
    ''' </summary>
    Private Sub Start_Exporting_Reading_Conversion_Table()
        If Not MyBase.ICommunication Is Nothing Then
            MyBase.ICommunication.closeConnection()
        End If

        ReadTableInformation()
    End Sub

    ''' <summary>
    ''' Ends a failed export read: connection closed, state cleared, buttons back on and the
    ''' interlocked operation released.
    ''' </summary>
    Private Sub CommunicationReadEndedIncorrect()
        If Not MyBase.ICommunication Is Nothing Then
            MyBase.ICommunication.closeConnection()
        End If
        ResetStateMashine()

        SetWizzardButtons(True)

        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
    End Sub

    ''' <summary>
    ''' After the last pair the connection is closed and the empty spectrum read starts. The state
    ''' is set to ReadEmptySpectrum so Close is refused until NewEmptySpectrumSequenceAvailable or
    ''' CommErrorReadOccured resets it.
    ''' </summary>
    Private Sub CommunicationReadEndedCorrect()
        ResetStateMashine()
        MyBase.ICommunication.closeConnection()

        ' The bar starts at 1 of 270; progress events set it to the transmission step and
        ' completion sets it to 270.
        PB_EmptySpectrum.Maximum = MAX_BYTES_IN_EMPTY_SPECTRUM_BLOCK_TRANSFER
        PB_EmptySpectrum.Step = 1
        PB_EmptySpectrum.Value = 1

        m_ComState = MyStateMachine.ReadEmptySpectrum
        m_BlockTransferRead.ReadSequence(133, Globals.ALL_POSSIBLE_PORTS)
    End Sub

    ''' <summary>
    ''' Reads the table type and the number of pairs in use, the two arguments after
    ''' CONV_TABLE_INFO. It runs only from DoNothing, and the completion handler switches to
    ''' ReadDataPairs.
    ''' </summary>
    Private Sub ReadTableInformation()
        If MyBase.ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        If m_ComState = MyStateMachine.DoNothing Then
            m_ComState = MyStateMachine.ReadingTableInformation

            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_INFORMATION_INDEX)
            ' Exactly two arguments: offset 1 for the table type and offset 2 for the pair count.
            Dim l_Args(1) As IKS.DTM.PrivateFunctions.IFunctionArgument
            l_Args(0) = MyBase.FunctionArguments(l_argIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)
            l_Args(1) = MyBase.FunctionArguments(l_argIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX)
            If Not m_IsConnectionOpen Then
                ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.Write)
                m_IsConnectionOpen = True
            End If
            ReadFromDevice(l_Args)
        End If
    End Sub

    ''' <summary>
    ''' Requests one pair per call. The end test comes first, so with a count of 3 steps 1 to 3 are
    ''' read and step 4 finishes, and a count of 0 finishes at once.
    ''' </summary>
    Private Sub ReadDataPairs()


        If MyBase.ICommunication Is Nothing Then
            CommunicationReadEndedIncorrect()
            Return
        End If

        ' Passing the count means every pair has been read.
        If m_ComReadStep > m_MaximumValuePairsToRead Then
            CommunicationReadEndedCorrect()
            Return
        End If

        If m_ComState = MyStateMachine.ReadDataPairs Then
            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_READ_START_INDEX)
            ' Step n takes the four arguments starting at offset 1 + 4*(n-1) after COM_READ_START;
            ' the completion handler reads the same four.
            Dim l_Args(3) As IKS.DTM.PrivateFunctions.IFunctionArgument
            l_Args(0) = MyBase.FunctionArguments(l_argIndex + 1 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            l_Args(1) = MyBase.FunctionArguments(l_argIndex + 2 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            l_Args(2) = MyBase.FunctionArguments(l_argIndex + 3 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))
            l_Args(3) = MyBase.FunctionArguments(l_argIndex + 4 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1))

            ReadFromDevice(l_Args)
        End If

    End Sub

#End Region

#Region "Importing - write conversion table"

    ''' <summary>
    ''' Starts the import table write from a cleared state. When the helper asks for a reset, it
    ''' first reads its parameters; completions then go through the helper's Read and Reset states
    ''' to EraseCurrentConversionTableAndActivateNewTable, and after the last pair through its
    ''' Restore state to ConversionTableWriteEndedCorrect. Otherwise the table is activated at once.
    ''' </summary>
    Private Sub Start_Importing_Writing_Conversion_Table()
        m_ComState = MyStateMachine.DoNothing


        'if the table type can be written we have to read all data of the it first
        If m_conversionTableHelper.IsResetRequested Then
            m_conversionTableHelper.ReadConversionHelpParams()
        Else
            EraseCurrentConversionTableAndActivateNewTable()
        End If

    End Sub


    ''' <summary>
    ''' Writes the table type of the selected table block into the device variable code argument and
    ''' sends that single argument; its completion in the ActivateTable branch starts the pair
    ''' writes.
    ''' </summary>
    Private Sub EraseCurrentConversionTableAndActivateNewTable()
        If MyBase.ICommunication Is Nothing Then
            ResetStateMashine()
            Return
        End If

        If m_ComState = MyStateMachine.DoNothing Then
            m_ComState = MyStateMachine.ActivateTable

            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_INFORMATION_INDEX)
            ' The value is written as the type's string form.
            MyBase.FunctionArguments(l_argIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).Value = m_ConversionTableType.ToString

            Dim l_Args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
            l_Args(0) = MyBase.FunctionArguments(l_argIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX)

            If Not m_IsConnectionOpen Then
                ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.Write)
                m_IsConnectionOpen = True
            End If
            WriteToDevice(l_Args)
        End If
    End Sub

    ''' <summary>
    ''' Ends a failed import write: buttons on, state cleared, connection closed.
    ''' </summary>
    Private Sub CommunicationWriteEndedIncorrect()

        SetWizzardButtons(True)
        ResetStateMashine()
        If Not MyBase.ICommunication Is Nothing Then
            MyBase.ICommunication.closeConnection()
        End If
    End Sub

    ''' <summary>
    ''' Called when every pair is written, directly or after the helper restored its parameters.
    ''' With empty spectrum checked the block transfer write follows; otherwise the import ends
    ''' here.
    ''' </summary>
    Private Sub ConversionTableWriteEndedCorrect()
        ResetStateMashine()
        MyBase.ICommunication.closeConnection()
        If cbx_Empty_Spectrum.Checked = True Then
            DoImportEmptySpectrum()
        Else
            lbl_MethodFinishedImport.Visible = True
            SetWizzardButtons(True)
            ResetStateMashine()
            RaiseUpdateDataEvent()
        End If
    End Sub



    ''' <summary>
    ''' called when the send of the datapoint gets restored or ends and conversion of new tabke should be continued
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SendDataPairsEnds()
        ' After the last pair the helper restores its parameters if it had reset them, and the
        ' Restore branch of CommTransactionsFinished finishes; otherwise the table write ends now.
        m_ComState = MyStateMachine.DoNothing
        If m_conversionTableHelper.IsResetRequested Then
            m_conversionTableHelper.RestoreConversionHelpParams()
        Else
            ConversionTableWriteEndedCorrect()
        End If
    End Sub

    ''' <summary>
    ''' Writes one pair per call. With 5 pairs, steps 1 to 5 write table indices 0 to 4 and step 6
    ''' ends. A pair is written only when the selected table block exists and is valid.
    ''' </summary>
    Private Sub SendDataPairs()
        If MyBase.ICommunication Is Nothing Then
            CommunicationWriteEndedIncorrect()
            Return
        End If

        If m_ComWriteStep > m_MaximumValuePairsToWrite Then
            SendDataPairsEnds()
            Return
        End If

        If m_ComState = MyStateMachine.SendDataPairs Then
            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_INFORMATION_INDEX)
            Dim selectedConversionTableBlock As CRecordingFileLinTable = m_ConfigDataProp.GetConversionBlock(m_LinearisationBlockIndex)
            If Not selectedConversionTableBlock Is Nothing AndAlso selectedConversionTableBlock.IsValidBlock Then
                'Write the first point of table information (point values are for sensor value unit and conversion value unit). All other values will be written in this method later on)
                'ARGUMENT OBJECTS SHOULD BE WRITTEN ONLY ONE TIME...LATER ON ONLY THE VALUES OF THEIR CONTENT OBJECTS SHOULD BE CHANGED (That's why I use now the value instead of PrFuncITem!)
                MyBase.FunctionArguments(l_argIndex + TABLE_INDEX_INDEX).IntValue = m_ComWriteStep - 1
                MyBase.FunctionArguments(l_argIndex + SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX).IntValue = m_SensorValueUnit

                MyBase.FunctionArguments(l_argIndex + SENSOR_VALUE_INDEX).DoubleValue = selectedConversionTableBlock.MeasuredDistance(m_ComWriteStep - 1)
                MyBase.FunctionArguments(l_argIndex + ADJUSTED_SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX).IntValue = m_ConversionValueUnit
                MyBase.FunctionArguments(l_argIndex + ADJUSTED_SENSOR_VALUE_INDEX).DoubleValue = selectedConversionTableBlock.LinearizedDistance(m_ComWriteStep - 1)

                ' Five arguments in order: index, sensor unit, sensor value, adjusted unit,
                ' adjusted value.
                Dim l_Args(4) As IKS.DTM.PrivateFunctions.IFunctionArgument
                l_Args(0) = MyBase.FunctionArguments(l_argIndex + TABLE_INDEX_INDEX)
                l_Args(1) = MyBase.FunctionArguments(l_argIndex + SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX)
                l_Args(2) = MyBase.FunctionArguments(l_argIndex + SENSOR_VALUE_INDEX)
                l_Args(3) = MyBase.FunctionArguments(l_argIndex + ADJUSTED_SENSOR_VALUE_UNIT_CLASS_AND_CODE_INDEX)
                l_Args(4) = MyBase.FunctionArguments(l_argIndex + ADJUSTED_SENSOR_VALUE_INDEX)
                WriteToDevice(l_Args)
            End If
        End If
    End Sub

#End Region

#End Region

#Region " Communication "

    ''' <summary>
    ''' Actions if Communication is finished
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        ' Receives every completed transaction. The helper's Read, Reset and Restore states are
        ' checked first and take precedence over m_ComState; each branch then starts the next
        ' transaction and returns, so one completion triggers exactly one step.
        If m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Read Then

            ' *** Set state to DoNothing
            m_conversionTableHelper.EndRead()
            m_ComState = MyStateMachine.DoNothing
            m_conversionTableHelper.ResetConversionHelpParams()

            Return
        End If
        ' The helper reset is written, so the table can now be activated.
        If m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Reset Then

            m_ComState = MyStateMachine.DoNothing
            ' *** Set state to DoNothing
            m_conversionTableHelper.EndWrite()

            EraseCurrentConversionTableAndActivateNewTable()
            Return
        End If
        ' The helper's parameters are back, so the table write is complete.
        If m_conversionTableHelper.CurrentState = ConversionTableHelper.State.Restore Then

            m_ComState = MyStateMachine.DoNothing
            ' *** Set state to DoNothing
            m_conversionTableHelper.EndWrite()

            ConversionTableWriteEndedCorrect()
            Return
        End If

        ' The table type has been read; arguments are propagated before the table information
        ' read.
        If m_ComState = MyStateMachine.ReadingStandardParameter Then
            ' *** Set state to DoNothing
            m_ComState = MyStateMachine.DoNothing
            RaiseUpdateDataEvent()
            Start_Exporting_Reading_Conversion_Table()

            Return
        End If

        ' The table type and pair count are in the arguments, so the pair reading is prepared.
        If m_ComState = MyStateMachine.ReadingTableInformation Then
            m_ComState = MyStateMachine.ReadDataPairs ' *** Set state to ReadDataPairs
            ' *** Find out number of data pairs to read
            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_INFORMATION_INDEX)

            'Get the number of values pairs to read and for this to show the progress
            m_MaximumValuePairsToRead = CType(FunctionArguments(l_argIndex + NUMBER_OF_CONVERSION_TABLE_VALUES_IN_USE_INDEX).IntValue, Byte)
            PB_ConversionTable.Maximum = CType(m_MaximumValuePairsToRead, Integer)

            PB_ConversionTable.Step = 1
            ' With zero pairs the value stays 0, because a progress bar value cannot exceed its
            ' maximum.
            If (PB_ConversionTable.Maximum >= 1) Then
                PB_ConversionTable.Value = 1
            End If

            m_ConversionTableType = CType(FunctionArguments(l_argIndex + CONVERSION_TABLE_DEVICE_VARIABLE_CODE_INDEX).IntValue, Byte)
            ' The counter starts at 1, and ReadDataPairs reads the group for step n from offset 1
            ' + 4*(n-1).
            m_ComReadStep = 1  ' *** Counting from 1 to "numberOfDataPairsToRead"

            'redim array
            ReDim m_SensorValue(m_MaximumValuePairsToRead - 1)
            ' An upper bound of count - 1 gives one slot per pair; a count of 0 gives ReDim(-1),
            ' which is an empty array.
            ReDim m_ConversionValue(m_MaximumValuePairsToRead - 1)

            ReadDataPairs()

            Return
        End If

        If m_ComState = MyStateMachine.ReadDataPairs Then
            Dim l_argIndex As Integer = ArgIndex(FunctionArguments, CONVERSION_TABLE_READ_START_INDEX)
            Dim l_sensorValueUnit As Integer = FunctionArguments(l_argIndex + 1 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).IntValue
            ' The values of step n go to index n-1 of the two arrays that Export_Conversion_Table
            ' later stores.
            m_SensorValue(m_ComReadStep - 1) = CType(FunctionArguments(l_argIndex + 2 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).DoubleValue, Single)
            Dim l_conversionValueUnit As Integer = FunctionArguments(l_argIndex + 3 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).IntValue
            m_ConversionValue(m_ComReadStep - 1) = CType(FunctionArguments(l_argIndex + 4 + SIZE_OF_COMMUNICATION_READ_BLOCK * (m_ComReadStep - 1)).DoubleValue, Single)

            ' The check keeps the value within the bar's range.
            If (m_ComReadStep <= PB_ConversionTable.Maximum) Then
                PB_ConversionTable.Value = m_ComReadStep
            End If
            ' Advancing before ReadDataPairs lets it either read the next group or notice that the
            ' count is passed.
            m_ComReadStep += 1

            ReadDataPairs()
            Return
        End If

        ' The table is activated; the write loop starts at step 1 with the bar sized to the pairs
        ' to write.
        If m_ComState = MyStateMachine.ActivateTable Then
            'Get the number of values pairs to read and for this to show the progress
            PB_ConversionTable.Maximum = m_MaximumValuePairsToWrite

            PB_ConversionTable.Step = 1

            If (PB_ConversionTable.Maximum >= 1) Then
                PB_ConversionTable.Value = 1
            End If

            m_ComWriteStep = 1 ' *** Counting from 1 to "numberOfDataPairsToRead"
            m_ComState = MyStateMachine.SendDataPairs  ' *** Set state to ReadDataPairs

            SendDataPairs()

            Return
        End If

        ' The completed step becomes the bar value, then the counter advances and the next pair,
        ' or the end, follows.
        If m_ComState = MyStateMachine.SendDataPairs Then
            PB_ConversionTable.Value = m_ComWriteStep

            m_ComWriteStep += 1
            m_ComState = MyStateMachine.SendDataPairs  ' *** Set state to ReadDataPairs

            SendDataPairs()

            Return
        End If

    End Sub

    ''' <summary>
    ''' End of the export read: the bytes are kept for the export file, the state is cleared so
    ''' Close is allowed, the interlock is released and the buttons come back.
    ''' </summary>
    Private Sub NewEmptySpectrumSequenceAvailable(ByVal a_BlockTransferData() As Byte) Handles m_BlockTransferRead.NewSequenceAvailable
        PB_EmptySpectrum.Value = MAX_BYTES_IN_EMPTY_SPECTRUM_BLOCK_TRANSFER
        m_BlockTransferData = a_BlockTransferData
        lbl_MethodFinishedExport.Visible = True
        ResetStateMashine()
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
        SetWizzardButtons(True)
    End Sub

    ''' <summary>
    ''' Read failures show the message key, clear the state and release the interlock; no spectrum
    ''' bytes are stored.
    ''' </summary>
    Private Sub CommErrorReadOccured(ByVal a_MessageKey As String) Handles m_BlockTransferRead.CommErrorOccured
        MyBase.AppEnvironment.ShowMessage("Error: " & a_MessageKey, "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        SetWizzardButtons(True)
        ResetStateMashine()
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
    End Sub

    ''' <summary>
    ''' Moves the bar to the transmission step reported by the read.
    ''' </summary>
    Private Sub ReadingEmptySpectrumTransmissionStep(ByVal a_TransmissionStep As Integer) Handles m_BlockTransferRead.TransmissionStep

        PB_EmptySpectrum.Value = a_TransmissionStep
    End Sub

    ''' <summary>
    ''' End of the import write: the bar is filled, arguments are propagated and the interlocked
    ''' operation ends.
    ''' </summary>
    Private Sub SequenceSendSuccessful() Handles m_BlockTransferWrite.SequenceSendSuccessful
        PB_EmptySpectrum.Value = MAX_BYTES_IN_EMPTY_SPECTRUM_BLOCK_TRANSFER + 1
        lbl_MethodFinishedImport.Visible = True
        SetWizzardButtons(True)
        ResetStateMashine()
        RaiseUpdateDataEvent()
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)

    End Sub

    ''' <summary>
    ''' Write failures are handled like read failures: message, buttons on, state cleared, interlock
    ''' released.
    ''' </summary>
    Private Sub CommErrorWriteOccured(ByVal a_MessageKey As String) Handles m_BlockTransferWrite.CommErrorOccured
        MyBase.AppEnvironment.ShowMessage("Error: " & a_MessageKey, "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        SetWizzardButtons(True)
        ResetStateMashine()
        interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
    End Sub

    ''' <summary>
    ''' Steps beyond the bar's maximum are ignored so the value stays in range.
    ''' </summary>
    Private Sub WritingEmptySpectrumTransmissionStep(ByVal a_TransmissionStep As Integer) Handles m_BlockTransferWrite.TransmissionStep
        If (a_TransmissionStep <= PB_EmptySpectrum.Maximum) Then
            PB_EmptySpectrum.Value = a_TransmissionStep
        End If
    End Sub

#End Region

#Region "Busy rules"

    ''' <summary>
    ''' Refuses to close during an empty spectrum transfer and shows the interlock manager's
    ''' message; otherwise it ends the interlocked operation once before the base class closes.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If IsCloseAllowed() = False Then
            interlockBDTManager.ShowCanNotCloseMessage()
            Return False
        Else
            'block data transfer end operation has to be called just befor checking if close is allowed
            'because when canceland operation will be canceled there will be an event to end the bdt - so this end call has to be only once
            interlockBDTManager.EndOperation(INTERLOCK_BDT_CONTROL_NAME)
            Return MyBase.Close
        End If
    End Function

    ''' <summary>
    ''' Only the two empty spectrum transfer states block closing; every other state, including
    ''' table reads and writes, allows it.
    ''' </summary>
    Private Function IsCloseAllowed() As Boolean
        Dim l_AnswerIsCloseAllowed As Boolean = True


        Select Case m_ComState
            Case MyStateMachine.WriteEmptySpectrum, MyStateMachine.ReadEmptySpectrum
                l_AnswerIsCloseAllowed = False
        End Select

        Return l_AnswerIsCloseAllowed
    End Function

#End Region

#Region "Block data transfer"

    ''' <summary>
    ''' Coordinates the block data transfer with other controls; created in MyInitialize and answers
    ''' through OnInterlockDoneEvent.
    ''' </summary>
    Friend WithEvents interlockBDTManager As InterlockBlockDataTransfer.InterlockBDTManager

    ''' <summary>
    ''' Continues whatever was waiting for the interlock. On import with empty spectrum checked,
    ''' permission moves the wizard to step 4; on export, permission starts the device read and
    ''' refusal returns to step 1.
    ''' </summary>
    Private Sub interlockBDTManager_OnInterlockDone(ByVal canContinue As Boolean) Handles interlockBDTManager.OnInterlockDoneEvent
        If rgb_Import.Checked Then
            'try your luck and write the empty spectrum - eventuell this from drop down has to be executed!
            If cbx_Empty_Spectrum.Checked Then
                If canContinue Then
                    ' Goes straight to step 4, where DoImport and the device writes run.
                    MyBase.CurrentStep = 4
                End If
            End If
        End If

        If rgb_Export.Checked Then
            If canContinue Then
                'select Conversion Type in order to start the reading of the conversion table information
                Dim l_Args(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
                ' *** 1-> Conversion table type (STD ADDR 134)
                l_Args(0) = GetParamById(ID_CONVERSION_TABLE_TYPE)
                Start_ReadingStandardParameter(l_Args)
            Else
                MyBase.CurrentStep = 1
            End If
        End If


    End Sub

#End Region

#Region "IComunicationControl"

    ''' <summary>
    ''' Reads through the same ReadFromDevice as the rest of this control, so the completion also
    ''' arrives in CommTransactionsFinished.
    ''' </summary>
    Public Sub ReadArguments(ByVal args() As IKS.DTM.PrivateFunctions.IFunctionArgument) Implements IComunicationControl.ReadArguments
        Me.ReadFromDevice(args)
    End Sub

    ''' <summary>
    ''' Writes through the same WriteToDevice as the rest of this control.
    ''' </summary>
    Public Sub WriteArguments(ByVal args() As IKS.DTM.PrivateFunctions.IFunctionArgument) Implements IComunicationControl.WriteArguments
        Me.WriteToDevice(args)
    End Sub

    ''' <summary>
    ''' Opens the connection at most once per the m_IsConnectionOpen flag; without communication it
    ''' clears the state machine and returns False.
    ''' </summary>
    Private Function OpenCommunication() As Boolean Implements IComunicationControl.OpenCommunication
        Dim success As Boolean = True
        If Not m_IsConnectionOpen Then
            If MyBase.ICommunication Is Nothing Then
                ResetStateMashine()
                success = False
            Else
                MyBase.ICommunication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.Write)
                m_IsConnectionOpen = True
            End If
        End If

        Return success
    End Function

#End Region

End Class
