''' <summary>
''' Network port modes numbered 0 to 3; discovery reports a port only in TcpServer mode.
''' </summary>
Friend Enum NetCommModeEnum As Byte
    TcpServer
    TcpClient
    UdpServer
    UdpClient
End Enum
