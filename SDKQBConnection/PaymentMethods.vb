' Keeps the QuickBooks payment-method list and a table of the same records in one of four database
' kinds in step, in both directions. Populate and RefreshFromQB send a request through shared
' helpers, parse the XML reply into paymentMethodList, and hand that list to
' SendResponseToDatabase. SendResponseToDatabase picks the Access, SQL Server/Azure, MySQL or
' Oracle routine, which updates or inserts each row. UpdateQB goes the other way: it reads rows
' flagged for add or delete from the database and sends one QuickBooks request per row, optionally
' writing the reply back. State moves through module-level globals (gResponse, gStatusCode,
' gStatusMessage, gCancel and the counters) that each helper call overwrites, so the order of
' request, attribute reading and walking has to be kept.
Imports System.Xml
Imports Enumerations

Public Class PaymentMethods
    '/////////////////////////////////////////////////////////////
    '             Fields
    '/////////////////////////////////////////////////////////////
    Public paymentMethodList As New List(Of PaymentMethod)            'Global variable used to populate and store all records.
    ''' <summary>
    ''' UpdateQB fills this list with the rows to add first and the rows to delete after them, so
    ''' within one run QuickBooks receives every add before any delete.
    ''' </summary>
    Public paymentMethodListToUpd As New List(Of PaymentMethod)       'Global variable used to populate and store all records to update. Used if updating

    ''' <summary>
    ''' Passed as the QuickBooks object name to every request and parse helper, and used as the
    ''' table tag in NewError records and in the per-row status text.
    ''' </summary>
    Public Const TableNameQB As String = "PaymentMethod"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in delete append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' The SQL text in the four populate routines spells the table name out as a literal instead of
    ''' using this constant, so renaming the table means editing those strings as well.
    ''' </summary>
    Public Const TableNameDB As String = "paymentmethod"
    ''' <summary>
    ''' Passed with TableNameQB to the record-count and query helpers; HandlesDeletedListFromQB
    ''' passes qbTableName.PaymentMethod directly instead of this constant.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.PaymentMethod
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' UpdateQB acts only on rows whose Operation is "add" or "delete"; this class has no modify
    ''' path, in line with this flag.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    '/////////////////////////////////////////////////////////////
    '             Events
    '/////////////////////////////////////////////////////////////
    Public Event StatusEvent(_Status As String)            'When populate, refresh and update status messages are available
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)  'When populate, refresh and update record sent to database report
    ''' <summary>
    ''' Raised at every gCancel check that trips and also when Populate cannot open the database
    ''' connection, so listeners react to both the same way.
    ''' </summary>
    Public Event CancelEvent()

    '/////////////////////////////////////////////////////////////
    '             Methods
    '/////////////////////////////////////////////////////////////
    Public Function Populate() As Boolean
        ' Runs a full load. It asks QuickBooks for the record count and queries all records only
        ' when the count is not "0". It then parses the reply, opens the database, deals with old
        ' rows according to gAppendData, writes every record and closes the sync query. Returns
        ' True only when it reaches the end of that path; a zero count, an empty reply, a non-zero
        ' status code, a cancel or any exception all return False.
        Try
            glog.LogEntry(gInfo, "Populating PaymentMethod Table.", gMyName)
            RaiseEvent StatusEvent("Populating PaymentMethod Table.")
            ' The progress counter and the list are reset first, so RecordEvent counts start at
            ' one for this table instead of continuing from whatever ran before.
            gRecordSent = 0
            paymentMethodList = New List(Of PaymentMethod)
            '1.////////////////////////////////////////////////////
            '           Getting record count as request
            '////////////////////////////////////////////////////
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is only sampled at these checkpoints, so a cancel requested during a
            ' QuickBooks call takes effect once that call returns; each checkpoint raises
            ' CancelEvent and returns False.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Nothing is returned from this call; the next step branches on the global gRetCount.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            '2.///////////////////////////////////////////
            '           Querying QuickBooks
            '///////////////////////////////////////////
            If gRetCount <> "0" Then
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                '3.////////////////////////////////////////////////////////
                '           Handling response
                '////////////////////////////////////////////////////////
                If gResponse = "" Then
                    glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName)
                    Return False
                End If
                '/////////////////////////////////////////////////////////
                '           Processing response
                '/////////////////////////////////////////////////////////

                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    '4.//////////////////////////////////////////////////////////////////////////////////
                    '           Syncing and Populating database table
                    '         If Table Name changes don’t forget to change it at WalkQuery
                    '////////////////////////////////////////////////////////////////////////////////////
                    TracePopulateSave(TableNameQB)
                    ' WalkPaymentMethodQueryRs catches its own errors, so a reply that fails to
                    ' parse still continues here with whatever records were added before the
                    ' failure.
                    WalkPaymentMethodQueryRs(paymentMethodList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is taken from the parsed list so RecordEvent can report progress
                    ' as sent out of total, for example 3 and 12 while the third of twelve records
                    ' is written.
                    gtotalRecord = paymentMethodList.Count
                    gRecordSent = 0
                    ' A failed connection also raises CancelEvent, so listeners stop the same way
                    ' they do on a user cancel.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating PaymentMethod Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    '5.//////////////////////////////////////////////////////////
                    '           Sending QB data to Database
                    '//////////////////////////////////////////////////////////
                    'QODBC Start SYNC Populate QUERY
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode old rows are dealt with before writing: CreateTable is called
                    ' when gCreateTablesFromScratch is True, and DeleteRecordFromDB otherwise. Any
                    ' other gAppendData value keeps existing rows. The populate routines then run
                    ' their ListID lookup only when gSupportUserDataField is True or gAppendData
                    ' is empty; without the lookup every record is inserted.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' SendResponseToDatabase catches its own exceptions, so gCancel is the only
                    ' sign this method gets that the write stopped early.
                    SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If
                    ' Closes the sync query opened by AppendStartQuery before the table was
                    ' prepared.
                    AppendEndQuery(TableNameDB)
                    Return True
                End If

            End If

            ' This exact message is treated as a warning rather than an error, meaning the table
            ' is empty or not supported by the QuickBooks edition, but the method still returns
            ' False. The comparison is on the whole string, so any change in the wording produced
            ' elsewhere stops it matching.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "PaymentMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Populating PaymentMethod  Table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating PaymentMethod  Table. " & ex.Message, gMyName)
            ' Besides the log entry, NewError records the failure against TableNameQB with the
            ' exception text.
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function
    Public Function RefreshFromQB() As Boolean
        ' Runs an incremental load. It first removes database rows for records QuickBooks reports
        ' as deleted. It then asks QuickBooks for changed records through the refresh request and
        ' updates or inserts them without clearing the table. Unlike Populate, it neither queries
        ' a record count nor opens the database connection, so it relies on the connection being
        ' open already. The return values follow the same rules as Populate.
        Try
            glog.LogEntry(gInfo, "Refreshing PaymentMethod Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing PaymentMethod Table.")
            gRecordSent = 0
            paymentMethodList = New List(Of PaymentMethod)
            '1.////////////////////////////////////////////////////
            '           Getting record count as request
            '////////////////////////////////////////////////////
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '2.///////////////////////////////////////////
            '           Querying QuickBooks
            '///////////////////////////////////////////
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' HandlesDeletedListFromQB runs its own list-deleted request and reads gStatusCode
            ' afterwards. Calling it before the refresh request keeps its reply from overwriting
            ' the globals that the rest of this method reads. Its errors are logged and swallowed,
            ' so the refresh goes on either way.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '3.////////////////////////////////////////////////////////
            '           Handling response
            '////////////////////////////////////////////////////////
            If gResponse = "" Then
                glog.LogEntry(gError, "PaymentMethod: " & gStatusMessage, gMyName)
                Return False
            End If
            '/////////////////////////////////////////////////////////
            '           Processing response
            '/////////////////////////////////////////////////////////

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                '4.//////////////////////////////////////////////////////////////////////////////////
                '           Syncing and Populating database table
                '         If Table Name changes don’t forget to change it at WalkQuery
                '////////////////////////////////////////////////////////////////////////////////////
                TraceRefreshSave(TableNameQB)
                ' Unlike Populate, nothing clears the table before this write; the walked records
                ' are merged into the existing rows.
                WalkPaymentMethodQueryRs(paymentMethodList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = paymentMethodList.Count
                gRecordSent = 0
                '5.//////////////////////////////////////////////////////////
                '           Sending QB data to Database
                '//////////////////////////////////////////////////////////
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Two forms of the no-match message are checked: the plain one and one prefixed with
            ' the table name. Both are logged as information, meaning nothing changed since the
            ' last run, but they still return False. Callers therefore cannot tell "no changes"
            ' from a failure by the result alone.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "PaymentMethod table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = "PaymentMethod table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing PaymentMethod table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PaymentMethod table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Asks QuickBooks for payment methods deleted there, then calls DeleteListRecordFromDB for
    ''' each ListID in gListDeletedRetList. existsListID is passed in and checked afterwards, and a
    ''' "ListDeleted" log entry is written only when it comes back True. A status other than "0" on
    ''' the list-deleted request means no rows are removed.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.PaymentMethod)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim existsListID As Boolean = False
                For Each tmpListDeleted As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, tmpListDeleted.ListID, existsListID)
                    If existsListID = True Then
                        ' The log text comes from the record's PrintData, filed under the source
                        ' name "ListDeleted" rather than gMyName.
                        glog.LogEntry(gInfo, tmpListDeleted.PrintData(), "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB PaymentMethod table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Pushes database changes to QuickBooks. It reads rows flagged for adding and rows flagged for
    ''' deleting into paymentMethodListToUpd and sends one request per row. The request and reply
    ''' XML for each row are collected in gRequestXmlList and gResponseXmlList, keyed by ListID. A
    ''' failure on one row is logged and the loop moves on. The method returns False only on cancel
    ''' or on an exception outside the per-row handler.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. PaymentMethod table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. PaymentMethod table.")
            gRecordSent = 0
            ' reqID numbers the add requests. It starts at 1 and goes up once per row whatever
            ' happens, including deletes, failures and rows with any other Operation. With rows
            ' add, delete, add, the two adds are therefore sent with request IDs 1 and 3.
            Dim reqID As Integer = 1
            'Updating QODBC_RequestLog / QBWC_RequestLog table
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            paymentMethodListToUpd = New List(Of PaymentMethod)
            '1.//////////////////////////////////////////////////
            '           Getting data to update
            '//////////////////////////////////////////////////
            Dim tempToUpd As PaymentMethod
            ' The first reader is closed before the second query is fetched into the same
            ' variable; a Nothing result simply skips that group of rows.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    tempToUpd = New PaymentMethod
                    tempToUpd.SetDataFromDB(dataReaderObject)
                    paymentMethodListToUpd.Add(tempToUpd)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read()
                    tempToUpd = New PaymentMethod
                    tempToUpd.SetDataFromDB(dataReaderObject)
                    paymentMethodListToUpd.Add(tempToUpd)
                End While
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected totals come from the table registered under gCurrentTableNameDB rather
            ' than TableNameDB, so the caller must have set that global to this table. They only
            ' feed the totals reported by RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount

            '2.///////////////////////////////////////////
            '           Updating QuickBooks
            '///////////////////////////////////////////
            For Each tempPaymentMethod In paymentMethodListToUpd
                Try
                    ' gIDKEYUpdating and gUserData carry the current row into DeleteRecords,
                    ' AddRecords and NewError. AddRecords copies gUserData onto the record
                    ' QuickBooks returns, so the row's UserData survives the rewrite.
                    gIDKEYUpdating = tempPaymentMethod.ListID
                    gUserData = tempPaymentMethod.UserData
                    ' The two If blocks are tested separately, and Operation is compared exactly
                    ' in lower case. A value such as "Add" or "DELETE" matches neither, and that
                    ' row only uses up a reqID.
                    If tempPaymentMethod.Operation = "delete" Then
                        DeleteRecords(tempPaymentMethod)
                    End If
                    If tempPaymentMethod.Operation = "add" Then
                        AddRecords(tempPaymentMethod, reqID)
                    End If
                    reqID += 1
                Catch ex As Exception
                    reqID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PaymentMethod table. ListID:" & tempPaymentMethod.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try


                ' Cancel is checked after each row, so the row in progress always finishes; on
                ' cancel the method returns before TraceUpdateSave runs.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PaymentMethod table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID and logs the request and reply XML whatever the
    ''' outcome. On status "0" it counts the deletion and, when gRefreshDatabase is set, removes the
    ''' matching database row too. Otherwise it records the error and calls SetOperationFieldListID
    ''' for the row's ListID.
    ''' </summary>
    Private Sub DeleteRecords(_tempPaymentMethod As PaymentMethod)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempPaymentMethod.ListID, TableNameQB)
            ' The XML is read from gXmlBuilder and gResponse after DeleteListRecordFromQB returns.
            ' The stored reply joins gResponse with gResponseQBError, so QuickBooks' error text
            ' sits next to the raw reply.
            gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gResponse + gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                ' gRecordDeleted is compared against gRecordDeleteCount, the total UpdateQB read
                ' from the table list, for example 2 of 5.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPaymentMethod.ListID, gMyName)
                If gRefreshDatabase = True Then
                    DeleteListRecordFromDB(TableNameDB, _tempPaymentMethod.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPaymentMethod.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: PaymentMethod. Record: " & _tempPaymentMethod.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one record to QuickBooks. CheckBeforeSend_AddRq returns an empty string when the row
    ''' can be sent and an error text otherwise. A sendable row is wrapped in a header carrying
    ''' _requestID, a body and a footer, then sent. A reply counts as a success when gStatusSeverity
    ''' is not "Error" and the reply is not empty.
    ''' </summary>
    Private Sub AddRecords(_tempPaymentMethod As PaymentMethod, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim checkAdd As String = ""
            checkAdd = _tempPaymentMethod.CheckBeforeSend_AddRq
            If checkAdd = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq ends the method here, before the footer
                ' is added, with no log entry, error record or XML log entry for this row.
                If _tempPaymentMethod.BuildXml_AddRq() <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The raw reply is stored in gResponse, so the attribute read, the XML log and the
                ' walk below all work on the same text.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult takes QuickBooks' error text when there is one; otherwise it
                ' takes the severity string.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, gResponse + gResponseQBError))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase = True Then
                        Dim existsListID As Boolean = False
                        paymentMethodList = New List(Of PaymentMethod)
                        ' With _AddRs True the walk looks for PaymentMethodAddRs instead of
                        ' PaymentMethodQueryRs. AddRecords is only called from UpdateQB, so
                        ' replacing paymentMethodList here does not disturb a populate in
                        ' progress.
                        WalkPaymentMethodQueryRs(paymentMethodList, gResponse, True)
                        ' First throws InvalidOperationException if the AddRs held no
                        ' PaymentMethodRet; the Catch at the end of this method logs it.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If paymentMethodList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                        paymentMethodList.First.UserData = gUserData
                        DeleteListRecordFromDB(TableNameDB, _tempPaymentMethod.ListID, existsListID)   'Deletes the record in case the update fails, it will be lost. If not it will be insert with the same _tempPaymentMethod.ListID.
                        ' mRefreshing is False here, so the ListID lookup runs only if
                        ' gSupportUserDataField is True or gAppendData is empty. The lookup, if it
                        ' runs, finds no row for the QuickBooks ListID unless one already exists,
                        ' so the returned record is normally inserted.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' Called with the ListID QuickBooks assigned, which after the write above
                        ' names the new row rather than the deleted local one.
                        SetOperationFieldListID(TableNameDB, paymentMethodList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If

                Else
                    ' On a QuickBooks error the local row is kept under its own ListID, and
                    ' SetOperationFieldListID is called for it, as in DeleteRecords.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: PaymentMethod. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempPaymentMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' Rows that fail the pre-check are logged with an empty request and the check text
                ' as the reply, so the request log still has one entry per attempted row.
                gRequestXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempPaymentMethod.ListID, checkAdd))
                glog.LogEntry(gError, "PaymentMethod table. ListID: " & _tempPaymentMethod.ListID & ". Error . " & checkAdd, gMyName)
                NewError(TableNameQB, "AddRecords", checkAdd, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PaymentMethod table. ListID:" & _tempPaymentMethod.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches on gDatabaseSchema.DbType. Azure shares the SQL Server routine, and any other
    ''' value matches no case and writes nothing. All four routines read paymentMethodList and
    ''' update the same global counters.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.ACCESS : AccessPopulate()
                Case DatabaseType.SQLServer : SQLServerPopulate()
                Case DatabaseType.Azure : SQLServerPopulate()
                Case DatabaseType.MYSQL : MySQLServerPopulate()
                Case DatabaseType.ORACLE : OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending PaymentMethod Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
#Region "Table Specific Populate Operation"
    ''' <summary>
    ''' Writes each record of paymentMethodList to Access through oConnAccess. For each record it
    ''' checks for cancel, counts it in gRecordSent and raises progress. It then optionally looks
    ''' the ListID up, and runs an UPDATE when a row exists or an INSERT otherwise.
    ''' </summary>
    Private Sub AccessPopulate()
        'ListID,TimeCreated,TimeModified,EditSequence,Name,IsActive,PaymentMethodType
        Dim sqlquery As String = ""       ' Used to build the query to send to Database
        Dim updfields As String = ""        ' Used to build fields and parameter for build the query for updating purposes
        Dim fieldsData As String = ""       ' Used to build fields for building the query for insert purpose
        Dim parameters As String = ""       ' Used to build the parameter for the query for insert purpose
        ' res starts at 0 and only the lookup replaces it, so when the lookup is skipped every
        ' record goes to the INSERT branch. The flags in the lookup condition do not change inside
        ' the loop, so either every record is looked up or none is.
        Dim res As Object = 0
        For Each paymentMethod In paymentMethodList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                updfields = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs when UserData support is on, when gAppendData is empty, or
                ' during a refresh. In any other mode, "del" on a full populate included, it is
                ' skipped.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    '//////////////////////////////////////////////////
                    '           Check for record existence
                    '/////////////////////////////////////////////////
                    sqlquery = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(sqlquery, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                    res = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                ' res holds whatever ExecuteScalar returned for COUNT(*). The comparison with 0 is
                ' late-bound, so it works whatever numeric type the provider returns.
                If res > 0 Then
                    '/////////////////////////////////////////////////////
                    '           UPDATE paymentMethod
                    ' ////////////////////////////////////////////////////
                    updfields = "UPDATE paymentmethod Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If paymentMethod.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the timestamp text under the current
                            ' culture. Text it cannot parse throws, and the Catch below skips this
                            ' record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            updfields = updfields & "TimeCreated=@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            updfields = updfields & ",TimeModified=@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            updfields = updfields & ",EditSequence=@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            updfields = updfields & ",Name=@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case; any
                            ' other text throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            updfields = updfields & ",IsActive=@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            updfields = updfields & ",PaymentMethodType=@PaymentMethodType"
                        End If
                        ' LSData is reset to an empty string on every update, but it is not part
                        ' of the INSERT column list.
                        .Parameters.AddWithValue("@LSData", "")
                        updfields = updfields & ",LSData=@LSData"
                        ' WalkPaymentMethodRet never sets UserData, so during populate and refresh
                        ' this branch adds nothing and the stored UserData is kept. Only
                        ' AddRecords, which copies gUserData onto the record, reaches it with a
                        ' value.
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            updfields = updfields & ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters of a text command by position, not by name. The
                        ' parameters are therefore added in the order their placeholders appear in
                        ' the text, with ListID last to match the WHERE clause.
                        .Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                        updfields = updfields & " WHERE ListID=@ListID"
                        updfields = updfields.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    ' /////////////////////////////////////////////////////
                    '           insert paymentMethod record
                    ' ////////////////////////////////////////////////////////
                    fieldsData = ""
                    parameters = ""
                    ' ListID opens both the column list and the value list without a leading
                    ' comma, and each later column adds its own, so the two lists stay aligned.
                    ' For example, ListID and Name set gives "INSERT INTO paymentmethod (
                    ' ListID,Name ) VALUES ( @ListID,@Name )".
                    updfields = "INSERT INTO paymentmethod ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If paymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", paymentMethod.ListID)
                            fieldsData = fieldsData & "ListID" : parameters = parameters & "@ListID"
                        End If
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            fieldsData = fieldsData & ",TimeCreated" : parameters = parameters & ",@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            fieldsData = fieldsData & ",TimeModified" : parameters = parameters & ",@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            fieldsData = fieldsData & ",EditSequence" : parameters = parameters & ",@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            fieldsData = fieldsData & ",Name" : parameters = parameters & ",@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            fieldsData = fieldsData & ",IsActive" : parameters = parameters & ",@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            fieldsData = fieldsData & ",PaymentMethodType" : parameters = parameters & ",@PaymentMethodType"
                        End If
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            fieldsData = fieldsData & ",UserData" : parameters = parameters & ",@UserData"
                        End If

                        updfields = updfields & fieldsData & " ) VALUES ( " & parameters & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' On any error the command is disposed and the SQL text built so far is logged
                ' with the ListID. The loop then moves to the next record. gRowsUpdated and
                ' gRowsAdded grow only after a successful ExecuteNonQuery, while gRecordSent has
                ' already counted the failed record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & paymentMethod.ListID & ". " & updfields & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
                Continue For
            End Try
         Next
    End Sub
    ''' <summary>
    ''' Same steps as AccessPopulate, run through SqlClient on oConnSQL.
    ''' </summary>
    Private Sub SQLServerPopulate()
        'ListID,TimeCreated,TimeModified,EditSequence,Name,IsActive,PaymentMethodType
        Dim sqlquery As String = ""         ' Used to build the query to send to Database
        Dim updfields As String = ""        ' Used to build fields and parameter for build the query for updating purposes
        Dim fieldsData As String = ""       ' Used to build fields for building the query for insert purpose
        Dim parameters As String = ""       ' Used to build the parameter for the query for insert purpose
        Dim res As Object = 0
        For Each paymentMethod In paymentMethodList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                updfields = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    '//////////////////////////////////////////////////
                    '           Check for record existence
                    '/////////////////////////////////////////////////
                    sqlquery = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sqlquery, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                    ' SQL Server returns COUNT(*) as an int, which the late-bound test below
                    ' compares with 0.
                    res = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                If res > 0 Then
                    '/////////////////////////////////////////////////////
                    '           UPDATE paymentMethod
                    ' ////////////////////////////////////////////////////
                    updfields = "UPDATE paymentmethod Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If paymentMethod.TimeCreated <> "" Then
                            ' AddWithValue infers the SQL type from the .NET value, so dates go as
                            ' DateTime and the text fields as nvarchar.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            updfields = updfields & "TimeCreated=@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            updfields = updfields & ",TimeModified=@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            updfields = updfields & ",EditSequence=@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            updfields = updfields & ",Name=@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            updfields = updfields & ",IsActive=@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            updfields = updfields & ",PaymentMethodType=@PaymentMethodType"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        updfields = updfields & ",LSData=@LSData"
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            updfields = updfields & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                        updfields = updfields & " WHERE ListID=@ListID"
                        ' Removes the stray comma left when TimeCreated is empty, exactly as in
                        ' the Access routine.
                        updfields = updfields.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' /////////////////////////////////////////////////////
                    '           insert paymentMethod record
                    ' ////////////////////////////////////////////////////////
                    fieldsData = ""
                    parameters = ""
                    updfields = "INSERT INTO paymentmethod ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If paymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", paymentMethod.ListID)
                            fieldsData = fieldsData & "ListID" : parameters = parameters & "@ListID"
                        End If
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            fieldsData = fieldsData & ",TimeCreated" : parameters = parameters & ",@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            fieldsData = fieldsData & ",TimeModified" : parameters = parameters & ",@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            fieldsData = fieldsData & ",EditSequence" : parameters = parameters & ",@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            fieldsData = fieldsData & ",Name" : parameters = parameters & ",@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            fieldsData = fieldsData & ",IsActive" : parameters = parameters & ",@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            fieldsData = fieldsData & ",PaymentMethodType" : parameters = parameters & ",@PaymentMethodType"
                        End If
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            fieldsData = fieldsData & ",UserData" : parameters = parameters & ",@UserData"
                        End If

                        updfields = updfields & fieldsData & " ) VALUES ( " & parameters & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' A failed record is skipped after logging; gRecordSent still includes it, so the
                ' progress total is reached even when some rows fail.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & paymentMethod.ListID & ". " & updfields & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
                Continue For
            End Try
            
        Next
    End Sub
    ''' <summary>
    ''' Same steps as AccessPopulate, run through the MySQL connector on oConnMySQL, which accepts
    ''' the same @-prefixed parameter names.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        'ListID,TimeCreated,TimeModified,EditSequence,Name,IsActive,PaymentMethodType
        Dim sqlquery As String = ""       ' Used to build the query to send to Database
        Dim updfields As String = ""        ' Used to build fields and parameter for build the query for updating purposes
        Dim fieldsData As String = ""       ' Used to build fields for building the query for insert purpose
        Dim parameters As String = ""       ' Used to build the parameter for the query for insert purpose
        Dim res As Object = 0
        For Each paymentMethod In paymentMethodList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                updfields = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    '//////////////////////////////////////////////////
                    '           Check for record existence
                    '/////////////////////////////////////////////////
                    sqlquery = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlquery, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                    ' MySQL returns COUNT(*) as BIGINT, so res holds a 64-bit value here; the
                    ' late-bound test below still compares it with 0.
                    res = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                If res > 0 Then
                    '/////////////////////////////////////////////////////
                    '           UPDATE paymentMethod
                    ' ////////////////////////////////////////////////////
                    updfields = "UPDATE paymentmethod Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            updfields = updfields & "TimeCreated=@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            updfields = updfields & ",TimeModified=@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            updfields = updfields & ",EditSequence=@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            updfields = updfields & ",Name=@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            updfields = updfields & ",IsActive=@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            updfields = updfields & ",PaymentMethodType=@PaymentMethodType"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        updfields = updfields & ",LSData=@LSData"
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            updfields = updfields & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(paymentMethod.ListID, ""))
                        updfields = updfields & " WHERE ListID=@ListID"
                        ' Removes the stray comma left when TimeCreated is empty, as in the other
                        ' routines.
                        updfields = updfields.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' /////////////////////////////////////////////////////
                    '           insert paymentMethod record
                    ' ////////////////////////////////////////////////////////
                    fieldsData = ""
                    parameters = ""
                    updfields = "INSERT INTO paymentmethod ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If paymentMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", paymentMethod.ListID)
                            fieldsData = fieldsData & "ListID" : parameters = parameters & "@ListID"
                        End If
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated))
                            fieldsData = fieldsData & ",TimeCreated" : parameters = parameters & ",@TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(paymentMethod.TimeModified))
                            fieldsData = fieldsData & ",TimeModified" : parameters = parameters & ",@TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", paymentMethod.EditSequence)
                            fieldsData = fieldsData & ",EditSequence" : parameters = parameters & ",@EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", paymentMethod.Name)
                            fieldsData = fieldsData & ",Name" : parameters = parameters & ",@Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(paymentMethod.IsActive))
                            fieldsData = fieldsData & ",IsActive" : parameters = parameters & ",@IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodType", paymentMethod.PaymentMethodType)
                            fieldsData = fieldsData & ",PaymentMethodType" : parameters = parameters & ",@PaymentMethodType"
                        End If
                        If paymentMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", paymentMethod.UserData)
                            fieldsData = fieldsData & ",UserData" : parameters = parameters & ",@UserData"
                        End If

                        updfields = updfields & fieldsData & " ) VALUES ( " & parameters & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The record's SQL text and the exception are logged together, and the loop
                ' continues with the next record.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & paymentMethod.ListID & ". " & updfields & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                Continue For
            End Try
            
        Next
    End Sub
    ''' <summary>
    ''' Same steps as AccessPopulate, run through ODP.NET on oConnOracle. Placeholders in the text
    ''' use a colon, while the parameter objects are named without one.
    ''' </summary>
    Private Sub OraclePopulate()
        'ListID,TimeCreated,TimeModified,EditSequence,Name,IsActive,PaymentMethodType
        Dim sqlquery As String = ""       ' Used to build the query to send to Database
        Dim updfields As String = ""        ' Used to build fields and parameter for build the query for updating purposes
        Dim fieldsData As String = ""       ' Used to build fields for building the query for insert purpose
        Dim parameters As String = ""       ' Used to build the parameter for the query for insert purpose
        Dim res As Object = 0
        For Each paymentMethod In paymentMethodList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                updfields = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    '//////////////////////////////////////////////////
                    '           Check for record existence
                    '/////////////////////////////////////////////////
                    sqlquery = "SELECT COUNT(*) FROM paymentmethod WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlquery, oConnOracle)
                    ' ODP.NET binds by position unless BindByName is set, and it is not set here.
                    ' Every parameter is therefore added in the order its placeholder appears in
                    ' the text, in this lookup and in both statements below.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(paymentMethod.ListID, "")))
                    ' Oracle returns COUNT(*) as a NUMBER, which ODP.NET hands back as a Decimal;
                    ' the late-bound test below still compares it with 0.
                    res = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If res > 0 Then
                    '/////////////////////////////////////////////////////
                    '           UPDATE paymentMethod
                    ' ////////////////////////////////////////////////////
                    updfields = "UPDATE paymentmethod Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated)))
                            updfields = updfields & "TimeCreated=:TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(paymentMethod.TimeModified)))
                            updfields = updfields & ",TimeModified=:TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", paymentMethod.EditSequence))
                            updfields = updfields & ",EditSequence=:EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", paymentMethod.Name))
                            updfields = updfields & ",Name=:Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            ' IsActive is passed as the raw reply text here, while the other three
                            ' routines convert it with Convert.ToBoolean first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", paymentMethod.IsActive))
                            updfields = updfields & ",IsActive=:IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodType", paymentMethod.PaymentMethodType))
                            updfields = updfields & ",PaymentMethodType=:PaymentMethodType"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        updfields = updfields & ",LSData=:LSData"
                        If paymentMethod.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", paymentMethod.UserData))
                            updfields = updfields & ",UserData=:UserData"
                        End If
                        ' ListID is added last so that it binds to the placeholder in the WHERE
                        ' clause at the end of the text.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(paymentMethod.ListID, "")))
                        updfields = updfields & " WHERE ListID=:ListID"
                        ' Removes the stray comma left when TimeCreated is empty, as in the other
                        ' routines.
                        updfields = updfields.Replace("UPDATE paymentmethod Set ,", "UPDATE paymentmethod Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    ' /////////////////////////////////////////////////////
                    '           insert paymentMethod record
                    ' ////////////////////////////////////////////////////////
                    fieldsData = ""
                    parameters = ""
                    updfields = "INSERT INTO paymentmethod ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If paymentMethod.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", paymentMethod.ListID))
                            fieldsData = fieldsData & "ListID" : parameters = parameters & ":ListID"
                        End If
                        If paymentMethod.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(paymentMethod.TimeCreated)))
                            fieldsData = fieldsData & ",TimeCreated" : parameters = parameters & ",:TimeCreated"
                        End If
                        If paymentMethod.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(paymentMethod.TimeModified)))
                            fieldsData = fieldsData & ",TimeModified" : parameters = parameters & ",:TimeModified"
                        End If
                        If paymentMethod.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", paymentMethod.EditSequence))
                            fieldsData = fieldsData & ",EditSequence" : parameters = parameters & ",:EditSequence"
                        End If
                        If paymentMethod.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", paymentMethod.Name))
                            fieldsData = fieldsData & ",Name" : parameters = parameters & ",:Name"
                        End If
                        If paymentMethod.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", paymentMethod.IsActive))
                            fieldsData = fieldsData & ",IsActive" : parameters = parameters & ",:IsActive"
                        End If
                        If paymentMethod.PaymentMethodType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodType", paymentMethod.PaymentMethodType))
                            fieldsData = fieldsData & ",PaymentMethodType" : parameters = parameters & ",:PaymentMethodType"
                        End If
                        If paymentMethod.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", paymentMethod.UserData))
                            fieldsData = fieldsData & ",UserData" : parameters = parameters & ",:UserData"
                        End If

                        updfields = updfields & fieldsData & " ) VALUES ( " & parameters & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = updfields
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes whichever command was last created, whether the lookup or the write,
                ' before logging and moving to the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & paymentMethod.ListID & ". " & updfields & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                Continue For
            End Try
        Next
    End Sub
