<Serializable>
Public Class LicenseHistory
    Inherits RemarkEntityBase

    ''' <summary>
    ''' Navigation properties start null and the ID properties start as Guid.Empty. Nothing here
    ''' keeps ProductID, LicenseID or UserID in step with Product, License or User.
    ''' </summary>
    Public Sub New()
        Product = Nothing
        License = Nothing
        User = Nothing
    End Sub

    Public Overridable Property ProductID As Guid

    Public Overridable Property Product As Product

    Public Overridable Property LicenseID As Guid

    Public Overridable Property License As License

    Public Overridable Property UserID As Guid

    Public Overridable Property User As User

    Public Overridable Property EventType As [Shared].LicenseHistoryEventType

    ''' <summary>
    ''' This the date that is associated with the LicenseHistoryEventType, 
    ''' e.g., if the event is PackageDateChange the event date will be the package start date that is changed
    ''' </summary>
    Public Overridable Property EventDate As DateTime?
        Get
            Return _EventDate
        End Get
        Set
            ' SQL dates are only precise to a second, so make sure we can successfully terminate deltas done on these dates (issue with EOP CLI)
            _EventDate = [Shared].StripDateTime(Value)
        End Set
    End Property
    ''' <summary>
    ''' The initializer bypasses the setter. Only values assigned through EventDate pass through
    ''' StripDateTime, so null stays null until then.
    ''' </summary>
    Private _EventDate As DateTime? = Nothing

    ''' <summary>
    ''' This is the date preceding the EventType, i.e., if the EventType is PackageDateChange, the PreviousEventDate will be the Package start date before change
    ''' </summary>
    Public Overridable Property PreviousEventDate As DateTime?
        Get
            Return _PreviousEventDate
        End Get
        Set
            ' SQL dates are only precise to a second, so make sure we can successfully terminate deltas done on these dates (issue with EOP CLI)
            _PreviousEventDate = [Shared].StripDateTime(Value)
        End Set
    End Property
    ''' <summary>
    ''' As with EventDate, only assignments through the property are stripped. The field
    ''' initializer is not.
    ''' </summary>
    Private _PreviousEventDate As DateTime? = Nothing

End Class
