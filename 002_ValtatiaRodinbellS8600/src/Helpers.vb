''' <summary>
''' Shared helpers of the library.
''' </summary>
Friend Module Helpers
    ''' <summary>
    ''' A readable text for a reader status code; a code that is not listed gives its number.
    ''' </summary>
    Public Function GetErrorText(eceErrorCode As ErrorCodeEnum) As String
        ' A Select Case takes the first Case whose value matches. If two enum members shared a
        ' value, the text on the earlier line would be returned for both.
        Select Case eceErrorCode
            ' Success has a text too, so any status the reader sends, including success, can be
            ' passed here without checking it first.
            Case ErrorCodeEnum.CommandSuccess : Return "Command succeeded"
            Case ErrorCodeEnum.CommandFail : Return "Command failed"
            Case ErrorCodeEnum.McuResetError : Return "MCU reset error"
            Case ErrorCodeEnum.CwOnError : Return "Failed to turn on the carrier wave"
            Case ErrorCodeEnum.AntennaMissingError : Return "Antenna is not connected"
            Case ErrorCodeEnum.WriteFlashError : Return "Failed to write flash"
            Case ErrorCodeEnum.ReadFlashError : Return "Failed to read flash"
            Case ErrorCodeEnum.SetOutputPowerError : Return "Failed to set output power"
            Case ErrorCodeEnum.TagInventoryError : Return "Tag inventory failed"
            Case ErrorCodeEnum.TagReadError : Return "Tag read failed"
            Case ErrorCodeEnum.TagWriteError : Return "Tag write failed"
            Case ErrorCodeEnum.TagLockError : Return "Tag lock failed"
            Case ErrorCodeEnum.TagKillError : Return "Tag kill failed"
            Case ErrorCodeEnum.NoTagError : Return "No tag found"
            ' The texts are written independently of the member names' spelling. Callers should
            ' compare the enum value, not the returned text.
            Case ErrorCodeEnum.InventoryOkButAccessFAil : Return "Inventory succeeded but tag access failed"
            Case ErrorCodeEnum.BufferIsEmptyError : Return "Tag buffer is empty"
            Case ErrorCodeEnum.NxpCustomCommandFail : Return "NXP custom command failed"
            Case ErrorCodeEnum.AccessOrPasswordError : Return "Access failed or wrong password"
            ' From here to the end of the parameter group, every text starts with "Invalid
            ' parameter". All except this first one add a colon and the name of the field that was
            ' rejected.
            Case ErrorCodeEnum.ParameterInvalid : Return "Invalid parameter"
            Case ErrorCodeEnum.ParameterInvalidWordCountTooLong : Return "Invalid parameter: word count too long"
            Case ErrorCodeEnum.ParameterInvalidMemBankOutOfRage : Return "Invalid parameter: memory bank out of range"
            Case ErrorCodeEnum.ParameterInvalidLockRegionOutOfRange : Return "Invalid parameter: lock region out of range"
            Case ErrorCodeEnum.ParameterInvalidLockActionOutOfRange : Return "Invalid parameter: lock action out of range"
            Case ErrorCodeEnum.ParameterReaderAddressInvalid : Return "Invalid parameter: reader address"
            Case ErrorCodeEnum.ParameterInvalidAntennaIdOutOfRange : Return "Invalid parameter: antenna ID out of range"
            Case ErrorCodeEnum.ParameterInvalidOutputPowerOutOfRange : Return "Invalid parameter: output power out of range"
            ' The text names the frequency region, whatever the member's spelling.
            Case ErrorCodeEnum.ParameterInvalidRequencyRegionOutOfRange : Return "Invalid parameter: frequency region out of range"
            Case ErrorCodeEnum.ParameterInvalidBaudRateOutOfRange : Return "Invalid parameter: baud rate out of range"
            Case ErrorCodeEnum.ParameterInvalidBeeperModeOutOfRange : Return "Invalid parameter: beeper mode out of range"
            Case ErrorCodeEnum.ParameterInvalidEpcMatchLengthTooLong : Return "Invalid parameter: EPC match too long"
            Case ErrorCodeEnum.ParameterInvalidEpcMatchLengthError : Return "Invalid parameter: EPC match length"
            Case ErrorCodeEnum.ParameterInvalidEpcMatchMode : Return "Invalid parameter: EPC match mode"
            Case ErrorCodeEnum.ParameterInvalidFrequencyRange : Return "Invalid parameter: frequency range"
            ' This code and the PLL, RF chip and power codes below describe radio or tag failures
            ' rather than bad input. Resending the same command may therefore give a different
            ' result.
            Case ErrorCodeEnum.FailedToGetRN16FromTag : Return "Failed to get RN16 from tag"
            ' The DRM mode error belongs to the parameter group even though it comes after the
            ' RN16 error.
            Case ErrorCodeEnum.ParameterInvalidDrmMode : Return "Invalid parameter: DRM mode"
            Case ErrorCodeEnum.PllLockFail : Return "PLL lock failed"
            Case ErrorCodeEnum.RfChipFailedToRespond : Return "RF chip failed to respond"
            Case ErrorCodeEnum.FailedToAchieveDesiredOutputPower : Return "Failed to achieve the desired output power"
            Case ErrorCodeEnum.CopyrightAuthenticationFail : Return "Copyright authentication failed"
            Case ErrorCodeEnum.SpectrumRegulationError : Return "Spectrum regulation error"
            Case ErrorCodeEnum.OutputPowerTooLow : Return "Output power too low"
            Case ErrorCodeEnum.FailedToGetRFPortReturnLoss : Return "Failed to get RF port return loss"
            ' X2 pads to two hex digits, so an unlisted code whose value is 10 reads "Unknown
            ' reader error &H0A". If the enum value lies outside 0 to 255, CByte throws
            ' OverflowException instead of returning text.
            Case Else : Return String.Format("Unknown reader error &H{0:X2}", CByte(eceErrorCode))
        End Select
    End Function
End Module
