''' <summary>
''' Owns a notification-area icon and its right-click menu, turning clicks into public events and
''' reader-status changes into tooltip text and an animated icon. Status arrives through
''' ApplicationMessenger events, whose handlers store the new state and call UpdateTrayIcon.
''' UpdateTrayIcon posts to the captured SynchronizationContext, then picks text and an
''' IconAnimation there. SetAnimation restarts a timer whose ticks post frame changes back to the
''' same context, so the NotifyIcon and animation fields are only changed on that context. Dispose
''' stops the timer, hides the icon and disposes the menu items.
''' </summary>
Public Class TrayIcon
  Implements IDisposable

  Private Const TRAY_ICON_TEXT As String = "Valtatia RFiD Wedge"

  '=========================================================================
  ' All the various events we raise to the outside world
  '=========================================================================
  Public Event BalloonClicked(sender As Object, e As EventArgs)
  Public Event SettingsClicked(sender As Object, e As EventArgs)
  ''' <summary>
  ''' Carries the Monitor item's checked state after the click has toggled it.
  ''' </summary>
  Public Event MonitorClicked(sender As Object, e As BooleanEventArgs)
  Public Event AboutClicked(sender As Object, e As EventArgs)
  Public Event ExitClicked(sender As Object, e As EventArgs)

  '=========================================================================
  ' Types of state we can be left in
  '=========================================================================
  Private Enum IconState
    Normal
    Errored
    Pause
  End Enum

  '=========================================================================
  ' We define the icon animation frames in a class. Unfortunately enums
  ' with methods are a pain in the backside, and I just don't care enough
  ' to be keeping track of all the various crap...
  '=========================================================================
  Private Class IconAnimation
    ''' <summary>
    ''' Only one frame, so each tick sets the same icon again. The error and pause animations
    ''' alternate the app icon with an overlay every 500 ms.
    ''' </summary>
    Public Shared ReadOnly AnimNormal As New IconAnimation(500, My.Resources.AppIcon)
    Public Shared ReadOnly AnimErrored As New IconAnimation(500, My.Resources.AppIcon, My.Resources.IconExclamation)
    Public Shared ReadOnly AnimPause As New IconAnimation(500, My.Resources.AppIcon, My.Resources.IconPause)

    Public ReadOnly FrameTime As Integer
    ''' <summary>
    ''' Frames are shown in array order, indexed by m_intIconPhase and wrapping at the end.
    ''' </summary>
    Public ReadOnly AnimationList() As Icon

    Public Sub New(intFrameTime As Integer, ParamArray aiIcons() As Icon)
      FrameTime = intFrameTime
      AnimationList = aiIcons
    End Sub
  End Class

  '=========================================================================
  ' All the various controls on the tray menu
  '=========================================================================
  Private WithEvents m_niTrayIcon As NotifyIcon
  Private WithEvents m_mnuSettings As ToolStripMenuItem
  Private WithEvents m_mnuMonitor As ToolStripMenuItem
  Private WithEvents m_mnuAbout As ToolStripMenuItem
  Private WithEvents m_mnuExit As ToolStripMenuItem

  '=========================================================================
  ' This is used to share messages between various sections of this
  ' application
  '=========================================================================
  Private WithEvents m_amMessenger As New ApplicationMessenger

  Private m_blnDisposed As Boolean
  ''' <summary>
  ''' Every NotifyIcon and animation change is posted through this context instead of being made on
  ''' the calling thread.
  ''' </summary>
  Private m_scContext As Threading.SynchronizationContext
  Private m_objSyncRoot As New Object
  Private m_rsReaderStatus As ReaderStatusEnum
  Private m_blnOutputEnabled As Boolean
  Private m_iaAnimation As IconAnimation

  '=========================================================================
  ' We run a timer event to display the tray icon animation
  '=========================================================================
  Private m_tAnimTimer As Threading.Timer
  ''' <summary>
  ''' Index into the current AnimationList; it is reset by SetAnimation and advanced by each timer
  ''' tick.
  ''' </summary>
  Private m_intIconPhase As Integer

  Public Sub New()
    MyBase.New

    Dim mnuRightClicked As New ContextMenuStrip

    ' Initial state is read directly, so the first UpdateTrayIcon is right before any messenger
    ' event arrives.
    m_blnOutputEnabled = Settings.EnableScanner
    m_rsReaderStatus = ReaderManager.ReaderStatus

    ' Requires construction on a thread with a SynchronizationContext, such as the UI thread,
    ' because every later Post goes through it.
    m_scContext = Threading.SynchronizationContext.Current

    m_mnuSettings = New ToolStripMenuItem
    m_mnuSettings.Text = "&Settings..."
    ' Bold marks Settings as the default action, matching the double-click handler, which raises
    ' the same event.
    m_mnuSettings.Font = New Font(m_mnuSettings.Font, FontStyle.Bold)
    mnuRightClicked.Items.Add(m_mnuSettings)
    mnuRightClicked.Items.Add(New ToolStripSeparator)

    '=========================================================================
    ' The rest of the menu...
    '=========================================================================
    m_mnuMonitor = New ToolStripMenuItem
    m_mnuMonitor.Text = "&Monitor..."
    mnuRightClicked.Items.Add(m_mnuMonitor)
    m_mnuAbout = New ToolStripMenuItem
    m_mnuAbout.Text = "&About..."
    mnuRightClicked.Items.Add(m_mnuAbout)
    mnuRightClicked.Items.Add(New ToolStripSeparator)

    m_mnuExit = New ToolStripMenuItem
    m_mnuExit.Text = "E&xit"
    mnuRightClicked.Items.Add(m_mnuExit)

    m_niTrayIcon = New NotifyIcon
    m_niTrayIcon.ContextMenuStrip = mnuRightClicked
    m_niTrayIcon.Text = TRAY_ICON_TEXT
    ' This static icon is only shown until the first animation tick replaces it.
    m_niTrayIcon.Icon = My.Resources.IconNormal
    m_niTrayIcon.Visible = True

    '=========================================================================
    ' Timing code for the icon animation
    '=========================================================================
    m_tAnimTimer = New Threading.Timer(AddressOf AnimTimerElapsed, Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
    ' Error animation first; the posted UpdateTrayIcon then picks the animation for the stored
    ' status, and if that is also the error one the reference check leaves the timer alone.
    SetAnimation(IconAnimation.AnimErrored)
    UpdateTrayIcon()
  End Sub

  Public Sub DisplayAlert(strTitle As String, strText As String, ttiIcon As ToolTipIcon)
    ' Post returns at once; the balloon is requested with a 5000 ms timeout on the context thread.
    m_scContext.Post(
        Sub()
          m_niTrayIcon.ShowBalloonTip(5000, strTitle, strText, ttiIcon)
        End Sub, Nothing)
  End Sub

  Private Sub SetAnimation(iaAnimation As IconAnimation)
    ' Compared by reference against the shared instances, so repeated status updates that choose
    ' the same animation neither reset the phase nor restart the timer, and the animation does not
    ' stutter.
    If Not Object.ReferenceEquals(m_iaAnimation, iaAnimation) Then
      m_iaAnimation = iaAnimation
      ' The tick increments before displaying, so for the two-frame error animation the phase goes
      ' 0 to 1 (overlay), then 2 wraps to 0 (app icon), and so on.
      m_intIconPhase = 0
      '=========================================================================
      ' Let's go to town with the animation!
      '=========================================================================
      m_tAnimTimer.Change(m_iaAnimation.FrameTime, m_iaAnimation.FrameTime)
    End If
  End Sub

  ''' <summary>
  ''' Timer callbacks run on a thread-pool thread, so the frame change is posted rather than done
  ''' here.
  ''' </summary>
  Private Sub AnimTimerElapsed(state As Object)
    m_scContext.Post(
        Sub()
          ' Exceptions are swallowed. For example, a tick still queued when Dispose has cleared
          ' m_niTrayIcon ends here instead of failing on the context thread.
          Try
            m_intIconPhase += 1
            ' Wraps the phase; with one-frame AnimNormal the phase goes 1, which is at least 1,
            ' back to 0 on every tick.
            If (m_intIconPhase >= m_iaAnimation.AnimationList.Length) Then
              m_intIconPhase = 0
            End If
            '=========================================================================
            ' And get on with it...
            '=========================================================================
            m_niTrayIcon.Icon = m_iaAnimation.AnimationList(m_intIconPhase)
          Catch
          End Try
        End Sub, Nothing)
  End Sub

  Private Sub m_amMessenger_ReaderStatusUpdated(sender As Object, e As ReaderStatusEventArgs) Handles m_amMessenger.ReaderStatusUpdated
    ' May run on the messenger's thread, so it only stores the status and leaves the UI work to
    ' the posted callback.
    m_rsReaderStatus = e.ReaderStatus
    UpdateTrayIcon()
  End Sub

  Private Sub m_amMessenger_ScanParamsChanged(sender As Object, e As EventArgs) Handles m_amMessenger.ScanParamsChanged
    ' Only affects the Scanning case, where it picks between the normal and pause animations.
    m_blnOutputEnabled = Settings.EnableScanner
    UpdateTrayIcon()
  End Sub

  Private Sub m_niTrayIcon_DoubleClick(sender As Object, e As EventArgs) Handles m_niTrayIcon.DoubleClick
    RaiseEvent SettingsClicked(Me, EventArgs.Empty)
  End Sub

  Private Sub m_mnuSettings_Click(sender As Object, e As EventArgs) Handles m_mnuSettings.Click
    RaiseEvent SettingsClicked(Me, EventArgs.Empty)
  End Sub

  Private Sub m_mnuMonitor_Click(sender As Object, e As EventArgs) Handles m_mnuMonitor.Click
    ' Toggled before raising, so the event argument carries the new state.
    m_mnuMonitor.Checked = Not m_mnuMonitor.Checked
    RaiseEvent MonitorClicked(Me, New BooleanEventArgs(m_mnuMonitor.Checked))
  End Sub

  Private Sub m_mnuAbout_Click(sender As Object, e As EventArgs) Handles m_mnuAbout.Click
    RaiseEvent AboutClicked(Me, EventArgs.Empty)
  End Sub

  Private Sub m_mnuExit_Click(sender As Object, e As EventArgs) Handles m_mnuExit.Click
    RaiseEvent ExitClicked(Me, EventArgs.Empty)
  End Sub

  Private Sub m_niTrayIcon_BalloonTipClicked(sender As Object, e As EventArgs) Handles m_niTrayIcon.BalloonTipClicked
    RaiseEvent BalloonClicked(Me, EventArgs.Empty)
  End Sub

  '=========================================================================
  ' Set the icon appropriately
  '=========================================================================
  Private Sub UpdateTrayIcon()
    m_scContext.Post(
        Sub()
          Try
            ' Only Scanning leaves the error animation. For example, Scanning with output enabled
            ' gives AnimNormal and a steady icon, Scanning with output disabled gives AnimPause,
            ' and every other status, including unknown values, gives AnimErrored.
            Select Case m_rsReaderStatus
              Case ReaderStatusEnum.Idle
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Idle"
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.Connecting
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Connecting..."
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.LoggingIn
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Logging In..."
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.Scanning
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Scanning"
                SetAnimation(If(m_blnOutputEnabled, IconAnimation.AnimNormal, IconAnimation.AnimPause))
              Case ReaderStatusEnum.Disconnecting
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Disconnecting..."
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.FailedToConnect
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Failed to Connect"
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.InvalidCredentials
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Invalid Credentials"
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.GeneralError
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Error"
                SetAnimation(IconAnimation.AnimErrored)
              Case ReaderStatusEnum.ConfigurationRequired
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - Configuration Required"
                SetAnimation(IconAnimation.AnimErrored)
              Case Else
                m_niTrayIcon.Text = TRAY_ICON_TEXT & " - State Unknown"
                SetAnimation(IconAnimation.AnimErrored)
            End Select
          Catch
          End Try
        End Sub, Nothing)
  End Sub

  '=========================================================================
  ' Tidy up on the way out...
  '=========================================================================
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not m_blnDisposed Then
      If disposing Then
        ' The timer is disposed first so no further frame changes are posted.
        If (m_tAnimTimer IsNot Nothing) Then
          m_tAnimTimer.Dispose()
          m_tAnimTimer = Nothing
        End If

        If (m_niTrayIcon IsNot Nothing) Then
          ' Hidden before disposal so the icon leaves the notification area.
          m_niTrayIcon.Visible = False
          ' Iterates backwards so RemoveAt does not shift the indices still to be visited.
          For i As Integer = m_niTrayIcon.ContextMenuStrip.Items.Count - 1 To 0 Step -1
            Dim o As ToolStripItem = m_niTrayIcon.ContextMenuStrip.Items(i)
            m_niTrayIcon.ContextMenuStrip.Items.RemoveAt(i)
            o.Dispose()
          Next
          m_niTrayIcon.Dispose()
          m_niTrayIcon = Nothing
        End If
      End If
    End If
    ' Set even when disposing is False, so any later call does nothing.
    m_blnDisposed = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub
End Class
