Imports Valtatia.Logging

Public Class ScanEmitterFile : Implements IDisposable

    'Backlog queue is limitted in size.  We don't want to consume all the memory if the other side is not reading.
    Private Const TAG_BACKLOG_LIMIT As Integer = 10000

    'Normally, tags would be output as soon as they are scanned.
    '  However, emitters that take longer to output have a negative effect on what can be read
    '  So, instead of outputting as soon as it comes in, it gets queued and output at limitted speed
    Private Const OUTPUT_RATE_MILLIS As Integer = 100

    'Other components
    Private WithEvents m_amMessenger As ApplicationMessenger

    'Current settings; that can be adjusted in real time
    Private m_blnEnableOutput As Boolean
    Private m_strOutputFile As String
    Private m_ofeOutputFormat As OutputFormatEnum = OutputFormatEnum.Format16H20D   'Default value
    Private m_qSendQueue As Generic.Queue(Of String)

    Private m_tSendTimer As Threading.Timer

    Public Sub New()
        m_blnEnableOutput = Settings.FileOutputEnable
        m_strOutputFile = Settings.FileOutputFileName

        ' The queue must exist before the timer starts, because the first callback runs on a pool
        ' thread and may fire before the constructor finishes.
        m_qSendQueue = New Generic.Queue(Of String)
        m_tSendTimer = New Threading.Timer(AddressOf OnSendTimerExpired, Nothing, OUTPUT_RATE_MILLIS, OUTPUT_RATE_MILLIS)

        m_amMessenger = New ApplicationMessenger
    End Sub

    Private Sub m_amMessenger_TagScanned(sender As Object, e As TagScannedEventArgs) Handles m_amMessenger.TagScanned
        SyncLock Me
            ' Tags scanned while output is disabled are discarded, not queued for later.
            If m_blnEnableOutput = True Then
                ' The format is read under the same lock, so a format change applies from the next
                ' scanned tag.
                Dim strTag As String = FormatTag(e.TagID, m_ofeOutputFormat)
                Log.LogInfo("ScanEmitterFile", "Outputting tag to file: " & strTag, Nothing)

                'Hooks to the methods that cause output on a timer
                '  Send tags are not limitted in quantity because they are used to send commands, etc
                m_qSendQueue.Enqueue(strTag)
            End If
        End SyncLock
    End Sub

    Private Sub m_amMessenger_OutputFormatSettingsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.OutputFormatSettingsChanged
        Log.LogDebug("ScanEmitterFile", "Adjusting tag format", Nothing)
        SyncLock Me
            m_ofeOutputFormat = Settings.TagOutputFormat
        End SyncLock
    End Sub

    Private Sub m_amMessenger_FileOutputSettingsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.FileOutputSettingsChanged
        Log.LogDebug("ScanEmitterFile", "Adjusting output setttings", Nothing)
        SyncLock Me
            m_blnEnableOutput = Settings.FileOutputEnable
            m_strOutputFile = Settings.FileOutputFileName
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread every 100 ms; SyncLock serialises it with the event handlers
    ''' and with an earlier tick whose write is still running.
    ''' </summary>
    Private Sub OnSendTimerExpired(state As Object)
        Dim llstStrings As New Generic.List(Of String)
        SyncLock Me
            Dim strOutputFile As String = m_strOutputFile
            If m_qSendQueue.Count > 0 Then

                ' Drops the oldest tags first, so after repeated write failures only the newest
                ' 10000 remain.
                While m_qSendQueue.Count > TAG_BACKLOG_LIMIT
                    m_qSendQueue.Dequeue()
                End While

                While m_qSendQueue.Count > 0
                    llstStrings.Add(m_qSendQueue.Dequeue)
                End While

                Try
                    ' Append creates the file if it is missing; FileShare.Read lets other programs
                    ' read the file while this batch is written.
                    Using fs As New IO.FileStream(m_strOutputFile, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.Read)
                        Using sr As New IO.StreamWriter(fs)
                            For Each r As String In llstStrings
                                sr.WriteLine(r)
                            Next
                        End Using
                    End Using
                Catch
                    'If output failed, then replace the stuff back on the queue in the same order
                    For Each strTag As String In llstStrings
                        ' The queue is empty here and the lock is still held, so the failed batch
                        ' goes back in its original order ahead of any tag scanned later, and the
                        ' next tick retries it.
                        m_qSendQueue.Enqueue(strTag)
                    Next
                End Try
            End If
        End SyncLock
    End Sub

#Region " IDisposable (from pre-filled template) "
    ' To detect redundant calls
    Private m_blnDisposed As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_amMessenger IsNot Nothing Then m_amMessenger.Dispose() : m_amMessenger = Nothing
                If m_tSendTimer IsNot Nothing Then m_tSendTimer.Dispose() : m_tSendTimer = Nothing
                Log.LogDebug("ScanEmitterFile", "Destroyed", Nothing)
            End If
        End If
        Me.m_blnDisposed = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
