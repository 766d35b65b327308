''' <summary>
''' One form template (invoice, estimate, ...). Templates are only read from QuickBooks.
''' </summary>
Public Class Template

    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public TemplateType As String = ""
    Public UserData As String = ""

End Class
