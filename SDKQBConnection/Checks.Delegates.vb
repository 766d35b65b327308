' Defines delegate signatures for progress (sent and total counts), status text and cancellation
' notices.
Partial Public Class Checks

    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

    Public Delegate Sub CancelEventEventHandler()
End Class
