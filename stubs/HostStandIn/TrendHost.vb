' Host stand-in, trend mode: stands in for the trend recorder program (ProcessValueContainer; outside
' code that can't be had here) that loads the library's recorder plug-ins by class name. It creates
' the communicator (CPVCCommunicator) with the host's communication to the device stand-in and the
' argument list [Job CPVCCommunicator] of the host data, shows its config control, reads data sets
' in a loop into its own data manager (the recorded data sets by time), hands that to the trend
' controls it creates by class name (SetStorageManager, SetLanguage, then the Update calls), and
' saves and loads a recording through the load/save class (CPVCLoadSave).
Imports System.IO
Imports System.Reflection
Imports ProcessValueContainer.Interfaces

''' <summary>The trend recorder: the communicator, the trend controls and the recorded data sets.</summary>
Public Class TrendHost
    Implements IDataManager, IDataManagerLoadSave, IDisposable

#Region "Constants"

    ''' <summary>The communicator's argument list in the host data.</summary>
    Public Const JOB_COMMUNICATOR As String = "CPVCCommunicator"
    Public Const CLASS_COMMUNICATOR As String = "CPVCCommunicator"
    Public Const CLASS_LOAD_SAVE As String = "CPVCLoadSave"
    ''' <summary>The trend controls the recorder loads, by class name.</summary>
    Public Shared ReadOnly TREND_CLASSES As String() = {
        "CSensorTrend", "CDistanceValue", "CLevel", "CLevelLinValue", "CDistanceLinValue", "CVolumeValue", "CMassValue",
        "CUllageVolumeValue", "CUllageMassValue", "CVolumeFlowValue", "CReflectionValue",
        "CLoopCurrent", "CMaxPeakAmplitude", "CTemperature", "RecordingTimeInterval",
        "CTracking", "ErrorTracking",
        "CSpectrumDisplay", "CEmptySpectrumDisplay", "CCorrectedSpectrumDisplay", "CTimeSignalDisplay"}

#End Region

    Public ReadOnly Host As Host
    Public ReadOnly Communicator As ICommunicator
    Public ReadOnly LoadSave As ILoadSave
    Public ReadOnly Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator
    ''' <summary>The trend controls by class name, in the order of TREND_CLASSES.</summary>
    Public ReadOnly TrendControls As New Dictionary(Of String, ITrendControl)
    ''' <summary>The recorded data sets (the library's CTrendData), oldest first.</summary>
    Public ReadOnly DataSets As New List(Of Object)
    ''' <summary>Every CommError the communicator raised.</summary>
    Public ReadOnly CommErrors As New List(Of String)
    ''' <summary>The window the communicator raises its events on; it shows the config and trend controls.</summary>
    Public ReadOnly Window As Form

    Private ReadOnly m_InstanceID As String = "TrendHost " & Guid.NewGuid().ToString("N")
    Private ReadOnly m_Library As Assembly
    Private WithEvents m_Timer As New Timer()
    Private m_CurrentIndex As Integer = -1
    Private m_Recording As Boolean
    Private m_Tabs As TabControl

    ''' <summary>The time between two reads while recording (ms).</summary>
    Public Property Interval As Integer
        Get
            Return m_Timer.Interval
        End Get
        Set(ByVal value As Integer)
            m_Timer.Interval = Math.Max(1, value)
        End Set
    End Property

    ''' <summary>
    ''' Loads the plug-ins of the library for the host's device: the communicator gets the host's
    ''' environment, the argument list and the window; every trend control gets this data manager
    ''' first, then the translator with the communicator's dictionaries.
    ''' </summary>
    Public Sub New(ByVal a_Host As Host)
        Host = a_Host
        m_Library = Assembly.Load(Host.LibraryName)
        Interval = 200
        Window = New Form() With {.Text = "Trend recorder", .ClientSize = New Size(900, 600)}
        Window.CreateControl()

        Communicator = CType(CreateByName(CLASS_COMMUNICATOR), ICommunicator)
        Dim l_Built As FunctionArgument() = Host.Data.BuildArguments(JOB_COMMUNICATOR, Host.ParametersByID)
        Dim l_Args(l_Built.Length - 1) As IFunctionArgument
        Array.Copy(l_Built, l_Args, l_Built.Length)
        Host.Arguments = l_Args
        If Host.Device IsNot Nothing Then
            Host.Device.Behaviours.OfType(Of DeviceProcessValues)().Single().Measuring = True
        End If
        Communicator.SetCommunication(Host.Environment, l_Args, Window)
        AddHandler Communicator.DataSetReadingFinished, AddressOf OnDataSet
        AddHandler Communicator.CommError, AddressOf OnCommError

        Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(Host.Environment)
        For Each l_Name As String In Communicator.DictionaryNames
            Translator.AddDictionaryFile(l_Name)
        Next
        Communicator.SetLanguage(Translator)

        For Each l_Class As String In TREND_CLASSES
            Dim l_Control As ITrendControl = CType(CreateByName(l_Class), ITrendControl)
            l_Control.SetStorageManager(Me)
            l_Control.SetLanguage(Translator)
            TrendControls(l_Class) = l_Control
        Next
        LoadSave = CType(CreateByName(CLASS_LOAD_SAVE), ILoadSave)
        ' ILoadSave has no SetLanguage; the load/save class offers one for its progress texts.
        Dim l_SetLanguage As MethodInfo = LoadSave.GetType().GetMethod("SetLanguage", {GetType(JALDETO.GUI.CJaldetoPrivateGUITranslator)})
        If l_SetLanguage IsNot Nothing Then
            l_SetLanguage.Invoke(LoadSave, {Translator})
        End If
        BuildWindow()
    End Sub

    ''' <summary>A public class of the library by name, made with its parameterless constructor.</summary>
    Private Function CreateByName(ByVal a_Class As String) As Object
        Return Activator.CreateInstance(m_Library.GetType(Host.LibraryNamespace & "." & a_Class, True))
    End Function

