''' <summary>
''' Lists the reasons an activation can fail, numbered from None at 0 up to MaintenanceExpired at
''' 16. Each member after it in the first group is one higher than the member before. The later
''' names are aliases that share a base member's value; for example, FingerprintChange and
''' SystemChanged both equal SystemConfigurationChangeDetected, which is 4. Converting such a value
''' back to a name does not settle which alias is returned. Inserting a new member within the first
''' group would renumber every member after it.
''' </summary>
Public Enum ActivationError
    None = 0
    ManualActivationKeyInvalid
    ServerError
    ActivationRequired
    SystemConfigurationChangeDetected
    CredentialsChangeDetected
    SystemClockRollbackDetected
    ProductNotFound
    LicenseNotFound
    LicenseExpired
    SoftwareDeactivated
    NoAvailableActivations
    SoftwareUseCountExceeded
    HardwareKeyMissing
    ' Added for the client (011, 023): reasons that have no name above.
    LicenseDeactivatedAnonymously
    OfflineExpired
    MaintenanceExpired
    ' The same reasons under the names the client (011, 023) uses.
    Unknown = None
    Undefined = None
    AccessTokenInvalid = ManualActivationKeyInvalid
    InvalidCredentials = ManualActivationKeyInvalid
    BusyOrOffline = ServerError
    NoResponse = ServerError
    SoftwareNotActivated = ActivationRequired
    SoftwareActivationRequired = ActivationRequired
    FingerprintChange = SystemConfigurationChangeDetected
    SystemChanged = SystemConfigurationChangeDetected
    RegistrationCodeChanged = CredentialsChangeDetected
    CredentialsChanged = CredentialsChangeDetected
    SystemClockRollback = SystemClockRollbackDetected
    SystemClockTampered = SystemClockRollbackDetected
    ClockRollback = SystemClockRollbackDetected
    NoProductInSoftware = ProductNotFound
    NoLicenseInSoftware = LicenseNotFound
    SoftwareActivationExpired = LicenseExpired
    LicenseDeactivated = SoftwareDeactivated
    MaxActivationsReached = NoAvailableActivations
    ReactivationRequired = OfflineExpired
    MissingHardwareKey = HardwareKeyMissing
    HardwareKeyNotAttached = HardwareKeyMissing
End Enum
