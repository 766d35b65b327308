''' <summary>
''' Top-level container for a report: an ordered list of rows, created empty with each instance.
''' </summary>
Public Class ReportData

    Public rows As New List(Of ReportRow)

End Class
