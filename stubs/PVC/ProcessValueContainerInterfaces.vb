' Stand-in for the interfaces of the trend recorder program ProcessValueContainer
' (ProcessValueContainer.Interfaces; outside code that can't be had here).
' The recorder loads the library's trend controls, its communicator and its load/save class by
' class name and talks to them only through these interfaces. The members are the ones the
' library's implementers name in their Implements clauses and the ones they call on the data
' managers the recorder hands them.
'
' The library also imports ProcessValueContainer, ProcessValueContainer.Enums,
' ProcessValueContainer.Component, PvcProject.AnalysisFunctions and IKS_TRENDING, but uses nothing
' from them, so they get no types here.
Namespace Global.ProcessValueContainer.Interfaces

    ''' <summary>
    ''' The recorded values of one device, held by the recorder and read by the trend controls.
    ''' Entries are data sets (the library's CTrendData) in recording order, index 0 the oldest.
    ''' </summary>
    Public Interface IDataManager
        ''' <summary>Identifies the recording (one device instance); the controls use it as a key.</summary>
        ReadOnly Property InstanceID() As String
        ''' <summary>Index of the data set chosen by the user (cursor), -1 when none is chosen.</summary>
        Function GetCurrentIndex() As Integer
        ''' <summary>The data set at a_Index, Nothing when there is none.</summary>
        Function GetDataByIndex(ByVal a_Index As Integer) As Object
        ''' <summary>The newest data set, Nothing when nothing has been recorded.</summary>
        Function GetLatestData() As Object
        ''' <summary>Index of the newest data set, -1 when nothing has been recorded.</summary>
        Function GetLatestDataIndex() As Integer
    End Interface

    ''' <summary>The view of the recorded values that a load/save class (ILoadSave) gets.</summary>
    Public Interface IDataManagerLoadSave
        ''' <summary>The data set at a_Index, Nothing when there is none.</summary>
        Function GetDataByIndex(ByVal a_Index As Integer) As Object
        ''' <summary>Index of the newest data set, -1 when nothing has been recorded.</summary>
        Function GetLatestDataIndex() As Integer
        ''' <summary>True when the load/save class may show its own dialogs (progress form).</summary>
        ReadOnly Property PrivateDialogsAllowed() As Boolean
        ''' <summary>Removes every data set (before a recording is loaded).</summary>
        Sub RemoveAllDataSynchronWithoutPath()
        ''' <summary>Appends the data sets a_DataSets in their order.</summary>
        Sub AddNewData(ByVal a_DataSets() As Object)
    End Interface

    ''' <summary>What the recorder needs from any control it shows.</summary>
    Public Interface IBaseControl
        ''' <summary>Hands the control the recorder's data; called before SetLanguage.</summary>
        Sub SetStorageManager(ByVal a_StorageManager As IDataManager)
        Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ''' <summary>The control's settings panel, Nothing when it has none.</summary>
        ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        ''' <summary>The control's own menu, Nothing when it has none.</summary>
        ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem
        ''' <summary>The (translated) name the recorder shows for the control.</summary>
        ReadOnly Property ControlName() As String
        ''' <summary>The (translated) name of the group the recorder files the control under.</summary>
        ReadOnly Property GroupName() As String
        ''' <summary>The smallest size the control can be shown at.</summary>
        Function GetMinSize() As System.Drawing.Size
    End Interface

    ''' <summary>A control that shows the recorded data sets.</summary>
    Public Interface ITrend
        Inherits IBaseControl
        ''' <summary>A new data set was recorded (IDataManager.GetLatestData).</summary>
        Sub UpdateRecordingData()
        ''' <summary>The cursor moved on to IDataManager.GetCurrentIndex.</summary>
        Sub UpdateToNextData()
        ''' <summary>The cursor moved back to IDataManager.GetCurrentIndex.</summary>
        Sub UpdateToPreviousData()
        ''' <summary>The cursor jumped to IDataManager.GetCurrentIndex (-1: none).</summary>
        Sub UpdateToSpecialData()
        ''' <summary>All data sets follow (UpdateAllData for each index, then UpdateAllDataEnd).</summary>
        Sub UpdateAllDataBegin()
        Sub UpdateAllData(ByVal index As Integer)
        Sub UpdateAllDataEnd()
    End Interface

    ''' <summary>A trend control as the recorder loads it by class name.</summary>
    Public Interface ITrendControl
        Inherits ITrend, IBaseControl
        ''' <summary>The (translated) name of the settings panel.</summary>
        ReadOnly Property ConfigControlName() As String
        ''' <summary>True when the recorder shows the settings panel at once.</summary>
        ReadOnly Property ShowConfigControlAtBeginning() As Boolean
        ''' <summary>True when the recorder shows the control at once.</summary>
        ReadOnly Property ShowYourselfAtBeginning() As Boolean
    End Interface

    ''' <summary>Reads data sets from the device for the recorder.</summary>
    Public Interface ICommunicator
        ''' <summary>The communicator's settings panel, Nothing when it has none.</summary>
        ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl
        ''' <summary>The communicator's own menu, Nothing when it has none.</summary>
        ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem
        ''' <summary>The dictionaries the recorder loads into the translator it passes to SetLanguage.</summary>
        Property DictionaryNames() As String()
        ''' <summary>Hands over the host's environment and arguments and the control events are raised on.</summary>
        Sub SetCommunication(ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment, ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_InvokeControl As System.Windows.Forms.Control)
        ''' <summary>Starts reading one data set; False when no read could be started.</summary>
        Function ReadDataSetFromFieldDevice() As Boolean
        Sub CancelCommunication()
        Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ''' <summary>A data set has been read (raised once per ReadDataSetFromFieldDevice that succeeds).</summary>
        Event DataSetReadingFinished(ByVal DataSet As Object)
        ''' <summary>A read failed.</summary>
        Event CommError(ByVal a_ErrorMsg As String)
    End Interface

    ''' <summary>Saves and loads a recording.</summary>
    Public Interface ILoadSave
        Sub Save(ByVal a_DataManager As IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Int32)
        Sub Load(ByVal a_DataManager As IDataManagerLoadSave, ByVal a_Filename As String, ByVal a_FilterIndex As Int32)
        ReadOnly Property LoadDefaultPath() As String
        ''' <summary>File dialog filter, e.g. "... (*.dat)|*.dat".</summary>
        ReadOnly Property LoadFilter() As String
        ReadOnly Property SaveDefaultPath() As String
        ReadOnly Property SaveFilter() As String
        ''' <summary>The file extension, with the dot.</summary>
        ReadOnly Property DefaultFileType() As String
        ReadOnly Property DefaultFileName() As String
    End Interface

End Namespace
