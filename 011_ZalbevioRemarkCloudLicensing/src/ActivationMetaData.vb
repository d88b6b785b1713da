' Holds one activation record and converts it to and from flat text in which each field is a
' "Name=value" pair and pairs are separated by vertical tab characters. Serialize writes every
' field in a fixed order, plus the file version passed in by the caller. Deserialize splits that
' text, clears all fields through Reset, then assigns each pair whose key names a known property.
' Dates pass through the Utilities ISO string helpers, and a missing nullable date is written as
' an empty value.
Imports System.Text

''' <summary>
''' This class handles reading and writing the ActivationMetaData for a given distribution. 
''' </summary>
Public Class ActivationMetaData      
    ''' <summary>
    ''' Deserialize splits each pair on every occurrence of this character, so only the text between
    ''' the first and second "=" becomes the value.
    ''' </summary>
    Private Const KeyValueDelimiter As Char = "="c
    ''' <summary>
    ''' The member names are the keys written to the text and matched back by Enum.TryParse, so
    ''' renaming a member changes the format and makes older keys be skipped.
    ''' </summary>
    Private Enum MetaDataProperty
        LicenseID
        ActivationID
        SerialNumber
        AuthenticationCode
        Fingerprint
        IsActivated
        DateLicenseExpires
        DateActivated
        DateDeactivated
        DateLastConfirmedServer
        DateLastConfirmedLocal
        MaxDaysWithoutActivating
        FileVersion
        DateLicenseMaintenanceExpires
    End Enum
    ''' <summary>
    ''' Serialize writes its parameter rather than this property, and neither Serialize, Deserialize
    ''' nor Reset assigns it.
    ''' </summary>
    Public Property FileVersion As ActivationFileVersion
    Public Property LicenseID As String
    Public Property ActivationID() As String
    Public Property SerialNumber As String
    Public Property AuthenticationCode() As String
    Public Property Fingerprint As String
    Public Property IsActivated As Boolean
    Public Property DateActivated() As Date?
    Public Property DateLicenseExpires As Date?
    Public Property DateLicenseMaintenanceExpires As Date?
    Public Property DateDeactivated As Date?
    Public Property DateLastConfirmedServer As Date?
    Public Property DateLastConfirmedLocal As Date?
    Public Property MaxDaysWithoutActivating As Integer
    ''' <summary>
    ''' For example, a null DateActivated produces "DateActivated=" followed by a vertical tab, and
    ''' Deserialize then receives an empty value for that key.
    ''' </summary>
    Public Function Serialize(fileVersionValue As ActivationFileVersion) As String
        Dim serializedInfo As String
        Try
            Dim stringBuilder As New StringBuilder()
            stringBuilder.Append(MetaDataProperty.ActivationID.ToString & KeyValueDelimiter & ActivationID & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.AuthenticationCode.ToString & KeyValueDelimiter & AuthenticationCode & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateActivated.ToString & KeyValueDelimiter & If(DateActivated Is Nothing, String.Empty, Utilities.DateToIsoString(DateActivated)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateLicenseExpires.ToString & KeyValueDelimiter & If(DateLicenseExpires Is Nothing, String.Empty, Utilities.DateToIsoString(DateLicenseExpires)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateLicenseMaintenanceExpires.ToString & KeyValueDelimiter & If(DateLicenseMaintenanceExpires Is Nothing, String.Empty, Utilities.DateToIsoString(DateLicenseMaintenanceExpires)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateDeactivated.ToString & KeyValueDelimiter & If(DateDeactivated Is Nothing, String.Empty, Utilities.DateToIsoString(DateDeactivated)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateLastConfirmedServer.ToString & KeyValueDelimiter & If(DateLastConfirmedServer Is Nothing, String.Empty, Utilities.DateToIsoString(DateLastConfirmedServer)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.DateLastConfirmedLocal.ToString & KeyValueDelimiter & If(DateLastConfirmedLocal Is Nothing, String.Empty, Utilities.DateToIsoString(DateLastConfirmedLocal)) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.Fingerprint.ToString & KeyValueDelimiter & Fingerprint & vbVerticalTab)
            ' CInt(True) is -1 in Visual Basic, so the stored value is "-1" or "0"; Deserialize
            ' treats any nonzero number as activated.
            stringBuilder.Append(MetaDataProperty.IsActivated.ToString & KeyValueDelimiter & CInt(IsActivated) & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.LicenseID.ToString & KeyValueDelimiter & LicenseID & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.MaxDaysWithoutActivating.ToString & KeyValueDelimiter & MaxDaysWithoutActivating & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.SerialNumber.ToString & KeyValueDelimiter & SerialNumber & vbVerticalTab)
            stringBuilder.Append(MetaDataProperty.FileVersion.ToString & KeyValueDelimiter & fileVersionValue & vbVerticalTab)
            ' Removing the trailing separator keeps the split in Deserialize from producing an
            ' empty last item.
            serializedInfo = stringBuilder.ToString.TrimEnd(vbVerticalTab)
        Catch ex As Exception
            Throw
        End Try
        Return serializedInfo
    End Function
    Public Sub Deserialize(ByVal metaDataContents As String, fileVersionValue As ActivationFileVersion)
        Try
            ' A Nothing input throws here, before Reset, so the existing field values are left
            ' untouched.
            Dim metaDataList = metaDataContents.Split(vbVerticalTab).ToList
            ' Clearing after the split means any key absent from the text ends up at its Reset
            ' default rather than keeping an earlier value.
            Reset()
            Dim keyValuePair As List(Of String)
            Dim metaKey As MetaDataProperty
            Dim metaValue As String
            For Each Item In metaDataList
                keyValuePair = Item.Split(KeyValueDelimiter).ToList
                ' Unknown or empty keys fail to parse and are skipped. Enum.TryParse also accepts
                ' numeric names, so "3=x" sets SerialNumber.
                If [Enum].TryParse(keyValuePair(0), metaKey) Then
                    ' A pair with no "=" yields an empty value instead of an index error.
                    metaValue = If(keyValuePair.Count > 1, keyValuePair(1), String.Empty)
                    Select Case metaKey
                        Case MetaDataProperty.ActivationID : ActivationID = metaValue
                        Case MetaDataProperty.AuthenticationCode : AuthenticationCode = metaValue
                        Case MetaDataProperty.DateLicenseExpires : DateLicenseExpires = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.DateLicenseMaintenanceExpires : DateLicenseMaintenanceExpires = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.DateActivated : DateActivated = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.DateDeactivated : DateDeactivated = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.DateLastConfirmedServer : DateLastConfirmedServer = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.DateLastConfirmedLocal : DateLastConfirmedLocal = Utilities.DateFromIsoString(metaValue)
                        Case MetaDataProperty.Fingerprint : Fingerprint = metaValue
                        ' Val reads the leading number, so "-1" gives True, while "" or "abc"
                        ' gives 0 and therefore False.
                        Case MetaDataProperty.IsActivated : IsActivated = (Val(metaValue) <> 0)
                        Case MetaDataProperty.LicenseID : LicenseID = metaValue
                        ' Val returns a Double and CInt rounds it: "12.6" gives 13, and
                        ' non-numeric text gives 0.
                        Case MetaDataProperty.MaxDaysWithoutActivating : MaxDaysWithoutActivating = CInt(Val(metaValue))
                        Case MetaDataProperty.SerialNumber : SerialNumber = metaValue
                        Case MetaDataProperty.FileVersion
                            ' A blank version value maps to None, while an unparsable one leaves
                            ' fileVersionValue as it was passed in.
                            If String.IsNullOrWhiteSpace(metaValue) Then
                                fileVersionValue = ActivationFileVersion.None
                            Else
                                Dim version As ActivationFileVersion
                                If [Enum].TryParse(metaValue, version) Then fileVersionValue = version
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Restores every data field to empty, Nothing, False or 0. Deserialize relies on this before
    ''' it parses.
    ''' </summary>
    Public Sub Reset()
        ActivationID = String.Empty
        AuthenticationCode = String.Empty
        DateLicenseExpires = Nothing
        DateLicenseMaintenanceExpires = Nothing
        DateActivated = Nothing
        DateDeactivated = Nothing
        DateLastConfirmedServer = Nothing
        DateLastConfirmedLocal = Nothing
        Fingerprint = String.Empty
        IsActivated = False
        LicenseID = String.Empty
        MaxDaysWithoutActivating = 0
        SerialNumber = String.Empty
    End Sub
End Class
