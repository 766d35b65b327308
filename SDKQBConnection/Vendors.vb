' Declares the vendor table's fixed names and permission flags, the result lists and status fields
' that the query functions fill, the events they raise, and the error list that GetErrorList
' exposes.
Imports SDKDatabase
Imports SDKQBConnection.Module_SDKCore

Partial Public Class Vendors

#Region "Constants"
    Public Const TableNameQB As String = "Vendor"
    ' Set while RefreshFromQB or a modify's refresh writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "vendor"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Vendor
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
#End Region

#Region "Private Declarations"

#End Region
    ''' <summary>
    ''' Replaced with a new list at the start of each query and returned to the caller on success.
    ''' </summary>
    Public vendorList As List(Of Vendor) = New List(Of Vendor)
    Public vendorListToUpd As List(Of Vendor) = New List(Of Vendor)
    Public StatusCode As String = ""
    Public StatusSeverity As String = ""
    Public StatusMessage As String = ""
    Private mRecordCount As Integer = 0
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
    Public Event ErrorEvent As ErrorEventEventHandler
    ''' <summary>
    ''' A new list is assigned, so a list obtained earlier from GetErrorList keeps its old entries.
    ''' </summary>
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub
    Public ReadOnly Property GetErrorList() As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property
    Private errorList As New List(Of ErrorClass)
    Private mResponseQueue As New Queue(Of String)
    Private mVendorParsedQueue As New Queue(Of List(Of Vendor))
End Class
