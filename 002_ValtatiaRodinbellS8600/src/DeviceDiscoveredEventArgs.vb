''' <summary>
''' Carries the TCP endpoint of one discovered reader port.
''' </summary>
Public Class DeviceDiscoveredEventArgs
    Inherits EventArgs

    Public ReadOnly Property Endpoint As System.Net.IPEndPoint

    Friend Sub New(iepEndpoint As System.Net.IPEndPoint)
        Me.Endpoint = iepEndpoint
    End Sub
End Class
