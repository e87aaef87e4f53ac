''' <summary>
''' Event data that holds a Tag array, stored and returned as the same array reference.
''' </summary>
Public Class TagListUpdatedEventArgs
    Inherits EventArgs

    Private _Tags As Tag()
    Public ReadOnly Property Tags As Tag()
        Get
            Return Me._Tags
        End Get
    End Property

    Public Sub New(atTags As Tag())
        Me._Tags = atTags
    End Sub

End Class
