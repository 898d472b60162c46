' ImportExport (CImportExport) from the host stand-in, and the recording file format it reads and
' writes (COW7400RecordingFile with its header and blocks). The wizard runs without private dialogs:
' its file is a fixed .cfg file in the user's Personal folder, which ./run-tests points at a
' temp folder (HOME). Every other file lies in a temp folder of the test.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class ImportExportTests

#Region "Helpers"

    Private Shared s_FixedFile As String

    ''' <summary>
    ''' The fixed file of the wizard without private dialogs, only in a temp folder: the .cfg file an
    ''' offline export writes there.
    ''' </summary>
    Private Shared Function FixedFile() As String
        If s_FixedFile Is Nothing Then
            Dim l_Folder As String = Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
            Assert.True(l_Folder.StartsWith(Path.GetFullPath(Path.GetTempPath())), "HOME must be a temp folder (./run-tests sets it): " & l_Folder)
            Dim l_Before As String() = Directory.GetFiles(l_Folder, "*.cfg")
            Export(NewWizardHost(False), "", "")
            s_FixedFile = Directory.GetFiles(l_Folder, "*.cfg").Except(l_Before).DefaultIfEmpty(l_Before.FirstOrDefault()).Single()
        End If
        Return s_FixedFile
    End Function

    Private Shared Function NewTempFolder() As String
        Dim l_Folder As String = Path.Combine(Path.GetTempPath(), "ie-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(l_Folder)
        Return l_Folder
    End Function

    ''' <summary>A host without private dialogs whose device answers on this thread.</summary>
    Private Shared Function NewWizardHost(ByVal a_Online As Boolean) As Host
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim l_Host As Host = NewHost(a_Online)
        l_Host.Environment.DialogsEnabled = False
        If a_Online Then
            l_Host.Device.ResponseDelay = 1
        End If
        Return l_Host
    End Function

    ''' <summary>A control of the wizard by its (Friend WithEvents) name.</summary>
    Private Shared Function Part(Of T)(ByVal a_Control As CImportExport, ByVal a_Name As String) As T
        Return CType(GetType(CImportExport).GetProperty(a_Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(a_Control, Nothing), T)
    End Function

    ''' <summary>Presses Next (Finish on the last step) on the wizard bar.</summary>
    Private Shared Sub PressNext(ByVal a_Control As CImportExport)
        Dim l_Button As Button = a_Control.ProgressBar.Controls.OfType(Of Button)().Single(Function(b) b.Text.StartsWith("Next") OrElse b.Text = "Finish")
        Assert.True(l_Button.Enabled, "Next is disabled")
        l_Button.PerformClick()
    End Sub

    Private Shared Function Behaviour(ByVal a_Host As Host) As DeviceBlockTransfer
        Return a_Host.Device.Behaviours.OfType(Of DeviceBlockTransfer)().Single()
    End Function

    Private Shared Function Table(ByVal a_Host As Host) As DeviceConversionTable
        Return a_Host.Device.Behaviours.OfType(Of DeviceConversionTable)().Single()
    End Function

    ''' <summary>Runs an export through the wizard into the fixed file.</summary>
    Private Shared Sub Export(ByVal a_Host As Host, ByVal a_FileComment As String, ByVal a_Comment As String)
        Dim l_Control As CImportExport = CType(a_Host.Start("ImportExport"), CImportExport)
        Using l_Form As Form = a_Host.CreateForm(l_Control, "ImportExport")
            l_Form.Show()
            Part(Of RadioButton)(l_Control, "rgb_Export").Checked = True
            PressNext(l_Control)
            If a_Host.Device IsNot Nothing Then
                ' Online the table and the empty spectrum are read from the device first.
                Assert.True(WaitFor(Function() Part(Of Label)(l_Control, "lbl_MethodFinishedExport").Visible, 10000), "the device read did not end")
                PressNext(l_Control)
            End If
            Assert.Equal(3, l_Control.CurrentStep)
            Part(Of TextBox)(l_Control, "tbx_FileCommentExport").Text = a_FileComment
            Part(Of TextBox)(l_Control, "tbx_EnterCommentExport").Text = a_Comment
            PressNext(l_Control)
            Assert.Equal(1, l_Control.CurrentStep)
            l_Form.Close()
        End Using
    End Sub

    ''' <summary>Starts an import of the fixed file through the wizard and moves to its block choice (step 2).</summary>
    Private Shared Function StartImport(ByVal a_Host As Host, ByRef a_Form As Form) As CImportExport
        Dim l_Control As CImportExport = CType(a_Host.Start("ImportExport"), CImportExport)
        a_Form = a_Host.CreateForm(l_Control, "ImportExport")
        a_Form.Show()
        Part(Of RadioButton)(l_Control, "rgb_Import").Checked = True
        PressNext(l_Control)
        Return l_Control
    End Function

    ''' <summary>A recording file with one block of each kind the wizard writes.</summary>
    Private Shared Function NewRecordingFile(ByVal a_Tag As String, ByVal a_Time As DateTime) As COW7400RecordingFile
        Dim l_File As New COW7400RecordingFile(CType(Nothing, IAppEnvironment))
        l_File.HeaderBlock.Identification = "RAD 80G DAT2.00"
        l_File.HeaderBlock.Comment = "header comment"
        l_File.HeaderBlock.Description = "bench device"
        l_File.HeaderBlock.SerialNumber = "SN-1"
        l_File.HeaderBlock.DeviceType = 3
        Dim l_Config As New CRecordingFileConfigData()
        l_Config.TimeStamp = a_Time
        l_Config.TAG = a_Tag
        l_Config.TankHeight = 17.5F
        l_Config.LengthUnitClassUnitCode = 17708
        l_File.AddConfigBlock(l_Config)
        Dim l_Table As New CRecordingFileLinTable(5, 2, New Single() {1.0F, 9.5F}, New Single() {2.0F, 70.0F})
        l_Table.TimeStamp = a_Time
        l_File.AddConvTable(l_Table)
        Dim l_Record As New List(Of Byte)({0, 0, 0, 1, 4, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, &H41, &HA0, 0, 0, 0, 1, 0, 0})
        l_Record.AddRange({0, 0, &H30, &H39, 0, 200})
        l_File.AddEmptySpecDataBlock(New CRecordingFileEmptySpectrumData(l_Record.ToArray(), True))
        l_File.AddCommentBlock(New CRecordingFileCommentData("block comment"))
        Return l_File
    End Function

    Private Shared Sub Append(ByVal a_Path As String, ByVal a_Bytes As Byte())
        Using l_Stream As New FileStream(a_Path, FileMode.Append)
            l_Stream.Write(a_Bytes, 0, a_Bytes.Length)
        End Using
    End Sub

#End Region

#Region "The job"

    <Fact>
    Public Sub ImportExport_Online_ExportsConfigurationTableAndSpectrum_AndTheImportWritesThemBack()
        File.Delete(FixedFile())
        Dim l_Host As Host = NewWizardHost(True)
        l_Host.Parameter("1710").Value = "LT_4711"
        l_Host.Parameter("1711").Value = "14.5"
        Table(l_Host).SetTable(5, 17709, 17451, 0.5, 0, 10, 95)
        l_Host.Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "4"
        Behaviour(l_Host).RecordEmptySpectrum(0, 20)
        Export(l_Host, "round trip", "written online")

        Dim l_File As New COW7400RecordingFile(FixedFile(), l_Host.Environment)
        Assert.Equal("round trip", l_File.HeaderBlock.Comment.Trim())
        Assert.Equal(14.5F, l_File.GetConfigBlock(0).TankHeight)
        Assert.Equal(New Single() {0.5F, 10.0F}, l_File.GetConversionBlock(0).MeasuredDistance)
        Assert.Equal(New Single() {0.0F, 95.0F}, l_File.GetConversionBlock(0).LinearizedDistance)
        Assert.True(l_File.GetEmptySpectrumBlock(0).IsValidBlock())

        ' A second device with another spectrum takes the configuration, table and spectrum back from the file.
        Dim l_Target As Host = NewWizardHost(True)
        l_Target.Device.Item(DeviceBlockTransfer.ITEM_DISTANCE) = "8"
        Behaviour(l_Target).RecordEmptySpectrum(0, 20)
        l_Target.Device.Item("IE_CurrentOutputMode") = "2"
        Dim l_Form As Form = Nothing
        Dim l_Control As CImportExport = StartImport(l_Target, l_Form)
        Using l_Form
            Assert.True(Part(Of CheckBox)(l_Control, "cbx_ConfigurationDataImport").Checked)
            Assert.True(Part(Of CheckBox)(l_Control, "cbx_Conversion_Table").Checked)
            Assert.True(Part(Of CheckBox)(l_Control, "cbx_Empty_Spectrum").Checked)
            PressNext(l_Control)
            Assert.True(WaitFor(Function() Part(Of Label)(l_Control, "lbl_MethodFinishedImport").Visible, 10000), "the device write did not end")
            l_Form.Close()
        End Using
        Assert.Equal("LT_4711", l_Target.Parameter("1710").Value.Trim())
        Assert.Equal(14.5, l_Target.Parameter("1711").DoubleValue)
        Dim l_Log As String = String.Join(",", l_Target.Device.WriteLog)
        Assert.Contains("ConversionTableType=5,", l_Log)
        Assert.Contains("ConversionTableEntry_Index=1,ConversionTableEntry_LengthUnit=17709,ConversionTableEntry_Length=10,ConversionTableEntry_ConversionUnit=17451,ConversionTableEntry_Conversion=95", l_Log)
        ' The type write cleared the target's own table (0/0, 5/500); the entries made it the file's.
        Assert.Equal({"0.5/0", "10/95"}, Table(l_Target).PairTexts())
        ' What lies between CURRENT_OUTPUT_START and _END is set to its default for the table write and restored after it.
        Dim l_Writes As List(Of String) = l_Target.Device.WriteLog
        Assert.InRange(l_Writes.IndexOf("IE_CurrentOutputMode=0"), 0, l_Writes.IndexOf("ConversionTableType=5"))
        Assert.InRange(l_Writes.LastIndexOf("IE_CurrentOutputMode=2"), l_Writes.FindLastIndex(Function(w) w.StartsWith("ConversionTableEntry")), l_Writes.Count)
        Dim l_Lines As UInteger() = Behaviour(l_Target).EmptySpectrum()
        Assert.Equal(200, Array.IndexOf(l_Lines, l_Lines.Max()))
    End Sub

    <Fact>
    Public Sub ImportExport_Offline_ExportsTheConfiguration_AndTheImportCopiesItConvertingTheUnits()
        File.Delete(FixedFile())
        Dim l_Host As Host = NewWizardHost(False)
        l_Host.Parameter("1862").Value = "17708"
        l_Host.Parameter("1711").Value = "40"
        l_Host.Parameter("1658").Value = "2"
        Export(l_Host, "offline export", "no device")

        Dim l_Target As Host = NewWizardHost(False)
        Dim l_Form As Form = Nothing
        Dim l_Control As CImportExport = StartImport(l_Target, l_Form)
        Using l_Form
            ' Table and spectrum are online only.
            Assert.True(Part(Of CheckBox)(l_Control, "cbx_ConfigurationDataImport").Checked)
            Assert.False(Part(Of CheckBox)(l_Control, "cbx_Conversion_Table").Enabled)
            Assert.False(Part(Of CheckBox)(l_Control, "cbx_Empty_Spectrum").Enabled)
            PressNext(l_Control)
            Assert.Equal("offline export", Part(Of TextBox)(l_Control, "tbx_FileCommentImport").Text.Trim())
            Assert.Equal("no device", Part(Of TextBox)(l_Control, "tbx_CommentBlockImport").Text)
            PressNext(l_Control)
            Assert.Equal(1, l_Control.CurrentStep)
            l_Form.Close()
        End Using
        Assert.Equal(17708, l_Target.Parameter("1862").IntValue)
        Assert.Equal(40.0, l_Target.Parameter("1711").DoubleValue)
        Assert.Equal(2.0, l_Target.Parameter("1658").DoubleValue)
        ' The length group goes from m to ft, the velocity unit follows the length unit (ft/min).
        Assert.Equal(7 / 0.3048, l_Target.Parameter("8070").DoubleValue, 4)
        Assert.Equal(17268, l_Target.Parameter("8061").IntValue)
        Assert.Null(l_Target.Device)
    End Sub

    <Fact>
    Public Sub ImportExport_AFileThatIsNoRecordingFileIsRefusedWithItsMessage_AndTheWizardGoesBackToStep1()
        File.WriteAllText(FixedFile(), "This is a text file, renamed to .cfg; it holds no recording data at all." & New String("x"c, 200))
        Dim l_Host As Host = NewWizardHost(False)
        Dim l_Form As Form = Nothing
        Dim l_Control As CImportExport = StartImport(l_Host, l_Form)
        Using l_Form
            Assert.Equal(1, l_Control.CurrentStep)
            Assert.Equal("Error: Wrong File Identification: This is a text f", l_Host.Environment.Messages.Last())

            ' A recording file with a block of an unknown kind.
            NewRecordingFile("T", DateTime.Now).Save(FixedFile())
            Append(FixedFile(), New Byte() {&H77, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0})
            PressNext(l_Control)
            Assert.Equal(1, l_Control.CurrentStep)
            Assert.Equal("Error: Corrupt configuration file!", l_Host.Environment.Messages.Last())
            Assert.False(Part(Of Panel)(l_Control, "pnl_Step2_Import").Visible)
            l_Form.Close()
        End Using
    End Sub

#End Region

#Region "The recording file"

    <Fact>
    Public Sub RecordingFile_SaveAndLoad_KeepTheHeaderAndEveryBlock()
        Dim l_Folder As String = NewTempFolder()
        Try
            Dim l_Time As New DateTime(2026, 3, 1, 10, 20, 30)
            Dim l_Path As String = Path.Combine(l_Folder, "a.cfg")
            Dim l_Written As COW7400RecordingFile = NewRecordingFile("TAG_1", l_Time)
            Dim l_Record As Byte() = l_Written.GetEmptySpectrumBlock(0).GetByteArrayToWriteToDevice()
            l_Written.Save(l_Path)

            ' The 186-byte header (identification space filled, device type at 112, the counts from
            ' 113: config, table, spectrum, analysis, comment, extended), then the blocks.
            Dim l_Bytes As Byte() = File.ReadAllBytes(l_Path)
            Assert.Equal("RAD 80G DAT2.00 ", Text.Encoding.ASCII.GetString(l_Bytes, 0, 16))
            Assert.Equal(3, l_Bytes(112))
            Assert.Equal(New Byte() {1, 0, 1, 0, 1, 0, 0, 0, 1, 0, 0, 0}, l_Bytes.Skip(113).Take(12).ToArray())
            Assert.Equal(186 + l_Written.ConfigurationBlocks(0).BlockSize + l_Written.ConvTables(0).BlockSize +
                         l_Written.EmptySpectrumDataBlocks(0).BlockSize + l_Written.CommentBlocks(0).BlockSize, l_Bytes.Length)

            Dim l_Read As New COW7400RecordingFile(l_Path, CType(Nothing, IAppEnvironment))
            Assert.Equal("header comment", l_Read.HeaderBlock.Comment.Trim())
            Assert.Equal("bench device", l_Read.HeaderBlock.Description.Trim())
            Assert.Equal(3, l_Read.HeaderBlock.DeviceType)
            Assert.Equal("TAG_1", l_Read.GetConfigBlock(0).TAG.Trim())
            Assert.Equal(17.5F, l_Read.GetConfigBlock(0).TankHeight)
            Assert.Equal(17708, CInt(l_Read.GetConfigBlock(0).LengthUnitClassUnitCode))
            Assert.Equal(l_Time, l_Read.GetConfigBlock(0).TimeStamp)
            Assert.Equal(5, l_Read.GetConversionBlock(0).ConvTableType)
            Assert.Equal(New Single() {9.5F, 70.0F}, {l_Read.GetConversionBlock(0).MeasuredDistance(1), l_Read.GetConversionBlock(0).LinearizedDistance(1)})
            ' The spectrum comes back in the form the device takes (port 134).
            Assert.Equal(l_Record, l_Read.GetEmptySpectrumBlock(0).GetByteArrayToWriteToDevice())
            Assert.Equal("block comment", l_Read.CommentBlocks(0).CommentValue)
        Finally
            Directory.Delete(l_Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub RecordingFile_Load_RefusesCountsThatDifferFromTheHeader()
        ' A wrong identification and an unknown block are refused in the ImportExport job's test.
        Dim l_Folder As String = NewTempFolder()
        Try
            Dim l_Path As String = Path.Combine(l_Folder, "a.cfg")
            NewRecordingFile("T", DateTime.Now).Save(l_Path)
            ' Two comment blocks in the header, one in the file.
            Dim l_Bytes As Byte() = File.ReadAllBytes(l_Path)
            l_Bytes(121) = 2
            File.WriteAllBytes(l_Path, l_Bytes)
            Assert.Throws(Of CExceptionInvalidRecordingFile)(Function() New COW7400RecordingFile(l_Path, Nothing))
        Finally
            Directory.Delete(l_Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub RecordingFile_AnAnalysisBlockWithoutSpectrumLines_ComesBackWithItsTimeSignal()
        ' The echo lies beyond the last line, so no line is above the noise: the device sends only
        ' the 128-byte header of its analysis data.
        Dim l_Host As Host = NewHost(True)
        l_Host.Device.Item("Distance") = "100"
        Dim l_Device As Byte() = Behaviour(l_Host).PortData(&H87)
        Assert.Equal(128, l_Device.Length)
        Dim l_Signal As UShort() = Enumerable.Range(0, 2048).Select(Function(i) CUShort(i)).ToArray()
        Dim l_Folder As String = NewTempFolder()
        Try
            Dim l_Path As String = Path.Combine(l_Folder, "a.dat")
            Dim l_Written As New COW7400RecordingFileTrend()
            l_Written.HeaderBlock.Identification = "RAD 80G DAT2.00"
            l_Written.AddAnalysisBlock(New CRecordingFileAnalysisData(l_Device, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, New Byte(5) {}, l_Signal, New Integer(31) {}))
            l_Written.Save(l_Path)
            Dim l_Read As CRecordingFileAnalysisData = New COW7400RecordingFileTrend(l_Path).AnalysisDataBlocks(0)
            Assert.Equal(2.0F, l_Read.DeviceLevel)
            Assert.Equal(l_Signal, l_Read.TimeSignal)
            Assert.Equal(l_Device, l_Read.GetByteArrayToWriteToDevice())
        Finally
            Directory.Delete(l_Folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ImportOfADatFile_FollowsItsLinksInsideItsFolderOnce_AndMergesTheBlocksByDate()
        Dim l_Root As String = NewTempFolder()
        Try
            Dim l_Folder As String = Path.Combine(l_Root, "dat")
            Directory.CreateDirectory(l_Folder)
            Dim l_Main As String = Path.Combine(l_Folder, "main.dat")
            NewRecordingFile("MAIN", New DateTime(2026, 3, 2)).Save(l_Main)
            For Each l_Link As String In {"b.dat", "../outside.dat", "main.dat"}
                Append(l_Main, New CRecordingFileLinkData(l_Link, "consecutive").GetBlockData())
            Next
            Dim l_Linked As COW7400RecordingFile = NewRecordingFile("B", New DateTime(2026, 3, 1))
            l_Linked.HeaderBlock.Comment = "linked file"
            l_Linked.Save(Path.Combine(l_Folder, "b.dat"))
            Append(Path.Combine(l_Folder, "b.dat"), New CRecordingFileLinkData("main.dat", "consecutive").GetBlockData())
            NewRecordingFile("OUTSIDE", New DateTime(2026, 2, 1)).Save(Path.Combine(l_Root, "outside.dat"))

            ' The wizard's loader as the open dialog's .dat filter leaves it.
            Dim l_Control As CImportExport = CType(NewHost(False).Start("ImportExport"), CImportExport)
            Dim l_Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
            Dim l_TypeField As FieldInfo = GetType(CImportExport).GetField("m_ImportFileType", l_Flags)
            l_TypeField.SetValue(l_Control, [Enum].ToObject(l_TypeField.FieldType, 2))
            GetType(CImportExport).GetField("m_FileName", l_Flags).SetValue(l_Control, l_Main)
            Assert.True(CBool(GetType(CImportExport).GetMethod("LoadConfigData", l_Flags).Invoke(l_Control, Nothing)))
            Dim l_Merged As COW7400RecordingFile = CType(GetType(CImportExport).GetField("m_ConfigDataProp", l_Flags).GetValue(l_Control), COW7400RecordingFile)
            l_Control.Dispose()

            Assert.Equal({"B", "MAIN"}, l_Merged.ConfigurationBlocks.Select(Function(b) b.TAG.Trim()).ToArray())
            Assert.Equal(2, l_Merged.ConvTables.Length)
            Assert.Equal(2, l_Merged.EmptySpectrumDataBlocks.Length)
            Assert.Equal("linked file", l_Merged.HeaderBlock.Comment.Trim())
        Finally
            Directory.Delete(l_Root, True)
        End Try
    End Sub

#End Region

End Class
