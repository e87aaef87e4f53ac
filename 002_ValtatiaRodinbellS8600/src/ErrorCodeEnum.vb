''' <summary>
''' Status bytes a reader returns as a one-byte reply payload; CommandSuccess (&amp;H10) is the only
''' value HandleReaderError accepts, and it turns any other into a ReaderException. Unvalued members
''' count up from the one before, so AntennaMissingError is &amp;H22, BufferIsEmptyError &amp;H38,
''' ParameterInvalid &amp;H41 and OutputPowerTooLow &amp;H57. Values that no member names can still
''' arrive, because the byte is cast without a check.
''' </summary>
Public Enum ErrorCodeEnum As Byte
    CommandSuccess = &H10
    CommandFail
    McuResetError = &H20
    CwOnError
    AntennaMissingError
    WriteFlashError
    ReadFlashError
    SetOutputPowerError
    TagInventoryError = &H31
    TagReadError
    TagWriteError
    TagLockError
    TagKillError
    NoTagError
    InventoryOkButAccessFAil
    BufferIsEmptyError
    NxpCustomCommandFail = &H3C
    AccessOrPasswordError = &H40
    ParameterInvalid
    ParameterInvalidWordCountTooLong
    ParameterInvalidMemBankOutOfRage
    ParameterInvalidLockRegionOutOfRange
    ParameterInvalidLockActionOutOfRange
    ParameterReaderAddressInvalid
    ParameterInvalidAntennaIdOutOfRange
    ParameterInvalidOutputPowerOutOfRange
    ParameterInvalidRequencyRegionOutOfRange
    ParameterInvalidBaudRateOutOfRange
    ParameterInvalidBeeperModeOutOfRange
    ParameterInvalidEpcMatchLengthTooLong
    ParameterInvalidEpcMatchLengthError
    ParameterInvalidEpcMatchMode
    ParameterInvalidFrequencyRange
    FailedToGetRN16FromTag
    ParameterInvalidDrmMode
    PllLockFail
    RfChipFailedToRespond
    FailedToAchieveDesiredOutputPower
    CopyrightAuthenticationFail
    SpectrumRegulationError
    OutputPowerTooLow
    FailedToGetRFPortReturnLoss = &HEE
End Enum
