''' <summary>
''' Presents a visual list of all visible tags.
''' </summary>
''' <remarks>The thread demand required to utilize a USB serial device precludes using a form with this
''' library for a visual tag monitor. As a result form management and updates are handled by a UI thread
''' that is created and managed by this class.</remarks>
Public Class TagMonitor : Implements IDisposable
    ''' <summary>
    ''' Reader events arrive on the reader's thread and are forwarded to the monitor thread.
    ''' </summary>
    Private WithEvents m_rReader As Reader
    Private m_fMonitor As frmMonitor
    Private m_blnVisible As Boolean
    Private m_tThread As Threading.Thread

    ''' <summary>
    ''' Enables or disables display of the Tag List Monitor.
    ''' </summary>
    ''' <value>True to display the monitor, False to hide it.</value>
    ''' <returns>True if the monitor is displayed, False otherwise.</returns>
    Public Property Visible() As Boolean
        Get
            Return Me.m_blnVisible
        End Get
        Set(ByVal blnVisible As Boolean)
            'Check for change in state.
            If blnVisible <> Me.m_blnVisible Then
                ' The field changes even when no form exists yet; the monitor thread applies it once
                ' it has made the form. The form itself is only updated on its own thread.
                Me.m_blnVisible = blnVisible
                Try
                    ' Use Try/Catch to allow invoking even if form window is hidden (exiting)
                    If Me.m_fMonitor IsNot Nothing Then Me.m_fMonitor.BeginInvoke(Sub() Me.m_fMonitor.Visible = blnVisible)
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Creates an instance of a TagMonitor and initializes it to the supplied reader.
    ''' </summary>
    ''' <param name="rReader">Reader the monitor will display tags for.</param>
    ''' <remarks>The State property is initialized to the state of the supplied Reader object.</remarks>
    Public Sub New(ByVal rReader As Reader)
        Me.m_rReader = rReader

        Me.m_tThread = New Threading.Thread(AddressOf MonitorThread)
        Me.m_tThread.Name = "Monitor Thread"
        ' Windows Forms requires an STA thread. This is a foreground thread, so the process stays
        ' alive until the message loop exits.
        Me.m_tThread.SetApartmentState(Threading.ApartmentState.STA)
        Me.m_tThread.Start()
    End Sub


    ''' <summary>
    ''' BeginInvoke queues the update without blocking the reader.
    ''' </summary>
    Private Sub m_rReader_TagListUpdated(ByVal sender As Object, ByVal e As TagListUpdatedEventArgs) Handles m_rReader.TagListUpdated
        ' Sync changes to a UI thread (the Tag Monitor thread)
        If Me.m_fMonitor IsNot Nothing Then Me.m_fMonitor.BeginInvoke(Sub() Me.m_fMonitor.UpdateTagList(e.Tags))
    End Sub

    Private Sub MonitorThread()
        Try
            ' Create form instance
            Me.m_fMonitor = New frmMonitor
            ' Reading Handle creates the window now, so BeginInvoke from other threads works
            ' before the form is ever shown.
            Dim hwndForceHandle = Me.m_fMonitor.Handle
            ' A Visible set before the form existed is applied now.
            Me.m_fMonitor.Visible = Me.m_blnVisible

            ' Run form instance in Monitor Thread, unless Dispose came before the form did and so
            ' posted no exit.
            If Not Me.m_blnDisposed Then Application.Run()

            ' Cleanup
            Me.m_fMonitor.Dispose()
            Me.m_fMonitor = Nothing
        Catch ex As Exception

        End Try
    End Sub

#Region "IDisposable Support"
    ' IDisposable
    Private m_blnDisposed As Boolean = False
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            ' The flag is set first, so repeated calls do nothing.
            Me.m_blnDisposed = True
            If disposing Then
                ' Can't just dispose the form, as it is running in a different
                ' thread, so instead dispose the reference to the reader, 
                ' and allow the form handler to clean up the monitor in it's
                ' own thread
                Me.m_rReader = Nothing
                ' Application.ExitThread only ends the calling thread's loop, so it is posted to
                ' the form's thread.
                If Me.m_fMonitor IsNot Nothing Then Me.m_fMonitor.BeginInvoke(Sub() Application.ExitThread())
            End If
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region

End Class
