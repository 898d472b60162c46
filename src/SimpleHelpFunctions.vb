Imports IKS.DTM.PrivateFunctions


''' <summary>
''' Shared helpers for argument lookup, string tables, byte conversion, spectrum packing and
''' waiting with the UI running.
''' </summary>
Public Class SimpleHelpFunctions

    ''' <summary>
    ''' Runs the UI thread's messages, in 50 ms steps, while the condition holds; an answer that
    ''' arrives as a posted message can end the wait.
    ''' </summary>
    Public Shared Sub WaitWhile(ByVal a_Condition As Func(Of Boolean))
        Do While a_Condition()
            System.Threading.Thread.Sleep(50)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    Public Shared Function ArgIndex(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal ParamValue As String) As Integer

        For i As Integer = 0 To a_args.Length - 1
            If (a_args(i).Value = ParamValue) Then
                Return (i)
            End If
        Next

        ' A miss returns -2, not -1, so check against -2.
        Return (-2)

    End Function

    Public Shared Sub CopyParameterValue(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        If (a_args.Length = 2) Then
            ' Requires exactly two arguments and copies the first value into the second; any other
            ' count throws.
            a_args(1).Value = a_args(0).Value
        Else
            Throw New Exception("Private Functions: CopyParameterValue, The argument lengts must be 2, but the length is: " & a_args.Length.ToString)
        End If
    End Sub

    ' The funktion checks if the transfered bitpos is set in the value arg.
    ' Bitpos 1...32 stands for the BIT 0...31.
    ' If arg = 128 Then bitpos 8 returns TRUE.
    Public Shared Function Is_Bit_Set(ByVal arg As Integer, ByVal bitpos As Integer) As Boolean

        ' Positions outside 1..32 return False instead of throwing. Position 32 gives mask 1 << 31
        ' = Integer.MinValue, which the And test still handles.
        If bitpos > 32 Or bitpos < 1 Then
            Return (False)
        End If

        Dim mask As Integer = 1 << (bitpos - 1)
        If (arg And mask) = mask Then
            Return (True)
        Else
            Return (False)
        End If

    End Function

    Public Shared Function findRowIndex(ByVal a_UnitTable(,) As String, ByVal a_ColumnIndex As Integer, ByVal a_Value As String) As Integer

        Dim RowNr As Integer = -1

        ' The loop does not stop at a match, so the last matching row is returned; -1 if none. Row
        ' 0 is searched too.
        For ii As Integer = 0 To a_UnitTable.GetUpperBound(0)
            If a_UnitTable(ii, a_ColumnIndex) = a_Value Then
                RowNr = ii

            End If
        Next ii

        Return (RowNr)

    End Function

    Public Shared Function indexOfColumn(ByVal a_UnitTable(,) As String, ByVal a_ColumnName As String) As Integer
        Dim ColumnIndex = -1

        ' -------------------------------------------
        ' search column Index
        For i As Integer = 0 To a_UnitTable.GetUpperBound(1)
            If a_UnitTable(0, i) = a_ColumnName Then
                ColumnIndex = i

            End If
        Next

        Return (ColumnIndex)
    End Function

    Public Shared Function getItem(ByVal a_UnitTable(,) As String, ByVal a_ColumnName As String, ByVal a_Row As Integer) As String

        Dim ColumnIndex = indexOfColumn(a_UnitTable, a_ColumnName)

        ' An unknown column name gives index -1, and the array access then throws
        ' IndexOutOfRangeException.
        Return (a_UnitTable(a_Row, ColumnIndex))

    End Function

    ' ----------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Returns a new byte array filled with bytes from the source array.
    ''' </summary>
    ''' <param name="a_Array">The source array from where the bytes are extracted.</param>
    ''' <param name="a_Position">The first byte position that should be extracted.</param>
    ''' <param name="a_Length">The length of the bytes to extract.</param>
    ''' <returns>The new extracted byte array.</returns>
    Public Shared Function GetSubArray(ByRef a_Array() As Byte, ByVal a_Position As Integer, ByVal a_Length As Integer) As Byte()

        ' A length of 0 yields an empty array. Reading beyond the end of a_Array throws
        ' IndexOutOfRangeException.
        Dim arr(a_Length - 1) As Byte

        For i As Integer = 0 To a_Length - 1
            arr(i) = a_Array(a_Position + i)
        Next

        Return arr

    End Function

    Public Shared Function PartialByteArrayToSingle(ByRef a_ByteArray As Byte(), ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Single

        Dim subArray As Byte() = GetSubArray(a_ByteArray, a_StartPosition, 4)
        If (a_ReverseByteOrder = True) Then
            ' BitConverter uses the machine's byte order, which is little-endian on Windows, so
            ' reversing reads big-endian data. For example, bytes 01 02 read as 258 when reversed
            ' and 513 when not.
            Array.Reverse(subArray)
        End If
        Return BitConverter.ToSingle(subArray, 0)

    End Function

    Public Shared Function PartialByteArrayToUnsigned16AsInteger(ByRef a_ByteArray As Byte(), ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Integer

        Dim subArray As Byte() = GetSubArray(a_ByteArray, a_StartPosition, 2)
        If (a_ReverseByteOrder = True) Then
            Array.Reverse(subArray)
        End If
        ' The UInt16 is widened to Integer, so the result is always 0..65535.
        Return BitConverter.ToUInt16(subArray, 0)

    End Function

    ''' <summary>
    ''' Converts two bytes from the given array into an Unsigned 16-bit integer.
    ''' </summary>
    ''' <param name="a_ByteArray">The source array which value is converted.</param>
    ''' <param name="a_StartPosition">The first byte position from where the value is converted.</param>
    ''' <param name="a_ReverseByteOrder">Indicates if the byte order is reversed.</param>
    ''' <returns>The converted value.</returns>
    ''' <remarks>To convert from two C++ chars to a C# ushort set page a_ReverseByteOrder = True</remarks>
    Public Shared Function PartialByteArrayToUnsigned16(ByRef a_ByteArray As Byte(), ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As UInt16

        Dim subArray As Byte() = GetSubArray(a_ByteArray, a_StartPosition, 2)
        If (a_ReverseByteOrder = True) Then
            Array.Reverse(subArray)
        End If
        Return BitConverter.ToUInt16(subArray, 0)

    End Function

    ''' <summary>
    ''' Converts four bytes from the given array into an Unsigned 32-bit integer.
    ''' </summary>
    ''' <param name="a_ByteArray">The source array which value is converted.</param>
    ''' <param name="a_StartPosition">The first byte position from where the value is converted.</param>
    ''' <param name="a_ReverseByteOrder">Indicates if the byte order is reversed.</param>
    ''' <returns>The converted value as a long.</returns>
    ''' <remarks>To convert from four C++ chars into a C# unsigned int, use long value in C#
    ''' (deviceControls.ParamValueAsLong = bytelib.PartialByteArrayToUsignedIntegerAsLong) and set 
    ''' a_ReverseByteOrder = True</remarks>
    Public Shared Function PartialByteArrayToUnsignedIntegerAsLong(ByRef a_ByteArray As Byte(), ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Long

        Dim subArray As Byte() = GetSubArray(a_ByteArray, a_StartPosition, 4)
        If (a_ReverseByteOrder = True) Then
            Array.Reverse(subArray)
        End If
        ' The result is widened to Long so that values above Integer.MaxValue stay positive, e.g.
        ' FF FF FF FF gives 4294967295.
        Return BitConverter.ToUInt32(subArray, 0)

    End Function

    ''' <summary>
    ''' Returns an Unsigned Integer or unsigned short array filled with bytes from the source array. The length of the
    ''' returned array depends on the length of the given byte array and a start index
    ''' </summary>
    ''' <param name="a_ByteArray">The source array.</param>
    ''' <param name="a_StartPosition">The position of the first converted value in the byte array.</param>
    ''' <param name="a_ReverseByteOrder">Indicates if the byte order is reversed. This is true when the CPU little endian.</param>
    ''' <returns>The converted list of values as new unsigned short array.</returns>
    ''' <remarks>To convert from two C++ chars to an unsigned list of C# short page a_ReverseByteOrder = True</remarks>
    Public Shared Function FullByteArrayToUnsigned16(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As UInt16()

        Dim index As Integer = 0
        ' The bytes from a_StartPosition onward are expected to be a multiple of 2. For example, 8
        ' bytes starting at position 2 give 3 values.
        Dim arr(CInt((a_ByteArray.Length - a_StartPosition) / 2) - 1) As UInt16
        For i As Integer = a_StartPosition To a_ByteArray.Length - 1 Step 2

            arr(index) = PartialByteArrayToUnsigned16(a_ByteArray, i, a_ReverseByteOrder)
            index += 1

        Next

        Return arr

    End Function

    ''' <summary>
    ''' Returns an Unsigned Integer or unsigned short array filled with bytes from the source array. The length of the
    ''' returned array depends on the length of the given byte array and a start index
    ''' </summary>
    ''' <param name="a_ByteArray">The source array.</param>
    ''' <param name="a_StartIndex">The position of the first converted value in the byte array.</param>
    ''' <param name="a_ReverseByteOrder">Indicates if the byte order is reversed. This is true when the CPU little endian.</param>
    ''' <returns>The converted list of values as new unsigned int as long array.</returns>
    ''' <remarks>To convert from four C++ chars(long) to an unsigned list of C# int (long) page a_ReverseByteOrder = True</remarks>
    Public Shared Function FullByteArrayToUsignedIntegerAsLongArray(ByRef a_ByteArray() As Byte, ByVal a_StartIndex As Int32, ByVal a_ReverseByteOrder As Boolean) As Int64()

        Dim index As Integer = 0
        ' The bytes from a_StartIndex onward are expected to be a multiple of 4. For example, 12
        ' bytes starting at index 0 give 3 values.
        Dim arr(CInt((a_ByteArray.Length - a_StartIndex) / 4) - 1) As Int64
        For i As Integer = a_StartIndex To a_ByteArray.Length - 1 Step 4

            Dim subArray As Byte() = GetSubArray(a_ByteArray, i, 4)
            If (a_ReverseByteOrder = True) Then
                Array.Reverse(subArray)
            End If
            ' Int64 holds the full UInt32 range without a sign change.
            arr(index) = BitConverter.ToUInt32(subArray, 0)
            index += 1

        Next

        Return arr

    End Function

    Public Shared Function FullByteArrayToUInt32Array(ByRef a_ByteArray() As Byte, ByVal a_StartIndex As Integer, ByVal a_ReverseByteOrder As Boolean) As UInt32()

        Dim index As Integer = 0
        Dim arr(CInt((a_ByteArray.Length - a_StartIndex) / 4) - 1) As UInt32
        For i As Integer = a_StartIndex To a_ByteArray.Length - 1 Step 4

            Dim subArray As Byte() = GetSubArray(a_ByteArray, i, 4)
            If (a_ReverseByteOrder = True) Then
                Array.Reverse(subArray)
            End If
            arr(index) = BitConverter.ToUInt32(subArray, 0)
            index += 1

        Next

        Return arr

    End Function

    ''' <summary>
    ''' Extrahiert einen Block aus allen Paketen, die im übergebenen Bytearray enthalten sind.
    ''' (für Spektrumdarstellung)
    ''' </summary>
    ''' <param name="compressedSpectrumLines">Alle erhaltenen Datenbytes.</param>
    ''' <param name="compressedPacketSize">Größe des Paketes, wie es empfangen wurde.</param>
    ''' <param name="dataBlockSize">Größe des Datenblocks, der aus den empfangenen Paketen gewonnen werden soll.</param>
    ''' <param name="startPacketPosition">Startposition des Blocks im Paket.</param>
    ''' <returns>Alle extrahierten Daten, die in den Paketen den Blocke gebildet haben.</returns>
    Public Shared Function DecompressDataBlockBytesFromSpectrumLines(ByVal compressedSpectrumLines() As Byte, _
                                                                     ByVal compressedPacketSize As Integer, _
                                                                     ByVal dataBlockSize As Integer, _
                                                                     ByVal startPacketPosition As Integer) As Byte()

        ' Nothing or empty input returns an empty array, never Nothing.
        Dim decompressedSpectrumLines(-1) As Byte
        If (Not compressedSpectrumLines Is Nothing) Then

            If (compressedSpectrumLines.Length > 0) Then
                ' The output size is the packet count times the block size. For example, 18 bytes
                ' in 6-byte packets with a 4-byte block give 3 * 4 = 12 bytes. The input length is
                ' expected to be a multiple of compressedPacketSize.
                ReDim decompressedSpectrumLines((compressedSpectrumLines.Length / compressedPacketSize * dataBlockSize) - 1)

                'Erzeugen der Blöcke und kopieren in das dekomprimierte Array.
                Dim positionInDecompressedArray As Integer = 0
                For i As Integer = 0 To compressedSpectrumLines.Length - 1 Step compressedPacketSize

                    'Block aus Packet kopieren.
                    Dim packet() As Byte = GetSubArray(compressedSpectrumLines, i, compressedPacketSize)
                    ' startPacketPosition + dataBlockSize must not exceed compressedPacketSize, or
                    ' GetSubArray reads past the packet.
                    Dim dataBlock() As Byte = GetSubArray(packet, startPacketPosition, dataBlockSize)

                    'Datenblock in spectrumLines bringen.
                    dataBlock.CopyTo(decompressedSpectrumLines, positionInDecompressedArray * dataBlockSize)

                    positionInDecompressedArray += 1
                Next
            End If
        End If

        Return (decompressedSpectrumLines)

    End Function

    ''' <summary>
    ''' Reads 6-byte packets as written by CompressSpectrumLines: a big-endian UInt32 amplitude at
    ''' offset 0, then a big-endian UInt16 line index at offset 4. spectrumLines must already be
    ''' allocated. Only the lines named in the packets are overwritten; all others keep their
    ''' values.
    ''' </summary>
    Public Shared Sub DecompressSpectrumLines(ByRef spectrumLines() As UInt32, ByVal compressSpectrumData() As Byte)

        'Extrahieren der Amplitudenwerte.
        Dim spectrumLineAmplitudeBytes() As Byte = SimpleHelpFunctions.DecompressDataBlockBytesFromSpectrumLines(compressSpectrumData, _
                                                                                                                 6, _
                                                                                                                 4, _
                                                                                                                 0)
        Dim spectrumLineAmplitudes() As UInt32 = Nothing
        If (Not spectrumLineAmplitudeBytes Is Nothing) Then
            If (spectrumLineAmplitudeBytes.Length > 0) Then
                ' True is needed because CompressSpectrumLines writes both fields in reversed
                ' (big-endian) order.
                spectrumLineAmplitudes = SimpleHelpFunctions.FullByteArrayToUInt32Array(spectrumLineAmplitudeBytes, 0, True)
            End If
        End If

        'Extrahieren der Index-Werte.
        Dim spectrumLineIndexBytes() As Byte = SimpleHelpFunctions.DecompressDataBlockBytesFromSpectrumLines(compressSpectrumData, _
                                                                                                             6, _
                                                                                                             2, _
                                                                                                             4)
        Dim spectrumLineIndices() As UInt16 = Nothing
        If (Not spectrumLineIndexBytes Is Nothing) Then
            If (spectrumLineIndexBytes.Length > 0) Then
                spectrumLineIndices = SimpleHelpFunctions.FullByteArrayToUnsigned16(spectrumLineIndexBytes, 0, True)
            End If
        End If

        'Mappen der Amplituden anhand ihres Indexes auf das spectrumLines Array.
        If (Not spectrumLineAmplitudes Is Nothing AndAlso spectrumLineAmplitudes.Length > 0 _
        AndAlso Not spectrumLineIndices Is Nothing AndAlso spectrumLineIndices.Length > 0) Then
            MappDecompressSpectrumLines(spectrumLines, spectrumLineAmplitudes, spectrumLineIndices)
        End If

    End Sub

    ''' <summary>
    ''' Komprimiert die Spectrumwerte und liefert ein Bytearray 
    ''' (für Spektrumdarstellung und Übertragung)
    ''' </summary>
    ''' <param name="spectrumLines">Alle Spektrumwerte</param>
    ''' <returns>Bytearray der komprimierten Daten.</returns>
    Public Shared Function CompressSpectrumLines(ByVal spectrumLines() As UInt32) As Byte()

        'Alle Werte zwischen zwei 0-Werten ermitteln und deren Indexwert des
        'spectrumLines-Arrays merken.
        Dim spectrumLineIndices As UInt16() = New UInt16() {}
        Dim spectrumLineValues As UInt32() = New UInt32() {}
        Dim compressSpectrumData As Byte() = New Byte() {}
        If Not spectrumLines Is Nothing AndAlso spectrumLines.Length > 0 Then
            For i As Integer = 0 To spectrumLines.Length - 1
                'Wenn Wert vom Spectrum != 0 ist, dann merken.
                If (CLng(spectrumLines(i))) > 0 Then
                    ReDim Preserve spectrumLineIndices(spectrumLineIndices.Length)
                    spectrumLineIndices(spectrumLineIndices.Length - 1) = Convert.ToUInt16(i)
                    ReDim Preserve spectrumLineValues(spectrumLineValues.Length)
                    spectrumLineValues(spectrumLineValues.Length - 1) = spectrumLines(i)
                End If
            Next

            'Verhindern, dass einzelne zugehörige Amplituden- bzw. Indexwerte gelöscht
            'werden (z.B. wenn alle Werte <> 0 sind).
            If spectrumLineIndices.Length > 0 AndAlso _
                spectrumLineValues.Length > 0 AndAlso _
                spectrumLineIndices.Length = spectrumLineValues.Length Then

                'Bytearray erstellen. Bestehend aus je 6 Bytes für jeden Wert != 0.
                'An je 4 Bytes (des reversed UInt32) der Werte werden je 2 Bytes (des reversed UInt16) der Indexwerte angehangen. 
                compressSpectrumData = New Byte(spectrumLineIndices.Length * 6 - 1) {}
                For i As Integer = 0 To spectrumLineIndices.Length - 1
                    Dim packet As Byte() = New Byte(5) {}

                    Dim index As UInt16 = spectrumLineIndices(i)
                    Dim value As UInt32 = spectrumLineValues(i)

                    Dim indexBytes As Byte() = BitConverter.GetBytes(index)
                    Dim valueBytes As Byte() = BitConverter.GetBytes(value)

                    'Byteorder umdrehen
                    Array.Reverse(valueBytes)
                    valueBytes.CopyTo(packet, 0)
                    'Byteorder umdrehen
                    Array.Reverse(indexBytes)
                    indexBytes.CopyTo(packet, 4)
                    packet.CopyTo(compressSpectrumData, i * 6)

                Next
            End If
        End If
        Return (compressSpectrumData)
    End Function

    ''' <summary>
    ''' Mappt die übergebenen, dekomprimierten Spectrumdaten mit den Positionen im
    ''' spectrumLines Array.
    ''' </summary>
    ''' <param name="spectrumLines">Ziel-Array der Spectrumdaten</param>
    ''' <param name="amplitudeValues">Kompletes Array mit Spectrumamplituden.</param>
    ''' <param name="indexValues">Kompletes Array mit den zugehörigen Indexwerten.</param>
    Public Shared Sub MappDecompressSpectrumLines(ByRef spectrumLines() As UInt32, _
                                                  ByVal amplitudeValues() As UInt32, _
                                                  ByVal indexValues() As UInt16)

        ' If the two arrays differ in length, nothing is written.
        If (amplitudeValues.Length = indexValues.Length) Then
            For i As Integer = 0 To indexValues.Length - 1
                Dim index As UInt16 = indexValues(i)
                ' Indices of 1024 and above are ignored. Smaller indices must lie inside
                ' spectrumLines, or an IndexOutOfRangeException is thrown.
                If (index < 1024) Then
                    spectrumLines(index) = amplitudeValues(i)
                End If
            Next
        End If
    End Sub

    Public Shared Sub ConvertUInt32ArrayToLongArray(ByRef uint32Array() As UInt32, ByRef longArray() As Int64)
        If (Not uint32Array Is Nothing AndAlso uint32Array.Length > 0 AndAlso Not longArray Is Nothing _
            AndAlso longArray.Length > 0) Then

            ' Copies only when both arrays are non-empty and of equal length; otherwise longArray
            ' is left unchanged.
            If (longArray.Length = uint32Array.Length) Then
                For i As Integer = 0 To uint32Array.Length - 1
                    longArray(i) = uint32Array(i)
                Next
            End If
        End If
    End Sub

    Public Shared Function ToStringArray(ByVal bytesArray() As Byte) As String()
        Dim stringArray() As String = New String() {}

        For i As Integer = 0 To bytesArray.Length - 1
            ReDim Preserve stringArray(stringArray.Length)
            ' Each byte becomes its decimal text, e.g. 255 gives "255".
            stringArray(stringArray.Length - 1) = Convert.ToString(bytesArray(i))
        Next

        Return (stringArray)

    End Function

End Class
