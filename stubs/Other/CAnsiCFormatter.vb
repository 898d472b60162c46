' Stand-in for IXRIRIO.CommonTools2.CAnsiCFormatter (outside tool library that can't be had here):
' formats a number with an ANSI C printf format such as "%1.3lf", "%d", "%8.2e" or "%s".
' Do not create a namespace named CAnsiCFormatter: code that imports IXRIRIO.CommonTools2 calls
' CAnsiCFormatter.formatString unqualified.
Namespace Global.IXRIRIO.CommonTools2

    Public Class CAnsiCFormatter

        Private Shared ReadOnly s_Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        ''' <summary>
        ''' Formats a_Value by the printf format a_Format: text around the conversion is kept, "%%"
        ''' gives "%". Supported: flags - + space 0 #, width, .precision, length l/L/h (ignored), and
        ''' the conversions f F e E g G d i u x X o s. The decimal separator is always ".".
        ''' An empty format or one without a conversion gives the value in its shortest form after
        ''' the format text.
        ''' </summary>
        Public Shared Function formatString(ByVal a_Format As String, ByVal a_Value As Double) As String
            If String.IsNullOrEmpty(a_Format) Then
                Return a_Value.ToString("R", s_Invariant)
            End If

            Dim l_Result As New Text.StringBuilder()
            Dim l_HasConversion As Boolean = False
            Dim i As Integer = 0
            While i < a_Format.Length
                Dim l_Char As Char = a_Format(i)
                If l_Char <> "%"c Then
                    l_Result.Append(l_Char)
                    i += 1
                    Continue While
                End If
                If i + 1 < a_Format.Length AndAlso a_Format(i + 1) = "%"c Then
                    l_Result.Append("%"c)
                    i += 2
                    Continue While
                End If

                ' %[flags][width][.precision][length]conversion
                Dim l_Pos As Integer = i + 1
                Dim l_Flags As String = ""
                While l_Pos < a_Format.Length AndAlso "-+ 0#".IndexOf(a_Format(l_Pos)) >= 0
                    l_Flags &= a_Format(l_Pos)
                    l_Pos += 1
                End While
                Dim l_Width As Integer = ReadNumber(a_Format, l_Pos)
                Dim l_Precision As Integer = -1
                If l_Pos < a_Format.Length AndAlso a_Format(l_Pos) = "."c Then
                    l_Pos += 1
                    l_Precision = Math.Max(0, ReadNumber(a_Format, l_Pos))
                End If
                While l_Pos < a_Format.Length AndAlso "lLhqjzt".IndexOf(a_Format(l_Pos)) >= 0
                    l_Pos += 1
                End While
                If l_Pos >= a_Format.Length Then
                    ' An unfinished conversion is kept as text.
                    l_Result.Append(a_Format.Substring(i))
                    Exit While
                End If

                Dim l_Conversion As Char = a_Format(l_Pos)
                Dim l_Text As String = FormatOne(l_Conversion, l_Flags, l_Precision, a_Value)
                If l_Text Is Nothing Then
                    ' Not a conversion: keep the text as written.
                    l_Result.Append(a_Format, i, l_Pos - i + 1)
                Else
                    l_HasConversion = True
                    l_Result.Append(Pad(l_Text, l_Flags, l_Width, l_Conversion))
                End If
                i = l_Pos + 1
            End While

            If Not l_HasConversion Then
                l_Result.Append(a_Value.ToString("R", s_Invariant))
            End If
            Return l_Result.ToString()
        End Function

        Private Shared Function ReadNumber(ByVal a_Text As String, ByRef a_Pos As Integer) As Integer
            Dim l_Number As Integer = 0
            While a_Pos < a_Text.Length AndAlso Char.IsDigit(a_Text(a_Pos))
                l_Number = l_Number * 10 + (AscW(a_Text(a_Pos)) - AscW("0"c))
                a_Pos += 1
            End While
            Return l_Number
        End Function

        ''' <summary>The converted value without padding, or Nothing for an unknown conversion.</summary>
        Private Shared Function FormatOne(ByVal a_Conversion As Char, ByVal a_Flags As String, ByVal a_Precision As Integer, ByVal a_Value As Double) As String
            Dim l_Body As String
            Select Case a_Conversion
                Case "f"c, "F"c, "e"c, "E"c, "g"c, "G"c
                    If Double.IsNaN(a_Value) Then
                        l_Body = If(Char.IsUpper(a_Conversion), "NAN", "nan")
                    ElseIf Double.IsInfinity(a_Value) Then
                        l_Body = If(Char.IsUpper(a_Conversion), "INF", "inf")
                    Else
                        Dim l_Precision As Integer = If(a_Precision < 0, 6, a_Precision)
                        Select Case Char.ToLowerInvariant(a_Conversion)
                            Case "f"c
                                l_Body = Math.Abs(a_Value).ToString("F" & l_Precision.ToString(s_Invariant), s_Invariant)
                                If l_Precision = 0 AndAlso a_Flags.Contains("#") Then
                                    l_Body &= "."
                                End If
                            Case "e"c
                                l_Body = FormatExponent(Math.Abs(a_Value), l_Precision, a_Flags.Contains("#"))
                            Case Else
                                l_Body = FormatGeneral(Math.Abs(a_Value), l_Precision, a_Flags.Contains("#"))
                        End Select
                        If Char.IsUpper(a_Conversion) Then
                            l_Body = l_Body.ToUpperInvariant()
                        End If
                    End If
                    Return Sign(a_Value < 0 OrElse (a_Value = 0 AndAlso Double.IsNegativeInfinity(1 / a_Value)), a_Flags) & l_Body

                Case "d"c, "i"c, "u"c
                    Dim l_Integer As Long = ToInteger(a_Value)
                    l_Body = Math.Abs(l_Integer).ToString(s_Invariant)
                    If a_Precision >= 0 Then
                        l_Body = l_Body.PadLeft(a_Precision, "0"c)
                    End If
                    Return Sign(l_Integer < 0, a_Flags) & l_Body

                Case "x"c, "X"c, "o"c
                    Dim l_Integer As Long = ToInteger(a_Value)
                    If a_Conversion = "o"c Then
                        l_Body = Convert.ToString(l_Integer, 8)
                    Else
                        l_Body = l_Integer.ToString(If(a_Conversion = "x"c, "x", "X"), s_Invariant)
                    End If
                    If a_Precision >= 0 Then
                        l_Body = l_Body.PadLeft(a_Precision, "0"c)
                    End If
                    If a_Flags.Contains("#") AndAlso l_Integer <> 0 Then
                        l_Body = If(a_Conversion = "o"c, "0", "0" & a_Conversion) & l_Body
                    End If
                    Return l_Body

                Case "s"c
                    l_Body = a_Value.ToString("R", s_Invariant)
                    If a_Precision >= 0 AndAlso l_Body.Length > a_Precision Then
                        l_Body = l_Body.Substring(0, a_Precision)
                    End If
                    Return l_Body

                Case "c"c
                    Return ChrW(CInt(ToInteger(a_Value) And &HFFFF))

                Case Else
                    Return Nothing
            End Select
        End Function

        Private Shared Function ToInteger(ByVal a_Value As Double) As Long
            If Double.IsNaN(a_Value) Then
                Return 0
            End If
            If a_Value >= Long.MaxValue Then
                Return Long.MaxValue
            End If
            If a_Value <= Long.MinValue Then
                Return Long.MinValue
            End If
            Return CLng(Math.Round(a_Value, MidpointRounding.AwayFromZero))
        End Function

        Private Shared Function Sign(ByVal a_Negative As Boolean, ByVal a_Flags As String) As String
            If a_Negative Then
                Return "-"
            ElseIf a_Flags.Contains("+") Then
                Return "+"
            ElseIf a_Flags.Contains(" ") Then
                Return " "
            End If
            Return ""
        End Function

        ''' <summary>d.ddde+XX with at least two exponent digits, as C writes it.</summary>
        Private Shared Function FormatExponent(ByVal a_Value As Double, ByVal a_Precision As Integer, ByVal a_KeepPoint As Boolean) As String
            Dim l_Text As String = a_Value.ToString(If(a_Precision = 0, "0", "0." & New String("0"c, a_Precision)) & "e+00", s_Invariant)
            If a_Precision = 0 AndAlso a_KeepPoint Then
                l_Text = l_Text.Insert(1, ".")
            End If
            Return l_Text
        End Function

        ''' <summary>%g: %e when the exponent is below -4 or not below the precision, else %f; trailing zeros dropped.</summary>
        Private Shared Function FormatGeneral(ByVal a_Value As Double, ByVal a_Precision As Integer, ByVal a_KeepZeros As Boolean) As String
            Dim l_Precision As Integer = If(a_Precision = 0, 1, a_Precision)
            Dim l_Exponent As Integer = 0
            If a_Value <> 0 Then
                ' The exponent after rounding to l_Precision significant digits.
                Dim l_Rounded As String = FormatExponent(a_Value, l_Precision - 1, False)
                l_Exponent = Integer.Parse(l_Rounded.Substring(l_Rounded.IndexOf("e"c) + 1), s_Invariant)
            End If
            Dim l_Text As String
            If l_Exponent < -4 OrElse l_Exponent >= l_Precision Then
                l_Text = FormatExponent(a_Value, l_Precision - 1, a_KeepZeros)
                If Not a_KeepZeros Then
                    Dim l_E As Integer = l_Text.IndexOf("e"c)
                    l_Text = TrimZeros(l_Text.Substring(0, l_E)) & l_Text.Substring(l_E)
                End If
            Else
                l_Text = a_Value.ToString("F" & Math.Max(0, l_Precision - 1 - l_Exponent).ToString(s_Invariant), s_Invariant)
                If Not a_KeepZeros Then
                    l_Text = TrimZeros(l_Text)
                End If
            End If
            Return l_Text
        End Function

        Private Shared Function TrimZeros(ByVal a_Text As String) As String
            If a_Text.IndexOf("."c) < 0 Then
                Return a_Text
            End If
            Return a_Text.TrimEnd("0"c).TrimEnd("."c)
        End Function

        ''' <summary>Pads to the width: left-justified with "-", zeros after the sign with "0" (numbers only).</summary>
        Private Shared Function Pad(ByVal a_Text As String, ByVal a_Flags As String, ByVal a_Width As Integer, ByVal a_Conversion As Char) As String
            If a_Text.Length >= a_Width Then
                Return a_Text
            End If
            If a_Flags.Contains("-") Then
                Return a_Text.PadRight(a_Width)
            End If
            If a_Flags.Contains("0") AndAlso "sc".IndexOf(a_Conversion) < 0 AndAlso Char.IsDigit(a_Text(a_Text.Length - 1)) Then
                Dim l_SignLength As Integer = If(a_Text.Length > 0 AndAlso "+- ".IndexOf(a_Text(0)) >= 0, 1, 0)
                If a_Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                    l_SignLength = 2
                End If
                Return a_Text.Substring(0, l_SignLength) & New String("0"c, a_Width - a_Text.Length) & a_Text.Substring(l_SignLength)
            End If
            Return a_Text.PadLeft(a_Width)
        End Function

    End Class

End Namespace
