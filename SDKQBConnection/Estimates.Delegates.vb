' Declares delegate types nested in Estimates for cancellation, error-message, record-count and
' status-text callbacks.
#Const QBFC = False

Partial Public Class Estimates
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' Handlers receive two counts, sent and total, for example 3 and 10.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
End Class
