' A text box that accepts only text that Double.TryParse can read in the current culture, with '.'
' and ',' both turned into the culture's decimal separator. The TextChanged handler keeps the last
' accepted text and puts it back when an edit makes the text unreadable.
Imports System.Globalization
Imports System.Windows.Forms

Public Class TextBoxDouble
    Inherits TextBox

    Private lastText As String

    Public Sub New()
        Text = "0.0"
        ' Together the two replacements map either separator to the culture's own, so in a comma
        ' culture "0.0" becomes "0,0".
        Text = Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Text
    End Sub

    Public Sub New(ByVal value As Double)
        Text = value.ToString()
        Text = Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Text
    End Sub

    Public Sub setDoubleValue(ByVal value As Double)
        Text = value.ToString()
    End Sub

    Public Function getDoubleValue() As Double
        If (Text = "") Then
            Return (0.0)
        End If
        Dim myValue As Double = 0.0
        ' Empty or unreadable text gives 0.0, so callers cannot tell it apart from a real zero.
        If (Double.TryParse(Text, myValue)) Then
            Return (myValue)
        End If
        Return (0.0)
    End Function

    Private Sub TestChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

        If (Text = "") Then
            lastText = Text
            Exit Sub
        End If

        Dim myPos As Integer = SelectionStart
        Dim myLength As Integer = SelectionLength

        Text = Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Try
            ' Assigning Text moves the caret, so the saved selection is restored; any failure
            ' doing so is ignored.
            SelectionStart = myPos
            SelectionLength = myLength
        Catch x As Exception
            ' nothing
        End Try

        Dim myValue As Double = 0.0
        If (Double.TryParse(Text, myValue)) Then
            lastText = Text
        Else
            Text = lastText
            Try
                ' The caret goes one place left, just before where the rejected character was
                ' typed.
                SelectionStart = myPos - 1
                SelectionLength = myLength
            Catch e1 As Exception
                ' nothing
            End Try
        End If

    End Sub

End Class
