' Counts the tags currently visible (the length of the latest tag list) and the distinct tags
' emitted since construction. It shows both in a stats window that the constructor creates and
' shows. Both counters are Long fields updated through Interlocked, and the properties narrow them
' to Integer. StatisticsUpdated is dispatched only when the visible count changes or a tag is seen
' for the first time. Distinct tags are remembered in TagsSeenCache, which never removes an entry.
Imports Valtatia.Logging
Imports System.Threading

Public Class StatsManager
    Implements IDisposable

    Private WithEvents m_amMessenger As ApplicationMessenger

    Private m_sdDisplay As frmStatsDisplay

    Private m_lngTagsVisible As Long
    Private m_lngTagsEmitted As Long

    Private m_tscCache As TagsSeenCache

    Private m_blnDisposed As Boolean

    Public ReadOnly Property TagsVisible() As Integer
        Get
            ' CInt throws OverflowException once the count exceeds Integer.MaxValue.
            Return CInt(Interlocked.Read(m_lngTagsVisible))
        End Get
    End Property

    Public ReadOnly Property TagsEmitted() As Integer
        Get
            Return CInt(Interlocked.Read(m_lngTagsEmitted))
        End Get
    End Property

    Public Sub New()
        m_tscCache = New TagsSeenCache()

        m_sdDisplay = New frmStatsDisplay()
        m_sdDisplay.Show()

        m_amMessenger = New ApplicationMessenger()
    End Sub

    Private Sub m_amMessenger_TagListUpdated(sender As Object, e As TagListUpdatedEventArgs) Handles m_amMessenger.TagListUpdated
        Dim lngOldVisible As Long

        ' Exchange stores the new count and returns the old one in a single step. For example,
        ' going from 5 to 5 visible tags sends no update, while going from 5 to 6 does.
        lngOldVisible = Interlocked.Exchange(m_lngTagsVisible, e.Tags.LongLength)

        If e.Tags.LongLength <> lngOldVisible Then ApplicationMessenger.DispatchStatisticsUpdated(Me.TagsVisible, Me.TagsEmitted)
    End Sub

    Private Sub m_amMessenger_TagScanned(sender As Object, e As TagScannedEventArgs) Handles m_amMessenger.TagScanned
        ' Each tag ID is counted once. Later scans of the same ID leave TagsEmitted unchanged and
        ' dispatch nothing.
        If Not m_tscCache.HasSeen(e.TagID) Then
            m_tscCache.SetSeen(e.TagID)
            Interlocked.Increment(m_lngTagsEmitted)

            ApplicationMessenger.DispatchStatisticsUpdated(Me.TagsVisible, Me.TagsEmitted)
        End If
    End Sub

    Private Class TagsSeenCache

        ''' <summary>
        ''' Each bucket is keyed by the 16-bit TagHash. Every ID in a bucket has that hash, and IDs
        ''' in the same bucket are told apart by comparing their contents.
        ''' </summary>
        Private m_dicTagCache As Dictionary(Of UInt16, List(Of Byte())) = New Dictionary(Of UInt16, List(Of Byte()))

        Public Sub SetSeen(abytTagID() As Byte)
            Dim uintHash As UInt16 = TagHash(abytTagID)
            If m_dicTagCache.ContainsKey(uintHash) Then
                m_dicTagCache(uintHash).Add(abytTagID)
            Else
                ' A new bucket is created holding just this ID.
                m_dicTagCache.Add(uintHash, New List(Of Byte()) From {abytTagID})
            End If
        End Sub

        Public Function HasSeen(abytTagID() As Byte) As Boolean
            Dim uintHash As UInt16 = TagHash(abytTagID)
            Dim lstTags As List(Of Byte())

            If m_dicTagCache.ContainsKey(uintHash) Then
                lstTags = m_dicTagCache(uintHash)
            Else
                ' An empty bucket means the ID was never stored, so the byte comparison can be
                ' skipped.
                Return False
            End If

            For Each abytUnknown In lstTags
                If ArraysEqual(abytUnknown, abytTagID) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Bytes at even positions are XORed into the first scratch byte and bytes at odd positions
        ''' into the second. For example, {&amp;H12, &amp;H34, &amp;H56, &amp;H78} gives &amp;H12
        ''' Xor &amp;H56 = &amp;H44 and &amp;H34 Xor &amp;H78 = &amp;H4C, which is &amp;H4C44 on a
        ''' little-endian machine. An empty ID hashes to 0.
        ''' </summary>
        Private Function TagHash(abytTagID() As Byte) As UInt16
            Dim abytScratch(1) As Byte
            Dim intIndex As Integer
            For Each bytTagByte In abytTagID
                abytScratch(intIndex) = abytScratch(intIndex) Xor bytTagByte
                intIndex = (intIndex + 1) And 1
            Next

            Return BitConverter.ToUInt16(abytScratch, 0)
        End Function
    End Class

#Region "IDisposable Support"
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnDisposed Then
            If disposing Then
                If m_amMessenger IsNot Nothing Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If

                ' The form is closed before it is disposed. The counters and the cache are left as
                ' they are.
                If m_sdDisplay IsNot Nothing Then
                    m_sdDisplay.Close()
                    m_sdDisplay.Dispose()
                    m_sdDisplay = Nothing
                End If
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

End Class
