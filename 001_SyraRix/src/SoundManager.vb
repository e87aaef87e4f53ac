Imports Valtatia.Logging

''' <summary>
''' Plays the scan sound on every TagScanned event, repeats of the same tag included.
''' </summary>
Public Class SoundManager
    Implements IDisposable

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private m_spScan As Media.SoundPlayer

    Private m_blnDisposed As Boolean

    Public Sub New()
        m_amMessenger = New ApplicationMessenger()
        ' The sound is loaded from resources once and reused for every scan.
        m_spScan = New Media.SoundPlayer(My.Resources.Scan)

        Log.LogDebug("SoundManager", "Created")
    End Sub

    Private Sub m_amMessenger_TagScanned(ByVal sender As Object, ByVal e As TagScannedEventArgs) Handles m_amMessenger.TagScanned
        ' EnableBeep is read on each event, so toggling it takes effect without a restart. Play
        ' returns without waiting for the sound to finish.
        If Settings.EnableBeep AndAlso m_spScan IsNot Nothing Then
            Log.LogDebug("SoundManager", "Emitting scan beep")
            m_spScan.Play()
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
