Imports System.Threading
Imports Valtatia.Logging
Imports Valtatia.RodinbellS8600

''' <summary>
''' Reader backed by a Rodinbell S8600 on a serial port, driven from a single background thread
''' that owns the port.
''' </summary>
Public Class ReaderRodinbellS8600Serial
    Inherits Reader

    Private Const BAUD_RATE As Integer = 115200
    ''' <summary>
    ''' The output power at 100 percent; ApplyOutputPower scales AntennaPower against it.
    ''' </summary>
    Private Const MAX_OUTPUT_POWER_DBM As Integer = 33

    Private m_strPort As String

    Private m_tScannerThread As Thread
    ''' <summary>
    ''' Auto-reset: each Set wakes the scan thread once, and several requests made before it next
    ''' waits count as one.
    ''' </summary>
    Private m_areRequestReconfigure As AutoResetEvent
    Private m_areReconnect As AutoResetEvent
    ''' <summary>
    ''' Manual-reset, so once set it stays set and is seen by both the loop's wait and the retry
    ''' delay.
    ''' </summary>
    Private m_mreThreadExit As ManualResetEvent
    ''' <summary>
    ''' Set by the scan thread's Finally block; Destroy waits on it before disposing the handles.
    ''' </summary>
    Private m_mreThreadExited As ManualResetEvent

    Public Sub New(strPort As String)
        Me.m_strPort = strPort
        Me.m_areRequestReconfigure = New AutoResetEvent(False)
        Me.m_areReconnect = New AutoResetEvent(False)
        Me.m_mreThreadExit = New ManualResetEvent(False)
        Me.m_mreThreadExited = New ManualResetEvent(False)
    End Sub

    Public Overrides Sub Begin()
        ' The lock and the check make a second Begin do nothing. The field is never cleared, so a
        ' thread that has exited is not started again.
        SyncLock Me
            If Me.m_tScannerThread Is Nothing Then
                Log.LogInfo("S8600 Reader: Scan thread starting")
                Me.m_tScannerThread = New Thread(AddressOf Me.ScannerThread)
                Me.m_tScannerThread.Name = "Scanner Thread"
                Me.m_tScannerThread.IsBackground = True
                Me.m_tScannerThread.Start()
            End If
        End SyncLock
    End Sub

    Public Overrides Sub Reconnect()
        Log.LogInfo("S8600 Reader: Reconnection requested")
        ' The scan thread ends its inner loop and disconnects, then the outer loop opens a new
        ' connection.
        Me.m_areReconnect.Set()
    End Sub

    Public Overrides Sub Reconfigure()
        Log.LogInfo("S8600 Reader: Reconfiguration requested")
        Me.m_areRequestReconfigure.Set()
    End Sub

    ''' <summary>
    ''' Each pass of the outer loop is one connection. An error sets GeneralError, closes the port
    ''' and retries after RETRY_INTERVAL unless exit was requested.
    ''' </summary>
    Private Sub ScannerThread()
        Dim blnExit As Boolean

        Try
            Do
                Try
                    Me.Status = ReaderStatusEnum.Connecting

                    Using srReader As New S8600Reader(Me.m_strPort, BAUD_RATE)
                        AddHandler srReader.TagDiscovered, AddressOf Me.OnTagDiscovered

                        srReader.Connect()
                        Me.ApplyOutputPower(srReader)
                        srReader.SetBeepEnabled(Settings.EnableBeep)

                        Me.Status = ReaderStatusEnum.Scanning

                        Do
                            ' Read on every pass, so enable changes apply without a reconfigure.
                            ' With no antenna enabled, the inventory is skipped but the loop still
                            ' waits.
                            Dim aeAntennas As AntennaEnum = Me.GetEnabledAntennas()

                            If aeAntennas <> 0 Then srReader.PerformInventory(aeAntennas)

                            Me.OnScanLoopComplete()

                            ' WaitAny gives the index of a signalled handle, the lowest one when
                            ' several are set. Otherwise it returns WaitTimeout after
                            ' QUERY_INTERVAL, which matches no case and runs the next inventory.
                            Select Case WaitHandle.WaitAny(New WaitHandle() {Me.m_areReconnect, Me.m_areRequestReconfigure, Me.m_mreThreadExit}, QUERY_INTERVAL)
                                Case 0
                                    Exit Do
                                Case 1
                                    ' A reconfigure only reapplies the output power; the beep
                                    ' setting is read only when a connection is made.
                                    Me.ApplyOutputPower(srReader)
                                Case 2
                                    blnExit = True
                                    Exit Do
                            End Select
                        Loop

                        Me.Status = ReaderStatusEnum.Disconnecting
                        srReader.Disconnect()
                    End Using
                Catch ex As Exception
                    Log.LogError("S8600 Reader Thread: Error in reader thread, resetting...", ex)
                    Me.Status = ReaderStatusEnum.GeneralError

                    ' True when exit is signalled during the delay, so the thread stops without
                    ' another connection attempt. False after RETRY_INTERVAL, and the outer loop
                    ' connects again.
                    If Me.m_mreThreadExit.WaitOne(RETRY_INTERVAL) Then blnExit = True
                End Try
            Loop Until blnExit
        Catch ex As Exception
            Log.LogError("S8600 Reader Thread: Reader thread error", ex)
        Finally
            ' Runs even after an unexpected error, so Destroy's wait returns once the thread ends.
            Me.m_mreThreadExited.Set()
            Me.Status = ReaderStatusEnum.Idle
        End Try
    End Sub

    ''' <summary>
    ''' AntennaPower is a percentage of the reader's 33 dBm.
    ''' </summary>
    Private Sub ApplyOutputPower(srReader As S8600Reader)
        ' Clamped to 0 to 100, then scaled with integer division: 75 gives 75 * 33 \ 100 = 24 dBm,
        ' 150 gives 33, and -5 gives 0.
        srReader.SetOutputPower(CByte(Math.Min(Math.Max(Me.AntennaPower, 0), 100) * MAX_OUTPUT_POWER_DBM \ 100))
    End Sub

    Private Function GetEnabledAntennas() As AntennaEnum
        Dim aeAntennas As AntennaEnum

        SyncLock Me
            For intAntenna As Integer = 0 To NUM_ANTENNAS - 1
                ' Antenna i maps to bit 1 << i, so antennas 0 and 2 enabled give 1 Or 4 = 5.
                If Me.m_ablnAntennaEnable(intAntenna) Then aeAntennas = aeAntennas Or CType(1 << intAntenna, AntennaEnum)
            Next
        End SyncLock

        Return aeAntennas
    End Function

    Private Sub OnTagDiscovered(sender As Object, e As TagDiscoveredEventArgs)
        Me.OnTagSeen(e.Tag.TagEPC, e.Tag.AntennaIndex)
    End Sub

    Protected Overrides Sub Destroy()
        ' Without a thread there is nothing to wait for. With one, this blocks until the thread
        ' reaches a wait, sees the exit signal and ends.
        If Me.m_tScannerThread IsNot Nothing Then
            Me.m_mreThreadExit.Set()
            Me.m_mreThreadExited.WaitOne()
        End If

        ' The handles are disposed only after the thread has exited, so it never waits on a
        ' disposed handle.
        Me.m_areRequestReconfigure.Dispose()
        Me.m_areRequestReconfigure = Nothing

        Me.m_areReconnect.Dispose()
        Me.m_areReconnect = Nothing

        Me.m_mreThreadExit.Dispose()
        Me.m_mreThreadExit = Nothing

        Me.m_mreThreadExited.Dispose()
        Me.m_mreThreadExited = Nothing
    End Sub

End Class
