''' <summary>
''' Plain data holder: four string fields start empty, and both DateDrivenTerms and StandardTerms
''' members are created with each instance, never Nothing initially.
''' </summary>
Public Class Terms
    Public ListID As String = ""
    Public Name As String = ""
    Public TableName As String = ""
    Public UserData As String = ""
    Public dateDrivenTerms As New DateDrivenTerms
    Public standardTerms As New StandardTerms
End Class
