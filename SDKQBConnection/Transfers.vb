' Declares the members shared by the populate, refresh, update and parse parts of Transfers:
' table-name constants, the status, record and cancel events, the working lists, and the two
' queues that pass replies and parsed pages to the threaded populate.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Public Class Transfers
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()
    Public transferList As New List(Of Transfer)
    Public transferListToUpd As New List(Of Transfer)
    Public Const TableNameQB As String = "Transfer"
    Public Const TableNameDB As String = "transfer"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Transfer
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' Running count of records received during the paged populates.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler

    Private mResponseQueue As New Queue(Of String)
    Private mTransferParsedQueue As New Queue(Of List(Of Transfer))

End Class
