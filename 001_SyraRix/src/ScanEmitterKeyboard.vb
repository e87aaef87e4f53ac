Imports System.Runtime.InteropServices
Imports System.Threading
Imports Valtatia.Logging

Public Class ScanEmitterKeyboard
    Implements IDisposable

#Region "Structures"

    ''' <summary>
    ''' C++ like structure INPUT:
    ''' This structure is used by SendInput() Windows API
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure INPUT
        ''' <summary>
        ''' Only keyboard events are built here, so type is always INPUT_KEYBOARD and SendInput
        ''' reads the ki member.
        ''' </summary>
        Dim type As INPUT_TYPE
        Dim ki As KEYBDINPUT
    End Structure

    ''' <summary>
    ''' C++ like structure KEYBDINPUT:
    ''' This structure is used by SendInput() Windows API
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure KEYBDINPUT
        Dim wVk As UShort
        Dim wScan As UShort
        Dim dwFlags As KEYBDINPUT_FLAGS
        Dim dwTime As UInt32
        Dim dwExtraInfo As IntPtr
        ''' <summary>
        ''' pad1 and pad2 grow KEYBDINPUT to the size of the mouse member of the native INPUT union.
        ''' Marshal.SizeOf(INPUT) then equals the cbSize SendInput expects in both 32- and 64-bit
        ''' processes. If the size is wrong, SendInput posts nothing and returns 0.
        ''' </summary>
        Dim pad1 As UInt32
        Dim pad2 As UInt32
    End Structure

#End Region

#Region "Enums"

    ''' <summary>
    ''' C++ like enumeration KEYBDINPUT_FLAGS:
    ''' This enumeration is used by the dwFlags member of KEYBDINPUT structure
    ''' </summary>
    <Flags()> Private Enum KEYBDINPUT_FLAGS As UInt32
        KEYEVENTF_NONE = &H0
        KEYEVENTF_EXTENDEDKEY = &H1
        KEYEVENTF_KEYUP = &H2
        KEYEVENTF_UNICODE = &H4
        KEYEVENTF_SCANCODE = &H8
    End Enum


    ''' <summary>
    ''' C++ like enumeration INPUT:
    ''' This enumeration is used by the type member of the INPUT structure
    ''' </summary>
    Private Enum INPUT_TYPE As UInt32
        INPUT_MOUSE = &H0
        INPUT_KEYBOARD = &H1
        INPUT_HARDWARE = &H2
    End Enum

#End Region

#Region "APIs"

    ''' <summary>
    ''' Array overload. It is used only when there is no inter-character delay, so the whole list
    ''' goes in one call.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SendInput(nInputs As UInteger, <MarshalAs(UnmanagedType.LPArray)> pInputs() As INPUT, cbSize As UInteger) As UInteger
    End Function

    ''' <summary>
    ''' C++ Prototype:
    '''     UINT SendInput(UINT cInputs, LPINPUT pInputs, int cbSize);
    ''' Parameters:
    '''     Number of structures in the pInputs array.
    '''     Pointer to the INPUT structure (Actually, it is an array of INPUT)
    '''     The size, in bytes, of an INPUT structure.
    ''' Remarks:
    '''     The SendInput function inserts the events in the INPUT structures serially into the keyboard or mouse input stream. 
    '''     These events are not interspersed with other keyboard or mouse input events inserted either by the user (with the keyboard or mouse) or by calls to keybd_event, mouse_event, or other calls to SendInput.
    '''     This function does not reset the keyboard's current state. Any keys that are already pressed when the function is called might interfere with the events that this function generates. To avoid this problem, check the keyboard state with the GetAsyncKeyState function and correct as necessary.
    ''' Return Value:
    '''     The function returns the number of events that it successfully posted into the keyboard or mouse input stream. If the function returns zero, the input was already blocked by another thread. 
    ''' </summary>
    ''' <param name="nInputs"></param>
    ''' <param name="pInput"></param>
    ''' <param name="cbSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function SendInput(nInputs As UInt32, ByRef pInput As INPUT, cbSize As UInt32) As UInt32
    End Function

    ''' <summary>
    ''' C++ Prototype:
    '''     SHORT GetKeyState(int nVirtKey);
    ''' Parameters:
    '''     Specifies a virtual key. If the desired virtual key is a letter or digit (A through Z, a through z, or 0 through 9), nVirtKey must be set to the ASCII value of that character. 
    '''     For other keys, it must be a virtual-key code.
    '''     If the current keyboard layout has alphabetic keys that have different ASCII values, use the 
    '''     MapVirtualKey or MapVirtualKeyEx function to obtain a virtual key-code mapping.
    '''     If nCirtKey is a key that does not distinguish between left- and right-hand keys, the left-hand version of the key is always returned. For example,
    '''     VK_SHIFT is replaced by VK_LSHIFT, VK_CONTROL is replaced by VK_LCONTROL,
    '''     VK_MENU is replaced by VK_LMENU.
    '''     Windows NT/2000/XP: If the desired key is a mouse or keyboard button, nVirtKey can be one of the following values:
    '''     VK_LBUTTON, VK_RBUTTON, VK_MBUTTON, VK_XBUTTON1, VK_XBUTTON2
    ''' Return value:
    '''     The return value specifies the status of the specified virtual key, as follows:
    '''     High order bit is 1 if the key is down; otherwise, it is 0.
    '''     Low order bit is 1 if the key is toggled. A key, such as the CAPS LOCK key, is toggled if it is turned on. 
    '''     The key is off and untoggled if the low-order bit is 0. A toggle key's indicator light (if any) on the keyboard will be on when the key is toggled, and off when the key is untoggled. The key is untoggled and up.
    ''' Remarks:
    '''     The key status returned from this function changes as a thread reads key-board input by means of the 
    '''     GetMessage or waitMessage function. When the thread did not remove a keyboard message from its message queue, GetKeyState reports the status of the key as it existed at the time the last message.
    ''' </summary>
    ''' <param name="nVirtKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function GetKeyState(nVirtKey As Keys) As Short
    End Function

    ''' <summary>
    ''' C++ Prototype:
    '''     HWND GetForegroundWindow(VOID);
    ''' Return Values:
    '''     The return value is a handle to the foreground window. The foreground window can be NULL in certain circumstances, 
    '''     such as when a window is losing activation.
    ''' Remarks:
    '''     The system assigns a slightly higher priority to the thread that creates the foreground window than it does to other threads.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function GetForegroundWindow Lib "user32" () As Integer

    ''' <summary>
    ''' C++ Prototype:
    '''     DWORD GetWindowThreadProcessId(HWND hWnd, LPDWORD lpdwProcessId);
    ''' Parameters:
    '''     A handle to the window.
    '''     A pointer to a variable that receives the process identifier. If this parameter is non-NULL, GetWindowThreadProcessId copies the identifier of the process to the variable; otherwise, it does not.
    ''' Return Values:
    ''' The return value is the identifier of the thread that created the window.
    ''' We also use this API to obtain the PID (Process ID)
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="lpdwProcessId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer

    ''' <summary>
    ''' C++ Prototype:
    '''     HKL GetKeyboardLayout(DWORD idThread);
    ''' Parameters:
    '''     The identifier of the thread to query, or 0 for the current thread.
    ''' Return Values:
    '''     The return value is the active keyboard layout of the thread specified by idThread.
    ''' Remarks: 
    '''     The low word excluding the highest-significant bit, i.e. 15 bits in all, contains a device-specific value to identify the keyboard layout. The high word contains a device handle to the physical layout of the keyboard. 
    ''' </summary>
    ''' <param name="idThread"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function GetKeyboardLayout Lib "user32" (ByVal idThread As Integer) As Integer

    ''' <summary>
    ''' C++ Prototype:
    '''     SHORT VkKeyScanEx(TCHAR ch, HKL dwhkl);
    ''' Parameters:
    '''     Specifies a character.
    '''     Input language identifier to translate the character for – you can use version of this code obtained from GetKeyboardLayout API
    ''' Return Values:
    '''     If the function succeeds, the low-order byte of the return value contains the virtual-key code and the high-order byte contains the shift state, which can be a combination of the following flag bits.
    '''      1: Either SHIFT key is pressed. 
    '''      2: Either CTRL key is pressed. 
    '''      4: Either ALT key is pressed. 
    '''      8: The Hankaku key is pressed.
    '''     If the function finds no key that translates to the passed character code, both the low-order and high-order bytes contain –1
    ''' </summary>
    ''' <param name="ch"></param>
    ''' <param name="dwhkl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Declare Function VkKeyScanEx Lib "user32" Alias "VkKeyScanExA" (ByVal ch As Byte, ByVal dwhkl As Integer) As Short

    ''' <summary>
    ''' Map type 0 translates a virtual-key code into a scan code for the given layout.
    ''' </summary>
    Private Declare Function MapVirtualKeyEx Lib "user32" Alias "MapVirtualKeyExA" (ByVal uCode As Integer, ByVal uMapType As Integer, ByVal dwhkl As Integer) As Integer

#End Region

#Region "Members"

    Private WithEvents m_amMessenger As ApplicationMessenger
    Private m_intHKeyLayout As Integer
    ''' <summary>
    ''' Delays are in milliseconds and go straight to Thread.Sleep. The constructor replaces these
    ''' defaults from Settings.
    ''' </summary>
    Private m_intInterCharacterDelay As Integer = 10
    Private m_intInterScanDelay As Integer = 250
    Private m_blnEnableOutput As Boolean = True
    Private m_ofeOutputFormat As OutputFormatEnum = OutputFormatEnum.Format16H20D
    Private m_strPrefix As String
    Private m_strSuffix As String
    Private WithEvents m_ttSender As TaskThread(Of String)
    Private m_blnDisposed As Boolean

#End Region

    ''' <summary>
    ''' Every setting is read once here and again on each settings-change event, so the instance
    ''' never reads Settings while typing.
    ''' </summary>
    Public Sub New()
        m_intInterCharacterDelay = Settings.InterCharacterDelay
        m_intInterScanDelay = Settings.InterScanDelay
        m_blnEnableOutput = Settings.EnableKeyboardOutput
        m_ofeOutputFormat = Settings.TagOutputFormat
        m_strPrefix = ParseTaggedString(Settings.TagPrefix)
        m_strSuffix = ParseTaggedString(Settings.TagSuffix)
        m_ttSender = New TaskThread(Of String)("SendKeys Thread")
        m_amMessenger = New ApplicationMessenger()
        Log.LogDebug("ScanEmitterKeyboard", "Created")
    End Sub

#Region "Event handlers"

    Private Sub m_amMessenger_TagScanned(ByVal sender As Object, ByVal e As TagScannedEventArgs) Handles m_amMessenger.TagScanned
        Dim strFormattedTag As String
        Dim strInputString As String = Nothing
        ' Format, prefix and suffix are read under one lock so a concurrent settings change cannot
        ' mix old and new values in one string.
        SyncLock Me
            If m_blnEnableOutput Then
                strFormattedTag = FormatTag(e.TagID, m_ofeOutputFormat)
                Log.LogInfo("ScanEmitterKeyboard", "Outputting tag to keyboard: " & strFormattedTag)
                ' For example, prefix "[", tag "ABC" and suffix "]" give "[ABC]". The suffix is
                ' where a CR (Enter) or Tab would come from.
                strInputString = String.Format("{0}{1}{2}", m_strPrefix, strFormattedTag, m_strSuffix)
            End If
        End SyncLock
        ' When output is disabled, nothing is queued. The string is queued outside the lock, so
        ' the lock is never held while waiting on the sender.
        If (strInputString IsNot Nothing) Then
            m_ttSender.EnqueueTask(strInputString)
        End If
    End Sub

    Private Sub m_amMessenger_OutputFormatSettingsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.OutputFormatSettingsChanged
        Log.LogDebug("ScanEmitterKeyboard", "Adjusting tag format")
        SyncLock Me
            m_ofeOutputFormat = Settings.TagOutputFormat
        End SyncLock
    End Sub

    Private Sub m_amMessenger_KeyboardOutputSettingsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.KeyboardOutputSettingsChanged
        Log.LogDebug("ScanEmitterKeyboard", "Adjusting output settings")
        SyncLock Me
            m_intInterCharacterDelay = Settings.InterCharacterDelay
            m_intInterScanDelay = Settings.InterScanDelay
            m_blnEnableOutput = Settings.EnableKeyboardOutput
            m_strPrefix = ParseTaggedString(Settings.TagPrefix)
            m_strSuffix = ParseTaggedString(Settings.TagSuffix)
        End SyncLock
        ' Strings already queued were built with the old prefix, suffix and format. They are
        ' dropped so they are not typed.
        m_ttSender.ClearQueue()
    End Sub

    Private Sub m_amMessenger_ScanParamsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.ScanParamsChanged
        If (Not Settings.EnableScanner) Then
            ' With the scanner off, tags still waiting to be typed are discarded.
            m_ttSender.ClearQueue()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' This runs on the sender thread, one queued string at a time. The sleeps in OutputEventList
    ''' therefore also space out consecutive tags.
    ''' </summary>
    Private Sub m_ttSender_RequestTaskRun(sender As Object, e As RequestTaskRunEventArgs(Of String)) Handles m_ttSender.RequestTaskRun
        Dim lstKeyEvents As List(Of INPUT)

        lstKeyEvents = CompileInputList(e.Data)
        OutputEventList(lstKeyEvents)
    End Sub

    Private Sub OutputEventList(ByVal lstKeyEvents As List(Of INPUT))
        Dim intInterCharacterDelay As Integer
        Dim intInterScanDelay As Integer
        Dim blnEnableOutput As Boolean
        ' The settings are copied under the lock, so SendInput and Thread.Sleep run without
        ' holding it and settings events are not blocked while a tag is typed.
        SyncLock Me
            intInterCharacterDelay = m_intInterCharacterDelay
            intInterScanDelay = m_intInterScanDelay
            blnEnableOutput = m_blnEnableOutput
        End SyncLock
        ' The flag is checked again because output may have been disabled after this string was
        ' queued. ClearQueue only drops strings not yet taken.
        If (blnEnableOutput) Then
            If (lstKeyEvents.Count > 0) Then
                ' With a delay, each key event goes alone and is followed by a sleep. "AB" on a US
                ' layout is 4 events per letter (Shift down, key down, key up, Shift up), so 8
                ' events take 80 ms at 10 ms, plus any lock and modifier events.
                If intInterCharacterDelay > 0 Then
                    For Each eventKey As INPUT In lstKeyEvents
                        SendInput(1, eventKey, Marshal.SizeOf(eventKey))
                        If intInterCharacterDelay > 0 Then
                            Thread.Sleep(intInterCharacterDelay)
                        End If
                    Next
                Else
                    ' With no delay, the whole list is one SendInput call. Windows inserts it
                    ' serially, with no user input interleaved.
                    SendInput(lstKeyEvents.Count, lstKeyEvents.ToArray(), Marshal.SizeOf(lstKeyEvents.Item(0)))
                End If
            End If
            ' The pause runs even when the list is empty. It sets the minimum gap before the next
            ' queued tag is typed.
            If intInterScanDelay > 0 Then
                Thread.Sleep(intInterScanDelay)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the string to list of input structures for SendInput() API
    ''' </summary>
    ''' <param name="strText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CompileInputList(ByVal strText As String) As List(Of INPUT)
        Dim hWnd As Integer
        Dim PID As Integer
        Dim TID As Integer
        Dim intHKeyLayout As Integer
        Dim blnCapitalLockState As Boolean
        Dim blnNumLockState As Boolean
        Dim blnShiftState As Boolean
        Dim blnControlState As Boolean
        Dim blnAltState As Boolean
        Dim lstInputs As List(Of INPUT)
        Dim kChar As Char
        Dim intCharacterCode As Integer
        lstInputs = New List(Of INPUT)()
        ' The layout is taken from the thread that owns the foreground window, because VkKeyScanEx
        ' must map characters as the receiving application will read them.
        hWnd = GetForegroundWindow()
        TID = GetWindowThreadProcessId(hWnd, PID)
        intHKeyLayout = GetKeyboardLayout(TID)
        ' Kept for CreateKeyDown and CreateKeyUp, which map each key to its scan code in it.
        m_intHKeyLayout = intHKeyLayout
        ' The low bit of GetKeyState is the toggle state. The high bit (&H8000) means the key is
        ' held down.
        blnCapitalLockState = (GetKeyState(Keys.CapsLock) And &H1) <> 0
        blnNumLockState = (GetKeyState(Keys.NumLock) And &H1) <> 0
        blnShiftState = (GetKeyState(Keys.ShiftKey) And &H8000) <> 0
        blnControlState = (GetKeyState(Keys.ControlKey) And &H8000) <> 0
        blnAltState = (GetKeyState(Keys.Menu) And &H8000) <> 0
        ' Caps Lock is toggled off so letters come out in the case the Shift flags from
        ' VkKeyScanEx choose.
        If blnCapitalLockState Then
            lstInputs.Add(CreateKeyDown(Keys.CapsLock))
            lstInputs.Add(CreateKeyUp(Keys.CapsLock))
        End If
        ' Num Lock is toggled off for the whole string. CreateExtendedKeyPress assumes it is off:
        ' it turns it on for the keypad digits and back off.
        If blnNumLockState Then
            lstInputs.Add(CreateKeyDown(Keys.NumLock))
            lstInputs.Add(CreateKeyUp(Keys.NumLock))
        End If
        ' Held modifiers are released first, so typed keys do not combine with them into
        ' shortcuts.
        If blnShiftState Then
            lstInputs.Add(CreateKeyUp(Keys.ShiftKey))
        End If
        If blnControlState Then
            lstInputs.Add(CreateKeyUp(Keys.ControlKey))
        End If
        If blnAltState Then
            lstInputs.Add(CreateKeyUp(Keys.Menu))
        End If
        For Each kChar In strText
            intCharacterCode = Asc(kChar)
            ' Codes below 32 or above 127 have no plain key. They go as Tab, Enter or an Alt code.
            ' 127 still goes through VkKeyScanEx.
            If ((intCharacterCode < 32) Or (intCharacterCode > 127)) Then
                ' Send alternate ASCII codes for keys not available on the keyboard
                lstInputs.AddRange(CreateExtendedKeyPress(intCharacterCode))
            Else
                lstInputs.AddRange(CreateKeyPress(kChar, intHKeyLayout))
            End If
        Next
        ' Both locks are toggled back to the state read at the start.
        If blnCapitalLockState Then
            lstInputs.Add(CreateKeyDown(Keys.CapsLock))
            lstInputs.Add(CreateKeyUp(Keys.CapsLock))
        End If
        If blnNumLockState Then
            lstInputs.Add(CreateKeyDown(Keys.NumLock))
            lstInputs.Add(CreateKeyUp(Keys.NumLock))
        End If
        ' Modifiers that were held are pressed again, so the system's key state matches keys the
        ' user is still holding.
        If blnShiftState Then
            lstInputs.Add(CreateKeyDown(Keys.ShiftKey))
        End If
        If blnControlState Then
            lstInputs.Add(CreateKeyDown(Keys.ControlKey))
        End If
        If blnAltState Then
            lstInputs.Add(CreateKeyDown(Keys.Menu))
        End If
        Return lstInputs
    End Function

    Private Function CreateKeyPress(ByVal cCharacter As Char, ByVal intHKeyLayout As Integer) As List(Of INPUT)
        Dim lstPressKeys As List(Of INPUT)
        Dim intCharacterCode As Integer
        Dim intVkCode As Short
        lstPressKeys = New List(Of INPUT)()
        intCharacterCode = Asc(cCharacter)
        ' Code 0 and codes of 256 and above produce no events, so such a character is skipped.
        If (intCharacterCode < 256) And (intCharacterCode > 0) Then
            ' The low byte is the virtual-key code and the high byte holds shift flags. On a US
            ' layout, "A" returns &H141: Shift is needed and the key is &H41.
            intVkCode = VkKeyScanEx(CType(intCharacterCode, Byte), intHKeyLayout)
            ' -1 means the layout has no key for the character, so it is typed as an Alt code.
            If intVkCode = -1 Then Return CreateExtendedKeyPress(intCharacterCode)
            ' Shift (&H100), Ctrl (&H200) and Alt (&H400) are held around the key; Ctrl and Alt
            ' together are AltGr.
            If (intVkCode And &H100) = &H100 Then
                lstPressKeys.Add(CreateKeyDown(Keys.ShiftKey))
            End If
            If (intVkCode And &H200) = &H200 Then lstPressKeys.Add(CreateKeyDown(Keys.ControlKey))
            If (intVkCode And &H400) = &H400 Then lstPressKeys.Add(CreateKeyDown(Keys.Menu))
            lstPressKeys.Add(CreateKeyDown(CType(intVkCode, Keys)))
            lstPressKeys.Add(CreateKeyUp(CType(intVkCode, Keys)))
            If (intVkCode And &H400) = &H400 Then lstPressKeys.Add(CreateKeyUp(Keys.Menu))
            If (intVkCode And &H200) = &H200 Then lstPressKeys.Add(CreateKeyUp(Keys.ControlKey))
            If (intVkCode And &H100) = &H100 Then
                lstPressKeys.Add(CreateKeyUp(Keys.ShiftKey))
            End If
        End If
        Return lstPressKeys
    End Function

    ''' <summary>
    ''' Types one character as an Alt code on the numeric keypad. It expects Num Lock off on entry
    ''' and leaves it off.
    ''' </summary>
    Private Function CreateExtendedKeyPress(ByVal intCode As Integer) As List(Of INPUT)
        Dim strValue As String
        Dim lstPressKeys As List(Of INPUT)
        Dim intIndex As Integer
        strValue = intCode.ToString()
        lstPressKeys = New List(Of INPUT)()
        Select Case intCode
            Case 9
                ' Tab is not always available as an extended key
                lstPressKeys.Add(CreateKeyDown(Keys.Tab))
                lstPressKeys.Add(CreateKeyUp(Keys.Tab))
            Case 13
                ' VbCr
                lstPressKeys.Add(CreateKeyDown(Keys.Return))
                lstPressKeys.Add(CreateKeyUp(Keys.Return))
            ' For code 200 this sends Alt down, keypad 0, 2, 0, 0, then Alt up, which is Alt+0200.
            ' The leading 0 selects the Windows ANSI code page rather than the OEM one.
            Case Else
                ' Keypad digits give numbers only while Num Lock is on.
                lstPressKeys.Add(CreateKeyDown(Keys.NumLock))
                lstPressKeys.Add(CreateKeyUp(Keys.NumLock))
                lstPressKeys.Add(CreateKeyDown(Keys.Menu))
                lstPressKeys.Add(CreateKeyDown(Keys.NumPad0))  ' All extended characters start with alt+0
                lstPressKeys.Add(CreateKeyUp(Keys.NumPad0))
                For intIndex = 0 To strValue.Length - 1
                    Select Case strValue(intIndex)
                        Case "0"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad0))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad0))
                        Case "1"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad1))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad1))
                        Case "2"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad2))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad2))
                        Case "3"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad3))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad3))
                        Case "4"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad4))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad4))
                        Case "5"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad5))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad5))
                        Case "6"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad6))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad6))
                        Case "7"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad7))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad7))
                        Case "8"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad8))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad8))
                        Case "9"c
                            lstPressKeys.Add(CreateKeyDown(Keys.NumPad9))
                            lstPressKeys.Add(CreateKeyUp(Keys.NumPad9))
                    End Select
                Next
                ' Windows enters the character only when Alt is released, so the release must
                ' follow the last digit.
                lstPressKeys.Add(CreateKeyUp(Keys.Menu))
                lstPressKeys.Add(CreateKeyDown(Keys.NumLock))
                lstPressKeys.Add(CreateKeyUp(Keys.NumLock))
        End Select
        Return lstPressKeys
    End Function

    ''' <summary>
    ''' Creates an INPUT struct for pressing down a key
    ''' </summary>
    ''' <param name="kKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateKeyDown(ByVal kKey As Keys) As INPUT
        Dim inputDown As INPUT
        inputDown.type = INPUT_TYPE.INPUT_KEYBOARD
        ' Only the low byte is kept. Keys values may carry modifier flags in higher bits, and
        ' VkKeyScanEx results carry shift flags in the high byte.
        inputDown.ki.wVk = CUShort(kKey And &HFF)
        inputDown.ki.wScan = CUShort(MapVirtualKeyEx(inputDown.ki.wVk And &HFF, 0, m_intHKeyLayout))
        ' Without KEYEVENTF_SCANCODE, SendInput uses wVk, and wScan only supplies the hardware
        ' scan code.
        inputDown.ki.dwFlags = KEYBDINPUT_FLAGS.KEYEVENTF_NONE
        inputDown.ki.dwTime = 0
        inputDown.ki.dwExtraInfo = IntPtr.Zero
        Return inputDown
    End Function

    ''' <summary>
    ''' Creates an INPUT struct for releasing a key
    ''' </summary>
    ''' <param name="kKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateKeyUp(ByVal kKey As Keys) As INPUT
        Dim inputUp As INPUT
        inputUp.type = INPUT_TYPE.INPUT_KEYBOARD
        inputUp.ki.wVk = CUShort(kKey And &HFF)
        inputUp.ki.wScan = CUShort(MapVirtualKeyEx(inputUp.ki.wVk And &HFF, 0, m_intHKeyLayout))
        inputUp.ki.dwFlags = KEYBDINPUT_FLAGS.KEYEVENTF_KEYUP
        inputUp.ki.dwTime = 0
        inputUp.ki.dwExtraInfo = IntPtr.Zero
        Return inputUp
    End Function

#Region "IDisposable Support"

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated calls do nothing. The messenger, whose events feed m_ttSender, is disposed
        ' before the sender.
        If Not Me.m_blnDisposed Then
            If disposing Then
                If (m_amMessenger IsNot Nothing) Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If
                If (m_ttSender IsNot Nothing) Then
                    m_ttSender.Dispose()
                    m_ttSender = Nothing
                End If
                Log.LogDebug("ScanEmitterKeyboard", "Destroyed")
            End If
        End If
        Me.m_blnDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
