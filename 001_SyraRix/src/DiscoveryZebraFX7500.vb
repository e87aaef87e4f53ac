' Sends one WS-Discovery (April 2005) probe over UDP for the ISO 24791-3 contract and returns the
' IP address of each listen URI in the replies.
Imports System.Net
Imports System.ServiceModel
Imports System.ServiceModel.Discovery
Imports System.Xml

Public Class DiscoveryZebraFX7500
    Public Shared Function SendDiscovery() As List(Of System.Net.IPAddress)
        Dim lstAddresses As New List(Of IPAddress)

        Dim discoveryClient As New DiscoveryClient(New UdpDiscoveryEndpoint(DiscoveryVersion.WSDiscoveryApril2005))
        Dim findCriteria As New FindCriteria()

        ' Only services advertising this contract name and namespace answer the probe.
        findCriteria.ContractTypeNames.Add(New XmlQualifiedName("ISO24791-3", "http://standards.iso.org/iso/24791-3/2009/rdmp"))
        Dim findResponse As FindResponse
        Try
            findResponse = discoveryClient.Find(findCriteria)
        Finally
            ' Closes the client and its UDP channel, also after a Find that failed.
            DirectCast(discoveryClient, IDisposable).Dispose()
        End Try

        For Each metadata As EndpointDiscoveryMetadata In findResponse.Endpoints
            For Each listeningAddress As Uri In metadata.ListenUris
                ' Each listen URI adds one entry, so repeated hosts repeat; a host name that isn't
                ' a literal IP makes IPAddress.Parse throw.
                lstAddresses.Add(IPAddress.Parse(listeningAddress.Host))
            Next
        Next

        Return lstAddresses
    End Function
End Class
