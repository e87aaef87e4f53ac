''' <summary>
''' Bit flags choosing antenna ports; bit n selects antenna n, so AllAntennas is 15.
''' </summary>
<Flags()>
Public Enum AntennaEnum
    Antenna0 = 1
    Antenna1 = 2
    Antenna2 = 4
    Antenna3 = 8
    AllAntennas = Antenna0 + Antenna1 + Antenna2 + Antenna3
End Enum