#End Region
#Region "Table Specific FillData Operation"
    ''' <summary>
    ''' Parses a QuickBooks reply into PaymentMethod objects appended to _paymentMethodList. With no
    ''' _Response it reads gResponse; _AddRs picks the PaymentMethodAddRs element instead of
    ''' PaymentMethodQueryRs. Only the first such element is used, and it is stored in
    ''' gResponseNode. Errors such as malformed XML or a non-numeric gStatusCode are logged and
    ''' swallowed, so the list keeps whatever was added before the failure.
    ''' </summary>
    Private Sub WalkPaymentMethodQueryRs(_paymentMethodList As List(Of PaymentMethod), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            Dim list As XmlNodeList
            Dim xmlDoc As New XmlDocument
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            If _AddRs Then
                list = xmlDoc.GetElementsByTagName("PaymentMethodAddRs")
            Else
                list = xmlDoc.GetElementsByTagName("PaymentMethodQueryRs")
            End If

            If list.Count > 0 Then
                gResponseNode = list.Item(0)
                ' The status comes from the global gStatusCode, not from the XML loaded here. A
                ' value of 0 or above lets the records through, and a negative value adds nothing.
                If System.Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading "//" makes the XPath search the whole document from its root,
                    ' not only the nodes below gResponseNode, so every PaymentMethodRet in the
                    ' reply is collected.
                    Dim QueryRsNodeList As XmlNodeList = gResponseNode.SelectNodes("//PaymentMethodRet")
                    For i As Integer = 0 To QueryRsNodeList.Count - 1 Step 1
                        Dim PaymentMethodRetNode As XmlNode = QueryRsNodeList.Item(i)
                        WalkPaymentMethodRet(PaymentMethodRetNode, _paymentMethodList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PaymentMethod Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkPaymentMethodQueryRs", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the text of each known child element into a new PaymentMethod, one check per element.
    ''' A missing element leaves that property untouched instead of failing. Values stay as strings;
    ''' the populate routines convert dates and IsActive when writing. UserData is never read from
    ''' the reply, and a Nothing node adds nothing.
    ''' </summary>
    Private Sub WalkPaymentMethodRet(ByVal PaymentMethodRet As XmlNode, _paymentMethodList As List(Of PaymentMethod))
        Try
            'Go through all the elements of PaymentMethodRet
            'Get value of ListID
            If PaymentMethodRet Is Nothing Then Exit Sub

            Dim tempPaymentMethod As New PaymentMethod
            With tempPaymentMethod
                If Not PaymentMethodRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = PaymentMethodRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = PaymentMethodRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = PaymentMethodRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = PaymentMethodRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = PaymentMethodRet.SelectSingleNode("./Name").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = PaymentMethodRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not PaymentMethodRet.SelectSingleNode("./PaymentMethodType") Is Nothing Then
                    .PaymentMethodType = PaymentMethodRet.SelectSingleNode("./PaymentMethodType").InnerText
                End If
            End With
            ' The record is added only after every field has been read. An exception while reading
            ' leaves this record out, and because the error is caught here the caller goes on with
            ' the next node.
            _paymentMethodList.Add(tempPaymentMethod)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkPaymentMethodRet", ex.Message)
        End Try
    End Sub
#End Region
End Class
