''' <summary>
''' Holds a short item record of string fields, all empty by default, naming the QB table "Item" and
''' the database table "items".
''' </summary>
Public Class Items
#Region "Table Definition"
    'TABLE FIELDS
    Public Const TableNameQB As String = "Item"
    Public Const TableNameDB As String = "items"
#End Region

#Region "Table Properties"
    'TABLE FIELDS
    Public ListID As String = ""
    Public FullName As String = ""
    Public TableName As String = ""
    Public BarCodeValue As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""
#End Region
End Class
