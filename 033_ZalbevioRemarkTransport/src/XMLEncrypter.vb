Imports System.Xml
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.IO


Friend Class XMLEncrypter

    Private sErrorMsg As String
    Private sXMLKey As String
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return sErrorMsg
        End Get
    End Property

    Friend Property XMLKey() As String
        Get
            Return sXMLKey
        End Get

        Set(ByVal value As String)
            sXMLKey = value
        End Set
    End Property

    'Encrypt the data and replace the data in the input XMLdoc
    Friend Function Encrypt(ByVal xDocToEncrypt As XmlDocument, ByVal xNode As XmlNode) As XmlDocument

        Try

            Dim xReturnDocument As XmlDocument

            xReturnDocument = xDocToEncrypt

            'Create a new TripleDES key.
            Dim tDESkey As New TripleDESCryptoServiceProvider()

            If Not String.IsNullOrEmpty(sXMLKey) Then tDESkey.Key = Convert.FromBase64String(sXMLKey)

            Dim elementToEncrypt As XmlElement = xNode

            ' Create an EncryptedXml object.
            Dim exml As New EncryptedXml(xDocToEncrypt)

            ' Encrypt the element with the symmetric key.
            Dim encryptedElement As Byte() = exml.EncryptData(elementToEncrypt, tDESkey, False)

            ' Create an EncryptedData object and populate it.
            Dim edElement As New EncryptedData()
            edElement.Type = EncryptedXml.XmlEncElementUrl

            ' Create an EncryptionMethod object and set it to TRIPLEDES
            edElement.EncryptionMethod = New EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl)

            ' Add the encrypted element data to the  CipherValue object.
            edElement.CipherData = New CipherData()
            edElement.CipherData.CipherValue = encryptedElement

            EncryptedXml.ReplaceElement(elementToEncrypt, edElement, False)

            If String.IsNullOrEmpty(sXMLKey) Then sXMLKey = Convert.ToBase64String(tDESkey.Key)

            Return xReturnDocument

        Catch ex As Exception
            sErrorMsg = ex.Message
            Return xDocToEncrypt
        End Try


    End Function

    'Decrypt the XmlDocument object and return inner XML string
    Friend Function DecryptNodeValue(ByVal xEncryptedDoc As XmlDocument, ByVal sSiteID As String, ByVal sKey As String, ByVal sNodeNameToGrab As String) As String
        'Decrypts the xml config file and returns the inner XML string math the specifies node (sNodeNameToGrab)
        Dim sReturnedXML As String = String.Empty

        Try

            If Not String.IsNullOrEmpty(sKey) Then
                Dim tDESKey As New TripleDESCryptoServiceProvider()

                tDESKey.Key = Convert.FromBase64String(sKey)

                If xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID)) IsNot Nothing AndAlso xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID))("EncryptedData") IsNot Nothing Then
                    Dim exml As XmlElement = xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID))("EncryptedData")

                    ' Create an EncryptedData object and populate it.
                    Dim edElement As New EncryptedData()
                    edElement.LoadXml(exml)

                    Dim exmlKey As New EncryptedXml()
                    exmlKey.ReplaceData(exml, exmlKey.DecryptData(edElement, tDESKey))

                    sReturnedXML = xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID)).Item(sNodeNameToGrab).InnerXml

                Else
                    sErrorMsg = String.Format(My.Resources.resUIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, sSiteID)
                End If
            Else
                sErrorMsg = My.Resources.resUIMessages.KEY_NOT_PROVIDED
            End If


            Return sReturnedXML
        Catch ex As Exception
            sErrorMsg = ex.Message
            Return String.Empty
        End Try
    End Function

    'Decrypt the XmlDocument object and return
    'decrypted entire XmlDocument by REF through the first parameter.
    Friend Sub DecryptNodeValue(ByRef xEncryptedDoc As XmlDocument, ByVal sSiteID As String, ByVal sKey As String, ByVal sNodeNameToGrab As String, ByVal bIsByRef As Boolean)

        Dim sReturnedXML As String = String.Empty

        Try

            If Not String.IsNullOrEmpty(sKey) Then
                Dim tDESKey As New TripleDESCryptoServiceProvider()

                tDESKey.Key = Convert.FromBase64String(sKey)

                If xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID)) IsNot Nothing AndAlso xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID))("EncryptedData") IsNot Nothing Then
                    Dim exml As XmlElement = xEncryptedDoc.SelectSingleNode(String.Format("//FTPSite[SiteID = ""{0}""]", sSiteID))("EncryptedData")

                    ' Create an EncryptedData object and populate it.
                    Dim edElement As New EncryptedData()
                    edElement.LoadXml(exml)

                    Dim exmlKey As New EncryptedXml()
                    exmlKey.ReplaceData(exml, exmlKey.DecryptData(edElement, tDESKey))
                Else
                    sErrorMsg = String.Format(My.Resources.resUIMessages.ENCRYPTED_DATA_ENTRY_NOT_FOUND, sSiteID)
                End If
            Else
                sErrorMsg = My.Resources.resUIMessages.KEY_NOT_PROVIDED
            End If


        Catch ex As Exception
            sErrorMsg = ex.Message

        End Try
    End Sub

End Class
