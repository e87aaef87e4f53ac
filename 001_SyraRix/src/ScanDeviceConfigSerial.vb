Imports System.IO.Ports

''' <summary>
''' Adds the serial port, its framing and handshake, and the transmit power to the shared name.
''' </summary>
Public Class ScanDeviceConfigSerial
    Inherits ScanDeviceConfig

    Public Property ComPort As String
    Public Property BaudRate As Integer = 115200
    Public Property DataBits As Integer = 8
    Public Property Parity As Parity = Parity.None
    Public Property StopBits As StopBits = StopBits.One
    Public Property RtsCts As Boolean
    Public Property DsrDtr As Boolean
    Public Property XOnXOff As Boolean
    Public Property TXPower As Integer = 29
End Class
