Imports Valtatia.Logging

''' <summary>
''' Plays the scan sound on a TagScanned event, repeats of the same tag included, unless the
''' sound still plays from an earlier one: a burst of tags sounds once.
''' </summary>
Public Class SoundManager
    Implements IDisposable

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private m_spScan As Media.SoundPlayer
    ' 1 while the scan sound plays.
    Private m_intPlaying As Integer

    Private m_blnDisposed As Boolean

    Public Sub New()
        m_amMessenger = New ApplicationMessenger()
        ' The sound is loaded from resources once and reused for every scan.
        m_spScan = New Media.SoundPlayer(My.Resources.Scan)

        Log.LogDebug("SoundManager", "Created")
    End Sub

    Private Sub m_amMessenger_TagScanned(ByVal sender As Object, ByVal e As TagScannedEventArgs) Handles m_amMessenger.TagScanned
        ' EnableBeep is read on each event, so toggling it takes effect without a restart. The
        ' sound plays on a thread-pool thread, without this event waiting for it to finish, and
        ' only one plays at a time: a player's plays share its one sound device (under Mono, two
        ' that overlap drive it from two threads at once).
        If Settings.EnableBeep AndAlso m_spScan IsNot Nothing AndAlso Threading.Interlocked.Exchange(m_intPlaying, 1) = 0 Then
            Log.LogDebug("SoundManager", "Emitting scan beep")
            Dim aPlay As Action = AddressOf m_spScan.PlaySync
            aPlay.BeginInvoke(Sub(arPlayed) m_intPlaying = 0, Nothing)
        End If
    End Sub

#Region "IDisposable Support"
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_amMessenger IsNot Nothing Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If

                If m_spScan IsNot Nothing Then
                    m_spScan.Dispose()
                    m_spScan = Nothing
                End If

                Log.LogDebug("SoundManager", "Destroyed")
            End If

            Me.m_blnDisposed = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
