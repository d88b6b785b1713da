''' <summary>
''' None is the default value. The later members count up from 1, so reordering them changes any
''' stored numbers.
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
End Enum
