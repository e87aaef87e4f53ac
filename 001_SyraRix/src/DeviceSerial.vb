Imports System.ComponentModel
Imports System.IO.Ports
Imports Valtatia.Logging

<ScannerDevice("Serial Scanner"), Description("Receives scans from a cordless scanner's cradle on a serial port.")>
Public Class DeviceSerial
    Inherits Device

    ''' <summary>
    ''' The setter uses DirectCast, so assigning any ScanDeviceConfig other than a
    ''' ScanDeviceConfigSerial throws InvalidCastException.
    ''' </summary>
    Private m_sdcsConfig As ScanDeviceConfigSerial
    Public Overrides Property ScanDeviceConfig() As ScanDeviceConfig
        Get
            Return m_sdcsConfig
        End Get
        Set(ByVal Value As ScanDeviceConfig)
            m_sdcsConfig = DirectCast(Value, ScanDeviceConfigSerial)
        End Set
    End Property

    Private m_spPort As SerialPort
    ''' <summary>
    ''' Each read fills at most these 64 bytes, and the callback decodes only the count that EndRead
    ''' reports.
    ''' </summary>
    Private m_abytReceiveBuffer(63) As Byte
    ''' <summary>
    ''' Holds text that has been received but not yet ended by CR, so a reply split across two reads
    ''' is joined before it is parsed.
    ''' </summary>
    Private m_sbReceiveBuffer As New System.Text.StringBuilder

    Public Overrides Function OpenDevice() As Threading.Tasks.Task
        ' Closing first means a second OpenDevice disposes the earlier port instead of leaving it
        ' open beside the new one.
        CloseDevice()

        m_spPort = New SerialPort(m_sdcsConfig.ComPort, m_sdcsConfig.BaudRate, m_sdcsConfig.Parity, m_sdcsConfig.DataBits, m_sdcsConfig.StopBits)
        ' WriteLine ends each command with CR, the same terminator the callback splits replies on.
        m_spPort.NewLine = vbCr
        m_spPort.DtrEnable = m_sdcsConfig.DsrDtr
        ' Both flags give the combined handshake. With neither flag set, the port keeps its
        ' default of no handshake.
        If m_sdcsConfig.RtsCts AndAlso m_sdcsConfig.XOnXOff Then
            m_spPort.Handshake = Handshake.RequestToSendXOnXOff
        ElseIf m_sdcsConfig.RtsCts Then
            m_spPort.Handshake = Handshake.RequestToSend
        ElseIf m_sdcsConfig.XOnXOff Then
            m_spPort.Handshake = Handshake.XOnXOff
        End If
        m_spPort.Open()
        ' Starts the read chain: each callback begins the next read, so one read is pending at a
        ' time for as long as the port stays open.
        m_spPort.BaseStream.BeginRead(m_abytReceiveBuffer, 0, m_abytReceiveBuffer.Length, AddressOf SerialAsyncReadCallback, m_spPort)

        Log.LogInfo("Opened serial scanner on " & m_sdcsConfig.ComPort, Nothing)
        ' With TXPower 29 this sends .iv -n -o 29 followed by CR.
        m_spPort.WriteLine(String.Format(".iv -n -o {0}", m_sdcsConfig.TXPower))

        Return Threading.Tasks.Task.CompletedTask
    End Function

    Public Overrides Function CloseDevice() As Threading.Tasks.Task
        If m_spPort IsNot Nothing Then
            m_spPort.Dispose()
            m_spPort = Nothing
        End If

        Return Threading.Tasks.Task.CompletedTask
    End Function

    Public Overrides Function ConfigureDevice(ByVal fOwner As IWin32Window) As Threading.Tasks.Task(Of Boolean)
        ' The dialog edits the current config. Only OK takes its result back and returns True; any
        ' other result keeps m_sdcsConfig and returns False.
        Using frmConfig As New frmDeviceSerialConfig
            frmConfig.ScanDeviceConfig = m_sdcsConfig
            If frmConfig.ShowDialog(fOwner) = DialogResult.OK Then
                m_sdcsConfig = DirectCast(frmConfig.ScanDeviceConfig, ScanDeviceConfigSerial)

                Return Threading.Tasks.Task.FromResult(True)
            End If
        End Using
        Return Threading.Tasks.Task.FromResult(False)
    End Function

    ''' <summary>
    ''' Reads go on until the port is closed. Each complete line, ended by CR, is one reply; a scan
    ''' is "EP: " and 24 hex digits, anything else is ignored.
    ''' </summary>
    Private Sub SerialAsyncReadCallback(ByVal ar As IAsyncResult)
        ' The port comes from the async state rather than m_spPort, so the chain keeps to the port
        ' it was started on even after the field is replaced or cleared.
        Dim spPort As SerialPort = DirectCast(ar.AsyncState, SerialPort)

        Try
            Dim intBytesRead As Integer = spPort.BaseStream.EndRead(ar)
            m_sbReceiveBuffer.Append(System.Text.Encoding.ASCII.GetString(m_abytReceiveBuffer, 0, intBytesRead))

            Dim strBuffer As String = m_sbReceiveBuffer.ToString()
            ' Everything up to the last CR is complete. For the text EP: A, CR, EP: B, the first
            ' line is parsed and EP: B stays buffered for the next read.
            Dim intEnd As Integer = strBuffer.LastIndexOf(vbCr)

            If intEnd >= 0 Then
                m_sbReceiveBuffer.Remove(0, intEnd + 1)

                ' LF is removed so CRLF endings also work. Empty lines between two CRs fail the
                ' length check in ProcessReaderLine and are dropped.
                For Each strLine As String In strBuffer.Substring(0, intEnd).Replace(vbLf, "").Split(CChar(vbCr))
                    ProcessReaderLine(strLine)
                Next
            End If

            spPort.BaseStream.BeginRead(m_abytReceiveBuffer, 0, m_abytReceiveBuffer.Length, AddressOf SerialAsyncReadCallback, spPort)
        Catch ex As Exception
            Log.LogDebug("Serial scanner reading stopped", ex)
        End Try
    End Sub

    Private Sub ProcessReaderLine(ByVal strLine As String)
        Dim abytEPC() As Byte = Nothing

        ' 28 characters is the 4-character prefix plus 24 hex digits, which HexStringToBytes turns
        ' into 12 bytes.
        If strLine.StartsWith("EP: ") AndAlso strLine.Length = 28 Then
            Try
                abytEPC = HexStringToBytes(strLine.Substring(4))
            Catch
                'Poorly-formed scan - ignore
            End Try
        End If

        If abytEPC IsNot Nothing Then EmitTag(abytEPC)
    End Sub

    Protected Overrides Sub OnDispose()
        CloseDevice()
    End Sub

End Class