#Region "Recording"

    ''' <summary>True while data sets are read one after another.</summary>
    Public ReadOnly Property Recording As Boolean
        Get
            Return m_Recording
        End Get
    End Property

    ''' <summary>Starts reading one data set; False when the communicator can't start one now.</summary>
    Public Function ReadDataSet() As Boolean
        Return Communicator.ReadDataSetFromFieldDevice()
    End Function

    ''' <summary>Reads data sets one after another (Interval apart) until StopRecording.</summary>
    Public Sub StartRecording()
        m_Recording = True
        If Not ReadDataSet() Then
            m_Timer.Start()
        End If
    End Sub

    Public Sub StopRecording()
        m_Recording = False
        m_Timer.Stop()
        Communicator.CancelCommunication()
    End Sub

    ''' <summary>A data set arrived: it becomes the newest entry and the current one, every control shows it.</summary>
    Private Sub OnDataSet(ByVal a_DataSet As Object)
        DataSets.Add(a_DataSet)
        m_CurrentIndex = DataSets.Count - 1
        For Each l_Control As ITrendControl In TrendControls.Values
            l_Control.UpdateRecordingData()
        Next
        If m_Recording Then
            m_Timer.Start()
        End If
    End Sub

    ''' <summary>A read failed: recording stops.</summary>
    Private Sub OnCommError(ByVal a_ErrorMsg As String)
        CommErrors.Add(a_ErrorMsg)
        m_Recording = False
        m_Timer.Stop()
        Console.WriteLine("Communication error: " & a_ErrorMsg)
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        If m_Recording AndAlso ReadDataSet() Then
            m_Timer.Stop()
        End If
    End Sub

#End Region

#Region "Playback"

    ''' <summary>Hands every control all data sets again (as after loading a recording).</summary>
    Public Sub ShowAllData()
        For Each l_Control As ITrendControl In TrendControls.Values
            l_Control.UpdateAllDataBegin()
            For i As Integer = 0 To DataSets.Count - 1
                l_Control.UpdateAllData(i)
            Next
            l_Control.UpdateAllDataEnd()
        Next
    End Sub

    ''' <summary>Moves the cursor to a data set (-1: none).</summary>
    Public Sub MoveTo(ByVal a_Index As Integer)
        m_CurrentIndex = a_Index
        For Each l_Control As ITrendControl In TrendControls.Values
            l_Control.UpdateToSpecialData()
        Next
    End Sub

    ''' <summary>Moves the cursor one data set on (a_Step 1) or back (-1).</summary>
    Public Sub MoveBy(ByVal a_Step As Integer)
        Dim l_Index As Integer = m_CurrentIndex + a_Step
        If l_Index < 0 OrElse l_Index >= DataSets.Count Then
            Return
        End If
        m_CurrentIndex = l_Index
        For Each l_Control As ITrendControl In TrendControls.Values
            If a_Step > 0 Then
                l_Control.UpdateToNextData()
            Else
                l_Control.UpdateToPreviousData()
            End If
        Next
    End Sub

