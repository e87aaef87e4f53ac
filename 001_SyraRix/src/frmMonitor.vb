' Shows the tags pushed by an ApplicationMessenger in a list view. Each TagListUpdated event is
' queued onto the UI thread, where UpdateTagList reconciles the rows against the new array by
' object identity. Rows are added at the top, refreshed with their antenna index and a grey shade
' taken from ExpireDecay, and removed once their tag is absent.
Option Strict On
Imports InTheHand.Net


Public Class frmMonitor
    Public Sub New()
        InitializeComponent()
        m_amMessenger = New ApplicationMessenger
    End Sub
    Private WithEvents m_amMessenger As ApplicationMessenger

    Private Sub m_amMessenger_TagListUpdated(ByVal sender As Object, ByVal e As TagListUpdatedEventArgs) Handles m_amMessenger.TagListUpdated
        ' The event can arrive off the UI thread, so the update is queued with BeginInvoke; any
        ' exception the update throws is discarded by the empty Catch.
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             Try
                                                 UpdateTagList(e.Tags)
                                             Catch
                                             End Try
                                         End Sub))
    End Sub
    Private Sub UpdateTagList(ByVal atTags As Tag())
        Dim li As System.Windows.Forms.ListViewItem
        Dim t As Tag
        Dim rgb As Integer
        Dim lstRemovals As New List(Of ListViewItem)
        Dim bfound As Boolean

        For Each t In atTags
            bfound = False
            For Each li In lvTags.Items
                ' Matching uses Is (reference identity), so a row survives only if the very same
                ' Tag instance is sent again.
                If li.Tag Is t Then
                    ' The shade comes from ExpireDecay clamped to 0..255: a decay of 0 gives
                    ' black, 0.6 gives (1-0.6)*255 = 102, a mid grey, and 1 or more gives white.
                    rgb = CType(Math.Min(255, Math.Max(0, (1 - t.ExpireDecay) * 255)), Integer)
                    li.ForeColor = Color.FromArgb(rgb, rgb, rgb)
                    li.SubItems(1).Text = CStr(t.AntennaIndex)
                    bfound = True
                    Exit For
                End If
            Next
            If Not bfound Then
                li = New ListViewItem(BytesToHexString(t.TagID))
                li.SubItems.Add(CStr(t.AntennaIndex))
                rgb = CType(Math.Min(255, Math.Max(0, (1 - t.ExpireDecay) * 255)), Integer)
                li.ForeColor = Color.FromArgb(rgb, rgb, rgb)
                li.Tag = t
                lvTags.Items.Insert(0, li)
            End If
        Next
        'remove any that were NOT in the current tag list
        For Each li In lvTags.Items
            bfound = False
            For Each t In atTags
                If li.Tag Is t Then
                    bfound = True
                    Exit For
                End If
            Next
            If Not bfound Then lstRemovals.Add(li)
        Next
        ' Rows are collected first and removed here, because removing items inside the For Each
        ' over lvTags.Items would change the collection while it is enumerated.
        For Each li In lstRemovals
            lvTags.Items.Remove(li)
        Next
    End Sub
End Class
