Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Summary description for AES
''' </summary>
Public Class AES
	''' <summary>
	''' AES Active Provider.
	''' </summary>
	Private _Provider As AesCryptoServiceProvider = Nothing
	''' <summary>
	''' Gets the key.
	''' </summary>
	''' <value>The key.</value>
	Public ReadOnly Property Key() As String
		Get
			Return Convert.ToBase64String(_Provider.Key)
		End Get
	End Property

	''' <summary>
	''' Returns the IV.
	''' </summary>
	''' <value>The IV.</value>
	Public ReadOnly Property IV() As String
		Get
			Return Convert.ToBase64String(_Provider.IV)
		End Get
	End Property

	''' <summary>
	''' Initializes a new instance of the <see cref="AES" /> class.
	''' </summary>
	Public Sub New()
		_Provider = New AesCryptoServiceProvider()
		_Provider.GenerateKey()
		_Provider.GenerateIV()
	End Sub

       ''' <summary>
       ''' Initializes a new instance of the <see cref="AES" /> class.
       ''' </summary>
       ''' <param name="key">The key.</param>
       ''' <param name="iv">The iv.</param>
       Public Sub New(ByVal key As String, ByVal iv As String)
		_Provider = New AesCryptoServiceProvider()

		' If the key or iv are null or empty, then generate them ..
		If String.IsNullOrEmpty(key) OrElse String.IsNullOrEmpty(iv) Then
			' If either value is missing, both are regenerated, so a key passed without an IV
			' is discarded.
			_Provider.GenerateKey()
			_Provider.GenerateIV()
		Else
			' Assume the incoming key and iv are in base64 format ..
			_Provider.Key = Convert.FromBase64String(key)
			' Decoded lengths must suit AES, a 16, 24 or 32 byte key and a 16 byte IV, or the
			' setters throw.
			_Provider.IV = Convert.FromBase64String(iv)
		End If
	End Sub

       ''' <summary>
       ''' Initializes a new instance of the <see cref="AES" /> class.
       ''' </summary>
       ''' <param name="key">The key.</param>
       ''' <param name="iv">The iv.</param>
       Public Sub New(ByVal key() As [Byte], ByVal iv() As [Byte])
		_Provider = New AesCryptoServiceProvider()
		_Provider.Key = key
		_Provider.IV = iv
	End Sub

	''' <summary>
	''' Encrypts data using the specified plaintext.
	''' </summary>
	''' <param name="plaintext">String to be encrypted.</param>
	''' <returns>Encrypted Base64 String</returns>
	Public Function Encrypt(ByVal plaintext As String) As String
		' Every call reuses this instance's key and IV, so equal plaintexts give equal output,
		' and Decrypt needs that same pair.
		Dim transform As ICryptoTransform = _Provider.CreateEncryptor()
		Dim rgbEncrypted As [Byte]()
		Using msEncrypt As New MemoryStream()
			Using csEncrypt As New CryptoStream(msEncrypt, transform, CryptoStreamMode.Write)
				' Default PKCS7 padding rounds up to whole 16 byte blocks, so 20 UTF-8 bytes
				' become 32 cipher bytes, or 44 Base64 characters.
				Using swEncrypt As New StreamWriter(csEncrypt)
					'Write all data to the stream.
					swEncrypt.Write(plaintext)
				End Using
				' Read only after the writer is disposed, which closes the CryptoStream and
				' writes the final padded block; reading earlier would lose that block.
				rgbEncrypted = msEncrypt.ToArray()
			End Using
		End Using
		' Return the encrypted bytes from the memory stream.
		Return Convert.ToBase64String(rgbEncrypted)
	End Function

       ''' <summary>
       ''' Decrypts the data using the specified encryptedText.
       ''' </summary>
       ''' <param name="encryptedText">The encrypted text.</param>
       ''' <returns>String.</returns>
       Public Function Decrypt(ByVal encryptedText As String) As String
		' Declare the string used to hold the decrypted text.
		Dim plaintext As String = Nothing
		' A wrong key or IV usually shows up as a padding error while reading below.
		Dim rgbCipher As [Byte]() = Convert.FromBase64String(encryptedText)
		Dim transform As ICryptoTransform = _Provider.CreateDecryptor()
		Using msDecrypt As New MemoryStream(rgbCipher)
			Using csDecrypt As New CryptoStream(msDecrypt, transform, CryptoStreamMode.Read)
				Using srDecrypt As New StreamReader(csDecrypt)
					' Read the decrypted bytes from the decrypting stream
					' and place them in a string.
					plaintext = srDecrypt.ReadToEnd()
				End Using
			End Using
		End Using
		Return plaintext
	End Function
End Class
