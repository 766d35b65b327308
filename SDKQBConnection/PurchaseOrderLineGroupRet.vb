''' <summary>
''' One item group line of a purchase order with the lines of the group. Every field is text and ""
''' means not set.
''' </summary>
Public Class PurchaseOrderLineGroupRet

    Public purchaseOrderLineRetList As New List(Of PurchaseOrderLineRet)
    Public TxnLineID As String = ""
    Public ItemGroupRef_ListID As String = ""
    Public ItemGroupRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public IsPrintItemsInGroup As String = ""
    Public TotalAmount As String = ""
    Public ServiceDate As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    Public SeqNum As Integer = -1

End Class
