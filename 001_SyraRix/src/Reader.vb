' Base for tag readers: a subclass drives hardware or a simulation, reports each raw read through
' OnTagSeen and ends each polling pass with OnScanLoopComplete. OnTagSeen adds unseen IDs to a
' shared tag list and dispatches a scanned message, or refreshes an existing entry.
' OnScanLoopComplete drops entries older than TagLifetime, recomputes each survivor's expiry
' fraction and publishes a snapshot. The list, the antenna settings and Status are guarded by
' locking the instance, which a subclass also locks when it reads the settings. The first Dispose
' runs the subclass's Destroy.
Imports Valtatia.Logging

Public MustInherit Class Reader
    Implements IDisposable

    Protected Const NUM_ANTENNAS As Integer = 4
    Protected Const QUERY_INTERVAL As Integer = 100
    ''' <summary>
    ''' Milliseconds a reader thread waits after an error before it connects again.
    ''' </summary>
    Protected Const RETRY_INTERVAL As Integer = 1000

    Protected m_intAntennaPower As Integer = 100
    ''' <summary>
    ''' Declared with upper bound 3, so valid indexes are 0 to 3; any other index makes
    ''' AntennaEnable throw IndexOutOfRangeException.
    ''' </summary>
    Protected m_ablnAntennaEnable(3) As Boolean

    ''' <summary>
    ''' Milliseconds a tag stays listed after its last read; also the divisor of ExpireDecay.
    ''' </summary>
    Protected m_intTagLifetime As Integer = 2000

    Private m_rseStatus As ReaderStatusEnum
    ''' <summary>
    ''' Tags currently in range, added in OnTagSeen and pruned in OnScanLoopComplete; each access
    ''' holds the instance lock.
    ''' </summary>
    Private m_lstTagList As New List(Of Tag)

    Protected Sub New()
    End Sub

    Public MustOverride Sub Begin()

    Public Property AntennaPower As Integer
        Get
            SyncLock Me
                Return Me.m_intAntennaPower
            End SyncLock
        End Get
        Set(value As Integer)
            SyncLock Me
                Me.m_intAntennaPower = value
            End SyncLock
        End Set
    End Property

    Public Property AntennaEnable(intindex As Integer) As Boolean
        Get
            SyncLock Me
                Return Me.m_ablnAntennaEnable(intindex)
            End SyncLock
        End Get
        Set(value As Boolean)
            SyncLock Me
                Me.m_ablnAntennaEnable(intindex) = value
            End SyncLock
        End Set
    End Property

    Public Property TagLifetime As Integer
        Get
            SyncLock Me
                Return Me.m_intTagLifetime
            End SyncLock
        End Get
        Set(value As Integer)
            SyncLock Me
                Me.m_intTagLifetime = value
            End SyncLock
        End Set
    End Property

    Public Overridable Property Status As ReaderStatusEnum
        Get
            SyncLock Me
                Return Me.m_rseStatus
            End SyncLock
        End Get
        Protected Set(value As ReaderStatusEnum)
            ' The change is recorded under the lock but dispatched after the lock is released, and
            ' setting the status it already has dispatches nothing.
            Dim blnUpdate As Boolean

            SyncLock Me
                If Me.m_rseStatus <> value Then
                    Me.m_rseStatus = value
                    blnUpdate = True
                End If
            End SyncLock

            If blnUpdate Then
                ApplicationMessenger.DispatchReaderStatusUpdated(value)
            End If
        End Set
    End Property

    Public Overridable Sub Reconnect()
        ' Nothing to do unless overriden
    End Sub

    Public Overridable Sub Reconfigure()
        ' Nothing to do unless overriden
    End Sub

    ''' <summary>
    ''' Called once per raw read. A new ID becomes a Tag with full lifetime and decay 1.0. A repeat
    ''' read only refreshes LastSeen, and because LastSeen is now, TimeUntilExpire becomes
    ''' TagLifetime and ExpireDecay 1.0 again. Any exception is swallowed.
    ''' </summary>
    Protected Sub OnTagSeen(abytTagID() As Byte, intAntennaIndex As Integer)
        Try
            SyncLock Me
                Dim dtNow As Date = Date.UtcNow
                Dim dtTagAgeBoundary As Date = dtNow.AddMilliseconds(-Me.m_intTagLifetime)

                ' With the scanner disabled in settings, reads are dropped and the list is
                ' emptied, so the next OnScanLoopComplete publishes an empty array.
                If modMain.Settings.EnableScanner Then
                    Dim tagCurrent As Tag = Me.GetTag(abytTagID)

                    If tagCurrent Is Nothing Then
                        tagCurrent = New Tag(abytTagID, intAntennaIndex) With {
                            .FirstSeen = dtNow,
                            .LastSeen = dtNow,
                            .TimeUntilExpire = TimeSpan.FromMilliseconds(Me.m_intTagLifetime),
                            .ExpireDecay = 1.0F
                        }

                        Me.m_lstTagList.Add(tagCurrent)
                        ' Runs while the lock is still held, so handlers of the scanned message
                        ' execute under the instance lock and block the property accessors until
                        ' they return.
                        Me.EmitTagScan(tagCurrent.TagID, tagCurrent.AntennaIndex)

                    Else
                        tagCurrent.LastSeen = dtNow
                        tagCurrent.TimeUntilExpire = tagCurrent.LastSeen - dtTagAgeBoundary
                        tagCurrent.ExpireDecay = tagCurrent.TimeUntilExpire.TotalMilliseconds / Me.m_intTagLifetime
                    End If
                Else
                    Me.m_lstTagList.Clear()
                End If
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ends one polling pass by pruning, aging and publishing the list. With TagLifetime 2000, a
    ''' tag last seen 500 ms ago gets TimeUntilExpire 1500 ms and ExpireDecay 0.75, and one seen
    ''' 2000 ms or more ago is removed.
    ''' </summary>
    Protected Sub OnScanLoopComplete()
        Dim atUpdated() As Tag

        SyncLock Me
            Dim dtTagAgeBoundary As Date = Date.UtcNow.AddMilliseconds(-Me.m_intTagLifetime)
            Dim intIndex As Integer

            Try
                ' The index advances only when nothing was removed, because RemoveAt shifts the
                ' next item into the current slot.
                intIndex = 0

                Do While intIndex < Me.m_lstTagList.Count
                    If Me.m_lstTagList.Item(intIndex).LastSeen <= dtTagAgeBoundary Then
                        Me.m_lstTagList.RemoveAt(intIndex)
                    Else
                        intIndex += 1
                    End If
                Loop
            Catch
            End Try

            ' Calculate lease fraction

            Try
                For Each tCurrent As Tag In Me.m_lstTagList
                    tCurrent.TimeUntilExpire = tCurrent.LastSeen - dtTagAgeBoundary
                    tCurrent.ExpireDecay = tCurrent.TimeUntilExpire.TotalMilliseconds / Me.m_intTagLifetime
                Next
            Catch
            End Try

            ' The array copy is taken under the lock, so the dispatch below can run outside it. It
            ' still holds the same Tag objects, whose fields later passes keep updating.
            atUpdated = Me.m_lstTagList.ToArray()
        End SyncLock

        ApplicationMessenger.DispatchSharedTagListUpdated(atUpdated)
    End Sub

    ''' <summary>
    ''' Linear search using ArraysEqual; OnTagSeen adds a Tag only when this returns Nothing, so
    ''' each matching ID is held once.
    ''' </summary>
    Private Function GetTag(abytTagID() As Byte) As Tag
        For Each tagTest As Tag In Me.m_lstTagList
            If ArraysEqual(tagTest.TagID, abytTagID) Then
                Return tagTest
            End If
        Next

        Return Nothing
    End Function

    Private Sub EmitTagScan(abytTagID() As Byte, intAntennaIndex As Integer)
        Log.LogDebug(
            "Reader",
            String.Format("Obtained tag ID {0} on antenna {1}", BytesToHexString(abytTagID), intAntennaIndex),
            Nothing)

        ' Emit an event so that any caller can find the tag ID

        ApplicationMessenger.DispatchSharedTagScanned(abytTagID, intAntennaIndex)
    End Sub

    Protected Overridable Sub Destroy()
    End Sub

#Region "IDisposable Support"

    Private m_blnDisposed As Boolean ' To detect redundant calls

    ' IDisposable
    Private Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls do nothing, so Destroy runs at most once.
        If Not Me.m_blnDisposed Then
            If disposing Then
                Me.Destroy()
            End If

            Me.m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) 
        Dispose(True)
    End Sub

#End Region

End Class
