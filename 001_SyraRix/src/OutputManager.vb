' Creates the keyboard, Advantex and file scan emitters together when constructed, and disposes
' them together. If the Advantex emitter fails to construct, the exception is swallowed and its
' field stays Nothing. The other two emitters are still created, and Dispose skips any field that
' is Nothing.
Imports Valtatia.Logging

Public Class OutputManager
    Implements IDisposable

    Private m_sekEmitterKeyboard As ScanEmitterKeyboard
    Private m_seaEmitterAdvantex As ScanEmitterAdvantex
    Private m_sefEmitterFile As ScanEmitterFile

    Private m_blnDisposed As Boolean

    Public Sub New()
        m_sekEmitterKeyboard = New ScanEmitterKeyboard()

        Try
            ' The exception is neither logged nor rethrown, so this manager is still created
            ' without the Advantex emitter.
            m_seaEmitterAdvantex = New ScanEmitterAdvantex()
        Catch ex As Exception
        End Try

        m_sefEmitterFile = New ScanEmitterFile()

        Log.LogDebug("OutputManager", "Created")
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' The emitters are disposed in the order they were created, and each field is set to Nothing
    ''' afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_sekEmitterKeyboard IsNot Nothing Then
                    m_sekEmitterKeyboard.Dispose()
                    m_sekEmitterKeyboard = Nothing
                End If

                If m_seaEmitterAdvantex IsNot Nothing Then
                    m_seaEmitterAdvantex.Dispose()
                    m_seaEmitterAdvantex = Nothing
                End If

                If m_sefEmitterFile IsNot Nothing Then
                    m_sefEmitterFile.Dispose()
                    m_sefEmitterFile = Nothing
                End If

                Log.LogDebug("OutputManager", "Destroyed")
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
