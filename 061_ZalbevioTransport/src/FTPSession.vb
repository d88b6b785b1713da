' Holds the settings for one FTP upload as a COM-visible object: server, credentials, transfer
' mode, target directory, what to do when the file already exists, a size limit, a timeout and the
' list of files to send. Every property reads or writes one private field. FileLockTimeOut is the
' only setter that filters input: it ignores zero and negative values. The class has no upload
' logic of its own, so nothing here enforces an order of calls.
Imports System.Collections

''' <summary>
''' The three GUID constants give the COM class, its interface and its event interface fixed
''' identities, so COM clients keep binding to the same IDs across rebuilds.
''' </summary>
<ComClass(FTPSession.ClassId, FTPSession.InterfaceId, FTPSession.EventsId)> _
Public NotInheritable Class FTPSession
    Public Const ClassId As String = "F7AC77AD-2AFD-4759-9884-E8852BE921F7"
    Public Const InterfaceId As String = "5DFB48AB-6838-4623-9673-F6BD6B6E1E7F"
    Public Const EventsId As String = "D6118D3B-C1D6-4f70-BA4D-E7C1A9D9A652"

    ''' <summary>
    ''' Both enums start at 1, so an enum field that has never been assigned still holds 0, which
    ''' matches no named member.
    ''' </summary>
    Public Enum TransType
        Binary = 1
        ASCII = 2
    End Enum
    Public Enum FileExistsAct
        Overwrite = 1
        DoNotUpload = 2
    End Enum


    Private mstrServerAddress As String, mstrUsername As String
    Private mstrPassword As String
    Private meTransferType As TransType
    Private mstrTargetDirectory As String
    Private meFileExistsAction As FileExistsAct
    Private mdMaxFileSize As Double
    Private mr2TransferTimeOut As Int16
    ''' <summary>
    ''' The list is created with the object, so SendFiles returns a usable list until a caller
    ''' assigns Nothing through the setter.
    ''' </summary>
    Private mcolSendFiles As New ArrayList

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The getter returns the same ArrayList instance the session holds, so a caller that adds to
    ''' it changes the session's list directly; the setter replaces that instance.
    ''' </summary>
    Public Property SendFiles() As ArrayList
        Get
            SendFiles = mcolSendFiles
        End Get

        Set(ByVal Value As ArrayList)
            mcolSendFiles = Value
        End Set
    End Property

    Public Property Username() As String
        Get
            Username = mstrUsername
        End Get
        Set(ByVal Value As String)
            mstrUsername = Value
        End Set
    End Property

    Public Property TransferType() As TransType
        Get
            TransferType = meTransferType
        End Get
        Set(ByVal Value As TransType)
            meTransferType = Value
        End Set
    End Property

    Public Property TargetDirectory() As String
        Get
            TargetDirectory = mstrTargetDirectory
        End Get
        Set(ByVal Value As String)
            mstrTargetDirectory = Value
        End Set
    End Property

    Public Property ServerAddress() As String
        Get
            ServerAddress = mstrServerAddress
        End Get

        Set(ByVal Value As String)
            mstrServerAddress = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = mstrPassword
        End Get

        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

    Public Property MaxFileSize() As Double
        Get
            MaxFileSize = mdMaxFileSize
        End Get

        Set(ByVal Value As Double)
            mdMaxFileSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mr2TransferTimeOut, which starts at 0. A value of zero or less is ignored and the
    ''' previous value stays: setting 5 and then -1 leaves 5.
    ''' </summary>
    Public Property FileLockTimeOut() As Int16
        Get
            FileLockTimeOut = mr2TransferTimeOut
        End Get
        Set(ByVal Value As Int16)
            If Value > 0 Then
                mr2TransferTimeOut = Value
            End If
        End Set
    End Property

    Public Property FileExistsAction() As FileExistsAct
        Get
            FileExistsAction = meFileExistsAction
        End Get

        Set(ByVal Value As FileExistsAct)
            meFileExistsAction = Value
        End Set
    End Property
End Class
