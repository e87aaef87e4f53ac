' Stand-in for the Alien reader SDK (nsAlienRFID2), which no registry serves. Only the members
' that SyraRix calls. It speaks a text-line protocol with the Alien device stand-in
' (stubs/Devices, "alien") over TCP, and hears its heartbeats on UDP port 3988.
Imports System.Xml

Namespace nsAlienRFID2

    Public Class clsReader
        Implements IDisposable

        Private m_strHost As String
        Private m_intPort As Integer
        Private m_lcConnection As LineConnection

        Public Sub InitOnNetwork(strHost As String, intPort As Integer)
            m_strHost = strHost
            m_intPort = intPort
        End Sub

        ''' <summary>
        ''' Returns the device's greeting, or the error text when it cannot connect.
        ''' </summary>
        Public Function Connect() As String
            Disconnect()
            Try
                m_lcConnection = New LineConnection(m_strHost, m_intPort, 3000)
                Return m_lcConnection.ReadLine()
            Catch ex As Exception
                m_lcConnection = Nothing
                Return ex.Message
            End Try
        End Function

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return m_lcConnection IsNot Nothing AndAlso m_lcConnection.Connected
            End Get
        End Property

        Public Function Login(strUsername As String, strPassword As String) As Boolean
            Return m_lcConnection.Command("login " & strUsername & " " & strPassword) = "OK"
        End Function

        Public Sub Disconnect()
            If m_lcConnection IsNot Nothing Then
                m_lcConnection.Dispose()
                m_lcConnection = Nothing
            End If
        End Sub

        Private Function GetValue(strName As String) As String
            Return CheckReply(m_lcConnection.Command("get " & strName))
        End Function

        Private Sub SetValue(strName As String, strValue As String)
            CheckReply(m_lcConnection.Command("set " & strName & " = " & strValue))
        End Sub

        ''' <summary>
        ''' A reply is "Name = value" or "Error: text"; the value is returned, an error thrown.
        ''' </summary>
        Private Shared Function CheckReply(strReply As String) As String
            If strReply.StartsWith("Error") Then Throw New InvalidOperationException(strReply)
            Return strReply.Substring(strReply.IndexOf("=") + 1).Trim()
        End Function

        Public Property TagListFormat As String
            Get
                Return GetValue("TagListFormat")
            End Get
            Set(value As String)
                SetValue("TagListFormat", value)
            End Set
        End Property

        Public Property AcqG2AntennaCombine As String
            Get
                Return GetValue("AcqG2AntennaCombine")
            End Get
            Set(value As String)
                SetValue("AcqG2AntennaCombine", value)
            End Set
        End Property

        Public Property TagListAntennaCombine As String
            Get
                Return GetValue("TagListAntennaCombine")
            End Get
            Set(value As String)
                SetValue("TagListAntennaCombine", value)
            End Set
        End Property

        Public ReadOnly Property MaxAntenna As Integer
            Get
                Return CInt(GetValue("MaxAntenna"))
            End Get
        End Property

        Public Function SetAntennaPower(strAntenna As String, intPower As Integer) As String
            SetValue("AntennaPower " & strAntenna, intPower.ToString())
            Return intPower.ToString()
        End Function

        Public Property AntennaSequence As String
            Get
                Return GetValue("AntennaSequence")
            End Get
            Set(value As String)
                SetValue("AntennaSequence", value)
            End Set
        End Property

        Public ReadOnly Property TagList As String
            Get
                Return GetValue("TagList")
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub
    End Class

    Public Interface IReaderInfo
        ReadOnly Property Name As String
        ReadOnly Property ReaderVersion As String
        ReadOnly Property IPAddress As String
        ReadOnly Property TelnetPort As String
    End Interface

    ''' <summary>
    ''' Listens for the readers' heartbeat datagrams and raises ReaderAdded once per reader.
    ''' </summary>
    Public Class clsReaderMonitor
        Implements IDisposable

        Public Const HEARTBEAT_PORT As Integer = 3988

        Public Event ReaderAdded(data As IReaderInfo)

        Public Property NetworkMonitoring As Boolean = True
        ''' <summary>
        ''' This stub stores ComPortsMonitoring but never reads it, so it finds readers only by
        ''' network heartbeats and raises no event when a reader goes quiet, unlike the Alien SDK,
        ''' which also searches serial ports when this is set and reports readers that are removed.
        ''' </summary>
        Public Property ComPortsMonitoring As Boolean

        Private m_ucClient As UdpClient
        Private ReadOnly m_hsSeen As New HashSet(Of String)

        Private Class ReaderInfo
            Implements IReaderInfo
            Public Property Name As String Implements IReaderInfo.Name
            Public Property ReaderVersion As String Implements IReaderInfo.ReaderVersion
            Public Property IPAddress As String Implements IReaderInfo.IPAddress
            Public Property TelnetPort As String Implements IReaderInfo.TelnetPort
        End Class

        Public Sub StartListening()
            If Not NetworkMonitoring OrElse m_ucClient IsNot Nothing Then Return
            m_ucClient = New UdpClient()
            m_ucClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            m_ucClient.Client.Bind(New IPEndPoint(Net.IPAddress.Any, HEARTBEAT_PORT))
            m_ucClient.BeginReceive(AddressOf OnReceive, m_ucClient)
        End Sub

        Public Sub StopListening()
            If m_ucClient IsNot Nothing Then
                m_ucClient.Close()
                m_ucClient = Nothing
            End If
        End Sub

        Private Sub OnReceive(ar As IAsyncResult)
            Dim ucClient As UdpClient = DirectCast(ar.AsyncState, UdpClient)
            Dim iepSender As New IPEndPoint(Net.IPAddress.Any, 0)

            Try
                Dim xdHeartbeat As New XmlDocument()
                xdHeartbeat.LoadXml(Text.Encoding.ASCII.GetString(ucClient.EndReceive(ar, iepSender)))

                Dim riInfo As New ReaderInfo() With {
                    .Name = xdHeartbeat.SelectSingleNode("//ReaderName").InnerText,
                    .ReaderVersion = xdHeartbeat.SelectSingleNode("//ReaderVersion").InnerText,
                    .IPAddress = xdHeartbeat.SelectSingleNode("//IPAddress").InnerText,
                    .TelnetPort = xdHeartbeat.SelectSingleNode("//CommandPort").InnerText}

                If m_hsSeen.Add(riInfo.IPAddress & ":" & riInfo.TelnetPort) Then RaiseEvent ReaderAdded(riInfo)
            Catch ex As ObjectDisposedException
                Return
            Catch
                ' Not a heartbeat
            End Try

            Try
                ucClient.BeginReceive(AddressOf OnReceive, ucClient)
            Catch
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopListening()
        End Sub
    End Class

End Namespace
