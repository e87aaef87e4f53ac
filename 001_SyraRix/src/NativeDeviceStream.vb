Imports Microsoft.Win32.SafeHandles
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class NativeDeviceStream
    Inherits Stream

    Protected m_blnUseOverlapped As Boolean 'Whether overlapped I/O should be used
    Protected m_sfhHandle As SafeFileHandle 'The native HID device handle
    Protected m_oOverlapRead As Native.OVERLAPPED ' The event object
    Protected m_oOverlapWrite As Native.OVERLAPPED ' The event object
    Protected m_mreEventRead As ManualResetEvent ' A read event we can wait on
    Protected m_mreEventWrite As ManualResetEvent ' A write event we can wait on

    Private m_sfhThreadHandle As SafeFileHandle ' The handle to our calling thread

    Private m_blnDisposed As Boolean ' Have we been disposed of?
    Public Overrides ReadOnly Property CanRead() As Boolean
        Get
            Return m_sfhHandle IsNot Nothing AndAlso Not m_sfhHandle.IsClosed AndAlso Not m_sfhHandle.IsInvalid
        End Get
    End Property

    Private _CanSeek As Boolean = False
    Public Overrides ReadOnly Property CanSeek() As Boolean
        Get
            Return _CanSeek
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite() As Boolean
        Get
            Return m_sfhHandle IsNot Nothing AndAlso Not m_sfhHandle.IsClosed AndAlso Not m_sfhHandle.IsInvalid
        End Get
    End Property

    Public Overrides ReadOnly Property Length() As Long
        Get
            Throw New NotSupportedException("NativeDeviceStream is not seekable")
        End Get
    End Property

    Public Overrides Property Position() As Long
        Get
            Throw New NotSupportedException("NativeDeviceStream is not seekable")
        End Get
        Set(ByVal value As Long)
            Throw New NotSupportedException("NativeDeviceStream is not seekable")
        End Set
    End Property

    Public Sub New(Optional ByVal blnUseOverlapped As Boolean = True)
        m_blnUseOverlapped = blnUseOverlapped
    End Sub


    Public Sub Open(ByVal strDevice As String)
        ' The two flag values differ only by &H40000000. Share mode 0 opens the device
        ' exclusively, so a second Open of the same path fails while this handle is open.
        If m_blnUseOverlapped Then ' In overlapped mode we create the file and request overlapped mode
            m_sfhHandle = Native.CreateFileW(strDevice, Native.FileAccess.GENERIC_READ Or Native.FileAccess.GENERIC_WRITE, 0, IntPtr.Zero, FileMode.Open, &H60000000, IntPtr.Zero)
        Else
            m_sfhHandle = Native.CreateFileW(strDevice, Native.FileAccess.GENERIC_READ Or Native.FileAccess.GENERIC_WRITE, 0, IntPtr.Zero, FileMode.Open, &H20000000, IntPtr.Zero)
        End If
        ' The error code is captured straight after CreateFileW, before Dispose or any other
        ' call can overwrite it.
        Dim intError As Integer = Marshal.GetLastWin32Error()
        If m_sfhHandle.IsInvalid Then
            ' The invalid handle is released and cleared so that a later Close finds nothing
            ' to cancel or close.
            m_sfhHandle.Dispose()
            m_sfhHandle = Nothing

            Throw New Win32Exception(intError)
        End If

        ' The events exist only in overlapped mode. The blocking paths never touch them.
        If m_blnUseOverlapped Then ' In overlapped mode we need to setup the event and overlap objects
            m_mreEventRead = New ManualResetEvent(False)
            m_oOverlapRead = New Native.OVERLAPPED
            m_oOverlapRead.hEvent = m_mreEventRead.SafeWaitHandle

            m_mreEventWrite = New ManualResetEvent(False)
            m_oOverlapWrite = New Native.OVERLAPPED
            m_oOverlapWrite.hEvent = m_mreEventWrite.SafeWaitHandle
        End If
    End Sub

    Public Overrides Function Seek(ByVal offset As Long, ByVal origin As System.IO.SeekOrigin) As Long
        Throw New NotSupportedException("NativeDeviceStream is not seekable")
    End Function

    Public Overrides Sub SetLength(ByVal value As Long)
        Throw New NotSupportedException("NativeDeviceStream is not seekable")
    End Sub

    Public Overrides Function Read(ByVal abytBuffer() As Byte, ByVal intOffset As Integer, ByVal intLength As Integer) As Integer
        Return Read(abytBuffer, intOffset, intLength, -1)
    End Function

    Public Overloads Function Read(ByVal abytBuffer() As Byte, ByVal intOffset As Integer, ByVal intLength As Integer, ByVal intTimeoutMs As Integer) As Integer
        Dim gchBuffer As GCHandle = GCHandle.Alloc(abytBuffer, GCHandleType.Pinned) ' We must pin the buffer to prevent it moving
        Try
            If m_blnUseOverlapped Then
                ' A manual-reset event stays signalled after the previous operation. Without
                ' this reset, WaitOne would return at once for the new read.
                m_mreEventRead.Reset() ' Reset the event before starting the operation
                Dim intRet As Integer
                If Not Native.ReadFile(m_sfhHandle, gchBuffer.AddrOfPinnedObject + intOffset, intLength, intRet, m_oOverlapRead) Then
                    Dim intError As Integer = Marshal.GetLastWin32Error
                    Select Case intError
                        Case 6   ' ERROR_INVALID_HANDLE
                            m_sfhHandle.SetHandleAsInvalid()
                            Throw New Win32Exception(intError)

                        Case 997   ' ERROR_IO_PENDING
                            ' A timeout of -1 waits without limit, which is what the
                            ' three-argument Read passes.
                            If m_mreEventRead.WaitOne(intTimeoutMs) Then
                                ' The event is already signalled here, so waiting inside
                                ' GetOverlappedResult returns promptly with the byte count.
                                If Native.GetOverlappedResult(m_sfhHandle, m_oOverlapRead, intRet, True) Then ' Get the result
                                    Return intRet
                                End If
                                intError = Marshal.GetLastWin32Error()
                                Throw New Win32Exception(intError)

                            Else ' Timeout
                                ' A timed-out read returns 0 bytes rather than throwing,
                                ' unlike Write, which throws TimeoutException.
                                Native.CancelIoEx(m_sfhHandle, m_oOverlapRead) ' Cancel the read operation
                                ' The cancelled read owns the pinned buffer until it ends, so its end
                                ' is waited for; a read that completed first returns its bytes.
                                If Native.GetOverlappedResult(m_sfhHandle, m_oOverlapRead, intRet, True) Then Return intRet
                                Return 0
                            End If
                        Case Else ' Any other error is an exception
                            Throw New Win32Exception(intError)
                    End Select
                End If

                ' The operation completed synchronously
                Return intRet
            Else ' Non-overlapped, simple blocking read
                ' GetCurrentThread yields a pseudo-handle that means "current thread" to
                ' whoever uses it. A duplicated real handle lets Close, on another thread,
                ' target this blocked thread with CancelSynchronousIo.
                m_sfhThreadHandle = GetThreadHandle()
                Dim intRet As Integer
                ' In blocking mode this will complete when data is available
                If Not Native.ReadFile(m_sfhHandle, gchBuffer.AddrOfPinnedObject + intOffset, intLength, intRet, IntPtr.Zero) Then
                    Dim intError As Integer = Marshal.GetLastWin32Error()
                    ' The thread handle is dropped on both the failure and success paths, so
                    ' Close only sees it while a blocking read is in progress.
                    m_sfhThreadHandle.Close()
                    m_sfhThreadHandle.Dispose()
                    m_sfhThreadHandle = Nothing
                    If intError = 6 Then ' ERROR_INVALID_HANDLE
                        m_sfhHandle.SetHandleAsInvalid()
                        Throw New Win32Exception(intError)
                    Else
                        Throw New Win32Exception(intError)
                    End If
                End If
                m_sfhThreadHandle.Close()
                m_sfhThreadHandle.Dispose()
                m_sfhThreadHandle = Nothing

                Return intRet
            End If
        Finally
            ' Runs after every Return as well, so the buffer is unpinned on all exits.
            gchBuffer.Free() ' Release the pinning of the buffer
        End Try
    End Function

    Private Function GetThreadHandle() As SafeFileHandle
        ' ownsHandle is True, so closing this SafeFileHandle closes the duplicated thread
        ' handle.
        Dim sfhThreadHandle As New SafeFileHandle(IntPtr.Zero, True)
        If Not Native.DuplicateHandle(Native.GetCurrentProcess, Native.GetCurrentThread, Native.GetCurrentProcess, _
           sfhThreadHandle, 0, False, 2) Then ' DUPLICATE_SAME_ACCESS
            Throw New Win32Exception(Marshal.GetLastWin32Error)
        End If
        Return sfhThreadHandle
    End Function

    Public Overrides Sub Write(ByVal abytBuffer() As Byte, ByVal intOffset As Integer, ByVal intLength As Integer)
        Write(abytBuffer, intOffset, intLength, -1)
    End Sub

    Public Overloads Sub Write(ByVal abytBuffer() As Byte, ByVal intOffset As Integer, ByVal intLength As Integer, ByVal intTimeoutMs As Integer)
        Dim gchBuffer As GCHandle = GCHandle.Alloc(abytBuffer, GCHandleType.Pinned) ' We must pin the buffer to prevent it moving
        Try
            Dim intTotalWritten As Integer = 0
            ' Loops until every byte is sent, and each call resumes after the bytes already
            ' written. For example, a 64-byte write that sends 40 bytes first makes a second
            ' call at intOffset + 40 for the remaining 24. With intLength 0 no call is made.
            While intTotalWritten < intLength
                If m_blnUseOverlapped Then
                    m_mreEventWrite.Reset() ' Reset the event before starting the operation
                    Dim intNumSent As Integer
                    If Not Native.WriteFile(m_sfhHandle, gchBuffer.AddrOfPinnedObject + intOffset + intTotalWritten, intLength - intTotalWritten, intNumSent, m_oOverlapWrite) Then
                        Dim intError As Integer = Marshal.GetLastWin32Error
                        Select Case intError
                            Case 6   ' ERROR_INVALID_HANDLE
                                m_sfhHandle.SetHandleAsInvalid()
                                ' On this path an invalid handle surfaces as IOException, with
                                ' the code in the message.
                                Throw New IOException(String.Format("Operation failed. hResult = {0}", intError))

                            Case 997   ' ERROR_IO_PENDING
                                If m_mreEventWrite.WaitOne(intTimeoutMs) Then
                                    If Native.GetOverlappedResult(m_sfhHandle, m_oOverlapWrite, intNumSent, True) Then ' Get the result
                                        intTotalWritten += intNumSent
                                        ' Continue skips the synchronous-completion addition
                                        ' below; otherwise the bytes would be counted twice.
                                        Continue While
                                    End If
                                    intError = Marshal.GetLastWin32Error()
                                    Throw New Win32Exception(intError)
                                Else ' Timeout
                                    Native.CancelIoEx(m_sfhHandle, m_oOverlapWrite) ' Cancel the write operation
                                    ' The cancelled write reads the pinned buffer until it ends, so
                                    ' its end is waited for; a write that completed first counts.
                                    If Native.GetOverlappedResult(m_sfhHandle, m_oOverlapWrite, intNumSent, True) Then
                                        intTotalWritten += intNumSent
                                        Continue While
                                    End If
                                    ' Bytes written by earlier loop passes are not reported
                                    ' when the timeout is thrown.
                                    Throw New TimeoutException("Timed out writing to device")
                                End If
                            Case Else
                                Throw New Win32Exception(intError)
                        End Select
                    End If
                    ' The operation completed synchronously
                    intTotalWritten += intNumSent

                Else ' Non-overlapped, simple blocking write
                    Dim intNumSent As Integer
                    ' In blocking mode this will complete when the data is written
                    If Not Native.WriteFile(m_sfhHandle, gchBuffer.AddrOfPinnedObject + intOffset + intTotalWritten, intLength - intTotalWritten, intNumSent, IntPtr.Zero) Then
                        Dim intError As Integer = Marshal.GetLastWin32Error
                        If intError = 6 Then ' ERROR_INVALID_HANDLE
                            m_sfhHandle.SetHandleAsInvalid()
                            Throw New Win32Exception(intError)
                        Else
                            Throw New Win32Exception(intError)
                        End If
                    End If
                    intTotalWritten += intNumSent

                End If
            End While
        Finally
            gchBuffer.Free() ' Release the pinning of the buffer 
        End Try
    End Sub

    Public Overrides Sub Flush()
    End Sub
    Public Overrides Sub Close()
        If m_sfhHandle IsNot Nothing Then
            ' Pending I/O is cancelled before the handle is closed, so a reader blocked on
            ' another thread is released.
            If Not m_sfhHandle.IsClosed Then ' First we need to cancel the read pending
                If m_blnUseOverlapped Then
                    ' Only the read is cancelled in overlapped mode. A pending write is left
                    ' as it is.
                    Native.CancelIoEx(m_sfhHandle, m_oOverlapRead)
                Else     ' In synchronous mode, we instead call CancelSynchronousIo from some tread to cancel the read
                    ' Read once, since the reading thread clears the field when its read ends.
                    Dim sfhThreadHandle As SafeFileHandle = m_sfhThreadHandle
                    If sfhThreadHandle IsNot Nothing AndAlso Not sfhThreadHandle.IsClosed AndAlso Not sfhThreadHandle.IsInvalid Then
                        ' m_sfhThreadHandle is set only while a blocking Read is running, so
                        ' this only fires while a read is in progress.
                        Native.CancelSynchronousIo(sfhThreadHandle.DangerousGetHandle)
                    End If

                End If
                m_sfhHandle.Close()
            End If
            m_sfhHandle.Dispose()
            ' Clearing the field makes a repeated Close skip the handle entirely.
            m_sfhHandle = Nothing
        End If

        If m_mreEventRead IsNot Nothing Then
            m_mreEventRead.Dispose()
            m_mreEventRead = Nothing
        End If
        If m_mreEventWrite IsNot Nothing Then
            m_mreEventWrite.Dispose()
            m_mreEventWrite = Nothing
        End If

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag keeps Close from running twice through Dispose. Close itself also tolerates
        ' fields that are already Nothing.
        If Not m_blnDisposed Then
            If disposing Then
                Me.Close()
            End If
            m_blnDisposed = True
        End If
    End Sub

End Class
