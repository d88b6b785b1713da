Imports System.Text

''' <summary>
''' MD5 (RFC 1321) written out, for platforms without the MD5 crypto service. ComputeHash gives
''' the same lowercase hex text as Utilities.MD5Hash, e.g. "" hashes to
''' "d41d8cd98f00b204e9800998ecf8427e".
''' </summary>
Friend Class CustomMD5

    ''' <summary>
    ''' Left-rotation amounts for the 64 steps: four per round, repeated four times, indexed by the
    ''' step number.
    ''' </summary>
    Private Shared ReadOnly Shifts() As Integer = {7, 12, 17, 22, 7, 12, 17, 22, 7, 12, 17, 22, 7, 12, 17, 22,
                                                   5, 9, 14, 20, 5, 9, 14, 20, 5, 9, 14, 20, 5, 9, 14, 20,
                                                   4, 11, 16, 23, 4, 11, 16, 23, 4, 11, 16, 23, 4, 11, 16, 23,
                                                   6, 10, 15, 21, 6, 10, 15, 21, 6, 10, 15, 21, 6, 10, 15, 21}

    Friend Function ComputeHash(ByVal value As String) As String
        Dim message() As Byte = Encoding.UTF8.GetBytes(value)
        ' Room for the message, the 0x80 marker byte and the 8-byte bit length, rounded up to
        ' whole 64-byte blocks: 55 bytes fit in 64, 56 bytes need 128, and an empty message gives
        ' 64.
        Dim paddedLength As Integer = ((message.Length + 8) \ 64 + 1) * 64
        Dim data(paddedLength - 1) As Byte
        Array.Copy(message, data, message.Length)
        data(message.Length) = &H80
        ' The bit length is computed as ULong so that long inputs do not overflow, and it is
        ' written little-endian into the last 8 bytes, as BitConverter does on little-endian
        ' hardware.
        Array.Copy(BitConverter.GetBytes(CULng(message.Length) * 8UL), 0, data, paddedLength - 8, 8)

        Dim state() As UInteger = {&H67452301UI, &HEFCDAB89UI, &H98BADCFEUI, &H10325476UI}
        For offset As Integer = 0 To paddedLength - 1 Step 64
            Dim a As UInteger = state(0), b As UInteger = state(1), c As UInteger = state(2), d As UInteger = state(3)
            For i As Integer = 0 To 63
                Dim f As UInteger, g As Integer
                Select Case i \ 16
                    Case 0 : f = (b And c) Or (Not b And d) : g = i
                    Case 1 : f = (d And b) Or (Not d And c) : g = (5 * i + 1) Mod 16
                    Case 2 : f = b Xor c Xor d : g = (3 * i + 5) Mod 16
                    Case Else : f = c Xor (b Or Not d) : g = (7 * i) Mod 16
                End Select
                ' The step constants are derived from the sine of the step number instead of being
                ' stored in a table.
                Dim k As UInteger = CUInt(Math.Floor(Math.Abs(Math.Sin(i + 1)) * 4294967296.0))
                ' Additions run in ULong and are masked back to 32 bits, because VB checks integer
                ' overflow by default and UInteger addition could otherwise throw.
                Dim sum As UInteger = CUInt((CULng(a) + f + k + BitConverter.ToUInt32(data, offset + g * 4)) And &HFFFFFFFFUL)
                ' c takes the old b before the next line replaces b.
                a = d : d = c : c = b
                b = CUInt((CULng(b) + ((sum << Shifts(i)) Or (sum >> (32 - Shifts(i))))) And &HFFFFFFFFUL)
            Next
            state(0) = CUInt((CULng(state(0)) + a) And &HFFFFFFFFUL)
            state(1) = CUInt((CULng(state(1)) + b) And &HFFFFFFFFUL)
            state(2) = CUInt((CULng(state(2)) + c) And &HFFFFFFFFUL)
            state(3) = CUInt((CULng(state(3)) + d) And &HFFFFFFFFUL)
        Next

        Dim builder As New StringBuilder()
        For Each word As UInteger In state
            For Each b As Byte In BitConverter.GetBytes(word)
                builder.Append(b.ToString("x2"))
            Next
        Next
        Return builder.ToString()
    End Function

End Class
