''' <summary>
''' Error raised when the reader answers with a failure status. The one-argument constructor gets
''' its message from Helpers.GetErrorText, the other uses the given text, and both keep the code.
''' </summary>
Public Class ReaderException
    Inherits Exception

    Public ReadOnly Property ErrorCode As ErrorCodeEnum

    Friend Sub New(eceErrorCode As ErrorCodeEnum)
        MyBase.New(Helpers.GetErrorText(eceErrorCode))

        Me.ErrorCode = eceErrorCode
    End Sub

    Friend Sub New(strMessage As String, eceErrorCode As ErrorCodeEnum)
        MyBase.New(strMessage)

        Me.ErrorCode = eceErrorCode
    End Sub
End Class
