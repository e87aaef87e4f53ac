' Runs the application's tray user interface. It owns the tray icon, a hidden monitor form and an
' ApplicationMessenger, and routes the tray menu and balloon events to the settings window, the
' monitor, the about box or application exit. Reader status events are turned into text and cached
' in a shared field that other code reads through CurrentScannerStatus. The settings window is
' kept to one instance and can require a password dialog first. Dispose releases the messenger,
' the tray icon and the monitor form.
Imports System.Threading.Thread

Imports Valtatia.Logging

Public Class UIManager
    Implements IDisposable

    ''' <summary>
    ''' One lock guards both the shared status text and the settings form reference.
    ''' </summary>
    Private Shared ms_objSyncRoot As New Object
    Private Shared ms_strCurrentScannerStatus As String

    ''' <summary>
    ''' Returns Nothing until the first ReaderStatusUpdated event has been handled.
    ''' </summary>
    Public Shared ReadOnly Property CurrentScannerStatus As String
        Get
            SyncLock ms_objSyncRoot
                Return ms_strCurrentScannerStatus
            End SyncLock
        End Get
    End Property

    Private WithEvents m_amMessenger As ApplicationMessenger
    Private WithEvents m_tiTrayIcon As TrayIcon
    Private WithEvents m_fSettings As frmSettings
    Private WithEvents m_fMonitor As frmMonitor
    ''' <summary>
    ''' Holds the last requested monitor visibility, so a repeated request for the same state does
    ''' nothing.
    ''' </summary>
    Private m_blnTagMonitorVisible As Boolean
    Private m_blnDisposed As Boolean

    Public Sub New()
        m_tiTrayIcon = New TrayIcon

        ' The monitor form lives on the calling thread, the program's UI thread, hidden until the
        ' tray menu shows it. Reading Handle forces the window handle to be created. BeginInvoke
        ' needs that handle even while the form has never been shown.
        m_fMonitor = New frmMonitor
        Dim hndOurWindowHandle As IntPtr = m_fMonitor.Handle

        m_amMessenger = New ApplicationMessenger
        Log.LogDebug("UIManager", "Created")
    End Sub

    Private Sub m_amMessenger_ReaderStatusUpdated(sender As Object, e As ReaderStatusEventArgs) Handles m_amMessenger.ReaderStatusUpdated
        SyncLock ms_objSyncRoot
            ' For example, ReaderStatusEnum.Scanning is stored as "Scanning", and an unlisted
            ' value is stored as "State Unknown".
            ms_strCurrentScannerStatus = ReaderStatusToString(e.ReaderStatus)
        End SyncLock
    End Sub

    Private Sub m_tiTrayIcon_SettingsClicked(sender As Object, e As EventArgs) Handles m_tiTrayIcon.SettingsClicked
        Log.LogDebug("UIManager", "User requested settings window shown from menu click")
        Me.ShowSettingsWindow()
    End Sub

    Private Sub m_tiTrayIcon_MonitorClicked(sender As Object, e As BooleanEventArgs) Handles m_tiTrayIcon.MonitorClicked
        Me.SetTagMonitorVisiblity(e.Value)
    End Sub

    Private Sub m_tiTrayIcon_AboutClicked(sender As Object, e As EventArgs) Handles m_tiTrayIcon.AboutClicked
        Log.LogDebug("UIManager", "User requested about box shown")
        frmAbout.Show()
    End Sub

    Private Sub m_tiTrayIcon_ExitClicked(sender As Object, e As EventArgs) Handles m_tiTrayIcon.ExitClicked
        Log.LogDebug("UIManager", "User requested application exit")
        Application.Exit()
    End Sub

    Private Sub m_tiTrayIcon_BalloonClicked(sender As Object, e As EventArgs) Handles m_tiTrayIcon.BalloonClicked
        Log.LogDebug("UIManager", "User requested settings window shown from balloon click")
        Me.ShowSettingsWindow()
    End Sub

    ''' <summary>
    ''' Disposing the closed form and clearing the reference lets the next ShowSettingsWindow build
    ''' a new form instead of focusing a dead one.
    ''' </summary>
    Private Sub frmSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_fSettings.FormClosed
        SyncLock ms_objSyncRoot
            If (m_fSettings IsNot Nothing) Then
                m_fSettings.Dispose()
                m_fSettings = Nothing
            End If
        End SyncLock
    End Sub

    Private Sub ShowSettingsWindow()
        ' The password dialog appears only when the stored hash is non-empty. Any result other
        ' than OK, such as Cancel, leaves without opening settings.
        If ((Settings.SettingsPasswordMD5 IsNot Nothing) AndAlso (Settings.SettingsPasswordMD5.Length > 0)) Then
            Using fPassword As New frmSettingsPassword()
                If fPassword.ShowDialog().Equals(DialogResult.OK) = False Then
                    Return
                End If
            End Using
        End If
        SyncLock ms_objSyncRoot
            ' Keeps one settings window: a second request brings the existing window forward
            ' instead of opening another.
            If (m_fSettings Is Nothing) Then
                m_fSettings = New frmSettings
                m_fSettings.Show()
            Else
                m_fSettings.Focus()
                m_fSettings.BringToFront()
            End If
        End SyncLock
    End Sub

    Private Sub SetTagMonitorVisiblity(blnVisible As Boolean)
        ' The flag is updated before the form is touched, so it records the request even if the
        ' invoke below fails.
        If (blnVisible.Equals(m_blnTagMonitorVisible) = False) Then
            m_blnTagMonitorVisible = blnVisible

            ' Any exception from BeginInvoke is discarded, and the flag keeps the new value.
            Try
                ' Show and Hide are marshalled to the form's thread. If there is no form, the call
                ' is skipped.
                m_fMonitor?.BeginInvoke(Sub()
                                            ' Checking Visible on the form's thread avoids a
                                            ' redundant Show or Hide when the form is already in
                                            ' the wanted state.
                                            If (blnVisible AndAlso (Me.m_fMonitor.Visible.Equals(False))) Then
                                                Me.m_fMonitor.Show()
                                            ElseIf ((blnVisible = False) AndAlso Me.m_fMonitor.Visible.Equals(True)) Then
                                                Me.m_fMonitor.Hide()
                                            End If
                                        End Sub)
            Catch
            End Try
        End If
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If (Me.m_blnDisposed.Equals(False)) Then
            If (disposing) Then
                ' Each owned object is disposed once and then set to Nothing, so the null checks
                ' make a later pass skip it.
                If (Me.m_amMessenger IsNot Nothing) Then
                    Me.m_amMessenger.Dispose()
                    Me.m_amMessenger = Nothing
                End If
                If (Me.m_tiTrayIcon IsNot Nothing) Then
                    Me.m_tiTrayIcon.Dispose()
                    Me.m_tiTrayIcon = Nothing
                End If
                If (Me.m_fMonitor IsNot Nothing) Then
                    Me.m_fMonitor.Dispose()
                    Me.m_fMonitor = Nothing
                End If

                Log.LogDebug("UIManager", "Destroyed")
            End If

            Me.m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    'Other Methods:

    Public Shared Function ReaderStatusToString(rseReaderStatus As ReaderStatusEnum) As String
        ' Turns the status into the text shown to users, and any value not listed here becomes
        ' "State Unknown".
        Select Case rseReaderStatus
            Case ReaderStatusEnum.Idle : Return "Idle"
            Case ReaderStatusEnum.Connecting : Return "Connecting..."
            Case ReaderStatusEnum.LoggingIn : Return "Logging In..."
            Case ReaderStatusEnum.Scanning : Return "Scanning"
            Case ReaderStatusEnum.Disconnecting : Return "Disconnecting..."
            Case ReaderStatusEnum.FailedToConnect : Return "Failed to Connect"
            Case ReaderStatusEnum.InvalidCredentials : Return "Invalid Credentials"
            Case ReaderStatusEnum.GeneralError : Return "Error"
            Case ReaderStatusEnum.ConfigurationRequired : Return "Configuration Required"
            Case Else : Return "State Unknown"
        End Select
    End Function

End Class
