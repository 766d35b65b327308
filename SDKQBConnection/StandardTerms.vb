''' <summary>
''' Holds one standard terms record as plain text fields, each starting as "", including due days,
''' discount days and discount percent.
''' </summary>
Public Class StandardTerms

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""

    '-- Class specific fields
    Public StdDueDays As String = ""
    Public StdDiscountDays As String = ""
    Public DiscountPct As String = ""

End Class
