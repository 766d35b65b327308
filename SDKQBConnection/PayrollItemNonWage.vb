''' <summary>
''' Holds one record's values as public string fields that start as empty strings rather than
''' Nothing, with each account reference split into a ListID and FullName pair.
''' </summary>
Public Class PayrollItemNonWage
    Public ListID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public Name As String = ""
    Public IsActive As String = ""
    Public NonWageType As String = ""
    Public ExpenseAccountRef_ListID As String = ""
    Public ExpenseAccountRef_FullName As String = ""
    Public LiabilityAccountRef_ListID As String = ""
    Public LiabilityAccountRef_FullName As String = ""
    Public UserData As String = ""

End Class
