''' <summary>
''' Read-only record of one inventory frame: antenna 0 to 3, the PC and EPC arrays as sliced from
''' the reply, and the RSSI with its top bit cleared.
''' </summary>
Public Class Tag
    Public ReadOnly Property AntennaIndex As Integer

    Public ReadOnly Property TagPC As Byte()

    Public ReadOnly Property TagEPC As Byte()

    Public ReadOnly Property Rssi As Byte

    Friend Sub New(intAntennaIndex As Integer, abytTagPC As Byte(), abytTagEPC As Byte(), bytRssi As Byte)
        Me.AntennaIndex = intAntennaIndex
        Me.TagPC = abytTagPC
        Me.TagEPC = abytTagEPC
        Me.Rssi = bytRssi
    End Sub
End Class
