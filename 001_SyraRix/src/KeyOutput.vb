' Types queued text into whichever window has focus by synthesizing keyboard events through
' SendInput. Send may be called from any thread: it puts the string on a queue and signals a
' background thread that the constructor starts. That thread takes strings off the queue one at a
' time and turns each into key-down/key-up INPUT records with CompileInputList and its helpers.
' OutputEventList then plays the records out with the configured delays. The lock on the instance
' guards the two delay settings and the lock on the queue guards the queue; Dispose signals the
' exit event and blocks until the thread reports it has finished before closing the wait handles.
Imports System.Windows.Forms
Public Class KeyOutput : Implements IDisposable
    ''' <summary>
    ''' The values are the Win32 KEYEVENTF bits, so they can be combined; the code below only ever
    ''' sets NONE or KEYUP, so wVk rather than wScan selects the key.
    ''' </summary>
    <Flags>
    Private Enum KEYBDINPUT_FLAGS As UInteger
        KEYEVENTF_NONE = &H0%
        KEYEVENTF_EXTENDEDKEY = &H1%
        KEYEVENTF_KEYUP = &H2%
        KEYEVENTF_UNICODE = &H4%
        KEYEVENTF_SCANCODE = &H8%
    End Enum
    Private Enum INPUT_TYPE As UInteger
        INPUT_MOUSE = &H0%
        INPUT_KEYBOARD = &H1%
        INPUT_HARDWARE = &H2%
    End Enum

    ''' <summary>
    ''' The two pad fields make the marshalled INPUT as large as the native INPUT union, whose mouse
    ''' member is bigger than the keyboard one; SendInput rejects calls whose cbSize does not match
    ''' that size.
    ''' </summary>
    Private Structure KEYBDINPUT
        Public wVk As UShort
        Public wScan As UShort
        Public dwFlags As KEYBDINPUT_FLAGS
        Public dwTime As UInteger
        Public dwExtraInfo As IntPtr
        Public pad1 As UInteger
        Public pad2 As UInteger
    End Structure
    'INPUT structure for sending scan codes and keyboard messages
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Structure INPUT
        Public type As INPUT_TYPE
        Public ki As KEYBDINPUT
    End Structure

    'Keyoutput declarations.
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function SendInput(ByVal nInputs As UInteger, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray)> ByVal pInputs() As INPUT, ByVal cbSize As UInteger) As UInteger
    End Function
    ''' <summary>
    ''' The ByRef overload sends one record per call for the delayed path in OutputEventList; the
    ''' array overload above sends a whole list in one call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function SendInput(ByVal nInputs As UInteger, ByRef pInput As INPUT, ByVal cbSize As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' In the returned Short the low bit is the toggle state (Caps Lock, Num Lock on) and the high
    ''' bit is set while the key is held down.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)> _
    Private Shared Function GetKeyState(ByVal nVirtKey As Keys) As Short
    End Function

    Private Declare Function GetForegroundWindow Lib "user32" () As Integer
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Function GetKeyboardLayout Lib "user32" (ByVal idThread As Integer) As Integer
    ''' <summary>
    ''' This is the ANSI form, taking a single byte; the low byte of the result is the virtual key,
    ''' the high byte the needed shift state, and -1 means the layout has no key for it.
    ''' </summary>
    Private Declare Function VkKeyScanEx Lib "user32" Alias "VkKeyScanExA" (ByVal ch As Byte, ByVal dwhkl As Integer) As Short
    ''' <summary>
    ''' Map type 0 converts a virtual-key code to a scan code in the given layout.
    ''' </summary>
    Private Declare Function MapVirtualKeyEx Lib "user32" Alias "MapVirtualKeyExA" (ByVal uCode As Integer, ByVal uMapType As Integer, ByVal dwhkl As Integer) As Integer


    'Keyboard layout handle
    Private m_intHKeyLayout As Integer = 0


    'Delay between characters. Required for slower applications.
    Private m_intInterCharacterDelay As Integer = 10
    ''' <summary>
    ''' Milliseconds slept after every event record; zero or less sends a string's whole list in one
    ''' SendInput call instead.
    ''' </summary>
    Public Property InterCharacterDelay() As Integer
        Get
            SyncLock Me
                Return m_intInterCharacterDelay
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me
                m_intInterCharacterDelay = value
            End SyncLock
        End Set
    End Property

    'Delay between scans.
    Private m_intInterScanDelay As Integer = 250
    ''' <summary>
    ''' Milliseconds slept after each string has been sent, spacing successive scans apart; zero or
    ''' less skips the pause.
    ''' </summary>
    Public Property InterScanDelay() As Integer
        Get
            SyncLock Me
                Return m_intInterScanDelay
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock Me
                m_intInterScanDelay = value
            End SyncLock
        End Set
    End Property

    'Our buffer of scans.
    Private m_qSendQueue As New Queue(Of String)

    'New entry event.
    Private m_areNewEntry As New Threading.AutoResetEvent(False)
    'Exit thread event.
    Private m_mreExitThread As New Threading.ManualResetEvent(False)
    'Thread exited event.
    Private m_mreThreadExited As New Threading.ManualResetEvent(False)

    'Send scan thread.
    Private m_tSendThread As New Threading.Thread(AddressOf SendKeyThread)

    ''' <summary>
    ''' The worker starts at once, so Send works straight after construction; as a background thread
    ''' it does not keep the process alive if Dispose is never called.
    ''' </summary>
    Public Sub New()
        Me.m_tSendThread.Name = "SendKeys Thread"
        Me.m_tSendThread.IsBackground = True
        Me.m_tSendThread.Start()
    End Sub


    'Send a scan.
    Public Sub Send(ByVal strText As String)
        'Queue the scan
        SyncLock Me.m_qSendQueue
            ' Several Sends before the worker wakes leave one signal on the auto-reset event,
            ' which is why the worker drains the queue until it is empty rather than taking one
            ' string per signal.
            Me.m_qSendQueue.Enqueue(strText)
            'Signal we have a new scan
            Me.m_areNewEntry.Set()
        End SyncLock
    End Sub

    Private m_blnDisposed As Boolean = False

    Private Sub SendKeyThread()
        Try
            Do
                ' Any exception while compiling or sending a string is swallowed here, so the loop
                ' goes back to waiting and later strings still go out.
                Try
                    ' WaitAny returns the index of the signalled handle: 0 for new entries, 1 for
                    ' exit; the exit check after each string ends a drain between strings, never
                    ' partway through one.
                    Select Case Threading.WaitHandle.WaitAny(New Threading.WaitHandle() {Me.m_areNewEntry, Me.m_mreExitThread})
                        Case 0
                            Do
                                Dim strText As String = Nothing
                                'Get the item from the queue, if nothing present then break.
                                SyncLock Me.m_qSendQueue
                                    If Me.m_qSendQueue.Count > 0 Then strText = Me.m_qSendQueue.Dequeue()
                                End SyncLock
                                If strText Is Nothing Then Exit Do
                                'Compile the event list.
                                Dim lstKeyEvents As List(Of INPUT) = CompileInputList(strText)
                                'Output the list to the window.
                                OutputEventList(lstKeyEvents)
                            Loop Until Me.m_mreExitThread.WaitOne(0)
                        Case 1
                            'Exit event signalled. Break out.
                            Exit Do
                    End Select
                Catch
                End Try
            Loop
        Catch
        Finally
            ' Always set, even if the loop dies, so the unbounded wait in Dispose returns.
            Me.m_mreThreadExited.Set()
        End Try

    End Sub


    Private Sub OutputEventList(ByVal lstKeyEvents As List(Of INPUT))
        'Get the current delay.
        Dim intInterCharacterDelay As Integer
        Dim intInterScanDelay As Integer
        ' Both delays are copied under the same lock the properties use, so a change made during
        ' sending only affects the next string.
        SyncLock Me
            intInterCharacterDelay = Me.m_intInterCharacterDelay
            intInterScanDelay = Me.m_intInterScanDelay
        End SyncLock

        'Send the list.
        If lstKeyEvents.Count > 0 Then
            If intInterCharacterDelay > 0 Then
                For Each ieEvent As INPUT In lstKeyEvents
                    SendInput(1, ieEvent, System.Runtime.InteropServices.Marshal.SizeOf(ieEvent))
                    If intInterCharacterDelay > 0 Then Threading.Thread.Sleep(intInterCharacterDelay)
                Next
            Else
                SendInput(lstKeyEvents.Count, lstKeyEvents.ToArray, System.Runtime.InteropServices.Marshal.SizeOf(lstKeyEvents(0)))
            End If
        End If

        If intInterScanDelay > 0 Then
            Threading.Thread.Sleep(intInterScanDelay)
        End If


    End Sub


    ''' <summary>
    ''' The layout is read from the foreground window's thread for each string, so text typed into a
    ''' window with a different layout maps to that layout's keys.
    ''' </summary>
    Private Function CompileInputList(ByVal strText As String) As List(Of INPUT)
        Dim lstKeyEvents As New List(Of INPUT)

        'Get the layout.
        Dim hWnd As Integer = GetForegroundWindow()
        ' The process id is not needed; the return value is the id of the thread that owns the
        ' window.
        Dim intThreadId As Integer = GetWindowThreadProcessId(hWnd, 0)
        Dim intHKeyLayout As Integer = GetKeyboardLayout(intThreadId)
        ' Kept for CreateKeyDown and CreateKeyUp, which map each key to its scan code in it.
        m_intHKeyLayout = intHKeyLayout

        ' Caps Lock and Num Lock are tested on their toggle bit, the modifiers on their pressed
        ' bit.
        Dim blnCaps As Boolean = (GetKeyState(Keys.Capital) And 1)
        Dim blnNumLock As Boolean = (GetKeyState(Keys.NumLock) And 1)
        Dim blnShift As Boolean = (GetKeyState(Keys.ShiftKey) And &H8000)
        Dim blnCtrl As Boolean = (GetKeyState(Keys.ControlKey) And &H8000)
        Dim blnAlt As Boolean = (GetKeyState(Keys.Menu) And &H8000)


        ' Locks that are on are switched off by one press, so letters and keypad keys come out as
        ' the layout maps them, and modifiers the user is holding are released so they do not
        ' combine with the typed keys.
        If blnCaps Then
            lstKeyEvents.Add(CreateKeyDown(Keys.Capital))
            lstKeyEvents.Add(CreateKeyUp(Keys.Capital))
        End If
        If blnNumLock Then
            lstKeyEvents.Add(CreateKeyDown(Keys.NumLock))
            lstKeyEvents.Add(CreateKeyUp(Keys.NumLock))
        End If
        If blnShift Then
            lstKeyEvents.Add(CreateKeyUp(Keys.ShiftKey))
        End If
        If blnCtrl Then
            lstKeyEvents.Add(CreateKeyUp(Keys.ControlKey))
        End If
        If blnAlt Then
            lstKeyEvents.Add(CreateKeyUp(Keys.Menu))
        End If

        For Each cCharacter As Char In strText
            ' Asc gives the character's ANSI code; control characters and codes above 127 go to
            ' CreateExtendedKeyPress, printable ASCII goes through the layout.
            Dim intCharacterCode As Integer = Asc(cCharacter)
            If intCharacterCode < 32 Or intCharacterCode > &H7F Then
                lstKeyEvents.AddRange(CreateExtendedKeyPress(intCharacterCode))
            Else
                lstKeyEvents.AddRange(CreateKeyPress(cCharacter, intHKeyLayout))
            End If
        Next

        ' Pressing the locks again restores their original state and the held modifiers are
        ' pressed back down; e.g. with Caps Lock on, "ab" becomes Caps, a, b, Caps, leaving Caps
        ' Lock on.
        If blnCaps Then
            lstKeyEvents.Add(CreateKeyDown(Keys.Capital))
            lstKeyEvents.Add(CreateKeyUp(Keys.Capital))
        End If
        If blnNumLock Then
            lstKeyEvents.Add(CreateKeyDown(Keys.NumLock))
            lstKeyEvents.Add(CreateKeyUp(Keys.NumLock))
        End If
        If blnShift Then
            lstKeyEvents.Add(CreateKeyDown(Keys.ShiftKey))
        End If
        If blnCtrl Then
            lstKeyEvents.Add(CreateKeyDown(Keys.ControlKey))
        End If
        If blnAlt Then
            lstKeyEvents.Add(CreateKeyDown(Keys.Menu))
        End If
        Return lstKeyEvents
    End Function

    ''' <summary>
    ''' Returns an empty list for codes outside 1..255, which CompileInputList never passes.
    ''' </summary>
    Private Function CreateKeyPress(ByVal cCharacter As Char, ByVal intHKeyLayout As Integer) As List(Of INPUT)
        Dim lstKeyEvents As New List(Of INPUT)
        'Port this from VB6
        Dim intCharacterCode As Integer = Asc(cCharacter)
        If intCharacterCode < 256 And intCharacterCode > 0 Then
            ' The code is already limited to 1..255 here, so it fits the Byte parameter.
            Dim intCombined As Short = VkKeyScanEx(intCharacterCode, intHKeyLayout)
            ' -1 means the layout has no key for the character, so it is typed as an Alt code.
            If intCombined = -1 Then Return CreateExtendedKeyPress(intCharacterCode)

            ' 0x100 in the high byte means Shift is needed, 0x200 Ctrl and 0x400 Alt; Ctrl and
            ' Alt together are AltGr.
            If (intCombined And &H100) = &H100 Then
                lstKeyEvents.Add(CreateKeyDown(Keys.ShiftKey))
            End If
            If (intCombined And &H200) = &H200 Then lstKeyEvents.Add(CreateKeyDown(Keys.ControlKey))
            If (intCombined And &H400) = &H400 Then lstKeyEvents.Add(CreateKeyDown(Keys.Menu))
            ' The Keys value still carries the shift-state byte; CreateKeyDown and CreateKeyUp
            ' keep only the low byte.
            lstKeyEvents.Add(CreateKeyDown(CType(intCombined, Keys)))
            lstKeyEvents.Add(CreateKeyUp(CType(intCombined, Keys)))
            ' Modifiers are released in the reverse order they were pressed.
            If (intCombined And &H400) = &H400 Then lstKeyEvents.Add(CreateKeyUp(Keys.Menu))
            If (intCombined And &H200) = &H200 Then lstKeyEvents.Add(CreateKeyUp(Keys.ControlKey))
            If (intCombined And &H100) = &H100 Then
                lstKeyEvents.Add(CreateKeyUp(Keys.ShiftKey))
            End If
        End If
        Return lstKeyEvents
    End Function

    ''' <summary>
    ''' Tab and Enter become their own keys; every other code is typed as Alt held while the decimal
    ''' code is keyed on the numeric keypad.
    ''' </summary>
    Private Function CreateExtendedKeyPress(ByVal intCode As Integer) As List(Of INPUT)
        Dim sChars As String
        Dim i As Integer

        ' Example: code 200 gives "200", so the digits sent are keypad 0 (the leading zero below)
        ' then 2, 0, 0.
        sChars = intCode.ToString()
        Dim lstKeyEvents As New List(Of INPUT)
        Select Case intCode
            Case 9 'Tab
                lstKeyEvents.Add(CreateKeyDown(Keys.Tab))
                lstKeyEvents.Add(CreateKeyUp(Keys.Tab))
            Case 13 'Enter
                lstKeyEvents.Add(CreateKeyDown(Keys.Return))
                lstKeyEvents.Add(CreateKeyUp(Keys.Return))
            Case Else
                ' CompileInputList has already switched Num Lock off if it was on, so this first
                ' toggle leaves Num Lock on while the keypad digits are typed, and the last toggle
                ' switches it back off.
                lstKeyEvents.Add(CreateKeyDown(Keys.NumLock))
                lstKeyEvents.Add(CreateKeyUp(Keys.NumLock))
                lstKeyEvents.Add(CreateKeyDown(Keys.Menu))
                ' A leading keypad 0 makes Windows read the digits as a code in the ANSI code
                ' page, the same kind of value Asc returned.
                lstKeyEvents.Add(CreateKeyDown(Keys.NumPad0))
                lstKeyEvents.Add(CreateKeyUp(Keys.NumPad0))
                For i = 0 To sChars.Length - 1
                    Select Case sChars.Chars(i)
                        Case "0"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad0))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad0))
                        Case "1"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad1))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad1))
                        Case "2"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad2))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad2))
                        Case "3"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad3))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad3))
                        Case "4"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad4))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad4))
                        Case "5"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad5))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad5))
                        Case "6"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad6))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad6))
                        Case "7"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad7))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad7))
                        Case "8"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad8))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad8))
                        Case "9"c
                            lstKeyEvents.Add(CreateKeyDown(Keys.NumPad9))
                            lstKeyEvents.Add(CreateKeyUp(Keys.NumPad9))
                    End Select
                Next i
                lstKeyEvents.Add(CreateKeyUp(Keys.Menu))
                lstKeyEvents.Add(CreateKeyDown(Keys.NumLock))
                lstKeyEvents.Add(CreateKeyUp(Keys.NumLock))
        End Select
        Return lstKeyEvents
    End Function

    ''' <summary>
    ''' Masking to the low byte drops modifier or shift-state bits; the scan code uses
    ''' m_intHKeyLayout, so these records must be built after CompileInputList stores the current
    ''' layout.
    ''' </summary>
    Private Function CreateKeyDown(ByVal kKey As Keys) As INPUT
        Dim retInp As New INPUT
        retInp.type = INPUT_TYPE.INPUT_KEYBOARD
        retInp.ki.wVk = (kKey And &HFF)
        retInp.ki.wScan = MapVirtualKeyEx(retInp.ki.wVk And &HFF, 0, m_intHKeyLayout)
        retInp.ki.dwFlags = KEYBDINPUT_FLAGS.KEYEVENTF_NONE
        ' A zero time lets the system supply the event's timestamp.
        retInp.ki.dwTime = 0
        retInp.ki.dwExtraInfo = IntPtr.Zero

        Return retInp
    End Function

    ''' <summary>
    ''' Identical to CreateKeyDown apart from the KEYUP flag.
    ''' </summary>
    Private Function CreateKeyUp(ByVal kKey As Keys) As INPUT
        Dim retInp As New INPUT
        retInp.type = INPUT_TYPE.INPUT_KEYBOARD
        retInp.ki.wVk = (kKey And &HFF)
        retInp.ki.wScan = MapVirtualKeyEx(retInp.ki.wVk And &HFF, 0, m_intHKeyLayout)
        retInp.ki.dwFlags = KEYBDINPUT_FLAGS.KEYEVENTF_KEYUP
        retInp.ki.dwTime = 0
        retInp.ki.dwExtraInfo = IntPtr.Zero

        Return retInp
    End Function

#Region "IDisposable Support"
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                ' The worker only checks for exit between strings, so this wait can last as long
                ' as the string being typed, e.g. 20 records at 10 ms plus the 250 ms scan delay
                ' is about 450 ms.
                If Me.m_tSendThread IsNot Nothing Then
                    'Signal that we need to exit.
                    Me.m_mreExitThread.Set()
                    'Wait until we confirm the thread exited.
                    Me.m_mreThreadExited.WaitOne()
                End If
                ' The wait handles are closed only after the worker has signalled that it
                ' finished, since it waits on them.
                If Me.m_areNewEntry IsNot Nothing Then
                    Me.m_areNewEntry.Dispose()
                    Me.m_areNewEntry = Nothing
                End If
                If Me.m_mreExitThread IsNot Nothing Then
                    Me.m_mreExitThread.Dispose()
                    Me.m_mreExitThread = Nothing
                End If
                If Me.m_mreThreadExited IsNot Nothing Then
                    Me.m_mreThreadExited.Dispose()
                    Me.m_mreThreadExited = Nothing
                End If

            End If
        End If
        Me.m_blnDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

#End Region

End Class
