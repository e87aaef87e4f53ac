Namespace Global.Valtatia.Logging
    ''' <summary>
    ''' Declared order sets severity, Debug lowest and Error highest.
    ''' </summary>
    Public Enum LogLevel
        Debug
        Info
        Warning
        [Error]
    End Enum
End Namespace
