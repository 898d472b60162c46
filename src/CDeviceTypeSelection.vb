Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI

''' <summary>
''' Argument 0 is the device type parameter. Arguments 1 to 5 hold dictionary keys for the question,
''' headline, both labels and the button, so at least six are needed. DIM0 and DIm1 serve both as
''' dimension numbers for GetLength and as row or column indexes.
''' </summary>
Public Class CDeviceTypeSelection

    ''' <summary>
    ''' Index of the parameter in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PARAM_DEVICE_TYPE_INDEX As Integer = 0
    ''' <summary>
    ''' Index of translatable text in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TXT_USER_WARNING_INDEX As Integer = 1
    ''' <summary>
    ''' Index of translatable text in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TXT_HEADLINE_INDEX As Integer = 2
    ''' <summary>
    ''' Index of translatable text in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TXT_CURRENT_DEVICE_TYPE As Integer = 3
    ''' <summary>
    ''' Index of translatable text in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TXT_NEW_DEVICE_TYPE As Integer = 4
    ''' <summary>
    ''' Index of translatable text in arg array
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TXT_BUTTON As Integer = 5

    ''' <summary>
    ''' Row index for value table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DIM0 As Integer = 0
    ''' <summary>
    ''' Row index for value table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DIm1 As Integer = 1
    ''' <summary>
    ''' Column index for value table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const NameCol As String = "Name"
    ''' <summary>
    ''' Column index for value table
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ValueCol As String = "Value"

    ''' <summary>
    ''' Question text to be asked if the user changes the device type
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AcceptNewDeviceTypeQuestionText As String = ""

    ''' <summary>
    ''' standard constructor needed for the GUI-designer
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' constructor to be used if GUI-control is part of a host DTM
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ParameterInitialization()

        ' add the appropriate dictionary files
        Translator.AddDictionaryFile("DTMFunctions")
        Translator.AddDictionaryFile("DTMDataModel")
        ' Must follow the dictionary files, because SetLanguage reads label texts and list entries
        ' through Translator.
        SetLanguage(AppEnvironment.Language)

    End Sub

    Public Sub ParameterInitialization()
        ' set the appropriate background colors
        PanelTop.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        PanelButtom.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
    End Sub

    ''' <summary>
    ''' Searches the header row, row 0, for colName. Returns -1 when absent.
    ''' </summary>
    Private Function GetColIdx(ByVal valueTable As String(,), ByVal colName As String) As Integer
        Dim iIndex As Integer
        For iIndex = 0 To valueTable.GetLength(DIm1) - 1
            If valueTable(DIM0, iIndex) = colName Then
                Return iIndex
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Drops the header row and returns one row per entry, with the name in column 0 and the value
    ''' in column 1. A missing table throws ArgumentException.
    ''' </summary>
    Private Function GetValueList(ByVal listName As String, ByVal env As IAppEnvironment) As String(,)
        Dim inArray(,) As String = env.GetRawTable(listName)
        If inArray Is Nothing Then
            Throw New ArgumentException("Value table " & listName & " not found!")
        End If
        Dim colNameIdx As Integer = GetColIdx(inArray, NameCol)
        Dim colValueIdx As Integer = GetColIdx(inArray, ValueCol)

        ' VB declares upper bounds here, so a raw table of 4 rows (header plus 3) gives 3 rows by
        ' 2 columns. A header-only table gives an empty result and the loop does not run.
        Dim retVal(inArray.GetLength(DIM0) - 1 - 1, 1) As String

        For i As Integer = 1 To inArray.GetLength(DIM0) - 1
            retVal(i - 1, 0) = inArray(i, colNameIdx)
            retVal(i - 1, 1) = inArray(i, colValueIdx)
        Next
        Return retVal

    End Function

    Private Function RemoveDollar(ByVal str As String) As String
        Return (str.Replace("$", ""))
    End Function

    ''' <summary>
    ''' Is called at launch for the implementation of the current language
    ''' </summary>
    ''' <param name="a_strLanguage">current language</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' set Label Texts
        m_AcceptNewDeviceTypeQuestionText = Translator.GetEntry(FunctionArguments(TXT_USER_WARNING_INDEX).Value)
        LabelHeadline.Text = Translator.GetEntry(FunctionArguments(TXT_HEADLINE_INDEX).Value)
        LabelCurrentDeviceTyped.Text = Translator.GetEntry(FunctionArguments(TXT_CURRENT_DEVICE_TYPE).Value)
        LabelNewDeviceType.Text = Translator.GetEntry(FunctionArguments(TXT_NEW_DEVICE_TYPE).Value)
        ButtonChangeDeviceType.Text = Translator.GetEntry(FunctionArguments(TXT_BUTTON).Value)

        'fill combo boxes
        Dim valueList(,) As String = GetValueList(FunctionArguments(PARAM_DEVICE_TYPE_INDEX).Edit, AppEnvironment)
        ' Items.Clear resets SelectedIndex to -1, so the pending choice is saved and restored. On
        ' the first call it is -1 and falls back to entry 0 below.
        Dim temp As Integer = ComboBoxNewDeviceType.SelectedIndex

        ComboBoxCurrentDeviceType.Items.Clear()
        ComboBoxNewDeviceType.Items.Clear()

        For i As Integer = 0 To valueList.GetLength(DIM0) - 1
            Dim cbi As New ComboBoxItem
            cbi.arg = valueList(i, DIm1)
            ' The Value column must hold integers; anything else throws here.
            cbi.value = CType(valueList(i, DIm1), Integer)
            cbi.text = Translator.GetEntry(RemoveDollar(valueList(i, DIM0)))
            ComboBoxCurrentDeviceType.Items.Add(cbi)
            ' The same item objects go into both lists.
            ComboBoxNewDeviceType.Items.Add(cbi)
        Next

        ComboBoxNewDeviceType.SelectedIndex = temp
        ' The parameter is read and written as a list position, not matched against the Value
        ' column. A position outside the list throws.
        ComboBoxCurrentDeviceType.SelectedIndex = FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue
        If ComboBoxNewDeviceType.SelectedIndex = -1 AndAlso ComboBoxNewDeviceType.Items.Count > 0 Then
            ComboBoxNewDeviceType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Only a Yes answer writes the chosen position into the parameter. No leaves everything
    ''' unchanged.
    ''' </summary>
    Private Sub ButtonChangeDeviceType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChangeDeviceType.Click
        If AppEnvironment.ShowMessage(m_AcceptNewDeviceTypeQuestionText, "", _
               MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            'User accepted to change the device type
            FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue = ComboBoxNewDeviceType.SelectedIndex
            ' The button stays disabled until the host reports the update as finished; the handler
            ' below re-enables it.
            ButtonChangeDeviceType.Enabled = False
            RaiseUpdateDataEvent()
        End If
    End Sub

    Private Sub CDeviceTypeSelection_UpdateDataFromExternalControlFinished() Handles Me.UpdateDataFromExternalControlFinished
        ComboBoxCurrentDeviceType.SelectedIndex = FunctionArguments(PARAM_DEVICE_TYPE_INDEX).IntValue
        ButtonChangeDeviceType.Enabled = True
    End Sub

End Class
