''' <summary>
''' Carries one Tag; raised once for each tag frame while an inventory runs.
''' </summary>
Public Class TagDiscoveredEventArgs
    Inherits EventArgs

    Public ReadOnly Property Tag As Tag

    Friend Sub New(tTag As Tag)
        Me.Tag = tTag
    End Sub
End Class
