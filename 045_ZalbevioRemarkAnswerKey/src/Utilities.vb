Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Zalbevio.Remark.Security

''' <summary>
''' The key's helpers: deep copies, the key file (the binary-serialized key, plain or encrypted
''' through TDes), the encrypted scaled score credentials and the XML settings strings.
''' </summary>
Module Utilities

    ' The key the suite's TDes is opened with; the licence library decides whether it opens.
    Private Const TDesAuthorizationKey As String = "YOUR_TDES_AUTHORIZATION_KEY"
    ' One byte per character, as TDes takes its text.
    Private ReadOnly ByteText As Encoding = Encoding.GetEncoding(28591)
    Private _TDes As TDes

    Private ReadOnly Property KeyTDes As TDes
        Get
            If _TDes Is Nothing Then _TDes = New TDes(TDesAuthorizationKey)
            Return _TDes
        End Get
    End Property

    ''' <summary>
    ''' A deep copy through binary serialization.
    ''' </summary>
    Public Function Copy(Of T)(ByVal Source As T) As T
        Using stream As New MemoryStream
            Dim formatter As New BinaryFormatter
            formatter.Serialize(stream, Source)
            stream.Position = 0
            Return CType(formatter.Deserialize(stream), T)
        End Using
    End Function

    ''' <summary>
    ''' Encrypts a credential through TDes; Unicode text is carried as hex (see HexToUnicode).
    ''' Blank text stays blank. Throws UnauthorizedAccessException until the licence library
    ''' opens TDes.
    ''' </summary>
    Public Function Encrypt(ByVal Text As String) As String
        If String.IsNullOrEmpty(Text) Then Return String.Empty
        If IsUnicodeInUse() Then Text = TDes.UnicodeToHex(Text)
        Return KeyTDes.Encrypt(Text, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Decrypts what Encrypt wrote; the caller turns hex back into Unicode text.
    ''' </summary>
    Public Function Decrypt(ByVal Text As String) As String
        If String.IsNullOrEmpty(Text) Then Return String.Empty
        Return KeyTDes.Decrypt(Text, Nothing, Nothing, Nothing)
    End Function

    Public Function HexToUnicode(ByVal Hex As String) As String
        Return TDes.HexToUnicode(Hex)
    End Function

    Public Function IsUnicodeInUse() As Boolean
        Return TDes.IsUnicodeInUse()
    End Function

    Public Function SerializeComplexSettingString(Of T)(ByVal Value As T) As String
        Dim settings As New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = False}
        Using writer As New StringWriter, xml As XmlWriter = XmlWriter.Create(writer, settings)
            Dim serializer As New XmlSerializer(GetType(T))
            serializer.Serialize(xml, Value)
            xml.Flush()
            Return writer.ToString()
        End Using
    End Function

    Public Function DeserializeComplexSettingString(Of T)(ByVal Text As String) As T
        Using reader As New StringReader(Text)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

#Region " Key file "

    ''' <summary>
    ''' Loads a key file written by SaveAnswerKey into Key. False, with Exception set, when the
    ''' file is missing or is no key.
    ''' </summary>
    Public Function LoadAnswerKey(ByVal FileName As String, ByVal Key As Key, ByRef Exception As Exception) As Boolean
        Exception = Nothing
        If Not File.Exists(FileName) Then
            Exception = New FileNotFoundException(Nothing, FileName)
            Return False
        End If
        Return LoadAnswerKey(File.ReadAllBytes(FileName), Key, Exception)
    End Function

    Public Function LoadAnswerKey(ByVal Stream As Stream, ByVal Key As Key, ByRef Exception As Exception) As Boolean
        Using buffer As New MemoryStream
            Stream.CopyTo(buffer)
            Return LoadAnswerKey(buffer.ToArray(), Key, Exception)
        End Using
    End Function

    ''' <summary>
    ''' A plain key is the binary-serialized key, which starts with a zero byte; an encrypted key
    ''' is the TDes cipher text of it, in hex. The loaded content replaces Key's; its file name
    ''' and authentication stay.
    ''' </summary>
    Public Function LoadAnswerKey(ByVal ByteArray() As Byte, ByVal Key As Key, ByRef Exception As Exception) As Boolean
        Exception = Nothing
        Try
            If ByteArray Is Nothing OrElse ByteArray.Length = 0 Then Throw New FormatException(My.Resources.ExceptionKeyInvalidFormat)
            If ByteArray(0) <> 0 Then ByteArray = ByteText.GetBytes(KeyTDes.Decrypt(Encoding.ASCII.GetString(ByteArray), Nothing, Nothing, Nothing, True))
            Dim Loaded As Key
            Using stream As New MemoryStream(ByteArray)
                Loaded = TryCast(New BinaryFormatter().Deserialize(stream), Key)
            End Using
            If Loaded Is Nothing Then Throw New FormatException(My.Resources.ExceptionKeyInvalidFormat)

            Key.Questions = Loaded.Questions
            Key.Versions = Loaded.Versions
            Key.Objectives = Loaded.Objectives
            Key.OverallGradeScale = Loaded.OverallGradeScale
            Key.ObjectivesGradeScale = Loaded.ObjectivesGradeScale
            Key.OverallScaledScore = Loaded.OverallScaledScore
            Key.ObjectivesScaledScore = Loaded.ObjectivesScaledScore
            Key.ReportHeader = Loaded.ReportHeader
            Key.TemplateName = Loaded.TemplateName
            Key.Description = Loaded.Description
            Key.Notes = Loaded.Notes
            Key.Type = Loaded.Type
            Key.CustomReportHeaderEnabled = Loaded.CustomReportHeaderEnabled
            Key.PageCount = Loaded.PageCount
            Key.ApplicationState = Loaded.ApplicationState
            Return True
        Catch ex As UnauthorizedAccessException
            Exception = ex
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is System.Runtime.Serialization.SerializationException OrElse TypeOf ex Is System.Security.Cryptography.CryptographicException
            Exception = New FormatException(My.Resources.ExceptionKeyInvalidFormat, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes the key, encrypted or not. A failure is returned in Exception; unless IsQuiet, it
    ''' is also thrown.
    ''' </summary>
    Public Function SaveAnswerKey(ByVal FileName As String, ByVal Key As Key, ByVal IsEncrypted As Boolean, ByRef Exception As Exception, ByVal IsQuiet As Boolean) As Boolean
        Dim ByteArray() As Byte = Nothing
        Exception = Nothing
        Try
            ByteArray = Serialize(Key)
            If IsEncrypted Then ByteArray = Encoding.ASCII.GetBytes(KeyTDes.Encrypt(ByteText.GetString(ByteArray), Nothing, Nothing, Nothing))
            File.WriteAllBytes(FileName, ByteArray)
            Return True
        Catch ex As Exception
            Exception = ex
            If Not IsQuiet Then Throw
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes the plain key to the stream; a Nothing stream gets a new MemoryStream.
    ''' </summary>
    Public Function SaveAnswerKey(ByRef Stream As Stream, ByVal Key As Key, ByRef Exception As Exception, ByVal IsQuiet As Boolean) As Boolean
        Dim ByteArray() As Byte = Nothing
        If Not SaveAnswerKey(ByteArray, Key, Exception, IsQuiet) Then Return False
        If Stream Is Nothing Then Stream = New MemoryStream
        Stream.Write(ByteArray, 0, ByteArray.Length)
        Return True
    End Function

    Public Function SaveAnswerKey(ByRef ByteArray() As Byte, ByVal Key As Key, ByRef Exception As Exception, ByVal IsQuiet As Boolean) As Boolean
        Exception = Nothing
        Try
            ByteArray = Serialize(Key)
            Return True
        Catch ex As Exception
            Exception = ex
            If Not IsQuiet Then Throw
        End Try
        Return False
    End Function

    Private Function Serialize(ByVal Key As Key) As Byte()
        Using stream As New MemoryStream
            Dim formatter As New BinaryFormatter
            formatter.Serialize(stream, Key)
            Return stream.ToArray()
        End Using
    End Function

#End Region

End Module
