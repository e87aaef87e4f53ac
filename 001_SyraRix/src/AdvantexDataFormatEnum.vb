''' <summary>
''' What each line of the Advantex output holds.
''' </summary>
Public Enum AdvantexDataFormatEnum
    ''' <summary>
    ''' The tags in range only.
    ''' </summary>
    Json
    ''' <summary>
    ''' The tags in range and the reader status.
    ''' </summary>
    JsonWithStatus
End Enum
