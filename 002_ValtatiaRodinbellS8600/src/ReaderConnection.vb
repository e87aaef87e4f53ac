''' <summary>
''' A byte link to one reader. Read returns exactly the count asked for, or throws
''' TimeoutException when the bytes do not come in time.
''' </summary>
Friend MustInherit Class ReaderConnection
    Implements IDisposable

    Public MustOverride ReadOnly Property Connected As Boolean

    Public MustOverride Sub Connect()

    Public MustOverride Sub Disconnect()

    Public MustOverride Function Read(intNumBytes As Integer, tsTimeout As TimeSpan) As Byte()

    Public MustOverride Sub Write(abytData As Byte())

    Protected MustOverride Sub Dispose(disposing As Boolean)

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
