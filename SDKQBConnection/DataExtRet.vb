''' <summary>
''' One custom field value of a record, as DataExtDefPopulate writes it to a DataExt table. Every
''' field is held as text.
''' </summary>
Public Class DataExtRet

    Public OwnerID As String = ""
    Public DataExtName As String = ""
    Public DataExtType As String = ""
    Public DataExtValue As String = ""
    Public PARENT_IDKEY As String = ""

End Class
