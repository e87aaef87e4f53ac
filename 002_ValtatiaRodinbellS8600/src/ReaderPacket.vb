''' <summary>
''' One protocol frame minus its start byte, length and checksum: reader address, command and
''' payload. Data may be Nothing when sending, which SendPacket treats as empty; ReceivePacket
''' always fills it, with an empty array for a bare reply.
''' </summary>
Friend Class ReaderPacket
    Public Property Address As Byte

    Public Property Command As CommandEnum

    Public Property Data As Byte()

    Public Sub New()

    End Sub

    Public Sub New(bytAddress As Byte, ceCommand As CommandEnum)
        Me.Address = bytAddress
        Me.Command = ceCommand
    End Sub

    Public Sub New(bytAddress As Byte, ceCommand As CommandEnum, abytData As Byte())
        Me.Address = bytAddress
        Me.Command = ceCommand
        Me.Data = abytData
    End Sub
End Class
