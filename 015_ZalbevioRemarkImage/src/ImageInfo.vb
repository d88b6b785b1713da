''' <summary>
''' Provides static image information
''' </summary>
Public Class ImageInfo

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' Only the file type is set here; every numeric property starts at 0, so a stored 0
        ' cannot be told apart from a value never set.
        ImageType = ImageFileType.None
    End Sub
#Region " Public Properties "
    ''' <summary>
    ''' image file type
    ''' </summary>
    Public Property ImageType As ImageFileType

    Private _BitDepth As Integer
    ''' <summary>
    ''' bit depth of image file
    ''' </summary>
    Public Property BitDepth() As Integer
        Get
            Return _BitDepth
        End Get
        Set(ByVal Value As Integer)
            ' No range check is made, so zero or negative depths are kept as given.
            _BitDepth = Value
        End Set
    End Property
    Private _NumPages As Integer
    ''' <summary>
    ''' number of pages in image file
    ''' </summary>
    Public Property NumPages() As Integer
        Get
            Return _NumPages
        End Get
        Set(ByVal Value As Integer)
            _NumPages = Value
        End Set
    End Property
    Private _Height As Integer
    ''' <summary>
    ''' height of image in pixels
    ''' </summary>
    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal Value As Integer)
            _Height = Value
        End Set
    End Property
    Private _Width As Integer
    ''' <summary>
    ''' width of image in pixels
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal Value As Integer)
            _Width = Value
        End Set
    End Property
    ''' <summary>
    ''' Single rather than Integer, so a fractional resolution such as 199.5 is kept exactly as
    ''' passed.
    ''' </summary>
    Private _XDPI As Single
    ''' <summary>
    ''' horizontal resolution in dots-per-inch
    ''' </summary>
    Public Property XDPI() As Single
        Get
            Return _XDPI
        End Get
        Set(ByVal Value As Single)
            _XDPI = Value
        End Set
    End Property
    ''' <summary>
    ''' Set separately from XDPI, since non-square pixels give different values, e.g. 200 by
    ''' 100.
    ''' </summary>
    Private _YDPI As Single
    ''' <summary>
    ''' vertical resolution in dots-per-inch
    ''' </summary>
    Public Property YDPI() As Single
        Get
            Return _YDPI
        End Get
        Set(ByVal Value As Single)
            _YDPI = Value
        End Set
    End Property
#End Region
End Class
