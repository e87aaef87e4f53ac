' Runs an RFID3 reader on one background thread and passes each tag read to OnTagSeen as the tag
' ID in bytes plus the antenna number. Begin starts the thread. Reconnect and Destroy steer it
' through two events that its wait loop watches. Reconnect ends the current inventory pass so a
' new reader is built. Destroy sets the exit event, then blocks until the thread sets the exited
' event, and only after that disposes the events. Status goes Idle, Connecting, Scanning, and back
' to Idle when the thread ends.
Imports System.Threading
Imports Symbol.RFID3
Imports Valtatia.Logging

Partial Public Class ReaderZebraFX7500
    Inherits SyraRix.Reader

    Private m_rrReader As RFIDReader
    Private m_tScannerThread As Thread
    ''' <summary>
    ''' Auto-reset, so one Reconnect ends exactly one pass. If it is set while no pass is waiting,
    ''' it stays set and ends the next pass at that pass's first wait.
    ''' </summary>
    Private m_areReconnect As AutoResetEvent
    Private m_mreThreadExit As ManualResetEvent
    Private m_mreThreadExited As ManualResetEvent
    Private m_strReaderHost As String
    Private m_lstTagList As List(Of Tag)

    Public Sub New(ByVal strReaderHost As String)
        MyBase.New
        Me.m_lstTagList = New List(Of Tag)()
        Me.m_strReaderHost = strReaderHost
        Me.m_areReconnect = New AutoResetEvent(False)
        Me.m_mreThreadExit = New ManualResetEvent(False)
        Me.m_mreThreadExited = New ManualResetEvent(False)
    End Sub

    Public Overrides Sub Begin()
        ' The lock and the Nothing check stop two callers from each starting a thread. Later calls
        ' do nothing.
        SyncLock Me
            If (Me.m_tScannerThread Is Nothing) Then
                Log.LogInfo("FX7500 Reader: Scan thread starting")
                Me.m_tScannerThread = New Thread(AddressOf ScannerThread)
                Me.m_tScannerThread.Name = "Scanner Thread"
                Me.m_tScannerThread.IsBackground = True
                Me.m_tScannerThread.Start()
            End If
        End SyncLock
    End Sub

    Public Overrides Sub Reconnect()
        Log.LogInfo("FX7500 Reader: Reconnection requested")
        m_areReconnect.Set()
    End Sub

    Public Overrides Sub Reconfigure()
        Log.LogInfo("FX7500 Reader: Reconfiguration requested (ignored)")
    End Sub

    ''' <summary>
    ''' Each pass of the outer loop builds a new RFIDReader, connects and runs inventory until a
    ''' reconnect or exit is signalled. It then disconnects and, unless exit was requested, starts
    ''' again; after an error, RETRY_INTERVAL later.
    ''' </summary>
    Private Sub ScannerThread()
        Dim intEvent As Integer
        Dim blnExitThread As Boolean
        Try
            Log.LogInfo("FX7500 Reader Thread: Reader thread running")
            Status = ReaderStatusEnum.Idle
            Do
                Try
                    ' Errors in connect or inventory are logged. They only end this pass, so
                    ' the outer loop retries.
                    Try
                        Status = ReaderStatusEnum.Connecting
                        Me.m_rrReader = New RFIDReader(m_strReaderHost, 0UI, 2000UI)
                        Log.LogInfo("FX7500 Reader Thread: Connecting to reader: " & m_strReaderHost)
                        Me.m_rrReader.Connect()
                        AddHandler Me.m_rrReader.Events.ReadNotify, AddressOf OnRead
                        ' OnRead reads e.ReadEventData.TagData, so tag data must come attached to
                        ' each read event.
                        Me.m_rrReader.Events.AttachTagDataWithReadEvent = True
                        Log.LogInfo("FX7500 Reader Thread: Starting inventory")
                        Me.m_rrReader.Actions.Inventory.Perform()
                        Status = ReaderStatusEnum.Scanning
                        Do
                            ' WaitAny returns the index of the signalled handle, or
                            ' WaitHandle.WaitTimeout after QUERY_INTERVAL, which falls to the Else
                            ' branch. If both are set, the lower index wins, so a pending
                            ' reconnect is handled first and the exit is seen on the next pass's
                            ' wait.
                            intEvent = WaitHandle.WaitAny(New WaitHandle() {m_areReconnect, m_mreThreadExit}, QUERY_INTERVAL)
                            If intEvent = 0 Then
                                Exit Do
                            ElseIf intEvent = 1 Then
                                Log.LogInfo("FX7500 Reader Thread: Exited requested")
                                blnExitThread = True
                                Exit Do
                            Else
                                OnScanLoopComplete()
                            End If
                        Loop
                    Catch ex As Exception
                        Log.LogError("FX7500 Reader Thread: Error in reader thread, resetting...", ex)
                        ' This acts as the retry pause, but it returns early and ends the thread
                        ' if exit is signalled during the wait.
                        If m_mreThreadExit.WaitOne(RETRY_INTERVAL) Then blnExitThread = True
                    End Try
                Finally
                    Log.LogInfo("FX7500 Reader Thread: Exited read loop - Cleaning up")
                    ' Cleanup runs on every reader made, also one whose connection has dropped,
                    ' so none is left connected with its handler; each step's errors are ignored.
                    If (Me.m_rrReader IsNot Nothing) Then
                        Try
                            Me.m_rrReader.Actions.Inventory.Stop()
                            Me.m_rrReader.Events.AttachTagDataWithReadEvent = False
                        Catch ex As Exception

                        End Try
                        Try
                            RemoveHandler m_rrReader.Events.ReadNotify, AddressOf OnRead
                            Me.m_rrReader.Disconnect()
                        Catch ex As Exception

                        End Try
                        Me.m_rrReader = Nothing
                    End If
                End Try
            Loop Until blnExitThread
        Catch ex As Exception
            Log.LogError("FX7500 Read Thread: Reader thread error", ex)
        Finally
            Log.LogDebug("FX7500 Read Thread: Reader thread closed")
            ' Set in Finally so that Destroy, which waits on this event with no timeout, is
            ' released even after an unexpected error.
            m_mreThreadExited.Set()
            Status = ReaderStatusEnum.Idle
        End Try
    End Sub


    Private Sub OnRead(sender As Object, e As Symbol.RFID3.Events.ReadEventArgs)
        ' The RFID3 tag ID arrives as a hex string and is converted before it is handed on.
        OnTagSeen(HexStringToBytes(e.ReadEventData.TagData.TagID), e.ReadEventData.TagData.AntennaID)
    End Sub

    Protected Overrides Sub Destroy()
        ' If Begin was never called, there is no thread to signal or wait for.
        If Me.m_tScannerThread IsNot Nothing Then
            Me.m_mreThreadExit.Set()
            Me.m_mreThreadExited.WaitOne()
        End If
        Me.m_areReconnect.Dispose()
        Me.m_areReconnect = Nothing
        Me.m_mreThreadExit.Dispose()
        Me.m_mreThreadExit = Nothing
        Me.m_mreThreadExited.Dispose()
        Me.m_mreThreadExited = Nothing
    End Sub

End Class
