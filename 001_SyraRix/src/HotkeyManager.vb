' Toggles the scanner on and off with one global hotkey whose modifiers and key come from
' Settings. The nested receiver owns a hidden native window. It registers each key combination
' with user32 under its own ID, and on WM_HOTKEY it looks up that ID and runs the stored callback.
' The outer class registers the hotkey when constructed and registers it again, after clearing all
' entries, each time the messenger raises HotKeyChanged. The callback flips EnableScanner, saves
' the settings and dispatches ScanParamsChanged. Disposing the outer class unregisters every
' hotkey before the receiver's window is destroyed.
Imports Valtatia.Logging
Imports System.Runtime.InteropServices

Public Class HotkeyManager
    Implements IDisposable

    Private WithEvents m_hrHotkeys As HotkeyReceiver

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private m_blnDisposed As Boolean

    Public Sub New()
        m_hrHotkeys = New HotkeyReceiver()
        ' AddHotKey returns False when the operating system refuses the combination. That result
        ' is not used here, so no hotkey is active until the next HotKeyChanged registers one.
        m_hrHotkeys.AddHotKey(Settings.HotKeyCtrl, Settings.HotKeyAlt, Settings.HotKeyShift, Settings.HotKeyWin, Settings.HotKeyKey, AddressOf OnHotKeyPressed)

        m_amMessenger = New ApplicationMessenger()

        Log.LogDebug("HotkeyManager", "Created")
    End Sub

    Private Sub m_amMessenger_HotKeyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_amMessenger.HotKeyChanged
        Log.LogDebug("HotkeyManager", "Hotkey changed")

        ' All entries are cleared first because AddHotKey only reuses an entry whose modifiers and
        ' key match exactly. Without the clear, the previous combination would stay registered
        ' next to the new one and would still toggle the scanner.
        m_hrHotkeys.ClearHotKeys()
        m_hrHotkeys.AddHotKey(Settings.HotKeyCtrl, Settings.HotKeyAlt, Settings.HotKeyShift, Settings.HotKeyWin, Settings.HotKeyKey, AddressOf OnHotKeyPressed)
    End Sub

    Private Sub OnHotKeyPressed()
        ' The setting is flipped and saved before ScanParamsChanged is dispatched, so handlers of
        ' that event read the new value. A save that fails is logged, and the change is still
        ' dispatched.
        Settings.EnableScanner = Not Settings.EnableScanner
        Try
            Settings.SaveSettings()
        Catch ex As Exception
            Log.LogError("HotkeyManager", "Failed to save settings", ex)
        End Try

        Log.LogDebug("HotkeyManager", "Hotkey pressed, scanner is now " & If(Settings.EnableScanner, "enabled", "disabled"))

        ApplicationMessenger.DispatchScanParamsChanged()
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' ClearHotKeys runs while the receiver's window handle still exists, since each
    ''' UnregisterHotKey call is made against that handle. Only then is the receiver disposed and
    ''' released.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_hrHotkeys IsNot Nothing Then
                    m_hrHotkeys.ClearHotKeys()
                    m_hrHotkeys.Dispose()
                    m_hrHotkeys = Nothing
                End If

                If m_amMessenger IsNot Nothing Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If

                Log.LogDebug("HotkeyManager", "Destroyed")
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

    ''' <summary>
    ''' Hotkeys are registered against this window's handle, so they work only while the handle
    ''' exists. WM_HOTKEY messages for them arrive in WndProc.
    ''' </summary>
    Private Class HotkeyReceiver
        Inherits NativeWindow
        Implements IDisposable

        Private Const WM_HOTKEY As Integer = &H312
        Private Const WM_DESTROY As Integer = &H2
        ''' <summary>
        ''' The flags are single bits and are combined with Or. For example, Ctrl+Shift gives
        ''' &amp;H2 Or &amp;H4 = &amp;H6.
        ''' </summary>
        Private Const MOD_ALT As Integer = &H1
        Private Const MOD_CONTROL As Integer = &H2
        Private Const MOD_SHIFT As Integer = &H4
        Private Const MOD_WIN As Integer = &H8

        <DllImport("user32.dll")>
        Private Shared Function RegisterHotKey(hWnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function UnregisterHotKey(hWnd As IntPtr, id As Integer) As Boolean
        End Function

        ''' <summary>
        ''' IDs start at 1000 and only increase. An ID is never reused, not even after a failed
        ''' registration or a removal.
        ''' </summary>
        Private m_intNextID As Integer = 1000
        Private m_lstRegisteredHotkeys As List(Of HotkeyEntry) = New List(Of HotkeyEntry)

        Private m_blnDisposed As Boolean

        Public Sub New()
            ' A caption is given because Mono's X11 driver cannot create a window without one.
            CreateHandle(New CreateParams With {.Caption = String.Empty})
            ' On application exit the handle is destroyed. That raises WM_DESTROY, which clears
            ' the registrations even if Dispose is never called.
            AddHandler Application.ApplicationExit, AddressOf Me.Application_ApplicationExit
        End Sub

        ''' <summary>
        ''' If the same modifiers and key are already registered, only the callback is replaced and
        ''' True is returned, with no new registration. Otherwise a fresh ID is taken before
        ''' RegisterHotKey runs, so the ID is used up even when registration fails and False is
        ''' returned.
        ''' </summary>
        Public Function AddHotKey(blnCtrl As Boolean, blnAlt As Boolean, blnShift As Boolean, blnWin As Boolean, kKey As Keys, aCallback As Action) As Boolean
            Dim intModifiers As Integer = BuildModifiers(blnCtrl, blnAlt, blnShift, blnWin)

            SyncLock m_lstRegisteredHotkeys
                'Make sure we don't already have this combination
                For Each hk In m_lstRegisteredHotkeys
                    If hk.Modifiers = intModifiers AndAlso hk.KeyCode = kKey Then
                        hk.Action = aCallback
                        Return True
                    End If
                Next

                Dim intID As Integer = m_intNextID
                m_intNextID += 1

                If RegisterHotKey(Me.Handle, intID, intModifiers, kKey) Then
                    m_lstRegisteredHotkeys.Add(New HotkeyEntry(intID, intModifiers, kKey, aCallback))
                    Return True
                Else
                    Return False
                End If
            End SyncLock
        End Function

        Public Sub RemoveHotKey(blnCtrl As Boolean, blnAlt As Boolean, blnShift As Boolean, blnWin As Boolean, kKey As Keys)
            Dim lstToRemove As List(Of HotkeyEntry) = New List(Of HotkeyEntry)
            Dim intModifiers As Integer = BuildModifiers(blnCtrl, blnAlt, blnShift, blnWin)

            SyncLock m_lstRegisteredHotkeys
                ' Matches are collected first because removing items from a list while For Each
                ' walks it throws InvalidOperationException. Since AddHotKey never stores a
                ' combination twice, at most one entry matches.
                For Each hk In m_lstRegisteredHotkeys
                    If hk.Modifiers = intModifiers AndAlso hk.KeyCode = kKey Then
                        lstToRemove.Add(hk)
                    End If
                Next

                For Each hk In lstToRemove
                    m_lstRegisteredHotkeys.Remove(hk)
                    UnregisterHotKey(Me.Handle, hk.ID)
                Next
            End SyncLock
        End Sub

        Public Sub ClearHotKeys()
            SyncLock m_lstRegisteredHotkeys
                ' The loop walks a ToArray snapshot so that the list can be emptied during it
                ' without breaking the enumeration.
                For Each hk In m_lstRegisteredHotkeys.ToArray()
                    m_lstRegisteredHotkeys.Remove(hk)
                    UnregisterHotKey(Me.Handle, hk.ID)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Example: Ctrl and Alt with Shift and Win off gives MOD_CONTROL Or MOD_ALT = &amp;H2 Or
        ''' &amp;H1 = &amp;H3. With all four flags off the result is 0.
        ''' </summary>
        Private Function BuildModifiers(blnCtrl As Boolean, blnAlt As Boolean, blnShift As Boolean, blnWin As Boolean) As Integer
            Dim intModifiers As Integer

            If blnCtrl Then intModifiers = intModifiers Or MOD_CONTROL
            If blnAlt Then intModifiers = intModifiers Or MOD_ALT
            If blnShift Then intModifiers = intModifiers Or MOD_SHIFT
            If blnWin Then intModifiers = intModifiers Or MOD_WIN

            Return intModifiers
        End Function

        Private Sub Application_ApplicationExit(sender As Object, e As EventArgs)
            Try
                ' Any exception from destroying the handle is swallowed so that it cannot disturb
                ' application exit.
                DestroyHandle()
            Catch
            End Try
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Exceptions are logged and go no further, so that MyBase.WndProc always runs for every
            ' message.
            Try
                Select Case m.Msg
                    Case WM_DESTROY
                        'Deregister everything
                        ClearHotKeys()
                    Case WM_HOTKEY
                        Dim hkEntry As HotkeyEntry = Nothing

                        SyncLock m_lstRegisteredHotkeys
                            For Each hk In m_lstRegisteredHotkeys
                                ' WParam carries the ID that was passed to RegisterHotKey, which
                                ' is the only key used to find the entry.
                                If hk.ID = m.WParam.ToInt32() Then
                                    hkEntry = hk
                                    Exit For
                                End If
                            Next
                        End SyncLock

                        ' The entry is looked up under the lock, but its callback is invoked after
                        ' the lock is released, so the lock is not held while the callback runs.
                        ' An ID with no entry is ignored.
                        If (Not hkEntry Is Nothing) Then
                            hkEntry.Action.Invoke()
                        End If
                End Select
            Catch ex As Exception
                Log.LogError("HotkeyManager", "Hotkey message failed", ex)
            End Try

            MyBase.WndProc(m)
        End Sub

#Region "IDisposable Support"
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_blnDisposed Then
                ' The shared event would otherwise keep this receiver alive.
                RemoveHandler Application.ApplicationExit, AddressOf Me.Application_ApplicationExit
                'Dispose the hotkeys
                Try
                    ' Destroying the handle sends WM_DESTROY through WndProc, which unregisters
                    ' the remaining hotkeys. Exceptions from this step are swallowed.
                    DestroyHandle()
                Catch
                End Try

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

        ''' <summary>
        ''' ID, modifiers and key are fixed when the entry is created. Action can be changed so that
        ''' AddHotKey can rebind an existing combination without registering it again.
        ''' </summary>
        Private Class HotkeyEntry
            Public ReadOnly ID As Integer
            Public ReadOnly Modifiers As Integer
            Public ReadOnly KeyCode As Integer
            Public Action As Action

            Public Sub New(intID As Integer, intModifiers As Integer, intKeyCode As Integer, aAction As Action)
                ID = intID
                Modifiers = intModifiers
                KeyCode = intKeyCode
                Action = aAction
            End Sub
        End Class

    End Class

End Class
