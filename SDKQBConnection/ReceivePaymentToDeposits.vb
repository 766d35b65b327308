' Loads receive-payment-to-deposit transactions from QuickBooks and writes them as rows into a
' database table for whichever engine gDatabaseSchema.DbType selects. Populate does a full load
' and can first clear or rebuild the table. RefreshFromQB first removes rows for transactions that
' QuickBooks reports as deleted, then inserts the rows returned by a refresh query. Both follow
' the same order: send the request, read the status with GetAttributes, walk the XML reply into
' receivePaymenttoDepositList, then insert that list row by row. State passes through module
' globals such as gResponse, gStatusCode, gStatusMessage, gCancel and the record counters, and the
' events report progress and cancellation to the caller.
Imports System.Data.OleDb
Imports System.Xml
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKQBConnection.Module_SDKCore

Public Class ReceivePaymentToDeposits

    ''' <summary>
    ''' TableNameQB is the name passed to the QuickBooks request helpers and to NewError.
    ''' TableNameDB is the table name used by the database helpers. The INSERT statements below
    ''' hard-code the same lowercase name, so the two must be kept in step.
    ''' </summary>
    Public Const TableNameQB As String = "ReceivePaymentToDeposit"
    Public Const TableNameDB As String = "receivepaymenttodeposit"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.receivepaymenttodeposit
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Buffer between the parse phase and the database phase. Populate and RefreshFromQB replace it
    ''' with a new empty list before querying, so rows from an earlier run never carry over.
    ''' WalkReceivePaymentToDepositRet appends to it, and the per-engine populate subs iterate it.
    ''' </summary>
    Public receivePaymenttoDepositList As New List(Of ReceivePaymentToDeposit)
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised once per row before its insert, as (rows attempted so far, total rows parsed). For
    ''' three parsed rows, the listener sees 1/3, 2/3 and 3/3, even if one of those inserts then
    ''' fails.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a step finds gCancel set. The method that raises it then stops at once and
    ''' returns False or exits its loop.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Full load. It returns True only when QuickBooks answers with status "0", a database
    ''' connection opens, and the run is not cancelled during the insert phase. An empty reply, any
    ''' other status code, a failed connection, a cancel, or an exception all give False. Failures
    ''' of single rows during the insert still leave the result True.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ReceivePaymentToDeposit Table.", gMyName)
            RaiseEvent StatusEvent("Populating ReceivePaymentToDeposit Table.")
            ' The counter is shared by all tables, so it is cleared here before any progress is
            ' reported for this table.
            gRecordSent = 0
            receivePaymenttoDepositList = New List(Of ReceivePaymentToDeposit)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before each long step: the query, the parse and the insert. A
            ' cancel request therefore takes effect at the next step boundary, not in the middle
            ' of a request.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            SendRequestToQB(TableNameQB, Enumerations.qbTableName.receivepaymenttodeposit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The request helper leaves its reply in gResponse. An empty reply means the request
            ' produced nothing to parse, and gStatusMessage is logged as the reason.
            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName)
                Return False
            End If
            ' gStatusCode and gStatusMessage are read right after this call, so it must run before
            ' the status check below.
            GetAttributes(TableNameQB)
            ' The status is compared as a string. Only the exact text "0" leads to parsing and
            ' inserting, and every other code falls to the Else branch.
            If gStatusCode = "0" Then
                TracePopulateSave(TableNameQB, "")
                WalkReceivePaymentToDepositQueryRs()
                'Raise the stausEvent
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total is taken after parsing, so it is the number of parsed rows. Records
                ' skipped by a parse error are not counted.
                gtotalRecord = receivePaymenttoDepositList.Count
                gRecordSent = 0
                ' The connection is opened before the table is cleared or rebuilt. If it fails,
                ' the table is left as it was and the run is reported as cancelled.
                If Not OpenDatabaseConnection() Then
                    glog.LogEntry(gError, "Error Populating ReceivePaymentToDeposit Table. NO database connection.", gMyName)
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' AppendStartQuery is paired with AppendEndQuery below. If the run is cancelled
                ' during the inserts, the method returns before the end call, so the end call only
                ' follows a finished send.
                AppendStartQuery(TableNameDB)
                ' With gAppendData "del", the table is either rebuilt through CreateTable (when
                ' building from scratch) or emptied through DeleteRecordFromDB. Any other
                ' gAppendData value leaves existing rows in place, and the new inserts are added
                ' to them.
                If gAppendData = "del" And gCreateTablesFromScratch Then
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ElseIf gAppendData = "del" And
                        gCreateTablesFromScratch = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If
                SendResponseToDatabase()
                ' The per-engine loops raise CancelEvent themselves when they stop on gCancel.
                ' That is why it is not raised again before returning False here.
                If gCancel Then
                    Return False
                End If
                AppendEndQuery(TableNameDB)
                Return True
            Else
                ' This exact message text means QuickBooks found no matching object. That case is
                ' logged as a warning instead of an error, but the method still returns False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "ReceivePaymentToDeposit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Populating ReceivePaymentToDeposit  Table. " & gStatusMessage, gMyName)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' An exception anywhere in the run, including one from the connection or table
            ' helpers, is logged and recorded through NewError, and the method returns False.
            glog.LogEntry(gError, "Error Populating ReceivePaymentToDeposit  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load. Unlike Populate, it does not call OpenDatabaseConnection, does not clear
    ''' or rebuild the table, and does not call AppendStartQuery or AppendEndQuery. Rows go over
    ''' whatever connection objects are already set. It returns True under the same conditions as
    ''' Populate, minus the connection step.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ReceivePaymentToDeposit Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ReceivePaymentToDeposit Table.")
            gRecordSent = 0
            receivePaymenttoDepositList = New List(Of ReceivePaymentToDeposit)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Removes rows for deleted transactions before the refresh query is sent. Errors there
            ' are caught inside HandlesDeletedTxnFromQB, so a failure in that step does not stop
            ' the refresh.
            HandlesDeletedTxnFromQB()

            ' The refresh request is sent after the deleted-transaction step. The gResponse and
            ' status read below therefore belong to this request.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.receivepaymenttodeposit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePaymentToDeposit: " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkReceivePaymentToDepositQueryRs()
                'Raise the stausEvent
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = receivePaymenttoDepositList.Count
                gRecordSent = 0
                ' The refreshed rows are inserted straight away, without any delete or rebuild of
                ' the table first.
                SendResponseToDatabase()
                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' Both forms of the no-match message, with and without the table prefix, are
                ' logged as information, meaning nothing changed since the last run. They still
                ' return False, like real errors.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "ReceivePaymentToDeposit table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                ElseIf gStatusMessage = "ReceivePaymentToDeposit table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing ReceivePaymentToDeposit table. " & gStatusMessage, gMyName)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ReceivePaymentToDeposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted transactions of this type and walks the reply into
    ''' gTxnDeletedRetList. Each listed TxnID is passed to DeleteTxnRecordFromDB. The entry is
    ''' logged only when the deleted flag, read after the call, comes back True. Nothing is deleted
    ''' unless the deleted-query status is "0".
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, Enumerations.qbTableName.receivepaymenttodeposit)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                Dim deleted As Boolean
                For Each txnDeletedRetnew As TxnDeletedRet In gTxnDeletedRetList
                    DeleteTxnRecordFromDB(TableNameDB, txnDeletedRetnew.TxnID, deleted)
                    If deleted Then
                        glog.LogEntry(gInfo, CStr(txnDeletedRetnew.PrintData()), "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            ' Exceptions are logged and recorded but not rethrown, so the caller carries on with
            ' the refresh query.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ReceivePaymentToDeposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the insert routine from the configured engine. Azure uses the SQL Server path
    ''' because both go through SqlClient. A DbType not listed here matches no Case, so nothing is
    ''' sent and no error is raised.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Errors here are logged and passed to NewError. Populate and RefreshFromQB still
            ' return True afterwards.
            glog.LogEntry(gError, "Error Sending ReceivePaymentToDeposit Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts each buffered row through OleDb over oConnAccess. Each row gets its own command and
    ''' its own Try, so a failure skips only that row and the loop carries on. Rows inserted before
    ''' a cancel stay in the table.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim queryend As String = ""
        Dim query As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        For Each ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent counts attempts, including rows that later fail. gRowsAdded is
                ' raised only after ExecuteNonQuery succeeds. With five rows and one failure,
                ' gRecordSent ends at 5 and gRowsAdded grows by 4.
                gRecordSent = gRecordSent + 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                fields = ""
                values = ""
                query = "INSERT INTO receivepaymenttodeposit ( "
                ' A new command is made for each row and disposed after it runs, or in the Catch,
                ' so parameters from the previous row never leak into the next.
                commandAccess = New System.Data.OleDb.OleDbCommand

                With commandAccess
                    .Parameters.Clear()
                    ' Each non-empty property adds its column name and its placeholder in the same
                    ' branch, and empty properties are left out of the statement. For TxnID "123"
                    ' and Amount "10.50", with all else empty, the text becomes "INSERT INTO
                    ' receivepaymenttodeposit ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                    If ReceivePaymentToDeposit.TxnID <> "" Then
                        .Parameters.AddWithValue("@TxnID", ReceivePaymentToDeposit.TxnID)
                        fields = fields & "TxnID"
                        values = values & "@TxnID"
                    End If
                    If ReceivePaymentToDeposit.TxnLineID <> "" Then
                        .Parameters.AddWithValue("@TxnLineID", ReceivePaymentToDeposit.TxnLineID)
                        fields = fields & ",TxnLineID"
                        values = values & ",@TxnLineID"
                    End If
                    If ReceivePaymentToDeposit.TxnType <> "" Then
                        .Parameters.AddWithValue("@TxnType", ReceivePaymentToDeposit.TxnType)
                        fields = fields & ",TxnType"
                        values = values & ",@TxnType"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_ListID", ReceivePaymentToDeposit.CustomerRef_ListID)
                        fields = fields & ",CustomerRef_ListID"
                        values = values & ",@CustomerRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_FullName", ReceivePaymentToDeposit.CustomerRef_FullName)
                        fields = fields & ",CustomerRef_FullName"
                        values = values & ",@CustomerRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.TxnDate <> "" Then
                        ' Convert.ToDateTime parses with the current culture and Convert.ToDecimal
                        ' with the invariant culture.
                        ' A value that does not parse throws, and the catch below logs it and
                        ' skips only this row.
                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ReceivePaymentToDeposit.TxnDate))
                        fields = fields & ",TxnDate"
                        values = values & ",@TxnDate"
                    End If
                    If ReceivePaymentToDeposit.RefNumber <> "" Then
                        .Parameters.AddWithValue("@RefNumber", ReceivePaymentToDeposit.RefNumber)
                        fields = fields & ",RefNumber"
                        values = values & ",@RefNumber"
                    End If
                    ' Parsing with the invariant culture reads "1234.56" as 1234.56 on any
                    ' machine, because QuickBooks amounts use a period as the decimal mark.
                    If ReceivePaymentToDeposit.Amount <> "" Then
                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ReceivePaymentToDeposit.Amount, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",Amount"
                        values = values & ",@Amount"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_ListID", ReceivePaymentToDeposit.CurrencyRef_ListID)
                        fields = fields & ",CurrencyRef_ListID"
                        values = values & ",@CurrencyRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_FullName", ReceivePaymentToDeposit.CurrencyRef_FullName)
                        fields = fields & ",CurrencyRef_FullName"
                        values = values & ",@CurrencyRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.ExchangeRate <> "" Then
                        .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(ReceivePaymentToDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",ExchangeRate"
                        values = values & ",@ExchangeRate"
                    End If
                    If ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                        .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(ReceivePaymentToDeposit.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",AmountInHomeCurrency"
                        values = values & ",@AmountInHomeCurrency"
                    End If

                    ' The statement is finished only after all the optional columns are known. The
                    ' field and value lists always hold the same number of entries, in the same
                    ' order.
                    query &= fields & " ) " & "VALUES ( " & values & " )"
                    ' OleDb binds parameters by position, not by name. The AddWithValue calls
                    ' above must therefore stay in the same order as the placeholders, which holds
                    ' because each pair is added in one branch.
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line includes the TxnID and the full statement text, so the failing row
                ' can be found. Parameter values are not included.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & ReceivePaymentToDeposit.TxnID & ". " & query & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same row-by-row insert as the Access path, through SqlClient over oConnSQL. It serves both
    ''' SQL Server and Azure. SqlClient matches parameters by their @ names, and the same counters,
    ''' cancel check and per-row error handling apply.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim queryend As String = ""
        Dim query As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        For Each ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts the attempt before the insert runs, so progress advances even
                ' for rows that then fail.
                gRecordSent = gRecordSent + 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                fields = ""
                values = ""
                query = "INSERT INTO receivepaymenttodeposit ( "
                commandSQL = New SqlCommand

                With commandSQL
                    .Parameters.Clear()
                    If ReceivePaymentToDeposit.TxnID <> "" Then
                        .Parameters.AddWithValue("@TxnID", ReceivePaymentToDeposit.TxnID)
                        fields = fields & "TxnID"
                        values = values & "@TxnID"
                    End If
                    If ReceivePaymentToDeposit.TxnLineID <> "" Then
                        .Parameters.AddWithValue("@TxnLineID", ReceivePaymentToDeposit.TxnLineID)
                        fields = fields & ",TxnLineID"
                        values = values & ",@TxnLineID"
                    End If
                    If ReceivePaymentToDeposit.TxnType <> "" Then
                        .Parameters.AddWithValue("@TxnType", ReceivePaymentToDeposit.TxnType)
                        fields = fields & ",TxnType"
                        values = values & ",@TxnType"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_ListID", ReceivePaymentToDeposit.CustomerRef_ListID)
                        fields = fields & ",CustomerRef_ListID"
                        values = values & ",@CustomerRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_FullName", ReceivePaymentToDeposit.CustomerRef_FullName)
                        fields = fields & ",CustomerRef_FullName"
                        values = values & ",@CustomerRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.TxnDate <> "" Then
                        ' The date text is parsed with the current culture, as in the Access path.
                        ' A bad date throws into the Catch and skips only this row.
                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ReceivePaymentToDeposit.TxnDate))
                        fields = fields & ",TxnDate"
                        values = values & ",@TxnDate"
                    End If
                    If ReceivePaymentToDeposit.RefNumber <> "" Then
                        .Parameters.AddWithValue("@RefNumber", ReceivePaymentToDeposit.RefNumber)
                        fields = fields & ",RefNumber"
                        values = values & ",@RefNumber"
                    End If
                    If ReceivePaymentToDeposit.Amount <> "" Then
                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ReceivePaymentToDeposit.Amount, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",Amount"
                        values = values & ",@Amount"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_ListID", ReceivePaymentToDeposit.CurrencyRef_ListID)
                        fields = fields & ",CurrencyRef_ListID"
                        values = values & ",@CurrencyRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_FullName", ReceivePaymentToDeposit.CurrencyRef_FullName)
                        fields = fields & ",CurrencyRef_FullName"
                        values = values & ",@CurrencyRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.ExchangeRate <> "" Then
                        .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(ReceivePaymentToDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",ExchangeRate"
                        values = values & ",@ExchangeRate"
                    End If
                    If ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                        .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(ReceivePaymentToDeposit.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",AmountInHomeCurrency"
                        values = values & ",@AmountInHomeCurrency"
                    End If
                    ' The column list and placeholder list are joined here. For a row with only
                    ' TxnID and TxnDate the text is "INSERT INTO receivepaymenttodeposit (
                    ' TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                    query &= fields & " ) " & "VALUES ( " & values & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
                ' Reached only when ExecuteNonQuery did not throw, so gRowsAdded counts stored
                ' rows only.
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & ReceivePaymentToDeposit.TxnID & ". " & query & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Same row-by-row insert through the MySQL client over oConnMySQL, using @-named placeholders.
    ''' Counters, cancel check and per-row error handling match the other engines.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim queryend As String = ""
        Dim query As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        For Each ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Progress counter for RecordEvent. It is shared with any other table populated in
                ' the same run and was reset by the caller.
                gRecordSent = gRecordSent + 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                fields = ""
                values = ""
                query = "INSERT INTO receivepaymenttodeposit ( "
                commandMySQL = New MySqlCommand

                With commandMySQL
                    .Parameters.Clear()
                    If ReceivePaymentToDeposit.TxnID <> "" Then
                        .Parameters.AddWithValue("@TxnID", ReceivePaymentToDeposit.TxnID)
                        fields = fields & "TxnID"
                        values = values & "@TxnID"
                    End If
                    If ReceivePaymentToDeposit.TxnLineID <> "" Then
                        .Parameters.AddWithValue("@TxnLineID", ReceivePaymentToDeposit.TxnLineID)
                        fields = fields & ",TxnLineID"
                        values = values & ",@TxnLineID"
                    End If
                    If ReceivePaymentToDeposit.TxnType <> "" Then
                        .Parameters.AddWithValue("@TxnType", ReceivePaymentToDeposit.TxnType)
                        fields = fields & ",TxnType"
                        values = values & ",@TxnType"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_ListID", ReceivePaymentToDeposit.CustomerRef_ListID)
                        fields = fields & ",CustomerRef_ListID"
                        values = values & ",@CustomerRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CustomerRef_FullName", ReceivePaymentToDeposit.CustomerRef_FullName)
                        fields = fields & ",CustomerRef_FullName"
                        values = values & ",@CustomerRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.TxnDate <> "" Then
                        ' The date is passed as a DateTime, not as text, so the provider formats
                        ' it for the column. Text that does not parse throws before the insert.
                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ReceivePaymentToDeposit.TxnDate))
                        fields = fields & ",TxnDate"
                        values = values & ",@TxnDate"
                    End If
                    If ReceivePaymentToDeposit.RefNumber <> "" Then
                        .Parameters.AddWithValue("@RefNumber", ReceivePaymentToDeposit.RefNumber)
                        fields = fields & ",RefNumber"
                        values = values & ",@RefNumber"
                    End If
                    If ReceivePaymentToDeposit.Amount <> "" Then
                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ReceivePaymentToDeposit.Amount, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",Amount"
                        values = values & ",@Amount"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_ListID", ReceivePaymentToDeposit.CurrencyRef_ListID)
                        fields = fields & ",CurrencyRef_ListID"
                        values = values & ",@CurrencyRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                        .Parameters.AddWithValue("@CurrencyRef_FullName", ReceivePaymentToDeposit.CurrencyRef_FullName)
                        fields = fields & ",CurrencyRef_FullName"
                        values = values & ",@CurrencyRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.ExchangeRate <> "" Then
                        .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(ReceivePaymentToDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",ExchangeRate"
                        values = values & ",@ExchangeRate"
                    End If
                    If ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                        .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(ReceivePaymentToDeposit.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                        fields = fields & ",AmountInHomeCurrency"
                        values = values & ",@AmountInHomeCurrency"
                    End If
                    ' The statement holds only the columns that had values, so missing columns
                    ' take whatever the table gives them by default.
                    query &= fields & " ) " & "VALUES ( " & values & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & ReceivePaymentToDeposit.TxnID & ". " & query & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle version of the insert. Placeholders use a colon prefix, and parameters are named
    ''' without one. OracleCommand binds by position by default, so the Add calls must stay in the
    ''' same order as the placeholders, which holds because each pair is added in one branch.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim queryend As String = ""
        Dim query As String = ""
        Dim fields As String = ""
        Dim values As String = ""
        For Each ReceivePaymentToDeposit As ReceivePaymentToDeposit In receivePaymenttoDepositList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted as an attempt before the insert. gRowsAdded below counts only rows that
                ' went in.
                gRecordSent = gRecordSent + 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: ReceivePaymentToDeposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                fields = ""
                values = ""
                query = "INSERT INTO receivepaymenttodeposit ( "
                commandOracle = New OracleCommand

                With commandOracle
                    .Parameters.Clear()
                    If ReceivePaymentToDeposit.TxnID <> "" Then
                        ' The parameter name has no colon, while the placeholder in the values
                        ' list has one. That matches how Oracle names bind variables.
                        .Parameters.Add(New OracleParameter("TxnID", ReceivePaymentToDeposit.TxnID))
                        fields = fields & "TxnID"
                        values = values & ":TxnID"
                    End If
                    If ReceivePaymentToDeposit.TxnLineID <> "" Then
                        .Parameters.Add(New OracleParameter("TxnLineID", ReceivePaymentToDeposit.TxnLineID))
                        fields = fields & ",TxnLineID"
                        values = values & ",:TxnLineID"
                    End If
                    If ReceivePaymentToDeposit.TxnType <> "" Then
                        .Parameters.Add(New OracleParameter("TxnType", ReceivePaymentToDeposit.TxnType))
                        fields = fields & ",TxnType"
                        values = values & ",:TxnType"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_ListID <> "" Then
                        .Parameters.Add(New OracleParameter("CustomerRef_ListID", ReceivePaymentToDeposit.CustomerRef_ListID))
                        fields = fields & ",CustomerRef_ListID"
                        values = values & ",:CustomerRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CustomerRef_FullName <> "" Then
                        .Parameters.Add(New OracleParameter("CustomerRef_FullName", ReceivePaymentToDeposit.CustomerRef_FullName))
                        fields = fields & ",CustomerRef_FullName"
                        values = values & ",:CustomerRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.TxnDate <> "" Then
                        ' The current-culture date parse runs before the parameter is added. A
                        ' failure throws into the Catch, and the row is skipped without touching
                        ' the database.
                        .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(ReceivePaymentToDeposit.TxnDate)))
                        fields = fields & ",TxnDate"
                        values = values & ",:TxnDate"
                    End If
                    If ReceivePaymentToDeposit.RefNumber <> "" Then
                        .Parameters.Add(New OracleParameter("RefNumber", ReceivePaymentToDeposit.RefNumber))
                        fields = fields & ",RefNumber"
                        values = values & ",:RefNumber"
                    End If
                    If ReceivePaymentToDeposit.Amount <> "" Then
                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(ReceivePaymentToDeposit.Amount, Globalization.CultureInfo.InvariantCulture)))
                        fields = fields & ",Amount"
                        values = values & ",:Amount"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_ListID <> "" Then
                        .Parameters.Add(New OracleParameter("CurrencyRef_ListID", ReceivePaymentToDeposit.CurrencyRef_ListID))
                        fields = fields & ",CurrencyRef_ListID"
                        values = values & ",:CurrencyRef_ListID"
                    End If
                    If ReceivePaymentToDeposit.CurrencyRef_FullName <> "" Then
                        .Parameters.Add(New OracleParameter("CurrencyRef_FullName", ReceivePaymentToDeposit.CurrencyRef_FullName))
                        fields = fields & ",CurrencyRef_FullName"
                        values = values & ",:CurrencyRef_FullName"
                    End If
                    If ReceivePaymentToDeposit.ExchangeRate <> "" Then
                        .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(ReceivePaymentToDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                        fields = fields & ",ExchangeRate"
                        values = values & ",:ExchangeRate"
                    End If
                    If ReceivePaymentToDeposit.AmountInHomeCurrency <> "" Then
                        .Parameters.Add(New OracleParameter("AmountInHomeCurrency", Convert.ToDecimal(ReceivePaymentToDeposit.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                        fields = fields & ",AmountInHomeCurrency"
                        values = values & ",:AmountInHomeCurrency"
                    End If
                    query &= fields & " ) " & "VALUES ( " & values & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = query
                End With
                ' Runs over oConnOracle, which this class never opens itself. A closed or missing
                ' connection throws here, and every row is logged as a failure.
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
                gRowsAdded = gRowsAdded + 1
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & ReceivePaymentToDeposit.TxnID & ". " & query & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses gResponse and takes the first ReceivePaymentToDepositQueryRs element. If the reply
    ''' has none, the list stays empty and zero rows are inserted. A parse error is logged and
    ''' recorded, and the caller goes on with whatever rows were collected.
    ''' </summary>
    Private Sub WalkReceivePaymentToDepositQueryRs()
        Try
            Dim XMLDoc As New XmlDocument
            XMLDoc.LoadXml(gResponse)
            Dim list As XmlNodeList
            list = XMLDoc.GetElementsByTagName("ReceivePaymentToDepositQueryRs")
            If list.Count > 0 Then
                gResponseNode = list.Item(0)
                ' A non-numeric status makes Convert.ToInt32 throw into the Catch. Callers reach
                ' this method only after a "0" status, so this guard does not stop them.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                End If
                ' The path starts with "//", so it searches the whole document from the root, not
                ' only below gResponseNode. It returns every ReceivePaymentToDepositRet in the
                ' reply, in document order.
                Dim listReceivePaymentToDepositRet As XmlNodeList = gResponseNode.SelectNodes("//ReceivePaymentToDepositRet")
                For i As Integer = 0 To listReceivePaymentToDepositRet.Count - 1
                    Dim ReceivePaymentToDepositRet As XmlNode = listReceivePaymentToDepositRet.Item(i)
                    WalkReceivePaymentToDepositRet(ReceivePaymentToDepositRet)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ReceivePaymentToDeposit Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkReceivePaymentToDepositQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row object from a Ret element and adds it to the buffer. Every child element is
    ''' optional. A missing element leaves its property as the class sets it, and the insert
    ''' routines treat a property equal to "" (which in VB also matches Nothing) as a column to
    ''' leave out.
    ''' </summary>
    Private Sub WalkReceivePaymentToDepositRet(ReceivePaymentToDepositRet As XmlNode)
        Try
            If ReceivePaymentToDepositRet Is Nothing Then
                Exit Sub
            End If

            Dim ReceivePaymentToDeposit As New ReceivePaymentToDeposit
            With ReceivePaymentToDeposit
                If ReceivePaymentToDepositRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    .TxnID = ReceivePaymentToDepositRet.SelectSingleNode("./TxnID").InnerText
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                    .TxnLineID = ReceivePaymentToDepositRet.SelectSingleNode("./TxnLineID").InnerText
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./TxnType") IsNot Nothing Then
                    .TxnType = ReceivePaymentToDepositRet.SelectSingleNode("./TxnType").InnerText
                End If
                ' Nested reference elements are flattened into ListID and FullName properties.
                ' Either part may be absent, and an absent CustomerRef leaves both unset.
                If ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                        .CustomerRef_ListID = ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                        .CustomerRef_FullName = ReceivePaymentToDepositRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./TxnDate") IsNot Nothing Then
                    .TxnDate = ReceivePaymentToDepositRet.SelectSingleNode("./TxnDate").InnerText
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./RefNumber") IsNot Nothing Then
                    .RefNumber = ReceivePaymentToDepositRet.SelectSingleNode("./RefNumber").InnerText
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./Amount") IsNot Nothing Then
                    .Amount = ReceivePaymentToDepositRet.SelectSingleNode("./Amount").InnerText
                End If
                ' CurrencyRef is flattened the same way as CustomerRef into two separate
                ' properties.
                If ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then
                        .CurrencyRef_ListID = ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then
                        .CurrencyRef_FullName = ReceivePaymentToDepositRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then
                    .ExchangeRate = ReceivePaymentToDepositRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                If ReceivePaymentToDepositRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then
                    .AmountInHomeCurrency = ReceivePaymentToDepositRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                End If

            End With
            ' The row is added only after every field has been read. An exception above skips this
            ' record, and the walk of the others continues.
            receivePaymenttoDepositList.Add(ReceivePaymentToDeposit)

        Catch ex As Exception
            ' Parse errors are logged with only the exception message, not the TxnID, and are
            ' recorded through NewError under this method's name.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkReceivePaymentToDepositRet", ex.Message, "")
        End Try
    End Sub


End Class
