''' <summary>
''' Event arguments holding one block of received bytes; the array passed in is stored as the same
''' reference.
''' </summary>
Friend Class DataReceivedEventArgs
    Inherits EventArgs

    Public ReadOnly Property Data As Byte()

    Friend Sub New(abytData As Byte())
        Me.Data = abytData
    End Sub
End Class
