' Drives an Intermec BRI reader on one background thread started by Begin. Each connection sets
' the tag type and read options, programs the antennas from the base settings, then waits in 100
' ms slices. A timeout ends a polling pass through OnScanLoopComplete. Reconnect, Reconfigure and
' Destroy signal events that tear down the connection, rerun antenna setup or stop the thread. Tag
' reports arrive through the BRIReader event and go to OnTagSeen, and Destroy blocks until the
' thread has finished before it disposes the wait handles.
Imports Intermec.DataCollection.RFID

Public Class ReaderIntermecIF2
    Inherits Reader

    Private WithEvents m_brReader As BRIReader

    ''' <summary>
    ''' False when no antenna is enabled or StartReadingTags failed; tag events are ignored while it
    ''' is False.
    ''' </summary>
    Private m_blnEnableScan As Boolean

    Private m_tScannerThread As Threading.Thread
    Private m_areRequestReconfigure As Threading.AutoResetEvent
    Private m_areReconnect As Threading.AutoResetEvent
    ''' <summary>
    ''' Manual reset, so an exit request stays signalled and is still seen after a reconnect or
    ''' during a retry pause.
    ''' </summary>
    Private m_mreThreadExit As Threading.ManualResetEvent
    ''' <summary>
    ''' Set by the scanner thread as it ends; Destroy waits on it before disposing the handles that
    ''' the thread waits on.
    ''' </summary>
    Private m_mreThreadExited As Threading.ManualResetEvent

    Private m_strReaderURI As String

    Private m_lstTagList As New List(Of Tag)

    Public Sub New(strReaderURI As String)
        Me.m_strReaderURI = strReaderURI
        Me.m_areRequestReconfigure = New Threading.AutoResetEvent(False)
        Me.m_areReconnect = New Threading.AutoResetEvent(False)
        Me.m_mreThreadExit = New Threading.ManualResetEvent(False)
        Me.m_mreThreadExited = New Threading.ManualResetEvent(False)
    End Sub

    Public Overrides Sub Begin()
        SyncLock Me
            If Me.m_tScannerThread Is Nothing Then
                Me.m_tScannerThread = New Threading.Thread(AddressOf Me.ScannerThread)
                Me.m_tScannerThread.Name = "Scanner Thread"
                Me.m_tScannerThread.IsBackground = True
                Me.m_tScannerThread.Start()
            End If
        End SyncLock
    End Sub

    Public Overrides Sub Reconnect()
        Me.m_areReconnect.Set()
    End Sub

    Public Overrides Sub Reconfigure()
        Me.m_areRequestReconfigure.Set()
    End Sub

    ''' <summary>
    ''' Each pass of the outer loop is one connection. Any exception is swallowed, the reader is
    ''' disposed, and the loop connects again after RETRY_INTERVAL unless exit was requested.
    ''' </summary>
    Private Sub ScannerThread()
        Try
            Dim blnExit As Boolean

            Do
                Try
                    Me.Status = ReaderStatusEnum.Connecting

                    Me.m_brReader = New BRIReader(CType(Nothing, Control), Me.m_strReaderURI)

                    Dim aapAntennaSequence As ReaderAttributes.AntennaPair() =
                        Me.m_brReader.Attributes.AntennaSequence

                    Me.m_brReader.Attributes.RFIDTagType = BRIReader.RFIDTagTypes.ISO18000_6C
                    Me.m_brReader.AutoPollTriggerEvents = True
                    Me.m_brReader.Attributes.ReadTries = 3
                    Me.m_brReader.Attributes.DenseReaderMode = ReaderAttributes.EnableDisable.Enable

                    Me.m_blnEnableScan = Me.ConfigureAntennas()

                    Me.Status = ReaderStatusEnum.Scanning

                    ' WaitAny returns the lowest signalled index, so a reconnect request wins over
                    ' a pending reconfigure or exit. Those stay signalled and are handled on the
                    ' next connection. After 100 ms without a signal it returns WaitTimeout, which
                    ' falls to Case Else.
                    Do
                        Select Case Threading.WaitHandle.WaitAny(
                            New Threading.WaitHandle() {
                                Me.m_areReconnect,
                                Me.m_areRequestReconfigure,
                                Me.m_mreThreadExit
                            },
                            QUERY_INTERVAL)
                            ' Leaves with blnExit still False, so Finally disposes this reader and
                            ' the outer loop connects again at once, without the retry pause.
                            Case 0
                                Exit Do

                            Case 1
                                Me.m_blnEnableScan = Me.ConfigureAntennas()

                            Case 2
                                blnExit = True
                                Exit Do

                            Case Else
                                Me.OnScanLoopComplete()
                        End Select
                    Loop

                Catch ex As Exception
                    ' A pause before the next try, which an exit request ends.
                    If Me.m_mreThreadExit.WaitOne(RETRY_INTERVAL) Then blnExit = True

                Finally
                    Try
                        Me.Status = ReaderStatusEnum.Disconnecting

                        If Me.m_brReader IsNot Nothing Then
                            Try
                                ' Stopping may fail on a broken connection; that must not block
                                ' disposal.
                                Me.m_brReader.StopReadingTags()
                            Catch
                            End Try

                            Me.m_brReader.Dispose()
                            Me.m_brReader = Nothing
                        End If

                    Catch
                    End Try
                End Try
            Loop Until blnExit
        Catch
        Finally
            ' Reached even when the thread ends on an unexpected exception, so Destroy's wait on
            ' this handle returns.
            Me.m_mreThreadExited.Set()
            Me.Status = ReaderStatusEnum.Idle
        End Try
    End Sub

    ''' <summary>
    ''' Builds a 1-based antenna sequence from the enabled flags and one field strength per port,
    ''' then restarts reading. Enabled ports get 15 + clamp(Int(log10(1 + 9·power/100)·15), 0, 15)
    ''' dBm: power 100 gives 30 dBm; power 50 gives log10(5.5) ≈ 0.74, Int(11.1) = 11, so 26 dBm.
    ''' Disabled ports get 15 dBm. With no port enabled, reading is stopped and the result is False.
    ''' </summary>
    Private Function ConfigureAntennas() As Boolean
        Const FIELD_STRENGTH_MIN_DBM As Single = 15
        Const FIELD_STRENGTH_RANGE As Single = 15

        Dim lstAntennas As New List(Of ReaderAttributes.AntennaPair)
        Dim aintFieldStrengthDbMs(3) As Integer

        ' Caluclate field strength

        Dim sngPowerScale As Single = CSng(Math.Log10(1 + (Me.m_intAntennaPower / 100.0F) * 9))

        ' Same lock as the base property accessors, so power and enable flags are read as one
        ' consistent set.
        SyncLock Me
            For intAntenna As Integer = 0 To 3
                If Me.m_ablnAntennaEnable(intAntenna) Then
                    lstAntennas.Add(New ReaderAttributes.AntennaPair(intAntenna + 1, intAntenna + 1))

                    aintFieldStrengthDbMs(intAntenna) =
                        Math.Min(Math.Max(Int(sngPowerScale * FIELD_STRENGTH_RANGE), 0.0F), FIELD_STRENGTH_RANGE) +
                        FIELD_STRENGTH_MIN_DBM
                Else
                    aintFieldStrengthDbMs(intAntenna) = FIELD_STRENGTH_MIN_DBM
                End If
            Next

            If lstAntennas.Count > 0 Then
                Me.m_brReader.Attributes.AntennaSequence = lstAntennas.ToArray()
                Me.m_brReader.Attributes.FieldStrengthDB = aintFieldStrengthDbMs

                ' Reading is stopped before the restart so the new settings apply; a failure here
                ' is ignored, since reading may not have started yet.
                Try
                    Me.m_brReader.StopReadingTags()
                Catch
                End Try

                Return Me.m_brReader.StartReadingTags(
                    BRIReader.TagReportOptions.FirstAntenna Or BRIReader.TagReportOptions.BestAntenna)
            Else
                Me.m_brReader.StopReadingTags()
                Return False
            End If
        End SyncLock
    End Function

    Private Sub m_brReader_EventHandlerTag(sender As Object, e As EVTADV_Tag_EventArgs) Handles m_brReader.EventHandlerTag

        If Me.m_blnEnableScan Then
            ' The tag text is parsed from hex into bytes, and the antenna index is always passed
            ' as 0.
            Me.OnTagSeen(HexStringToBytes(e.Tag.ToString()), 0)
        End If
    End Sub

    ''' <summary>
    ''' Signals and waits only if Begin started the thread; the handles are disposed afterwards
    ''' because the thread waits on them until it exits.
    ''' </summary>
    Protected Overrides Sub Destroy()
        If Me.m_tScannerThread IsNot Nothing Then
            Me.m_mreThreadExit.Set()
            Me.m_mreThreadExited.WaitOne()
        End If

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
