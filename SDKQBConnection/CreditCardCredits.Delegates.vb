' Declares callback signatures for record-count progress, status text and cancellation
' notifications.
Partial Public Class CreditCardCredits

#Region "Event"

    ''' <summary>
    ''' Passes a sent count alongside a total, e.g. 3 of 10.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)
    Public Delegate Sub CancelEventEventHandler()


#End Region

#Region "Structure"

#End Region

End Class
