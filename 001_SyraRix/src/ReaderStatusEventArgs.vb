''' <summary>
''' Carries the reader's new status. It is fixed at construction and cannot change afterwards.
''' </summary>
Public Class ReaderStatusEventArgs
    Inherits EventArgs

    Private _ReaderStatus As ReaderStatusEnum

    Public ReadOnly Property ReaderStatus As ReaderStatusEnum
        Get
            Return _ReaderStatus
        End Get
    End Property

    ''' <summary>
    ''' Create a new ReaderStatusEventArgs
    ''' </summary>
    ''' <param name="rseReaderStatus">New Reader Status</param>
    Public Sub New(ByVal rseReaderStatus As ReaderStatusEnum)
        _ReaderStatus = rseReaderStatus
    End Sub
End Class
