Imports System.Xml
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml


''' <summary>
''' Encrypts one element of an XML configuration document with TripleDES, and later decrypts the
''' EncryptedData child of an FTPSite element chosen by its SiteID. EncryptElement replaces the node
''' in place. When no key was set, it keeps the generated key as Base64 in EncryptionKey so the
''' caller can store it; the decrypt methods take that Base64 key as an argument. No method throws:
''' each catches exceptions and records the message in ErrorMessage. ErrorMessage is never cleared,
''' so it can still hold a message from an earlier call.
''' </summary>
Friend NotInheritable Class FtpSiteConfigEncryptor
    Private _errorMessage As String

    Private _encryptionKey As String

    ' Default constructor
    Public Sub New()
    End Sub 'New

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    Friend Property EncryptionKey() As String
        Get
            Return _encryptionKey
        End Get
        Set(ByVal value As String)
            _encryptionKey = value
        End Set
    End Property

    Friend Function EncryptElement(ByVal document As XmlDocument, ByVal nodeToEncrypt As XmlNode) As XmlDocument
        Try
            ' originalDoc refers to the same object as document, so the document returned is the
            ' one ReplaceElement changes in place.
            Dim originalDoc As XmlDocument = document
            ' Create a TripleDES key.
            Dim tDESkey As New TripleDESCryptoServiceProvider()
            ' A set key replaces the random key the provider generates. A string that is not valid
            ' Base64, or that decodes to a length TripleDES rejects, throws; the message goes to
            ' ErrorMessage and the document is returned as it was.
            If Not String.IsNullOrEmpty(_encryptionKey) Then
                tDESkey.Key = Convert.FromBase64String(_encryptionKey)
            End If

            ' Encrypt the specified NodeToEncrypt.
            Dim node As XmlElement = CType(nodeToEncrypt, XmlElement)
            Dim exml As New EncryptedXml(document)
            ' False encrypts the whole element, tag included, which matches the XmlEncElementUrl
            ' type set below; ReplaceElement with False then swaps the entire element for the
            ' EncryptedData element.
            Dim encryptedElement As Byte() = exml.EncryptData(node, tDESkey, False)

            ' Construct an EncryptedData object and populate
            ' it with the desired encryption information.
            Dim edElement As New EncryptedData()
            edElement.Type = EncryptedXml.XmlEncElementUrl
            ' Create an EncryptionMethod element so that the
            ' receiver knows which algorithm to use for decryption.
            edElement.EncryptionMethod = New EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl)

            ' Add the encrypted element data to the
            ' EncryptedData object.
            edElement.CipherData = New CipherData()
            edElement.CipherData.CipherValue = encryptedElement

            EncryptedXml.ReplaceElement(node, edElement, False)

            ' The generated key is saved only after the replacement succeeds, so a failed first
            ' call leaves EncryptionKey empty and the next call generates a fresh key.
            If String.IsNullOrEmpty(_encryptionKey) Then
                _encryptionKey = Convert.ToBase64String(tDESkey.Key)
            End If

            Return originalDoc
        Catch e As Exception
            _errorMessage = e.Message
            Return document
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the EncryptedData child of the matching FTPSite into xmlDoc, then returns the inner
    ''' XML of elementName beneath that site; the plaintext stays in the document afterwards. For
    ''' example, siteId "7" builds //FTPSite[SiteID = "7"], which selects the first FTPSite whose
    ''' SiteID child text is 7.
    ''' </summary>
    Friend Function GetDecryptedValue(ByVal xmlDoc As XmlDocument, ByVal siteId As String, ByVal key As String, ByVal elementName As String) As String
        Dim resultText As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(key) Then
                Dim tDESkey As New TripleDESCryptoServiceProvider()
                tDESkey.Key = Convert.FromBase64String(key)
                ' A missing site and a missing EncryptedData child both produce the same not-found
                ' message.
                If xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId)) IsNot Nothing Then
                    If xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId))("EncryptedData") IsNot Nothing Then
                        Dim ec As XmlElement = xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId))("EncryptedData")
                        Dim ed As New EncryptedData()
                        ed.LoadXml(ec)
                        Dim exml As New EncryptedXml()
                        ' ReplaceData puts the decrypted content in place of the EncryptedData
                        ' element, so elementName can only be looked up after this line. If
                        ' elementName is still absent, the indexer yields Nothing and the
                        ' resulting exception lands in the Catch.
                        exml.ReplaceData(ec, exml.DecryptData(ed, tDESkey))

                        resultText = xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId))(elementName).InnerXml
                    Else
                        _errorMessage = String.Format(UIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, siteId)
                    End If
                Else
                    _errorMessage = String.Format(UIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, siteId)
                End If
            Else
                _errorMessage = UIMessages.KEY_NOT_PROVIDED
            End If
            Return resultText
        Catch e As Exception
            _errorMessage = e.Message
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Performs the same decryption as GetDecryptedValue but returns nothing; callers read the
    ''' decrypted elements from xmlDoc afterwards, and failures show only in ErrorMessage.
    ''' </summary>
    Friend Sub DecryptSiteData(ByRef xmlDoc As XmlDocument, ByVal siteId As String, ByVal key As String, ByVal elementName As String, ByVal unusedFlag As Boolean)
        Dim resultText As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(key) Then
                Dim tDESkey As New TripleDESCryptoServiceProvider()
                tDESkey.Key = Convert.FromBase64String(key)
                If xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId)) IsNot Nothing Then
                    If xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId))("EncryptedData") IsNot Nothing Then
                        Dim ec As XmlElement = xmlDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", siteId))("EncryptedData")
                        Dim ed As New EncryptedData()
                        ed.LoadXml(ec)
                        Dim exml As New EncryptedXml()
                        exml.ReplaceData(ec, exml.DecryptData(ed, tDESkey))
                    Else
                        _errorMessage = String.Format(UIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, siteId)
                    End If
                Else
                    _errorMessage = String.Format(UIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, siteId)
                End If
            Else
                _errorMessage = UIMessages.KEY_NOT_PROVIDED
            End If
        Catch e As Exception
            _errorMessage = e.Message
        End Try
    End Sub
End Class
