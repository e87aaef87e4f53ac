''' <summary>
''' Read-only snapshot of the tag counters, both counted since starting.
''' </summary>
Public Class StatisticsUpdatedEventArgs
    Private _TagsVisible As Long
    Private _TagsEmitted As Long

    Public ReadOnly Property TagsVisible As Long
        Get
            Return _TagsVisible
        End Get
    End Property

    Public ReadOnly Property TagsEmitted As Long
        Get
            Return _TagsEmitted
        End Get
    End Property

    ''' <summary>
    ''' Creates a new StatisticsUpdatedEventArgs
    ''' </summary>
    ''' <param name="lngTagsVisible">Number of different, visible tags since starting</param>
    ''' <param name="lngTagsEmitted">Raw number of tags being seen</param>
    Public Sub New(ByVal lngTagsVisible As Long, ByVal lngTagsEmitted As Long)
        ' For example, one tag read three times gives TagsVisible 1 and TagsEmitted 3.
        _TagsVisible = lngTagsVisible
        _TagsEmitted = lngTagsEmitted
    End Sub
End Class
