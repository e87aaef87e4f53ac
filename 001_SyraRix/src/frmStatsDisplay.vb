''' <summary>
''' Shows the tags visible now and the distinct tags seen, kept current from the messenger's
''' StatisticsUpdated, which may arrive on any thread.
''' </summary>
Public Class frmStatsDisplay

    Private WithEvents m_amMessenger As New ApplicationMessenger

    Private Sub m_amMessenger_StatisticsUpdated(sender As Object, e As StatisticsUpdatedEventArgs) Handles m_amMessenger.StatisticsUpdated
        If Me.IsHandleCreated Then
            Me.BeginInvoke(New MethodInvoker(Sub() ShowStatistics(e.TagsVisible, e.TagsEmitted)))
        End If
    End Sub

    Private Sub ShowStatistics(lngTagsVisible As Long, lngTagsEmitted As Long)
        Me.lblTagsVisible.Text = "Tags visible: " & lngTagsVisible
        Me.lblTagsEmitted.Text = "Distinct tags seen: " & lngTagsEmitted
    End Sub

End Class
