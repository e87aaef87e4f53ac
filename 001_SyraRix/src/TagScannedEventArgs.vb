''' <summary>
''' Event data for one tag read: the ID bytes, kept as the caller's array, and the antenna index,
''' both fixed at construction.
''' </summary>
Public Class TagScannedEventArgs
    Inherits EventArgs

    Private _TagID() As Byte
    Public ReadOnly Property TagID As Byte()
        Get
            Return Me._TagID
        End Get
    End Property

    Private _AntennaIndex As Integer
    Public ReadOnly Property AntennaIndex As Integer
        Get
            Return Me._AntennaIndex
        End Get
    End Property

    Public Sub New(abytTagID() As Byte, intAntennaIndex As Integer)
        Me._TagID = abytTagID
        Me._AntennaIndex = intAntennaIndex
    End Sub

End Class
