''' <summary>
''' The reader that ReaderManager creates.
''' </summary>
Public Enum ReaderTypeEnum
    Alien
    IntermecIF2
    ZebraFX7500
    RodinbellS8600Serial
End Enum
