''' <summary>
''' Carries one queued item of a TaskThread.
''' </summary>
Public Class RequestTaskRunEventArgs(Of T)
    Inherits EventArgs

    Public ReadOnly Property Data As T

    Public Sub New(tData As T)
        Me.Data = tData
    End Sub
End Class
