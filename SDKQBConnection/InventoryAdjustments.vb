''' <summary>
''' The InventoryAdjustment table as QBInterface holds it: only the events that QBInterface handles.
''' </summary>
Public Class InventoryAdjustments

    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

End Class
