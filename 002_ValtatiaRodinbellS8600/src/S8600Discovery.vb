' Finds readers on the local network over UDP broadcast. The constructor binds a UdpClient to port
' 60000 on the given address and starts a callback receive loop. SendDiscoveryProbe broadcasts a
' search request to port 50000, and each search acknowledgement triggers a configuration request
' for that device's MAC, also broadcast. Each configuration reply raises DeviceDiscovered once for
' every enabled port set to TcpServer, pairing the replying address with that port's number.
' Replies that fail to decode, or whose handling throws, are dropped without notice.
Imports System.Net
Imports System.Net.Sockets

Public Class S8600Discovery

#Region "Constants"
    ''' <summary>
    ''' The probe always uses the newer flag; configuration requests echo whichever flag the
    ''' acknowledging device sent back.
    ''' </summary>
    Friend Const CONFIG_FLAG_OLD As String = "NET_MODULE_COMM"

    Friend Const CONFIG_FLAG_NEW As String = "CH9121_CFG_FLAG"
#End Region

#Region "Member Variables"
    Private m_iaBinding As IPAddress

    Private m_iaBroadcast As IPAddress

    Private m_ucClient As UdpClient
#End Region

#Region "Events"
    Public Event DeviceDiscovered As EventHandler(Of DeviceDiscoveredEventArgs)
#End Region

#Region "Constructors/Destructors"
    Public Sub New(iaBinding As IPAddress, iaBroadcast As IPAddress)
        m_iaBinding = iaBinding
        m_iaBroadcast = iaBroadcast

        m_ucClient = New UdpClient()

        m_ucClient.Client.Bind(New IPEndPoint(m_iaBinding, 60000))
        m_ucClient.Client.SendTimeout = 5000
        m_ucClient.Client.ReceiveTimeout = 5000
        m_ucClient.Client.ReceiveBufferSize = 2048
        m_ucClient.EnableBroadcast = True

        ' Receiving starts here, before any probe, so DeviceDiscovered can fire on a callback
        ' thread as soon as a reply arrives; handlers should be attached before
        ' SendDiscoveryProbe.
        m_ucClient.BeginReceive(AddressOf OnReceive, Nothing)
    End Sub
#End Region

#Region "Public Functions"
    Public Sub SendDiscoveryProbe()
        Dim ncRequest As New NetComm(CONFIG_FLAG_NEW, NetComm.CommandEnum.Search)

        Dim abytData As Byte() = ncRequest.Serialize()

        m_ucClient.Send(abytData, abytData.Length, New IPEndPoint(m_iaBroadcast, 50000))
    End Sub
#End Region

#Region "Private Functions"
    Private Sub SendGetDeviceConfig(strFlag As String, abytDeviceMac As Byte())
        Dim ncRequest As New NetComm(strFlag, NetComm.CommandEnum.Get, abytDeviceMac)

        Dim abytData As Byte() = ncRequest.Serialize()

        m_ucClient.Send(abytData, abytData.Length, New IPEndPoint(m_iaBroadcast, 50000))
    End Sub

    ''' <summary>
    ''' The inner Try lets one bad datagram or failing handler pass while the loop rearms; the outer
    ''' Try ends the loop silently if BeginReceive itself throws.
    ''' </summary>
    Private Sub OnReceive(ar As IAsyncResult)
        Dim iepReportEndpoint As New IPEndPoint(IPAddress.Any, 0)

        Try
            ' End receive
            Try
                Dim abytData As Byte() = m_ucClient.EndReceive(ar, iepReportEndpoint)

                ProcessResponse(abytData, iepReportEndpoint)
            Catch
                ' Nothing for now
            End Try

            ' Begin receive again
            m_ucClient.BeginReceive(AddressOf OnReceive, Nothing)
        Catch
            ' Nothing for now
        End Try
    End Sub

    Private Sub ProcessResponse(abytData As Byte(), iepReportEndpoint As IPEndPoint)
        Dim ncReply As NetComm = NetComm.Deserialize(abytData)

        If ncReply IsNot Nothing Then
            Select Case ncReply.Command
                Case NetComm.CommandEnum.AckSearch
                    SendGetDeviceConfig(ncReply.Flag, ncReply.DeviceMac)

                Case NetComm.CommandEnum.AckGet
                    ' One configuration reply can raise two events, one per port, each using the
                    ' sender's IP with the port number from the reply rather than the UDP source
                    ' port.
                    If ncReply.Port1Config.PortEnabled AndAlso ncReply.Port1Config.NetMode = NetCommModeEnum.TcpServer Then
                        RaiseEvent DeviceDiscovered(Me, New DeviceDiscoveredEventArgs(New IPEndPoint(iepReportEndpoint.Address, ncReply.Port1Config.NetPort)))
                    End If

                    If ncReply.Port2Config.PortEnabled AndAlso ncReply.Port2Config.NetMode = NetCommModeEnum.TcpServer Then
                        RaiseEvent DeviceDiscovered(Me, New DeviceDiscoveredEventArgs(New IPEndPoint(iepReportEndpoint.Address, ncReply.Port2Config.NetPort)))
                    End If
            End Select
        End If
    End Sub
#End Region


End Class
