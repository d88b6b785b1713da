Imports System.Security.Cryptography
Imports System.Text


''' <summary>
''' Summary description for RSA
''' </summary>
Public Class RSA
	''' <summary>
	''' Returns active RSA Cryptographic Service Provider
	''' </summary>
	Private ReadOnly Provider As RSACryptoServiceProvider
       ''' <summary>
       ''' Gets or sets the use optimal asymmetric encryption padding.
       ''' </summary>
       ''' <value><c>true</c> if use optimal asymmetric encryption padding; otherwise, <c>false</c>.</value>
       Private Property UseOptimalAsymmetricEncryptionPadding() As Boolean = True
	''' <summary>
	''' Return Public Key.
	''' </summary>
	''' <value>The public key.</value>
	Public ReadOnly Property PublicKey() As String
		Get
			Return Convert.ToBase64String([Encoding].UTF8.GetBytes(Provider.ToXmlString(False)))
		End Get
	End Property

	''' <summary>
	''' Return Entire Key Pair.  Do not disclose.  Use Protect on server.
	''' </summary>
	''' <value>The keypair.</value>
	Public ReadOnly Property Keypair() As String
		Get
			' This includes the private parameters, so anyone holding this string can decrypt.
			Return Convert.ToBase64String([Encoding].UTF8.GetBytes(Provider.ToXmlString(True)))
		End Get
	End Property

       ''' <summary>
       ''' Gets the public RSA parameters.
       ''' </summary>
       ''' <value>The public parameters.</value>
       Public ReadOnly Property PublicParameters() As RSAParameters
		Get
			Return Provider.ExportParameters(False)
		End Get
	End Property

       ''' <summary>
       ''' Gets the public and private RSA parameters.
       ''' </summary>
       ''' <value>The parameters.</value>
       Public ReadOnly Property Parameters() As RSAParameters
		Get
			Return Provider.ExportParameters(True)
		End Get
	End Property

	''' <summary>
	''' Initializes a new instance of the <see cref="RSA" /> class.
	''' </summary>
	''' <param name="keyContainerName">Name of the key container.</param>
	Public Sub New(ByVal keyContainerName As String)
		Me.New(2048, keyContainerName)
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="RSA" /> class.
	''' </summary>
	''' <param name="keySize">Size of the key.</param>
	''' <param name="keyContainerName">Name of the key container.</param>
       Public Sub New(ByVal keySize As Integer, ByVal keyContainerName As String)
           Me.New(keySize, keyContainerName, Nothing)
       End Sub

       ''' <summary>
       ''' Initializes a new instance of the <see cref="RSA" /> class.
       ''' </summary>
       ''' <param name="keySize">Size of the key.</param>
       ''' <param name="keyContainerName">Name of the key container.</param>
       ''' <param name="key">The key.</param>
       Public Sub New(ByVal keySize As Integer, ByVal keyContainerName As String,
                      ByVal key As String)
		Dim options = New CspParameters() With {
               .KeyContainerName = keyContainerName
	    }
		' A named container keeps its key. If the container already exists, its stored key is
		' loaded instead of a new key of keySize bits.
		Me.Provider = New RSACryptoServiceProvider(keySize, options)

		' Import Key.
		If Not String.IsNullOrWhiteSpace(key) Then
			' Decode key.
			Dim originalKey As String = Encoding.UTF8.GetString(Convert.FromBase64String(key))

			' The key is expected as Base64 of UTF-8 XML, the format that PublicKey and
			' Keypair produce.
			Me.Provider.FromXmlString(originalKey)
		End If
	End Sub

       ''' <summary>
       ''' Encrypts the specified plaintext.
       ''' </summary>
       ''' <param name="plaintext">The plaintext.</param>
       ''' <returns>System.String.</returns>
       Public Function Encrypt(ByVal plaintext As String) As String
		Return Encrypt(plaintext, Nothing)
	End Function

	''' <summary>
	''' Encrypt Key.  If Public Key is provided use this one.
	''' </summary>
	''' <param name="data">Data to be encrypted.</param>
	''' <param name="publicKey">Public Key to be used to Encrypt ( This should be used when interacting with 3rd parties)</param>
	''' <returns>System.String.</returns>
	Public Function Encrypt(ByVal data As String, publicKey As String) As String
		' This is captured before any import so it can be restored. The provider must hold a
		' private key, or this export throws.
		Dim privateKey As String = Me.Provider.ToXmlString(True)

		Try
			' Import the provided public key.
			If Not String.IsNullOrWhiteSpace(publicKey) Then
				Dim originalKey As String = Encoding.UTF8.GetString(Convert.FromBase64String(publicKey))

				Me.Provider.FromXmlString(originalKey)
			End If

			' Encrypt Data.
			Dim bytesPlainTextData As Byte() = [Encoding].UTF8.GetBytes(data)
			' With OAEP the input may be at most the key length in bytes minus 42, so a
			' 2048-bit key takes at most 214 UTF-8 bytes.
			Dim bytesCypherText As Byte() = Me.Provider.Encrypt(bytesPlainTextData, Me.UseOptimalAsymmetricEncryptionPadding)

			Return Convert.ToBase64String(bytesCypherText)
		Finally
			' This runs even on failure and puts back the key pair that a caller's public key
			' replaced. Until then, other calls on this instance use the foreign key.
			Me.Provider.FromXmlString(privateKey)
		End Try
	End Function

       ''' <summary>
       ''' Decrypts the specified data.
       ''' </summary>
       ''' <param name="data">The data.</param>
       ''' <returns>System.String.</returns>
       Public Function Decrypt(ByVal data As String) As String
		' Return an empty string when data is null or empty.
		If String.IsNullOrEmpty(data) Then Return String.Empty
		Dim bytesCypherText As Byte() = Convert.FromBase64String(data)
		' Padding must match Encrypt. The input is one block of key length, which is 256 bytes
		' or 344 Base64 characters for 2048 bits.
		Dim bytesPlainTextData As Byte() = Me.Provider.Decrypt(bytesCypherText, Me.UseOptimalAsymmetricEncryptionPadding)

		Return [Encoding].UTF8.GetString(bytesPlainTextData)
	End Function
End Class
