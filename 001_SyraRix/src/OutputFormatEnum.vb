''' <summary>
''' How a tag ID is written by the outputs.
''' </summary>
Public Enum OutputFormatEnum
    ''' <summary>
    ''' The ID's last 16 hex digits as a 20-digit decimal.
    ''' </summary>
    Format16H20D
    ''' <summary>
    ''' The whole ID in hex.
    ''' </summary>
    FormatHex
End Enum
