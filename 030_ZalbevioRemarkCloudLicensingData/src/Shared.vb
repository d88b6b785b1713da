Option Strict On
Option Explicit On
Option Infer Off
Imports System

''' <summary>
''' A collection of "shared" (non-object-specific) functions that are shared across the Remark assemblies
''' </summary>
''' <history>
''' </history>
<CLSCompliant(True)>
Public Module [Shared]

    ''' <summary>
    ''' A method to return ONLY the Short Date "Date" value for the date specified, ignoring the time entirely.
    ''' </summary>
    ''' <param name="dDate">The date to strip the time from.</param>
    ''' <returns>A nullable date object with the cleaned value (if originally null, will be returned as null); otherwise the ShortDate date.</returns>
    ''' <history>
    ''' </history>
    Public Function StripDateTime(ByVal dDate As Nullable(Of DateTime)) As Nullable(Of DateTime)
        If dDate.HasValue Then
            Return New Nullable(Of DateTime)(StripDateTime(dDate.Value))
        Else
            Return New Nullable(Of DateTime)()
        End If
    End Function

    ''' <summary>
    ''' A method to return ONLY the Short Date "Date" value for the date specified, ignoring the time entirely.
    ''' </summary>
    ''' <param name="dDate">The date to strip the time from.</param>
    ''' <returns>The ShortDate date/time value.</returns>
    ''' <history>
    ''' </history>
    Public Function StripDateTime(ByVal dDate As DateTime) As DateTime
        Return CDate(dDate.ToShortDateString())
    End Function

#Region "Protocols and Constants"

    ''' <summary>
    ''' Type of licenses issued
    ''' </summary>
    ''' <history>
    ''' </history>
    <CLSCompliant(True)>
    Public Enum LicenseType As Short

        NotSpecified = 0
        [Public] = 1
        Beta = 2
        Internal = 4
        Developer = 8
        Reseller = 16
    End Enum

    ''' <summary>
    ''' An enum that defines the different maintenance modes for History on a License
    ''' </summary>
    ''' <history>
    ''' </history>
    <CLSCompliant(True)>
    Public Enum LicenseMaintenance As Short

        All = 0			'This value represents "ALL"
        Yes = 1
        No = 2
        NotAllowed = 3
    End Enum

    ''' <summary>
    ''' An enumeration of the different possible history event types
    ''' </summary>
    ''' <history>
    ''' </history>
    <CLSCompliant(True)>
    Public Enum LicenseHistoryEventType As Short

        LicenseCreated = 0
        MaintenanceExpirationDateChanged = 1
    End Enum

#End Region

End Module
