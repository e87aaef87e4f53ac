Namespace Global.Valtatia.Logging
    ''' <summary>
    ''' Receives every entry at or above its MinLogLevel, on the thread that logged it.
    ''' </summary>
    Public Interface ILogListener
        ReadOnly Property MinLogLevel As LogLevel

        Sub WriteLog(leEntry As LogEntry)
    End Interface
End Namespace
