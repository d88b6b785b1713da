''' <summary>
''' Holds the settings an FTP upload needs as COM-visible properties: the files to send, server
''' address and target directory, credentials, transfer mode, maximum file size, file-lock timeout,
''' and what to do when the remote file already exists. No transfer happens here; every property is
''' a plain get/set over its own private field. The exception is FileLockTimeOut, whose setter
''' ignores values that are not positive. The three GUID constants fix the class's COM identity.
''' </summary>
<ComClass(FTPSession.ClassId, FTPSession.InterfaceId, FTPSession.EventsId)> _
Public Class FTPSession

#Region "COM GUIDs"

    Public Const ClassId As String = "6D42CC4A-AF5F-47D5-8769-5BD2E55A4449"
    Public Const InterfaceId As String = "F54961ED-7C6F-48F2-8D0A-389A442053FE"
    Public Const EventsId As String = "F2E46259-5C3C-40C7-AB55-B9E6AB2172FE"
#End Region

    'Collection of files to send
    Dim oSendFiles As New ArrayList()

    ''' <summary>
    ''' The getter returns the live list, so callers can add file entries to it directly. The setter
    ''' replaces the reference, and the list is untyped, so any object can be stored.
    ''' </summary>
    Public Property SendFiles() As ArrayList
        Get
            Return oSendFiles
        End Get
        Set(ByVal value As ArrayList)
            oSendFiles = value
        End Set
    End Property


    Dim sUsername As String
    Public Property Username() As String
        Get
            Return sUsername
        End Get
        Set(ByVal value As String)
            sUsername = value
        End Set
    End Property

    Dim eTransferType As TransType
    ''' <summary>
    ''' Members start at 1, so a new instance's field holds 0, which matches neither Binary nor
    ''' ASCII until a value is assigned.
    ''' </summary>
    Enum TransType
        Binary = 1
        ASCII = 2
    End Enum
    Public Property TransferType() As TransType
        Get
            Return eTransferType
        End Get
        Set(ByVal value As TransType)
            eTransferType = value
        End Set
    End Property

    Dim sTargetDirectory As String
    Public Property TargetDirectory() As String
        Get
            Return sTargetDirectory
        End Get
        Set(ByVal value As String)
            sTargetDirectory = value
        End Set
    End Property

    Dim sServerAddress As String
    Public Property ServerAddress() As String
        Get
            Return sServerAddress
        End Get
        Set(ByVal value As String)
            sServerAddress = value
        End Set
    End Property

    Dim sPassword As String
    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal value As String)
            sPassword = value
        End Set
    End Property

    ''' <summary>
    ''' No unit or range is enforced; the value stays 0 until set.
    ''' </summary>
    Dim dMaxFileSize As Double
    Public Property MaxFileSize() As Double
        Get
            Return dMaxFileSize
        End Get
        Set(ByVal value As Double)
            dMaxFileSize = value
        End Set
    End Property

    Dim shFileLockTimeOut As Int16
    Public Property FileLockTimeOut() As Short
        Get
            Return shFileLockTimeOut
        End Get
        Set(ByVal value As Short)
            ' Only positive values are stored. Setting 30 and then -5 leaves 30, and the field
            ' stays at its initial 0 if no positive value was ever given.
            If value > 0 Then shFileLockTimeOut = value
        End Set
    End Property

    Dim eFileExistsAction As FileExistsAct
    ''' <summary>
    ''' Members start at 1, so an unset FileExistsAction reads as 0, which is neither Overwrite nor
    ''' DoNotUpload.
    ''' </summary>
    Enum FileExistsAct
        Overwrite = 1
        DoNotUpload = 2
    End Enum
    Public Property FileExistsAction() As FileExistsAct
        Get
            Return eFileExistsAction
        End Get
        Set(ByVal value As FileExistsAct)
            eFileExistsAction = value
        End Set
    End Property
End Class
