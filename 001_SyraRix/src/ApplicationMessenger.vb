' Relays notifications from static entry points to every live ApplicationMessenger instance as
' ordinary instance events. A caller on any thread invokes one of the shared Dispatch methods,
' which logs and raises a private shared event. Each instance subscribes to all of those shared
' events in its constructor, and its handler re-raises the matching public event with itself as
' sender and the values wrapped in an EventArgs object. The shared events are the only state the
' instances share, and they keep every subscribed instance reachable until Dispose removes its
' handlers, so each messenger must be disposed when its owner is finished with it.
Imports Valtatia.Logging

''' <summary>
''' Every instance created with New receives every dispatch until it is disposed, so several
''' instances each raise their own copy of the same notification.
''' </summary>
Public Class ApplicationMessenger
    Implements IDisposable

    'Shared handler delegates
    Private Delegate Sub SharedConnectionSettingsChangedEventHandler()
    ''' <summary>
    ''' Each shared event holds one delegate per live instance, added in the constructor and removed
    ''' in Dispose. They are private, so outside code can reach them only through the Dispatch
    ''' methods.
    ''' </summary>
    Private Shared Event SharedConnectionSettingsChanged As SharedConnectionSettingsChangedEventHandler
    Private Delegate Sub SharedScanParamsChangedEventHandler()
    Private Shared Event SharedScanParamsChanged As SharedScanParamsChangedEventHandler
    Private Delegate Sub SharedHotKeyChangedEventHandler()
    Private Shared Event SharedHotKeyChanged As SharedHotKeyChangedEventHandler
    Private Delegate Sub SharedReaderStatusUpdatedEventHandler(ByVal rseStatus As ReaderStatusEnum)
    Private Shared Event SharedReaderStatusUpdated As SharedReaderStatusUpdatedEventHandler
    ''' <summary>
    ''' The same byte array reference is passed to every instance's handler, so a subscriber that
    ''' changes its contents can affect what later instances see.
    ''' </summary>
    Private Delegate Sub SharedTagScannedEventHandler(ByVal abytTagID() As Byte, ByVal intAntennaIndex As Integer)
    Private Shared Event SharedTagScanned As SharedTagScannedEventHandler
    Private Delegate Sub SharedTagListUpdatedEventHandler(ByVal tTags() As Tag)
    Private Shared Event SharedTagListUpdated As SharedTagListUpdatedEventHandler
    Private Delegate Sub SharedOutputFormatSettingsChangedEventHandler()
    Private Shared Event SharedOutputFormatSettingsChanged As SharedOutputFormatSettingsChangedEventHandler
    Private Delegate Sub SharedKeyboardOutputSettingsChangedEventHandler()
    Private Shared Event SharedKeyboardOutputSettingsChanged As SharedKeyboardOutputSettingsChangedEventHandler
    Private Delegate Sub SharedAdvantexSettingsChangedEventHandler()
    Private Shared Event SharedAdvantexSettingsChanged As SharedAdvantexSettingsChangedEventHandler
    Private Delegate Sub SharedFileOutputSettingsChangedEventHandler()
    Private Shared Event SharedFileOutputSettingsChanged As SharedFileOutputSettingsChangedEventHandler
    Private Delegate Sub SharedStatisticsUpdatedEventHandler(ByVal lngTagsVisible As Long, ByVal lngTagsEmitted As Long)
    Private Shared Event SharedStatisticsUpdated As SharedStatisticsUpdatedEventHandler

    'Public event delegates
    Public Event ConnectionSettingsChanged As EventHandler
    Public Event ScanParamsChanged As EventHandler
    Public Event HotKeyChanged As EventHandler
    ''' <summary>
    ''' Only these instance events are visible to subscribers, and they fire synchronously on
    ''' whatever thread called the matching Dispatch method.
    ''' </summary>
    Public Event ReaderStatusUpdated As EventHandler(Of ReaderStatusEventArgs)
    Public Event TagScanned As EventHandler(Of TagScannedEventArgs)
    Public Event TagListUpdated As EventHandler(Of TagListUpdatedEventArgs)
    Public Event OutputFormatSettingsChanged As EventHandler
    Public Event KeyboardOutputSettingsChanged As EventHandler
    Public Event AdvantexSettingsChanged As EventHandler
    Public Event FileOutputSettingsChanged As EventHandler
    Public Event StatisticsUpdated As EventHandler(Of StatisticsUpdatedEventArgs)

    ''' <summary>
    ''' Set once by Dispose so that later Dispose calls do nothing and handlers are never removed
    ''' twice.
    ''' </summary>
    Private m_blnDisposed As Boolean

    'Methods used by other threads to dispatch events
    Public Shared Sub DispatchConnectionSettingsChanged()
        ' When no instance exists, the shared event has no handlers and RaiseEvent below does
        ' nothing, so dispatching before any messenger is created is silently lost.
        Log.LogDebug("ApplicationMessenger", "DispatchConnectionSettingsChanged()", Nothing)
        RaiseEvent SharedConnectionSettingsChanged()
    End Sub

    Public Shared Sub DispatchScanParamsChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchScanParamsChanged()", Nothing)
        RaiseEvent SharedScanParamsChanged()
    End Sub

    Public Shared Sub DispatchHotKeyChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchHotKeyChanged()", Nothing)
        RaiseEvent SharedHotKeyChanged()
    End Sub

    ''' <summary>
    ''' The status value is passed unchanged to each instance, which wraps it in its own
    ''' ReaderStatusEventArgs.
    ''' </summary>
    Public Shared Sub DispatchReaderStatusUpdated(ByVal rseStatus As ReaderStatusEnum)
        Log.LogDebug("ApplicationMessenger", "DispatchReaderStatusUpdated()", Nothing)
        RaiseEvent SharedReaderStatusUpdated(rseStatus)
    End Sub

    ''' <summary>
    ''' For example, with instances A and B alive, a call with antenna index 2 runs A's handler and
    ''' then B's, and each raises TagScanned with itself as sender and index 2.
    ''' </summary>
    Public Shared Sub DispatchSharedTagScanned(ByVal abytTagID() As Byte, ByVal intAntennaIndex As Integer)
        Log.LogDebug("ApplicationMessenger", "DispatchSharedTagScanned()", Nothing)
        RaiseEvent SharedTagScanned(abytTagID, intAntennaIndex)
    End Sub

    ''' <summary>
    ''' The tag array is not logged or copied here, and the same array reference reaches every
    ''' instance.
    ''' </summary>
    Public Shared Sub DispatchSharedTagListUpdated(ByVal tTags() As Tag)
        RaiseEvent SharedTagListUpdated(tTags)
    End Sub

    Public Shared Sub DispatchOutputFormatSettingsChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchOutputFormatSettingsChanged()", Nothing)
        RaiseEvent SharedOutputFormatSettingsChanged()
    End Sub

    Public Shared Sub DispatchKeyboardOutputSettingsChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchKeyboardOutputSettingsChanged()", Nothing)
        RaiseEvent SharedKeyboardOutputSettingsChanged()
    End Sub

    Public Shared Sub DispatchAdvantexSettingsChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchAdvantexSettingsChanged()", Nothing)
        RaiseEvent SharedAdvantexSettingsChanged()
    End Sub

    Public Shared Sub DispatchFileOutputSettingsChanged()
        Log.LogDebug("ApplicationMessenger", "DispatchFileOutputSettingsChanged()", Nothing)
        RaiseEvent SharedFileOutputSettingsChanged()
    End Sub

    ''' <summary>
    ''' The two counts go through as given, and each instance builds its own
    ''' StatisticsUpdatedEventArgs from them.
    ''' </summary>
    Public Shared Sub DispatchStatisticsUpdated(ByVal lngTagsVisible As Long, ByVal lngTagsEmitted As Long)
        RaiseEvent SharedStatisticsUpdated(lngTagsVisible, lngTagsEmitted)
    End Sub

    'Local event handlers
    Sub New()
        ' Subscribing here ties this instance's lifetime to the shared events, so the object stays
        ' referenced and keeps raising events until Dispose runs. The order of these lines does
        ' not matter because each shared event is independent.
        AddHandler SharedConnectionSettingsChanged, AddressOf OnSharedConnectionSettingsChanged
        AddHandler SharedScanParamsChanged, AddressOf OnSharedScanParamsChanged
        AddHandler SharedHotKeyChanged, AddressOf OnSharedHotKeyChanged
        AddHandler SharedReaderStatusUpdated, AddressOf OnSharedReaderStatusUpdated
        AddHandler SharedTagScanned, AddressOf OnSharedTagScanned
        AddHandler SharedTagListUpdated, AddressOf OnSharedTagListUpdated
        AddHandler SharedOutputFormatSettingsChanged, AddressOf OnOutputFormatSettingsChanged
        AddHandler SharedKeyboardOutputSettingsChanged, AddressOf OnKeyboardOutputSettingsChanged
        AddHandler SharedAdvantexSettingsChanged, AddressOf OnAdvantexSettingsChanged
        AddHandler SharedFileOutputSettingsChanged, AddressOf OnFileOutputSettingsChanged
        AddHandler SharedStatisticsUpdated, AddressOf OnStatisticsUpdated
    End Sub

    ''' <summary>
    ''' Runs on the dispatching thread as one step in the shared event's invocation list.
    ''' </summary>
    Private Sub OnSharedConnectionSettingsChanged()
        ' The exception is caught here because an exception escaping into the shared multicast
        ' invocation would stop the handlers of the instances that come later in the list from
        ' running.
        Try
            RaiseEvent ConnectionSettingsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnSharedScanParamsChanged()
        Try
            RaiseEvent ScanParamsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnSharedHotKeyChanged()
        Try
            RaiseEvent HotKeyChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnSharedReaderStatusUpdated(ByVal rseStatus As ReaderStatusEnum)
        Try
            RaiseEvent ReaderStatusUpdated(Me, New ReaderStatusEventArgs(rseStatus))
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    ''' <summary>
    ''' If A's TagScanned subscriber throws in the example above, the Catch swallows it and B still
    ''' raises its event. The exception is never logged.
    ''' </summary>
    Private Sub OnSharedTagScanned(ByVal abytTagID() As Byte, ByVal intAntennaIndex As Integer)
        Try
            RaiseEvent TagScanned(Me, New TagScannedEventArgs(abytTagID, intAntennaIndex))
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnSharedTagListUpdated(ByVal tTags() As Tag)
        Try
            RaiseEvent TagListUpdated(Me, New TagListUpdatedEventArgs(tTags))
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnOutputFormatSettingsChanged()
        Try
            RaiseEvent OutputFormatSettingsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnKeyboardOutputSettingsChanged()
        Try
            RaiseEvent KeyboardOutputSettingsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnAdvantexSettingsChanged()
        Try
            RaiseEvent AdvantexSettingsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    Private Sub OnFileOutputSettingsChanged()
        Try
            RaiseEvent FileOutputSettingsChanged(Me, EventArgs.Empty)
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the other handlers: one instance event per dispatch, with any
    ''' subscriber failure dropped.
    ''' </summary>
    Private Sub OnStatisticsUpdated(ByVal lngTagsVisible As Long, ByVal lngTagsEmitted As Long)
        Try
            RaiseEvent StatisticsUpdated(Me, New StatisticsUpdatedEventArgs(lngTagsVisible, lngTagsEmitted))
        Catch
            'Drop exceptions (connection probably closed while in Shared handler)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the standard dispose pattern. The shared handlers are removed only when disposing is
    ''' True, which is the path Dispose() takes.
    ''' </summary>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_blnDisposed Then
            ' RemoveHandler with AddressOf builds a new delegate that compares equal to the one
            ' added in the constructor, because both have the same target instance and method, so
            ' the subscription from New is removed.
            If disposing Then
                RemoveHandler SharedConnectionSettingsChanged, AddressOf OnSharedConnectionSettingsChanged
                RemoveHandler SharedScanParamsChanged, AddressOf OnSharedScanParamsChanged
                RemoveHandler SharedHotKeyChanged, AddressOf OnSharedHotKeyChanged
                RemoveHandler SharedReaderStatusUpdated, AddressOf OnSharedReaderStatusUpdated
                RemoveHandler SharedTagScanned, AddressOf OnSharedTagScanned
                RemoveHandler SharedTagListUpdated, AddressOf OnSharedTagListUpdated
                RemoveHandler SharedOutputFormatSettingsChanged, AddressOf OnOutputFormatSettingsChanged
                RemoveHandler SharedKeyboardOutputSettingsChanged, AddressOf OnKeyboardOutputSettingsChanged
                RemoveHandler SharedAdvantexSettingsChanged, AddressOf OnAdvantexSettingsChanged
                RemoveHandler SharedFileOutputSettingsChanged, AddressOf OnFileOutputSettingsChanged
                RemoveHandler SharedStatisticsUpdated, AddressOf OnStatisticsUpdated
            End If
            ' The flag is set even when disposing is False, so a later Dispose(True) would skip
            ' the RemoveHandler calls.
            m_blnDisposed = True
        End If
    End Sub
    ''' <summary>
    ''' Once this returns, the shared events no longer reference this instance, and further
    ''' dispatches will not raise its events.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime to skip finalizing this object because cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
End Class
