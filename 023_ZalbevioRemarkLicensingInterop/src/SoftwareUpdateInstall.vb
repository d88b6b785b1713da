''' <summary>
''' These GUIDs identify the class and its interfaces to COM; changing any breaks clients built
''' against the old IDs.
''' </summary>
<ComClass(SoftwareUpdateInstall.ClassId, SoftwareUpdateInstall.InterfaceId, SoftwareUpdateInstall.EventsId)>
Public Class SoftwareUpdateInstall

    ' set ComVisible=true in AssemblyInfo
    ' from Project->Properties->Build tab->Output section, check Register for COM interop

    Public Const ClassId As String = "957f5582-984f-47e9-8e9a-ae5f6612de69" ' This the GUID for the COM class
    Public Const InterfaceId As String = "ffa002ce-4128-4d05-8aef-08fb9f237520" ' This the GUID for the exposed class interface
    Public Const EventsId As String = "72b69b9b-2628-4739-847b-26d4cf70dc40" ' This the GUID for the events associated with the COM class

    ''' <summary>
    ''' Each value is stored exactly as given and stays Nothing until a client sets it.
    ''' </summary>
    Private _installFile As String
    Property InstallFile As String
        Get
            Return _installFile
        End Get
        Set(value As String)
            _installFile = value
        End Set
    End Property

    Private _arguments As String
    Property Arguments As String
        Get
            Return _arguments
        End Get
        Set(value As String)
            _arguments = value
        End Set
    End Property

    Private _verb As String
    Property Verb As String
        Get
            Return _verb
        End Get
        Set(value As String)
            _verb = value
        End Set
    End Property

End Class
