' Copies QuickBooks payroll wage items into a relational table and sends locally queued additions
' and deletions back to QuickBooks. Populate and RefreshFromQB send a query, parse each
' PayrollItemWageRet element of the XML reply into payrollItemWageList, and pass that list to
' SendResponseToDatabase. SendResponseToDatabase picks an Access, SQL Server/Azure, MySQL or
' Oracle writer, which updates or inserts one row per record. UpdateQB reads rows flagged for
' adding or deleting into payrollItemWageListToUpd and sends each one through AddRecords or
' DeleteRecords. Most state moves through shared globals such as gResponse, gStatusCode,
' gStatusMessage, gCancel and the record counters, so each step relies on the one before it having
' set them.
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

''' <summary>
''' The class holds no connection of its own. It uses the shared connection and command objects
''' (oConnAccess, commandSQL and so on) and reports progress only through the three events declared
''' below.
''' </summary>
Public Class PayrollItemWages
    ''' <summary>
    ''' Records parsed from the last QuickBooks reply. Populate, RefreshFromQB and AddRecords each
    ''' replace this list before parsing, and every database writer iterates whatever it holds at
    ''' that moment.
    ''' </summary>
    Public payrollItemWageList As List(Of PayrollItemWage)
    ''' <summary>
    ''' Rows read back from the database for UpdateQB to push to QuickBooks: rows to add come first,
    ''' then rows to delete, each group in reader order.
    ''' </summary>
    Public payrollItemWageListToUpd As List(Of PayrollItemWage)

#Region "Constants"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Prefix of the QuickBooks request and response elements. It is passed to every request helper
    ''' and also appears in log and error texts.
    ''' </summary>
    Public Const TableNameQB As String = "PayrollItemWage"
    ''' <summary>
    ''' Target table name. It is concatenated directly into every SQL statement built below, so it
    ''' must be a valid identifier for every supported database.
    ''' </summary>
    Public Const TableNameDB As String = "payrollitemwage"
    Public Const EnumTableName As qbTableName = qbTableName.PayrollItemWage
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' Capability flags for callers. UpdateQB in this class acts only on rows whose Operation is
    ''' "add" or "delete", which matches UpdateAllows being False.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

#End Region

    ''' <summary>
    ''' Both lists start empty, so a caller can read Count before any run without a null check.
    ''' </summary>
    Sub New()
        payrollItemWageList = New List(Of PayrollItemWage)
        payrollItemWageListToUpd = New List(Of PayrollItemWage)

    End Sub

