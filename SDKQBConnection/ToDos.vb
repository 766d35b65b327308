Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Xml
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client

Public Class ToDos
    ''' <summary>
    ''' Holds the records parsed from a QuickBooks reply; this is the list that
    ''' SendResponseToDatabase writes. It is replaced at the start of each populate or refresh, and
    ''' after every add or modify that refreshes the database.
    ''' </summary>
    Public toDoList As New List(Of ToDo)
    ''' <summary>
    ''' Holds the local rows waiting to go to QuickBooks, in the order UpdateQB reads them: updates,
    ''' then adds, then deletes.
    ''' </summary>
    Public toDoListToUpd As New List(Of ToDo)

    ''' <summary>
    ''' Raised at every change of stage and again once for every record a writer handles, always
    ''' with the same text for each record, so a handler may run many thousands of times during a
    ''' large populate and should return quickly without blocking the writer loop.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Progress is reported as (records handled so far, expected total). The total is gtotalRecord
    ''' while writing to the database, and the table's insert, update or delete count while sending
    ''' to QuickBooks.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever gCancel is seen. The method that raises it returns at once, and work already
    ''' done stays done.
    ''' </summary>
    Public Event CancelEvent()

    Public Const TableNameQB As String = "ToDo"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "todo"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.ToDo
    ''' <summary>
    ''' These capability flags are not checked anywhere in this class.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Full load from QuickBooks. Returns True only after the parsed records have been handed to
    ''' the database. An empty table, a failed query, a cancel, a missing connection or an exception
    ''' all return False. A row that fails to write is logged and skipped, and does not change the
    ''' result.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ToDo Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ToDo Table.")
            ' gRecordSent is the running count that the writers increment and report through
            ' RecordEvent. It is zeroed at the start of the run and again right before the write,
            ' so the progress reported for this populate starts at 1 whatever an earlier run left
            ' in it.
            gRecordSent = 0

            ' A fresh list is created because WalkToDoQueryRs only appends to the list it is
            ' given; without this, records left over from an earlier populate, refresh or
            ' refreshed add would be written to the database a second time.
            toDoList = New List(Of ToDo)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancellation is polled between stages. Stopping before the clear step leaves the
            ' database untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count comes back through gRetCount and is compared as text, so only the exact
            ' string "0" skips the full query; any other value, whatever the count turns out to
            ' be, goes on to send the complete request for the table.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.ToDo)
            ' A record count of "0" skips the query entirely and falls through to the
            ' status-message checks below.
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                ' A second cancel check sits between the count request and the full query, so a
                ' run cancelled while the count was being fetched never sends the larger request.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The request is built and sent for the whole table. Its reply text is read back
                ' from gResponse and any failure text from gStatusMessage, both of which the next
                ' lines test before anything is parsed.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.ToDo)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' When no reply came back, gStatusMessage is logged as the only detail available.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ToDo: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                ' GetAttributes is called with the QuickBooks table name before any status test,
                ' and the tests below then read gStatusCode and gStatusMessage; keeping this order
                ' ties those tests to the reply just received rather than to values a previous
                ' request left in the same globals.
                GetAttributes(TableNameQB)
                ' Only status code "0" counts as success; any other code falls through to the
                ' message checks.
                If gStatusCode = "0" Then
                    ' The populate trace is saved only on the success path and before parsing, so
                    ' it is recorded even when parsing later fails, and a failed or empty query
                    ' leaves no trace from this method.
                    TracePopulateSave(TableNameQB, "")

                    WalkToDoQueryRs(toDoList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The total is the number of parsed records and is the second RecordEvent
                    ' argument the writers use. Example: 12 parsed records give progress reports
                    ' (1, 12), (2, 12) and so on up to (12, 12), one per record, with a cancelled
                    ' run stopping short of 12.
                    gtotalRecord = toDoList.Count
                    gRecordSent = 0

                    ' This is opened before the clear step, so a failed connection leaves the table as
                    ' it was. The populate methods below use the provider connection directly and need
                    ' it open.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ToDo Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' AppendStartQuery and AppendEndQuery bracket the clear and the write for the
                    ' local table. The end call runs only when the write finishes without a
                    ' cancel; every early return from this point on skips it.
                    AppendStartQuery(TableNameDB)
                    ' The table is cleared only after QuickBooks answered with status "0" and the
                    ' reply was parsed, so a failed query never empties it. "del" combined with
                    ' gCreateTablesFromScratch recreates the table, and "del" alone deletes its
                    ' rows. Any other value appends, and existing ListIDs are then updated in
                    ' place whenever the lookup runs.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' mRefreshing is False here, so the writers look up existing rows only when
                    ' gSupportUserDataField is True or gAppendData is "". Example: gAppendData
                    ' "del" with gSupportUserDataField False skips the lookup, and every record
                    ' goes straight to the INSERT branch of the table that was just cleared.
                    SendResponseToDatabase()
                    ' No CancelEvent is raised here; the writers raise it themselves when they see
                    ' gCancel before a record. Returning False also skips AppendEndQuery, while
                    ' the records written before the cancel stay in the table.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' Reached when the count was "0" or the status was not "0". This QuickBooks message is
            ' logged as a warning, meaning an empty or unsupported table. Both paths return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ToDo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating ToDo Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions from any stage land here and are recorded through NewError as well as the
            ' log.
            glog.LogEntry(gError, "Error Populating ToDo Table. " & ex.Message, gMyName, False)
            ' NewError receives the table name, a fixed description and the exception text, with
            ' an empty key because no single record is being processed at this level of the
            ' populate.
            NewError(TableNameQB, "Error Populating ToDo Table. ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' First removes rows that QuickBooks reports as deleted, then upserts records changed since
    ''' the last run. Nothing is cleared, and no connection is opened here, so the provider
    ''' connection must already be open. Returns True only when changed records were parsed and
    ''' sent.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ToDo Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ToDo Table.")
            gRecordSent = 0

            toDoList = New List(Of ToDo)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' The two cancel checks before HandlesDeletedListFromQB run back to back with only
            ' status messages between them, so a cancel seen at either point leaves both the
            ' deleted-row pass and the change query unrun and the local table untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' This runs before the change query and never throws out of itself, so a failed
            ' deleted-list request does not stop the refresh. It leaves its own status in
            ' gStatusCode. It must therefore run before the change query is sent, not between
            ' GetAttributes and the status check below.
            HandlesDeletedListFromQB()

            ' Records changed since the last run are requested here. The empty-reply test and the
            ' status checks below apply to this request, not to the deleted-list request that ran
            ' just before it.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.ToDo)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ToDo: " & gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' TraceRefreshSave takes only the table name, unlike the populate trace, and like
                ' it runs before parsing so the trace exists even if the parse later fails.
                TraceRefreshSave(TableNameQB)
                WalkToDoQueryRs(toDoList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = toDoList.Count
                gRecordSent = 0

                ' Example: with gAppendData "del" and gSupportUserDataField False, a changed
                ' record whose ListID is already stored would skip the lookup and take the INSERT
                ' branch; with this flag set the lookup runs, count comes back as 1, and the
                ' existing row is updated in place.
                mRefreshing = True
                SendResponseToDatabase()
                ' SendResponseToDatabase catches its own exceptions and the writers return
                ' normally on a cancel, so this reset is reached on every path out of the write
                ' and later populates are not forced into the lookup.
                mRefreshing = False
                ' A cancel seen after the write returns False with the flag already cleared; rows
                ' written before the cancel remain in the table.
                If gCancel Then
                    Return False
                End If
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ToDo table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "ToDo table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing ToDo table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ToDo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes local rows whose ListIDs QuickBooks lists as deleted. Deletion runs only when the
    ''' deleted-list reply has status code "0". Errors are logged and swallowed here.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Dim deleteFromDB As Boolean

        Try
            ' The deleted-list request for to-dos is sent first. Its status is then read through
            ' GetAttributesListDeleted rather than GetAttributes, and the value it leaves in
            ' gStatusCode is what that global holds when this Sub returns to RefreshFromQB.
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.ToDo)

            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' The loop below walks gListDeletedRetList, so it must come after this parse; when
                ' QuickBooks reports no deleted to-dos the list is empty and the loop does not run
                ' at all.
                WalkListDeletedRetQueryRs()
                ' deleteFromDB is cleared once before the loop, not once per record. It only
                ' decides whether the log line below is written.
                deleteFromDB = False

                For Each deletedRecord As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, deletedRecord.ListID, deleteFromDB)

                    If deleteFromDB Then
                        ' This log entry uses "ListDeleted" as its source instead of gMyName, and
                        ' its text comes from the deleted record's own PrintData, so deletions can
                        ' be picked out of the log separately from the refresh itself.
                        glog.LogEntry(gInfo, CStr(deletedRecord.PrintData()), "ListDeleted", False)
                    End If
                Next
            End If

        Catch ex As Exception
            ' Any exception ends the pass early: deleted ListIDs after the failing one are not
            ' processed in this run, and RefreshFromQB carries on with the change query
            ' regardless.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ToDo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends pending local changes to QuickBooks one record at a time. Returns True when the loop
    ''' finishes, even if some records failed; failures are logged with their ListID and recorded
    ''' through NewError. A cancel returns False, and the records already processed keep their
    ''' effect.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ToDo table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ToDo table.")
            ' The writers called after a refreshed add or modify increment gRecordSent, so it is
            ' zeroed here for this run. gtotalRecord is not touched by UpdateQB, so those writes
            ' report their progress against whatever total was last set.
            gRecordSent = 0

            ' Request IDs start at 1 and advance once per record, including failed and skipped
            ' records. Example: three records where the second one throws are given IDs 1, 2 and
            ' 3. Deletes use up an ID even though the delete request does not take one.
            Dim requestID = 1
            ' These lists hold request and response XML pairs keyed by ListID, reset on each run.
            ' Every path that sends, or that fails the pre-send check, appends one entry to each
            ' list.
            gResponseXmlList = New List(Of Tuple(Of String, String))()
            gRequestXmlList = New List(Of Tuple(Of String, String))()
            ' The pending list is rebuilt from the database on every call, so its content always
            ' reflects the three queries below as they stand at the time of this call and never
            ' carries records over from a previous run.
            toDoListToUpd = New List(Of ToDo)
            Dim _tempToDo As ToDo
            ' Each reader is closed before the next query reuses dataReaderObject, so only one
            ' reader is open at a time. A Nothing reader means there are no rows of that kind.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _tempToDo = New ToDo()
                    ' The send loop later reads Operation, ListID and UserData from these objects,
                    ' so those values must come from the row read here; the reader is positioned
                    ' on each row by Read before the copy.
                    _tempToDo.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(_tempToDo)
                End While
                dataReaderObject.Close()
            End If

            ' Rows to add are read after the updates, so within one run modifications reach
            ' QuickBooks before any new records are created.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _tempToDo = New ToDo()
                    _tempToDo.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(_tempToDo)
                End While
                dataReaderObject.Close()
            End If

            ' Deletes are read last and are therefore sent only after every add and update of the
            ' same run has been handled.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                While dataReaderObject.Read()
                    _tempToDo = New ToDo()
                    _tempToDo.SetDataFromDB(dataReaderObject)
                    toDoListToUpd.Add(_tempToDo)
                End While
                dataReaderObject.Close()
            End If

            ' A cancel seen here returns before anything has been sent, so QuickBooks and the
            ' local rows are both unchanged by this call.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The totals reported through RecordEvent come from the table entry for
            ' gCurrentTableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            ' For each record, gIDKEYUpdating and gUserData are set before any handler runs; the
            ' handlers use the first as the key passed to NewError, and the add and modify paths
            ' copy the second onto the parsed record before writing it back.
            For Each toDoRecordToUpd As ToDo In toDoListToUpd
                Try
                    gIDKEYUpdating = toDoRecordToUpd.ListID
                    gUserData = toDoRecordToUpd.UserData

                    ' Operation is compared case-sensitively with "delete", "add" and "update".
                    ' Any other value does nothing but still uses up a request ID.
                    If toDoRecordToUpd.Operation = "delete" Then
                        DeleteRecords(toDoRecordToUpd)
                    End If

                    If toDoRecordToUpd.Operation = "add" Then
                        AddRecords(toDoRecordToUpd, requestID)
                    End If

                    If toDoRecordToUpd.Operation = "update" Then
                        ModRecords(toDoRecordToUpd, requestID)
                    End If
                    requestID += 1
                Catch ex As Exception
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ToDo table. ListID:" & toDoRecordToUpd.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    ' Continue For skips the cancel check below for this record only; the next
                    ' record's handler checks gCancel before sending, and the check after it then
                    ' ends the loop, so a cancel is still honoured one record later.
                    Continue For
                End Try

                ' Cancel is checked after each record, so the record in progress always completes
                ' first.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Trace data is saved only when the loop completes without a cancel.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            ' A failure while reading the pending rows can leave dataReaderObject open; it is
            ' closed here because a connection generally allows only one open reader at a time,
            ' and the next query on that connection would otherwise fail.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ToDo table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID. On success, the local row is also deleted when
    ''' gRefreshDatabase is set, and kept otherwise. On failure the local row stays in place.
    ''' </summary>
    Private Sub DeleteRecords(_tempToDo As ToDo)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' A cancel seen here returns before the request is sent and before any request pair is
            ' stored; UpdateQB then sees the same flag after this record and stops the loop.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The delete is sent by ListID alone. The lines below read gStatusCode,
            ' gStatusMessage, gResponse and gResponseQBError without a separate attribute call, so
            ' they rely on the state this helper leaves in those globals.
            DeleteListRecordFromQB(_tempToDo.ListID, TableNameQB)
            ' The request and response pair is stored whether or not the delete succeeds, with any
            ' gResponseQBError text appended to the response.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gResponse & gResponseQBError))

            ' Only status code "0" counts as a successful delete. Adds and modifies accept any
            ' severity other than "Error".
            If gStatusCode = "0" Then
                ' gRecordDeleted is never reset in this class, so it keeps counting across
                ' whatever the caller does between runs. Example: starting from 0, the fourth
                ' successful delete with a table DeleteCount of 10 raises RecordEvent(4, 10).
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempToDo.ListID, gMyName, False)

                ' With gRefreshDatabase False the local row is kept even though QuickBooks no
                ' longer holds the record, and only a warning is logged for it.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempToDo.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempToDo.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' A failed delete keeps the local row; NewError is keyed by gIDKEYUpdating, which
                ' UpdateQB set to this ListID, and SetOperationFieldListID then updates the local
                ' row found under the same ListID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ToDo. Record: " & _tempToDo.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception raised before the pair is stored leaves no entry for this record in
            ' either the request or the response list.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one local row to QuickBooks as a new record. CheckBeforeSend_AddRq returns "" when the
    ''' row may be sent, and otherwise returns text that is logged in place of a response.
    ''' </summary>
    Private Sub AddRecords(_tempToDo As ToDo, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' As in DeleteRecords, a cancel seen here sends nothing and stores no request pair,
            ' and UpdateQB ends the loop after this record.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim flagCheckBeforeSend As String = ""
            flagCheckBeforeSend = _tempToDo.CheckBeforeSend_AddRq

            If flagCheckBeforeSend = "" Then

                ' The request is assembled in gXmlBuilder in three parts, header with the request
                ' ID, body from the record, then footer, and NewSendRequest sends whatever has
                ' been built so far, so this order must be kept.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq abandons the record before anything is
                ' sent, and no request pair is stored.
                If _tempToDo.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply text goes into gResponse, which GetAttributesFromAddRs, the stored
                ' response pair and the reparse below all read; nothing else may overwrite
                ' gResponse between here and the reparse.
                gResponse = gXmlBuilder.NewSendRequest
                ' GetAttributesFromAddRs parses this add reply, and gStatusSeverity and
                ' gResponseQBError are read right after it to settle gOperationResult and the
                ' success test.
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult is settled on every path before SetOperationFieldListID runs.
                ' It holds the QuickBooks error text if there is one, otherwise the severity, and
                ' "Added" after a refreshed success.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gResponse & gResponseQBError))

                ' Warnings count as success: any severity other than "Error" with a non-empty
                ' reply.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded counts accepted adds across the run and is reported against the
                    ' InsertCount that UpdateQB took from the table list. Example: starting from
                    ' 0, the second accepted add with InsertCount 5 raises RecordEvent(2, 5).
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If (gRefreshDatabase) Then
                        ' The add reply is parsed first. The local row is then deleted by the
                        ' ListID it had before the add and replaced by the parsed record, so the
                        ' row ends up holding the values QuickBooks returned, including its ListID
                        ' and EditSequence.
                        toDoList = New List(Of ToDo)
                        WalkToDoQueryRs(toDoList, gResponse, True)
                        ' The to-do is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local ListID is marked so that it is not added again.
                        If toDoList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                        ' First throws when the reply held no record, and the Catch below logs it
                        ' before the local row is touched.
                        toDoList.First().UserData = gUserData
                        DeleteListRecordFromDB(TableNameDB, _tempToDo.ListID, False)
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' The row is looked up by the ListID from the reply, because the old
                        ' ListID no longer has a row.
                        SetOperationFieldListID(TableNameDB, toDoList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A rejected add keeps the local row under its ListID and marks it through
                    ' SetOperationFieldListID, with gOperationResult already holding the
                    ' QuickBooks error text or the severity.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: ToDo. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The check text is stored as the response, so this failure appears in
                ' gResponseXmlList alongside the others.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, flagCheckBeforeSend))

                glog.LogEntry(gError, "ToDo table. ListID: " & _tempToDo.ListID & ". Error . " & flagCheckBeforeSend, gMyName, False)
                NewError(TableNameQB, "AddRecords", flagCheckBeforeSend, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' When the exception comes after the success branch began, the add has already been
            ' counted and its request pair stored, even though the local row may not have been
            ' rewritten.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends an edit of one local row to QuickBooks, retrying while the reply reports status code
    ''' 3200. CheckBeforeSend_ModRq returns "" when the row may be sent.
    ''' </summary>
    Private Sub ModRecords(_tempToDo As ToDo, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim flagCheckBeforeSend As String = ""
            Dim strTxnPriceLevel As String = ""
            ' Any non-empty check text is handled in the Else branch at the end: it is logged,
            ' passed to NewError and stored in the response list, and nothing is built or sent for
            ' this record.
            strTxnPriceLevel = _tempToDo.CheckBeforeSend_ModRq

            If strTxnPriceLevel = "" Then
                ' Each pass rebuilds the whole request with the same _requestID; only the record's
                ' EditSequence changes between passes, taken from the previous 3200 reply.
                Do

                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result leaves the Sub at once, including when this happens on a
                    ' retry pass.
                    If _tempToDo.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    ' The reply goes into gResponse and GetAttributesFromModRs parses it, so the
                    ' gStatusCode tested next is the code for this pass, not for an earlier one.
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim tmpToDoList As List(Of ToDo) = New List(Of ToDo)()
                        WalkToDoQueryRs(tmpToDoList, gResponse, False, True)
                        _tempToDo.EditSequence = tmpToDoList.First().EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' Only the last pass through the loop decides gOperationResult and what is stored
                ' below.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, gResponse & gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordUpdated is reported against the UpdateCount that UpdateQB read from
                    ' the table list. Example: starting from 0, the third accepted modify with
                    ' UpdateCount 8 raises RecordEvent(3, 8).
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' This is set to "Updated" whether or not the database is refreshed.
                    gOperationResult = "Updated"
                    If (gRefreshDatabase) Then
                        ' No delete is needed first, because the ListID does not change on a
                        ' modify. SendResponseToDatabase updates the existing row whenever its
                        ' existence lookup runs.
                        toDoList = New List(Of ToDo)
                        ' The modify reply is reparsed with _ModRs True, so the row written back
                        ' takes the values QuickBooks now holds for the record, including its
                        ' EditSequence after this edit.
                        WalkToDoQueryRs(toDoList, gResponse, False, True)
                        toDoList.First().UserData = gUserData
                        ' When the lookup runs, the writer finds the row by its unchanged ListID
                        ' and updates it; when the lookup is skipped, count starts at 0 in this
                        ' call and the record goes to the INSERT branch instead.
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, toDoList.First().ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A rejected modify leaves the local row's data as it was and marks it, with
                    ' gOperationResult holding the QuickBooks error text or the severity.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: ToDo. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempToDo.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempToDo.ListID, strTxnPriceLevel))

                glog.LogEntry(gError, "ToDo table. ListID: " & _tempToDo.ListID & ". Error . " & strTxnPriceLevel, gMyName, False)
                NewError(TableNameQB, "ModRecords", strTxnPriceLevel, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' An exception in any pass, including the 3200 reparse, ends the record here; if it
            ' came before the loop finished, no request pair has been stored for it.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ToDo table. ListID:" & _tempToDo.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the writer by database type; SQL Server and SQL Server Express share one writer. Any
    ''' other DbType writes nothing. Row failures are handled inside each writer, so only dispatch
    ''' failures reach this catch.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                ' Azure shares the SqlClient writer, and with it the oConnSQL connection and the
                ' commandSQL field.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ToDo Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    Private Sub AccessPopulate()
        ' These strings are reused for every record; sqlAP is reset at the top of each pass and
        ' flds and vals before each INSERT, so no text from one record leaks into the statement of
        ' the next.
        Dim cmd As String = ""
        Dim sqlAP As String = ""
        Dim flds As String = ""
        Dim vals As String = ""
        ' count is an Object because the type that COUNT(*) comes back as depends on the provider,
        ' and the late-bound "count > 0" accepts any numeric type. It is declared outside the
        ' loop, so when the lookup is skipped it keeps its last value, which stays 0 unless a
        ' lookup has run.
        Dim count As Object = 0

        For Each toDoRecord As ToDo In toDoList
            Try
                ' The cancel check comes before the counter, so a cancel after the third of five
                ' records leaves the last report at (3, 5) and raises CancelEvent from here.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                sqlAP = ""
                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when gSupportUserDataField is True, gAppendData
                ' is "" or a refresh is writing. Otherwise count is not refreshed, and the row goes to the INSERT branch
                ' without a check.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    cmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    ' OleDb binds parameters by position, not by name, so the AddWithValue calls
                    ' must follow the order in which their placeholders appear in the SQL. Each
                    ' block below adds its parameter and appends its placeholder together, which
                    ' keeps them in step. ListID, used by the WHERE clause, is added last.
                    commandAccess = New OleDbCommand(cmd, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                    count = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If
                ' Example: two rows already stored under one ListID give 2, which still takes the
                ' UPDATE branch, and the WHERE clause then updates both rows.
                If count > 0 Then
                    sqlAP = "UPDATE todo Set "
                    ' The command is created without a connection; Connection, CommandType and
                    ' CommandText are filled in at the end of the With block, once the SQL text is
                    ' complete.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is appended without a leading comma and every later field
                        ' with one; the Replace after LSData removes the stray comma that appears
                        ' when TimeCreated is empty.
                        If toDoRecord.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. Convert.ToBoolean
                            ' accepts only "True" or "False", in any letter case, and throws
                            ' otherwise. Either exception skips just this row through the catch
                            ' below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            sqlAP = sqlAP & "TimeCreated=@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            sqlAP = sqlAP & ",TimeModified=@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            sqlAP = sqlAP & ",EditSequence=@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            sqlAP = sqlAP & ",Notes=@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            sqlAP = sqlAP & ",Type=@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            sqlAP = sqlAP & ",Priority=@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            sqlAP = sqlAP & ",IsActive=@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            sqlAP = sqlAP & ",IsDone=@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            sqlAP = sqlAP & ",ReminderDate=@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            sqlAP = sqlAP & ",ReminderTime=@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            sqlAP = sqlAP & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            sqlAP = sqlAP & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            sqlAP = sqlAP & ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            sqlAP = sqlAP & ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            sqlAP = sqlAP & ",LeadRef_ListID=@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            sqlAP = sqlAP & ",LeadRef_FullName=@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            sqlAP = sqlAP & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            sqlAP = sqlAP & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        ' LSData is cleared on every update; the INSERT branches leave it out.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlAP = sqlAP & ",LSData=@LSData"
                        sqlAP = sqlAP.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        ' Records parsed from QuickBooks never carry UserData, because WalkToDoRet
                        ' does not read it. A populate or refresh therefore keeps the UserData
                        ' already stored. AddRecords and ModRecords copy it in from the local row
                        ' before writing.
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            sqlAP = sqlAP & ",UserData=@UserData"
                        End If
                        ' If turns a Nothing ListID into "", so the WHERE parameter always has a
                        ' value to bind.
                        .Parameters.AddWithValue("@ListID", If(toDoRecord.ListID, ""))
                        sqlAP = sqlAP & " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlAP
                    End With

                    ' The number of affected rows is not checked, so gRowsUpdated counts UPDATE
                    ' statements run, not rows actually changed.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    flds = ""
                    vals = ""
                    sqlAP = "INSERT INTO todo ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID is added first, so for a record that has one, the column and
                        ' value lists start without a comma and each later field adds its own.
                        If toDoRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                            flds = flds & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If toDoRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            flds = flds & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            flds = flds & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            flds = flds & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            flds = flds & ",Notes"
                            vals = vals & ",@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            flds = flds & ",Type"
                            vals = vals & ",@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            flds = flds & ",Priority"
                            vals = vals & ",@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            flds = flds & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            flds = flds & ",IsDone"
                            vals = vals & ",@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            flds = flds & ",ReminderDate"
                            vals = vals & ",@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            flds = flds & ",ReminderTime"
                            vals = vals & ",@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            flds = flds & ",CustomerRef_ListID"
                            vals = vals & ",@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            flds = flds & ",CustomerRef_FullName"
                            vals = vals & ",@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            flds = flds & ",EmployeeRef_ListID"
                            vals = vals & ",@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            flds = flds & ",EmployeeRef_FullName"
                            vals = vals & ",@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            flds = flds & ",LeadRef_ListID"
                            vals = vals & ",@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            flds = flds & ",LeadRef_FullName"
                            vals = vals & ",@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            flds = flds & ",VendorRef_ListID"
                            vals = vals & ",@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            flds = flds & ",VendorRef_FullName"
                            vals = vals & ",@VendorRef_FullName"
                        End If
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            flds = flds & ",UserData"
                            vals = vals & ",@UserData"
                        End If

                        sqlAP = sqlAP & flds & " ) VALUES ( " & vals & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlAP
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The log line includes the SQL built so far, which shows which columns were
                ' taken.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & toDoRecord.ListID & ". " & sqlAP & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same upsert and column rules as AccessPopulate, using SqlClient with @-named parameters.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim cmd As String = ""
        Dim sqlS As String = ""
        Dim flds As String = ""
        Dim vals As String = ""
        Dim count As Object = 0

        For Each toDoRecord As ToDo In toDoList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                sqlS = ""
                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup rule is the same as in AccessPopulate: when it is skipped, count
                ' keeps its last value.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    cmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    ' SqlClient binds parameters by name, so the order of the AddWithValue calls
                    ' does not matter for this writer, though it follows the same order as the
                    ' Access writer.
                    commandSQL = New SqlCommand(cmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                    count = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                ' With SqlClient, COUNT(*) comes back as a boxed Int32 in count, and the
                ' late-bound comparison with 0 works on it directly.
                If count > 0 Then
                    sqlS = "UPDATE todo Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' Fields are written in the same order and under the same empty-field rule
                        ' as the Access UPDATE, each parameter named after its column.
                        If toDoRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            sqlS = sqlS & "TimeCreated=@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            sqlS = sqlS & ",TimeModified=@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            sqlS = sqlS & ",EditSequence=@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            sqlS = sqlS & ",Notes=@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            sqlS = sqlS & ",Type=@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            sqlS = sqlS & ",Priority=@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            sqlS = sqlS & ",IsActive=@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            sqlS = sqlS & ",IsDone=@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            sqlS = sqlS & ",ReminderDate=@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            sqlS = sqlS & ",ReminderTime=@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            sqlS = sqlS & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            sqlS = sqlS & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            sqlS = sqlS & ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            sqlS = sqlS & ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            sqlS = sqlS & ",LeadRef_ListID=@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            sqlS = sqlS & ",LeadRef_FullName=@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            sqlS = sqlS & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            sqlS = sqlS & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        sqlS = sqlS & ",LSData=@LSData"
                        ' As in the Access writer, the Replace drops the comma left when
                        ' TimeCreated is empty, and the always-present LSData keeps the list from
                        ' being empty.
                        sqlS = sqlS.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            sqlS = sqlS & ",UserData=@UserData"
                        End If
                        ' Coalesced as in the Access writer, so the WHERE parameter is never
                        ' Nothing.
                        .Parameters.AddWithValue("@ListID", If(toDoRecord.ListID, ""))
                        sqlS = sqlS & " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlS
                    End With
                    ' The statement runs on oConnSQL, which must already be open: Populate opens
                    ' it, while RefreshFromQB and UpdateQB rely on it already being open.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    flds = ""
                    vals = ""
                    sqlS = "INSERT INTO todo ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' The INSERT collects columns and placeholders in two parallel strings,
                        ' appended together for each present field so their positions line up.
                        If toDoRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                            flds = flds & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If toDoRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            flds = flds & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            flds = flds & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            flds = flds & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            flds = flds & ",Notes"
                            vals = vals & ",@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            flds = flds & ",Type"
                            vals = vals & ",@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            flds = flds & ",Priority"
                            vals = vals & ",@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            flds = flds & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            flds = flds & ",IsDone"
                            vals = vals & ",@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            flds = flds & ",ReminderDate"
                            vals = vals & ",@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            flds = flds & ",ReminderTime"
                            vals = vals & ",@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            flds = flds & ",CustomerRef_ListID"
                            vals = vals & ",@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            flds = flds & ",CustomerRef_FullName"
                            vals = vals & ",@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            flds = flds & ",EmployeeRef_ListID"
                            vals = vals & ",@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            flds = flds & ",EmployeeRef_FullName"
                            vals = vals & ",@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            flds = flds & ",LeadRef_ListID"
                            vals = vals & ",@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            flds = flds & ",LeadRef_FullName"
                            vals = vals & ",@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            flds = flds & ",VendorRef_ListID"
                            vals = vals & ",@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            flds = flds & ",VendorRef_FullName"
                            vals = vals & ",@VendorRef_FullName"
                        End If
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            flds = flds & ",UserData"
                            vals = vals & ",@UserData"
                        End If

                        sqlS = sqlS & flds & " ) VALUES ( " & vals & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlS
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandSQL is a shared field, disposed here whether the failure came from the
                ' lookup or from the write; the loop then moves on to the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & toDoRecord.ListID & ". " & sqlS & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same upsert and column rules as AccessPopulate, using MySqlCommand with @-named parameters.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim cmd As String = ""
        Dim sqlM As String = ""
        Dim flds As String = ""
        Dim vals As String = ""
        Dim count As Object = 0

        For Each toDoRecord As ToDo In toDoList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                sqlM = ""
                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup rule is the same as in AccessPopulate: when it is skipped, count
                ' keeps its last value.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    cmd = "SELECT COUNT(*) FROM todo WHERE ListID = @ListID"
                    ' MySqlCommand binds @-named parameters by name, so the lookup's single
                    ' parameter matches its placeholder regardless of position.
                    commandMySQL = New MySqlCommand(cmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                    count = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                ' MySQL returns COUNT(*) as an Int64; the late-bound comparison widens 0 to match,
                ' so the test needs no cast.
                If count > 0 Then
                    sqlM = "UPDATE todo Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If toDoRecord.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the timestamp text from QuickBooks into a
                            ' DateTime before binding, so the column receives a date value rather
                            ' than the raw string.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            sqlM = sqlM & "TimeCreated=@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            sqlM = sqlM & ",TimeModified=@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            sqlM = sqlM & ",EditSequence=@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            sqlM = sqlM & ",Notes=@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            sqlM = sqlM & ",Type=@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            sqlM = sqlM & ",Priority=@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            sqlM = sqlM & ",IsActive=@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            sqlM = sqlM & ",IsDone=@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            sqlM = sqlM & ",ReminderDate=@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            sqlM = sqlM & ",ReminderTime=@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            sqlM = sqlM & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            sqlM = sqlM & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            sqlM = sqlM & ",EmployeeRef_ListID=@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            sqlM = sqlM & ",EmployeeRef_FullName=@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            sqlM = sqlM & ",LeadRef_ListID=@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            sqlM = sqlM & ",LeadRef_FullName=@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            sqlM = sqlM & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            sqlM = sqlM & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        sqlM = sqlM & ",LSData=@LSData"
                        sqlM = sqlM.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            sqlM = sqlM & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(toDoRecord.ListID, ""))
                        sqlM = sqlM & " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlM
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    flds = ""
                    vals = ""
                    sqlM = "INSERT INTO todo ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If toDoRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", toDoRecord.ListID)
                            flds = flds & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If toDoRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated))
                            flds = flds & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(toDoRecord.TimeModified))
                            flds = flds & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", toDoRecord.EditSequence)
                            flds = flds & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", toDoRecord.Notes)
                            flds = flds & ",Notes"
                            vals = vals & ",@Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.AddWithValue("@Type", toDoRecord.Type)
                            flds = flds & ",Type"
                            vals = vals & ",@Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.AddWithValue("@Priority", toDoRecord.Priority)
                            flds = flds & ",Priority"
                            vals = vals & ",@Priority"
                        End If
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(toDoRecord.IsActive))
                            flds = flds & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.AddWithValue("@IsDone", Convert.ToBoolean(toDoRecord.IsDone))
                            flds = flds & ",IsDone"
                            vals = vals & ",@IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.AddWithValue("@ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate))
                            flds = flds & ",ReminderDate"
                            vals = vals & ",@ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.AddWithValue("@ReminderTime", toDoRecord.ReminderTime)
                            flds = flds & ",ReminderTime"
                            vals = vals & ",@ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", toDoRecord.CustomerRef_ListID)
                            flds = flds & ",CustomerRef_ListID"
                            vals = vals & ",@CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", toDoRecord.CustomerRef_FullName)
                            flds = flds & ",CustomerRef_FullName"
                            vals = vals & ",@CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID)
                            flds = flds & ",EmployeeRef_ListID"
                            vals = vals & ",@EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName)
                            flds = flds & ",EmployeeRef_FullName"
                            vals = vals & ",@EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LeadRef_ListID", toDoRecord.LeadRef_ListID)
                            flds = flds & ",LeadRef_ListID"
                            vals = vals & ",@LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LeadRef_FullName", toDoRecord.LeadRef_FullName)
                            flds = flds & ",LeadRef_FullName"
                            vals = vals & ",@LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", toDoRecord.VendorRef_ListID)
                            flds = flds & ",VendorRef_ListID"
                            vals = vals & ",@VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", toDoRecord.VendorRef_FullName)
                            flds = flds & ",VendorRef_FullName"
                            vals = vals & ",@VendorRef_FullName"
                        End If
                        If toDoRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", toDoRecord.UserData)
                            flds = flds & ",UserData"
                            vals = vals & ",@UserData"
                        End If

                        ' The column and value lists are wrapped into one statement; with three
                        ' present fields the text has three columns and three placeholders in the
                        ' same order.
                        sqlM = sqlM & flds & " ) VALUES ( " & vals & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlM
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The shared command is disposed before moving on; the next record creates new
                ' MySqlCommand objects for both its lookup and its write.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & toDoRecord.ListID & ". " & sqlM & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same upsert and column rules as AccessPopulate, through the managed Oracle client on
    ''' oConnOracle. Placeholders are written with a colon and OracleParameter names without it.
    ''' OracleCommand binds parameters by position unless BindByName is set, and it is not set here,
    ''' so as with OleDb each parameter must be added in the order its placeholder appears; that is
    ''' why ListID comes last in the UPDATE, after the WHERE clause is reached.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim cmd As String = ""
        Dim sqlO As String = ""
        Dim flds As String = ""
        Dim vals As String = ""
        Dim count As Object = 0

        For Each toDoRecord As ToDo In toDoList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                sqlO = ""
                RaiseEvent StatusEvent("Sending to database: ToDo")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup rule is the same as in AccessPopulate: when it is skipped, count
                ' keeps its last value.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The lookup uses :ListID with a parameter named ListID; with a single
                    ' parameter, binding by position matches it anyway.
                    cmd = "SELECT COUNT(*) FROM todo WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(cmd, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", toDoRecord.ListID))
                    count = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                ' The Oracle client returns COUNT(*) as a Decimal, which the late-bound comparison
                ' with 0 handles just like the integer types of the other providers.
                If count > 0 Then
                    sqlO = "UPDATE todo Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If toDoRecord.TimeCreated <> "" Then
                            ' DateTime values are bound as parsed, and the Oracle parameter type
                            ' is inferred from the .NET value's type.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated)))
                            sqlO = sqlO & "TimeCreated=:TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(toDoRecord.TimeModified)))
                            sqlO = sqlO & ",TimeModified=:TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", toDoRecord.EditSequence))
                            sqlO = sqlO & ",EditSequence=:EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", toDoRecord.Notes))
                            sqlO = sqlO & ",Notes=:Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Type", toDoRecord.Type))
                            sqlO = sqlO & ",Type=:Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Priority", toDoRecord.Priority))
                            sqlO = sqlO & ",Priority=:Priority"
                        End If
                        ' IsActive and IsDone are passed as the text QuickBooks sent. The other
                        ' providers convert them with Convert.ToBoolean first.
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", toDoRecord.IsActive))
                            sqlO = sqlO & ",IsActive=:IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsDone", toDoRecord.IsDone))
                            sqlO = sqlO & ",IsDone=:IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate)))
                            sqlO = sqlO & ",ReminderDate=:ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderTime", toDoRecord.ReminderTime))
                            sqlO = sqlO & ",ReminderTime=:ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", toDoRecord.CustomerRef_ListID))
                            sqlO = sqlO & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", toDoRecord.CustomerRef_FullName))
                            sqlO = sqlO & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID))
                            sqlO = sqlO & ",EmployeeRef_ListID=:EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName))
                            sqlO = sqlO & ",EmployeeRef_FullName=:EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_ListID", toDoRecord.LeadRef_ListID))
                            sqlO = sqlO & ",LeadRef_ListID=:LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_FullName", toDoRecord.LeadRef_FullName))
                            sqlO = sqlO & ",LeadRef_FullName=:LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", toDoRecord.VendorRef_ListID))
                            sqlO = sqlO & ",VendorRef_ListID=:VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", toDoRecord.VendorRef_FullName))
                            sqlO = sqlO & ",VendorRef_FullName=:VendorRef_FullName"
                        End If
                        ' LSData is cleared on update here too, and left out of the INSERT.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sqlO = sqlO & ",LSData=:LSData"
                        ' The Replace clears the comma left by a missing TimeCreated, as in the
                        ' other writers. The parameters were added in the same order as the
                        ' assignments, which binding by position depends on.
                        sqlO = sqlO.Replace("UPDATE todo Set ,", "UPDATE todo Set ")
                        If toDoRecord.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", toDoRecord.UserData))
                            sqlO = sqlO & ",UserData=:UserData"
                        End If
                        ' ListID is added after UserData because :ListID is the last placeholder
                        ' in the statement.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(toDoRecord.ListID, "")))
                        sqlO = sqlO & " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlO
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    flds = ""
                    vals = ""
                    sqlO = "INSERT INTO todo ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' In the INSERT the parameters are added in the same order as flds and
                        ' vals, so binding by position matches each placeholder to its column.
                        If toDoRecord.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", toDoRecord.ListID))
                            flds = flds & "ListID"
                            vals = vals & ":ListID"
                        End If
                        If toDoRecord.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(toDoRecord.TimeCreated)))
                            flds = flds & ",TimeCreated"
                            vals = vals & ",:TimeCreated"
                        End If
                        If toDoRecord.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(toDoRecord.TimeModified)))
                            flds = flds & ",TimeModified"
                            vals = vals & ",:TimeModified"
                        End If
                        If toDoRecord.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", toDoRecord.EditSequence))
                            flds = flds & ",EditSequence"
                            vals = vals & ",:EditSequence"
                        End If
                        If toDoRecord.Notes <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", toDoRecord.Notes))
                            flds = flds & ",Notes"
                            vals = vals & ",:Notes"
                        End If
                        If toDoRecord.Type <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Type", toDoRecord.Type))
                            flds = flds & ",Type"
                            vals = vals & ",:Type"
                        End If
                        If toDoRecord.Priority <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Priority", toDoRecord.Priority))
                            flds = flds & ",Priority"
                            vals = vals & ",:Priority"
                        End If
                        ' IsActive is bound as text in the INSERT as well, matching this writer's
                        ' UPDATE branch.
                        If toDoRecord.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", toDoRecord.IsActive))
                            flds = flds & ",IsActive"
                            vals = vals & ",:IsActive"
                        End If
                        If toDoRecord.IsDone <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsDone", toDoRecord.IsDone))
                            flds = flds & ",IsDone"
                            vals = vals & ",:IsDone"
                        End If
                        If toDoRecord.ReminderDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderDate", Convert.ToDateTime(toDoRecord.ReminderDate)))
                            flds = flds & ",ReminderDate"
                            vals = vals & ",:ReminderDate"
                        End If
                        If toDoRecord.ReminderTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReminderTime", toDoRecord.ReminderTime))
                            flds = flds & ",ReminderTime"
                            vals = vals & ",:ReminderTime"
                        End If
                        If toDoRecord.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", toDoRecord.CustomerRef_ListID))
                            flds = flds & ",CustomerRef_ListID"
                            vals = vals & ",:CustomerRef_ListID"
                        End If
                        If toDoRecord.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", toDoRecord.CustomerRef_FullName))
                            flds = flds & ",CustomerRef_FullName"
                            vals = vals & ",:CustomerRef_FullName"
                        End If
                        If toDoRecord.EmployeeRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_ListID", toDoRecord.EmployeeRef_ListID))
                            flds = flds & ",EmployeeRef_ListID"
                            vals = vals & ",:EmployeeRef_ListID"
                        End If
                        If toDoRecord.EmployeeRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EmployeeRef_FullName", toDoRecord.EmployeeRef_FullName))
                            flds = flds & ",EmployeeRef_FullName"
                            vals = vals & ",:EmployeeRef_FullName"
                        End If
                        If toDoRecord.LeadRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_ListID", toDoRecord.LeadRef_ListID))
                            flds = flds & ",LeadRef_ListID"
                            vals = vals & ",:LeadRef_ListID"
                        End If
                        If toDoRecord.LeadRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LeadRef_FullName", toDoRecord.LeadRef_FullName))
                            flds = flds & ",LeadRef_FullName"
                            vals = vals & ",:LeadRef_FullName"
                        End If
                        If toDoRecord.VendorRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_ListID", toDoRecord.VendorRef_ListID))
                            flds = flds & ",VendorRef_ListID"
                            vals = vals & ",:VendorRef_ListID"
                        End If
                        If toDoRecord.VendorRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorRef_FullName", toDoRecord.VendorRef_FullName))
                            flds = flds & ",VendorRef_FullName"
                            vals = vals & ",:VendorRef_FullName"
                        End If

                        If toDoRecord.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", toDoRecord.UserData))
                            flds = flds & ",UserData"
                            vals = vals & ",:UserData"
                        End If

                        sqlO = sqlO & flds & " ) VALUES ( " & vals & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlO
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandOracle may hold either the lookup or the write command; either one is
                ' disposed before the failure is logged and the next record starts.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & toDoRecord.ListID & ". " & sqlO & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub

    Private Sub WalkToDoQueryRs(_toDoList As List(Of ToDo), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing ToDo Response.", gMyName, False)

            ' LoadXml throws on text that is not well-formed XML, and the catch below then ends
            ' parsing with nothing appended.
            Dim xmlDoc As New XmlDocument
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            Dim dataNodeList As XmlNodeList

            If (_AddRs) Then
                dataNodeList = xmlDoc.GetElementsByTagName("ToDoAddRs")
            ElseIf (_ModRs) Then
                dataNodeList = xmlDoc.GetElementsByTagName("ToDoModRs")
            Else
                dataNodeList = xmlDoc.GetElementsByTagName("ToDoQueryRs")
            End If

            ' When no matching element exists, the list is left unchanged. Only the first matching
            ' element is kept in gResponseNode.
            If dataNodeList.Count > 0 Then
                ' gResponseNode is a shared global, so this assignment also changes what other
                ' code later reads from it.
                gResponseNode = dataNodeList.Item(0)
                ' gStatusCode must be numeric text; otherwise Convert.ToInt32 throws and the catch
                ' ends parsing. A negative code parses nothing.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    Dim oList As XmlNodeList = gResponseNode.SelectNodes("//ToDoRet")
                    For i As Integer = 0 To oList.Count - 1
                        Dim node As XmlNode = oList.Item(i)
                        WalkToDoRet(node, _toDoList)
                    Next
                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ToDo Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Parsing ToDo Table.", ex.Message, "", Nothing)
        End Try
    End Sub

    Private Sub WalkToDoRet(ToDoRet As XmlNode, _toDoList As List(Of ToDo))
        Try
            ' A Nothing node exits the Try with nothing appended and nothing logged.
            If ToDoRet Is Nothing Then
                Exit Try
            End If

            ' The record is appended only after every field has been read, so an exception part
            ' way through leaves _toDoList without a partial record.
            Dim _tempToDo As New ToDo

            With _tempToDo

                If Not ToDoRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = ToDoRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' Values are kept as text exactly as they appear in the reply; date and flag
                    ' conversion happens later in the writers.
                    .TimeCreated = ToDoRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = ToDoRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = ToDoRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Notes") Is Nothing Then
                    .Notes = ToDoRet.SelectSingleNode("./Notes").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Type") Is Nothing Then
                    .Type = ToDoRet.SelectSingleNode("./Type").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./Priority") Is Nothing Then
                    .Priority = ToDoRet.SelectSingleNode("./Priority").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = ToDoRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./IsDone") Is Nothing Then
                    .IsDone = ToDoRet.SelectSingleNode("./IsDone").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./ReminderDate") Is Nothing Then
                    ' ReminderDate is stored as text here and converted by Convert.ToDateTime when
                    ' written, while ReminderTime stays text all the way to the database.
                    .ReminderDate = ToDoRet.SelectSingleNode("./ReminderDate").InnerText
                End If
                If Not ToDoRet.SelectSingleNode("./ReminderTime") Is Nothing Then
                    .ReminderTime = ToDoRet.SelectSingleNode("./ReminderTime").InnerText
                End If
                ' Reference children are read only when the parent reference element exists.
                If Not ToDoRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    ' With CustomerRef present but lacking FullName, only CustomerRef_ListID is
                    ' set; on update the writers then store the ListID and leave the stored
                    ' FullName column as it was.
                    If Not ToDoRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                        .CustomerRef_ListID = ToDoRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                        .CustomerRef_FullName = ToDoRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./EmployeeRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./EmployeeRef/ListID") Is Nothing Then
                        .EmployeeRef_ListID = ToDoRet.SelectSingleNode("./EmployeeRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./EmployeeRef/FullName") Is Nothing Then
                        .EmployeeRef_FullName = ToDoRet.SelectSingleNode("./EmployeeRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./LeadRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./LeadRef/ListID") Is Nothing Then
                        .LeadRef_ListID = ToDoRet.SelectSingleNode("./LeadRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./LeadRef/FullName") Is Nothing Then
                        .LeadRef_FullName = ToDoRet.SelectSingleNode("./LeadRef/FullName").InnerText
                    End If
                End If
                If Not ToDoRet.SelectSingleNode("./VendorRef") Is Nothing Then
                    If Not ToDoRet.SelectSingleNode("./VendorRef/ListID") Is Nothing Then
                        .VendorRef_ListID = ToDoRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    End If
                    If Not ToDoRet.SelectSingleNode("./VendorRef/FullName") Is Nothing Then
                        .VendorRef_FullName = ToDoRet.SelectSingleNode("./VendorRef/FullName").InnerText
                    End If
                End If

            End With
            _toDoList.Add(_tempToDo)

        Catch ex As Exception
            ' The error is logged with only the exception text; the node is dropped and
            ' WalkToDoQueryRs goes on to the next one.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkToDoRet", ex.Message, "", Nothing)
        End Try
    End Sub


End Class
