' Moves QuickBooks customer message list records between QuickBooks and a relational database
' (Access, SQL Server or Azure, MySQL or Oracle). Populate and RefreshFromQB send a qbXML query,
' parse the CustomerMsgRet nodes of the global reply into customerMsgList, and hand that list to
' SendResponseToDatabase. SendResponseToDatabase dispatches to a per-provider writer that updates
' or inserts each row by ListID. RefreshFromQB first removes rows QuickBooks lists as deleted, and
' it sets mRefreshing so the writers check for an existing row. UpdateQB goes the other way: it
' reads rows marked add or delete from the database and sends each to QuickBooks, and when
' gRefreshDatabase is set it rewrites the row from the add reply. Work is shared through globals
' such as gResponse, gStatusCode, gCancel and the record counters, so status values read after a
' call are whatever the last QuickBooks request and parser left there.
Imports System.Data.Common
Imports SDKDatabase
Imports System.Xml
Public Class CustomerMsgs

    ''' <summary>
    ''' Records parsed from the latest QuickBooks reply; every database writer iterates this list.
    ''' Populate, RefreshFromQB and the refresh branch of AddRecords each replace it with a new list
    ''' before filling it.
    ''' </summary>
    Public customerMsgList As New List(Of CustomerMsg)
    ''' <summary>
    ''' Database rows waiting to be pushed to QuickBooks, rebuilt by UpdateQB from the add query and
    ''' then the delete query, so adds come before deletes in processing order.
    ''' </summary>
    Public customerMsgListToUpd As New List(Of CustomerMsg)

    ''' <summary>
    ''' Name used in QuickBooks requests, traces and NewError calls, while TableNameDB is the table
    ''' that the SQL statements target.
    ''' </summary>
    Public Const TableNameQB As String = "CustomerMsg"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in delete append mode.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "customermsg"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CustomerMsg
    ''' <summary>
    ''' Capability flags; in this file only add and delete operations are pushed to QuickBooks,
    ''' which matches UpdateAllows being False.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Progress events for the caller: StatusEvent carries a text step, RecordEvent carries the
    ''' count done and the expected total, and CancelEvent fires when a gCancel check stops the
    ''' work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Full load: counts records, queries all CustomerMsg records, parses them, opens the database,
    ''' optionally resets the table, writes every record and closes the append bracket. Returns True
    ''' only when that whole path completes; a zero count, empty reply, non-zero status code, cancel
    ''' or exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating CustomerMsg Table.", gMyName)
            RaiseEvent StatusEvent("Populating CustomerMsg Table.")

            ' Counters are reset so RecordEvent reports this run only; each writer increments
            ' gRecordSent once per record.
            gRecordSent = 0
            customerMsgList = New List(Of CustomerMsg)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Sets gRetCount. A count of "0" skips the query and falls through to the
            ' status-message checks below, so an empty table returns False with a warning or an
            ' error taken from gStatusMessage.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.CustomerMsg)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' SendRequestToQB leaves the reply text in gResponse, which the guard, the
                ' attribute parser and the walker below all read.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.CustomerMsg)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means no qbXML came back at all; gStatusMessage carries the
                ' reason into the log.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerMsg: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the status attributes of the reply into the status globals; only code "0"
                ' goes on to parsing and writing.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB)
                    ' Parses gResponse, the reply left by SendRequestToQB, into customerMsgList.
                    WalkCustomerMsgQueryRs(customerMsgList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the total in every RecordEvent the writers raise, e.g. 12
                    ' parsed records give events 1/12 through 12/12.
                    gtotalRecord = customerMsgList.Count
                    gRecordSent = 0
                    ' A failed connection raises CancelEvent as well as returning False, so the
                    ' caller stops in the same way as on a user cancel.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating CustomerMsg Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' AppendStartQuery and AppendEndQuery bracket the write; the cancel return
                    ' below leaves before AppendEndQuery.
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the table is either rebuilt through CreateTable or passed to
                    ' DeleteRecordFromDB before writing. Any other gAppendData value keeps the
                    ' current rows, and the writers then choose UPDATE or INSERT for each record.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)

                    End If

                    ' The writers raise CancelEvent themselves when they see gCancel at the start
                    ' of a record, so this return does not raise it again.
                    SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' Exact match on the QuickBooks message text: this message is logged as a warning and
            ' any other status as an error, and both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CustomerMsg is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Populating CustomerMsg  Table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating CustomerMsg  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try

    End Function



    ''' <summary>
    ''' Incremental load: removes rows QuickBooks lists as deleted, then queries the records the
    ''' refresh request selects and updates or inserts them. Unlike Populate it neither opens the
    ''' connection nor brackets the write with AppendStartQuery and AppendEndQuery, and it never
    ''' clears the table. Returns True only when the changed records were written without a cancel.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CustomerMsg Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing CustomerMsg Table.")

            gRecordSent = 0
            ' A fresh list, so records parsed by an earlier run are not written again.
            customerMsgList = New List(Of CustomerMsg)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A zero count skips both the deleted-list pass and the query; the result then depends
            ' on the gStatusMessage checks below.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.CustomerMsg)
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Deletes
                HandlesDeletedListFromQB()

                ' Deletions run before the changed-record query. HandlesDeletedListFromQB catches
                ' its own errors, so a failed delete pass does not stop the refresh, and this
                ' request then refills the reply and status globals.
                SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CustomerMsg)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerMsg: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then

                    ' Saves a refresh trace of the reply before parsing, at the same point where
                    ' Populate uses TracePopulateSave.
                    TraceRefreshSave(TableNameQB)
                    WalkCustomerMsgQueryRs(customerMsgList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    gtotalRecord = customerMsgList.Count
                    gRecordSent = 0
                    ' mRefreshing forces the existence check in every writer, so changed records
                    ' update their rows rather than being inserted a second time.
                    ' SendResponseToDatabase catches its own exceptions, so the flag is cleared on
                    ' the next line even when a write fails.
                    mRefreshing = True
                    SendResponseToDatabase()
                    mRefreshing = False
                    If gCancel Then
                        Return False
                    End If
                    Return True
                End If
            End If
            ' Here the no-match message means nothing changed since the last run and is logged as
            ' information; the next check covers the same text prefixed with the table name.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "CustomerMsg table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If
            If gStatusMessage = "CustomerMsg table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing CustomerMsg table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CustomerMsg table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Asks QuickBooks for deleted CustomerMsg list entries, parses them into gListDeletedRetList
    ''' and removes each matching ListID from the database table. Errors are logged and kept inside
    ''' this method so the caller continues.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.CustomerMsg)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim found As Boolean = False
                ' Each entry is passed to DeleteListRecordFromDB, and a ListDeleted log line is
                ' written only when found comes back True.
                For Each p In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, p.ListID, found)
                    If found = True Then
                        glog.LogEntry(gInfo, p.PrintData, "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB CustomerMsg table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
#Region "UpdateQB"
    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. It loads rows flagged to add and to delete,
    ''' then sends each one through AddRecords or DeleteRecords while collecting request and
    ''' response XML per ListID. Per-record failures are logged and skipped, and the method returns
    ''' True after the loop unless a cancel or an outer exception occurs.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CustomerMsg table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. CustomerMsg table.")
            gRecordSent = 0
            ' _requestID starts at 1 and goes up once per record, including deletes and failures,
            ' e.g. add, delete, add gives 1, 2, 3; only AddRecords puts the ID into a request
            ' header.
            Dim _requestID As Integer = 1
            ' The request and response lists are recreated each run, so TraceUpdateSave sees only
            ' this run's pairs.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            customerMsgListToUpd = New List(Of CustomerMsg)

            ' Both queries share dataReaderObject; each reader is closed after reading and before
            ' the next query reuses the variable, and a Nothing reader adds no rows.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim array1 As New CustomerMsg
                    array1.SetDataFromDB(dataReaderObject)
                    customerMsgListToUpd.Add(array1)
                End While
                dataReaderObject.Close()
            End If
            ' Rows to delete are appended after the rows to add, so every add in this run is sent
            ' before any delete.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While dataReaderObject.Read
                    Dim array1 As New CustomerMsg
                    array1.SetDataFromDB(dataReaderObject)
                    customerMsgListToUpd.Add(array1)
                End While
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Totals come from the table-list entry for gCurrentTableNameDB and serve as the
            ' RecordEvent totals for adds and deletes.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            For Each _tempCustomerMsg In customerMsgListToUpd
                Try
                    ' gIDKEYUpdating and gUserData carry this record's key and user data into
                    ' NewError calls and into the refresh step of AddRecords.
                    gIDKEYUpdating = _tempCustomerMsg.ListID
                    gUserData = _tempCustomerMsg.UserData
                    ' Operation selects the action; a value other than "delete" or "add" is
                    ' skipped but still uses up a request ID.
                    If _tempCustomerMsg.Operation = "delete" Then
                        DeleteRecords(_tempCustomerMsg)
                    End If
                    If _tempCustomerMsg.Operation = "add" Then
                        AddRecords(_tempCustomerMsg, _requestID)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                ' Cancel is checked after each record, so the record in progress finishes before
                ' the loop stops.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Saves the collected request and response XML after the loop; a cancel return skips
            ' this trace.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks CustomerMsg table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a list delete for one ListID and records the request and response XML under that
    ''' ListID. On success it counts the delete and, when gRefreshDatabase is set, removes the row
    ''' from the database as well; on failure it records the error and hands the ListID to
    ''' SetOperationFieldListID.
    ''' </summary>
    Private Sub DeleteRecords(_tempCustomerMsg As CustomerMsg)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteListRecordFromQB(_tempCustomerMsg.ListID, TableNameQB)
            ' The response entry joins gResponse and gResponseQBError, so any QuickBooks error
            ' text is kept next to the raw reply.
            gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gResponse & gResponseQBError))
            ' gStatusCode is whatever DeleteListRecordFromQB left in the global, and "0" takes the
            ' success path.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                ' RecordEvent reports the running delete count against the total read from the
                ' table list, e.g. 3 of 5.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCustomerMsg.ListID, gMyName)
                ' Without gRefreshDatabase the QuickBooks delete stands but the database row stays
                ' as it is.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempCustomerMsg.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCustomerMsg.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If


            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CustomerMsg. Record: " & _tempCustomerMsg.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)

        End Try
    End Sub

    ''' <summary>
    ''' Validates one database row, builds and sends a CustomerMsg add request with the given
    ''' request ID, and parses the result. On success with gRefreshDatabase it replaces the local
    ''' row with the record QuickBooks returned; on a validation, build or send failure it records
    ''' the error instead.
    ''' </summary>
    Private Sub AddRecords(_tempCustomerMsg As CustomerMsg, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim errorTuple As String = ""
            ' CheckBeforeSend_AddRq returns an error text, and an empty string means the row can
            ' be sent.
            errorTuple = _tempCustomerMsg.CheckBeforeSend_AddRq

            If errorTuple = "" Then
                ' Header, body and footer are appended to gXmlBuilder in that order before
                ' NewSendRequest sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq ends this record here: nothing is sent
                ' or counted. BuildXml_AddRq has already logged and recorded the error.
                If _tempCustomerMsg.BuildXml_AddRq <> "" Then
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                ' Parses the add reply into the status globals that the checks below read.
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult holds the QuickBooks error text when there is one, and
                ' otherwise the severity text.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, gResponse & gResponseQBError))
                ' A record counts as added when the severity is anything other than "Error" and a
                ' reply came back, so a non-error severity such as a warning also takes the
                ' success path.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' query the record
                        customerMsgList = New List(Of CustomerMsg)
                        ' The new row comes from the add response just received, so the database
                        ' gets the ListID, EditSequence and times that QuickBooks assigned. The
                        ' row stored under the database's own ListID is removed only once the
                        ' response has given a record to write back.
                        WalkCustomerMsgQueryRs(customerMsgList, gResponse, True)
                        ' The message is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If customerMsgList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                        customerMsgList.First.UserData = gUserData ' QuickBooks 2015 does not support userdata, so we have to set it here.
                        ' delete the old record 
                        DeleteListRecordFromDB(TableNameDB, _tempCustomerMsg.ListID, False)
                        ' mRefreshing is False here, so whether the writer checks for an existing
                        ' row depends on gSupportUserDataField and gAppendData.
                        SendResponseToDatabase()
                        ' gOperationResult becomes "Added" before SetOperationFieldListID runs for
                        ' the ListID that QuickBooks assigned.
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, customerMsgList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' On failure the row keeps its local ListID, which is handed to
                    ' SetOperationFieldListID as on the other failure paths.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CustomerMsg. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempCustomerMsg.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If
            Else
                ' A row that fails validation is still recorded, with an empty request and the
                ' validation text as its response, so the trace lists every attempted record.
                gRequestXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCustomerMsg.ListID, errorTuple))
                glog.LogEntry(gError, "CustomerMsg table. ListID: " & _tempCustomerMsg.ListID & ". Error . " & errorTuple, gMyName)
                NewError(TableNameQB, "AddRecords", errorTuple, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CustomerMsg table. ListID:" & _tempCustomerMsg.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Writes customerMsgList to the database chosen by gDatabaseSchema.DbType. The four writers
    ''' follow the same per-record pattern and differ mainly in provider classes and parameter
    ''' syntax.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' SQL Azure uses the SQL Server path, and any other database type writes nothing.
            ' Errors here are logged and passed to NewError.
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
            glog.LogEntry(gError, "Error Sending CustomerMsg Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' For each parsed record this raises progress events and, when the rule below allows, counts
    ''' rows with the same ListID. It then runs an UPDATE when a row exists or an INSERT otherwise,
    ''' adding to gRowsUpdated or gRowsAdded. Each record has its own Try, so a failing record is
    ''' logged with its SQL and the loop goes on; only a cancel ends the loop early.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sql As String = ""
        Dim strColNames As String = ""
        Dim strColValues As String = ""
        Dim hasRecordSQL As String = ""
        ' HasRecord is Object because ExecuteScalar returns the provider's own numeric type for
        ' COUNT(*), and the > 0 test is resolved at run time.
        Dim HasRecord As Object = 0
        For Each record In customerMsgList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                ' sql is reset for each record, so the catch logs only the statement for the
                ' record that failed.
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs when the user-data field is supported, gAppendData is
                ' empty or RefreshFromQB is writing. Any other gAppendData value without user-data
                ' support sends every record straight to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    hasRecordSQL = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    ' OleDb binds parameters by position, so each command adds its parameters in
                    ' the same order their names appear in the SQL text.
                    commandAccess = New OleDb.OleDbCommand(hasRecordSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    HasRecord = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If


                If HasRecord > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess


                        .Parameters.Clear()
                        ' Empty fields are skipped, so an update never blanks a column the
                        ' response left out. Only TimeCreated is appended without a leading comma;
                        ' a comma left in front when TimeCreated is missing is removed below.
                        If record.TimeCreated <> "" Then
                            ' Convert.ToDateTime and Convert.ToBoolean throw on text they cannot
                            ' parse; the catch below then logs this record and skips it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        ' LSData is always written as empty on update, so the SET list is never
                        ' empty. With every optional field blank the text is "UPDATE customermsg
                        ' Set ,LSData=@LSData WHERE ListID=@ListID", and the Replace below drops
                        ' the comma after Set.
                        .Parameters.AddWithValue("@LSData", "")
                        sql &= ",LSData=@LSData"
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If

                        ' Connection
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        ' @ListID is added after all SET parameters because its placeholder comes
                        ' last in the text.
                        sql &= " WHERE ListID=@ListID"
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    ' Column and value lists are built in step with the parameters. ListID comes
                    ' first without a leading comma, and unlike the UPDATE, the INSERT does not
                    ' write LSData.
                    strColNames = ""
                    strColValues = ""
                    sql = "INSERT INTO customermsg ( "
                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            strColNames &= "ListID"
                            strColValues &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            strColNames &= ",TimeCreated"
                            strColValues &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            strColNames &= ",TimeModified"
                            strColValues &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            strColNames &= ",EditSequence"
                            strColValues &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            strColNames &= ",Name"
                            strColValues &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            strColNames &= ",IsActive"
                            strColValues &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            strColNames &= ",UserData"
                            strColValues &= ",@UserData"
                        End If

                        ' With ListID, Name and IsActive set this gives "INSERT INTO customermsg (
                        ' ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                        sql = sql & strColNames & " ) VALUES ( " & strColValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The command is disposed before logging, and the log line includes the SQL built
                ' so far to show which statement failed.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same per-record update-or-insert as AccessPopulate, using SqlClient commands on oConnSQL;
    ''' SQL Server and Azure both come here.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sql As String = ""
        Dim strColNames As String = ""
        Dim strColValues As String = ""
        Dim hasRecordSQL As String = ""
        Dim HasRecord As Object = 0
        For Each record In customerMsgList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    hasRecordSQL = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(hasRecordSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    HasRecord = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                If HasRecord > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL


                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        ' As in the Access writer, the LSData column that is always present keeps
                        ' the SET list non-empty, and the Replace removes the comma when
                        ' TimeCreated is missing.
                        .Parameters.AddWithValue("@LSData", "")
                        sql &= ",LSData=@LSData"
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If

                        ' Connection
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        sql &= " WHERE ListID=@ListID"
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    strColNames = ""
                    strColValues = ""
                    sql = "INSERT INTO customermsg ( "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            strColNames &= "ListID"
                            strColValues &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            strColNames &= ",TimeCreated"
                            strColValues &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            strColNames &= ",TimeModified"
                            strColValues &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            strColNames &= ",EditSequence"
                            strColValues &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            strColNames &= ",Name"
                            strColValues &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            strColNames &= ",IsActive"
                            strColValues &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            strColNames &= ",UserData"
                            strColValues &= ",@UserData"
                        End If

                        sql = sql & strColNames & " ) VALUES ( " & strColValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' A failing record is logged with its partial SQL and passed to NewError, and the
                ' loop continues with the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same per-record update-or-insert as AccessPopulate, using MySql.Data commands on oConnMySQL
    ''' with @ parameters.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sql As String = ""
        Dim strColNames As String = ""
        Dim strColValues As String = ""
        Dim hasRecordSQL As String = ""
        Dim HasRecord As Object = 0
        For Each record In customerMsgList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    hasRecordSQL = "SELECT COUNT(*) FROM customermsg WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(hasRecordSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    HasRecord = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If


                If HasRecord > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL


                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            sql &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            sql &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            sql &= ",Name=@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            sql &= ",IsActive=@IsActive"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        sql &= ",LSData=@LSData"
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            sql &= ",UserData=@UserData"
                        End If

                        ' Connection
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        sql &= " WHERE ListID=@ListID"
                        ' The comma after Set appears only when TimeCreated was empty, because
                        ' every other SET part begins with a comma.
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    strColNames = ""
                    strColValues = ""
                    sql = "INSERT INTO customermsg ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            strColNames &= "ListID"
                            strColValues &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            strColNames &= ",TimeCreated"
                            strColValues &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            strColNames &= ",TimeModified"
                            strColValues &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            strColNames &= ",EditSequence"
                            strColValues &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            strColNames &= ",Name"
                            strColValues &= ",@Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            strColNames &= ",IsActive"
                            strColValues &= ",@IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            strColNames &= ",UserData"
                            strColValues &= ",@UserData"
                        End If

                        sql = sql & strColNames & " ) VALUES ( " & strColValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same per-record update-or-insert, using Oracle.ManagedDataAccess commands on oConnOracle
    ''' with :name placeholders.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sql As String = ""
        Dim strColNames As String = ""
        Dim strColValues As String = ""
        Dim hasRecordSQL As String = ""
        Dim HasRecord As Object = 0
        For Each record In customerMsgList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                sql = ""
                RaiseEvent StatusEvent("Sending to database: CustomerMsg")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    hasRecordSQL = "SELECT COUNT(*) FROM customermsg WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(hasRecordSQL, oConnOracle)
                    ' The parameter name leaves out the colon that the SQL text uses.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(record.ListID, "")))
                    HasRecord = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If HasRecord > 0 Then
                    sql = "UPDATE customermsg Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle

                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            sql &= "TimeCreated=:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            sql &= ",TimeModified=:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", record.EditSequence))
                            sql &= ",EditSequence=:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", record.Name))
                            sql &= ",Name=:Name"
                        End If
                        If record.IsActive <> "" Then
                            ' IsActive is bound as the reply text here, while the other writers
                            ' convert it with Convert.ToBoolean first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", record.IsActive))
                            sql &= ",IsActive=:IsActive"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sql &= ",LSData=:LSData"
                        If record.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", record.UserData))
                            sql &= ",UserData=:UserData"
                        End If

                        ' Connection
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(record.ListID, "")))
                        sql &= " WHERE ListID=:ListID"
                        sql = sql.Replace("UPDATE customermsg Set ,", "UPDATE customermsg Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    strColNames = ""
                    strColValues = ""
                    sql = "INSERT INTO customermsg ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", record.ListID))
                            strColNames &= "ListID"
                            strColValues &= ":ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            strColNames &= ",TimeCreated"
                            strColValues &= ",:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            strColNames &= ",TimeModified"
                            strColValues &= ",:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", record.EditSequence))
                            strColNames &= ",EditSequence"
                            strColValues &= ",:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", record.Name))
                            strColNames &= ",Name"
                            strColValues &= ",:Name"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", record.IsActive))
                            strColNames &= ",IsActive"
                            strColValues &= ",:IsActive"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", record.UserData))
                            strColNames &= ",UserData"
                            strColValues &= ",:UserData"
                        End If

                        ' For example, ListID and Name alone give "INSERT INTO customermsg (
                        ' ListID,Name ) VALUES ( :ListID,:Name )".
                        sql = sql & strColNames & " ) VALUES ( " & strColValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & record.ListID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Loads a qbXML reply, either the given text or gResponse when none is given. It takes the
    ''' first CustomerMsgAddRs or CustomerMsgQueryRs element depending on _AddRs and appends one
    ''' CustomerMsg per CustomerMsgRet node to the given list. Parse errors are logged and leave the
    ''' list with whatever was added before the failure.
    ''' </summary>
    Private Sub WalkCustomerMsgQueryRs(_customerMsgList As List(Of CustomerMsg), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            Dim _qbxmlDoc As New XmlDocument
            If _Response <> "" Then
                _qbxmlDoc.LoadXml(_Response)
            Else
                _qbxmlDoc.LoadXml(gResponse)
            End If

            Dim _nodeList As XmlNodeList
            If _AddRs = True Then
                _nodeList = _qbxmlDoc.GetElementsByTagName("CustomerMsgAddRs")
            Else
                _nodeList = _qbxmlDoc.GetElementsByTagName("CustomerMsgQueryRs")
            End If

            If _nodeList.Count > 0 Then
                ' gResponseNode is a shared global and is left pointing at this element after the
                ' call.
                gResponseNode = _nodeList.Item(0)
                ' A negative gStatusCode from the last status parse leaves the list unchanged, and
                ' a non-numeric code makes Convert.ToInt32 throw into the catch below.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Return
                End If
                ' The path begins with //, so it matches CustomerMsgRet anywhere in the document
                ' rather than only beneath gResponseNode.
                Dim CustomerMsgNodeList As XmlNodeList = gResponseNode.SelectNodes("//CustomerMsgRet")
                Dim index As Integer
                ' count is the last index; with no matches it is -1 and the loop does not run.
                Dim count As Integer = CustomerMsgNodeList.Count - 1

                For index = 0 To count
                    Dim _node As XmlNode = CustomerMsgNodeList.Item(index)
                    WalkCustomerMsgRet(_node, _customerMsgList)
                Next
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing CustomerMsg Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerMsgQueryRs", ex.Message, "")

        End Try
    End Sub


    ''' <summary>
    ''' Copies the ListID, TimeCreated, TimeModified, EditSequence, Name and IsActive child texts of
    ''' one CustomerMsgRet node into a new CustomerMsg and appends it. A missing child leaves that
    ''' property unset; UserData and LSData are not read from the node.
    ''' </summary>
    Private Sub WalkCustomerMsgRet(CustomerMsgRet As XmlNode, _customerMsgList As List(Of CustomerMsg))
        Try
            If CustomerMsgRet Is Nothing Then
                Return
            End If

            ' The object is added only after all fields are read, so an exception partway through
            ' drops this record while the caller goes on to the next node.
            Dim _tempCustomerMsg As New CustomerMsg

            With _tempCustomerMsg
                If Not CustomerMsgRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = CustomerMsgRet.SelectSingleNode("./ListID").InnerText
                End If

                If Not CustomerMsgRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = CustomerMsgRet.SelectSingleNode("./TimeCreated").InnerText
                End If

                If Not CustomerMsgRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = CustomerMsgRet.SelectSingleNode("./TimeModified").InnerText
                End If

                If Not CustomerMsgRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = CustomerMsgRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not CustomerMsgRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = CustomerMsgRet.SelectSingleNode("./Name").InnerText
                End If

                If Not CustomerMsgRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = CustomerMsgRet.SelectSingleNode("./IsActive").InnerText
                End If

            End With

            _customerMsgList.Add(_tempCustomerMsg)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerMsgRet", ex.Message, "")
        End Try
    End Sub

End Class
