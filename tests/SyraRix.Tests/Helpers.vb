

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A stand-in device (stubs/Devices) or another helper program, run for one test.
''' </summary>
Public Class DeviceProcess
    Implements IDisposable

    Private ReadOnly m_pProcess As Process
    Private ReadOnly m_lstOutput As New List(Of String)

    Public Sub New(strFile As String, strArguments As String, Optional strWaitFor As String = "READY")
        Dim psiStart As New ProcessStartInfo(strFile, strArguments) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        m_pProcess = Process.Start(psiStart)
        AddHandler m_pProcess.OutputDataReceived, AddressOf OnOutput
        AddHandler m_pProcess.ErrorDataReceived, AddressOf OnOutput
        m_pProcess.BeginOutputReadLine()
        m_pProcess.BeginErrorReadLine()
        If strWaitFor IsNot Nothing Then Assert.True(WaitForOutput(strWaitFor), "no " & strWaitFor & " from " & strArguments & ": " & String.Join("; ", Output))
    End Sub

    Private Sub OnOutput(sender As Object, e As DataReceivedEventArgs)
        If e.Data Is Nothing Then Return
        SyncLock m_lstOutput
            m_lstOutput.Add(e.Data)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts a device stand-in: Devices.exe with the given arguments.
    ''' </summary>
    Public Shared Function Device(strArguments As String) As DeviceProcess
        Return New DeviceProcess("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Devices.exe") & " " & strArguments)
    End Function

    Public ReadOnly Property Output As String()
        Get
            SyncLock m_lstOutput
                Return m_lstOutput.ToArray()
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property HasExited As Boolean
        Get
            Return m_pProcess.HasExited
        End Get
    End Property

    Public Function WaitForOutput(strText As String, Optional intTimeoutMs As Integer = 15000) As Boolean
        Return WaitUntil(Function() Output.Any(Function(l) l.Contains(strText)), intTimeoutMs)
    End Function

    Public Sub SendLine(strLine As String)
        m_pProcess.StandardInput.WriteLine(strLine)
        m_pProcess.StandardInput.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not m_pProcess.HasExited Then m_pProcess.Kill()
            m_pProcess.WaitForExit(5000)
        Catch
        End Try
    End Sub

    Public Shared Function WaitUntil(fCondition As Func(Of Boolean), Optional intTimeoutMs As Integer = 15000) As Boolean
        Dim swWatch As Stopwatch = Stopwatch.StartNew()
        Do Until fCondition()
            If swWatch.ElapsedMilliseconds > intTimeoutMs Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' A free TCP port on 127.0.0.1.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim tlListener As New TcpListener(IPAddress.Loopback, 0)
        tlListener.Start()
        Dim intPort As Integer = CType(tlListener.LocalEndpoint, IPEndPoint).Port
        tlListener.Stop()
        Return intPort
    End Function
End Class

''' <summary>
''' A serial line between two programs: a pty pair from socat, linked at two paths.
''' </summary>
Public Class SerialPair
    Implements IDisposable

    Public ReadOnly Property PortA As String
    Public ReadOnly Property PortB As String
    Private ReadOnly m_dpSocat As DeviceProcess

    Public Sub New()
        Dim strBase As String = Path.Combine(Path.GetTempPath(), "syrarix-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        PortA = strBase & "-a"
        PortB = strBase & "-b"
        m_dpSocat = New DeviceProcess("socat", String.Format("-d -d pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", PortA, PortB), "starting data transfer loop")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_dpSocat.Dispose()
    End Sub
End Class

''' <summary>
''' Records what an ApplicationMessenger raises, from any thread.
''' </summary>
Public Class MessengerRecorder
    Implements IDisposable

    Public WithEvents Messenger As New ApplicationMessenger()
    Public ReadOnly Scans As New List(Of Byte())
    Public ReadOnly Events As New List(Of String)
    Public ReadOnly Statuses As New List(Of ReaderStatusEnum)
    Public LastTagList As Tag() = {}

    Private Sub OnTagScanned(sender As Object, e As TagScannedEventArgs) Handles Messenger.TagScanned
        SyncLock Scans
            Scans.Add(e.TagID)
        End SyncLock
    End Sub

    Private Sub OnTagListUpdated(sender As Object, e As TagListUpdatedEventArgs) Handles Messenger.TagListUpdated
        LastTagList = e.Tags
    End Sub

    Private Sub OnStatus(sender As Object, e As ReaderStatusEventArgs) Handles Messenger.ReaderStatusUpdated
        SyncLock Statuses
            Statuses.Add(e.ReaderStatus)
        End SyncLock
    End Sub

    Private Sub OnConnectionSettingsChanged(sender As Object, e As EventArgs) Handles Messenger.ConnectionSettingsChanged
        SyncLock Events : Events.Add("ConnectionSettingsChanged") : End SyncLock
    End Sub

    Private Sub OnScanParamsChanged(sender As Object, e As EventArgs) Handles Messenger.ScanParamsChanged
        SyncLock Events : Events.Add("ScanParamsChanged") : End SyncLock
    End Sub

    Private Sub OnOutputFormatSettingsChanged(sender As Object, e As EventArgs) Handles Messenger.OutputFormatSettingsChanged
        SyncLock Events : Events.Add("OutputFormatSettingsChanged") : End SyncLock
    End Sub

    Private Sub OnKeyboardOutputSettingsChanged(sender As Object, e As EventArgs) Handles Messenger.KeyboardOutputSettingsChanged
        SyncLock Events : Events.Add("KeyboardOutputSettingsChanged") : End SyncLock
    End Sub

    Private Sub OnAdvantexSettingsChanged(sender As Object, e As EventArgs) Handles Messenger.AdvantexSettingsChanged
        SyncLock Events : Events.Add("AdvantexSettingsChanged") : End SyncLock
    End Sub

    Private Sub OnFileOutputSettingsChanged(sender As Object, e As EventArgs) Handles Messenger.FileOutputSettingsChanged
        SyncLock Events : Events.Add("FileOutputSettingsChanged") : End SyncLock
    End Sub

    Private Sub OnHotKeyChanged(sender As Object, e As EventArgs) Handles Messenger.HotKeyChanged
        SyncLock Events : Events.Add("HotKeyChanged") : End SyncLock
    End Sub

    Public Function ScanCount(strHex As String) As Integer
        SyncLock Scans
            Return Scans.Where(Function(s) BytesToHexString(s) = strHex).Count()
        End SyncLock
    End Function

    Public Function HasStatus(rseStatus As ReaderStatusEnum) As Boolean
        SyncLock Statuses
            Return Statuses.Contains(rseStatus)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Messenger.Dispose()
    End Sub