#Region "FullPopulate"

    'TableStatus and EventArgs
    Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Progress as (done, expected). While rows are written to the database the pair is gRecordSent
    ''' and gtotalRecord. During UpdateQB it is the added or deleted count against the table's
    ''' InsertCount or DeleteCount.
    ''' </summary>
    Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised at cancellation checkpoints when gCancel is set. The method that raises it then
    ''' returns False or exits.
    ''' </summary>
    Event CancelEvent()

    ''' <summary>
    ''' Full load of the table. It counts records in QuickBooks, queries them all, parses the reply
    ''' and writes every record. It returns True only when the query status is zero and the write
    ''' loop was not cancelled. A zero count or a non-zero status falls through to the message check
    ''' at the end, which returns False on both of its branches: a warning for the "no matching
    ''' object" reply, an error for anything else.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating PayrollItemWage Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating PayrollItemWage Table.")
            ' gRecordSent is reset here and again before the write so the RecordEvent counter does
            ' not carry over from the previous table.
            gRecordSent = 0
            payrollItemWageList = New List(Of PayrollItemWage)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' In a single-line If, every statement after Then runs only when the condition holds,
            ' so both the event and the Return depend on gCancel.
            If gCancel Then RaiseEvent CancelEvent() : Return False
            ' Sets gRetCount, which is compared below as text. A count of "0" skips the query and
            ' goes straight to the message check.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then RaiseEvent CancelEvent() : Return False
                ' Fills gResponse with the reply XML. When the reply is empty, gStatusMessage
                ' holds the reason, which is logged below.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then RaiseEvent CancelEvent() : Return False

                ' An empty reply means nothing usable came back, so the status message is logged
                ' and the run stops before any parsing.
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' Reads the status attributes of the reply into gStatusCode, gStatusMessage and
                ' related globals. gStatusCode decides the branch that follows.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB, "")

                    ' No explicit response is passed, so gResponse is parsed, adding one
                    ' PayrollItemWage per PayrollItemWageRet element.
                    WalkPayrollItemWageQueryRs(payrollItemWageList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then RaiseEvent CancelEvent() : Return False

                    ' Denominator of RecordEvent while the rows are written.
                    gtotalRecord = payrollItemWageList.Count
                    gRecordSent = 0

                    ' The connection is opened before the delete or recreate step, so a failure
                    ' leaves the table as it was.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent() : Return False
                    End If

                    ' AppendStartQuery and AppendEndQuery bracket the writes. AppendEndQuery is
                    ' skipped when the write is cancelled.
                    AppendStartQuery(TableNameDB)

                    ' In "del" mode the table is either recreated or emptied first, so the writers
                    ' start from an empty table. Any other append mode keeps existing rows, and
                    ' the writers' ListID lookup decides between update and insert.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    SendResponseToDatabase()
                    ' Here the method only returns False. The writer loops raise CancelEvent
                    ' themselves when they stop on gCancel.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    ' Returns True even if some rows failed, because the writers log per-row
                    ' errors through NewError and keep going.
                    Return True

                End If
            End If

            ' Exact text match on the QuickBooks status message. Any difference in wording sends
            ' the run to the error branch instead of the warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Any exception from the steps above is logged and recorded here. The method does not
            ' rethrow.
            glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region

#Region "RefreshFromDatabase"

    ''' <summary>
    ''' Incremental update. It first removes rows for list items that QuickBooks reports as deleted,
    ''' then queries changed items and upserts them. Unlike Populate, it makes no record-count
    ''' query, does no table reset, and calls neither OpenDatabaseConnection nor the Append start
    ''' and end queries.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing PayrollItemWage Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing PayrollItemWage Table.")
            gRecordSent = 0
            payrollItemWageList = New List(Of PayrollItemWage)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            'Handles deleted records from QB
            HandlesDeletedListFromQB()
            ' Deleted items are handled before this query, so HandlesDeletedListFromQB's request
            ' and reply are finished before gResponse and the status globals are filled with this
            ' reply.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            If gResponse = "" Then
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            ' A zero status code is the only path that writes rows and returns True.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkPayrollItemWageQueryRs(payrollItemWageList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then RaiseEvent CancelEvent() : Return False
                gtotalRecord = payrollItemWageList.Count
                gRecordSent = 0
                ' mRefreshing forces the ListID existence check in each writer, so changed items
                ' update their rows instead of being inserted again. SendResponseToDatabase
                ' catches its own exceptions, so the next line runs once the write returns and the
                ' flag is cleared.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Two wordings of the empty reply are treated as "nothing changed" and logged as info
            ' rather than as an error. Both still return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted list items of this type, parses them into gListDeletedRetList
    ''' and deletes the matching database rows by ListID. Any exception is logged and swallowed, so
    ''' RefreshFromQB goes on with its own query either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            Dim DeleteFromDatabaseSuccess As Boolean
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' Uses a status reader specific to the deleted-list reply. A non-zero code skips all
            ' deletions.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                'Delete record from database
                DeleteFromDatabaseSuccess = False
                ' DeleteFromDatabaseSuccess is set False once before the loop and passed to each
                ' delete call. The record's data is logged under "ListDeleted" whenever the flag
                ' is True after a call.
                For Each _record As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, _record.ListID, DeleteFromDatabaseSuccess)
                    If DeleteFromDatabaseSuccess Then glog.LogEntry(gInfo, _record.PrintData, "ListDeleted", False)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)

        End Try
    End Sub


#End Region

