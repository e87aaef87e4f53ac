''' <summary>
''' Command bytes placed in the command field of every frame. A member without a value takes the
''' previous one plus one, so CmdWriteGpioValue is &amp;H61, the CmdReset block runs &amp;H70 to
''' &amp;H7B, the CmdEpcTagWrite block &amp;H82 to &amp;H86, and CmdInventoryBufferReset is
''' &amp;H93. Replies carry the same byte back, which the reader class casts to this type and
''' compares with the command it sent.
''' </summary>
Friend Enum CommandEnum As Byte
    CmdReadGpioValue = &H60
    CmdWriteGpioValue
    CmdSetAntConnectionDetector
    CmdGetAntConnectionDetector

    CmdSetTemporaryOutputPower = &H66
    CmdSetReaderIdentifier
    CmdGetReaderIdentifier
    CmdSetRfLinkProfile
    CmdGetRfLinkProfile
    CmdReset = &H70
    CmdSetUartBaudrate
    CmdGetFirmwareVersion
    CmdSetReaderAddress
    CmdSetWorkAntenna
    CmdGetWorkAntenna
    CmdSetOutputPower
    CmdGetOutputPower
    CmdSetFrequencyRegion
    CmdGetFrequencyRegion
    CmdSetBeeperMode
    CmdGetReaderTemperature

    CmdGetRfPortReturnLoss = &H7E

    CmdEpcTagWrite = &H82
    CmdEpcTagLock
    CmdEpcTagKill
    CmdEpcSetAccessMatch
    CmdEpcGetAccessMatch

    CmdEpcFastSwitchAntInventory = &H8A
    CmdEpcSetCustomizedSessionTargetInventory
    CmdEpcSetImpinkFastTid
    CmdEpcSetAndSaveImpinjFastTid
    CmdEpcGetImpinjFastTid

    CmdIsoInventory = &HB0
    CmdIsoTagRead
    CmdIsoTagWrite
    CmdIsoTagLock
    CmdIsoTagQueryLock

    CmdInventoryBufferGet = &H90
    CmdInventoryBufferGetAndReset
    CmdInventoryBufferGetTagCount
    CmdInventoryBufferReset
End Enum
