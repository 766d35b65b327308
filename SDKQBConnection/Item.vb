''' <summary>
''' Holds one item record as plain string fields, each empty by default, with constants naming its
''' table on the QB side ("Item"), on the database side ("item") and in the table enumeration. There
''' are no methods; callers set and read the fields directly. Operation alone starts as "add", so a
''' new instance is marked for adding until changed.
''' </summary>
Public Class Item
    'TYPE OF AGGREGATES BELONGING TO AN ITEM.
#Region "Table Definition"
    'TABLE FIELDS
    Public Const TableNameQB As String = "Item"
    Public Const TableNameDB As String = "item"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.item
#End Region

#Region "Public Properties"
    Public ListID As String = ""
    Public Name As String = ""
    Public FullName As String = ""
    Public BarCodeValue As String = ""
    Public AssignEvenIfUsed As String = ""
    Public AllowOverride As String = ""
    Public IsActive As String = ""
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Sublevel As String = ""
    Public ItemDesc As String = ""
    Public UnitOfMeasureSetRef_ListID As String = ""
    Public UnitOfMeasureSetRef_FullName As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public UserData As String = ""
    Public Operation As String = "add"


#End Region
End Class
