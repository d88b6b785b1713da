#Region " Imports "

Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography

#End Region

''' <summary>
''' Turns a settings stream into bytes by reading one flag byte, then optionally DES-decrypting and
''' optionally inflating the rest. Shared work streams are reused between calls under a single lock.
''' </summary>
Friend NotInheritable Class SettingsStreamDecoder

#Region " Private Members "

    ''' <summary>
    ''' Reused across calls and emptied before each use; callers get a copy through ToArray, never
    ''' the stream itself.
    ''' </summary>
    Private Shared m_SmallWorkMemStream As MemoryStream = Nothing
    Private Shared m_BigWorkMemStream As MemoryStream = Nothing
    Private Shared m_ocCriticalSection As New Object
    ''' <summary>
    ''' Integer.MaxValue and Integer.MinValue mean that no capacity was preset: the first stream is
    ''' then sized from the input length, and the second at twice the decrypted length.
    ''' </summary>
    Private Shared m_inSmallWorkMemStreamSize As Integer = Integer.MaxValue
    Private Shared m_inBigWorkMemStreamSize As Integer = Integer.MinValue

#End Region

#Region " Public Methods "

#Region " Decrypt "

    ''' <summary>
    ''' Decrypts the data and returns it in an array of bytes.
    ''' </summary>
    ''' <param name="inStream">The input data.</param>
    ''' <returns>Decrypted data.</returns>
    ''' <remarks></remarks>
    Friend Shared Function DecodeSettingsStream(ByVal inStream As Stream) As Byte()
        'sync the crypt methods
        SyncLock m_ocCriticalSection
            Dim decryptOutStream As Stream = inStream
            Dim workOutStream As MemoryStream = Nothing
            ' Bit 0 marks encryption and bit 1 compression: a flag of 3 runs both steps, and a
            ' flag of 0 returns the remaining bytes unchanged.
            Dim flags As Byte = CByte(inStream.ReadByte)
            If (flags And (1 << 0)) <> 0 Then 'flag check for encrypted data

                Dim cryptoServiceProvider As New DESCryptoServiceProvider
                ' The 8 IV bytes come first and then 8 key bytes, so the ciphertext starts at
                ' offset 17.
                Dim iv(7) As Byte
                Dim bytesRead As Integer = inStream.Read(iv, 0, 8)
                cryptoServiceProvider.IV = iv
                Dim mykey(7) As Byte
                bytesRead = inStream.Read(mykey, 0, 8)
                Dim foundkey As Boolean = True
                For Each b As Byte In mykey
                    If b <> 0 Then
                        foundkey = False
                        Exit For
                    End If
                Next
                ' A key field that is all zero is replaced with the executing assembly's public
                ' key token.
                If foundkey Then
                    mykey = System.Reflection.Assembly.GetExecutingAssembly.GetName.GetPublicKeyToken
                End If

                cryptoServiceProvider.Key = mykey


                If m_SmallWorkMemStream Is Nothing Then
                    If m_inSmallWorkMemStreamSize = Integer.MaxValue Then
                        m_SmallWorkMemStream = New MemoryStream(CInt(inStream.Length))
                    Else
                        m_SmallWorkMemStream = New MemoryStream(m_inSmallWorkMemStreamSize)
                    End If
                End If
                m_SmallWorkMemStream.Position = 0
                m_SmallWorkMemStream.SetLength(0)

                Dim decryptor As ICryptoTransform = cryptoServiceProvider.CreateDecryptor

                Dim inBufferSize As Integer = decryptor.InputBlockSize
                Dim outBufferSize As Integer = decryptor.OutputBlockSize

                Dim outBuffer As Byte() = New Byte(decryptor.OutputBlockSize - 1) {}
                Dim inBuffer As Byte() = New Byte(decryptor.InputBlockSize - 1) {}

                Dim outCount As Integer
                ' Whole blocks are decrypted while more than one block remains. With 8-byte blocks
                ' and 32 bytes left, three blocks go through TransformBlock and the last 8 go to
                ' TransformFinalBlock, which strips the padding.
                Dim pos As Integer = CInt(inStream.Position)

                ' calculated how many bytes to decode in memory
                While ((pos + inBufferSize) < inStream.Length)
                    bytesRead = inStream.Read(inBuffer, 0, inBufferSize)
                    outCount = decryptor.TransformBlock(inBuffer, 0, inBufferSize, outBuffer, 0)
                    m_SmallWorkMemStream.Write(outBuffer, 0, outCount)
                    pos += inBufferSize
                End While

                ' The rest must be processed also (to close the encrypted stream correctly)
                inStream.Read(inBuffer, 0, CInt(inStream.Length - pos))

                Dim outBytes As Byte() = decryptor.TransformFinalBlock(inBuffer, 0, (CInt(inStream.Length - pos)))
                m_SmallWorkMemStream.Write(outBytes, 0, outBytes.Length)

                decryptOutStream = m_SmallWorkMemStream
                ' Rewinds the decrypted data so that the compression step reads it from the start.
                decryptOutStream.Position = 0

                workOutStream = m_SmallWorkMemStream
            End If

            If (flags And (1 << 1)) <> 0 Then 'flag check for compressed data
                Try
                    If (m_BigWorkMemStream Is Nothing) Then
                        If (m_inBigWorkMemStreamSize = Integer.MinValue) Then
                            m_BigWorkMemStream = New MemoryStream((CInt(decryptOutStream.Length) * 2))
                        Else
                            m_BigWorkMemStream = New MemoryStream(m_inBigWorkMemStreamSize)
                        End If
                    End If
                    m_BigWorkMemStream.Position = 0
                    m_BigWorkMemStream.SetLength(0)

                    ' Reads raw deflate data from either the decrypted buffer or the input itself,
                    ' in chunks of 1000 bytes.
                    Dim gzs As New DeflateStream(decryptOutStream, CompressionMode.Decompress)
                    Dim bufferSize As Integer = 1000 '1000 byte
                    Dim buffer(bufferSize - 1) As Byte
                    Dim bytesRead As Integer

                    ' Reading stops after the first read that returns fewer than 1000 bytes.
                    Do
                        bytesRead = gzs.Read(buffer, 0, bufferSize)
                        If bytesRead > 0 Then
                            m_BigWorkMemStream.Write(buffer, 0, bytesRead)
                        End If
                    Loop While bytesRead >= bufferSize

                    ' Set only when inflation finishes; if it throws, the error is swallowed and
                    ' the decrypted result, or the raw input, is returned instead.
                    workOutStream = m_BigWorkMemStream
                Catch
                End Try
            End If

            ' When neither step produced output, the bytes that follow the flag byte are read and
            ' returned as they are.
            If workOutStream IsNot Nothing Then
                Return workOutStream.ToArray
            Else
                Dim result(CInt(inStream.Length - inStream.Position) - 1) As Byte
                Dim bytesRead As Integer = inStream.Read(result, 0, result.Length)
                Return result
            End If
        End SyncLock
    End Function

#End Region

#End Region

End Class
