' Connects to a cordless scanner over a Bluetooth RFCOMM serial link, reads its ASCII output line
' by line and passes each 12-byte EPC to EmitTag. OpenDevice and ConfigureDevice start an
' asynchronous connect. The connect callback opens the stream, starts a read loop that re-arms
' itself while the status is ConnectedReading, and sends the power command. A timer started in the
' constructor pings the scanner with ".ss" and waits for an "SW: " line, which the read path
' signals through an AutoResetEvent; if no answer comes, the link is rebuilt. The status value,
' client and stream are shared by the caller, the timer thread and the async callbacks, and the
' status decides whether a failed callback reconnects.
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports Valtatia.Logging
Imports System.ComponentModel
Imports System.Net.Sockets

<ScannerDevice("Bluetooth Scanner"), Description("Receives scans from a cordless Bluetooth device.")>
Public Class DeviceBluetooth
    Inherits Device
    Private Const WATCHDOG_TIMER_MS As Integer = 15000
    Private Const WATCHDOG_RESPONSE_TIMEOUT_MS As Integer = 5000
    ''' <summary>
    ''' The standard Serial Port Profile service UUID, which gives a plain byte stream over RFCOMM.
    ''' </summary>
    Private Const RFCOMM_SERVICE_UUID As String = "00001101-0000-1000-8000-00805F9B34FB"
    ''' <summary>
    ''' Each read takes at most 64 bytes, so one scanner line can arrive over several reads. Partial
    ''' text waits in m_sbReceiveBuffer until a CR arrives.
    ''' </summary>
    Private Const RECEIVE_BUFFER_SIZE As Integer = 64

    Private m_sdcbConfig As ScanDeviceConfigBluetooth
    Public Overrides Property ScanDeviceConfig() As ScanDeviceConfig
        Get
            Return m_sdcbConfig
        End Get
        Set(ByVal Value As ScanDeviceConfig)
            ' DirectCast throws if given any other config type. Nothing passes through unchanged.
            m_sdcbConfig = DirectCast(Value, ScanDeviceConfigBluetooth)
        End Set
    End Property

    Private m_sbReceiveBuffer As New System.Text.StringBuilder
    Private m_csStatus As ConnectionStatus
    Private ReadOnly m_areGotPingResponse As New Threading.AutoResetEvent(False)
    ''' <summary>
    ''' Captured in the constructor. When it is set, the watchdog posts its sends and resets to that
    ''' context. When it is Nothing, the timer thread does them itself.
    ''' </summary>
    Private m_scSyncContext As Threading.SynchronizationContext

    Private m_tWatchdog As Threading.Timer

    Public Sub New()
        m_scSyncContext = System.Threading.SynchronizationContext.Current
        ' The first tick comes 15 s after construction and then every 15 s, whether or not a
        ' device was ever opened.
        m_tWatchdog = New Threading.Timer(AddressOf WatchdogTimerCallback, Nothing, WATCHDOG_TIMER_MS, WATCHDOG_TIMER_MS)
    End Sub

    Public Overrides Function OpenDevice() As Threading.Tasks.Task
        ' A stream or any non-Idle status means an earlier link or pending connect exists. The old
        ' client is torn down before a new one replaces it.
        If m_nsStream IsNot Nothing OrElse m_csStatus <> ConnectionStatus.Idle Then
            m_csStatus = ConnectionStatus.Closing
            InternalCloseDevice()
        End If
        m_csStatus = ConnectionStatus.Connecting
        InternalOpenDevice()

        ' The connect runs asynchronously, so the returned task completes before the link is up.
        Return Threading.Tasks.Task.CompletedTask
    End Function

    Public Overrides Function CloseDevice() As Threading.Tasks.Task
        ' Closing makes callbacks that fail during the teardown stop instead of reconnecting. They
        ' only retry in Connecting or ConnectedReading.
        m_csStatus = ConnectionStatus.Closing
        InternalCloseDevice()
        m_csStatus = ConnectionStatus.Idle

        Return Threading.Tasks.Task.CompletedTask
    End Function

    Public Overrides Function ConfigureDevice(ByVal fOwner As IWin32Window) As Threading.Tasks.Task(Of Boolean)
        Using frmConfig As New frmDeviceBluetoothConfig
            frmConfig.ScanDeviceConfig = m_sdcbConfig
            If frmConfig.ShowDialog(fOwner) = DialogResult.OK Then
                m_sdcbConfig = DirectCast(frmConfig.ScanDeviceConfig, ScanDeviceConfigBluetooth)

                ' A pending or live link is rebuilt so the new MAC and TX power take effect. When
                ' Idle, the new settings wait for the next OpenDevice.
                If m_csStatus = ConnectionStatus.Connecting OrElse m_csStatus = ConnectionStatus.ConnectedReading Then
                    InternalResetDevice()
                End If

                Return Threading.Tasks.Task.FromResult(True)
            End If
        End Using
        Return Threading.Tasks.Task.FromResult(False)
    End Function

    Private Sub WatchdogTimerCallback(ByVal state As Object)
        ' Pings go only to an established link. Ticks while idle, closing or still connecting do
        ' nothing.
        If m_csStatus <> ConnectionStatus.ConnectedReading Then Exit Sub

        'Ping the scanner and see if it's still there
        If m_nsStream Is Nothing OrElse Not m_nsStream.CanRead OrElse m_bcClient Is Nothing OrElse Not m_bcClient.Connected Then
            Log.LogWarning("Bluetooth reader watchdog found device disconnected when it should be connected. Reconnecting now.", Nothing)
            ' The status stays ConnectedReading here, so a failed connect does not retry in the
            ' connect callback. The next tick finds no stream and resets again.
            InternalResetDevice()
            Exit Sub
        End If

        ' Clears any leftover "SW: " signal so that only an answer to this ping counts.
        m_areGotPingResponse.Reset()
        If m_scSyncContext Is Nothing Then
            SendCommand(".ss")
        Else
            m_scSyncContext.Post(Sub() SendCommand(".ss"), Nothing)
        End If

        ' The timer thread blocks here for up to 5 s. For example, a ping sent at 15 s with no
        ' "SW: " line by 20 s triggers a reset.
        If Not m_areGotPingResponse.WaitOne(WATCHDOG_RESPONSE_TIMEOUT_MS) Then
            If m_scSyncContext Is Nothing Then
                ' Connecting is set before the reset so the connect callback keeps retrying on
                ' failure.
                m_csStatus = ConnectionStatus.Connecting
                InternalResetDevice()
            Else
                m_scSyncContext.Post(
                    Sub()
                        m_csStatus = ConnectionStatus.Connecting
                        InternalResetDevice()
                    End Sub, Nothing)
            End If
        End If
    End Sub

    Private m_bcClient As BluetoothClient
    Private m_nsStream As NetworkStream
    ''' <summary>
    ''' Reused by every read. The next BeginRead is issued only after the current bytes have been
    ''' copied into m_sbReceiveBuffer.
    ''' </summary>
    Private m_abytReceiveBuffer(RECEIVE_BUFFER_SIZE - 1) As Byte


    Private Sub InternalOpenDevice()
        m_bcClient = New BluetoothClient
        ' BluetoothAddress.Parse throws to the caller on a malformed MAC. The client is passed as
        ' state so the callback ends the connect on the client that began it, even if m_bcClient
        ' has since been replaced.
        m_bcClient.BeginConnect(BluetoothAddress.Parse(m_sdcbConfig.BluetoothMac), Guid.Parse(RFCOMM_SERVICE_UUID), AddressOf BluetoothAsyncConnectCallback, m_bcClient)
    End Sub

    Private Sub InternalCloseDevice()
        If m_nsStream IsNot Nothing Then
            m_nsStream.Close()
            m_nsStream.Dispose()
            m_nsStream = Nothing
        End If
        If m_bcClient IsNot Nothing Then
            m_bcClient.Close()
            m_bcClient.Dispose()
            m_bcClient = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Does the teardown of InternalCloseDevice followed by the connect of InternalOpenDevice, and
    ''' leaves the status untouched.
    ''' </summary>
    Private Sub InternalResetDevice()
        If m_nsStream IsNot Nothing Then
            m_nsStream.Close()
            m_nsStream.Dispose()
            m_nsStream = Nothing
        End If
        If m_bcClient IsNot Nothing Then
            m_bcClient.Close()
            m_bcClient.Dispose()
            m_bcClient = Nothing
        End If

        m_bcClient = New BluetoothClient
        m_bcClient.BeginConnect(BluetoothAddress.Parse(m_sdcbConfig.BluetoothMac), Guid.Parse(RFCOMM_SERVICE_UUID), AddressOf BluetoothAsyncConnectCallback, m_bcClient)
    End Sub

    Private Sub BluetoothAsyncConnectCallback(ByVal ar As IAsyncResult)
        'Get the BluetoothClient passed in via asyncstate
        Dim btcClient As BluetoothClient = TryCast(ar.AsyncState, BluetoothClient)

        Try
            'If the connection failed, this will throw an exception. Otherwise, just keep going
            btcClient.EndConnect(ar)

            ' The status becomes ConnectedReading before the first BeginRead, so the read callback
            ' will re-arm.
            m_csStatus = ConnectionStatus.ConnectedReading
            m_nsStream = btcClient.GetStream()

            'If we get here, connection was successful.
            Log.LogInfo("Connected to Bluetooth scanner, starting reader", Nothing)

            'Start reading stuff
            m_nsStream.BeginRead(m_abytReceiveBuffer, 0, m_abytReceiveBuffer.Length, AddressOf BluetoothAsyncReadCallback, m_nsStream)

            'And also send the power command
            SendCommand(String.Format(".iv -n -o {0}", m_sdcbConfig.TXPower))

        Catch ex As ObjectDisposedException
            ' The client was disposed by a close or reset while connecting. The callback stops
            ' without retrying.
            Exit Sub
        Catch ex As SocketException
            Log.LogDebug("Connection to Bluetooth scanner timed out, trying again", Nothing)

            ' A retry happens only in Connecting. After CloseDevice or OnDispose the status is
            ' Closing or Idle, so no new client is made.
            If m_csStatus = ConnectionStatus.Connecting Then
                InternalResetDevice()
            End If
        Catch ex As Exception
            Log.LogDebug("Connection to Bluetooth scanner failed, trying again", Nothing)
            If m_csStatus = ConnectionStatus.Connecting Then
                InternalResetDevice()
            End If
        End Try
    End Sub

    Private Sub BluetoothAsyncReadCallback(ByVal ar As IAsyncResult)
        'Get the NetworkStream passed in via asyncstate
        Dim nsStream As NetworkStream = TryCast(ar.AsyncState, NetworkStream)

        Try
            'If the read failed, this will throw an exception. Otherwise, just keep going
            If nsStream IsNot Nothing Then
                ' EndRead returns 0 when the scanner closes the link. The loop then stops without
                ' re-arming or reconnecting, and recovery is left to the watchdog.
                Dim intBytesRead As Integer = nsStream.EndRead(ar)
                If intBytesRead = 0 Then
                    'He hung himself.
                    Exit Sub
                End If
                ' ASCII maps each byte to one character, so a line split across reads joins back
                ' together correctly in the builder.
                m_sbReceiveBuffer.Append(System.Text.Encoding.ASCII.GetString(m_abytReceiveBuffer, 0, intBytesRead))

                'Process each complete line inside the receive buffer
                Try
                    While True
                        Dim strFullBuffer As String = m_sbReceiveBuffer.ToString()
                        If strFullBuffer.Contains(vbCr) = False Then
                            Exit While
                        End If

                        ' Example: with buffer "EP: AB…\r\nSW: x", the line is "EP: AB…". Remove
                        ' drops it and its CR, leaving "\nSW: x". That leading LF is stripped by
                        ' Replace when the next line is taken.
                        Dim strLine As String = strFullBuffer.Substring(0, strFullBuffer.IndexOf(vbCr))
                        m_sbReceiveBuffer.Remove(0, strLine.Length + 1)
                        ProcessReaderLine(strLine.Replace(vbLf, ""))
                    End While
                Catch
                End Try

                ' The loop re-arms only while ConnectedReading. A close sets Closing first, so the
                ' loop ends.
                If m_csStatus = ConnectionStatus.ConnectedReading Then
                    'Start reading again
                    nsStream.BeginRead(m_abytReceiveBuffer, 0, m_abytReceiveBuffer.Length, AddressOf BluetoothAsyncReadCallback, nsStream)
                End If
            End If

        Catch ex As ObjectDisposedException
            Exit Sub
        Catch ex As Exception
            ' A read on a stream that the watchdog has since replaced fails too; that stale
            ' callback must not close the link that is connecting now.
            If nsStream IsNot m_nsStream Then Exit Sub
            'Reset connection
            InternalCloseDevice()
            ' The status is not set to Connecting here, so if this reconnect fails, the connect
            ' callback does not retry.
            If m_csStatus = ConnectionStatus.ConnectedReading Then
                'Start connecting again
                InternalOpenDevice()
            End If
        End Try
    End Sub

    Private Sub ProcessReaderLine(ByVal strLine As String)
        ' Lines with neither prefix leave this Nothing, and nothing is emitted.
        Dim bytEPC() As Byte = Nothing

        Try
            If strLine.StartsWith("SW: ") Then
                'A ping response - signal that the reader's still alive
                m_areGotPingResponse.Set()
            ElseIf strLine.StartsWith("EP: ") Then
                'This line is a hex EPC
                strLine = strLine.Substring(4)
                ' 24 hex characters make exactly 12 bytes. The "EP: " prefix was already cut off
                ' by Substring(4).
                If strLine.Length <> 24 Then
                    'Invalid number of hex characters in EPC - something went wrong
                    Exit Sub
                End If

                ReDim bytEPC(11)

                For x As Integer = 0 To bytEPC.Length - 1
                    ' Pass x takes characters 2x and 2x+1, so x = 11 reads characters 22–23. A
                    ' non-hex pair throws, and the catch drops the whole line so a partial EPC is
                    ' never emitted.
                    bytEPC(x) = Byte.Parse(strLine.Substring(x * 2, 2), System.Globalization.NumberStyles.HexNumber)
                Next
            End If

        Catch
            'Poorly-formed response - ignore
            Exit Sub
        End Try

        'EMIT EMIT EMIT
        If bytEPC IsNot Nothing Then EmitTag(bytEPC)
    End Sub

    Private Sub SendCommand(ByVal strCommand As String)
        ' Commands end with CR, the same terminator the read loop splits scanner output on.
        Dim abytSend() As Byte = System.Text.Encoding.ASCII.GetBytes(strCommand & vbCr)
        ' Needs a connected stream. m_nsStream is Nothing before the first connect and after a
        ' close. A write that fails, on a half-dead link or a stream just cleared, is only logged:
        ' an unanswered ping then makes the watchdog reset the link.
        Try
            m_nsStream.Write(abytSend, 0, abytSend.Length)
        Catch ex As Exception
            Log.LogDebug("Bluetooth scanner command failed: " & ex.Message, Nothing)
        End Try
    End Sub

    Protected Overrides Sub OnDispose()
        ' Closing is set first so callbacks fired by closing the stream and client do not
        ' reconnect.
        m_csStatus = ConnectionStatus.Closing

        If m_tWatchdog IsNot Nothing Then
            ' The timer is disposed before the link so no new watchdog tick can reset the link
            ' during teardown.
            m_tWatchdog.Dispose()
            m_tWatchdog = Nothing
        End If

        If m_nsStream IsNot Nothing Then
            m_nsStream.Close()
            m_nsStream.Dispose()
            m_nsStream = Nothing
        End If
        If m_bcClient IsNot Nothing Then
            m_bcClient.Close()
            m_bcClient.Dispose()
            m_bcClient = Nothing
        End If

        m_csStatus = ConnectionStatus.Idle
    End Sub

    ''' <summary>
    ''' Idle: nothing open. Connecting: a connect is pending and failures retry. ConnectedReading:
    ''' the stream is open, reads re-arm and the watchdog pings. Closing: teardown is running and no
    ''' retries happen.
    ''' </summary>
    Private Enum ConnectionStatus
        Idle
        Connecting
        ConnectedReading
        Closing
    End Enum

End Class
