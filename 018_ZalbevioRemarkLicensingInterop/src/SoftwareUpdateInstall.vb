''' <summary>
''' ComClass exposes the public members to COM clients through the class, interface and events GUIDs
''' below. Adding or reordering members changes the interface that existing clients see.
''' </summary>
<ComClass(SoftwareUpdateInstall.ClassId, SoftwareUpdateInstall.InterfaceId, SoftwareUpdateInstall.EventsId)> _
Public Class SoftwareUpdateInstall

#Region " COM GUIDs "
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "10e19e2f-485a-4c78-adc0-f4a98feb8404"
    Public Const InterfaceId As String = "4851e700-3679-4301-bcff-d587c5de29dd"
    Public Const EventsId As String = "cc2c5f95-1bf0-4a1b-898c-0dcc89cfae7d"
#End Region

    ''' <summary>
    ''' Each field stays Nothing until its property is set. The setters store values as given,
    ''' unchecked, so empty or Nothing values reach callers unchanged.
    ''' </summary>
    Private _installFile As String
    Private _arguments As String
    Private _verb As String

#Region " A creatable COM class must have a Public Sub New() "
    Public Sub New()
    End Sub

    '''<summary>The full physical path of the EXE or MSI to install.</summary>
    Public Property InstallFile() As String
        Get
            Return _installFile
        End Get
        Set(ByVal value As String)
            _installFile = value
        End Set
    End Property
    '''<summary>The arguments to pass to the InstallFile</summary>
    Public Property Arguments() As String
        Get
            Return _arguments
        End Get
        Set(ByVal value As String)
            _arguments = value
        End Set
    End Property
    '''<summary>The ShellExecute verb to use</summary>
    Public Property Verb() As String
        Get
            Return _verb
        End Get
        Set(ByVal value As String)
            _verb = value
        End Set
    End Property
#End Region

End Class
