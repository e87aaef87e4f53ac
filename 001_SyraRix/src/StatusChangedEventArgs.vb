''' <summary>
''' Event data that carries one ReaderStatusEnum value, fixed at construction and read back through
''' Status.
''' </summary>
Public Class StatusChangedEventArgs
    Inherits EventArgs

    Private _Status As ReaderStatusEnum
    Public ReadOnly Property Status As ReaderStatusEnum
        Get
            Return Me._Status
        End Get
    End Property

    Public Sub New(rseStatus As ReaderStatusEnum)
        Me._Status = rseStatus
    End Sub

End Class
