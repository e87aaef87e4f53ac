''' <summary>
''' Mutable record of one tag's reads; Reader fills the timing fields, with ExpireDecay =
''' TimeUntilExpire / TagLifetime, which is 1.0 right after a read.
''' </summary>
Public Class Tag

    Public Property TagID As Byte()
    Public Property AntennaIndex As Integer
    Public Property FirstSeen As Date
    Public Property LastSeen As Date
    Public Property TimeUntilExpire As TimeSpan
    Public Property ExpireDecay As Single

    Public Sub New(abytTagID() As Byte, intAntennaIndex As Integer)
        Me.TagID = abytTagID
        Me.AntennaIndex = intAntennaIndex
    End Sub

End Class
