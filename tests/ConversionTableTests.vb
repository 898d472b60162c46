' The conversion table jobs: ConversionEditTable, ConversionInputTable and
' ConversionInputTableWet, each started as the host starts it and driven through its screen against
' the device stand-in's conversion table (DeviceConversionTable). The device starts with the table
' 0/0, 5/500 (type 5 volume, m and m³).
Imports System.IO
Imports DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900

Public Class ConversionTableTests

#Region "Helpers"

    Private Shared Function Table(ByVal a_Host As Host) As DeviceConversionTable
        Return a_Host.Device.Behaviours.OfType(Of DeviceConversionTable)().Single()
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Control As Control, ByVal a_Name As String) As T
        Return CType(a_Control.Controls.Find(a_Name, True).Single(), T)
    End Function

    Private Shared Sub Click(ByVal a_Control As Control, ByVal a_Name As String)
        Find(Of Button)(a_Control, a_Name).PerformClick()
    End Sub

    ''' <summary>The grid's cells of a data row as "level/conversion" ("/" for an empty row).</summary>
    Private Shared Function Row(ByVal a_Grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal a_Row As Integer) As String
        Dim l_Cells As String() = {Cell(a_Grid(a_Row, 1)), Cell(a_Grid(a_Row, 2))}
        Return String.Join("/", l_Cells)
    End Function

    Private Shared Function Cell(ByVal a_Value As Object) As String
        If a_Value Is Nothing Then
            Return ""
        End If
        Return CDbl(a_Value).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Types a number into a grid cell as the user does: edit the cell and end the edit.</summary>
    Private Shared Sub EditCell(ByVal a_Grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal a_Row As Integer, ByVal a_Col As Integer, ByVal a_Text As String)
        Dim l_View As DataGridView = CType(a_Grid.Controls(0), DataGridView)
        l_View.CurrentCell = l_View.Rows(a_Row - 1).Cells(a_Col)
        l_View.BeginEdit(True)
        l_View.EditingControl.Text = a_Text
        l_View.EndEdit()
        Application.DoEvents()
    End Sub

    ''' <summary>Deletes a grid row with the screen's Delete button.</summary>
    Private Shared Sub DeleteRow(ByVal a_Form As Form, ByVal a_Grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal a_Row As Integer)
        Dim l_View As DataGridView = CType(a_Grid.Controls(0), DataGridView)
        l_View.CurrentCell = l_View.Rows(a_Row - 1).Cells(0)
        Click(a_Form, "ButtonDeleteRow")
    End Sub

    Private Shared Function Show(ByVal a_Host As Host, ByVal a_Job As String) As Form
        Dim l_Form As Form = a_Host.CreateForm(CType(a_Host.Start(a_Job), DTMLib.Interfaces.IExternGUIControl), a_Job)
        l_Form.Show()
        Application.DoEvents()
        Return l_Form
    End Function

    Private Shared Function EditGrid(ByVal a_Form As Form) As C1.Win.C1FlexGrid.C1FlexGrid
        Return Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(a_Form, "C1FlexGrid")
    End Function

    ''' <summary>Reads the device's table into ConversionEditTable's grid.</summary>
    Private Shared Sub ReadTable(ByVal a_Form As Form)
        Click(a_Form, "ButtonRead")
        Assert.True(WaitFor(Function() Find(Of Button)(a_Form, "ButtonRead").Enabled))
    End Sub

    ''' <summary>Writes the grid's table to the device and waits until the valid flag is read back.</summary>
    Private Shared Sub WriteTable(ByVal a_Form As Form)
        Click(a_Form, "ButtonWrite")
        Assert.True(WaitFor(Function() Find(Of Button)(a_Form, "ButtonRead").Enabled))
    End Sub

    Private Shared Sub CloseForm(ByVal a_Form As Form)
        a_Form.Close()
        a_Form.Dispose()
    End Sub

    Private Shared Sub NextPage(ByVal a_Wizard As JALDETO.GUI.CWizardCtrl)
        Dim l_Next As Button = a_Wizard.ProgressBar.Controls.OfType(Of Button)().Single(Function(b) b.Text.StartsWith("Next"))
        Assert.True(l_Next.Enabled)
        l_Next.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Answers the next file dialog as the user does: types a_File as the file name and presses Save or Open.</summary>
    Private Shared Sub AnswerFileDialog(ByVal a_File As String)
        Dim l_Timer As New Timer With {.Interval = 50}
        AddHandler l_Timer.Tick,
            Sub()
                Dim l_Dialog As Form = Application.OpenForms.OfType(Of Form)().LastOrDefault(Function(a_Open) a_Open.Modal)
                If l_Dialog IsNot Nothing Then
                    l_Timer.Dispose()
                    l_Dialog.Controls.OfType(Of ComboBox)().First(Function(a_Box) a_Box.DropDownStyle = ComboBoxStyle.DropDown).Text = a_File
                    CType(l_Dialog.AcceptButton, Button).PerformClick()
                End If
            End Sub
        l_Timer.Start()
    End Sub

    ''' <summary>Runs a test with the fixed file the jobs use without private dialogs; only in a temp folder.</summary>
    Private Shared Sub WithFixedFile(ByVal a_Extension As String, ByVal a_Test As Action(Of String))
        Dim l_Folder As String = Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.Personal))
        Assert.True(l_Folder.StartsWith(Path.GetFullPath(Path.GetTempPath())), "HOME must be a temp folder (./run-tests sets it): " & l_Folder)
        ' The jobs' default file name, as the project's code names it.
        Dim l_Name As String = CStr(GetType(CPVCLoadSave).GetField("DEFAULT_FILE_NAME", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetRawConstantValue())
        Dim l_File As String = Path.Combine(l_Folder, l_Name & a_Extension)
        File.Delete(l_File)
        Try
            a_Test(l_File)
        Finally
            File.Delete(l_File)
        End Try
    End Sub

#End Region

#Region "ConversionEditTable"

    <Fact>
    Public Sub ConversionEditTable_ReadsEditsWritesAndReadsBackTheTable()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
        Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = EditGrid(l_Form)
        ReadTable(l_Form)
        Assert.Equal({"0/0", "5/500", "/"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 3)})

        EditCell(l_Grid, 2, 1, "1")
        EditCell(l_Grid, 2, 2, "100")
        EditCell(l_Grid, 3, 1, "2")
        EditCell(l_Grid, 3, 2, "250")
        Assert.Empty(l_Host.Environment.Messages)
        l_Host.Device.WriteLog.Clear()
        l_Host.Parameter("4002").Value = "0"
        WriteTable(l_Form)
        Assert.Equal({"0/0", "1/100", "2/250"}, Table(l_Host).PairTexts())
        Assert.Equal(5, Table(l_Host).TableType)
        ' The type code first, then one block of four per pair.
        Assert.Equal({"ConversionTableType=5", "ConversionTablePair1_LengthUnit=45", "ConversionTablePair3_Conversion=250"},
                     {l_Host.Device.WriteLog(0), l_Host.Device.WriteLog(1), l_Host.Device.WriteLog(12)})
        Assert.Equal(13, l_Host.Device.WriteLog.Count)
        Assert.Equal(1, l_Host.Parameter("4002").IntValue)

        EditCell(l_Grid, 3, 1, "3")
        ReadTable(l_Form)
        Assert.Equal({"0/0", "1/100", "2/250", "/"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 3), Row(l_Grid, 4)})
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_GridRefusesAValueThatDoesNotRiseOrIsNegative()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
        Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = EditGrid(l_Form)
        ReadTable(l_Form)

        EditCell(l_Grid, 3, 1, "4")
        Assert.Equal("/", Row(l_Grid, 3))
        Assert.Equal("Conversion Table: Enter a value greater than 5     row: 3", l_Host.Environment.Messages.Last())
        EditCell(l_Grid, 1, 2, "600")
        Assert.Null(l_Grid(1, 2))
        Assert.Equal("Conversion Table: Enter a value less than 500     row: 1", l_Host.Environment.Messages.Last())
        EditCell(l_Grid, 1, 1, "-1")
        Assert.Equal("Conversion Table: Enter a value not below 0     row: 1", l_Host.Environment.Messages.Last())
        Assert.Null(l_Grid(1, 1))
        EditCell(l_Grid, 3, 1, "6")
        Assert.Equal("6", Cell(l_Grid(3, 1)))
        Assert.Equal(3, l_Host.Environment.Messages.Count)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_WriteRefusesFewerThanTwoPairsAndRemoveClearsTheTable()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
        Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = EditGrid(l_Form)
        ReadTable(l_Form)
        DeleteRow(l_Form, l_Grid, 2)
        Assert.Equal("/", Row(l_Grid, 2))
        l_Host.Device.WriteLog.Clear()
        Click(l_Form, "ButtonWrite")
        Application.DoEvents()
        Assert.Equal("Conversion Table: The table needs at least two pairs.", l_Host.Environment.Messages.Single())
        Assert.Empty(l_Host.Device.WriteLog)

        Click(l_Form, "ButtonRemoveTable")
        Assert.True(WaitFor(Function() Find(Of Button)(l_Form, "ButtonRemoveTable").Enabled))
        Assert.Equal({"ConversionTableType=5"}, l_Host.Device.WriteLog)
        Assert.Empty(Table(l_Host).Pairs())
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_NoToTheRemoveQuestionLeavesTheTableToTheNextRead()
        Dim l_Host As Host = NewHost()
        ' A host that hands in arguments for the helper reset around the table's exchanges.
        l_Host.Data.Jobs("ConversionEditTable").AddRange({"CURRENT_OUTPUT_START", "@8050", "CURRENT_OUTPUT_END"})
        Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
        l_Host.Environment.Answers.Enqueue(DialogResult.No)
        Click(l_Form, "ButtonRemoveTable")
        ReadTable(l_Form)
        Assert.Equal({"0/0", "5/500"}, Table(l_Host).PairTexts())
        Assert.Equal({"0/0", "5/500"}, {Row(EditGrid(l_Form), 1), Row(EditGrid(l_Form), 2)})
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_AFailedRemoveEndsTheDelete()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
        ReadTable(l_Form)
        l_Host.Device.Behaviours.Add(New FailingItem With {.Item = "ConversionTableType"})
        Click(l_Form, "ButtonRemoveTable")
        Assert.True(WaitFor(Function() Find(Of Button)(l_Form, "ButtonRemoveTable").Enabled))
        Assert.False(l_Host.Device.IsConnected)
        CloseForm(l_Form)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_ExportsTheTableToCsvAndImportsItAgain()
        WithFixedFile(".csv",
            Sub(a_File As String)
                Dim l_Host As Host = NewHost()
                l_Host.Environment.DialogsEnabled = False
                Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
                Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = EditGrid(l_Form)
                ReadTable(l_Form)
                EditCell(l_Grid, 3, 1, "7.5")
                EditCell(l_Grid, 3, 2, "800.25")
                Click(l_Form, "Button_Export")
                Assert.Equal({"Level;Conversion", "0;0", "5;500", "7.5;800.25", ""}, File.ReadAllLines(a_File))

                DeleteRow(l_Form, l_Grid, 3)
                EditCell(l_Grid, 2, 2, "400")
                Click(l_Form, "Button_Import")
                Assert.Equal({"0/0", "5/500", "7.5/800.25", "/"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 3), Row(l_Grid, 4)})
                CloseForm(l_Form)
            End Sub)
    End Sub

    <Fact>
    Public Sub ConversionEditTable_ImportsTheTableOfARecordingFileAndWritesIt()
        WithFixedFile(".cfg",
            Sub(a_File As String)
                Dim l_Recording As New COW7400RecordingFileTrend()
                l_Recording.HeaderBlock.Identification = "RAD 24G DAT2.00"
                Dim l_Config As New CRecordingFileConfigData()
                l_Config.LengthUnitClassUnitCode = 48
                l_Config.ConversionUnitClassUnitCode = 41
                l_Recording.AddConfigBlock(l_Config)
                l_Recording.AddConvTable(New CRecordingFileLinTable(5, 3, New Single() {0, 1, 2}, New Single() {0, 100, 250}))
                l_Recording.Save(a_File)

                Dim l_Host As Host = NewHost()
                l_Host.Environment.DialogsEnabled = False
                Dim l_Form As Form = Show(l_Host, "ConversionEditTable")
                Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = EditGrid(l_Form)
                Click(l_Form, "ButtonImportCfgDatFile")
                Assert.Equal({"0/0", "1/100", "2/250", "/"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 3), Row(l_Grid, 4)})
                WriteTable(l_Form)
                Assert.Equal({"0/0", "1/100", "2/250"}, Table(l_Host).PairTexts())
                Assert.Equal({"48", "41"}, {Table(l_Host).Pairs()(2).LengthUnit, Table(l_Host).Pairs()(2).ConversionUnit})
                CloseForm(l_Form)
            End Sub)
    End Sub

#End Region

#Region "ConversionInputTable"

    <Fact>
    Public Sub ConversionInputTable_WizardCalculatesAStandingCylinderExportsImportsAndWritesTheTable()
        Dim l_Host As Host = NewHost()
        Dim l_Form As Form = Show(l_Host, "ConversionInputTable")
        Dim l_Wizard As JALDETO.GUI.CWizardCtrl = l_Form.Controls.OfType(Of JALDETO.GUI.CWizardCtrl)().Single()
        NextPage(l_Wizard)
        ' Page 2: volume in m³ over a length in m (the device's units are preselected).
        NextPage(l_Wizard)
        ' Page 3: a standing cylinder 2 m across and 4 m high.
        Find(Of TextBox)(l_Form, "TextBoxDoublePage3_A_or_hMax").Text = "2"
        Find(Of TextBox)(l_Form, "TextBoxDoublePage3_H").Text = "4"
        NextPage(l_Wizard)
        Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(l_Form, "C1FlexGridPage4")
        Assert.Equal(4.0, CDbl(l_Grid(20, 1)), 9)
        Assert.Equal(Math.PI * 4, CDbl(l_Grid(20, 2)), 9)
        Assert.Null(l_Grid(21, 1))

        ' Page 4's Export and Import: without private dialogs the host shows the text; with them the
        ' table goes to the chosen file and a changed file comes back up to its first falling row.
        l_Host.Environment.DialogsEnabled = False
        Click(l_Form, "ButtonPage4_Export")
        Click(l_Form, "ButtonPage4_Import")
        Assert.Equal({"Conversion Table: File dialogs are not allowed here.", "Conversion Table: File dialogs are not allowed here."}, l_Host.Environment.Messages)
        l_Host.Environment.Messages.Clear()
        l_Host.Environment.DialogsEnabled = True
        Dim l_File As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        AnswerFileDialog(l_File)
        Click(l_Form, "ButtonPage4_Export")
        Dim l_Lines As String() = File.ReadAllLines(l_File)
        Assert.Equal({"Level;Conversion", "0;0", "4;" & (Math.PI * 4).ToString()}, {l_Lines(0), l_Lines(1), l_Lines(20)})
        Assert.Equal(21, l_Lines.Length)
        File.WriteAllLines(l_File, {"Level;Conversion", "0;0", "1,5;20", "3;70", "2.5;80", "4;90"})
        AnswerFileDialog(l_File)
        Click(l_Form, "ButtonPage4_Import")
        File.Delete(l_File)
        Assert.Equal({"0/0", "1.5/20", "3/70", "/"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 3), Row(l_Grid, 4)})
        Dim l_Chart As C1.Win.C1Chart.ChartDataSeries = Find(Of C1.Win.C1Chart.C1Chart)(l_Form, "C1ChartPage4").ChartGroups(0).ChartData.SeriesList(0)
        Assert.Equal({0.0, 20.0, 70.0, Double.NaN}, Enumerable.Range(0, 4).Select(Function(i) CDbl(l_Chart.Y(i))))
        NextPage(l_Wizard)
        l_Host.Parameter("4002").Value = "0"
        NextPage(l_Wizard)
        Dim l_Done As Label = Find(Of Label)(l_Form, "LabelPage6_1_Info")
        Assert.True(WaitFor(Function() l_Done.Visible))
        Assert.Equal({"0/0", "1.5/20", "3/70"}, Table(l_Host).PairTexts())
        Assert.Equal(5, Table(l_Host).TableType)
        Assert.Equal(1, l_Host.Parameter("4002").IntValue)
        Assert.Empty(l_Host.Environment.Messages)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "ConversionInputTableWet"

    <Fact>
    Public Sub ConversionInputTableWet_AddsTheMeasuredLevelWithEachValueAndRefusesThe51stPoint()
        Dim l_Host As Host = NewHost()
        l_Host.Device.ResponseDelay = 0
        Dim l_Form As Form = Show(l_Host, "ConversionInputTableWet")
        Dim l_Wizard As JALDETO.GUI.CWizardCtrl = l_Form.Controls.OfType(Of JALDETO.GUI.CWizardCtrl)().Single()
        NextPage(l_Wizard)
        NextPage(l_Wizard)
        NextPage(l_Wizard)
        Dim l_Add As Button = Find(Of Button)(l_Form, "ButtonPage4_AddPoint")
        Assert.True(WaitFor(Function() l_Add.Enabled))
        Assert.Empty(Table(l_Host).Pairs())
        Dim l_Grid As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(l_Form, "C1FlexGridPage4")
        Dim l_Value As TextBox = Find(Of TextBox)(l_Form, "TextBoxDoubleConversionValue")

        For i As Integer = 1 To 50
            l_Host.Device.Item("Level") = (0.5 * i).ToString(Globalization.CultureInfo.InvariantCulture)
            l_Value.Text = (12.5 * i).ToString()
            l_Add.PerformClick()
            Dim l_Row As Integer = i
            Assert.True(WaitFor(Function() l_Grid(l_Row, 2) IsNot Nothing AndAlso l_Wizard.NextButtonEnabled))
        Next
        Assert.Equal({"0.5/12.5", "1/25", "25/625"}, {Row(l_Grid, 1), Row(l_Grid, 2), Row(l_Grid, 50)})
        Assert.Equal({"0.5/12.5", "1/25"}, Table(l_Host).PairTexts().Take(2).ToArray())
        Assert.Empty(l_Host.Environment.Messages)

        l_Add.PerformClick()
        Assert.Equal(": The table holds 50 pairs; no more can be added.", l_Host.Environment.Messages.Single())
        Assert.Equal(50, Table(l_Host).Pairs().Length)
        CloseForm(l_Form)
    End Sub

#End Region

#Region "CalculateFlowConversionTable"

    ''' <summary>
    ''' A short approach flume with a 90° notch, in cm and L/s: the angle is taken in degrees, the
    ''' lengths and the flow go through the unit tables. Q = Ce * 8/15 * tan(45°) * sqrt(2g) *
    ''' (h + kh)^2.5 with Ce = 0.5782 and kh = 0.82 mm for 90° (about 1.38 * h^2.5 m³/s).
    ''' </summary>
    <Fact>
    Public Sub CalculateFlowConversionTable_ShortApproachFlumeConvertsItsUnits()
        Dim l_Host As Host = NewHost()
        Dim l_Table As CConversionParameter() = CType(l_Host.Start("CFlowFormulaCalculation.CalculateFlowConversionTable#ShortApproach"), CConversionParameter())
        Assert.Equal(3, l_Table.Length)
        Assert.Equal({0.0, 0.0}, {l_Table(0).Length, l_Table(0).Conversion})
        Assert.Equal(25.0, l_Table(1).Length, 9)
        Assert.Equal(43.0356, l_Table(1).Conversion, 3)
        Assert.Equal(60.0, l_Table(2).Length, 9)
        Assert.Equal(242.452, l_Table(2).Conversion, 2)
    End Sub

    ''' <summary>
    ''' A Venturi flume with a 1 m throat and a fine table (head 0 to 5 cm in 2 mm steps): a head of
    ''' at most 0.003 * L (3 mm) gives no flow, every row is a number and the flow rises from there.
    ''' </summary>
    <Fact>
    Public Sub CalculateFlowConversionTable_VenturiFlumeGivesNoFlowUpTo0003TimesTheThroatLength()
        Dim l_Host As Host = NewHost()
        Dim l_Job As List(Of String) = l_Host.Data.Jobs("CFlowFormulaCalculation.CalculateFlowConversionTable")
        l_Job.Clear()
        l_Job.AddRange({"26", "3", "LengthUnits", "FlowUnits", "45", "28", "0.05", "0.3", "0", "0.1", "0.5", "1", "0", "0", "0.05"})
        Dim l_Table As CConversionParameter() = CType(l_Host.Start("CFlowFormulaCalculation.CalculateFlowConversionTable"), CConversionParameter())
        Assert.Equal(26, l_Table.Length)
        Assert.Equal(0.002, l_Table(1).Length, 9)
        Assert.Equal(0.0, l_Table(1).Conversion)
        For i As Integer = 2 To l_Table.Length - 1
            Assert.True(l_Table(i).Conversion > l_Table(i - 1).Conversion, "row " & i & ": " & l_Table(i).Conversion)
        Next
    End Sub

#End Region

End Class
