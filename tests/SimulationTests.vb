' The simulation screens (ReflectionSimulation ... SimulationOverview) as the host opens them,
' driven through their controls against the device stand-in's simulation (DeviceSimulation).
Imports System.Reflection

Public Class SimulationTests

    ''' <summary>An open simulation screen: the host, its form and the returned control.</summary>
    Private Class Screen
        Implements IDisposable

        Public ReadOnly Host As Host
        Public ReadOnly Control As Control
        Public ReadOnly Form As Form

        Public Sub New(ByVal a_Job As String, Optional ByVal a_Prepare As Action(Of Host) = Nothing)
            Host = NewHost()
            If a_Prepare IsNot Nothing Then
                a_Prepare(Host)
            End If
            Control = CType(Host.Start(a_Job), Control)
            Form = Host.CreateForm(CType(Control, DTMLib.Interfaces.IExternGUIControl), a_Job)
            Form.Show()
        End Sub

        ''' <summary>A control of the screen by its name.</summary>
        Public Function Find(Of T As Control)(ByVal a_Name As String) As T
            Return CType(Control.Controls.Find(a_Name, True).First(), T)
        End Function

        ''' <summary>Waits until the screen has read the device and accepts input.</summary>
        Public Sub WaitReady()
            Assert.True(WaitFor(Function() Control.Enabled AndAlso Find(Of Label)("lbl_SimStatus").Text <> ""), "the screen did not become ready")
        End Sub

        ''' <summary>Types a value into the value box and presses Enter.</summary>
        Public Sub Enter(ByVal a_Text As String)
            Dim l_Box As TextBox = Find(Of TextBox)("tbx_SimulationValue")
            l_Box.Text = a_Text
            CallProtected(l_Box, "OnKeyDown", New KeyEventArgs(Keys.Return))
        End Sub

        ''' <summary>Types a value into the value box and clicks Set.</summary>
        Public Sub SetValue(ByVal a_Text As String)
            Find(Of TextBox)("tbx_SimulationValue").Text = a_Text
            Find(Of Button)("ButtonSet").PerformClick()
        End Sub

        Public ReadOnly Property ValueText As String
            Get
                Return Find(Of TextBox)("tbx_SimulationValue").Text
            End Get
        End Property

        ''' <summary>Clicks the Start/Stop button (its picture raises the click).</summary>
        Public Sub ClickStartStop()
            CallProtected(Find(Of Control)("CSimulationButton1").Controls(0), "OnClick", EventArgs.Empty)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Form.Close()
            Form.Dispose()
        End Sub

    End Class

    Private Shared Sub CallProtected(ByVal a_Control As Control, ByVal a_Method As String, ByVal a_Args As EventArgs)
        Dim l_Method As MethodInfo = a_Control.GetType().GetMethod(a_Method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {a_Args.GetType()}, Nothing)
        l_Method.Invoke(a_Control, {a_Args})
    End Sub

    ''' <summary>The values the device received for an item, in order.</summary>
    Private Shared Function Written(ByVal a_Host As Host, ByVal a_Item As String) As String()
        Return a_Host.Device.WriteLog.Where(Function(l) l.StartsWith(a_Item & "=")).Select(Function(l) l.Substring(a_Item.Length + 1)).ToArray()
    End Function

    Private Shared Function IsSimulated(ByVal a_Host As Host, ByVal a_Code As Integer) As Boolean
        Return DeviceSimulation.IsSimulated(a_Host.Device, a_Code)
    End Function

    <Fact>
    Public Sub ReflectionSimulation_StartSimulatesTheTypedValue()
        Using l_Screen As New Screen("ReflectionSimulation")
            l_Screen.WaitReady()
            Assert.Equal("100", l_Screen.Find(Of TextBox)("tbx_UpperTransducerLimit").Text)
            Assert.Equal("%", l_Screen.Find(Of Label)("lbl_Unit1").Text)
            l_Screen.Enter("42,5")
            Assert.Empty(Written(l_Screen.Host, "SimCommand"))
            l_Screen.ClickStartStop()
            Assert.True(WaitFor(Function() IsSimulated(l_Screen.Host, 4)))
            Assert.Equal("42.5", l_Screen.Host.Device.Item("SimVariableValue_4"))
            Assert.True(WaitFor(Function() l_Screen.Find(Of Label)("lbl_SimStatus").Text = "Simulation active"))
            l_Screen.Host.Environment.Answers.Enqueue(DialogResult.No)
        End Using
    End Sub

End Class
