' Owns the single active reader object and keeps a shared copy of the latest reader status,
' guarded by a lock. Status moves only through the messenger: this class dispatches status values,
' and its ReaderStatusUpdated handler stores whatever value arrives, including values sent by
' other senders. StartReader builds or reuses the reader that matches Settings.ReaderType, applies
' the parameters, then calls Begin. A connection change always rebuilds the reader.
' ScanParamsChanged expects a reader to already exist.
Imports Valtatia.Logging

Partial Public Class ReaderManager
    Implements IDisposable

    Private Const LOG_TAG As String = "ReaderManager"

    Private Const USE_SIMULATOR As Boolean = False

    ''' <summary>
    ''' Both the lock and the status are Shared, so every instance reads and writes the same status.
    ''' </summary>
    Private Shared ms_objSyncRoot As Object = New Object()

    Private Shared ms_rseReaderStatus As ReaderStatusEnum

    Public Shared ReadOnly Property ReaderStatus() As ReaderStatusEnum
        Get
            SyncLock ms_objSyncRoot
                Return ms_rseReaderStatus
            End SyncLock
        End Get
    End Property

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private WithEvents m_rReader As Reader

    Private m_blnDisposed As Boolean

    Public Sub New()
        m_amMessenger = New ApplicationMessenger()
        Log.LogDebug(LOG_TAG, "Created")

        ' Idle is dispatched through the messenger instead of being assigned directly. The stored
        ' value changes only in the ReaderStatusUpdated handler.
        ApplicationMessenger.DispatchReaderStatusUpdated(ReaderStatusEnum.Idle)
    End Sub

    Private Sub m_amMessenger_ConnectionSettingsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.ConnectionSettingsChanged
        ' The current reader is always disposed here, so the CreateUpdateReader call below always
        ' builds a new instance with the new connection settings, even when the reader type is
        ' unchanged.
        If Not m_rReader Is Nothing Then
            ApplicationMessenger.DispatchReaderStatusUpdated(ReaderStatusEnum.Disconnecting)

            m_rReader.Dispose()
            m_rReader = Nothing
        End If

        ' Clients see the sequence Disconnecting, Idle, Connecting. Disconnecting is only sent
        ' when a reader existed.
        ApplicationMessenger.DispatchReaderStatusUpdated(ReaderStatusEnum.Idle)

        CreateUpdateReader()

        'Reconnect
        ApplicationMessenger.DispatchReaderStatusUpdated(ReaderStatusEnum.Connecting)
        UpdateReaderParams()

        m_rReader.Begin()
    End Sub

    ''' <summary>
    ''' This reconfigures the existing reader in place rather than rebuilding it. m_rReader must
    ''' already be set.
    ''' </summary>
    Private Sub m_amMessenger_ScanParamsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.ScanParamsChanged
        UpdateReaderParams()
        m_rReader.Reconfigure()
    End Sub

    Private Sub m_amMessenger_ReaderStatusUpdated(sender As Object, e As ReaderStatusEventArgs) Handles m_amMessenger.ReaderStatusUpdated
        SyncLock ms_objSyncRoot
            ms_rseReaderStatus = e.ReaderStatus
        End SyncLock
    End Sub

    Public Sub StartReader()
        CreateUpdateReader()
        UpdateReaderParams()

        m_rReader.Begin()
    End Sub

    ''' <summary>
    ''' An existing reader is kept only if its class still matches Settings.ReaderType. For example,
    ''' a ReaderAlien with ReaderType set to ZebraFX7500 is disposed and replaced by a
    ''' ReaderZebraFX7500. If ReaderType matches none of the four cases, m_rReader stays Nothing.
    ''' </summary>
    Private Sub CreateUpdateReader()
        If Not m_rReader Is Nothing Then
            Log.LogDebug(LOG_TAG, "Reader type changed, closing existing reader")

            If (Type.Equals(m_rReader.GetType(), GetType(ReaderAlien)) AndAlso Settings.ReaderType <> ReaderTypeEnum.Alien) OrElse
                (Type.Equals(m_rReader.GetType(), GetType(ReaderIntermecIF2)) AndAlso Settings.ReaderType <> ReaderTypeEnum.IntermecIF2) OrElse
                (Type.Equals(m_rReader.GetType(), GetType(ReaderZebraFX7500)) AndAlso Settings.ReaderType <> ReaderTypeEnum.ZebraFX7500) OrElse
                (Type.Equals(m_rReader.GetType(), GetType(ReaderRodinbellS8600Serial)) AndAlso Settings.ReaderType <> ReaderTypeEnum.RodinbellS8600Serial) Then
                m_rReader.Dispose()
                m_rReader = Nothing
            End If
        End If

        If m_rReader Is Nothing Then
            Log.LogDebug(LOG_TAG, "Instantiating new reader")

            Select Case Settings.ReaderType
                Case ReaderTypeEnum.Alien
                    m_rReader = New ReaderAlien(Settings.ReaderHost, Settings.ReaderPort, Settings.ReaderUsername, Settings.ReaderPassword)
                Case ReaderTypeEnum.IntermecIF2
                    m_rReader = New ReaderIntermecIF2("tcp://" & Settings.ReaderHost)
                Case ReaderTypeEnum.ZebraFX7500
                    m_rReader = New ReaderZebraFX7500(Settings.ReaderHost)
                Case ReaderTypeEnum.RodinbellS8600Serial
                    m_rReader = New ReaderRodinbellS8600Serial(Settings.ReaderHost)
            End Select
        End If
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' The reader is disposed before the messenger.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_rReader IsNot Nothing Then
                    m_rReader.Dispose()
                    m_rReader = Nothing
                End If

                If m_amMessenger IsNot Nothing Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If

                Log.LogDebug(LOG_TAG, "Destroyed")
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
