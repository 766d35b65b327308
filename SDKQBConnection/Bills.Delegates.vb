' Declares delegate signatures in Bills for error, status, cancellation and record-count
' notifications.
Imports Enumerations
Imports SDKDatabase

Partial Public Class Bills

#Region "Delegates"
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Passes records sent and the total, so handlers can show progress, e.g. 25 of 100.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)

#End Region

End Class
