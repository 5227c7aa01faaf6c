Namespace AppController
    ''' <summary>
    ''' Values run 1, 2, 3; none equals the default 0.
    ''' </summary>
    Public Enum LogLevel
        AllMessages = 1
        InfoMessages
        ExceptionsOnly
    End Enum
End Namespace
