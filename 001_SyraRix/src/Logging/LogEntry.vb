Namespace Global.Valtatia.Logging
    Public Class LogEntry
        Public ReadOnly Property Timestamp As Date
        Public ReadOnly Property Level As LogLevel
        Public ReadOnly Property Tag As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property Exception As Exception
        ''' <summary>
        ''' Each entry gets its own empty dictionary.
        ''' </summary>
        Public ReadOnly Property CustomProperties As New Dictionary(Of String, String)

        ''' <summary>
        ''' Timestamp is local time at construction. Text becomes empty when given Nothing, while
        ''' Tag and Exception may stay Nothing.
        ''' </summary>
        Public Sub New(llLevel As LogLevel, strTag As String, strText As String, ex As Exception)
            Me.Timestamp = Date.Now
            Me.Level = llLevel
            Me.Tag = strTag
            Me.Text = If(strText, String.Empty)
            Me.Exception = ex
        End Sub
    End Class
End Namespace
