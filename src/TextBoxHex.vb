' A text box that keeps only text that parses as a hexadecimal Int32, with or without a 0x or 0X
' prefix. After any other edit it puts back the last accepted text.
Imports System.Globalization
Imports System.Windows.Forms

Public Class TextBoxHex
    Inherits TextBox

    Private lastText As String

    Public Sub New()
        Text = "0"
        Text = Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Text
    End Sub

    Public Sub SetIntValue(ByVal value As Integer)
        ' Writes uppercase hex with a 0x prefix; -1 gives 0xFFFFFFFF, which GetIntValue reads back
        ' as -1.
        Text = String.Format("0x{0:X}", value)
    End Sub

    Public Function GetIntValue() As Integer
        Dim v As Integer = 0
        Try
            ' Any parse failure leaves v at 0, so bad text reads as 0.
            v = Int32.Parse(Text.Replace("0x", "").Replace("0X", ""), NumberStyles.HexNumber)
        Catch e1 As Exception

        End Try
        Return (v)
    End Function

    Private Sub HexTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

        If (Text = "") Then
            lastText = Text
            Exit Sub
        End If

        Dim myPos As Integer = SelectionStart
        Dim myLength As Integer = SelectionLength

        Try

            ' The parsed value only serves as a check and is then dropped. A bare 0x is accepted
            ' as is, while more than eight hex digits overflow and are rejected.
            If (Text.StartsWith("0x") Or Text.StartsWith("0X")) Then
                If (Text.Length > 2) Then
                    Dim v As Integer = Int32.Parse(Text.Substring(2), NumberStyles.HexNumber)
                End If
            Else
                If (Text.Length > 0) Then
                    Dim v As Integer = Int32.Parse(Text, NumberStyles.HexNumber)
                End If
            End If
            lastText = Text
        Catch e2 As Exception
            Text = lastText
            Try
                SelectionStart = myPos - 1
                SelectionLength = myLength
            Catch e1 As Exception
            End Try
        End Try


    End Sub

End Class