End Class

''' <summary>
''' A thread with a Windows Forms message loop, for the parts that need one.
''' </summary>
Public Class UiThread
    Implements IDisposable

    Private m_fForm As Form
    Private ReadOnly m_acContext As New ApplicationContext()
    Private ReadOnly m_tThread As Thread

    Public Sub New()
        Dim mreReady As New ManualResetEvent(False)
        m_tThread = New Thread(
            Sub()
                m_fForm = New Form()
                Dim hwndForce As IntPtr = m_fForm.Handle
                mreReady.Set()
                Application.Run(m_acContext)
            End Sub) With {.IsBackground = True}
        m_tThread.SetApartmentState(ApartmentState.STA)
        m_tThread.Start()
        mreReady.WaitOne()
    End Sub

    Public Function Invoke(Of T)(fWork As Func(Of T)) As T
        Return DirectCast(m_fForm.Invoke(fWork), T)
    End Function

    ''' <summary>
    ''' Starts the work without waiting, for work that opens a modal dialog.
    ''' </summary>
    Public Function Begin(Of T)(fWork As Func(Of T)) As IAsyncResult
        Return m_fForm.BeginInvoke(fWork)
    End Function

    Public Function [End](Of T)(arResult As IAsyncResult) As T
        Return DirectCast(m_fForm.EndInvoke(arResult), T)
    End Function

    Public Sub Run(aWork As Action)
        m_fForm.Invoke(aWork)
    End Sub

    ''' <summary>
    ''' Ends the loop and waits for the thread: under Mono, a UI thread left in its loop reads the
    ''' X events that another one may wait for. Mono sends ExitThread's quit message to the thread
    ''' of the loop's main form (without one, to the first UI thread), so the hidden form becomes
    ''' the main form first.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_fForm.BeginInvoke(New MethodInvoker(
            Sub()
                m_acContext.MainForm = m_fForm
                Application.ExitThread()
            End Sub))
        m_tThread.Join(10000)
    End Sub
End Class

''' <summary>
''' Runs xdotool on the test display.
''' </summary>
Public Module XDo
    Public Sub Run(strArguments As String)
        Using pXdotool = Process.Start(New ProcessStartInfo("xdotool", strArguments) With {.UseShellExecute = False})
            pXdotool.WaitForExit(5000)
        End Using
    End Sub
End Module

''' <summary>
''' The base of the test classes whose tests write the program's settings files: each of their
''' tests leaves settings.xml and settings_backup.xml as it found them, putting back the files
''' that were there and removing the ones that were not.
''' </summary>
Public MustInherit Class SettingsFilesKept
    Implements IDisposable

    Private ReadOnly m_dicFiles As New Dictionary(Of String, Byte())

    Protected Sub New()
        For Each strName As String In {"settings.xml", "settings_backup.xml"}
            Dim strFile As String = Path.Combine(clsSettings.AppDataPath, strName)
            m_dicFiles(strFile) = If(File.Exists(strFile), File.ReadAllBytes(strFile), Nothing)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kvpFile As KeyValuePair(Of String, Byte()) In m_dicFiles
            If kvpFile.Value IsNot Nothing Then
                File.WriteAllBytes(kvpFile.Key, kvpFile.Value)
            ElseIf File.Exists(kvpFile.Key) Then
                File.Delete(kvpFile.Key)
            End If
        Next
    End Sub
End Class
