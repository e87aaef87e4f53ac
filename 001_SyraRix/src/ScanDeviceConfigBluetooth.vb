''' <summary>
''' Bluetooth device settings: a BluetoothMac string and a TXPower integer that starts at 29.
''' </summary>
Public Class ScanDeviceConfigBluetooth
    Inherits ScanDeviceConfig

    Public Property BluetoothMac As String
    Public Property TXPower As Integer = 29
End Class
