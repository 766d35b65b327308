' Delegate signatures for reporting cancellation, error messages, progress as records sent out of
' a total, and status text.
Partial Public Class PurchaseOrders

    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(_Message As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

End Class
