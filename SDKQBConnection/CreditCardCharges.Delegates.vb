' Declares delegate signatures for status text, record progress and cancellation handlers.
Option Explicit On
Option Strict On

Imports EnumerationsAndAttributes

Partial Public Class CreditCardCharges
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    ''' <summary>
    ''' Handlers receive the count sent and the total count.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()

End Class
