Option Strict On
Option Explicit On
Imports System
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Linq
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json

''' <summary>
''' Base class for all entities in the system
''' </summary>
''' <history>
''' </history>
<Serializable()>
Public MustInherit Class RemarkEntityBase

    Private _id As Guid = Guid.Empty

    <XmlAttribute("id"), JsonProperty("ID", Required:=Required.AllowNull)>
    Public Overridable Property ID() As Guid
        Get
            Return _id
        End Get
        Protected Set(value As Guid)
            _id = value
        End Set
    End Property

    Private _DateCreated As DateTime = DateTime.UtcNow

    <XmlAttribute("datecreated"), JsonProperty("DateCreated", Required:=Required.AllowNull)>
    Public Overridable Property DateCreated() As DateTime
        Get
            Return Me._DateCreated
        End Get
        Set(ByVal value As DateTime)
            Me._DateCreated = value
        End Set
    End Property

    Private _LastUpdatedDate As DateTime = DateTime.UtcNow

    <XmlAttribute("lastupdateddate"), JsonProperty("LastUpdatedDate", Required:=Required.AllowNull)>
    Public Overridable Property LastUpdatedDate() As DateTime
        Get
            Return Me._LastUpdatedDate
        End Get
        Set(ByVal value As DateTime)
            Me._LastUpdatedDate = value
        End Set
    End Property

    Private _VersionStamp As Integer = 0

    <XmlIgnore, JsonIgnore>
    Public Overridable Property VersionStamp() As Integer
        Get
            Return Me._VersionStamp
        End Get
        Set(ByVal value As Integer)
            Me._VersionStamp = value
        End Set
    End Property

    ''' <summary>
    ''' Method for computing a cryptographic version stamp hash string for REMARK Entity instances (Access tokens, bearer 
    ''' tokens, and refresh tokens). These types of REMARK entities prefer to be immutable objects once they are 
    ''' created and written to the RERO.
    ''' </summary>
    ''' <returns>A unique cryptographic string for REMARK entity that can be used instead of version stamps</returns>
    ''' <remarks></remarks>
    Public Overridable Function VersionStampHashString() As String

        ' Get the string of the data we want to hash: it has to be reasonably castable to text...
        Dim sDataToHash As String = _id.ToString & "+" & _VersionStamp
        Dim sVersionStamp As String

        ' Compute the hash code from the data:
        Dim bytesToHash() As Byte
        bytesToHash = (New System.Text.UTF8Encoding).GetBytes(sDataToHash)

        Using sha As SHA256 = SHA256.Create()
            bytesToHash = sha.ComputeHash(bytesToHash)
            sVersionStamp = Convert.ToBase64String(bytesToHash)
        End Using

        ' Return it!
        Return sVersionStamp

    End Function

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Return a byte array that represents a binary serialized instance of this object.  Objects should be 
    ''' marked Serializable.
    ''' 
    ''' Example:  myBytes = myClassInstance.ToByteArray()
    ''' </summary>
    ''' <returns>Byte array</returns>
    ''' <history>
    ''' </history>
    Public Overridable Function ToByteArray() As Byte()

        If Not Me.GetType().IsSerializable Then Throw New InvalidOperationException($"The type {Me.GetType().Name} must be a Serializable class")

        Dim f As New BinaryFormatter
        Dim s As New MemoryStream

        f.Serialize(s, Me)
        Return s.ToArray

    End Function

    ''' <summary>
    ''' Return a string that represents an XML-serialized version of this object.  Objects should
    ''' be marked Serializable.
    ''' 
    ''' Example:  myXmlString = myClassInstance.ToStringAsXml()
    ''' </summary>
    ''' <returns>String with XML contents</returns>
    ''' <history>
    ''' </history>
    Public Overridable Function ToStringAsXml() As String

        If Not Me.GetType().IsSerializable Then Throw New InvalidOperationException($"The type {Me.GetType().Name} must be a Serializable class")

        Dim serializer As New XmlSerializer(Me.GetType)
        Dim builder As New StringBuilder
        Dim stw As New StringWriter(builder)

        serializer.Serialize(stw, Me)
        Return builder.ToString

    End Function

    ''' <summary>
    ''' Return an XDocument that represents an XML-serialized version of this object.  Objects
    ''' should be marked Serializable.
    ''' 
    ''' Example:  myXDocument = myClassInstance.ToXDocument()
    ''' </summary>
    ''' <returns>XDocument instance</returns>
    ''' <history>
    ''' </history>
    Public Overridable Function ToXDocument() As XDocument

        Return XDocument.Load(New StringReader(Me.ToStringAsXml))
    End Function

    ''' <summary>
    ''' Takes this instance and saves a binary serialization of this object to the destination stream specified.  The 
    ''' stream must be open and writable (use stream.CanWrite()) to verify that the operation can take place.
    ''' </summary>
    ''' <param name="destination"></param>
    ''' <history>
    ''' </history>
    Public Overridable Sub ToStream(ByVal destination As Stream)

        If Not destination.CanWrite Then Throw New IOException("The destination stream must be writable")

        Dim v() As Byte = Me.ToByteArray

        destination.Write(v, 0, v.Length)
    End Sub

    ''' <summary>
    ''' Takes a byte array and returns an instance of this object based on the byte array's contents
    ''' </summary>
    ''' <typeparam name="T">The type of RemarkEntityBase class to cast to on deserialization</typeparam>
    ''' <param name="buffer">A byte array containing a binary serialized object</param>
    ''' <returns>An instance of type T</returns>
    ''' <history>
    ''' </history>
    Public Shared Function FromByteArrayToObject(Of T As RemarkEntityBase)(ByVal buffer As Byte()) As T

        If Not GetType(T).IsSerializable Then Throw New InvalidOperationException($"The type {GetType(T).Name} must be a Serializable class")

        Dim o As New BinaryFormatter
        Dim i As New MemoryStream(buffer)

        Return CType(o.Deserialize(i), T)
    End Function

    ''' <summary>
    ''' Takes an XML string and outputs an instance of the object specified.  The XML string should have been generated
    ''' with ToStringAsXml() - see the above function.
    ''' </summary>
    ''' <typeparam name="T">The type of RemarkEntityBase class to cast to on deserialization</typeparam>
    ''' <param name="xmlString">An XML string containing an XML-serialized object for instantiation</param>
    ''' <returns>An instance of type T</returns>
    ''' <history>
    ''' </history>
    Public Shared Function FromXmlStringToObject(Of T As RemarkEntityBase)(ByVal xmlString As String) As T

        If Not GetType(T).IsSerializable Then Throw New InvalidOperationException($"The type {GetType(T).Name} must be a Serializable class")

        Dim s As New XmlSerializer(GetType(T))
        Dim r As New StringReader(xmlString)
        Return CType(s.Deserialize(r), T)

    End Function

    ''' <summary>
    ''' Takes an XDocument object and converts to an object instance specified based on the XDocument's contents.  This
    ''' XDocument instance should have been created from a call to ToXDocument() (see the above function).
    ''' </summary>
    ''' <typeparam name="T">The type of RemarkEntityBase class to cast to on deserialization</typeparam>
    ''' <param name="source">An XDocument instance to convert</param>
    ''' <returns>An instance of type T</returns>
    ''' <history>
    ''' </history>
    Public Shared Function FromXDocumentToObject(Of T As RemarkEntityBase)(ByVal source As XDocument) As T

        If Not GetType(T).IsSerializable Then
            Throw New InvalidOperationException(String.Format("The type {0} must be a Serializable class", GetType(T).Name))
        End If

        Return FromXmlStringToObject(Of T)(source.ToString)
    End Function

    ''' <summary>
    ''' Takes a stream and returns an instance of the object from the stream.  The stream must be open, readable and
    ''' seekable (use stream.CanRead() and stream.CanSeek() to test this on the stream) else the function will throw
    ''' an exception.
    ''' </summary>
    ''' <typeparam name="T">The type of RemarkEntityBase class to cast to on deserialization</typeparam>
    ''' <param name="source">The stream to read from</param>
    ''' <returns>An instance of type T</returns>
    ''' <history>
    ''' </history>
    Public Shared Function FromStreamToObject(Of T As RemarkEntityBase)(ByVal source As Stream) As T

        If Not GetType(T).IsSerializable Then Throw New InvalidOperationException($"The type {GetType(T).Name} must be a Serializable class")
        If Not source.CanRead Or Not source.CanSeek Then Throw New IOException("Cannot read from the source stream.  The stream must be readable and seekable")

        Dim i As Integer
        Dim v As Byte() = New Byte(CInt(source.Length)) {}

        Do While i < CInt(source.Length)
            Dim n As Integer = source.Read(v, i, CInt(source.Length) - i)
            If n = 0 Then Exit Do
            i += n
        Loop

        Return FromByteArrayToObject(Of T)(v)
    End Function
End Class
