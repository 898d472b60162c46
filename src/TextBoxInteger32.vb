''' <summary>
''' A text box that keeps only text that Integer.TryParse reads as an Int32. When an edit breaks
''' that, it puts back the last accepted text with the caret one place left; empty text is allowed
''' and reads as 0.
''' </summary>
Public Class TextBoxInteger32
    Inherits System.Windows.Forms.TextBox

    Private lastText As String

    Public Sub New()
        Text = "0"
        lastText = Text
    End Sub

    Public Sub New(ByVal value As Integer)
        Text = value.ToString()
        lastText = Text
    End Sub

    Public Sub setIntegerValue(ByVal value As Integer)
        Text = value.ToString()
    End Sub

    Public Function getIntegerValue() As Integer
        If (Text = "") Then
            Return (0)
        End If
        Dim myValue As Integer = 0
        If (Integer.TryParse(Text, myValue)) Then
            Return (myValue)
        End If
        Return (0)
    End Function

    Private Sub TestChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

        If (Text = "") Then
            lastText = Text
            Exit Sub
        End If

        Dim myPos As Integer = SelectionStart
        Dim myLength As Integer = SelectionLength

        Dim myValue As Integer = 0
        ' A lone minus sign fails to parse, so typing '-' into an empty box is undone, though it
        ' can be entered before existing digits, as in -5. Values outside the Int32 range are
        ' rejected too.
        If (Integer.TryParse(Text, myValue)) Then
            lastText = Text
        Else
            Text = lastText
            Try
                SelectionStart = myPos - 1
                SelectionLength = myLength
            Catch e1 As Exception

            End Try
        End If

    End Sub

End Class
