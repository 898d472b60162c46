''' <summary>
''' Holds an x, y position and a text; Reset restores the constructor's zeros and empty text.
''' </summary>
Public Class TTip
    Public x As Integer
    Public y As Integer
    Public Text As String
    Public Sub New()
        x = 0
        y = 0
        Text = ""
    End Sub
    Public Sub Reset()
        x = 0
        y = 0
        Text = ""
    End Sub
End Class
