''' <summary>
''' Shows a busy dialog whose progress bar counts up one step per Timer1 tick, wraps back to zero at
''' its maximum and keeps cycling until StopTimer is called; callers set the window title and Label1
''' text.
''' </summary>
Public Class UserInformation
    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Timer1.Start()
    End Sub

    Private Delegate Sub UpdateTimerDele()
    Private Sub UpdateTimer()
        ' Calls from another thread are marshalled to the UI thread through Invoke, and any
        ' exception from that is swallowed.
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New UpdateTimerDele(AddressOf UpdateTimer))
            Catch ex As Exception
            End Try
        Else
            If ProgressBar1.Value = ProgressBar1.Maximum Then
                Timer1.Stop()
                ProgressBar1.Value = 0
                Timer1.Start()
            Else
                ProgressBar1.Value += 1
                Application.DoEvents()
            End If

        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdateTimer()
    End Sub

    Public Sub StopTimer()
        Timer1.Stop()
        Timer1.Enabled = False
    End Sub

    Public Sub SetHeadlineText(ByVal name As String)
        Text = name
    End Sub

    Public Sub SetOerationText(ByVal name As String)
        Label1.Text = name
    End Sub
End Class
