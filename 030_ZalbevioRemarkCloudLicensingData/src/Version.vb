''' <summary>
''' Describes one released version of a product, linked to an update, with two sets of release notes
''' and a license type that starts as NotSpecified. ReleaseDate is stored only after it passes
''' through [Shared].StripDateTime, and it defaults to the current UTC time treated the same way.
''' </summary>
<Serializable>
Public Class Version
    Inherits RemarkEntityBase

    Public Sub New()
        Update = Nothing
        Product = Nothing
        ProductVersion = Nothing
        ReleaseNotes = Nothing
        ReleaseNotesNoMaintenance = Nothing
        Type = [Shared].LicenseType.NotSpecified
    End Sub

    Public Overridable Property UpdateID As Guid

    Public Overridable Property Update As Update

    Public Overridable Property ProductID As Guid

    Public Overridable Property Product As Product

    Public Overridable Property ProductVersion As String

    Public Overridable Property ReleaseDate As Date
        Get
            ' The backing field is typed Object, so the getter converts it back to a Date with
            ' CDate.
            Return CDate(_ReleaseDate)
        End Get
        Set
            ' SQL dates are only precise to a second, so make sure we can successfully terminate deltas done on these dates (issue with EOP CLI)
            _ReleaseDate = [Shared].StripDateTime(Value)
        End Set
    End Property
    Private _ReleaseDate As Object = [Shared].StripDateTime(DateTime.UtcNow)

    Public Overridable Property ReleaseNotes As String

    Public Overridable Property [ReleaseNotesNoMaintenance] As String

    Public Overridable Property Type As [Shared].LicenseType

    Public Overridable Function GetProductVersion() As System.Version
        ' Reads the auto-property's backing field. A blank or whitespace string gives version 0.0;
        ' any other string is parsed, so "2.1.3" yields 2.1.3, and a malformed one makes the
        ' constructor throw.
        If String.IsNullOrWhiteSpace(_ProductVersion) = True Then
            Return New System.Version
        End If

        Return New System.Version(_ProductVersion)
    End Function
End Class
