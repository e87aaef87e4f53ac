''' <summary>
''' Event data that carries one Boolean, fixed at construction and read back through Value.
''' </summary>
Public Class BooleanEventArgs
    Inherits EventArgs

    Private _Value As Boolean
    Public ReadOnly Property Value As Boolean
        Get
            Return Me._Value
        End Get
    End Property

    Public Sub New(blnValue As Boolean)
        Me._Value = blnValue
    End Sub

End Class
