''' <summary>
''' Base form that holds the device configuration being edited; derived forms can override the
''' property to react when it is set.
''' </summary>
Public Class frmDeviceConfigFormBase
    Inherits System.Windows.Forms.Form

    Private _ScanDeviceConfig As ScanDeviceConfig
    Public Overridable Property ScanDeviceConfig As ScanDeviceConfig
        Get
            Return _ScanDeviceConfig
        End Get
        Set(value As ScanDeviceConfig)
            _ScanDeviceConfig = value
        End Set
    End Property
End Class
