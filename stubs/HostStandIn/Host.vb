' Host stand-in: what the host does with the library: it loads it, builds an entry point's arguments
' from the host data, calls the entry point by name and shows the control it returns.
Imports System.IO
Imports System.Reflection
Imports System.Globalization

Public Class Host

    Public Const LibraryName As String = "DALNOTECHARTDTMFunctionsPrFuncha"
    Public Const LibraryNamespace As String = "DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900"

    Public ReadOnly Data As HostData
    Public ReadOnly Environment As HostEnvironment
    ''' <summary>The device; Nothing when the host runs offline.</summary>
    Public ReadOnly Device As DeviceStandIn
    ''' <summary>The argument object of each parameter in this run, by ID.</summary>
    Public ReadOnly ParametersByID As New Dictionary(Of String, FunctionArgument)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The arguments of the last call.</summary>
    Public Property Arguments As IFunctionArgument()
    ''' <summary>The screen shown last (CreateForm): the host hands it its data after each change of its data model.</summary>
    Private m_Screen As JALDETO.GUI.CJaldetoAuxPrivateGUI

    Private Shared ReadOnly Property AppFolder As String
        Get
            Return Path.GetDirectoryName(GetType(Host).Assembly.Location)
        End Get
    End Property

    ''' <summary>A host with its data file; online, the device starts with the values of the parameters and the data file's device values, then a_DeviceSets ("item=value", the --device option).</summary>
    Public Sub New(Optional ByVal a_Online As Boolean = True, Optional ByVal a_DataPath As String = Nothing, Optional ByVal a_DeviceSets As IEnumerable(Of String) = Nothing)
        Data = HostData.Load(If(a_DataPath, Path.Combine(AppFolder, "HostData.txt")))
        Environment = New HostEnvironment(Data)
        ' The parameter controls on the screens show and edit the host's parameters by ID.
        IKS.DTM.GUI.ParameterControl.ParameterControl.ParameterSource =
            Function(a_ID As String) If(Data.Parameters.ContainsKey(a_ID), Parameter(a_ID), Nothing)
        IKS.DTM.GUI.ParameterControl.ParameterControl.ParameterEdited = AddressOf DataModelChanged
        If a_Online Then
            Dim l_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each l_Par As HostData.Parameter In Data.Parameters.Values
                If Not String.IsNullOrEmpty(l_Par.CommunicationItem) Then
                    l_Values(l_Par.CommunicationItem) = l_Par.Value
                End If
            Next
            For Each l_Pair As KeyValuePair(Of String, String) In Data.DeviceValues
                l_Values(l_Pair.Key) = l_Pair.Value
            Next
            For Each l_Set As String In If(a_DeviceSets, New String() {})
                Dim l_Pos As Integer = l_Set.IndexOf("="c)
                l_Values(l_Set.Substring(0, l_Pos)) = l_Set.Substring(l_Pos + 1)
            Next
            Device = New DeviceStandIn(l_Values)
            Device.Behaviours.Add(New DeviceBlockTransfer(Device))
            Device.Behaviours.Add(New DeviceSimulation())
            Device.Behaviours.Add(New DeviceAccess())
            Device.Behaviours.Add(New DeviceFunctions(Device))
            Device.Behaviours.Add(New DeviceProcessValues(Device))
            Device.Behaviours.Add(New DeviceConversionTable(Device))
            Device.Behaviours.Add(New DeviceRecording(Device))
            Environment.Device = Device
        End If
    End Sub

    ''' <summary>The argument object of a parameter in this run.</summary>
    Public Function Parameter(ByVal a_ID As String) As FunctionArgument
        Return Data.GetParameter(a_ID, ParametersByID)
    End Function

    ''' <summary>
    ''' The shared function of the library that a job names: "Name" is CFunctionCalls.Name,
    ''' "Class.Name" a shared function of another class; "#variant" picks another argument list.
    ''' </summary>
    Private Shared Function FindEntryPoint(ByVal a_Job As String) As MethodInfo
        Dim l_Name As String = a_Job.Split("#"c)(0)
        Dim l_Class As String = "CFunctionCalls"
        Dim l_Dot As Integer = l_Name.LastIndexOf("."c)
        If l_Dot > 0 Then
            l_Class = l_Name.Substring(0, l_Dot)
            l_Name = l_Name.Substring(l_Dot + 1)
        End If
        Dim l_Library As Assembly = Assembly.Load(LibraryName)
        Dim l_Type As Type = l_Library.GetType(LibraryNamespace & "." & l_Class, True, True)
        Dim l_Method As MethodInfo = l_Type.GetMethod(l_Name, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase)
        If l_Method Is Nothing Then
            Throw New MissingMethodException(l_Type.FullName, l_Name)
        End If
        Return l_Method
    End Function

    ''' <summary>Calls an entry point with its arguments from the host data and returns what it returns.</summary>
    Public Function Start(ByVal a_Job As String) As Object
        Dim l_Method As MethodInfo = FindEntryPoint(a_Job)
        Dim l_Params As ParameterInfo() = l_Method.GetParameters()
        Dim l_Values As Object()
        If l_Params.Length = 2 AndAlso l_Params(0).ParameterType Is GetType(IFunctionArgument()) Then
            Dim l_Built As FunctionArgument() = Data.BuildArguments(a_Job, ParametersByID)
            Dim l_Args(l_Built.Length - 1) As IFunctionArgument
            Array.Copy(l_Built, l_Args, l_Built.Length)
            Arguments = l_Args
            l_Values = New Object() {l_Args, Environment}
        Else
            ' An entry point with its own parameters: the job lists their values in order.
            Dim l_Texts As List(Of String) = Data.Jobs(a_Job)
            Dim l_Next As Integer = 0
            l_Values = New Object(l_Params.Length - 1) {}
            For i As Integer = 0 To l_Params.Length - 1
                Dim l_Type As Type = l_Params(i).ParameterType
                If l_Type Is GetType(IAppEnvironment) Then
                    l_Values(i) = Environment
                ElseIf l_Type.IsEnum Then
                    l_Values(i) = [Enum].Parse(l_Type, l_Texts(l_Next), True)
                    l_Next += 1
                Else
                    l_Values(i) = Convert.ChangeType(l_Texts(l_Next), l_Type, CultureInfo.InvariantCulture)
                    l_Next += 1
                End If
            Next
        End If
        Try
            Return l_Method.Invoke(Nothing, l_Values)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>The form the host shows a control in: it asks the control's Close() before closing.</summary>
    Public Function CreateForm(ByVal a_Control As DTMLib.Interfaces.IExternGUIControl, ByVal a_Title As String) As Form
        Dim l_Control As Control = CType(a_Control, Control)
        Dim l_Form As New Form()
        l_Form.Text = a_Title
        l_Form.ClientSize = New Size(Math.Max(l_Control.Width, 800), Math.Max(l_Control.Height, 600))
        l_Control.Dock = DockStyle.Fill
        l_Form.Controls.Add(l_Control)
        AddHandler l_Form.Shown, Sub(s, e) a_Control.SetLanguage(Environment.Language)
        m_Screen = TryCast(a_Control, JALDETO.GUI.CJaldetoAuxPrivateGUI)
        If m_Screen IsNot Nothing Then
            ' The screen hands its arguments to the data model (the same objects here): the parameter controls show them.
            AddHandler m_Screen.UpdateDataFromExternalControl, Sub(s, e) RefreshParameterControls(l_Form)
        End If
        AddHandler l_Form.FormClosing, Sub(s, e)
                                           PrepareToBeClosed(TryCast(a_Control, JALDETO.GUI.CWizardParameterView))
                                           If Not a_Control.Close() Then
                                               e.Cancel = True
                                           End If
                                       End Sub
        Return l_Form
    End Function

    ''' <summary>
    ''' A wizard page is told that it is about to be closed and may finish its work first: the host
    ''' waits (the UI running) until the page reports ReadyToBeClosed, at most PrepareTimeout ms.
    ''' </summary>
    Private Sub PrepareToBeClosed(ByVal a_Page As JALDETO.GUI.CWizardParameterView)
        If a_Page Is Nothing Then
            Return
        End If
        Dim l_Ready As Boolean = False
        Dim l_Handler As EventHandler = Sub(s, e) l_Ready = True
        AddHandler a_Page.ReadyToBeClosed, l_Handler
        a_Page.PrepareToBeClosed()
        Dim l_Watch As Stopwatch = Stopwatch.StartNew()
        While Not l_Ready AndAlso l_Watch.ElapsedMilliseconds < PrepareTimeout
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        RemoveHandler a_Page.ReadyToBeClosed, l_Handler
        If Not l_Ready Then
            Console.WriteLine("The page did not report ready to be closed.")
        End If
    End Sub

    ''' <summary>How long the host waits for a wizard page to report ready to be closed, in ms.</summary>
    Public Property PrepareTimeout As Integer = 10000

    ''' <summary>
    ''' The host's data model changed (a parameter control or the host edited it): the parameter
    ''' controls show it, and the shown screen gets the data again (UpdateDataToExternalControl).
    ''' </summary>
    Public Sub DataModelChanged()
        If m_Screen Is Nothing Then
            Return
        End If
        RefreshParameterControls(m_Screen)
        m_Screen.UpdateDataToExternalControl(Arguments, Environment)
    End Sub

    ''' <summary>Every parameter control in a control shows its parameter's value as it is now.</summary>
    Private Shared Sub RefreshParameterControls(ByVal a_Control As Control)
        For Each l_Child As Control In a_Control.Controls
            Dim l_ParameterControl As IKS.DTM.GUI.ParameterControl.ParameterControl = TryCast(l_Child, IKS.DTM.GUI.ParameterControl.ParameterControl)
            If l_ParameterControl IsNot Nothing Then
                l_ParameterControl.RefreshValue()
            Else
                RefreshParameterControls(l_Child)
            End If
        Next
    End Sub

    ''' <summary>Handles events (the UI running) until the device has no answer queued.</summary>
    Public Sub HandleQueuedAnswers()
        If Device Is Nothing Then
            Return
        End If
        While Device.QueuedAnswers > 0
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>Saves a picture of a window's client area as it is on the screen.</summary>
    Public Shared Sub SaveScreenshot(ByVal a_Window As Control, ByVal a_File As String)
        Using l_Bitmap As New Bitmap(a_Window.ClientSize.Width, a_Window.ClientSize.Height)
            Using l_Graphics As Graphics = Graphics.FromImage(l_Bitmap)
                l_Graphics.CopyFromScreen(a_Window.PointToScreen(Point.Empty), Point.Empty, a_Window.ClientSize)
            End Using
            l_Bitmap.Save(a_File, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>One line per argument: index, parameter and value.</summary>
    Public Function DescribeArguments() As String
        Dim l_Text As New Text.StringBuilder()
        If Arguments IsNot Nothing Then
            For i As Integer = 0 To Arguments.Length - 1
                l_Text.AppendLine("  [" & i & "] " & Arguments(i).ToString())
            Next
        End If
        Return l_Text.ToString()
    End Function

End Class
