' Carries the reader protocol over one TCP connection. Connect opens the socket to the stored
' endpoint and turns on keep-alive probing; Read blocks until exactly the requested bytes arrive,
' and Write sends a whole buffer at once. Disconnect discards the socket and creates a fresh one,
' so Connect can be called again on the same object.
Imports System.Net.Sockets

Friend Class TcpKeepAliveSocket
    Inherits ReaderConnection

    Private m_iepRemoteEndpoint As System.Net.IPEndPoint
    Private m_sSocket As Socket
    Private m_blnDisposed As Boolean

    Public Overrides ReadOnly Property Connected As Boolean
        Get
            Return m_sSocket.Connected
        End Get
    End Property

    Public Sub New(iepRemoteEndpoint As System.Net.IPEndPoint)
        m_iepRemoteEndpoint = iepRemoteEndpoint

        m_sSocket = New Socket(m_iepRemoteEndpoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
    End Sub

    Public Overrides Sub Connect()
        ' Connect to the remote endpoint
        m_sSocket.Connect(m_iepRemoteEndpoint)

        ' Keep-alive probes start after 300 ms without traffic and repeat every 300 ms; this
        ' IOControl code takes the Windows keep-alive structure built below.
        m_sSocket.IOControl(IOControlCode.KeepAliveValues, BuildKeepAliveSettings(True, 300, 300), Nothing)
    End Sub

    Public Overrides Sub Disconnect()
        ' A socket that was disconnected cannot Connect again to the same endpoint, so a new one
        ' takes its place for the next Connect.
        If m_sSocket.Connected Then m_sSocket.Disconnect(False)
        m_sSocket.Dispose()
        m_sSocket = New Socket(m_iepRemoteEndpoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
    End Sub

    ''' <summary>
    ''' Receive may return fewer bytes than asked, so the loop repeats until the count is reached;
    ''' 10 bytes arriving as 4 then 6 take two passes. A return of 0 means the peer closed and
    ''' becomes TimeoutException, while an expired timeout throws SocketException from Receive.
    ''' </summary>
    Public Overrides Function Read(intNumBytes As Integer, tsTimeout As TimeSpan) As Byte()
        Dim abytData As Byte() = New Byte(intNumBytes - 1) {}
        Dim intBytesReadThisTime, intBytesReadTotal As Integer

        ' Set the receive timeout
        m_sSocket.ReceiveTimeout = CInt(tsTimeout.TotalMilliseconds)

        Do
            intBytesReadThisTime = m_sSocket.Receive(abytData, intBytesReadTotal, intNumBytes - intBytesReadTotal, SocketFlags.None)

            intBytesReadTotal += intBytesReadThisTime
        Loop While intBytesReadThisTime <> 0 AndAlso intBytesReadTotal < intNumBytes

        If intBytesReadThisTime = 0 Then Throw New TimeoutException("Did not receive expected data from remote endpoint")

        Return abytData
    End Function

    Public Overrides Sub Write(abytData As Byte())
        ' A send count short of the buffer length is treated as failure.
        If m_sSocket.Send(abytData) <> abytData.Length Then Throw New IO.IOException("Did not send all bytes to remote endpoint")
    End Sub

    ''' <summary>
    ''' Builds the 12-byte keep-alive block: bytes 0 to 3 hold the on flag, set here in byte 3 only,
    ''' then the first-probe time and the repeat interval as 32-bit values in machine byte order.
    ''' </summary>
    Private Function BuildKeepAliveSettings(blnEnabled As Boolean, intInitialProbeMs As Integer, intRepeatingProbeMs As Integer) As Byte()
        Dim abytSettings As Byte() = New Byte(11) {}

        abytSettings(3) = CByte(If(blnEnabled, 1, 0))
        Array.Copy(BitConverter.GetBytes(intInitialProbeMs), 0, abytSettings, 4, 4)
        Array.Copy(BitConverter.GetBytes(intRepeatingProbeMs), 0, abytSettings, 8, 4)

        Return abytSettings
    End Function

#Region "IDisposable Support"

    ''' <summary>
    ''' Unlike Disconnect, no new socket is made, so Connected and the I/O methods can't be used
    ''' after disposal.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not m_blnDisposed Then
            If disposing AndAlso m_sSocket IsNot Nothing Then
                If m_sSocket.Connected Then m_sSocket.Disconnect(True)
                m_sSocket.Dispose()

                m_sSocket = Nothing
            End If

            m_blnDisposed = True
        End If
    End Sub

#End Region

End Class
