Public Module Globals_SDKDB

    Public gLog As New Enumerations.LSLogFile()
    ''' <summary>
    ''' Severity codes passed to gLog.LogEntry as the first argument, as in SDKQBConnection.
    ''' </summary>
    Public gError As String = "E"
    Public gInfo As String = "I"

End Module
