' Holds one report row: its category, type, text value, number and its column cells in order.
Imports SDKQBConnection.Enumerations

Public Class ReportRow

    Public rowCategory As qbRowCategory
    Public rowType As qbRowType
    Public rowValue As String = ""
    Public rowNumber As Integer = -1

    Public coldata As New List(Of ReportColumn)

End Class
