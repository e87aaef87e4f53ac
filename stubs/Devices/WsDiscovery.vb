' Stand-in for the Zebra reader's WS-Discovery answer, a device (see Program.vb and the README).
Imports System.Xml

''' <summary>
''' Answers WS-Discovery (April 2005) probes for the ISO 24791-3 contract, sent to
''' 239.255.255.250:3702, with a probe match whose XAddrs hold this reader's address.
''' Multicast is for a network namespace that the run makes itself.
''' </summary>
Module WsDiscovery

    Private Const NS_SOAP As String = "http://www.w3.org/2003/05/soap-envelope"
    Private Const NS_WSA As String = "http://schemas.xmlsoap.org/ws/2004/08/addressing"
    Private Const NS_WSD As String = "http://schemas.xmlsoap.org/ws/2005/04/discovery"
    Private Const NS_RDMP As String = "http://standards.iso.org/iso/24791-3/2009/rdmp"

    Public Sub Start(intPort As Integer)
        Dim ucClient As New UdpClient()
        ucClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        ucClient.Client.Bind(New IPEndPoint(IPAddress.Any, 3702))
        ucClient.JoinMulticastGroup(IPAddress.Parse("239.255.255.250"))

        Dim strEndpoint As String = "urn:uuid:" & Guid.NewGuid().ToString()
        Dim intMessageNumber As Integer

        Dim tDiscovery As New Thread(
            Sub()
                Do
                    Try
                        Dim iepSender As New IPEndPoint(IPAddress.Any, 0)
                        Dim xdProbe As New XmlDocument()
                        xdProbe.Load(New MemoryStream(ucClient.Receive(iepSender)))

                        Dim xnmNames As New XmlNamespaceManager(xdProbe.NameTable)
                        xnmNames.AddNamespace("s", NS_SOAP)
                        xnmNames.AddNamespace("a", NS_WSA)
                        xnmNames.AddNamespace("d", NS_WSD)
                        Dim xnTypes As XmlNode = xdProbe.SelectSingleNode("/s:Envelope/s:Body/d:Probe/d:Types", xnmNames)
                        ' Types is matched as plain text here, with its prefix left unresolved and
                        ' Scopes unchecked, whereas WS-Discovery matches qualified names and
                        ' requires the scopes to match too.
                        If xnTypes Is Nothing OrElse Not xnTypes.InnerText.Contains("ISO24791-3") Then Continue Do

                        Dim strMessageID As String = xdProbe.SelectSingleNode("/s:Envelope/s:Header/a:MessageID", xnmNames).InnerText
                        Dim strAddress As String = If(GetOption("--address"), "127.0.0.1")
                        intMessageNumber += 1

                        ' InstanceId is fixed at 1 on every run here, whereas WS-Discovery has it
                        ' grow each time the service restarts.
                        Dim strMatch As String = String.Format(
                            "<s:Envelope xmlns:s=""{0}"" xmlns:a=""{1}"" xmlns:d=""{2}"" xmlns:i=""{3}"">" &
                            "<s:Header><a:Action>{2}/ProbeMatches</a:Action><a:MessageID>urn:uuid:{4}</a:MessageID>" &
                            "<a:RelatesTo>{5}</a:RelatesTo><a:To>{1}/role/anonymous</a:To>" &
                            "<d:AppSequence InstanceId=""1"" MessageNumber=""{6}""/></s:Header>" &
                            "<s:Body><d:ProbeMatches><d:ProbeMatch><a:EndpointReference><a:Address>{7}</a:Address></a:EndpointReference>" &
                            "<d:Types>i:ISO24791-3</d:Types><d:XAddrs>http://{8}:{9}/</d:XAddrs><d:MetadataVersion>1</d:MetadataVersion>" &
                            "</d:ProbeMatch></d:ProbeMatches></s:Body></s:Envelope>",
                            NS_SOAP, NS_WSA, NS_WSD, NS_RDMP, Guid.NewGuid(), strMessageID, intMessageNumber, strEndpoint, strAddress, intPort)

                        Dim abytMatch() As Byte = Encoding.UTF8.GetBytes(strMatch)
                        ucClient.Send(abytMatch, abytMatch.Length, iepSender)
                    Catch ex As Exception
                        Console.Error.WriteLine("discovery: " & ex.Message)
                    End Try
                Loop
            End Sub) With {.IsBackground = True}
        tDiscovery.Start()
    End Sub

End Module