#End Region

#Region "Save and load"

    ''' <summary>Saves the recording (a_File, and more files beside it for a long one).</summary>
    Public Sub Save(ByVal a_File As String)
        LoadSave.Save(Me, a_File, 1)
    End Sub

    ''' <summary>Loads a recording in place of the data sets; the newest becomes the current one, every control shows them.</summary>
    Public Sub Load(ByVal a_File As String)
        LoadSave.Load(Me, a_File, 1)
        m_CurrentIndex = DataSets.Count - 1
        ShowAllData()
    End Sub

#End Region

#Region "IDataManager, IDataManagerLoadSave"

    Public ReadOnly Property InstanceID As String Implements IDataManager.InstanceID
        Get
            Return m_InstanceID
        End Get
    End Property

    Public Function GetCurrentIndex() As Integer Implements IDataManager.GetCurrentIndex
        Return m_CurrentIndex
    End Function

    Public Function GetDataByIndex(ByVal a_Index As Integer) As Object Implements IDataManager.GetDataByIndex, IDataManagerLoadSave.GetDataByIndex
        If a_Index < 0 OrElse a_Index >= DataSets.Count Then
            Return Nothing
        End If
        Return DataSets(a_Index)
    End Function

    Public Function GetLatestData() As Object Implements IDataManager.GetLatestData
        Return GetDataByIndex(DataSets.Count - 1)
    End Function

    Public Function GetLatestDataIndex() As Integer Implements IDataManager.GetLatestDataIndex, IDataManagerLoadSave.GetLatestDataIndex
        Return DataSets.Count - 1
    End Function

    Public ReadOnly Property PrivateDialogsAllowed As Boolean Implements IDataManagerLoadSave.PrivateDialogsAllowed
        Get
            Return Host.Environment.DialogsEnabled
        End Get
    End Property

    Public Sub RemoveAllDataSynchronWithoutPath() Implements IDataManagerLoadSave.RemoveAllDataSynchronWithoutPath
        DataSets.Clear()
        m_CurrentIndex = -1
    End Sub

    Public Sub AddNewData(ByVal a_DataSets() As Object) Implements IDataManagerLoadSave.AddNewData
        DataSets.AddRange(a_DataSets)
    End Sub

#End Region

