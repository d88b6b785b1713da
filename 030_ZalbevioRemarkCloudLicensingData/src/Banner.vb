Imports System.Collections.Concurrent

<Serializable()>
Public Class Banner
    Inherits RemarkEntityBase

    Public Sub New()
        'Object initialization here
        Title = Nothing
        Message = Nothing
        ' New banners can be dismissed unless this is cleared. Both version bounds and all
        ' date fields start as Nothing.
        IsDismissable = True
        MinVersion = Nothing
        MaxVersion = Nothing
        StartDate = Nothing
        ExpirationDate = Nothing
        StartDayRelativeToMaintenance = Nothing
        NumberOfDaysRelativeToMaintenance = Nothing
        Type = [Shared].LicenseType.NotSpecified
        LicenseMaintenance = [Shared].LicenseMaintenance.All
    End Sub

#Region "Banner Properties"

    Public Overridable Property ProductID As Guid
    Public Overridable Property Product As Product = Nothing
    Public Overridable Property Title As String
    Public Overridable Property Message As String
    Public Overridable Property IsDismissable As Boolean
    Public Overridable Property MinVersion As String
    Public Overridable Property MaxVersion As String
    Public Overridable Property StartDate As Date?
    Public Overridable Property ExpirationDate As Date?
    Public Overridable Property StartDayRelativeToMaintenance As Short?
    Public Overridable Property NumberOfDaysRelativeToMaintenance As Short?
    Public Overridable Property Type As [Shared].LicenseType
    Public Overridable Property LicenseMaintenance As [Shared].LicenseMaintenance
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Returns the Version object for the App Version. Returns Nothing if the Version string is invalid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetMaxVersion() As System.Version
        Try
            ' Reads the backing field, so an override of MaxVersion is bypassed. New Version
            ' needs two to four numeric parts: "2.1" parses, but "2" throws and returns
            ' Nothing.
            Return New System.Version(_MaxVersion)
        Catch ex As Exception
            ' An unset version and a malformed one both come back as Nothing, so callers
            ' cannot tell them apart.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Version object for the App Version. Returns Nothing if the Version string is invalid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetMinVersion() As System.Version
        Try
            ' Same rules as GetMaxVersion. Nothing, "" or "5" all give Nothing, and "5.0.1"
            ' parses.
            Return New System.Version(_MinVersion)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
