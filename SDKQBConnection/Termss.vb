''' <summary>
''' Copies QuickBooks payment terms into the terms table. Each term also gets one row in
''' standardterms or datedriventerms, keyed by the same ListID. Progress, status and cancellation
''' are reported through the events below.
''' </summary>
Public Class Termss
    ''' <summary>
    ''' Replaced with a new list at the start of each Populate and RefreshFromQB, so records from an
    ''' earlier run never reach the database.
    ''' </summary>
    Public termsList As List(Of Terms)
    ''' <summary>
    ''' The constructor only creates an empty termsList. Nothing is queried or written until
    ''' Populate or RefreshFromQB runs, and each of those assigns a new list again before parsing,
    ''' so entries added by an outside caller between construction and a run are never written.
    ''' </summary>
    Sub New()
        termsList = New List(Of Terms)
    End Sub
    ''' <summary>
    ''' TableNameQB names the QuickBooks list in requests. TableNameDB names the parent database
    ''' table. The two differ only in case.
    ''' </summary>
    Public Const TableNameQB As String = "Terms"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' This constant names the table for AppendStartQuery, AppendEndQuery, CreateTable,
    ''' DeleteRecordFromDB and DeleteListRecordFromDB. The provider methods write "terms" literally
    ''' in their SQL text instead of reading it, so renaming the table means changing this constant
    ''' and every statement string below.
    ''' </summary>
    Public Const TableNameDB As String = "terms"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.qbTerms
    ''' <summary>
    ''' These flags are fixed at False, and FullPopulate at True.
    ''' </summary>
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
#Region "Event Handlers"
    ''' <summary>
    ''' StatusEvent carries display text. RecordEvent carries the 1-based count of records sent so
    ''' far and the total. CancelEvent is raised whenever a gCancel check stops the work.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised once per term, not once per row. A term that writes a terms row and a child row still
    ''' advances the count by one. _CountTotal is gtotalRecord, which the public methods set from
    ''' termsList.Count just before the send, so the last event of a complete run carries equal
    ''' numbers.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' The event carries no arguments. The only record of why work stopped is the shared gCancel
    ''' flag, which this class reads at each stage and in each provider loop but never assigns or
    ''' resets itself.
    ''' </summary>
    Public Event CancelEvent()
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Full load: query the record count, fetch all terms, parse them into termsList, optionally
    ''' reset the terms table, open the connection, and upsert every record. Returns False on
    ''' cancel, an empty response, a non-zero status or an exception. gCancel is checked between
    ''' every stage, so a cancel never leaves a half-sent request followed by database writes.
    ''' </summary>
    Public Function Populate() As Boolean

        ' The Try covers every stage. An exception from the count query, the request helpers,
        ' GetAttributes or the connection open ends in the catch at the bottom with a logged error
        ' and False. Exceptions inside parsing and inside the per-record loops are caught lower
        ' down and never reach this block.
        Try
            ' gMyName is the log source for every entry this class writes, except the per-item
            ' deletion entries in HandlesDeletedListFromQB, which use "ListDeleted" as their
            ' source.
            glog.LogEntry(gInfo, "Populating Terms Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Terms Table.")
            ' Progress counters are reset at the start of the run and again just before the send,
            ' because the parsing step in between does not use them.
            gRecordSent = 0

            ' Assigning a new list, rather than clearing the old one, leaves any outside reference
            ' to the previous list holding its old entries. If the run stops before parsing,
            ' termsList stays empty and nothing from it reaches the database.
            termsList = New List(Of Terms)

            ' Each stage raises its status text before checking gCancel, so a handler sees the
            ' name of the stage about to start even when the run stops right there.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked before every external call. A cancel therefore takes effect at
            ' the next stage boundary, never in the middle of a QuickBooks request, and at this
            ' first check nothing has been queried or written yet.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The count query decides whether QuickBooks is asked for records at all. It sets
            ' gRetCount, and on failure gStatusMessage.
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.qbTerms)
            ' gRetCount is compared as text. Only the exact string "0" skips the query. Any other
            ' value, including an empty string, proceeds to query QuickBooks.
            If gRetCount <> "0" Then

                ' From here to the first database write, the same raise-then-check pattern gives
                ' three more cancel points, each placed before the next external call.
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' This fills gResponse, which GetAttributes then reads to set gStatusCode and
                ' gStatusMessage.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.qbTerms)

                ' This status is raised even when the request failed. The empty-response test
                ' below is what detects that failure, so a listener cannot infer success from this
                ' message alone.
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response means the request to QuickBooks failed. gStatusMessage holds
                ' the reason, and nothing in the database is touched.
                If gResponse = "" Then
                    ' The failure is logged with only the status text. Neither CancelEvent nor a
                    ' further StatusEvent is raised, so a listener learns of it only through the
                    ' False return and the log.
                    glog.LogEntry(gError, "Terms: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' GetAttributes must run after the empty-response check and before the status test
                ' below, because the fields it sets are what choose between the write path and the
                ' message checks at the end of the method.
                GetAttributes(TableNameQB)

                ' Records are parsed and written only when the response status code is "0". Any
                ' other code falls through to the status-message checks below and returns False.
                If gStatusCode = "0" Then
                    ' Called only on the success path, before parsing, with TableNameQB and an
                    ' empty second argument. RefreshFromQB calls TraceRefreshSave at the same
                    ' point instead.
                    TracePopulateSave(TableNameQB, "")
                    ' Parsing fills termsList from gResponse and swallows its own errors.
                    ' Execution always continues here, and the send below runs over whatever
                    ' entries were added, which may be none if the XML could not be loaded.
                    WalkTermsQueryRs()
                    ' The status changes once parsing is done, so a listener can tell the parse
                    ' stage from the database stage even though no separate event marks the end of
                    ' parsing.
                    RaiseEvent StatusEvent("Sending records to database")

                    ' This is the last cancel point before the database is touched. Stopping here
                    ' leaves the parsed records unused, the connection unopened and every table
                    ' unchanged.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Set after parsing, so RecordEvent totals reflect the records actually
                    ' parsed. If some nodes failed to parse, this is fewer than the count
                    ' QuickBooks reported.
                    gtotalRecord = termsList.Count
                    ' Reset again so that the first record sent reports 1 of gtotalRecord. With an
                    ' empty termsList both counters stay 0 and no RecordEvent is raised at all.
                    gRecordSent = 0

                    ' The connection is opened before the table reset below. A failure here
                    ' raises CancelEvent and returns False with the table untouched.
                    If Not OpenDatabaseConnection() Then
                        ' A connection failure is reported to listeners through CancelEvent, so
                        ' CancelEvent handlers see this case as well as a user cancel. The log
                        ' entry is what distinguishes the two.
                        glog.LogEntry(gError, "Error Populating Terms Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' AppendStartQuery runs before the "del" reset and AppendEndQuery runs after
                    ' the send, so the two bracket all writes to the table.
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the terms table is cleared before any rows are sent. It is
                    ' either recreated from scratch or has its rows deleted, depending on
                    ' gCreateTablesFromScratch. This happens after the connection is opened and
                    ' AppendStartQuery. Any other gAppendData value keeps existing rows,
                    ' and the upsert logic then decides between UPDATE and INSERT.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' Only TableNameDB is passed here, and the child tables are not named. The
                        ' child lookups in the provider methods run whatever gAppendData holds, so
                        ' any datedriventerms or standardterms rows still present are updated in
                        ' place rather than duplicated.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        ' Used when gAppendData is "del" and tables are not recreated. After this
                        ' call the terms existence check still runs only if gSupportUserDataField
                        ' is set, because gAppendData is "del" rather than empty and mRefreshing
                        ' is False, so otherwise every record goes straight to INSERT.
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' With an empty termsList each provider loop runs zero times and no rows are
                    ' written. The "del" reset above has still happened, AppendEndQuery still
                    ' runs, and True is still returned.
                    SendResponseToDatabase()
                    ' A cancel that arrives during the send is caught here. The provider loop has
                    ' already raised CancelEvent if it saw the flag before a record. A flag set
                    ' after the last record makes this return False with no event, and either way
                    ' AppendEndQuery is skipped.
                    If gCancel Then
                        Return False
                    End If
                    ' Runs only when the send finished without a cancel. It pairs with
                    ' AppendStartQuery on the same table name, and an exception between the two
                    ' skips it, because the catch returns directly.
                    AppendEndQuery(TableNameDB)

                    ' True means the send stage was reached, not that every row was written.
                    ' Row-level failures are only logged inside the provider methods, as are
                    ' exceptions caught in SendResponseToDatabase and cancellation during the
                    ' send.
                    Return True
                End If
            End If

            'Search the checklist. if the tablename is in the error then make sure we return so we don't try to push records anymore
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' This exact message means QuickBooks returned no terms. It is logged as a
                ' warning, not an error, and the method still returns False.
                glog.LogEntry(gWarning, "Terms is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                ' Reached only when the write path did not run, either because the count was "0"
                ' or because the status code was not "0". No row was written or deleted before
                ' this False.
                Return False
            Else
                ' Any other message text, including an empty string, is logged as an error with a
                ' fixed prefix, and the method returns False just as in the warning case.
                glog.LogEntry(gError, "Error Populating Terms  Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' The catch returns directly. An exception raised after AppendStartQuery, for example
            ' by CreateTable or DeleteRecordFromDB, therefore skips AppendEndQuery, and the log
            ' entry is the only sign of which stage failed.
            glog.LogEntry(gError, "Error Populating Terms  Table. " & ex.Message, gMyName, False)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Incremental load. Deleted terms are removed first, then changed terms are fetched and
    ''' upserted. The table is never recreated or cleared here, and there is no connection-open step
    ''' or AppendStartQuery/AppendEndQuery pair as in Populate.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        ' The stages run in the same order as in Populate, with the deleted-list pass inserted
        ' after the count check and before the request for changed records.
        Try
            glog.LogEntry(gInfo, "Refreshing Terms Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Terms Table.")
            ' Counters start at zero for this run. RecordEvent numbering restarts at 1 once the
            ' send begins, because of the second reset just before it.
            gRecordSent = 0

            termsList = New List(Of Terms)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' A cancel here stops before the deleted-list pass, so nothing is removed from the
            ' database and no request other than the earlier ones has been sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' When this count is "0", HandlesDeletedListFromQB is not called either. Deletions
            ' made in QuickBooks are therefore applied only on a refresh whose count query returns
            ' something other than "0".
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.qbTerms)
            ' The count is compared as text. When it is "0", the refresh skips straight to the
            ' status-message checks below.
            If gRetCount <> "0" Then

                ' Raised before the deleted-list pass as well as the changed-records request, so
                ' listeners see "Querying QuickBooks" while rows are being deleted from the
                ' database.
                RaiseEvent StatusEvent("Querying QuickBooks")
                ' This is the last cancel point before anything is deleted. After it, the
                ' deleted-list pass and the changed-records request run with no cancel check until
                ' the request returns.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Rows deleted in QuickBooks are removed from the database before the changed
                ' records are queried and written. Any failure inside is logged and swallowed, so
                ' the refresh continues either way.
                HandlesDeletedListFromQB()

                ' This is the refresh variant of the request. Its result is tested and parsed
                ' exactly as in Populate, through gResponse, GetAttributes and WalkTermsQueryRs.
                SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.qbTerms)

                RaiseEvent StatusEvent("QuickBooks Queried")
                ' A cancel here leaves the deletions applied but writes none of the changed
                ' records, so the database holds fewer terms rows than before and none of the
                ' updates.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response ends the refresh. By this point the deletions above have
                ' already been applied to the database.
                If gResponse = "" Then
                    ' Logged as an error with only the status text. Unlike the exception path at
                    ' the bottom, no NewError entry is added here.
                    glog.LogEntry(gError, "Terms: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' This overwrites whatever gStatusCode the deleted-list pass left behind, so only
                ' the status of the changed-records response decides whether records are written
                ' below.
                GetAttributes(TableNameQB)

                ' As in Populate, only status "0" writes records. Any other code falls to the
                ' message checks, which log the no-match text as information and everything else
                ' as an error.
                If gStatusCode = "0" Then
                    ' TraceRefreshSave takes only the table name, whereas Populate's
                    ' TracePopulateSave also receives a second, empty argument.
                    TraceRefreshSave(TableNameQB)
                    ' Only the changed terms returned by the refresh request are parsed. Records
                    ' that QuickBooks did not report as changed stay untouched in the database.
                    WalkTermsQueryRs()

                    RaiseEvent StatusEvent("Sending records to database")

                    ' This is the last cancel point before writes. Deletions from the pass above
                    ' are already applied and stay applied if the run stops here.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total is the number of parsed records, used as the denominator in
                    ' RecordEvent.
                    gtotalRecord = termsList.Count
                    ' Reset so progress starts at 1 of gtotalRecord. An empty termsList leaves
                    ' both counters at 0 and no RecordEvent is raised.
                    gRecordSent = 0

                    ' No OpenDatabaseConnection call precedes this send, unlike in Populate.
                    mRefreshing = True
                    ' mRefreshing makes every provider run the terms existence check, so a changed
                    ' term updates its existing row. Without it, with gAppendData non-empty and
                    ' gSupportUserDataField off, every changed term would take the INSERT path.
                    SendResponseToDatabase()
                    ' SendResponseToDatabase catches its own exceptions, so this line is reached
                    ' even when a provider fails. The flag is cleared before any later Populate
                    ' can read it.
                    mRefreshing = False
                    ' A cancel during the send returns False here, after mRefreshing has been
                    ' cleared. CancelEvent was raised inside the provider loop only if the flag
                    ' was seen before a record.
                    If gCancel Then
                        Return False
                    End If

                    ' As in Populate, True only means the records were handed to the database
                    ' layer. Per-row failures and a mid-list cancel still return True.
                    Return True
                End If
            End If

            'Search the checklist. if the tablename is in the error then make sure we return so we don't try to push records anymore
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' In refresh mode this message means nothing changed since the last run, so it is
                ' logged as information rather than as an error.
                glog.LogEntry(gInfo, "Terms table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                ' The method returns False even though nothing went wrong. A caller cannot tell an
                ' unchanged table from a failure by the return value alone, only by the log level.
                Return False
            ElseIf gStatusMessage = "Terms table. A query request did not find a matching object in QuickBooks" Then
                ' A variant of the same message prefixed with the table name is also treated as
                ' information. Any other message is an error.
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                ' Logged as information with the status text unchanged, so the entry reads exactly
                ' as the message arrived.
                Return False
            Else
                ' Any other message text is logged as an error, and the refresh returns False
                ' after whatever deletions the deleted-list pass already made.
                glog.LogEntry(gError, "Error Refreshing Terms table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Terms table. " & ex.Message, gMyName, False)
            ' Refresh failures are also recorded through NewError, which Populate's catch does not
            ' do.
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' Removes terms that QuickBooks reports as deleted. Each ListID is deleted from both child
    ''' tables and then from the terms table. Nothing is deleted unless the deleted-list query
    ''' returns status "0".
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        ' An exception from the helpers or from inside the loop ends the whole pass, so items
        ' after a failing one are not deleted. RefreshFromQB still continues, because the
        ' exception never leaves this method.
        Try
            ' The deleted-list result goes to gListDeletedRetList, which is walked only when its
            ' status code is "0".
            SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.qbTerms)

            ' This reads status from the deleted-list response into the shared gStatusCode. Any
            ' code other than "0" skips deletion silently, with no log entry.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Fills gListDeletedRetList from the deleted-list response. The loop below reads
                ' that shared list, so it must be filled before the loop starts.
                WalkListDeletedRetQueryRs()
                Dim deleteResult As Boolean = False
                ' Worked example: two deleted terms give four child delete calls, one per child
                ' table for each term, and two parent delete calls, in the order child, child,
                ' parent for each item.
                For Each item As ListDeletedRet In gListDeletedRetList

                    ' Child rows in both term tables are deleted before the parent terms row. A
                    ' ListID can sit in only one child table, so one of these two calls normally
                    ' matches nothing.
                    DeleteChildRecordFromDB("datedriventerms", item.ListID)
                    DeleteChildRecordFromDB("standardterms", item.ListID)

                    ' TableNameDB names the parent table here. The call's outcome comes back
                    ' through deleteResult, which gates the log entry that follows.
                    DeleteListRecordFromDB(TableNameDB, item.ListID, deleteResult)
                    If deleteResult = True Then
                        ' Only deletions reported as successful through deleteResult are logged,
                        ' under the "ListDeleted" source.
                        glog.LogEntry(gInfo, item.PrintData, "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            ' The message names the method but not the ListID being processed, so a failure cannot
            ' be traced to a particular deleted term from this entry alone.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Terms table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches termsList to the provider method that matches gDatabaseSchema.DbType. Each
    ''' provider writes through its own global connection and command fields, which must be usable
    ''' before this is called.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' Azure and SQLServer share one path. A DbType value not listed here sends
            ' nothing, and the caller still returns True.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    ' Access goes through OleDb, whose positional binding is why every statement
                    ' in AccessPopulate adds its parameters in the same order as its placeholders.
                    AccessPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' An exception that escapes a provider method ends up here. It is logged and added to
            ' the error list, and Populate or RefreshFromQB still returns True.
            glog.LogEntry(gError, "Error Sending Terms Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Upserts every record in termsList into Access through oConnAccess, which must already be
    ''' open. Each term writes its terms row first, then its child row. Statements run one at a time
    ''' with no transaction, so a cancel or a failure leaves earlier records written.
    ''' </summary>
    Private Sub AccessPopulate()
        ' These locals persist across records and across the up to three statements of one record.
        ' Each is reset at the point where a statement begins, not at the top of the loop.
        Dim query As String = ""
        Dim queryValues As String = ""
        Dim queryColumns As String = ""
        Dim queryCount As String = ""
        ' Typed Object so it can hold whatever ExecuteScalar returns for each provider. It is set
        ' back to 0 for every record, so a count left from the previous record's child lookup
        ' never steers this record's terms row to UPDATE.
        Dim recCount As Object = 0
        ' Each iteration handles one term end to end: the terms row, then at most one child row. A
        ' failure partway leaves only that term half written, and all other terms are unaffected.
        For Each l_Terms As Terms In termsList
            Try
                ' gCancel is checked once per record. Rows already sent are kept, and the
                ' remaining records are skipped.
                If gCancel Then
                    ' CancelEvent is raised here before Return. The calling method then sees
                    ' gCancel still set and returns False without raising the event again.
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent is incremented before RecordEvent is raised, so progress is reported
                ' 1-based. With gtotalRecord = 4, the events carry (1,4), (2,4), (3,4), (4,4).
                gRecordSent += 1
                ' query is cleared first, so if the existence check throws, the catch logs an
                ' empty statement rather than text left over from the previous record.
                query = ""
                ' The same status text is raised for every record, immediately before the progress
                ' event, so a listener receives both events in pairs.
                RaiseEvent StatusEvent("Sending to database: Terms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when user-data support is on, gAppendData is
                ' empty or a refresh is writing. When none holds, the query is skipped and recCount
                ' stays 0, so the branch below inserts a new row.
                recCount = 0
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'See of primary key exists
                    queryCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    ' The lookup uses the shared commandAccess field. A new command replaces it
                    ' for each statement, and it is disposed straight after use.
                    commandAccess = New OleDb.OleDbCommand(queryCount, oConnAccess)
                    ' An unset ListID is sent as an empty string, so the count matches only rows
                    ' stored with an empty ListID.
                    commandAccess.Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number,
                    ' which is 0 when no row has this ListID.
                    recCount = commandAccess.ExecuteScalar
                    ' Disposed before the field is reassigned, so each statement's command is
                    ' released before the next one is created.
                    commandAccess.Dispose()
                End If
                ' ExecuteScalar returns a different numeric type for each provider, so recCount is
                ' an Object and this comparison is late bound. Any positive count means the ListID
                ' row already exists and takes the UPDATE path. Otherwise a new row is inserted.
                If recCount > 0 Then
                    ' Worked example: Name "Net 30", TableName "standardterms" and UserData unset
                    ' give UPDATE terms Set Name=@Name,TableName=@TableName,LSData=@LSData WHERE
                    ' ListID=@ListID, with four parameters added in exactly that order.
                    query = "UPDATE terms Set "
                    ' OleDb ignores parameter names and binds by position, so parameters must be
                    ' added in the same order their placeholders appear in the text. ListID is
                    ' added last because the WHERE clause comes last. Adding a SET column after
                    ' ListID, or moving the WHERE clause, would shift every value into the wrong
                    ' column.
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' In Visual Basic, comparing a String that is Nothing with "" gives
                        ' equality. A field never set by the walker is therefore skipped the same
                        ' way as an empty one. Skipped columns keep their current database value
                        ' on UPDATE instead of being blanked.
                        If l_Terms.Name <> "" Then
                            ' Name is the only SET entry written without a leading comma. Every
                            ' later entry begins with one, which is what the Replace below
                            ' corrects when Name is absent.
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            query &= "Name=@Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            query &= ",TableName=@TableName"
                        End If
                        ' LSData is reset to an empty string on every update of an existing row.
                        ' Inserts do not set it.
                        .Parameters.AddWithValue("@LSData", "")
                        query &= ",LSData=@LSData"
                        ' Worked example: with Name empty, the text reads "UPDATE terms Set
                        ' ,TableName=@TableName,LSData=@LSData", and this Replace turns it into
                        ' "UPDATE terms Set TableName=@TableName,LSData=@LSData". The match needs
                        ' the exact casing and the single space used above.
                        query = query.Replace("UPDATE terms Set ,", "UPDATE terms Set ")
                        ' UserData is appended after the comma fix-up. LSData always precedes it,
                        ' so its leading comma follows a column. Neither walker in this class
                        ' assigns UserData.
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            query &= ",UserData=@UserData"
                        End If

                        ' If(l_Terms.ListID, "") supplies an empty string when ListID is Nothing.
                        ' This matches the value used by the existence check above, so the WHERE
                        ' clause targets the row that check counted.
                        .Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                        query &= " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    ' The affected-row count from ExecuteNonQuery is not read, so gRowsUpdated is
                    ' incremented whether or not the UPDATE changed a row.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counters are bumped once per statement, not once per term. A new standard
                    ' term adds one terms row and one standardterms row, so gRowsAdded grows by 2.
                    ' Three new standard terms add 6.
                    gRowsUpdated += 1
                Else
                    ' Both lists are shared locals. Without clearing them here, a previous
                    ' record's columns and placeholders would be carried into this INSERT.
                    queryValues = ""
                    queryColumns = ""
                    ' Worked example: ListID, Name and TableName set, UserData unset gives INSERT
                    ' INTO terms ( ListID,Name,TableName ) VALUES ( @ListID,@Name,@TableName ),
                    ' with three parameters in that order.
                    query = "INSERT INTO terms ( "
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Unlike the UPDATE path, ListID is the first parameter here, and it is
                        ' added only when non-empty rather than defaulting to an empty string.
                        If l_Terms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", l_Terms.ListID)
                            queryColumns &= "ListID"
                            queryValues &= "@ListID"
                        End If
                        If l_Terms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            queryColumns &= ",Name"
                            queryValues &= ",@Name"
                        End If
                        ' TableName is stored in the parent row as well, so the terms table
                        ' records which child table each term's details were written to.
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            queryColumns &= ",TableName"
                            queryValues &= ",@TableName"
                        End If
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            queryColumns &= ",UserData"
                            queryValues &= ",@UserData"
                        End If

                        ' Only non-empty fields become columns, so omitted columns take the
                        ' table's defaults. ListID is appended without a leading comma, and every
                        ' later column starts with one.
                        query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
                ' At most one of the two child blocks runs for a record, chosen by the TableName
                ' set in the walker. A record whose TableName is neither value gets only its terms
                ' row.
                If l_Terms.TableName = "datedriventerms" Then
                    ' This child lookup has no gAppendData or refresh condition, unlike the terms
                    ' lookup, so it runs for every date-driven record in every mode.
                    queryCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(queryCount, oConnAccess)
                    ' The child row is looked up by the child's own ListID. The walker sets it to
                    ' the same value as the parent's.
                    commandAccess.Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                    ' recCount is reused. The value from the terms lookup is overwritten here,
                    ' before the child decision is made.
                    recCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()

                    ' A positive count updates the existing datedriventerms row. Otherwise a new
                    ' child row is inserted, even if the parent row above took the UPDATE path.
                    If recCount > 0 Then
                        ' Worked example: only Name and IsActive set gives "UPDATE datedriventerms
                        ' Set ,Name=@Name,IsActive=@IsActive,LSData=@LSData", and the Replace
                        ' below removes the comma after Set.
                        query = "UPDATE datedriventerms Set "
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            ' TimeCreated is the only SET entry with no leading comma. Whenever it
                            ' is absent, the text begins with a comma that the Replace below must
                            ' remove.
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                ' Convert.ToDateTime, Int32.Parse, Convert.ToDecimal and
                                ' Convert.ToBoolean throw on text they cannot parse. The record's
                                ' catch block below then logs the error and moves on, leaving this
                                ' record only partly written. The terms row may already be stored
                                ' while the child row is not.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                ' Convert.ToDateTime reads the text with the current culture,
                                ' unlike DiscountPct, which is parsed with the invariant culture.
                                ' A timestamp can therefore parse differently depending on the
                                ' machine's regional settings.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                ' EditSequence is passed as text with no conversion, so any value
                                ' QuickBooks sends is accepted as it stands.
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                ' The child row stores its own copy of Name, the same text the
                                ' walker copied into the parent terms row.
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                ' Convert.ToBoolean accepts "true" or "false" in any letter case.
                                ' Other text throws, and the record's catch handles it.
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                ' Int32.Parse rejects empty, non-numeric or out-of-range text. For
                                ' example, "31" gives 31, while "31.0" throws and skips the rest
                                ' of this record.
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                query &= ",DayOfMonthDue=@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                ' Int32.Parse also accepts a leading sign and surrounding white
                                ' space, so " -5 " gives -5. Only text with other characters, or
                                ' outside the Int32 range, throws.
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                query &= ",DueNextMonthDays=@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                query &= ",DiscountDayOfMonth=@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                ' Convert.ToDecimal parses with the invariant culture. "10.5" gives
                                ' 10.5 on any machine.
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            ' As in the terms update, LSData is cleared on every update of an
                            ' existing row.
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")

                            ' The key is the child's own ListID, bound last to match the WHERE
                            ' placeholder that ends the text, as OleDb's positional binding
                            ' requires.
                            .Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        ' This counts one updated child row, on top of the count already added for
                        ' this term's parent row. A term that updates both rows therefore adds 2
                        ' to gRowsUpdated.
                        gRowsUpdated += 1
                    Else
                        ' Cleared again because the parent INSERT earlier in this record may have
                        ' filled the same locals. Without this, the parent's column names would be
                        ' prefixed to the child INSERT.
                        queryValues = ""
                        queryColumns = ""
                        ' Worked example: a date-driven term with ListID, Name and DayOfMonthDue
                        ' "10" gives INSERT INTO datedriventerms ( ListID,Name,DayOfMonthDue )
                        ' VALUES ( @ListID,@Name,@DayOfMonthDue ), with 10 bound as an Int32.
                        query = "INSERT INTO datedriventerms ( "
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            If l_Terms.dateDrivenTerms.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", l_Terms.dateDrivenTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                ' The conversion happens while the parameter is being added,
                                ' before any SQL runs. A bad timestamp aborts this statement
                                ' before the INSERT reaches Access.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                queryColumns &= ",DayOfMonthDue"
                                queryValues &= ",@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                queryColumns &= ",DueNextMonthDays"
                                queryValues &= ",@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                queryColumns &= ",DiscountDayOfMonth"
                                queryValues &= ",@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            ' Columns omitted here keep the table's defaults. No LSData column is
                            ' included in child inserts, matching the parent INSERT.
                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        gRowsAdded += 1
                    End If
                End If
                ' Standard terms reach only this block. It mirrors the date-driven block, with
                ' StdDueDays and StdDiscountDays in place of the three day-of-month fields.
                If l_Terms.TableName = "standardterms" Then
                    queryCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(queryCount, oConnAccess)
                    ' The standardterms row is found by the ListID the walker copied from the same
                    ' XML node.
                    commandAccess.Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                    recCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()

                    ' Zero sends the term to INSERT. This decision depends only on the
                    ' standardterms lookup, not on whether the parent row was updated or inserted.
                    If recCount > 0 Then
                        ' Worked example: only StdDueDays "30" set gives "UPDATE standardterms Set
                        ' ,StdDueDays=@StdDueDays,LSData=@LSData". The Replace strips the comma,
                        ' and 30 is bound before the empty LSData and the ListID.
                        query = "UPDATE standardterms Set "
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                ' With Convert.ToBoolean, a value such as "1" throws
                                ' FormatException and the child row is not written. The Oracle
                                ' path stores the text unchanged instead.
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                ' Both standard day counts are parsed to Int32 for Access. A
                                ' decimal such as "30.5" throws and leaves this term's child row
                                ' unwritten, although its terms row is already stored.
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                query &= ",StdDueDays=@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                query &= ",StdDiscountDays=@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                ' InvariantCulture fixes the decimal separator to a period, so
                                ' "2.5" gives 2.5 even on a machine whose current culture uses a
                                ' comma.
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")

                            .Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        gRowsUpdated += 1
                    Else
                        ' Reset for the same reason as in the date-driven insert: the parent
                        ' INSERT earlier in this record may have left its lists in these locals.
                        queryValues = ""
                        queryColumns = ""
                        query = "INSERT INTO standardterms ( "
                        commandAccess = New OleDb.OleDbCommand()
                        With commandAccess
                            .Parameters.Clear()
                            If l_Terms.standardTerms.ListID <> "" Then
                                ' The child key is written only when non-empty, the same rule the
                                ' parent INSERT uses for its ListID.
                                .Parameters.AddWithValue("@ListID", l_Terms.standardTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                queryColumns &= ",StdDueDays"
                                queryValues &= ",@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                queryColumns &= ",StdDiscountDays"
                                queryValues &= ",@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            ' Columns and values grow in the same order, so the Nth column gets
                            ' the Nth placeholder, which OleDb binds to the Nth parameter added.
                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' This catch is per record. A failed statement is logged along with the query text
                ' that was being built, and the loop continues with the next term.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The ListID in the message is the parent's. If it is Nothing, Visual Basic's &
                ' treats it as an empty string, so the log line is still written.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & l_Terms.ListID & ". " & query & " " & ex.Message, gMyName, False)
                ' NewError receives the same source label for every failing record, so repeated
                ' failures can be told apart only by the log entries written just above.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' SQL Server version of AccessPopulate. SqlClient binds parameters by name, but the statement
    ''' text is built the same way. Earlier records stay written if the loop is cancelled or a later
    ''' record fails.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim query As String = ""
        Dim queryValues As String = ""
        Dim queryColumns As String = ""
        Dim queryCount As String = ""
        ' As in the Access loop, recCount is returned to 0 before each record's optional lookup,
        ' so the previous record's child count cannot decide this record's terms statement.
        Dim recCount As Object = 0
        ' SqlClient matches parameters by their @-names, so the order in which they are added does
        ' not affect binding here. The statement text is still built in the same column order as
        ' the other providers.
        For Each l_Terms As Terms In termsList
            Try
                ' Cancellation is checked per record. Earlier rows stay in the database.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Incremented before the events, as in the Access loop. With three terms, the
                ' progress events carry 1, 2 and 3 over a total of 3.
                gRecordSent += 1
                ' Cleared so that a failure in the lookup logs no leftover statement text from the
                ' previous record.
                query = ""
                RaiseEvent StatusEvent("Sending to database: Terms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                recCount = 0
                ' In Populate with gAppendData "del" and gSupportUserDataField off, this condition
                ' is False. The lookup is skipped and every term is inserted into the table that
                ' was just reset.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'See of primary key exists
                    queryCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    ' The lookup runs on oConnSQL, which Populate opens through
                    ' OpenDatabaseConnection before the send. RefreshFromQB relies on it already
                    ' being open.
                    commandSQL = New SqlClient.SqlCommand(queryCount, oConnSQL)
                    ' An unset ListID becomes an empty string, so the parameter always has a
                    ' value.
                    commandSQL.Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                    ' SQL Server returns COUNT(*) as an Int32, so the late-bound comparison below
                    ' compares an Int32 with 0.
                    recCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                ' recCount is an Object compared through late binding, because the scalar type
                ' depends on the provider. A positive count means update, otherwise insert.
                If recCount > 0 Then
                    ' Worked example: Name and TableName set and UserData "x" give UPDATE terms
                    ' Set Name=@Name,TableName=@TableName,LSData=@LSData,UserData=@UserData WHERE
                    ' ListID=@ListID.
                    query = "UPDATE terms Set "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If l_Terms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            query &= "Name=@Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            query &= ",TableName=@TableName"
                        End If
                        ' LSData is added on every update even when no other field is, so the SET
                        ' list is never empty and the statement is always valid syntax-wise.
                        .Parameters.AddWithValue("@LSData", "")
                        query &= ",LSData=@LSData"
                        query = query.Replace("UPDATE terms Set ,", "UPDATE terms Set ")
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            query &= ",UserData=@UserData"
                        End If

                        ' Bound by name, so its place after UserData in the collection does not
                        ' matter to SqlClient. It only has to match the @ListID in the WHERE text.
                        .Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                        query &= " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    ' A constraint violation or a type mismatch throws here and goes to the
                    ' record's catch. The child statements for this term are then skipped.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    queryValues = ""
                    queryColumns = ""
                    query = "INSERT INTO terms ( "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If l_Terms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", l_Terms.ListID)
                            queryColumns &= "ListID"
                            queryValues &= "@ListID"
                        End If
                        If l_Terms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            queryColumns &= ",Name"
                            queryValues &= ",@Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            queryColumns &= ",TableName"
                            queryValues &= ",@TableName"
                        End If
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            queryColumns &= ",UserData"
                            queryValues &= ",@UserData"
                        End If

                        ' The text is assembled only after every parameter exists, so the column
                        ' list, the value list and the parameter collection all describe the same
                        ' set of fields.
                        query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' One added row is counted for the parent. The child INSERT below adds
                    ' another, so a new term adds 2 to gRowsAdded.
                    gRowsAdded += 1
                End If
                If l_Terms.TableName = "datedriventerms" Then
                    ' This lookup ignores gAppendData. After a "del" populate that left child rows
                    ' in place, a date-driven term updates its existing child row instead of
                    ' adding another.
                    queryCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(queryCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                    recCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()

                    If recCount > 0 Then
                        query = "UPDATE datedriventerms Set "
                        commandSQL = New SqlClient.SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            ' Convert.ToDateTime returns a DateTime, and AddWithValue infers a
                            ' date-time SQL type from it.
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                ' Convert.ToBoolean yields a Boolean, which AddWithValue sends to
                                ' SQL Server as a bit.
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                ' The Int32 from Int32.Parse is inferred as an int parameter. Text
                                ' that does not parse throws before the parameter is created.
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                query &= ",DayOfMonthDue=@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                query &= ",DueNextMonthDays=@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                query &= ",DiscountDayOfMonth=@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")

                            .Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsUpdated += 1
                    Else
                        ' Worked example: if the parent took the INSERT path with
                        ' "ListID,Name,TableName", these resets keep those names out of the
                        ' child's column list.
                        queryValues = ""
                        queryColumns = ""
                        query = "INSERT INTO datedriventerms ( "
                        commandSQL = New SqlClient.SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            If l_Terms.dateDrivenTerms.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", l_Terms.dateDrivenTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                queryColumns &= ",DayOfMonthDue"
                                queryValues &= ",@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                queryColumns &= ",DueNextMonthDays"
                                queryValues &= ",@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                queryColumns &= ",DiscountDayOfMonth"
                                queryValues &= ",@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            ' The date-driven INSERT names at most ten columns, from ListID to
                            ' DiscountPct, each matched by name to an @-parameter of the same
                            ' spelling.
                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsAdded += 1
                    End If
                End If
                ' Standard terms go through the same lookup pattern against standardterms, again
                ' independent of gAppendData and mRefreshing.
                If l_Terms.TableName = "standardterms" Then
                    queryCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(queryCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                    recCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()

                    If recCount > 0 Then
                        query = "UPDATE standardterms Set "
                        commandSQL = New SqlClient.SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            ' Both standard day counts become Int32 before binding. Text such as
                            ' "Net" throws, and the record's catch logs the UPDATE text built up
                            ' to that point.
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                query &= ",StdDueDays=@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                query &= ",StdDiscountDays=@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")

                            .Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsUpdated += 1
                    Else
                        queryValues = ""
                        queryColumns = ""
                        ' The standard INSERT lists at most nine columns, from ListID to
                        ' DiscountPct. Fields left unset are omitted, not written as NULL.
                        query = "INSERT INTO standardterms ( "
                        commandSQL = New SqlClient.SqlCommand()
                        With commandSQL
                            .Parameters.Clear()
                            If l_Terms.standardTerms.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", l_Terms.standardTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                queryColumns &= ",StdDueDays"
                                queryValues &= ",@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                queryColumns &= ",StdDiscountDays"
                                queryValues &= ",@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' Per-record catch: the failing record and its query text are logged, and the loop
                ' continues with the next term.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The message names the provider and includes the parent ListID and the partial
                ' statement. That is everything the log offers for locating the failing row.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & l_Terms.ListID & ". " & query & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' MySQL version of the same upsert, using "@" parameters on oConnMySQL. Work already done is
    ''' kept on cancel or on failure of a later record.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        ' query lives outside the loop because the catch reads it. It is cleared at the top of
        ' each record and rebuilt for each of the record's statements.
        Dim query As String = ""
        Dim queryValues As String = ""
        Dim queryColumns As String = ""
        Dim queryCount As String = ""
        Dim recCount As Object = 0
        ' The MySQL loop follows the same per-term order: terms row first, then the matching child
        ' row, each decided by its own lookup.
        For Each l_Terms As Terms In termsList
            Try
                ' Per-record cancel check. Records already sent are not rolled back.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: Terms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                recCount = 0
                ' The condition is identical across providers, so the same gAppendData and
                ' gSupportUserDataField settings give the same insert-or-update choices on MySQL.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'See of primary key exists
                    queryCount = "SELECT COUNT(*) FROM terms WHERE ListID = @ListID"
                    ' The lookup runs on oConnMySQL. MySqlCommand accepts the "@" prefix used in
                    ' the text and in the parameter names.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(queryCount, oConnMySQL)
                    ' An unset ListID becomes an empty string, so the parameter always has a
                    ' value.
                    commandMySQL.Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                    recCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                ' MySQL returns COUNT(*) as a 64-bit value. The late-bound comparison still works
                ' because recCount is an Object.
                If recCount > 0 Then
                    ' With only TableName set, the text starts "UPDATE terms Set
                    ' ,TableName=@TableName", and the Replace below removes the comma after Set.
                    query = "UPDATE terms Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If l_Terms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            query &= "Name=@Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            query &= ",TableName=@TableName"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        query &= ",LSData=@LSData"
                        query = query.Replace("UPDATE terms Set ,", "UPDATE terms Set ")
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            query &= ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(l_Terms.ListID, ""))
                        query &= " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    ' An error from MySQL throws here. The catch then skips this term's child
                    ' statements, and the terms row is left unchanged.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    queryValues = ""
                    queryColumns = ""
                    query = "INSERT INTO terms ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If l_Terms.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", l_Terms.ListID)
                            queryColumns &= "ListID"
                            queryValues &= "@ListID"
                        End If
                        If l_Terms.Name <> "" Then
                            .Parameters.AddWithValue("@Name", l_Terms.Name)
                            queryColumns &= ",Name"
                            queryValues &= ",@Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.AddWithValue("@TableName", l_Terms.TableName)
                            queryColumns &= ",TableName"
                            queryValues &= ",@TableName"
                        End If
                        If l_Terms.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", l_Terms.UserData)
                            queryColumns &= ",UserData"
                            queryValues &= ",@UserData"
                        End If

                        ' The column and value lists are built in the same order, so each column
                        ' lines up with its "@" placeholder.
                        query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
                ' Child handling for date-driven terms. Its existence lookup runs for every such
                ' term, whatever gAppendData holds.
                If l_Terms.TableName = "datedriventerms" Then
                    queryCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(queryCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                    recCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()

                    If recCount > 0 Then
                        query = "UPDATE datedriventerms Set "
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            ' The value is a DateTime by the time it is bound. Text that
                            ' Convert.ToDateTime cannot read throws before the statement is sent.
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                query &= ",DayOfMonthDue=@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                query &= ",DueNextMonthDays=@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                query &= ",DiscountDayOfMonth=@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")

                            .Parameters.AddWithValue("@ListID", If(l_Terms.dateDrivenTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsUpdated += 1
                    Else
                        queryValues = ""
                        queryColumns = ""
                        ' Worked example: a date-driven term with every field present inserts ten
                        ' columns, ListID first and DiscountPct last, and adds ten parameters in
                        ' the same order.
                        query = "INSERT INTO datedriventerms ( "
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If l_Terms.dateDrivenTerms.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", l_Terms.dateDrivenTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.dateDrivenTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.dateDrivenTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.dateDrivenTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                .Parameters.AddWithValue("@DayOfMonthDue", Int32.Parse(l_Terms.dateDrivenTerms.DayOfMonthDue))
                                queryColumns &= ",DayOfMonthDue"
                                queryValues &= ",@DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.AddWithValue("@DueNextMonthDays", Int32.Parse(l_Terms.dateDrivenTerms.DueNextMonthDays))
                                queryColumns &= ",DueNextMonthDays"
                                queryValues &= ",@DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.AddWithValue("@DiscountDayOfMonth", Int32.Parse(l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                queryColumns &= ",DiscountDayOfMonth"
                                queryValues &= ",@DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsAdded += 1
                    End If
                End If
                ' Standard terms reach this block. Its lookup key is the ListID the walker copied
                ' from the same StandardTermsRet node.
                If l_Terms.TableName = "standardterms" Then
                    queryCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(queryCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                    recCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()

                    If recCount > 0 Then
                        ' A standard UPDATE has at most nine SET entries: eight term fields plus
                        ' LSData, followed by the WHERE on ListID.
                        query = "UPDATE standardterms Set "
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                query &= "TimeCreated=@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                query &= ",TimeModified=@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                query &= ",EditSequence=@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                query &= ",Name=@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                query &= ",IsActive=@IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                query &= ",StdDueDays=@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                query &= ",StdDiscountDays=@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                query &= ",DiscountPct=@DiscountPct"
                            End If
                            .Parameters.AddWithValue("@LSData", "")
                            query &= ",LSData=@LSData"
                            query = query.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")

                            .Parameters.AddWithValue("@ListID", If(l_Terms.standardTerms.ListID, ""))
                            query &= " WHERE ListID=@ListID"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsUpdated += 1
                    Else
                        queryValues = ""
                        queryColumns = ""
                        ' With every field present, the INSERT names nine columns, ListID through
                        ' DiscountPct, and no LSData.
                        query = "INSERT INTO standardterms ( "
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                        With commandMySQL
                            .Parameters.Clear()
                            If l_Terms.standardTerms.ListID <> "" Then
                                .Parameters.AddWithValue("@ListID", l_Terms.standardTerms.ListID)
                                queryColumns &= "ListID"
                                queryValues &= "@ListID"
                            End If
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",@TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",@TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", l_Terms.standardTerms.EditSequence)
                                queryColumns &= ",EditSequence"
                                queryValues &= ",@EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.AddWithValue("@Name", l_Terms.standardTerms.Name)
                                queryColumns &= ",Name"
                                queryValues &= ",@Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(l_Terms.standardTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",@IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.AddWithValue("@StdDueDays", Int32.Parse(l_Terms.standardTerms.StdDueDays))
                                queryColumns &= ",StdDueDays"
                                queryValues &= ",@StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.AddWithValue("@StdDiscountDays", Int32.Parse(l_Terms.standardTerms.StdDiscountDays))
                                queryColumns &= ",StdDiscountDays"
                                queryValues &= ",@StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.AddWithValue("@DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",@DiscountPct"
                            End If

                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandMySQL.ExecuteNonQuery()
                        commandMySQL.Dispose()
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' Per-record catch: one bad record does not stop the rest. The query text built so
                ' far is included in the log.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & l_Terms.ListID & ". " & query & " " & ex.Message, gMyName, False)
                ' The source label passed to NewError names MySQL, which separates these entries
                ' from the other providers' errors in the error list.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Oracle version of the same upsert. It uses ":" placeholders, and the parameter names carry
    ''' no colon. Some values are bound as text (see below). Earlier records stay written on cancel
    ''' or failure.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim query As String = ""
        Dim queryValues As String = ""
        Dim queryColumns As String = ""
        Dim queryCount As String = ""
        Dim recCount As Object = 0
        ' The Oracle loop has the same per-term order and per-record catch as the other providers.
        ' It differs in its placeholders and in which fields are converted before binding.
        For Each l_Terms As Terms In termsList
            Try
                ' Per-record cancel check. Records already sent are not rolled back.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                query = ""
                RaiseEvent StatusEvent("Sending to database: Terms")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                recCount = 0
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'See of primary key exists
                    queryCount = "SELECT COUNT(*) FROM terms WHERE ListID = :ListID"
                    ' The lookup runs on oConnOracle, and ":ListID" is the only placeholder in its
                    ' text.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(queryCount, oConnOracle)
                    ' The parameter name has no colon. OracleParameter names are matched without
                    ' the ":" prefix used in the SQL text.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.ListID, "")))
                    recCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                ' ODP.NET returns COUNT(*) as a decimal type. The late-bound comparison still
                ' treats any positive count as an existing row.
                If recCount > 0 Then
                    query = "UPDATE terms Set "
                    ' OracleCommand binds by position unless BindByName is set, which it is not
                    ' here. Parameters are therefore added in the order their placeholders appear,
                    ' with ListID last to match the trailing WHERE clause. Reordering the blocks
                    ' below without reordering the text would mismatch values and columns.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' Name comes first in both the text and the collection, and it is the only
                        ' SET entry without a leading comma.
                        If l_Terms.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.Name))
                            query &= "Name=:Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", l_Terms.TableName))
                            query &= ",TableName=:TableName"
                        End If
                        ' LSData is always added after the optional Name and TableName and before
                        ' UserData, which keeps its parameter position in step with its
                        ' placeholder.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        query &= ",LSData=:LSData"
                        ' Worked example: with Name absent, "UPDATE terms Set
                        ' ,TableName=:TableName,LSData=:LSData" becomes "UPDATE terms Set
                        ' TableName=:TableName,LSData=:LSData".
                        query = query.Replace("UPDATE terms Set ,", "UPDATE terms Set ")
                        If l_Terms.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", l_Terms.UserData))
                            query &= ",UserData=:UserData"
                        End If

                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.ListID, "")))
                        query &= " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    queryValues = ""
                    queryColumns = ""
                    ' Worked example: ListID and Name only give INSERT INTO terms ( ListID,Name )
                    ' VALUES ( :ListID,:Name ), with two parameters added in that order.
                    query = "INSERT INTO terms ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If l_Terms.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", l_Terms.ListID))
                            queryColumns &= "ListID"
                            queryValues &= ":ListID"
                        End If
                        If l_Terms.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.Name))
                            queryColumns &= ",Name"
                            queryValues &= ",:Name"
                        End If
                        If l_Terms.TableName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TableName", l_Terms.TableName))
                            queryColumns &= ",TableName"
                            queryValues &= ",:TableName"
                        End If
                        If l_Terms.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", l_Terms.UserData))
                            queryColumns &= ",UserData"
                            queryValues &= ",:UserData"
                        End If

                        ' Oracle placeholders use ":" here, while the parameter names above carry
                        ' no prefix.
                        query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = query
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
                ' Date-driven child handling. In both statements below, the parameters must be
                ' added in placeholder order, because binding is positional.
                If l_Terms.TableName = "datedriventerms" Then
                    queryCount = "SELECT COUNT(*) FROM datedriventerms WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(queryCount, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.dateDrivenTerms.ListID, "")))
                    recCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()

                    If recCount > 0 Then
                        query = "UPDATE datedriventerms Set "
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated)))
                                query &= "TimeCreated=:TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified)))
                                query &= ",TimeModified=:TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", l_Terms.dateDrivenTerms.EditSequence))
                                query &= ",EditSequence=:EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.dateDrivenTerms.Name))
                                query &= ",Name=:Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                ' Oracle receives IsActive and the day counts as the raw text read
                                ' from QuickBooks. The other three providers convert these values
                                ' to Boolean and Int32 before binding.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", l_Terms.dateDrivenTerms.IsActive))
                                query &= ",IsActive=:IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                ' DayOfMonthDue is bound as the string read from the XML. No .NET
                                ' parse happens here, so text the column cannot take is not
                                ' detected until the statement runs.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DayOfMonthDue", l_Terms.dateDrivenTerms.DayOfMonthDue))
                                query &= ",DayOfMonthDue=:DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueNextMonthDays", l_Terms.dateDrivenTerms.DueNextMonthDays))
                                query &= ",DueNextMonthDays=:DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountDayOfMonth", l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                query &= ",DiscountDayOfMonth=:DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture)))
                                query &= ",DiscountPct=:DiscountPct"
                            End If
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                            query &= ",LSData=:LSData"
                            query = query.Replace("UPDATE datedriventerms Set ,", "UPDATE datedriventerms Set ")

                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.dateDrivenTerms.ListID, "")))
                            query &= " WHERE ListID=:ListID"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsUpdated += 1
                    Else
                        queryValues = ""
                        queryColumns = ""
                        ' With every field present, this INSERT lists ten columns, each matched to
                        ' a ":" placeholder and to a parameter added in the same position.
                        query = "INSERT INTO datedriventerms ( "
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If l_Terms.dateDrivenTerms.ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", l_Terms.dateDrivenTerms.ListID))
                                queryColumns &= "ListID"
                                queryValues &= ":ListID"
                            End If
                            If l_Terms.dateDrivenTerms.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeCreated)))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",:TimeCreated"
                            End If
                            If l_Terms.dateDrivenTerms.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(l_Terms.dateDrivenTerms.TimeModified)))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",:TimeModified"
                            End If
                            If l_Terms.dateDrivenTerms.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", l_Terms.dateDrivenTerms.EditSequence))
                                queryColumns &= ",EditSequence"
                                queryValues &= ",:EditSequence"
                            End If
                            If l_Terms.dateDrivenTerms.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.dateDrivenTerms.Name))
                                queryColumns &= ",Name"
                                queryValues &= ",:Name"
                            End If
                            If l_Terms.dateDrivenTerms.IsActive <> "" Then
                                ' As in the update above, IsActive and the day counts go to Oracle
                                ' as text. DiscountPct and the timestamps are converted first.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", l_Terms.dateDrivenTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",:IsActive"
                            End If
                            If l_Terms.dateDrivenTerms.DayOfMonthDue <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DayOfMonthDue", l_Terms.dateDrivenTerms.DayOfMonthDue))
                                queryColumns &= ",DayOfMonthDue"
                                queryValues &= ",:DayOfMonthDue"
                            End If
                            If l_Terms.dateDrivenTerms.DueNextMonthDays <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueNextMonthDays", l_Terms.dateDrivenTerms.DueNextMonthDays))
                                queryColumns &= ",DueNextMonthDays"
                                queryValues &= ",:DueNextMonthDays"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountDayOfMonth <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountDayOfMonth", l_Terms.dateDrivenTerms.DiscountDayOfMonth))
                                queryColumns &= ",DiscountDayOfMonth"
                                queryValues &= ",:DiscountDayOfMonth"
                            End If
                            If l_Terms.dateDrivenTerms.DiscountPct <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountPct", Convert.ToDecimal(l_Terms.dateDrivenTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture)))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",:DiscountPct"
                            End If

                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsAdded += 1
                    End If
                End If
                ' Standard terms child handling. As in the date-driven block, IsActive and the day
                ' counts go to Oracle as text.
                If l_Terms.TableName = "standardterms" Then
                    queryCount = "SELECT COUNT(*) FROM standardterms WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(queryCount, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.standardTerms.ListID, "")))
                    recCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()

                    If recCount > 0 Then
                        query = "UPDATE standardterms Set "
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated)))
                                query &= "TimeCreated=:TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified)))
                                query &= ",TimeModified=:TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", l_Terms.standardTerms.EditSequence))
                                query &= ",EditSequence=:EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.standardTerms.Name))
                                query &= ",Name=:Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                ' IsActive reaches Oracle as the raw text, such as "true", rather
                                ' than as a Boolean. Whether it is accepted depends on the column
                                ' it lands in.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", l_Terms.standardTerms.IsActive))
                                query &= ",IsActive=:IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                ' StdDueDays is bound as text here, whereas the other providers
                                ' parse it with Int32.Parse. A value such as "30.5" therefore does
                                ' not throw before execution.
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StdDueDays", l_Terms.standardTerms.StdDueDays))
                                query &= ",StdDueDays=:StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StdDiscountDays", l_Terms.standardTerms.StdDiscountDays))
                                query &= ",StdDiscountDays=:StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture)))
                                query &= ",DiscountPct=:DiscountPct"
                            End If
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                            query &= ",LSData=:LSData"
                            query = query.Replace("UPDATE standardterms Set ,", "UPDATE standardterms Set ")

                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(l_Terms.standardTerms.ListID, "")))
                            query &= " WHERE ListID=:ListID"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsUpdated += 1
                    Else
                        queryValues = ""
                        queryColumns = ""
                        ' Worked example: ListID and StdDueDays "30" only give INSERT INTO
                        ' standardterms ( ListID,StdDueDays ) VALUES ( :ListID,:StdDueDays ), with
                        ' "30" bound as text.
                        query = "INSERT INTO standardterms ( "
                        commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            If l_Terms.standardTerms.ListID <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", l_Terms.standardTerms.ListID))
                                queryColumns &= "ListID"
                                queryValues &= ":ListID"
                            End If
                            If l_Terms.standardTerms.TimeCreated <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(l_Terms.standardTerms.TimeCreated)))
                                queryColumns &= ",TimeCreated"
                                queryValues &= ",:TimeCreated"
                            End If
                            If l_Terms.standardTerms.TimeModified <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(l_Terms.standardTerms.TimeModified)))
                                queryColumns &= ",TimeModified"
                                queryValues &= ",:TimeModified"
                            End If
                            If l_Terms.standardTerms.EditSequence <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", l_Terms.standardTerms.EditSequence))
                                queryColumns &= ",EditSequence"
                                queryValues &= ",:EditSequence"
                            End If
                            If l_Terms.standardTerms.Name <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", l_Terms.standardTerms.Name))
                                queryColumns &= ",Name"
                                queryValues &= ",:Name"
                            End If
                            If l_Terms.standardTerms.IsActive <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", l_Terms.standardTerms.IsActive))
                                queryColumns &= ",IsActive"
                                queryValues &= ",:IsActive"
                            End If
                            If l_Terms.standardTerms.StdDueDays <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StdDueDays", l_Terms.standardTerms.StdDueDays))
                                queryColumns &= ",StdDueDays"
                                queryValues &= ",:StdDueDays"
                            End If
                            If l_Terms.standardTerms.StdDiscountDays <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("StdDiscountDays", l_Terms.standardTerms.StdDiscountDays))
                                queryColumns &= ",StdDiscountDays"
                                queryValues &= ",:StdDiscountDays"
                            End If
                            If l_Terms.standardTerms.DiscountPct <> "" Then
                                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountPct", Convert.ToDecimal(l_Terms.standardTerms.DiscountPct, Globalization.CultureInfo.InvariantCulture)))
                                queryColumns &= ",DiscountPct"
                                queryValues &= ",:DiscountPct"
                            End If

                            query &= queryColumns & " ) VALUES ( " & queryValues & " )"
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = query
                        End With
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        gRowsAdded += 1
                    End If
                End If
            Catch ex As Exception
                ' Per-record catch: the failure is logged with the ListID and the query text, and
                ' the loop moves on to the next term.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle   db. ListID:" & l_Terms.ListID & ". " & query & " " & ex.Message, gMyName, False)
                ' As with the other providers, NewError receives only the message, not the ListID.
                ' The log line above is where the failing term is identified.
                NewError(TableNameQB, "Populating Oracle   db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Parses gResponse into termsList, one entry per StandardTermsRet or DateDrivenTermsRet.
    ''' Errors are logged and swallowed. Whatever was added before the error stays in the list and
    ''' is still written by the caller.
    ''' </summary>
    Private Sub WalkTermsQueryRs()
        Try
            ' A new XmlDocument is built for each parse, so nothing from an earlier response
            ' carries over into this one.
            Dim xmldoc As New Xml.XmlDocument
            Dim myXmlNode As Xml.XmlNode
            ' LoadXml throws on malformed text. The catch below then logs the error and termsList
            ' stays empty, so the caller writes no rows.
            xmldoc.LoadXml(gResponse)
            ' GetElementsByTagName finds TermsQueryRs at any depth. When there is none, the method
            ' ends quietly, with termsList unchanged and no log entry.
            Dim myXmlNodeList As Xml.XmlNodeList = xmldoc.GetElementsByTagName("TermsQueryRs")
            If myXmlNodeList.Count > 0 Then
                ' Only the first TermsQueryRs element is used as gResponseNode.
                gResponseNode = myXmlNodeList.Item(0)

                'Collect general status data
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Any non-negative status is walked here. Callers in this class only reach
                    ' this method when gStatusCode is "0". A non-numeric code throws and is caught
                    ' below.
                    Dim c As Integer
                    ' "//" searches the whole document, not just the children of gResponseNode.
                    ' Every StandardTermsRet is walked before any DateDrivenTermsRet, so termsList
                    ' holds all standard terms first, then all date-driven terms, and rows are
                    ' written in that order.
                    Dim myStandardTermsRetList As Xml.XmlNodeList = gResponseNode.SelectNodes("//StandardTermsRet")
                    ' With Count 0 the loop body never runs. Each node goes to
                    ' WalkStandardTermsRet, whose own catch keeps one bad node from stopping the
                    ' rest.
                    For c = 0 To myStandardTermsRetList.Count - 1
                        myXmlNode = myStandardTermsRetList.Item(c)
                        WalkStandardTermsRet(myXmlNode)
                    Next c
                    Dim myDateDrivenTermsRetList As Xml.XmlNodeList = gResponseNode.SelectNodes("//DateDrivenTermsRet")
                    For c = 0 To myDateDrivenTermsRetList.Count - 1
                        myXmlNode = myDateDrivenTermsRetList.Item(c)
                        ' Each call appends at most one entry, so termsList.Count ends equal to
                        ' the number of term nodes that were read without an exception.
                        WalkDateDrivenTermsRet(myXmlNode)
                    Next c
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Terms Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkTermsQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Terms entry for a DateDrivenTermsRet node. Missing child elements leave their
    ''' fields unset, and the provider methods skip such fields. If reading any element throws, the
    ''' record is not added.
    ''' </summary>
    Private Sub WalkDateDrivenTermsRet(ByVal DateDrivenTermsRet As Xml.XmlNode)
        Try
            ' A Nothing node adds no record.
            If DateDrivenTermsRet Is Nothing Then
                Return
            End If
            ' The child object collects every field. The parent Terms receives only ListID and
            ' Name by copy, plus TableName and the child reference at the end.
            Dim l_DateDrivenTerms As New DateDrivenTerms
            Dim l_Terms As New Terms
            With l_DateDrivenTerms
                ' Each field is read only when its element exists. "./" limits the search to
                ' direct children of this node, so elements of the same name nested deeper are not
                ' picked up.
                If Not DateDrivenTermsRet.SelectSingleNode("./ListID") Is Nothing Then
                    ' InnerText of an empty element is an empty string, which the provider methods
                    ' skip exactly as they skip a missing field.
                    .ListID = DateDrivenTermsRet.SelectSingleNode("./ListID").InnerText
                    ' The parent terms row and the child row share this ListID. If the element is
                    ' missing, l_Terms.ListID stays unset, and the upsert below treats the record
                    ' as new.
                    l_Terms.ListID = .ListID
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' TimeCreated is kept as text here and converted only when written. A value
                    ' Convert.ToDateTime cannot read fails later, in the provider's per-record
                    ' catch, not in this walker.
                    .TimeCreated = DateDrivenTermsRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DateDrivenTermsRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = DateDrivenTermsRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = DateDrivenTermsRet.SelectSingleNode("./Name").InnerText
                    ' Name is copied to the parent so that the terms row carries the term's name
                    ' alongside the child row.
                    l_Terms.Name = .Name
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./IsActive") Is Nothing Then
                    ' IsActive stays as text. Access, SQL Server and MySQL convert it with
                    ' Convert.ToBoolean, while Oracle binds it unchanged.
                    .IsActive = DateDrivenTermsRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DayOfMonthDue") Is Nothing Then
                    ' Worked example: <DayOfMonthDue>15</DayOfMonthDue> stores "15". It later
                    ' becomes 15 through Int32.Parse for three providers and stays "15" for
                    ' Oracle.
                    .DayOfMonthDue = DateDrivenTermsRet.SelectSingleNode("./DayOfMonthDue").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DueNextMonthDays") Is Nothing Then
                    .DueNextMonthDays = DateDrivenTermsRet.SelectSingleNode("./DueNextMonthDays").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DiscountDayOfMonth") Is Nothing Then
                    .DiscountDayOfMonth = DateDrivenTermsRet.SelectSingleNode("./DiscountDayOfMonth").InnerText
                End If
                If Not DateDrivenTermsRet.SelectSingleNode("./DiscountPct") Is Nothing Then
                    ' DiscountPct is kept as text and parsed only at write time, with the
                    ' invariant culture, by every provider.
                    .DiscountPct = DateDrivenTermsRet.SelectSingleNode("./DiscountPct").InnerText
                End If
            End With
            ' TableName decides which child table the provider methods write this record into, and
            ' it is also stored in the terms row. The string must match the literal compared
            ' there, "datedriventerms".
            l_Terms.TableName = "datedriventerms"
            ' The provider methods read dateDrivenTerms only when TableName is "datedriventerms",
            ' so the standardTerms member of a date-driven record is never read.
            l_Terms.dateDrivenTerms = l_DateDrivenTerms
            ' The record is added only after every field was read without an exception.
            termsList.Add(l_Terms)

        Catch ex As Exception
            ' Only the exception message is logged, without the node's ListID, so the entry does
            ' not say which term was dropped.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkDateDrivenTermsRet", ex.Message, "", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Builds one Terms entry for a StandardTermsRet node. Missing elements leave fields unset, and
    ''' a failure part way through means the record is not added to termsList.
    ''' </summary>
    Private Sub WalkStandardTermsRet(ByVal StandardTermsRet As Xml.XmlNode)
        Try
            ' A Nothing node adds no record.
            If StandardTermsRet Is Nothing Then
                Return
            End If
            ' Built the same way as the date-driven entry, with StdDueDays and StdDiscountDays in
            ' place of the three day-of-month fields.
            Dim l_Terms As New Terms
            Dim l_StandardTerms As New StandardTerms
            With l_StandardTerms
                If Not StandardTermsRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = StandardTermsRet.SelectSingleNode("./ListID").InnerText
                    ' The ListID is copied to the parent so that the terms row and the
                    ' standardterms row share one key.
                    l_Terms.ListID = .ListID
                End If
                If Not StandardTermsRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = StandardTermsRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = StandardTermsRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = StandardTermsRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = StandardTermsRet.SelectSingleNode("./Name").InnerText
                    l_Terms.Name = .Name
                End If
                If Not StandardTermsRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = StandardTermsRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./StdDueDays") Is Nothing Then
                    ' StdDueDays is stored as read. "30" later binds as 30 for three providers and
                    ' as "30" for Oracle.
                    .StdDueDays = StandardTermsRet.SelectSingleNode("./StdDueDays").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./StdDiscountDays") Is Nothing Then
                    .StdDiscountDays = StandardTermsRet.SelectSingleNode("./StdDiscountDays").InnerText
                End If
                If Not StandardTermsRet.SelectSingleNode("./DiscountPct") Is Nothing Then
                    ' Worked example: "2.5" stays "2.5" here and becomes the Decimal 2.5 through
                    ' Convert.ToDecimal with the invariant culture at write time.
                    .DiscountPct = StandardTermsRet.SelectSingleNode("./DiscountPct").InnerText
                End If
            End With
            ' TableName must match the literal "standardterms" checked by the provider methods, or
            ' the child row is never written.
            l_Terms.TableName = "standardterms"
            ' Only standardTerms is filled for this record. Its date-driven member is never read,
            ' because TableName is "standardterms".
            l_Terms.standardTerms = l_StandardTerms
            ' Added last, so a record that threw part way through never reaches termsList.
            termsList.Add(l_Terms)

        Catch ex As Exception
            ' A failure here drops only this node. WalkTermsQueryRs goes on with the next
            ' StandardTermsRet and then with the date-driven nodes.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkStandardTermsRet", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region

End Class
