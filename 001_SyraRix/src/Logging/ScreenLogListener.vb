Imports System.Windows.Forms

Namespace Global.Valtatia.Logging
    ''' <summary>
    ''' A list that shows log entries as they are logged, from any thread, newest first. It
    ''' registers itself when created and keeps the newest MAX_LINES lines. The newest line stays
    ''' in view at the top, like the newest tag in the monitor's tag list.
    ''' </summary>
    Public Class ScreenLogListener
        Inherits ListBox
        Implements ILogListener

        Private Const MAX_LINES As Integer = 500

        Private ReadOnly m_qPending As New Queue(Of String)

        Public Sub New()
            Me.IntegralHeight = False
            Me.HorizontalScrollbar = True
            Log.AddListener(Me)
        End Sub

        Public ReadOnly Property MinLogLevel As LogLevel Implements ILogListener.MinLogLevel
            Get
                Return LogLevel.Debug
            End Get
        End Property

        Public Sub WriteLog(leEntry As LogEntry) Implements ILogListener.WriteLog
            Dim strLine As String = String.Format("{0:HH:mm:ss.fff} {1,-7} {2}{3}{4}", leEntry.Timestamp, leEntry.Level, If(leEntry.Tag Is Nothing, "", leEntry.Tag & ": "), leEntry.Text, If(leEntry.Exception Is Nothing, "", " (" & leEntry.Exception.Message & ")"))

            SyncLock m_qPending
                m_qPending.Enqueue(strLine)
                If m_qPending.Count > MAX_LINES Then m_qPending.Dequeue()
            End SyncLock

            If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf ShowPending))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            ShowPending()
        End Sub

        Private Sub ShowPending()
            Dim astrLines() As String

            SyncLock m_qPending
                astrLines = m_qPending.ToArray()
                m_qPending.Clear()
            End SyncLock

            If astrLines.Length = 0 Then Return

            Me.BeginUpdate()
            For Each strLine As String In astrLines
                Me.Items.Insert(0, strLine)
            Next
            Do While Me.Items.Count > MAX_LINES
                Me.Items.RemoveAt(MAX_LINES)
            Loop
            Me.EndUpdate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Log.RemoveListener(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