#Region "Window"

    ''' <summary>
    ''' Buttons for recording, the cursor, saving and loading; a page for the communicator's config
    ''' control, one per trend control and one per (shared) config control.
    ''' </summary>
    Private Sub BuildWindow()
        m_Tabs = New TabControl() With {.Dock = DockStyle.Fill}
        AddPage("Communication", Communicator.ConfigControl)
        For Each l_Pair As KeyValuePair(Of String, ITrendControl) In TrendControls
            AddPage(l_Pair.Value.GroupName & ": " & l_Pair.Value.ControlName, CType(l_Pair.Value, Control))
        Next
        For Each l_Control As ITrendControl In TrendControls.Values
            If l_Control.ConfigControl IsNot Nothing AndAlso l_Control.ConfigControl.Parent Is Nothing Then
                AddPage(If(l_Control.ConfigControlName, l_Control.ControlName), l_Control.ConfigControl)
            End If
        Next
        Dim l_Bar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True}
        AddButton(l_Bar, "Record", Sub() StartRecording())
        AddButton(l_Bar, "Stop", Sub() StopRecording())
        AddButton(l_Bar, "<", Sub() MoveBy(-1))
        AddButton(l_Bar, ">", Sub() MoveBy(1))
        AddButton(l_Bar, "Save...", Sub() AskFile(New SaveFileDialog(), AddressOf Save))
        AddButton(l_Bar, "Load...", Sub() AskFile(New OpenFileDialog(), AddressOf Load))
        Window.Controls.Add(m_Tabs)
        Window.Controls.Add(l_Bar)
        AddHandler Window.FormClosed, Sub(s, e) StopRecording()
    End Sub

    Private Sub AddPage(ByVal a_Text As String, ByVal a_Control As Control)
        If a_Control Is Nothing Then
            Return
        End If
        Dim l_Page As New TabPage(a_Text)
        a_Control.Dock = DockStyle.Fill
        l_Page.Controls.Add(a_Control)
        m_Tabs.TabPages.Add(l_Page)
    End Sub

    Private Shared Sub AddButton(ByVal a_Bar As Control, ByVal a_Text As String, ByVal a_Action As Action)
        Dim l_Button As New Button() With {.Text = a_Text, .AutoSize = True}
        AddHandler l_Button.Click, Sub(s, e) a_Action()
        a_Bar.Controls.Add(l_Button)
    End Sub

    Private Sub AskFile(ByVal a_Dialog As FileDialog, ByVal a_Action As Action(Of String))
        Using a_Dialog
            a_Dialog.Filter = If(TypeOf a_Dialog Is SaveFileDialog, LoadSave.SaveFilter, LoadSave.LoadFilter)
            a_Dialog.InitialDirectory = If(TypeOf a_Dialog Is SaveFileDialog, LoadSave.SaveDefaultPath, LoadSave.LoadDefaultPath)
            a_Dialog.FileName = LoadSave.DefaultFileName & LoadSave.DefaultFileType
            If a_Dialog.ShowDialog(Window) = DialogResult.OK Then
                a_Action(a_Dialog.FileName)
            End If
        End Using
    End Sub

    ''' <summary>Brings a trend control's page to the front.</summary>
    Public Sub ShowControl(ByVal a_Class As String)
        m_Tabs.SelectedTab = CType(CType(TrendControls(a_Class), Control).Parent, TabPage)
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        StopRecording()
        m_Timer.Dispose()
        CType(LoadSave, IDisposable).Dispose()
        Window.Dispose()
    End Sub

#Region "Program"

    Public Const USAGE As String = "HostStandIn --trend [seconds] [--interval ms] [--time-signal] [--device item=value] [--table type[:level/value,...]] [--file rec.dat] [--screenshots folder] [--close-after seconds]"

    ''' <summary>
    ''' HostStandIn --trend [seconds] [options] (USAGE): with the device's values changed first (--device)
    ''' and its conversion table made new (--table: the type and its pairs, level in m / value; without
    ''' pairs the table's values stay, in the type's unit),
    ''' records for the seconds (default 5), saves the recording and loads it again, shows each
    ''' display in turn (a screenshot of each into the folder) and stays open until closed.
    ''' </summary>
    Public Shared Function Run(ByVal a_CmdArgs As String()) As Integer
        Dim l_Seconds As Double = 5
        Dim l_Interval As Integer = 200
        Dim l_TimeSignal As Boolean = False
        Dim l_File As String = Nothing
        Dim l_Shots As String = Nothing
        Dim l_CloseAfter As Double = -1
        Dim l_DeviceSets As New List(Of String)
        Dim l_Table As String = Nothing
        Dim i As Integer = 1
        If i < a_CmdArgs.Length AndAlso Not a_CmdArgs(i).StartsWith("--") Then
            l_Seconds = FunctionArgument.ToDouble(a_CmdArgs(i))
            i += 1
        End If
        While i < a_CmdArgs.Length
            Dim l_Next As String = If(i + 1 < a_CmdArgs.Length, a_CmdArgs(i + 1), Nothing)
            Select Case a_CmdArgs(i)
                Case "--interval" : l_Interval = CInt(FunctionArgument.ToDouble(l_Next)) : i += 1
                Case "--time-signal" : l_TimeSignal = True
                Case "--file" : l_File = Path.GetFullPath(l_Next) : i += 1
                Case "--screenshots" : l_Shots = l_Next : i += 1
                Case "--close-after" : l_CloseAfter = FunctionArgument.ToDouble(l_Next) : i += 1
                Case "--device" : l_DeviceSets.Add(l_Next) : i += 1
                Case "--table" : l_Table = l_Next : i += 1
                Case Else
                    Console.WriteLine(USAGE)
                    Return 2
            End Select
            i += 1
        End While

        Application.EnableVisualStyles()
        Dim l_Host As New Host(True, Nothing, l_DeviceSets)
        l_Host.Environment.Scripted = True
        If l_Table IsNot Nothing Then
            SetTable(l_Host.Device, l_Table)
        End If
        Using l_Trend As New TrendHost(l_Host)
            l_Trend.Interval = l_Interval
            If l_TimeSignal Then
                CType(l_Trend.Communicator.ConfigControl.Controls.Find("CheckBoxReadTimeSignal", True)(0), CheckBox).Checked = True
            End If
            Dim l_Steps As New Queue(Of Action)
            l_Steps.Enqueue(Sub()
                                Console.WriteLine("Recording for " & l_Seconds & " s ...")
                                l_Trend.StartRecording()
                            End Sub)
            l_Steps.Enqueue(Sub()
                                l_Trend.StopRecording()
                                Console.WriteLine("Recorded " & l_Trend.DataSets.Count & " data sets.")
                                If l_Trend.DataSets.Count = 0 Then
                                    Return
                                End If
                                If l_File Is Nothing Then
                                    ' The recorder's own default file name, in a temp folder.
                                    l_File = Path.Combine(Path.GetTempPath(), "TrendHost", l_Trend.LoadSave.DefaultFileName & "." & l_Trend.LoadSave.DefaultFileType.TrimStart("."c))
                                End If
                                Directory.CreateDirectory(Path.GetDirectoryName(l_File))
                                l_Trend.Save(l_File)
                                Console.WriteLine("Saved to " & l_File)
                                l_Trend.Load(l_File)
                                Console.WriteLine("Loaded " & l_Trend.DataSets.Count & " data sets from " & l_File)
                            End Sub)
            For Each l_Class As String In TREND_CLASSES
                Dim l_Name As String = l_Class
                l_Steps.Enqueue(Sub()
                                    l_Trend.ShowControl(l_Name)
                                    Console.WriteLine("Showing " & l_Name & ": " & l_Trend.TrendControls(l_Name).ControlName)
                                End Sub)
                If l_Shots IsNot Nothing Then
                    l_Steps.Enqueue(Sub() l_Trend.Screenshot(Path.Combine(l_Shots, l_Name.Replace("+", ".") & ".png")))
                End If
            Next
            If l_CloseAfter >= 0 Then
                l_Steps.Enqueue(Sub() l_Trend.Window.Close())
            End If
            Dim l_Step As New Timer() With {.Interval = CInt(l_Seconds * 1000)}
            AddHandler l_Step.Tick, Sub(s, e)
                                        l_Step.Interval = If(l_Steps.Count > 1, 300, CInt(Math.Max(l_CloseAfter, 0.1) * 1000))
                                        If l_Steps.Count > 0 Then
                                            l_Steps.Dequeue()()
                                        Else
                                            l_Step.Stop()
                                        End If
                                    End Sub
            AddHandler l_Trend.Window.Shown, Sub(s, e)
                                                 l_Steps.Dequeue()()
                                                 l_Step.Start()
                                             End Sub
            Application.Run(l_Trend.Window)
            l_Step.Dispose()
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Makes the device's conversion table new from "type[:level/value,...]" (e.g. "6:0/0,12/12000"),
    ''' in the units the table screens write: the length unit ConversionLengthUnit, the value's unit
    ''' by the type (4 ConversionLengthUnit, 5 ConversionVolumeUnit, 6 ConversionMassUnit, 10
    ''' ConversionFlowUnit); without pairs the table's values stay.
    ''' </summary>
    Private Shared Sub SetTable(ByVal a_Device As DeviceStandIn, ByVal a_Text As String)
        Dim l_Table As DeviceConversionTable = a_Device.Behaviours.OfType(Of DeviceConversionTable)().Single()
        Dim l_Parts As String() = a_Text.Split(":"c)
        Dim l_Type As Integer = CInt(FunctionArgument.ToDouble(l_Parts(0)))
        Dim l_Values As Double()
        If l_Parts.Length > 1 Then
            l_Values = l_Parts(1).Split(","c, "/"c).Select(Function(v) FunctionArgument.ToDouble(v)).ToArray()
        Else
            l_Values = l_Table.Pairs().SelectMany(Function(p) {p.Length, p.Conversion}).ToArray()
        End If
        Dim l_UnitItem As String = If(l_Type = 5, "ConversionVolumeUnit", If(l_Type = 6, "ConversionMassUnit", If(l_Type = 10, "ConversionFlowUnit", "ConversionLengthUnit")))
        l_Table.SetTable(l_Type, CInt(FunctionArgument.ToDouble(a_Device.Item("ConversionLengthUnit"))), CInt(FunctionArgument.ToDouble(a_Device.Item(l_UnitItem))), l_Values)
    End Sub

    ''' <summary>Saves a picture of the window as it is on the screen.</summary>
    Public Sub Screenshot(ByVal a_File As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(a_File)))
        Window.Refresh()
        Host.SaveScreenshot(Window, a_File)
    End Sub

#End Region

End Class
