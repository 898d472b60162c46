Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports MIDETRA.DTM.PrivateFunctions
Imports DTM.MidetraDtmPrivateFunctions.PrivateFunctions
Imports DTM.DtmLib
Imports JALDETO.GUI.Controls.CParameterControl
Imports System.Windows.Forms

<CLSCompliant(False)> _
Partial Class CMeasurementDefault
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    Const MEASUREMENT_HEADER As String = "Measurement.Header"

    ''' <summary>
    ''' These are positions in the function argument array. Apart from the bar graph, the code
    ''' indexes it with the literal numbers.
    ''' </summary>
    Const C_GUID As Integer = 0
    Const C_VALUE As Integer = 1
    Const C_LOWER_RANGE As Integer = 2
    Const C_UPPER_RANGE As Integer = 3
    Const C_QUALITY As Integer = 4
    Const C_SELECT_CONVERSION As Integer = 5
    Const C_CONVERSION_VALID As Integer = 6
    Const C_SHOW_BARGRAPH As Integer = 7

    Dim m_ShowBarGraph As Boolean

    'State handling
    Private Enum eStates
        NoAction
        ReadMeasurement
        WaitingForDataModelUpdate
    End Enum


    Private m_State As eStates


    Private m_FormatString As Integer
    Private m_UseFormatString As Boolean

    Public Sub New(ByVal a_args() As IFunctionArgument, _
                        ByVal a_env As IAppEnvironment)

        MyBase.new(a_args, a_env)

        'the InitializeComponent() call is required by Windows Form Designer.
        InitializeComponent()

        'work on a new HART channel GUI.
        PrivateInit(a_args, a_env)

    End Sub
    ''' <summary>
    ''' This constructor only builds the controls. It does not call PrivateInit, so no device read
    ''' is ever started.
    ''' </summary>
    Public Sub New()

        MyBase.new()

        'INITIALIZATION OF ALL DESIGNER GUI CONTROLS:
        'DO NOT change this. Always the first line in a new
        'PRIVATE GUI function
        InitializeComponent()

    End Sub

    ' - GetTreeId: Returns the DDL identifier of a tree node
    Public Overrides Function Close() As Boolean
        ' Dispose releases the four parameter controls before the base Close runs. Exceptions from
        ' those Dispose calls are swallowed.
        Dispose(True)
        Return MyBase.Close()

    End Function

    ''' <summary>
    ''' The controls take their language from Translator rather than from a_lng.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_lng As String)
        Me.CParameterControl1.SetLanguage(Me.Translator)
        Me.CParameterControl2.SetLanguage(Me.Translator)
        Me.CParameterControl3.SetLanguage(Me.Translator)
        Me.CParameterControl4.SetLanguage(Me.Translator)
    End Sub

    ''' <summary>
    ''' Returns the text after the last ';'. For example "a;b;c" gives "c", and a string without ';'
    ''' comes back whole.
    ''' </summary>
    Private Function GetTreeId(ByVal ID As String) As String
        Dim l_arr() As String = ID.Split(";"c)
        Return l_arr(l_arr.Length - 1)
    End Function

    Private Sub PrivateInit(ByVal a_args() As IFunctionArgument, _
                                    ByVal a_env As IAppEnvironment)

        Me.BackColor = CStyleGuideColors.COLOR_BACKGROUND
        Me.lblHeader.BackColor = CStyleGuideColors.COLOR_NAVIGATION
        Me.Label2.BackColor = CStyleGuideColors.COLOR_NAVIGATION

        '----------------------------------------------
        '******************** langauge *******************
        '----------------------------------------------

        'add the dictionary file:
        'TextID.en.dic or TextID.fr.dic
        'TextID.xx.dic:
        'xx=current language string

        'This is the current dictionary file for this dtm
        Me.Translator.AddDictionaryFile("DTMFunctions")


        'This is the current dictionary file for this dtm
        'from other dll's:
        Me.Translator.AddDictionaryFile("DTMDataModel")
        '----------------------------------------------
        '******************END language ***************
        '----------------------------------------------


        'set language e.g. german or english, french and 
        'spanish
        'this sets the language for dictionary handling 
        'and possible language dependend other things.
        Me.SetLanguage(a_env.Language)

        ' The controls must be bound before the first read, because the success handler refreshes
        ' them with the read values.
        Me.UpdateGUI(True, a_args, a_env)


        Me.ReadMeasurement()

    End Sub


    Private Sub UpdateGUI(ByVal initial As Boolean, ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)

        Dim l_state As CParameterControl.e_DataState '*

        If initial Then

            l_state = CType(-1, CParameterControl.e_DataState)

            Me.BackColor = CStyleGuideColors.COLOR_BACKGROUND
            Me.lblHeader.BackColor = CStyleGuideColors.COLOR_NAVIGATION
            Me.Label2.BackColor = CStyleGuideColors.COLOR_NAVIGATION

            'parameter 1
            Me.CParameterControl1.Edit = a_args(1).Edit
            ' Only the initial pass binds the environment and argument to each control. Later
            ' passes just copy value, unit and edit text.
            Me.CParameterControl1.AppEnv = a_env
            Me.CParameterControl1.FuncArg = a_args(1)
            Me.CParameterControl1.DataState = l_state
            Me.CParameterControl1.Locked = True


            'parameter2
            Me.CParameterControl2.Edit = a_args(2).Edit
            Me.CParameterControl2.AppEnv = a_env
            Me.CParameterControl2.FuncArg = a_args(2)
            Me.CParameterControl2.DataState = l_state
            Me.CParameterControl2.Locked = True


            'parameter3
            Me.CParameterControl3.Edit = a_args(3).Edit
            Me.CParameterControl3.AppEnv = a_env
            Me.CParameterControl3.FuncArg = a_args(3)
            Me.CParameterControl3.DataState = l_state
            Me.CParameterControl3.Locked = True

            'parameter4
            Me.CParameterControl4.Edit = a_args(4).Edit
            Me.CParameterControl4.AppEnv = a_env
            Me.CParameterControl4.FuncArg = a_args(4)
            Me.CParameterControl4.DataState = l_state
            Me.CParameterControl4.Locked = True


            ' The bar graph is shown only when argument 7 is exactly 1. Any other value hides it.
            If a_args(C_SHOW_BARGRAPH).IntValue = 1 Then
                Me.ValueBar.Visible = True
            Else
                Me.ValueBar.Visible = False
            End If

        Else

            l_state = CType(-1, CParameterControl.e_DataState)

            'parameter 1
            Me.CParameterControl1.Edit = a_args(1).Edit
            Me.CParameterControl1.DblValue = a_args(1).DoubleValue
            Me.CParameterControl1.Unit = a_args(1).Unit
            Me.CParameterControl1.DataState = l_state
            Me.CParameterControl1.Locked = True


            'parameter2
            Me.CParameterControl2.Edit = a_args(2).Edit
            Me.CParameterControl2.DblValue = a_args(2).DoubleValue
            Me.CParameterControl2.Unit = a_args(2).Unit
            Me.CParameterControl2.DataState = l_state
            Me.CParameterControl2.Locked = True


            'parameter3
            Me.CParameterControl3.Edit = a_args(3).Edit
            Me.CParameterControl3.DblValue = a_args(3).DoubleValue
            Me.CParameterControl3.Unit = a_args(3).Unit
            Me.CParameterControl3.DataState = l_state
            Me.CParameterControl3.Locked = True

            'parameter4
            Me.CParameterControl4.Edit = a_args(4).Edit
            Me.CParameterControl4.DblValue = a_args(4).DoubleValue
            Me.CParameterControl4.Unit = a_args(4).Unit
            Me.CParameterControl4.DataState = l_state
            Me.CParameterControl4.Locked = True

            ' The bar scale follows the lower range (argument 2) and upper range (argument 3), and
            ' the bar shows argument 1.
            Me.ValueBar.ScaleMin = a_args(C_LOWER_RANGE).DoubleValue
            Me.ValueBar.ScaleMax = a_args(C_UPPER_RANGE).DoubleValue

            Me.ValueBar.Value = a_args(C_VALUE).DoubleValue

        End If


    End Sub

    'DDL DESCRIPTION SPECIFIC

    'read the measurement
    Private Sub ReadMeasurement()


        ' FunctionArguments(1) to (6) move down one place here, so the device read gets neither
        ' the counter at index 0 nor the bar graph flag at index 7.
        Dim l_args(5) As IFunctionArgument

        'the first argument is used for function internal storage

        l_args(0) = Me.FunctionArguments(1)
        l_args(1) = Me.FunctionArguments(2)
        l_args(2) = Me.FunctionArguments(3)
        l_args(3) = Me.FunctionArguments(4)
        l_args(4) = Me.FunctionArguments(5)
        l_args(5) = Me.FunctionArguments(6)


        m_State = eStates.ReadMeasurement

        Me.ReadFromDevice(l_args)
    End Sub


    Private Sub OperationWithDevice_Success() Handles MyBase.CommTransactionsFinished

        ' Only a finished read is handled here. Completions in any other state are ignored.
        Select Case m_State


            Case eStates.ReadMeasurement

                'read measurement from device

                Me.UpdateGUI(False, Me.FunctionArguments, Me.AppEnvironment)
                ' Index 0 holds the read counter and wraps within 0 to 999. For example 999
                ' becomes 1000 and is reset to 0.
                Me.FunctionArguments(0).IntValue += 1
                If Me.FunctionArguments(0).IntValue >= 1000 Then
                    Me.FunctionArguments(0).IntValue = 0
                End If


                'Now wait until the data have been transfered to the
                'DTM data model. Then update the GUI

                m_State = eStates.WaitingForDataModelUpdate


                ' This closes the polling loop. When the data model update finishes,
                ' DataToExternalControlUpdated starts the next read.
                MyBase.RaiseUpdateDataEvent()


        End Select
    End Sub

    Private Sub OperationWithDevice_Error(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        ' Any failed transaction ends the polling cycle. Nothing in this class starts it again.
        If Not m_State = eStates.NoAction Then
            m_State = eStates.NoAction
        End If

    End Sub

    ''' <summary>
    ''' A read is started again only while waiting for the data model. After an error the state is
    ''' NoAction, so the loop stays stopped.
    ''' </summary>
    Private Sub DataToExternalControlUpdated() Handles MyBase.UpdateDataToExternalControlFinished

        If m_State = eStates.WaitingForDataModelUpdate Then
            'Retrieve data from DTM
            ReadMeasurement()
        End If


    End Sub

End Class
