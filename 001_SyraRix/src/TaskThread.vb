''' <summary>
''' Runs one background worker thread that takes queued items in FIFO order and raises
''' RequestTaskRun once per item, so subscribers do the work off the caller's thread. EnqueueTask
''' adds an item under the queue lock and signals the worker. The worker takes one item at a time
''' under the same lock and raises the event outside it, so producers are not blocked while a
''' handler runs. Dispose signals exit, blocks until the worker reports it has left, then releases
''' the wait handles.
''' </summary>
Public Class TaskThread(Of T)
  Implements IDisposable

  '=========================================================================
  ' We run the thread that we queue objects on to for processing
  '=========================================================================
  Public Event RequestTaskRun As EventHandler(Of RequestTaskRunEventArgs(Of T))

  ''' <summary>
  ''' Shared by callers and the worker thread, and also used as the lock object for every access to
  ''' it.
  ''' </summary>
  Private m_qTaskQueue As New Queue(Of T)
  ''' <summary>
  ''' Auto-reset, so several enqueues before the worker wakes collapse into one signal; the worker
  ''' therefore drains the whole queue on each wake-up.
  ''' </summary>
  Private m_areTaskReady As New Threading.AutoResetEvent(False)
  Private m_mreExitThread As New Threading.ManualResetEvent(False)
  Private m_mreThreadExited As New Threading.ManualResetEvent(False)
  Private m_tThread As New Threading.Thread(AddressOf ProcessorThread)
  Private m_blnDisposed As Boolean

  Public Sub New(Optional strName As String = Nothing)
    m_tThread.Name = If(strName, "TriggeredThread")
    ' Background, so the thread does not keep the process alive if Dispose is never called.
    m_tThread.IsBackground = True
    m_tThread.Start()
  End Sub

  Public Sub EnqueueTask(tData As T)
    SyncLock m_qTaskQueue
      m_qTaskQueue.Enqueue(tData)
      m_areTaskReady.Set()
    End SyncLock
  End Sub

  ''' <summary>
  ''' The ready event is left as it is; if it was set, the worker wakes, finds the queue empty and
  ''' goes back to waiting.
  ''' </summary>
  Public Sub ClearQueue()
    SyncLock m_qTaskQueue
      m_qTaskQueue.Clear()
    End SyncLock
  End Sub

  Private Sub ProcessorThread()
    Try
      Dim intWaitIndex As Integer
      Dim tTask As T

      Do
        Try
          ' WaitAny returns the lowest signalled index, so when exit and ready are both set, exit
          ' (0) wins.
          intWaitIndex = Threading.WaitHandle.WaitAny({m_mreExitThread, m_areTaskReady})
          If (intWaitIndex = 1) Then
            ' Checks for exit after each item, so Dispose waits for at most the running handler,
            ' and any remaining items stay queued.
            Do
              Dim blnTaskAvailable As Boolean = False
              SyncLock m_qTaskQueue
                If (m_qTaskQueue.Count > 0) Then
                  tTask = m_qTaskQueue.Dequeue
                  blnTaskAvailable = True
                End If
              End SyncLock
              If Not blnTaskAvailable Then
                Exit Do
              End If

              ' Handler exceptions are swallowed so one failing item does not end the worker
              ' thread.
              Try
                RaiseEvent RequestTaskRun(Me, New RequestTaskRunEventArgs(Of T)(tTask))
              Catch
                ' Nothing much we can do, and in release this can kill the application.
              End Try
            Loop Until m_mreExitThread.WaitOne(0)
          ElseIf (intWaitIndex = 0) Then
            Exit Do
          End If
        Catch
          ' we believe that some form of exception is being caught when this thread is exiting. We just allow it to go on
        End Try
      Loop
    Catch

    Finally
      ' Runs on every exit path, so the WaitOne in Dispose can return.
      m_mreThreadExited.Set()
    End Try
  End Sub

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not m_blnDisposed Then
      If disposing Then
        If (m_tThread IsNot Nothing) Then
          m_mreExitThread.Set()
          ' Waits with no timeout, including for any handler that is still running.
          m_mreThreadExited.WaitOne()
        End If

        If (m_areTaskReady IsNot Nothing) Then
          m_areTaskReady.Dispose()
          m_areTaskReady = Nothing
        End If

        If (m_mreExitThread IsNot Nothing) Then
          m_mreExitThread.Dispose()
          m_mreExitThread = Nothing
        End If

        If (m_mreThreadExited IsNot Nothing) Then
          m_mreThreadExited.Dispose()
          m_mreThreadExited = Nothing
        End If
      End If

      m_blnDisposed = True
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
End Class
