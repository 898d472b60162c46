' Host stand-in: the program's start. See README.md for the command line.
Imports System.IO

Public Module Program

    Private Const USAGE As String =
        "HostStandIn <EntryPoint>[#variant] [--offline] [--action Idle|Offline|TActionRestart] [--no-private-dialogs]" & vbLf &
        "            [--script [Yes,No,...]] [--set ID=value] [--device item=value] [--data file]" & vbLf &
        "            [--close-after seconds] [--screenshot file.png]" & vbLf &
        TrendHost.USAGE

    <STAThread()>
    Public Function Main(ByVal a_CmdArgs As String()) As Integer
        If a_CmdArgs.Length = 0 Then
            Console.WriteLine(USAGE)
            Return 2
        End If
        If a_CmdArgs(0) = "--trend" Then
            Return TrendHost.Run(a_CmdArgs)
        End If
        Dim l_Job As String = a_CmdArgs(0)
        Dim l_Online As Boolean = Not a_CmdArgs.Contains("--offline")
        Dim l_DataPath As String = Nothing
        Dim l_Sets As New List(Of String)
        Dim l_DeviceSets As New List(Of String)
        Dim l_CloseAfter As Double = -1
        Dim l_Screenshot As String = Nothing
        Dim l_Action As String = Nothing
        Dim l_Script As Boolean = False
        Dim l_Answers As String = Nothing
        Dim l_NoDialogs As Boolean = False
        Dim i As Integer = 1
        While i < a_CmdArgs.Length
            Dim l_Next As String = If(i + 1 < a_CmdArgs.Length, a_CmdArgs(i + 1), Nothing)
            Select Case a_CmdArgs(i)
                Case "--offline"
                Case "--no-private-dialogs" : l_NoDialogs = True
                Case "--data" : l_DataPath = l_Next : i += 1
                Case "--set" : l_Sets.Add(l_Next) : i += 1
                Case "--device" : l_DeviceSets.Add(l_Next) : i += 1
                Case "--action" : l_Action = l_Next : i += 1
                Case "--close-after" : l_CloseAfter = FunctionArgument.ToDouble(l_Next) : i += 1
                Case "--screenshot" : l_Screenshot = l_Next : i += 1
                Case "--script"
                    l_Script = True
                    If l_Next IsNot Nothing AndAlso Not l_Next.StartsWith("--") Then
                        l_Answers = l_Next : i += 1
                    End If
                Case Else
                    Console.WriteLine(USAGE)
                    Return 2
            End Select
            i += 1
        End While

        Application.EnableVisualStyles()
        Dim l_Host As New Host(l_Online, l_DataPath, l_DeviceSets)
        l_Host.Environment.Scripted = l_Script
        l_Host.Environment.DialogsEnabled = Not l_NoDialogs
        If l_Action IsNot Nothing Then
            l_Host.Environment.Action = CType([Enum].Parse(GetType(TCurrentAction), l_Action, True), TCurrentAction)
        End If
        If l_Answers IsNot Nothing Then
            For Each l_Answer As String In l_Answers.Split(","c)
                l_Host.Environment.Answers.Enqueue(CType([Enum].Parse(GetType(DialogResult), l_Answer.Trim(), True), DialogResult))
            Next
        End If
        For Each l_Set As String In l_Sets
            Dim l_Pos As Integer = l_Set.IndexOf("="c)
            l_Host.Data.Parameters(l_Set.Substring(0, l_Pos)).Value = l_Set.Substring(l_Pos + 1)
        Next

        Dim l_Result As Object = l_Host.Start(l_Job)
        Dim l_Control As DTMLib.Interfaces.IExternGUIControl = TryCast(l_Result, DTMLib.Interfaces.IExternGUIControl)
        If l_Control IsNot Nothing Then
            Dim l_Form As Form = l_Host.CreateForm(l_Control, l_Job)
            If l_CloseAfter >= 0 OrElse l_Screenshot IsNot Nothing Then
                Dim l_Timer As New Timer() With {.Interval = CInt(Math.Max(l_CloseAfter, 1) * 1000)}
                AddHandler l_Timer.Tick, Sub(s, e)
                                             l_Timer.Stop()
                                             If l_Screenshot IsNot Nothing Then
                                                 Host.SaveScreenshot(l_Form, l_Screenshot)
                                             End If
                                             l_Form.Close()
                                             If l_Form.Visible Then
                                                 Console.WriteLine("The control refused to close.")
                                                 l_Form.Dispose()
                                             End If
                                         End Sub
                l_Timer.Start()
            End If
            Application.Run(l_Form)
            Console.WriteLine("Closed " & l_Job)
        Else
            Console.WriteLine("Result: " & If(l_Result Is Nothing, "Nothing", ResultText(l_Result)))
        End If
        l_Host.HandleQueuedAnswers()
        Console.Write(l_Host.DescribeArguments())
        If l_Host.Device IsNot Nothing AndAlso l_Host.Device.WriteLog.Count > 0 Then
            Console.WriteLine("Written to the device: " & String.Join(", ", l_Host.Device.WriteLog))
        End If
        Return 0
    End Function

    Private Function ResultText(ByVal a_Result As Object) As String
        Dim l_Array As Array = TryCast(a_Result, Array)
        If l_Array Is Nothing Then
            Return a_Result.ToString()
        End If
        Dim l_Items As New List(Of String)
        For Each l_Item As Object In l_Array
            If l_Item Is Nothing Then
                l_Items.Add("Nothing")
            ElseIf l_Item.GetType().GetMethod("ToString", Type.EmptyTypes).DeclaringType Is GetType(Object) Then
                ' An object without its own text: its properties.
                l_Items.Add(String.Join(" ", l_Item.GetType().GetProperties().Select(Function(p) p.Name & "=" & Convert.ToString(p.GetValue(l_Item, Nothing), Globalization.CultureInfo.InvariantCulture))))
            Else
                l_Items.Add(l_Item.ToString())
            End If
        Next
        Return String.Join("; ", l_Items)
    End Function

End Module
