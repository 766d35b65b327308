' Holds one cell of a report row: its column ID, types and text value.
Imports SDKQBConnection.Enumerations

Public Class ReportColumn

    Public colID As Integer
    Public dataType As qbColumnsDataType
    Public titleRow As Integer = -1
    Public colValue As String = ""
    Public colType As qbReportColType

End Class