#Region "SendUpdateToQb"
    ''' <summary>
    ''' Pushes pending local changes to QuickBooks. Rows to add are read first, then rows to delete,
    ''' all into payrollItemWageListToUpd, and each row is sent in that order. A failure on one
    ''' record is logged and that record is skipped. The method returns True unless it is cancelled
    ''' or an exception occurs outside the per-record Try.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. " & TableNameQB & " table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & TableNameQB & " table.")
            gRecordSent = 0

            ' The request ID rises by one for every record, whatever its operation and even when
            ' it throws. For example, the third record gets ID 3 even if the second was a delete
            ' or failed. Only AddRecords uses the ID.
            Dim requestID As Integer = 1

            ' New lists on each run, so request and response pairs from an earlier table do not
            ' mix in with this one.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            payrollItemWageListToUpd = New List(Of PayrollItemWage)


            ' The reader is kept in the shared dataReaderObject. A Nothing reader skips the loop,
            ' and Finally closes the reader even if loading a row throws.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Try
                    Do While dataReaderObject.Read()
                        Dim _tempPayrollItemWage = New PayrollItemWage
                        'Reads the record from the database and populates the PayrollItemWage object
                        _tempPayrollItemWage.SetDataFromDB(dataReaderObject)
                        ' Each loaded row keeps its Operation value, which is read later to choose
                        ' between add and delete.
                        payrollItemWageListToUpd.Add(_tempPayrollItemWage)
                    Loop
                Finally
                    dataReaderObject.Close()
                End Try
            End If

            ' The same shared reader variable is reused for rows to delete. Both groups end up in
            ' one list and are told apart only by Operation.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim _tempPayrollItemWage2 = New PayrollItemWage
                    'Reads the record from the database and populates the PayrollItemWage object
                    _tempPayrollItemWage2.SetDataFromDB(dataReaderObject)
                    payrollItemWageListToUpd.Add(_tempPayrollItemWage2)
                Loop
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' The expected totals for RecordEvent are looked up by gCurrentTableNameDB, not by
            ' TableNameDB.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            For Each _tempPayrollItemWage As PayrollItemWage In payrollItemWageListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals. The error calls read
                    ' gIDKEYUpdating, and AddRecords puts gUserData back on the refreshed row, so
                    ' both must be set before the dispatch.
                    gIDKEYUpdating = _tempPayrollItemWage.ListID
                    gUserData = _tempPayrollItemWage.UserData
                    ' Operation is compared exactly. A row with any other value is skipped but
                    ' still consumes a request ID.
                    If _tempPayrollItemWage.Operation = "delete" Then DeleteRecords(_tempPayrollItemWage)
                    If _tempPayrollItemWage.Operation = "add" Then AddRecords(_tempPayrollItemWage, requestID)
                    requestID += 1
                Catch ex As Exception
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table" & ". ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' Cancellation is checked only after a record finishes, so a record already being
                ' sent always completes.
                If gCancel Then RaiseEvent CancelEvent() : Return False
            Next

            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table" & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function


#End Region

#Region "SendAddDeleteMergeToQB"

    ''' <summary>
    ''' Deletes one QuickBooks list item by ListID. On success with gRefreshDatabase set, it also
    ''' removes the local row. On failure, the local row is passed to SetOperationFieldListID
    ''' instead.
    ''' </summary>
    Private Sub DeleteRecords(_tempPayrollItemWage As PayrollItemWage)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            ' Leaves the request in gXmlBuilder and the reply, status and any QuickBooks error
            ' text in the globals read below.
            DeleteListRecordFromQB(_tempPayrollItemWage.ListID, TableNameQB)

            ' The request and reply are recorded under the ListID whether or not the delete
            ' worked, so failures also appear in the trace.
            gRequestXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, gResponse & gResponseQBError))

            ' Status code "0" is the only success. gRecordDeleted keeps counting across records
            ' and is reported against gRecordDeleteCount.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPayrollItemWage.ListID, gMyName, False)
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempPayrollItemWage.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPayrollItemWage.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' The local row is kept and flagged, and the QuickBooks status message becomes the
                ' recorded error for this ListID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: " & TableNameQB & ". Record: " & _tempPayrollItemWage.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & TableNameQB & " table" & ". ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Sends one add request built from a database row. When gRefreshDatabase is set, it replaces
    ''' the local row with the record QuickBooks returned. The steps run in a fixed order:
    ''' validation, header, body, footer, send, status read. Each step depends on the shared
    ''' gXmlBuilder and the response globals left by the previous step.
    ''' </summary>
    Private Sub AddRecords(_tempPayrollItemWage As PayrollItemWage, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub
            Dim checkError As String
            checkError = ""
            ' An empty string means the record passed the pre-send checks. Any other text is the
            ' reason it failed, and it is logged and recorded as the response below.
            checkError = _tempPayrollItemWage.CheckBeforeSend_AddRq()
            If checkError = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the method before the footer, so
                ' nothing is sent, counted or recorded for this record.
                If _tempPayrollItemWage.BuildXml_AddRq <> "" Then Exit Sub
                BuildXmlTableFooterAddRq(TableNameQB)
                ' Sends the assembled request and keeps the reply in gResponse.
                ' GetAttributesFromAddRs then reads the status and any error text from it.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the severity. It becomes "Added" only after a successful local refresh.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, gResponse & gResponseQBError))

                ' Success needs both a severity other than "Error" and a non-empty reply, so a
                ' warning severity still counts as added.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        ' Replaces the class list with the records parsed from the add reply, so
                        ' SendResponseToDatabase below writes only what this reply returned.
                        payrollItemWageList = New List(Of PayrollItemWage)
                        ' _AddRs True makes the parser look for the PayrollItemWageAddRs wrapper
                        ' instead of the query wrapper.
                        WalkPayrollItemWageQueryRs(payrollItemWageList, gResponse, True)
                        ' The item is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local ListID is marked so that it is not added again.
                        If payrollItemWageList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                        ' First throws when the response holds no PayrollItemWageRet, and that
                        ' lands in the Catch below before the local row is touched. Parsed
                        ' records carry no UserData, so the value read from the database is put
                        ' back.
                        payrollItemWageList.First.UserData = gUserData
                        ' The row is removed under the local ListID and rewritten from the reply,
                        ' which carries QuickBooks's ListID. For example, a row held as ListID A
                        ' and returned as ListID B ends up as one row under B.
                        DeleteListRecordFromDB(TableNameDB, _tempPayrollItemWage.ListID, False)
                        ' mRefreshing is False here, so whether the writer checks for an existing
                        ' row depends on gSupportUserDataField and gAppendData. The delete just
                        ' before leaves no row under the old ListID either way.
                        SendResponseToDatabase()
                        gOperationResult = "Added"

                        ' Flags the rewritten row by the ListID QuickBooks returned, not the local
                        ' one.
                        SetOperationFieldListID(TableNameDB, payrollItemWageList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' On a rejected add, the error is recorded and the local row is flagged under
                    ' its own ListID, leaving its data unchanged.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: " & TableNameQB & ". " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempPayrollItemWage.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' On a validation failure, an empty request is recorded with the check message as
                ' its response, so the trace still shows an entry for this ListID.
                gRequestXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempPayrollItemWage.ListID, checkError))
                glog.LogEntry(gError, TableNameQB & " table. ListID: " & _tempPayrollItemWage.ListID & ". Error . " & checkError, gMyName, False)
                NewError(TableNameQB, "AddRecords", checkError, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & TableNameQB & " table" & ". ListID:" & _tempPayrollItemWage.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


#End Region

#Region "Support Routines"

    ''' <summary>
    ''' Routes to the writer for the configured provider. SQL Server CE shares the SQL Server
    ''' path with SqlCommand and oConnSQL. Any other DbType writes nothing. Errors here are
    ''' logged and added to the error list.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try

            'Access
            If gDatabaseSchema.DbType = DatabaseType.Access Then
                AccessPopulate()
            ElseIf gDatabaseSchema.DbType = DatabaseType.SQLServer Then
                SQLServerPopulate()
            ElseIf gDatabaseSchema.DbType = DatabaseType.Azure Then
                ' Azure goes through the same SqlClient writer as SQL Server.
                SQLServerPopulate()
            ElseIf gDatabaseSchema.DbType = DatabaseType.MySQL Then
                MySQLServerPopulate()
            ElseIf gDatabaseSchema.DbType = DatabaseType.Oracle Then
                OraclePopulate()
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending " & TableNameQB & " Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each record in payrollItemWageList to Access through OLE DB. A COUNT by ListID
    ''' chooses between UPDATE and INSERT, and each statement names only the fields that hold text.
    ''' Each record has its own Try, so a bad row is logged and the loop moves on. gCancel stops the
    ''' loop before the next record.
    ''' </summary>
    Private Sub AccessPopulate()

        Dim CheckIdentity As String = ""
        Dim accesscommandbuilder As String = ""
        Dim accesscommandcolumns As String = ""
        Dim accesscommandvalues As String = ""
        ' count is an Object compared with > 0 through late binding. It is set only when the check
        ' runs, so when the check is skipped it keeps its starting 0 and every record takes the
        ' INSERT branch.
        Dim count As Object = 0

        For Each _tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                ' Incremented before the write, so a row that fails is still counted as sent in
                ' RecordEvent.
                gRecordSent += 1
                accesscommandbuilder = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when the UserData field is supported, the append
                ' mode is empty or RefreshFromQB is writing. In "del" mode, Populate has already
                ' emptied or recreated the table before this loop runs.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    CheckIdentity = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(CheckIdentity, oConnAccess)
                    ' If(x, "") turns a Nothing ListID into an empty string, so the parameter
                    ' always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                    count = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                If count > 0 Then
                    ' Empty fields are left out of the SET list, so an UPDATE never clears a
                    ' column that the parsed record left blank.
                    accesscommandbuilder = "UPDATE " & TableNameDB & " Set "
                    commandAccess = New System.Data.OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Convert.ToDateTime throws on text it cannot parse. The whole row is then
                        ' skipped by the Catch at the end of the loop body.
                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            accesscommandbuilder = accesscommandbuilder & "TimeCreated=@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            accesscommandbuilder = accesscommandbuilder & ",TimeModified=@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            accesscommandbuilder = accesscommandbuilder & ",EditSequence=@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            accesscommandbuilder = accesscommandbuilder & ",Name=@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            accesscommandbuilder = accesscommandbuilder & ",IsActive=@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            accesscommandbuilder = accesscommandbuilder & ",WageType=@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            accesscommandbuilder = accesscommandbuilder & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            accesscommandbuilder = accesscommandbuilder & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        ' LSData is set to an empty string on every UPDATE. Because it is always
                        ' added, the SET list is never empty, even when every other field is
                        ' blank.
                        .Parameters.AddWithValue("@LSData", "")
                        accesscommandbuilder = accesscommandbuilder & ",LSData=@LSData"
                        ' Only TimeCreated is written without a leading comma, so when it is
                        ' absent the list starts with a comma, which is removed here. Example with
                        ' only Name set: "UPDATE payrollitemwage Set ,Name=@Name,LSData=@LSData"
                        ' becomes "UPDATE payrollitemwage Set Name=@Name,LSData=@LSData".
                        accesscommandbuilder = accesscommandbuilder.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        ' UserData is appended after the comma cleanup, which works because LSData
                        ' always comes before it.
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            accesscommandbuilder = accesscommandbuilder & ",UserData=@UserData"
                        End If
                        ' OLE DB binds parameters by position, not by name. ListID is added last
                        ' to match the WHERE placeholder at the end, and every parameter is added
                        ' in the same order as its placeholder in the text.
                        .Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                        accesscommandbuilder = accesscommandbuilder & " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = accesscommandbuilder
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    accesscommandcolumns = ""
                    accesscommandvalues = ""
                    ' ListID is the only column written without a leading comma. When ListID is
                    ' empty, TrimStart removes the comma that the first present field brings. For
                    ' example, with only Name and WageType set, ",Name,WageType" becomes
                    ' "Name,WageType" and the values become "@Name,@WageType". INSERT does not
                    ' write LSData.
                    accesscommandbuilder = "INSERT INTO " & TableNameDB & " ( "
                    commandAccess = New System.Data.OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If _tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPayrollItemWage.ListID)
                            accesscommandcolumns = accesscommandcolumns & "ListID"
                            accesscommandvalues = accesscommandvalues & "@ListID"
                        End If
                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            accesscommandcolumns = accesscommandcolumns & ",TimeCreated"
                            accesscommandvalues = accesscommandvalues & ",@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            accesscommandcolumns = accesscommandcolumns & ",TimeModified"
                            accesscommandvalues = accesscommandvalues & ",@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            accesscommandcolumns = accesscommandcolumns & ",EditSequence"
                            accesscommandvalues = accesscommandvalues & ",@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            accesscommandcolumns = accesscommandcolumns & ",Name"
                            accesscommandvalues = accesscommandvalues & ",@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            accesscommandcolumns = accesscommandcolumns & ",IsActive"
                            accesscommandvalues = accesscommandvalues & ",@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            accesscommandcolumns = accesscommandcolumns & ",WageType"
                            accesscommandvalues = accesscommandvalues & ",@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            accesscommandcolumns = accesscommandcolumns & ",ExpenseAccountRef_ListID"
                            accesscommandvalues = accesscommandvalues & ",@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            accesscommandcolumns = accesscommandcolumns & ",ExpenseAccountRef_FullName"
                            accesscommandvalues = accesscommandvalues & ",@ExpenseAccountRef_FullName"
                        End If
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            accesscommandcolumns = accesscommandcolumns & ",UserData"
                            accesscommandvalues = accesscommandvalues & ",@UserData"
                        End If


                        'Lastly inserts into database
                        accesscommandbuilder = accesscommandbuilder & accesscommandcolumns.TrimStart(","c) & " ) VALUES ( " & accesscommandvalues.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = accesscommandbuilder
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared variable. It is disposed here so the failed command is
                ' released before the next record creates a new one.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempPayrollItemWage.ListID & ". " & accesscommandbuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same upsert as AccessPopulate, done through SqlClient on oConnSQL. It serves both SQL Server
    ''' and Azure. SqlClient matches @-named parameters by name, but the fields are still added in
    ''' the same order as in the other writers.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim CheckIdentity As String = ""
        Dim SQLcommandbuilder As String = ""
        Dim SQLcommandcolumns As String = ""
        Dim SQLcommandvalues As String = ""
        Dim count As Object = 0

        For Each _tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent += 1
                SQLcommandbuilder = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs under the same three conditions as in the Access
                ' writer. When it is skipped, count stays 0 and the row is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    CheckIdentity = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(CheckIdentity, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                    count = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                If count > 0 Then
                    SQLcommandbuilder = "UPDATE " & TableNameDB & " Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            SQLcommandbuilder = SQLcommandbuilder & "TimeCreated=@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            SQLcommandbuilder = SQLcommandbuilder & ",TimeModified=@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            SQLcommandbuilder = SQLcommandbuilder & ",EditSequence=@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            SQLcommandbuilder = SQLcommandbuilder & ",Name=@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            SQLcommandbuilder = SQLcommandbuilder & ",IsActive=@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            SQLcommandbuilder = SQLcommandbuilder & ",WageType=@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            SQLcommandbuilder = SQLcommandbuilder & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            SQLcommandbuilder = SQLcommandbuilder & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SQLcommandbuilder = SQLcommandbuilder & ",LSData=@LSData"
                        ' Same leading-comma cleanup as the Access writer. For example, "Set
                        ' ,EditSequence=..." becomes "Set EditSequence=..." when TimeCreated is
                        ' empty.
                        SQLcommandbuilder = SQLcommandbuilder.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            SQLcommandbuilder = SQLcommandbuilder & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                        SQLcommandbuilder = SQLcommandbuilder & " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLcommandbuilder
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    SQLcommandcolumns = ""
                    SQLcommandvalues = ""
                    SQLcommandbuilder = "INSERT INTO " & TableNameDB & " ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPayrollItemWage.ListID)
                            SQLcommandcolumns = SQLcommandcolumns & "ListID"
                            SQLcommandvalues = SQLcommandvalues & "@ListID"
                        End If
                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            SQLcommandcolumns = SQLcommandcolumns & ",TimeCreated"
                            SQLcommandvalues = SQLcommandvalues & ",@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            SQLcommandcolumns = SQLcommandcolumns & ",TimeModified"
                            SQLcommandvalues = SQLcommandvalues & ",@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            SQLcommandcolumns = SQLcommandcolumns & ",EditSequence"
                            SQLcommandvalues = SQLcommandvalues & ",@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            SQLcommandcolumns = SQLcommandcolumns & ",Name"
                            SQLcommandvalues = SQLcommandvalues & ",@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            SQLcommandcolumns = SQLcommandcolumns & ",IsActive"
                            SQLcommandvalues = SQLcommandvalues & ",@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            SQLcommandcolumns = SQLcommandcolumns & ",WageType"
                            SQLcommandvalues = SQLcommandvalues & ",@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            SQLcommandcolumns = SQLcommandcolumns & ",ExpenseAccountRef_ListID"
                            SQLcommandvalues = SQLcommandvalues & ",@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            SQLcommandcolumns = SQLcommandcolumns & ",ExpenseAccountRef_FullName"
                            SQLcommandvalues = SQLcommandvalues & ",@ExpenseAccountRef_FullName"
                        End If
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            SQLcommandcolumns = SQLcommandcolumns & ",UserData"
                            SQLcommandvalues = SQLcommandvalues & ",@UserData"
                        End If

                        'Lastly inserts into database
                        SQLcommandbuilder = SQLcommandbuilder & SQLcommandcolumns.TrimStart(","c) & " ) VALUES ( " & SQLcommandvalues.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLcommandbuilder
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandSQL is shared, so the failed command is disposed before the loop moves to
                ' the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempPayrollItemWage.ListID & ". " & SQLcommandbuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same upsert through MySqlCommand on oConnMySQL, with @-named parameters and the same rules
    ''' for empty fields and comma cleanup as the other writers.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim CheckIdentity As String = ""
        Dim MySQLcommandbuilder As String = ""
        Dim MySQLcommandcolumns As String = ""
        Dim MySQLcommandvalues As String = ""
        Dim count As Object = 0

        For Each _tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent += 1
                MySQLcommandbuilder = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only under these conditions. Otherwise count keeps its
                ' starting 0 and each record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    CheckIdentity = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(CheckIdentity, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                    count = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If count > 0 Then
                    MySQLcommandbuilder = "UPDATE " & TableNameDB & " Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            MySQLcommandbuilder = MySQLcommandbuilder & "TimeCreated=@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            MySQLcommandbuilder = MySQLcommandbuilder & ",TimeModified=@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",EditSequence=@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",Name=@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            MySQLcommandbuilder = MySQLcommandbuilder & ",IsActive=@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",WageType=@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        MySQLcommandbuilder = MySQLcommandbuilder & ",LSData=@LSData"
                        ' Same leading-comma cleanup as the Access writer.
                        MySQLcommandbuilder = MySQLcommandbuilder.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            MySQLcommandbuilder = MySQLcommandbuilder & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_tempPayrollItemWage.ListID, ""))
                        MySQLcommandbuilder = MySQLcommandbuilder & " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = MySQLcommandbuilder
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    MySQLcommandcolumns = ""
                    MySQLcommandvalues = ""
                    MySQLcommandbuilder = "INSERT INTO " & TableNameDB & " ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempPayrollItemWage.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempPayrollItemWage.ListID)
                            MySQLcommandcolumns = MySQLcommandcolumns & "ListID"
                            MySQLcommandvalues = MySQLcommandvalues & "@ListID"
                        End If
                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated))
                            MySQLcommandcolumns = MySQLcommandcolumns & ",TimeCreated"
                            MySQLcommandvalues = MySQLcommandvalues & ",@TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified))
                            MySQLcommandcolumns = MySQLcommandcolumns & ",TimeModified"
                            MySQLcommandvalues = MySQLcommandvalues & ",@TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempPayrollItemWage.EditSequence)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",EditSequence"
                            MySQLcommandvalues = MySQLcommandvalues & ",@EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempPayrollItemWage.Name)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",Name"
                            MySQLcommandvalues = MySQLcommandvalues & ",@Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempPayrollItemWage.IsActive))
                            MySQLcommandcolumns = MySQLcommandcolumns & ",IsActive"
                            MySQLcommandvalues = MySQLcommandvalues & ",@IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.AddWithValue("@WageType", _tempPayrollItemWage.WageType)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",WageType"
                            MySQLcommandvalues = MySQLcommandvalues & ",@WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",ExpenseAccountRef_ListID"
                            MySQLcommandvalues = MySQLcommandvalues & ",@ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",ExpenseAccountRef_FullName"
                            MySQLcommandvalues = MySQLcommandvalues & ",@ExpenseAccountRef_FullName"
                        End If
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempPayrollItemWage.UserData)
                            MySQLcommandcolumns = MySQLcommandcolumns & ",UserData"
                            MySQLcommandvalues = MySQLcommandvalues & ",@UserData"
                        End If

                        'Lastly inserts into database
                        MySQLcommandbuilder = MySQLcommandbuilder & MySQLcommandcolumns.TrimStart(","c) & " ) VALUES ( " & MySQLcommandvalues.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = MySQLcommandbuilder
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandMySQL is shared, so the failed command is disposed before the next
                ' record.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempPayrollItemWage.ListID & ". " & MySQLcommandbuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Same upsert through ODP.NET on oConnOracle, using :name placeholders and OracleParameter
    ''' objects. OracleCommand binds by position unless BindByName is set, and it is not set here,
    ''' so each Parameters.Add must stay in the same order as its placeholder in the text.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim CheckIdentity As String = ""
        Dim OracleCommandbuilder As String = ""
        Dim OracleCommandcolumns As String = ""
        Dim OracleCommandvalues As String = ""
        Dim count As Object = 0

        For Each _tempPayrollItemWage As PayrollItemWage In payrollItemWageList
            Try
                If gCancel Then RaiseEvent CancelEvent() : Exit Sub
                gRecordSent += 1
                OracleCommandbuilder = ""
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    CheckIdentity = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(CheckIdentity, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_tempPayrollItemWage.ListID, "")))
                    ' Oracle returns COUNT(*) as a decimal. The late-bound count > 0 below
                    ' compares it numerically.
                    count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If count > 0 Then
                    OracleCommandbuilder = "UPDATE " & TableNameDB & " Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated)))
                            OracleCommandbuilder = OracleCommandbuilder & "TimeCreated=:TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified)))
                            OracleCommandbuilder = OracleCommandbuilder & ",TimeModified=:TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempPayrollItemWage.EditSequence))
                            OracleCommandbuilder = OracleCommandbuilder & ",EditSequence=:EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempPayrollItemWage.Name))
                            OracleCommandbuilder = OracleCommandbuilder & ",Name=:Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            ' IsActive is bound as the text read from the reply, not converted to
                            ' Boolean as in the other writers, so the column receives that text
                            ' unchanged.
                            .Parameters.Add(New OracleParameter("IsActive", _tempPayrollItemWage.IsActive))
                            OracleCommandbuilder = OracleCommandbuilder & ",IsActive=:IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.Add(New OracleParameter("WageType", _tempPayrollItemWage.WageType))
                            OracleCommandbuilder = OracleCommandbuilder & ",WageType=:WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID))
                            OracleCommandbuilder = OracleCommandbuilder & ",ExpenseAccountRef_ListID=:ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName))
                            OracleCommandbuilder = OracleCommandbuilder & ",ExpenseAccountRef_FullName=:ExpenseAccountRef_FullName"
                        End If
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        OracleCommandbuilder = OracleCommandbuilder & ",LSData=:LSData"
                        ' Same leading-comma cleanup as the other writers, applied before UserData
                        ' is appended.
                        OracleCommandbuilder = OracleCommandbuilder.Replace("UPDATE " & TableNameDB & " Set ,", "UPDATE " & TableNameDB & " Set ")
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempPayrollItemWage.UserData))
                            OracleCommandbuilder = OracleCommandbuilder & ",UserData=:UserData"
                        End If
                        ' ListID is added last to match the WHERE placeholder under positional
                        ' binding.
                        .Parameters.Add(New OracleParameter("ListID", If(_tempPayrollItemWage.ListID, "")))
                        OracleCommandbuilder = OracleCommandbuilder & " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = OracleCommandbuilder
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    OracleCommandcolumns = ""
                    OracleCommandvalues = ""
                    OracleCommandbuilder = "INSERT INTO " & TableNameDB & " ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _tempPayrollItemWage.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _tempPayrollItemWage.ListID))
                            OracleCommandcolumns = OracleCommandcolumns & "ListID"
                            OracleCommandvalues = OracleCommandvalues & ":ListID"
                        End If
                        If _tempPayrollItemWage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempPayrollItemWage.TimeCreated)))
                            OracleCommandcolumns = OracleCommandcolumns & ",TimeCreated"
                            OracleCommandvalues = OracleCommandvalues & ",:TimeCreated"
                        End If
                        If _tempPayrollItemWage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempPayrollItemWage.TimeModified)))
                            OracleCommandcolumns = OracleCommandcolumns & ",TimeModified"
                            OracleCommandvalues = OracleCommandvalues & ",:TimeModified"
                        End If
                        If _tempPayrollItemWage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempPayrollItemWage.EditSequence))
                            OracleCommandcolumns = OracleCommandcolumns & ",EditSequence"
                            OracleCommandvalues = OracleCommandvalues & ",:EditSequence"
                        End If
                        If _tempPayrollItemWage.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempPayrollItemWage.Name))
                            OracleCommandcolumns = OracleCommandcolumns & ",Name"
                            OracleCommandvalues = OracleCommandvalues & ",:Name"
                        End If
                        If _tempPayrollItemWage.IsActive <> "" Then
                            ' As in the UPDATE branch, IsActive is passed as text rather than as a
                            ' Boolean.
                            .Parameters.Add(New OracleParameter("IsActive", _tempPayrollItemWage.IsActive))
                            OracleCommandcolumns = OracleCommandcolumns & ",IsActive"
                            OracleCommandvalues = OracleCommandvalues & ",:IsActive"
                        End If
                        If _tempPayrollItemWage.WageType <> "" Then
                            .Parameters.Add(New OracleParameter("WageType", _tempPayrollItemWage.WageType))
                            OracleCommandcolumns = OracleCommandcolumns & ",WageType"
                            OracleCommandvalues = OracleCommandvalues & ",:WageType"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ExpenseAccountRef_ListID", _tempPayrollItemWage.ExpenseAccountRef_ListID))
                            OracleCommandcolumns = OracleCommandcolumns & ",ExpenseAccountRef_ListID"
                            OracleCommandvalues = OracleCommandvalues & ",:ExpenseAccountRef_ListID"
                        End If
                        If _tempPayrollItemWage.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ExpenseAccountRef_FullName", _tempPayrollItemWage.ExpenseAccountRef_FullName))
                            OracleCommandcolumns = OracleCommandcolumns & ",ExpenseAccountRef_FullName"
                            OracleCommandvalues = OracleCommandvalues & ",:ExpenseAccountRef_FullName"
                        End If
                        If _tempPayrollItemWage.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempPayrollItemWage.UserData))
                            OracleCommandcolumns = OracleCommandcolumns & ",UserData"
                            OracleCommandvalues = OracleCommandvalues & ",:UserData"
                        End If

                        'Lastly inserts into database
                        OracleCommandbuilder = OracleCommandbuilder & OracleCommandcolumns.TrimStart(","c) & " ) VALUES ( " & OracleCommandvalues.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = OracleCommandbuilder
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandOracle is shared, so the failed command is disposed before the next
                ' record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _tempPayrollItemWage.ListID & ". " & OracleCommandbuilder & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Loads the reply XML, finds the wrapper element for a query reply or an add reply, and passes
    ''' each PayrollItemWageRet to WalkPayrollItemWageRet, which appends to the list given. A parse
    ''' error is logged and leaves the list with whatever was added before the failure.
    ''' </summary>
    Private Sub WalkPayrollItemWageQueryRs(ByVal _payrollItemWageList As List(Of PayrollItemWage), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try

            Dim xmldoc As New XmlDocument
            ' With no resolver, the loader fetches no external DTDs or entities named in the
            ' reply.
            xmldoc.XmlResolver = Nothing
            Dim xmlnodeList As XmlNodeList
            Dim xmlnode As XmlNode
            Dim i As Integer
            ' An explicit response is used when given. Otherwise the global gResponse is parsed.
            If _Response <> "" Then
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If

            If _AddRs Then
                xmlnodeList = xmldoc.GetElementsByTagName("PayrollItemWageAddRs") ' Holds the Parent node and  its fields
            Else
                xmlnodeList = xmldoc.GetElementsByTagName("PayrollItemWageQueryRs") ' Holds the Parent node and  its fields
            End If
            ' When there is no wrapper element, nothing is added and gResponseNode keeps its
            ' previous value.
            If xmlnodeList.Count > 0 Then
                ' Only the first wrapper is stored, and it goes into the shared gResponseNode.
                gResponseNode = xmlnodeList.Item(0)

                ' gStatusCode must be numeric text. A non-numeric code throws and is logged by the
                ' Catch, and a negative code skips parsing.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Holds the first node after the parent

                    xmlnodeList = gResponseNode.SelectNodes("//PayrollItemWageRet")
                    ' The "//" XPath above searches the whole document that holds gResponseNode,
                    ' not only its children, so every PayrollItemWageRet in the reply is
                    ' collected.
                    For i = 0 To xmlnodeList.Count - 1
                        xmlnode = xmlnodeList.Item(i)
                        WalkPayrollItemWageRet(xmlnode, _payrollItemWageList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & TableNameQB & " Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemWageQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one PayrollItemWage from a PayrollItemWageRet node, copying each child's inner text
    ''' when that child exists. A missing child leaves the property unset, and the writers then skip
    ''' it as empty. The record is added only after all fields are read, so a failure partway
    ''' through adds nothing.
    ''' </summary>
    Private Sub WalkPayrollItemWageRet(ByVal PayrollItemWageRet As XmlNode, ByVal _payrollItemWageList As List(Of PayrollItemWage))
        Try

            ' A Nothing node is ignored without logging.
            If PayrollItemWageRet Is Nothing Then Exit Sub
            Dim _tempPayrollItemWage As New PayrollItemWage

            With _tempPayrollItemWage
                If Not PayrollItemWageRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = PayrollItemWageRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = PayrollItemWageRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = PayrollItemWageRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = PayrollItemWageRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = PayrollItemWageRet.SelectSingleNode("./Name").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = PayrollItemWageRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not PayrollItemWageRet.SelectSingleNode("./WageType") Is Nothing Then
                    .WageType = PayrollItemWageRet.SelectSingleNode("./WageType").InnerText
                End If
                ' The account reference is nested. Its ListID and FullName are read only when the
                ' ExpenseAccountRef element itself is present.
                If Not PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef") Is Nothing Then
                    If Not PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/ListID") Is Nothing Then
                        .ExpenseAccountRef_ListID = PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/ListID").InnerText
                    End If
                    If Not PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/FullName") Is Nothing Then
                        .ExpenseAccountRef_FullName = PayrollItemWageRet.SelectSingleNode("./ExpenseAccountRef/FullName").InnerText
                    End If
                End If

            End With
            ' Values stay as strings here. Conversion to dates and booleans happens later in the
            ' database writers.
            _payrollItemWageList.Add(_tempPayrollItemWage)

        Catch ex As Exception
            ' Only this record is lost. WalkPayrollItemWageQueryRs goes on with the next node.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemWageRet", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region


End Class
