' Stand-in support: the text-line TCP link over which the SDK stand-ins below talk to their
' device stand-ins (stubs/Devices).

''' <summary>
''' One TCP connection that sends a command line and reads lines back.
''' </summary>
Friend Class LineConnection
    Implements IDisposable

    Private ReadOnly m_tcClient As TcpClient
    Private ReadOnly m_srReader As StreamReader
    Private ReadOnly m_swWriter As StreamWriter

    Public Sub New(strHost As String, intPort As Integer, intTimeoutMs As Integer)
        m_tcClient = New TcpClient()
        If Not m_tcClient.ConnectAsync(strHost, intPort).Wait(intTimeoutMs) Then Throw New IOException("Timed out connecting to " & strHost)
        m_tcClient.ReceiveTimeout = intTimeoutMs
        m_srReader = New StreamReader(m_tcClient.GetStream(), Text.Encoding.ASCII)
        m_swWriter = New StreamWriter(m_tcClient.GetStream(), Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
    End Sub

    Public ReadOnly Property Connected As Boolean
        Get
            Return m_tcClient.Connected
        End Get
    End Property

    Public Sub SendLine(strLine As String)
        SyncLock m_swWriter
            m_swWriter.WriteLine(strLine)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Nothing when the peer closed the connection.
    ''' </summary>
    Public Function ReadLine() As String
        Return m_srReader.ReadLine()
    End Function

    ''' <summary>
    ''' Sends a command and reads its one-line reply.
    ''' </summary>
    Public Function Command(strLine As String) As String
        SendLine(strLine)
        Dim strReply As String = ReadLine()
        If strReply Is Nothing Then Throw New IOException("Connection closed by the device")
        Return strReply
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_tcClient.Close()
    End Sub
End Class
