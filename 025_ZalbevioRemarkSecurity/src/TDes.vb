Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The suite's Triple-DES helper: turns short texts (mail and FTP credentials, database
''' connection strings) into hex cipher text and back. Encrypt and Decrypt work only after
''' Authenticate has accepted the caller's key through the licence library.
''' </summary>
Public Class TDes

    ' One byte per character: callers pad text to 8-character blocks, and Unicode text is carried
    ' as UnicodeToHex text.
    Private Shared ReadOnly TextEncoding As Encoding = Encoding.GetEncoding(28591)

    Private _Authenticated As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal authenticationKey As String)
        Authenticate(authenticationKey)
    End Sub

    Public Function Authenticate(ByVal authenticationKey As String) As Boolean
        _Authenticated = New Manager().Authenticate(authenticationKey, String.Empty, String.Empty)
        Return _Authenticated
    End Function

    Public ReadOnly Property Authenticated As Boolean
        Get
            Return _Authenticated
        End Get
    End Property

    Public Function Encrypt(ByVal text As String, ByVal key1 As String, ByVal key2 As String, ByVal key3 As String) As String
        Using transform As ICryptoTransform = CreateCipher(key1, key2, key3).CreateEncryptor()
            Dim data As Byte() = TextEncoding.GetBytes(text)
            Return BytesToHex(transform.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>
    ''' Unless keepPadding is True, the null characters that fill the last block are removed.
    ''' </summary>
    Public Function Decrypt(ByVal text As String, ByVal key1 As String, ByVal key2 As String, ByVal key3 As String, Optional ByVal keepPadding As Boolean = False) As String
        Using transform As ICryptoTransform = CreateCipher(key1, key2, key3).CreateDecryptor()
            Dim data As Byte() = HexToBytes(text)
            Dim result As String = TextEncoding.GetString(transform.TransformFinalBlock(data, 0, data.Length))
            Return If(keepPadding, result, result.TrimEnd(ChrW(0)))
        End Using
    End Function

    ' The cipher key is taken from a hash of the three key parts, so parts passed as Nothing or
    ' repeated still give a full Triple-DES key.
    Private Function CreateCipher(ByVal key1 As String, ByVal key2 As String, ByVal key3 As String) As TripleDES
        If Not _Authenticated Then Throw New UnauthorizedAccessException()
        Dim cipher As TripleDES = TripleDES.Create()
        Using hash As SHA256 = SHA256.Create()
            cipher.Key = hash.ComputeHash(Encoding.UTF8.GetBytes(key1 & ChrW(0) & key2 & ChrW(0) & key3)).Take(24).ToArray()
        End Using
        cipher.Mode = CipherMode.ECB
        cipher.Padding = PaddingMode.Zeros
        Return cipher
    End Function

    ''' <summary>
    ''' Encrypt takes one byte per character, so Unicode text always goes through UnicodeToHex.
    ''' </summary>
    Public Shared Function IsUnicodeInUse() As Boolean
        Return True
    End Function

    Public Shared Function UnicodeToHex(ByVal text As String) As String
        Return BytesToHex(Encoding.Unicode.GetBytes(text))
    End Function

    Public Shared Function HexToUnicode(ByVal hex As String) As String
        Return Encoding.Unicode.GetString(HexToBytes(hex))
    End Function

    Private Shared Function BytesToHex(ByVal data As Byte()) As String
        Return String.Concat(data.Select(Function(b) b.ToString("X2")))
    End Function

    Private Shared Function HexToBytes(ByVal hex As String) As Byte()
        Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray()
    End Function

End Class
