' Runs an RFID reader from one background thread that connects, logs in, sets up the antennas and
' then waits on events for scan, reconfigure, reconnect or exit requests. Begin starts that thread
' and a timer that signals a scan every QUERY_INTERVAL, while Reconnect and Reconfigure only set
' events that the thread acts on later. Connection settings are copied into locals under SyncLock
' Me on each pass, and antenna settings are read under the same lock. A scan parses the reader's
' XML tag list, hands each tag to OnTagSeen and then calls OnScanLoopComplete. Destroy stops the
' timer, signals exit, blocks until the thread confirms it has ended, and then disposes the
' events.
Option Strict On
Option Explicit On

Imports System.Threading
Imports System.Xml
Imports Valtatia.Logging

Public Class ReaderAlien
    Inherits Reader

    ''' <summary>
    ''' The list of tags to place in the scan cache.
    ''' </summary>
    Private m_lstTagList As New List(Of Tag)

    ''' <summary>
    ''' Our host name.
    ''' </summary>
    Protected m_strHost As String
    ''' <summary>
    ''' The connection port.
    ''' </summary>
    Protected m_intPort As Integer
    ''' <summary>
    ''' The username we use to log in.
    ''' </summary>
    Protected m_strUsername As String
    ''' <summary>
    ''' The password we use to log in.
    ''' </summary>
    Protected m_strPassword As String

    Private m_tScannerThread As Thread   'Scanner thread
    ''' <summary>
    ''' Auto-reset, so timer ticks that arrive before the thread waits again merge into a single
    ''' scan, and each Set wakes just one wait.
    ''' </summary>
    Private m_areRequestScan As AutoResetEvent
    Private m_areRequestReconfigure As AutoResetEvent
    Private m_areReconnect As AutoResetEvent
    ''' <summary>
    ''' Manual-reset, so once set it stays set and is seen by every later WaitAny and by the
    ''' WaitOne(0) check in the thread.
    ''' </summary>
    Private m_mreThreadExit As ManualResetEvent
    ''' <summary>
    ''' Set in the thread's Finally block, and Destroy waits on it before it disposes the other
    ''' events.
    ''' </summary>
    Private m_mreThreadExited As ManualResetEvent

    Private m_tScanTimer As Timer

    ''' <summary>
    ''' True when the class has been disposed.
    ''' </summary>
    Private m_blnDisposed As Boolean

    ''' <summary>
    ''' All events start unsignaled, and nothing runs until Begin is called.
    ''' </summary>
    Public Sub New(ByVal strHost As String, ByVal intPort As Integer, ByVal strUsername As String, ByVal strPassword As String)
        MyBase.New()
        m_strHost = strHost
        m_intPort = intPort
        m_strUsername = strUsername
        m_strPassword = strPassword
        m_areRequestScan = New AutoResetEvent(False)
        m_areRequestReconfigure = New AutoResetEvent(False)
        m_areReconnect = New AutoResetEvent(False)
        m_mreThreadExit = New ManualResetEvent(False)
        m_mreThreadExited = New ManualResetEvent(False)
    End Sub

    ''' <summary>
    ''' Start the reader.
    ''' </summary>
    Public Overrides Sub Begin()
        If m_blnDisposed Then Throw New ObjectDisposedException("Reader")
        SyncLock Me
            ' A second call to Begin does nothing because the field is already set, and the field
            ' is never cleared, so a thread that has ended is not started again.
            If m_tScannerThread Is Nothing Then
                Log.LogInfo("Alien Reader: Scan thread starting")
                m_tScannerThread = New Thread(AddressOf ScannerThread)
                m_tScannerThread.Name = "Scanner Thread"
                m_tScannerThread.IsBackground = True
                m_tScannerThread.Start()
                ' The first tick comes QUERY_INTERVAL after the thread starts, and then one comes
                ' every QUERY_INTERVAL.
                m_tScanTimer = New Timer(AddressOf ScanTimerCallback, Nothing, QUERY_INTERVAL, QUERY_INTERVAL)
            End If
        End SyncLock
    End Sub

    Public Overrides Sub Reconnect()
        Log.LogInfo("Alien Reader: Reconnection requested")
        ' While polling, this drops the connection and starts a new pass; after a reset it ends
        ' the wait. If nothing is waiting, the event stays set until the next WaitAny takes it.
        m_areReconnect.Set()
    End Sub

    Public Overrides Sub Reconfigure()
        Log.LogInfo("Alien Reader: Reconfiguration requested")
        ' Only the polling loop waits on this event, so a request made during a reset wait stays
        ' set and triggers one more ConfigureAntennas right after the next successful connect.
        m_areRequestReconfigure.Set()
    End Sub

    Private Sub ScanTimerCallback(ByVal state As Object)
        m_areRequestScan.Set()
    End Sub

    Private Sub ScannerThread()
        ' When true, the next pass blocks until a Reconnect or exit request and does not retry on
        ' its own.
        Dim blnAntennaReset As Boolean
        Dim blnThreadExit As Boolean
        Dim intWaitItem As Integer

        Try
            Log.LogInfo("Alien Reader Thread: Reader thread running")

            Status = ReaderStatusEnum.Idle

            'Create local reader and settings variables.
            Using rReader As New nsAlienRFID2.clsReader
                While True
                    Try
                        'Did a reset request get set?
                        If blnAntennaReset Then

                            'Clear the reset request
                            blnAntennaReset = False

                            'Wait for reconfiguration.
                            Log.LogDebug("Alien Reader Thread: Waiting for reconfiguration...")

                            While True
                                ' WaitAny returns the array index of a signaled handle, the lowest
                                ' index when several are set, so index 0 is reconnect and 1 is
                                ' exit.
                                intWaitItem = WaitHandle.WaitAny({m_areReconnect, m_mreThreadExit})

                                'Wait for a thread exit or reconnect request
                                Select Case intWaitItem
                                    Case 0
                                        'Reconnect request.  Exit to reconnect.
                                        Exit While
                                    Case 1
                                        'Thread exit request.
                                        blnThreadExit = True
                                        Exit While
                                    Case Else
                                        'Keep waiting.
                                End Select
                            End While

                        End If

                        'Did a thread exit happen without our noticing?
                        If m_mreThreadExit.WaitOne(0) Then blnThreadExit = True

                        'Do we need to exit?
                        If blnThreadExit Then

                            ' The exit check comes before any connect attempt, so a pending exit
                            ' request ends the thread without touching the reader.
                            Log.LogInfo("Alien Reader Thread: Thread exited")

                            Exit While

                        End If

                        'Snapshot of host, username and password.
                        Dim strHost As String
                        Dim intPort As Integer
                        Dim strUsername As String
                        Dim strPassword As String

                        ' Copying all four values under one lock gives the pass a consistent set
                        ' even if they are changed at the same moment.
                        SyncLock Me
                            strHost = m_strHost
                            intPort = m_intPort
                            strUsername = m_strUsername
                            strPassword = m_strPassword
                        End SyncLock

                        'Check that the connection settings are complete.
                        If String.IsNullOrEmpty(strHost) OrElse intPort = 0 OrElse String.IsNullOrEmpty(strUsername) OrElse String.IsNullOrEmpty(strPassword) Then
                            'We need to reset.
                            Log.LogDebug("Alien Reader Thread: Reconfigure request noticed")
                            ' Any empty host, username or password, or a port of 0, lands here;
                            ' the pass then waits for Reconnect and does not keep retrying.
                            Status = ReaderStatusEnum.ConfigurationRequired
                            blnAntennaReset = True
                            Continue While
                        End If

                        'Connect to the reader.
                        Log.LogDebug("Alien Reader Thread: Connecting to reader...")

                        Status = ReaderStatusEnum.Connecting

                        rReader.InitOnNetwork(strHost, intPort)
                        Dim strResult As String = rReader.Connect()

                        If Not rReader.IsConnected Then
                            Log.LogDebug("Alien Reader Thread: Failed to connect to reader: " & strResult)
                            Status = ReaderStatusEnum.FailedToConnect
                            ' A failed connection retries by itself after RETRY_INTERVAL, and an
                            ' exit request made during the sleep is only seen at the next pass's
                            ' exit check.
                            Thread.Sleep(RETRY_INTERVAL)
                            Continue While
                        End If

                        'Log in.
                        Log.LogDebug("Alien Reader Thread: Logging in to reader...")

                        Status = ReaderStatusEnum.LoggingIn

                        If Not rReader.Login(strUsername, strPassword) Then
                            'Disconnect so we can retry.
                            Log.LogDebug("Alien Reader Thread: Invalid username or password, disconnecting for retry...")
                            Status = ReaderStatusEnum.Disconnecting
                            rReader.Disconnect()

                            'We need to reset.
                            Status = ReaderStatusEnum.InvalidCredentials
                            ' Rejected credentials are not retried by themselves; the thread waits
                            ' for Reconnect, presumably after the settings change.
                            blnAntennaReset = True
                            Continue While
                        End If

                        Log.LogDebug("Alien Reader Thread: Configuring reader...")
                        ' HandleScanRequest parses TagList as XML, so this format has to be set
                        ' before the first scan.
                        rReader.TagListFormat = "XML"

                        Try
                            Log.LogDebug("Alien Reader Thread: Configuring antenna combine 1...")
                            rReader.AcqG2AntennaCombine = "OFF"
                        Catch
                            'Do nothing, throws error, but is fixed in cirium.
                        End Try

                        Try
                            Log.LogDebug("Alien Reader Thread: Configuring antenna combine 2...")
                            rReader.TagListAntennaCombine = "OFF"
                        Catch
                            'Do nothing, throws error, but is fixed in cirium.
                        End Try

                        'Configure the antennas.
                        Log.LogDebug("> Configuring antennas...")
                        ' False when no antenna is enabled, and then scan requests are ignored
                        ' until a reconfigure enables at least one.
                        Dim blnOK As Boolean = ConfigureAntennas(rReader)

                        Log.LogDebug("Alien Reader Thread: Reader is ready, entering polling loop")
                        Status = ReaderStatusEnum.Scanning


                        'Poll until a reset is instructed.
                        While True
                            ' Because of the array order, when several events are set a reconnect
                            ' is handled before a reconfigure, a scan or an exit.
                            intWaitItem = WaitHandle.WaitAny({m_areReconnect, m_areRequestReconfigure, m_areRequestScan, m_mreThreadExit})

                            Select Case intWaitItem
                                Case 0
                                    'Exit because we're reconnecting.
                                    Status = ReaderStatusEnum.Disconnecting
                                    rReader.Disconnect()
                                    Exit While
                                Case 1
                                    'Reconfigure request.
                                    blnOK = ConfigureAntennas(rReader)

                                Case 2
                                    'Request scan.
                                    If blnOK Then
                                        'Do it.
                                        HandleScanRequest(rReader)
                                    End If
                                Case 3
                                    'Exit because we've requested application exit.
                                    blnThreadExit = True
                                    'Disconnect
                                    Status = ReaderStatusEnum.Disconnecting
                                    ' The disconnect happens before the flag is checked below, so
                                    ' the reader is closed when the outer loop ends.
                                    rReader.Disconnect()
                                    Exit While
                            End Select
                        End While

                        If blnThreadExit Then
                            Exit While
                        End If

                    Catch ex As Exception
                        ' An exception anywhere in a pass is logged and sets GeneralError, and the
                        ' outer loop then starts again at once from the exit and settings checks.
                        ' A failure while disconnecting is ignored.
                        Try
                            Log.LogError("Alien Reader Thread: Error in reader thread, resetting...", ex)
                            Status = ReaderStatusEnum.GeneralError
                            rReader.Disconnect()
                        Catch

                        End Try
                    End Try
                End While
            End Using

        Catch ex As Exception
            Log.LogError("Alien Reader Thread: Reader thread error", ex)
        Finally
            Log.LogDebug("Alien Reader Thread: Reader thread closed")
            ' Because this is in Finally, Destroy's wait also returns when the thread ends through
            ' an unexpected exception.
            m_mreThreadExited.Set()

            Status = ReaderStatusEnum.Idle
        End Try
    End Sub

    Private Function ConfigureAntennas(ByVal rReader As nsAlienRFID2.clsReader) As Boolean
        Dim lstSeq As New List(Of String)

        SyncLock Me
            'Configure the power for each antenna.  Also
            'set up the antenna sequence.
            Dim intLast As Integer = Math.Min(rReader.MaxAntenna, 4)
            ' The bound is inclusive, so a MaxAntenna of 3 sets antennas 0 to 3 and a MaxAntenna
            ' of 7 is capped to indices 0 to 4. m_ablnAntennaEnable needs at least intLast + 1
            ' entries.
            For intIndex As Integer = 0 To intLast
                Try
                    rReader.SetAntennaPower(intIndex.ToString(), m_intAntennaPower)
                Catch ex As Exception
                    ' A power failure on one antenna is logged and the loop goes on, and that
                    ' antenna is still added to the sequence if it is enabled.
                    Log.LogError("Failed to configure antenna " & intIndex, ex)
                End Try

                'Add to sequence list?
                If m_ablnAntennaEnable(intIndex) Then lstSeq.Add(intIndex.ToString())
            Next

            'Do we have any antennas?
            If lstSeq.Count > 0 Then
                ' For example, with antennas 0 and 2 enabled the sequence is "0,2".
                rReader.AntennaSequence = String.Join(",", lstSeq)
                Return True
            Else
                Return False
            End If
        End SyncLock
    End Function

    Private Sub HandleScanRequest(ByVal rReader As nsAlienRFID2.clsReader)
        Dim xdDocument As New XmlDocument()

        ' Any failure in loading or walking the XML, including a tag with no TagID or Antenna
        ' text, ends the loop silently, and tags already reported stay reported.
        Try
            'Load the XML.
            xdDocument.LoadXml(rReader.TagList)

            'Enumerate the tags.
            For Each xnNode As XmlNode In xdDocument.SelectNodes("//Alien-RFID-Tag")
                'Get the data.
                Dim abtTagID As Byte() = HexStringToBytes(xnNode.SelectSingleNode("TagID/text()").Value)
                Dim intAntenna As Integer

                'Antenna must be numeric.
                If Integer.TryParse(xnNode.SelectSingleNode("Antenna/text()").Value, intAntenna) Then
                    'Give it to the UI.
                    OnTagSeen(abtTagID, intAntenna)
                End If
            Next
        Catch

        End Try

        ' Called after every scan request, even when parsing failed or found no tags.
        OnScanLoopComplete()
    End Sub

    Protected Overrides Sub Destroy()
        ' If Begin was never called there is no thread or timer, and only the events are disposed.
        If Not m_tScannerThread Is Nothing Then
            'Stop the thread.
            m_tScanTimer.Dispose()
            m_tScanTimer = Nothing

            'Exit the thread, wait for it to finish.
            m_mreThreadExit.Set()
            ' Blocks with no timeout; the thread only sees the exit at a WaitAny or its exit
            ' check, so a sleep or reader call in progress has to finish first.
            m_mreThreadExited.WaitOne()
        End If

        ' The events are disposed only after the thread has ended, so the thread never waits on a
        ' disposed handle.
        m_areRequestScan.Dispose()
        m_areRequestScan = Nothing

        m_areRequestReconfigure.Dispose()
        m_areRequestReconfigure = Nothing

        m_areReconnect.Dispose()
        m_areReconnect = Nothing

        m_mreThreadExit.Dispose()
        m_mreThreadExit = Nothing

        m_mreThreadExited.Dispose()
        m_mreThreadExited = Nothing
    End Sub
End Class
