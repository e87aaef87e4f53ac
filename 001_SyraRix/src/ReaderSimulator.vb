''' <summary>
''' Simulates a reader with ten tags of random IDs, driven by a one-shot timer every 100 ms. Each
''' tick picks the tags that appear, feeds each through OnTagSeen on antenna 0 and closes the pass
''' with OnScanLoopComplete. It then reschedules the timer, so ticks never overlap. Destroy disposes
''' the timer and moves the status through Disconnecting to Idle.
''' </summary>
Public Class ReaderSimulator
    Inherits Reader

    Private m_tTimer As Threading.Timer

    Private m_lstTagList As New List(Of Tag)

    Private Class TagCacheEntry
        Public Property TagID As Byte()
        ''' <summary>
        ''' Ticks of continued reads left; at 0 the tag is absent unless picked again.
        ''' </summary>
        Public Property Countdown As Integer

        Public Sub New(abytTagID As Byte())
            Me.TagID = abytTagID
        End Sub
    End Class

    Private m_lstTagCache As New List(Of TagCacheEntry)

    Private m_rRandom As Random

    Public Sub New()
        Dim abytTagID As Byte(),
            abytTagSuffix(5) As Byte

        Me.m_rRandom = New Random()

        For intTag As Integer = 0 To 9
            Me.m_rRandom.NextBytes(abytTagSuffix)

            ' Twelve-byte ID: a fixed four-byte prefix, two zero bytes, then the six random bytes
            ' copied in at offset 6.
            abytTagID = {&HE2, &H80, &H11, &H70, 0, 0, 0, 0, 0, 0, 0, 0}

            Array.Copy(abytTagSuffix, 0, abytTagID, 6, 6)
            Me.m_lstTagCache.Add(New TagCacheEntry(abytTagID))
        Next
    End Sub

    Public Overrides Sub Begin()
        Me.Status = ReaderStatusEnum.Scanning

        Me.m_tTimer = New Threading.Timer(
            AddressOf Me.TimerCallback,
            Nothing,
            TimeSpan.FromMilliseconds(100),
            TimeSpan.FromMilliseconds(-1))
    End Sub

    Private Sub TimerCallback()
        Dim lstTagIDs As New List(Of Byte())

        Try
            For Each tceCurrent As TagCacheEntry In Me.m_lstTagCache
                If tceCurrent.Countdown > 0 Then
                    tceCurrent.Countdown -= 1
                    lstTagIDs.Add(tceCurrent.TagID)

                ElseIf Me.m_rRandom.NextDouble() > 0.99 Then
                    ' About a 1% chance per tick. The Double is rounded into the Integer
                    ' Countdown, 0 to 10: NextDouble 0.37 gives 3.7, rounded to 4, so the tag is
                    ' reported on this tick and the next four.
                    tceCurrent.Countdown = Me.m_rRandom.NextDouble() * 10
                    lstTagIDs.Add(tceCurrent.TagID)
                End If
            Next

            Me.ProcessTags(lstTagIDs)
        Catch
        End Try

        Try
            ' Destroy sets the field to Nothing, which stops the rescheduling.
            If Me.m_tTimer IsNot Nothing Then
                Me.m_tTimer.Change(TimeSpan.FromMilliseconds(100), TimeSpan.FromMilliseconds(-1))
            End If
        Catch
        End Try
    End Sub

    Private Sub ProcessTags(lstTagIDs As List(Of Byte()))
        For Each abytTagID As Byte() In lstTagIDs
            Me.OnTagSeen(abytTagID, 0)
        Next

        Me.OnScanLoopComplete()
    End Sub

    Private Function GetTag(abytTagID() As Byte) As Tag
        For Each tagTest As Tag In Me.m_lstTagList
            If ArraysEqual(tagTest.TagID, abytTagID) Then
                Return tagTest
            End If
        Next

        Return Nothing
    End Function

    Protected Overrides Sub Destroy()
        Me.Status = ReaderStatusEnum.Disconnecting

        If Me.m_tTimer IsNot Nothing Then
            Me.m_tTimer.Dispose()
            Me.m_tTimer = Nothing
        End If

        Me.Status = ReaderStatusEnum.Idle
    End Sub

End Class
