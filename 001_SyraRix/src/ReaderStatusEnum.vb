''' <summary>
''' The states a reader reports through ApplicationMessenger.ReaderStatusUpdated.
''' </summary>
Public Enum ReaderStatusEnum
    Idle
    Connecting
    LoggingIn
    Scanning
    Disconnecting
    FailedToConnect
    InvalidCredentials
    GeneralError
    ConfigurationRequired
End Enum
