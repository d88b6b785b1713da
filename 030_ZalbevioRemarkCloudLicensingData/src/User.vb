''' <summary>
''' Holds a user account: login name, password and salt, recovery question and answer, personal and
''' organization names, time zone, and flags and counters for approval, lockout and failed attempts.
''' The constructor starts an account as active, unapproved and not locked out, with zero failure
''' counts and LastPasswordChangedDate at DateTime.MinValue. HasPermission and CanFunction read
''' these fields to decide what the user may do.
''' </summary>
<Serializable>
Public Class User
    Inherits RemarkEntityBase

    Public Sub New()
        AlternateEmail = String.Empty
        UserName = Nothing
        Password = Nothing
        PasswordSalt = Nothing
        PasswordQuestion = Nothing
        PasswordAnswer = Nothing
        Salutation = Nothing
        FirstName = Nothing
        MiddleName = Nothing
        LastName = Nothing
        OrganizationName = Nothing
        TimeZoneID = Nothing
        UtcOffset = Nothing
        IsAdmin = False
        IsApproved = False
        IsLockedOut = False
        LastLoginDate = Nothing
        LastPasswordChangedDate = DateTime.MinValue
        LastLockoutDate = Nothing
        FailedPasswordAttemptCount = 0
        FailedPasswordAttemptWindowStart = Nothing
        FailedPasswordAnswerAttemptCount = 0
        FailedPasswordAnswerAttemptWindowStart = Nothing
        Permissions = Nothing
        IsActive = True
    End Sub

    Public Overridable Property AlternateEmail As String

    Public Overridable Property UserName As String

    Public Overridable Property Password As String

    Public Overridable Property PasswordSalt As String

    Public Overridable Property PasswordQuestion As String

    Public Overridable Property PasswordAnswer As String

    Public Overridable Property Salutation As String

    Public Overridable Property FirstName As String

    Public Overridable Property MiddleName As String

    Public Overridable Property LastName As String

    Public Overridable Property OrganizationName As String

    Public Overridable Property TimeZoneID As String

    Public Overridable Property UtcOffset As String

    Public Overridable Property IsAdmin As Boolean

    Public Overridable Property IsApproved As Boolean

    Public Overridable Property IsLockedOut As Boolean

    Public Overridable Property LastLoginDate As Date?

    Public Overridable Property LastPasswordChangedDate As Date

    Public Overridable Property LastLockoutDate As Date?

    Public Overridable Property FailedPasswordAttemptCount As Integer

    Public Overridable Property FailedPasswordAttemptWindowStart As Date?

    Public Overridable Property FailedPasswordAnswerAttemptCount As Integer

    Public Overridable Property FailedPasswordAnswerAttemptWindowStart As Date?

    Public Overridable Property Permissions As String

    Public Overridable Property IsActive As Boolean

    Public Overridable Function HasPermission(sPermissionName As String) As Boolean
        ' An admin passes every permission check, whatever Permissions holds.
        If IsAdmin Then
            Return True
        End If

        If Not String.IsNullOrEmpty(Permissions) Then
            ' Permissions is read as a comma-separated list whose entries must match exactly, case
            ' included, with no trimming. For "read, write" the second entry is " write", so
            ' asking for "write" returns False.
            Dim permissionList As String() = Permissions.Split(","c)
            Return permissionList.Contains(sPermissionName)
        End If

        ' For a non-admin, a null or empty Permissions grants nothing.
        Return False
    End Function

    Public Overridable Function CanFunction() As Boolean
        ' All three conditions must hold, so an active, approved user who is locked out still
        ' cannot function.
        Return IsActive AndAlso IsApproved AndAlso Not IsLockedOut
    End Function

End Class
