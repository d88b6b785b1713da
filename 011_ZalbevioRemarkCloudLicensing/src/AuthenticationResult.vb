Namespace Global.Zalbevio.Remark.Licensing.Request.Domain

    ''' <summary>
    ''' Outcome of a local licence check (SoftwareAuthentication.Authenticate): exactly one of the
    ''' Is* properties is True; the other properties hold the values of that case.
    ''' </summary>
    Public NotInheritable Class AuthenticationResult

        ''' <summary>
        ''' Tag fixes which case an instance is, and each Is* property compares it with one member;
        ''' the numbers are given explicitly, so reordering the members does not change them.
        ''' </summary>
        Public Enum Tags
            Authenticated = 0
            InvalidCredentials = 1
            LicenseExpired = 2
            MissingHardwareKey = 3
            LicenseNotAuthenticated = 4
            AssemblyNotAuthenticated = 5
        End Enum

        ''' <summary>
        ''' The constructor is private, so instances come only from the shared members and New*
        ''' factories below; each sets Tag once, and it never changes afterwards.
        ''' </summary>
        Private Sub New(tag As Tags)
            Me.Tag = tag
        End Sub

        Public ReadOnly Property Tag As Tags
        ''' <summary>
        ''' Properties that a case does not set keep their defaults: False, an empty string, or
        ''' Date.MinValue for ExpirationDate.
        ''' </summary>
        Public ReadOnly Property IsActivationEnabled As Boolean
        Public ReadOnly Property SerialNumber As String = String.Empty
        Public ReadOnly Property AuthenticationCode As String = String.Empty
        Public ReadOnly Property ExpirationDate As Date

        ''' <summary>
        ''' These two cases carry no data, so one shared instance of each is created with the type
        ''' and handed to every caller; all properties are read-only, so one caller cannot change
        ''' what another sees.
        ''' </summary>
        Public Shared ReadOnly Property MissingHardwareKey As New AuthenticationResult(Tags.MissingHardwareKey)
        Public Shared ReadOnly Property AssemblyNotAuthenticated As New AuthenticationResult(Tags.AssemblyNotAuthenticated)

        Public Shared Function NewAuthenticated(isActivationEnabled As Boolean) As AuthenticationResult
            ' The object initializer assigns the backing field of a ReadOnly auto-property, which
            ' only code inside this class can do; this is how the factories fill in values after
            ' the private constructor.
            Return New AuthenticationResult(Tags.Authenticated) With {._IsActivationEnabled = isActivationEnabled}
        End Function

        Public Shared Function NewInvalidCredentials(serialNumber As String, authenticationCode As String) As AuthenticationResult
            Return New AuthenticationResult(Tags.InvalidCredentials) With {._SerialNumber = serialNumber, ._AuthenticationCode = authenticationCode}
        End Function

        Public Shared Function NewLicenseExpired(expirationDate As Date, isActivationEnabled As Boolean) As AuthenticationResult
            Return New AuthenticationResult(Tags.LicenseExpired) With {._ExpirationDate = expirationDate, ._IsActivationEnabled = isActivationEnabled}
        End Function

        Public ReadOnly Property IsAuthenticated As Boolean
            Get
                Return Tag = Tags.Authenticated
            End Get
        End Property

        Public ReadOnly Property IsInvalidCredentials As Boolean
            Get
                Return Tag = Tags.InvalidCredentials
            End Get
        End Property

        Public ReadOnly Property IsLicenseExpired As Boolean
            Get
                Return Tag = Tags.LicenseExpired
            End Get
        End Property

        Public ReadOnly Property IsMissingHardwareKey As Boolean
            Get
                Return Tag = Tags.MissingHardwareKey
            End Get
        End Property

        Public ReadOnly Property IsLicenseNotAuthenticated As Boolean
            Get
                Return Tag = Tags.LicenseNotAuthenticated
            End Get
        End Property

        Public ReadOnly Property IsAssemblyNotAuthenticated As Boolean
            Get
                Return Tag = Tags.AssemblyNotAuthenticated
            End Get
        End Property

    End Class

End Namespace
