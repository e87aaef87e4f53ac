Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Valtatia.Logging

''' <summary>
''' Serves the tags in range over TCP: every AdvantexOutputRateMillis each connected client gets
''' one line of JSON, {"tags":[...]} with "status" added in the JsonWithStatus format. A client
''' that cannot be written to is dropped without affecting the others.
''' </summary>
Public Class ScanEmitterAdvantex
    Implements IDisposable

    ''' <summary>
    ''' Created after ApplySettings, so a constructor that throws on the listen port never
    ''' subscribes to messages.
    ''' </summary>
    Private WithEvents m_amMessenger As ApplicationMessenger

    Private m_blnEnableOutput As Boolean
    Private m_intListenPort As Integer
    Private m_intOutputRateMillis As Integer
    Private m_adfDataFormat As AdvantexDataFormatEnum
    Private m_ofeOutputFormat As OutputFormatEnum = OutputFormatEnum.Format16H20D

    Private m_tlListener As TcpListener
    ''' <summary>
    ''' Locked on its own, apart from Me, so writes to clients do not hold up tag list or settings
    ''' updates.
    ''' </summary>
    Private ReadOnly m_lstClients As New List(Of TcpClient)
    ''' <summary>
    ''' Starts empty, so ticks before the first TagListUpdated send {"tags":[]}.
    ''' </summary>
    Private m_atTags() As Tag = {}

    Private m_tSendTimer As Threading.Timer
    Private m_blnDisposed As Boolean

    ''' <summary>
    ''' Throws when the listen port cannot be taken.
    ''' </summary>
    Public Sub New()
        m_ofeOutputFormat = Settings.TagOutputFormat
        ' Created stopped; ApplySettings starts it with AdvantexOutputRateMillis as both delay and
        ' period.
        m_tSendTimer = New Threading.Timer(AddressOf OnSendTimerExpired, Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
        ApplySettings()

        m_amMessenger = New ApplicationMessenger()
        Log.LogDebug("ScanEmitterAdvantex", "Created")
    End Sub

    ''' <summary>
    ''' Listens again only when the port changed or output was off; disabling stops listening and
    ''' drops the clients.
    ''' </summary>
    Private Sub ApplySettings()
        SyncLock Me
            ' For example, listening on 5000 with the setting changed to 5001 listens again, while
            ' an unchanged 5000 keeps the listener and its clients. Disabled output never listens
            ' again.
            Dim blnRelisten As Boolean = Settings.EnableAdvantexOutput AndAlso (m_tlListener Is Nothing OrElse m_intListenPort <> Settings.AdvantexListenPort)

            m_blnEnableOutput = Settings.EnableAdvantexOutput
            m_intListenPort = Settings.AdvantexListenPort
            m_intOutputRateMillis = Settings.AdvantexOutputRateMillis
            m_adfDataFormat = Settings.AdvantexDataFormat

            ' Clients of the old listener are dropped along with it.
            If blnRelisten OrElse Not m_blnEnableOutput Then StopListening()

            If blnRelisten Then
                m_tlListener = New TcpListener(IPAddress.Any, m_intListenPort)
                ' Start throws when the port is in use, and the exception leaves ApplySettings to
                ' reach its caller.
                m_tlListener.Start()
                m_tlListener.BeginAcceptTcpClient(AddressOf OnAccept, m_tlListener)
                Log.LogInfo("ScanEmitterAdvantex", "Listening on port " & m_intListenPort)
            End If

            ' The timer runs even with output disabled; its ticks then return at once.
            m_tSendTimer.Change(m_intOutputRateMillis, m_intOutputRateMillis)
        End SyncLock
    End Sub

    Private Sub StopListening()
        If m_tlListener IsNot Nothing Then
            ' Stopping ends the pending accept, whose EndAcceptTcpClient then throws into the
            ' catch in OnAccept.
            m_tlListener.Stop()
            m_tlListener = Nothing
        End If

        SyncLock m_lstClients
            For Each tcClient As TcpClient In m_lstClients
                tcClient.Close()
            Next
            m_lstClients.Clear()
        End SyncLock
    End Sub

    Private Sub OnAccept(ar As IAsyncResult)
        ' The listener comes from the async state, so a callback from a stopped listener never
        ' touches a newer one.
        Dim tlListener As TcpListener = DirectCast(ar.AsyncState, TcpListener)

        Try
            Dim tcClient As TcpClient = tlListener.EndAcceptTcpClient(ar)

            SyncLock m_lstClients
                m_lstClients.Add(tcClient)
            End SyncLock

            ' The next accept starts only after this one succeeded, which keeps one accept pending
            ' at a time.
            tlListener.BeginAcceptTcpClient(AddressOf OnAccept, tlListener)
        Catch
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub OnSendTimerExpired(state As Object)
        Dim strLine As String

        SyncLock Me
            ' Leaving by Return still releases the lock.
            If Not m_blnEnableOutput Then Return

            ' Each ID is formatted and quoted: two tags give ["X","Y"], and no tags give [].
            Dim strTags As String = String.Join(",", m_atTags.Select(Function(t) """" & FormatTag(t.TagID, m_ofeOutputFormat) & """"))

            If m_adfDataFormat = AdvantexDataFormatEnum.JsonWithStatus Then
                ' Doubled braces are literal in String.Format, giving
                ' {"tags":[...],"status":"..."} with the reader status text.
                strLine = String.Format("{{""tags"":[{0}],""status"":""{1}""}}", strTags, UIManager.ReaderStatusToString(ReaderManager.ReaderStatus))
            Else
                strLine = String.Format("{{""tags"":[{0}]}}", strTags)
            End If
        End SyncLock

        ' The text is built under the lock but encoded and sent after it, with CRLF ending each
        ' snapshot.
        Dim abytLine As Byte() = Encoding.ASCII.GetBytes(strLine & vbCrLf)

        SyncLock m_lstClients
            ' Iterates a copy because failing clients are removed from the list during the loop.
            For Each tcClient As TcpClient In m_lstClients.ToArray()
                Try
                    tcClient.GetStream().Write(abytLine, 0, abytLine.Length)
                Catch
                    m_lstClients.Remove(tcClient)
                    tcClient.Close()
                End Try
            Next
        End SyncLock
    End Sub

    Private Sub m_amMessenger_TagListUpdated(sender As Object, e As TagListUpdatedEventArgs) Handles m_amMessenger.TagListUpdated
        SyncLock Me
            ' The next tick sends this list.
            m_atTags = e.Tags
        End SyncLock
    End Sub

    Private Sub m_amMessenger_OutputFormatSettingsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.OutputFormatSettingsChanged
        SyncLock Me
            m_ofeOutputFormat = Settings.TagOutputFormat
        End SyncLock
    End Sub

    Private Sub m_amMessenger_AdvantexSettingsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.AdvantexSettingsChanged
        Log.LogDebug("ScanEmitterAdvantex", "Adjusting output settings")
        Try
            ' A failure, such as a port already in use, is logged instead of propagating into the
            ' code that raised the event.
            ApplySettings()
        Catch ex As Exception
            Log.LogError("ScanEmitterAdvantex", "Cannot listen on port " & Settings.AdvantexListenPort, ex)
        End Try
    End Sub

#Region "IDisposable Support"
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' A second Dispose does nothing.
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_amMessenger IsNot Nothing Then
                    ' The messenger goes first so that no settings event can call ApplySettings
                    ' and restart listening during teardown.
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If

                m_tSendTimer.Dispose()

                SyncLock Me
                    ' With output disabled, any tick that runs after this returns before sending.
                    m_blnEnableOutput = False
                    StopListening()
                End SyncLock

                Log.LogDebug("ScanEmitterAdvantex", "Destroyed")
            End If

            Me.m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
