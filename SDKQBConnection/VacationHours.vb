''' <summary>
''' Holds two table-name constants, a parent key defaulting to empty and a sequence number
''' defaulting to -1.
''' </summary>
Public Class VacationHours

    Public Const TableNameQB As String = "VacationHours"
    Public Const TableNameDB As String = "vacationhoursret"

    Public PARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1


End Class
