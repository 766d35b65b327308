' Copies QuickBooks billing rates, with their per-item rate entries, into a relational database,
' and sends locally added rates back to QuickBooks. Populate and RefreshFromQB query QuickBooks,
' parse the XML reply through WalkBillingRateQueryRs into billingRateList, and pass that list to
' SendResponseToDatabase, which picks one provider routine to upsert parent rows and then replace
' child rows in billingrateperitemret. UpdateQB goes the other way: it loads rows marked for
' adding plus their child rows, and AddRecords sends one add request per rate, optionally writing
' QuickBooks's stored copy back over the local row. The steps pass data through shared globals
' such as gResponse, gStatusCode, gCancel, the open connection objects and the progress counters,
' so the request, attribute-reading and parsing calls must run in the order shown.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Public Class BillingRates
    ''' <summary>
    ''' Working set shared by every path. Each public entry point replaces it with a new list, the
    ''' parsers append to it, and SendResponseToDatabase writes whatever it holds. AddRecords also
    ''' swaps it for a one-record list before writing that record back.
    ''' </summary>
    Public billingRateList As List(Of BillingRate)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Name used in QuickBooks requests, XML parsing and error records. The database table is named
    ''' separately in TableNameDB and is the one used in SQL and delete calls.
    ''' </summary>
    Public Const TableNameQB As String = "BillingRate"
    Public Const TableNameDB As String = "billingrate"
    ''' <summary>
    ''' Passed together with TableNameQB to the count, query, refresh and deleted-list requests.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.BillingRates
    ''' <summary>
    ''' Capability flags read by outside code. Nothing in this class reads them, and its update path
    ''' only performs adds, which agrees with these values.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' StatusEvent carries a text for the user. RecordEvent carries a (sent, total) progress pair
    ''' and is raised once per parent row and once per child row. CancelEvent is raised at most
    ''' gCancel checks just before the method stops.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(_Status As String)
    Public Event StatusEvent As StatusEventEventHandler
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Event RecordEvent As RecordEventEventHandler
    Public Delegate Sub CancelEventEventHandler()
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' Starts with an empty, non-null list so billingRateList.Count is usable before any load has
    ''' run.
    ''' </summary>
    Public Sub New()
        billingRateList = New List(Of BillingRate)

    End Sub
    '************************************************************************************************
    'Populate
    '************************************************************************************************
    Public Function Populate() As Boolean
        ' Full load: count records, query them all, parse, optionally clear both tables, then
        ' write. Returns True only when the write pass ran and no cancel was seen after it. A zero
        ' count, a status code other than "0", an empty reply or any exception returns False.
        Try
            glog.LogEntry(gInfo, "Populating BillingRate Table.", gMyName)
            RaiseEvent StatusEvent("Populating BillingRate Table.")
            ' Progress counters are globals shared with the write routines. Resetting here makes
            ' RecordEvent for this table start from 1.
            gRecordSent = 0

            billingRateList = New List(Of BillingRate)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is a shared flag set from outside and polled between steps, so a cancel
            ' takes effect at the next check and does not interrupt a request already sent.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Leaves the count in gRetCount as text. The test below compares strings, so only the
            ' exact text "0" skips the query.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            ' A zero count skips everything below and falls through to the status-message check at
            ' the end. An empty QuickBooks list therefore still returns False, logged as a warning
            ' when the status text is the not-found message and as an error otherwise.
            If gRetCount = "0" Then
                'don't raise an error.  If _retCount is 0 then there aren't any records
            Else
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

                ' An empty reply is treated as failure and logged with gStatusMessage. Nothing is
                ' parsed or written, and the database tables are left as they were.
                If gResponse = "" Then
                    glog.LogEntry(gError, "BillingRate: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the reply's status attributes. Both the branch on gStatusCode below and
                ' the status check inside WalkBillingRateQueryRs depend on them, so this must run
                ' before parsing.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    ' Parses gResponse, since no explicit reply is passed, into the list created
                    ' above. A parse failure is logged inside the parser and leaves the list
                    ' partly or wholly empty. The write pass then simply has fewer rows.
                    WalkBillingRateQueryRs(billingRateList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The RecordEvent total comes from the parsed list, not from gRetCount, so
                    ' progress reflects what was actually parsed.
                    gtotalRecord = billingRateList.Count
                    gRecordSent = 0

                    AppendStartQuery(TableNameDB)


                    'Clean Table if needed.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating BillingRate Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Only "del" clears data. With gCreateTablesFromScratch both the parent and
                    ' child tables are recreated; otherwise their records are deleted. Any other
                    ' gAppendData value keeps the existing rows, and the write routines then rely
                    ' on their existence check or on plain inserts.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "billingrateperitemret", gConnectionString)

                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB)
                        DeleteRecordFromDB("billingrateperitemret")
                    End If

                    ' The connection was opened above, after QuickBooks had returned data and before
                    ' the tables were cleared. SendResponseToDatabase writes through it.
                    SendResponseToDatabase()
                    ' A cancel seen during the write returns False here without raising
                    ' CancelEvent; the write routines raise it themselves when their own check
                    ' stops them. AppendEndQuery is skipped in that case.
                    If gCancel Then
                        Return False
                    End If
                    ' Runs only after a complete, uncancelled write, pairing with AppendStartQuery
                    ' above.
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' Reached when the count was zero or the status code was not "0". The not-found text
            ' means the list is empty or the request type is not supported, so it is logged only
            ' as a warning. Either way the result is False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "BillingRate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating BillingRate Table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating BillingRate Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating BillingRate Table. ", ex.Message, "")
            Return False
        End Try

    End Function
    '************************************************************************************************
    'Refresh table from QuickBooks request
    '************************************************************************************************
    Public Function RefreshFromQB() As Boolean
        ' Incremental load: removes rates QuickBooks reports as deleted, then queries and upserts
        ' the records it returns. Unlike Populate, it runs no record count and never clears
        ' tables. It sets mRefreshing so every row goes through the existence check instead of
        ' being inserted directly.
        Try
            glog.LogEntry(gInfo, "Refreshing BillingRate Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing BillingRate Table.")
            gRecordSent = 0

            billingRateList = New List(Of BillingRate)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the refresh query so rows deleted in QuickBooks are removed from both
            ' tables first. Its own failures are logged and swallowed, so the refresh goes on
            ' regardless.
            HandlesDeletedListFromQB()

            ' Sends the refresh request. A not-found status from it is handled below as "records
            ' haven't changed", not as an error.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "BillingRate: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Any status code other than "0" writes nothing and lands in the message checks below.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkBillingRateQueryRs(billingRateList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counters are reset so the write routines report progress as 1..N of the parsed
                ' list.
                gtotalRecord = billingRateList.Count
                gRecordSent = 0

                ' SendResponseToDatabase catches every Exception itself, so mRefreshing is reset
                ' on the next line even when writing fails. Later Populate runs then go back to
                ' the append-mode rules.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' Two forms of the not-found text are accepted: the bare one and one prefixed with
                ' the table name. Both mean no changed records and are logged as information, not
                ' as errors, though the method still returns False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "BillingRate table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                ElseIf gStatusMessage = "BillingRate table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing BillingRate table. " & gStatusMessage, gMyName)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BillingRate table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function
    '*************************************************************************************************************************
    'Handles deleted items in QB.  Gets report from QuickBooks and captures associated Database record(s) and deletes
    'data from database
    '*************************************************************************************************************************
    Private Sub HandlesDeletedListFromQB()
        ' Asks QuickBooks for billing rates deleted there and fills gListDeletedRetList through
        ' WalkListDeletedRetQueryRs. Each entry is then removed locally, child rows first by
        ' parent ListID, then the parent row. Nothing is removed when the status code is not "0".
        Try
            'ListDeleted
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            Dim _deleteNotRecorded As Boolean
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                _deleteNotRecorded = False

                For Each ldItem As ListDeletedRet In gListDeletedRetList
                    'Check to see if has child record
                    DeleteChildRecordFromDB("billingrateperitemret", ldItem.ListID)

                    ' The parent row is deleted after its children so no per-item rows are left
                    ' pointing at a removed rate. The flag is passed to DeleteListRecordFromDB;
                    ' when it reads True afterwards, the deleted entry's data is written to the
                    ' log under the ListDeleted source.
                    DeleteListRecordFromDB(TableNameDB, ldItem.ListID, _deleteNotRecorded)
                    If _deleteNotRecorded Then
                        glog.LogEntry(gInfo, ldItem.PrintData(), "ListDeleted")
                    End If

                Next

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB BillingRate table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub
    '************************************************************************************************
    '************************************************************************************************
    'Update to QuickBooks
    'Qb table only supports add
    '************************************************************************************************
    Public Function UpdateQB() As Boolean
        ' Sends locally added billing rates to QuickBooks in three passes: load the parent rows
        ' chosen by GetDataRecordsToAddByTableName, attach each one's child rows, then send every
        ' rate whose Operation is "add". Per-rate failures are logged and skipped, so True means
        ' the pass finished, not that every add succeeded. False comes from a cancel or an error
        ' outside the per-rate handler.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BillingRate table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. BillingRate table.")
            gRecordSent = 0
            ' _requestId advances once per rate whether the rate was sent, skipped or failed. The
            ' request ID therefore equals the rate's 1-based position in the list: the third rate
            ' goes out as request 3 even if the second was never sent.
            Dim _requestId As Integer = 1
            ' Fresh request and response lists for this run. AddRecords appends one ListID-keyed
            ' pair for each rate it sends or rejects in validation.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            billingRateList = New List(Of BillingRate)
            'First lets open database connection
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not (dataReaderObject Is Nothing) Then
                Do While dataReaderObject.Read()
                    Dim _billingRateObject As New BillingRate
                    _billingRateObject.SetDataFromDB(dataReaderObject)
                    billingRateList.Add(_billingRateObject)
                Loop
                'Clean up
                dataReaderObject.Close()
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Child rows are loaded in a separate pass after the parent reader has been closed,
            ' because both use the same shared reader variable. Each rate's
            ' billingRatePerItemRetList is filled from billingrateperitemret rows matched to its
            ' ListID.
            For Each _billingRateItem As BillingRate In billingRateList
                dataReaderObject = GetDataRecordsByTableChildName("billingrateperitemret", _billingRateItem.ListID)
                Do While dataReaderObject.Read()
                    Dim _billingRatePerItemRet As New BillingRatePerItemRet
                    _billingRatePerItemRet.SetDataFromDB(dataReaderObject)
                    _billingRateItem.billingRatePerItemRetList.Add(_billingRatePerItemRet)
                Loop
                'Clean up
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            For Each _billingRateItem As BillingRate In billingRateList
                Try
                    ' Globals read by AddRecords. gIDKEYUpdating tags its error records. gUserData
                    ' is copied onto the record QuickBooks sends back, so the local UserData
                    ' survives the write-back.
                    gIDKEYUpdating = _billingRateItem.ListID
                    gUserData = _billingRateItem.UserData

                    ' Only rows whose Operation is "add" are sent. Rows with any other value are
                    ' passed over but still use up a request ID.
                    If _billingRateItem.Operation = "add" Then
                        AddRecords(_billingRateItem, _requestId)
                    End If

                    _requestId += 1
                Catch exIn As Exception
                    _requestId += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BillingRate table. ListID:" & _billingRateItem.ListID & ". " & exIn.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", exIn.Message, _billingRateItem.ListID)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Runs once after every rate has been handled. A cancel returns before reaching it.
            TraceUpdateSave(TableNameQB)


            Return True

        Catch ex As Exception
            ' Closes the shared reader if the exception came while it was open, so the next use of
            ' dataReaderObject starts clean.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks BillingRate table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function
    'Can only add BillingRates to Quickbooks
    Private Sub AddRecords(_tempBillingRate As BillingRate, _requestID As Integer)
        ' Sends one add request for a rate and records the outcome. The rate is validated first. A
        ' passing rate has its header, body and footer XML built into the shared gXmlBuilder in
        ' that order, is sent, and the reply's status decides success. On success the database
        ' copy may be replaced by what QuickBooks stored; on failure the local row's operation
        ' field is set and an error is recorded.
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _tempMsg As String = ""
            ' An empty string means the rate passed the pre-send checks. Any other text is the
            ' reason it cannot be sent and goes to the logs and trace lists below.
            _tempMsg = _tempBillingRate.CheckBeforeSend_AddRq

            If _tempMsg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty return from BuildXml_AddRq stops here with nothing sent, nothing
                ' logged and no pair added to the request and response lists.
                If _tempBillingRate.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply replaces gResponse. The write-back below passes it explicitly to the
                ' parser.
                gResponse = gXmlBuilder.NewSendRequest()
                ' Reads the add reply's status into the globals tested below: the QuickBooks error
                ' text, the severity and the status message.
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult takes the QuickBooks error text over the plain severity, so a
                ' rejected add is reported with its reason.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The pair is stored under the local ListID, not the one QuickBooks assigns, so
                ' traces match the database row that was sent.
                gRequestXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBillingRate.ListID, gResponse))
                ' Success needs both a severity other than "Error" and a non-empty reply.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded is a running count for the whole update run, reported against
                    ' gRecordAddCount as the total.
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase set, the database copy is replaced by what QuickBooks
                    ' stored. The add reply is parsed into a fresh list, then the row with the
                    ' database ListID is deleted and the parsed record written back.
                    If gRefreshDatabase = True Then
                        'Need to delete ListID specified then import record again
                        'First recreate the table
                        billingRateList = New List(Of BillingRate)
                        ' True makes the parser look for BillingRateAddRs instead of
                        ' BillingRateQueryRs, and the reply is passed explicitly. Replacing
                        ' billingRateList does not disturb UpdateQB's loop, because For Each took
                        ' its enumerator from the original list when the loop started.
                        WalkBillingRateQueryRs(billingRateList, gResponse, True)
                        ' The billing rate is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local ListID is marked so that it is not added again.
                        If billingRateList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
                        billingRateList.First.UserData = gUserData
                        ' The old row is deleted under the local ListID before the write, because
                        ' the record being written carries the ListID QuickBooks assigned. When
                        ' the two differ, both rows would otherwise remain.
                        DeleteListRecordFromDB(TableNameDB, _tempBillingRate.ListID)
                        'Insert record in the database 
                        SendResponseToDatabase()
                        ' The result is overwritten with "Added", and the operation field is set
                        ' under the new ListID, since the stored row is now keyed by it.
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, billingRateList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' With gRefreshDatabase off, QuickBooks has the record but the local row
                        ' is left as it was, including its local ListID.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: BillingRate. " & gStatusMessage, gMyName)
                    ' A failed add also sets the operation field on the local row, through the
                    ' same call used when the add reply holds no record.
                    SetOperationFieldListID(TableNameDB, _tempBillingRate.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    Exit Sub
                End If
            Else
                ' A rate that fails validation still gets a pair: an empty request and the
                ' validation message as the response. Every rate that reaches validation therefore
                ' appears in the trace lists.
                gRequestXmlList.Add(Tuple.Create(_tempBillingRate.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempBillingRate.ListID, _tempMsg))

                glog.LogEntry(gError, "BillingRate table. ListID: " & _tempBillingRate.ListID & ". Error . " & _tempMsg, gMyName)
                NewError(TableNameQB, "AddRecords", _tempMsg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If
        Catch ex As Exception
            ' Exceptions are logged here and not rethrown, so UpdateQB's per-rate handler does not
            ' see them and its loop continues with the next rate.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BillingRate table. ListID: " & _tempBillingRate.ListID & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    '************************************************************************************************
    '************************************************************************************************
    'Send Response to database
    '************************************************************************************************
    Private Sub SendResponseToDatabase()
        ' Writes billingRateList through the routine that matches gDatabaseSchema.DbType. The
        ' routine uses that provider's connection object (oConnAccess, oConnSQL, oConnMySQL or
        ' oConnOracle), which must already be open.
        Try
            ' SQL Server and Azure share one routine. Any other DbType writes nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select

        Catch ex As Exception
            ' A failure at this level is logged and added to the error list. Per-row failures are
            ' already logged and recorded inside each routine.
            glog.LogEntry(gError, "Error Sending BillingRate Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    '************************************************************************************************
    'Access Populate
    '************************************************************************************************
    Private Sub AccessPopulate()
        ' Makes two passes over billingRateList. The first upserts every parent row; the second
        ' replaces each rate's child rows. Each parent row has its own error handler, so a bad row
        ' is logged and the rest still go in. A cancel exits the whole routine, so the child pass
        ' does not run.
        Dim _sqlCommand As String = ""
        Dim _sqlCommandField As String = ""
        Dim _sqlCommandFieldValue As String = ""
        Dim _sqlCommandSelect As String = ""
        ' Declared as Object because ExecuteScalar returns the provider's own boxed number. The
        ' comparison with 0 below is late-bound.
        Dim _Count As Object = 0
        'Populates the  table
        For Each _billingRateItem As BillingRate In billingRateList
            Try
                RaiseEvent StatusEvent("Sending to database: BillingRate")
                ' gRecordSent counts rows attempted, including ones that later fail, so progress
                ' reaches gtotalRecord even when some writes error.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The existence check runs only when user data is supported, gAppendData is
                ' empty or a refresh is writing. When it is skipped, _Count keeps its initial 0
                ' for every row, so each rate goes straight to INSERT. In Populate, "del" mode
                ' empties the table before this runs.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sqlCommandSelect = "SELECT COUNT(*) FROM billingrate WHERE ListID = @ListID"
                    commandAccess = New System.Data.OleDb.OleDbCommand(_sqlCommandSelect, oConnAccess)
                    ' If() turns a Nothing ListID into an empty string, so the parameter always
                    ' has a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                    _Count = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                'Check to see if record exist in the database
                If _Count > 0 Then
                    ' UPDATE writes only non-empty fields, so an empty value from QuickBooks keeps
                    ' the stored column. Every field after TimeCreated is added with a leading
                    ' comma, and when TimeCreated is empty the Replace below removes the comma
                    ' left right after Set. Example: only Name = "Std" gives "UPDATE billingrate
                    ' Set ,Name=@Name,LSData=@LSData", which becomes "UPDATE billingrate Set
                    ' Name=@Name,LSData=@LSData" before " WHERE ListID=@ListID" is added.
                    _sqlCommand = "UPDATE billingrate Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If _billingRateItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and
                            ' Convert.ToDecimal with the invariant culture. A value they reject
                            ' throws, and the rate is logged with the statement text built up to
                            ' that point.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommand = _sqlCommand + "TimeCreated =@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommand = _sqlCommand + ",TimeModified=@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommand = _sqlCommand + ",EditSequence=@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommand = _sqlCommand + ",Name=@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommand = _sqlCommand + ",BillingRateType=@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand = _sqlCommand + ",FixedBillingRate=@FixedBillingRate"
                        End If
                        ' LSData is always cleared on update, which also keeps the SET list from
                        ' ever being empty.
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand = _sqlCommand + ",LSData=@LSData"
                        _sqlCommand = _sqlCommand.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
                        ' UserData is added after the Replace and only when non-empty, so an
                        ' update never blanks a stored UserData value.
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommand = _sqlCommand + ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters by position, not by name. Parameters are
                        ' therefore added in the same order their placeholders appear in the text,
                        ' ending with ListID for the WHERE clause. Reordering either side would
                        ' put values in the wrong columns.
                        .Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                        _sqlCommand = _sqlCommand + " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute Access command
                    commandAccess.ExecuteNonQuery()
                    ' Counted only after ExecuteNonQuery returns; a throw skips to the handler
                    ' without counting.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlCommandField = ""
                    _sqlCommandFieldValue = ""
                    ' Field and value lists get a leading comma on every entry except ListID, and
                    ' TrimStart removes the one left at the front when ListID is empty. Example:
                    ' ListID "A1" and Name "Std" only gives "INSERT INTO billingrate ( ListID,Name
                    ' ) VALUES ( @ListID,@Name )". Unlike UPDATE, no LSData value is written.
                    _sqlCommand = "INSERT INTO billingrate ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' In VB a <> "" test is False for Nothing as well as for "", so absent
                        ' fields are left out of the column list.
                        If _billingRateItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _billingRateItem.ListID)
                            _sqlCommandField = _sqlCommandField + "ListID"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + "@ListID"
                        End If
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommandField = _sqlCommandField + ",TimeCreated"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommandField = _sqlCommandField + ",TimeModified"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommandField = _sqlCommandField + ",EditSequence"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommandField = _sqlCommandField + ",Name"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommandField = _sqlCommandField + ",BillingRateType"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommandField = _sqlCommandField + ",FixedBillingRate"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@FixedBillingRate"
                        End If
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommandField = _sqlCommandField + ",UserData"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@UserData"
                        End If
                        _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute Access command
                    commandAccess.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failed command is disposed, and the statement text built so far is logged
                ' with the error. The loop then moves on to the next rate.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, _billingRateItem.ListID)
            End Try
        Next

        'Populates the billingRatePerItemRet table
        For Each _billingRateItem As BillingRate In billingRateList
            If gSupportSubTablesPopulate Then
                ' Every rate touches the child table. A rate returned with no per-item entries
                ' only has its stored child rows deleted.
                If _billingRateItem.billingRatePerItemRetList.Count > 0 Then
                    'First we need to delete childData
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Deleting by parent ListID before inserting replaces the rate's stored
                    ' entries as a whole; entries are never matched or updated one by one.
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)


                    RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
                    'Now we populate data 
                    Dim _countSent As Long = 0
                    ' Child progress is counted per rate. A rate with three entries raises
                    ' RecordEvent (1,3), (2,3) and (3,3), and the next rate starts again at 1.
                    Dim _countTotal As Long = _billingRateItem.billingRatePerItemRetList.Count
                    For Each itemRef As BillingRatePerItemRet In _billingRateItem.billingRatePerItemRetList
                        Try
                            _countSent += 1
                            RaiseEvent RecordEvent(_countSent, _countTotal)
                            _sqlCommandField = ""
                            _sqlCommandFieldValue = ""
                            _sqlCommand = "INSERT INTO billingrateperitemret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' ItemRef_ListID opens the list without a comma. TrimStart covers
                                ' the case where it is empty and a later field comes first.
                                If itemRef.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemRef.ItemRef_ListID)
                                    _sqlCommandField = _sqlCommandField + "ItemRef_ListID"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + "@ItemRef_ListID"
                                End If
                                If itemRef.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemRef.ItemRef_FullName)
                                    _sqlCommandField = _sqlCommandField + ",ItemRef_FullName"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@ItemRef_FullName"
                                End If
                                If itemRef.CustomRate <> "" Then
                                    .Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(itemRef.CustomRate, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRate"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRate"
                                End If
                                If itemRef.CustomRatePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(itemRef.CustomRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRatePercent"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRatePercent"
                                End If
                                ' WalkBillingRateRet sets only ItemRef, CustomRate,
                                ' CustomRatePercent, PARENT_IDKEY and SeqNum. For parsed entries,
                                ' these two adjust columns get a value only if the entry object
                                ' already carried one.
                                If itemRef.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(itemRef.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",AdjustPercentage"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustPercentage"
                                End If
                                If itemRef.AdjustBillingRateRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustBillingRateRelativeTo", itemRef.AdjustBillingRateRelativeTo)
                                    _sqlCommandField = _sqlCommandField + ",AdjustBillingRateRelativeTo"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustBillingRateRelativeTo"
                                End If
                                ' PARENT_IDKEY holds the parent rate's ListID, the key the child
                                ' deletes use.
                                If itemRef.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemRef.PARENT_IDKEY)
                                    _sqlCommandField = _sqlCommandField + ",PARENT_IDKEY"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@PARENT_IDKEY"
                                End If
                                ' Entries from WalkBillingRateRet are numbered from 1, so they all
                                ' pass this test. Int32.Parse converts the value through its
                                ' string form.
                                If itemRef.SeqNum <> 0 Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(itemRef.SeqNum))
                                    _sqlCommandField = _sqlCommandField + ",SeqNum"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@SeqNum"
                                End If

                                _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = Data.CommandType.Text
                                .CommandText = _sqlCommand
                            End With
                            'Execute Access command
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Child errors are filed under the BillingRatePerItemRet name but
                            ' carry the parent rate's ListID. The remaining entries of the same
                            ' rate are still attempted.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                            NewError("BillingRatePerItemRet", "Populating Access", ex.Message, _billingRateItem.ListID)
                        End Try
                    Next
                Else
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                End If

            End If

        Next

    End Sub
    '************************************************************************************************
    'SQLServer Populate
    '************************************************************************************************
    Private Sub SQLServerPopulate()
        ' Same two-pass upsert as the Access routine, used for both SQL Server and Azure through
        ' SqlClient. SqlClient binds the @-named parameters by name, so their order does not
        ' affect which column gets which value.
        Dim _sqlCommand As String = ""
        Dim _sqlCommandField As String = ""
        Dim _sqlCommandFieldValue As String = ""
        Dim _sqlCommandSelect As String = ""
        Dim _Count As Object = 0
        'Populates the billingRate table
        For Each _billingRateItem As BillingRate In billingRateList
            Try
                RaiseEvent StatusEvent("Sending to database: BillingRate")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sqlCommandSelect = "SELECT COUNT(*) FROM billingrate WHERE ListID = @ListID"
                    commandSQL = New System.Data.SqlClient.SqlCommand(_sqlCommandSelect, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                    ' COUNT(*) comes back boxed in Object. Any value above 0 selects the UPDATE
                    ' branch.
                    _Count = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                'Check to see if record exist in the database
                If _Count > 0 Then
                    ' Builds the same statement text as the Access routine, including the Replace
                    ' of the comma after Set. Only the command class and connection differ.
                    _sqlCommand = "UPDATE billingrate Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommand = _sqlCommand + "TimeCreated =@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommand = _sqlCommand + ",TimeModified=@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommand = _sqlCommand + ",EditSequence=@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommand = _sqlCommand + ",Name=@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommand = _sqlCommand + ",BillingRateType=@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand = _sqlCommand + ",FixedBillingRate=@FixedBillingRate"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand = _sqlCommand + ",LSData=@LSData"
                        _sqlCommand = _sqlCommand.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommand = _sqlCommand + ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                        _sqlCommand = _sqlCommand + " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute SQL command
                    commandSQL.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlCommandField = ""
                    _sqlCommandFieldValue = ""
                    _sqlCommand = "INSERT INTO billingrate ( "
                    ' The insert text is built exactly as in the Access routine, with TrimStart
                    ' removing the front comma when ListID is absent.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If _billingRateItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _billingRateItem.ListID)
                            _sqlCommandField = _sqlCommandField + "ListID"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + "@ListID"
                        End If
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommandField = _sqlCommandField + ",TimeCreated"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommandField = _sqlCommandField + ",TimeModified"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommandField = _sqlCommandField + ",EditSequence"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommandField = _sqlCommandField + ",Name"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommandField = _sqlCommandField + ",BillingRateType"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommandField = _sqlCommandField + ",FixedBillingRate"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@FixedBillingRate"
                        End If
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommandField = _sqlCommandField + ",UserData"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@UserData"
                        End If
                        _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute SQL command
                    commandSQL.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposes the failed command and logs the statement text built so far. The next
                ' rate is still attempted.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, _billingRateItem.ListID)
            End Try
        Next

        'Populates the billingRatePerItemRet table
        For Each _billingRateItem As BillingRate In billingRateList
            If gSupportSubTablesPopulate Then
                ' A cancel found here, between rates, leaves the children of earlier rates
                ' rewritten and those of later rates untouched.
                If _billingRateItem.billingRatePerItemRetList.Count > 0 Then
                    RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
                    'First we need to delete childData
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)

                    RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
                    'Now we populate data 
                    Dim _countSent As Long = 0
                    Dim _countTotal As Long = _billingRateItem.billingRatePerItemRetList.Count
                    ' Each child insert has its own handler, so a bad entry is logged against the
                    ' parent's ListID and the remaining entries still go in.
                    For Each itemRef As BillingRatePerItemRet In _billingRateItem.billingRatePerItemRetList
                        Try
                            _countSent += 1
                            RaiseEvent RecordEvent(_countSent, _countTotal)
                            _sqlCommandField = ""
                            _sqlCommandFieldValue = ""
                            _sqlCommand = "INSERT INTO billingrateperitemret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If itemRef.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemRef.ItemRef_ListID)
                                    _sqlCommandField = _sqlCommandField + "ItemRef_ListID"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + "@ItemRef_ListID"
                                End If
                                If itemRef.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemRef.ItemRef_FullName)
                                    _sqlCommandField = _sqlCommandField + ",ItemRef_FullName"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@ItemRef_FullName"
                                End If
                                If itemRef.CustomRate <> "" Then
                                    .Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(itemRef.CustomRate, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRate"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRate"
                                End If
                                If itemRef.CustomRatePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(itemRef.CustomRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRatePercent"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRatePercent"
                                End If
                                If itemRef.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(itemRef.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",AdjustPercentage"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustPercentage"
                                End If
                                If itemRef.AdjustBillingRateRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustBillingRateRelativeTo", itemRef.AdjustBillingRateRelativeTo)
                                    _sqlCommandField = _sqlCommandField + ",AdjustBillingRateRelativeTo"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustBillingRateRelativeTo"
                                End If
                                If itemRef.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemRef.PARENT_IDKEY)
                                    _sqlCommandField = _sqlCommandField + ",PARENT_IDKEY"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is converted through Int32.Parse before binding, as in
                                ' the Access routine.
                                If itemRef.SeqNum <> 0 Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(itemRef.SeqNum))
                                    _sqlCommandField = _sqlCommandField + ",SeqNum"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@SeqNum"
                                End If

                                _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = _sqlCommand
                            End With
                            'Execute SQL command
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                            NewError("BillingRatePerItemRet", "Populating Sql server db", ex.Message, _billingRateItem.ListID)
                        End Try
                    Next
                Else
                    ' A rate whose list is empty still has its stored child rows removed, so
                    ' entries dropped in QuickBooks disappear locally as well.
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                End If
            End If

        Next


    End Sub
    '************************************************************************************************
    'MySQLServer Populate
    '************************************************************************************************
    Private Sub MySQLServerPopulate()
        ' MySqlClient version of the two-pass write. The statement text and @-prefixed parameter
        ' names are identical to the SQL Server routine.
        Dim _sqlCommand As String = ""
        Dim _sqlCommandField As String = ""
        Dim _sqlCommandFieldValue As String = ""
        Dim _sqlCommandSelect As String = ""
        Dim _Count As Object = 0
        'Populates the billingRate table
        For Each _billingRateItem As BillingRate In billingRateList
            Try
                RaiseEvent StatusEvent("Sending to database: BillingRate")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sqlCommandSelect = "SELECT COUNT(*) FROM billingrate WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(_sqlCommandSelect, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                    ' COUNT(*) arrives as MySQL's 64-bit integer. The late-bound comparison below
                    ' treats it like any other number.
                    _Count = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                'Check to see if record exist in the database
                If _Count > 0 Then
                    ' Same UPDATE construction and comma Replace as the other providers. Empty
                    ' fields keep their stored values.
                    _sqlCommand = "UPDATE billingrate Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommand = _sqlCommand + "TimeCreated =@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommand = _sqlCommand + ",TimeModified=@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommand = _sqlCommand + ",EditSequence=@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommand = _sqlCommand + ",Name=@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommand = _sqlCommand + ",BillingRateType=@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommand = _sqlCommand + ",FixedBillingRate=@FixedBillingRate"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        _sqlCommand = _sqlCommand + ",LSData=@LSData"
                        _sqlCommand = _sqlCommand.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommand = _sqlCommand + ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(_billingRateItem.ListID, ""))
                        _sqlCommand = _sqlCommand + " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute SQL command
                    commandMySQL.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlCommandField = ""
                    _sqlCommandFieldValue = ""
                    _sqlCommand = "INSERT INTO billingrate ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If _billingRateItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _billingRateItem.ListID)
                            _sqlCommandField = _sqlCommandField + "ListID"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + "@ListID"
                        End If
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated))
                            _sqlCommandField = _sqlCommandField + ",TimeCreated"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified))
                            _sqlCommandField = _sqlCommandField + ",TimeModified"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _billingRateItem.EditSequence)
                            _sqlCommandField = _sqlCommandField + ",EditSequence"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _billingRateItem.Name)
                            _sqlCommandField = _sqlCommandField + ",Name"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.AddWithValue("@BillingRateType", _billingRateItem.BillingRateType)
                            _sqlCommandField = _sqlCommandField + ",BillingRateType"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.AddWithValue("@FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture))
                            _sqlCommandField = _sqlCommandField + ",FixedBillingRate"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@FixedBillingRate"
                        End If
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _billingRateItem.UserData)
                            _sqlCommandField = _sqlCommandField + ",UserData"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",@UserData"
                        End If
                        _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute SQL command
                    commandMySQL.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposes the failed command and logs the partial statement. The loop moves to
                ' the next rate.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, _billingRateItem.ListID)
            End Try
        Next

        'Populates the billingRatePerItemRet table
        For Each _billingRateItem As BillingRate In billingRateList

            If gSupportSubTablesPopulate Then
                ' Child rows are replaced only when sub-table writing is enabled. A cancel between
                ' rates leaves the remaining rates' children as they were.
                If _billingRateItem.billingRatePerItemRetList.Count > 0 Then
                    'First we need to delete childData
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                    RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
                    'Now we populate data 
                    Dim _countSent As Long = 0
                    Dim _countTotal As Long = _billingRateItem.billingRatePerItemRetList.Count
                    For Each itemRef As BillingRatePerItemRet In _billingRateItem.billingRatePerItemRetList
                        Try
                            _countSent += 1
                            RaiseEvent RecordEvent(_countSent, _countTotal)
                            _sqlCommandField = ""
                            _sqlCommandFieldValue = ""
                            _sqlCommand = "INSERT INTO billingrateperitemret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If itemRef.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemRef.ItemRef_ListID)
                                    _sqlCommandField = _sqlCommandField + "ItemRef_ListID"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + "@ItemRef_ListID"
                                End If
                                If itemRef.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemRef.ItemRef_FullName)
                                    _sqlCommandField = _sqlCommandField + ",ItemRef_FullName"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@ItemRef_FullName"
                                End If
                                If itemRef.CustomRate <> "" Then
                                    .Parameters.AddWithValue("@CustomRate", Convert.ToDecimal(itemRef.CustomRate, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRate"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRate"
                                End If
                                If itemRef.CustomRatePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomRatePercent", Convert.ToDecimal(itemRef.CustomRatePercent, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",CustomRatePercent"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@CustomRatePercent"
                                End If
                                If itemRef.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(itemRef.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _sqlCommandField = _sqlCommandField + ",AdjustPercentage"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustPercentage"
                                End If
                                If itemRef.AdjustBillingRateRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustBillingRateRelativeTo", itemRef.AdjustBillingRateRelativeTo)
                                    _sqlCommandField = _sqlCommandField + ",AdjustBillingRateRelativeTo"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@AdjustBillingRateRelativeTo"
                                End If
                                If itemRef.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemRef.PARENT_IDKEY)
                                    _sqlCommandField = _sqlCommandField + ",PARENT_IDKEY"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@PARENT_IDKEY"
                                End If
                                If itemRef.SeqNum <> 0 Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(itemRef.SeqNum))
                                    _sqlCommandField = _sqlCommandField + ",SeqNum"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",@SeqNum"
                                End If

                                _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                                .Connection = oConnMySQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = _sqlCommand
                            End With
                            'Execute SQL command
                            commandMySQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                            NewError("BillingRatePerItemRet", "Populating MySQL server db", ex.Message, _billingRateItem.ListID)
                        End Try
                    Next
                Else
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                End If
            End If
        Next


    End Sub
    '************************************************************************************************
    'Oracle Populate
    '************************************************************************************************
    Private Sub OraclePopulate()
        ' Oracle version. Placeholders use the :name form, and OracleParameter objects are added
        ' in placeholder order. Here the cancel check comes before the progress count, so a cancel
        ' stops without counting the row it would have written.
        Dim _sqlCommand As String = ""
        Dim _sqlCommandField As String = ""
        Dim _sqlCommandFieldValue As String = ""
        Dim _sqlCommandSelect As String = ""
        Dim _Count As Object = 0
        'Populates the billingRate table
        For Each _billingRateItem As BillingRate In billingRateList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                RaiseEvent StatusEvent("Sending to database: BillingRate")
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    _sqlCommandSelect = "SELECT COUNT(*) FROM billingrate WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(_sqlCommandSelect, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_billingRateItem.ListID, "")))
                    ' Oracle returns COUNT(*) as a decimal number. The late-bound > 0 comparison
                    ' still selects UPDATE for any existing row.
                    _Count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                'Check to see if record exist in the database
                If _Count > 0 Then
                    ' The text before the first field matches the other providers, so the same
                    ' Replace still removes the comma after Set when TimeCreated is empty.
                    _sqlCommand = "UPDATE billingrate Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated)))
                            _sqlCommand = _sqlCommand + "TimeCreated =:TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified)))
                            _sqlCommand = _sqlCommand + ",TimeModified=:TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _billingRateItem.EditSequence))
                            _sqlCommand = _sqlCommand + ",EditSequence=:EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _billingRateItem.Name))
                            _sqlCommand = _sqlCommand + ",Name=:Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateType", _billingRateItem.BillingRateType))
                            _sqlCommand = _sqlCommand + ",BillingRateType=:BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.Add(New OracleParameter("FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture)))
                            _sqlCommand = _sqlCommand + ",FixedBillingRate=:FixedBillingRate"
                        End If
                        ' Oracle stores an empty string as NULL, so on this provider the update
                        ' leaves LSData NULL rather than empty.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        _sqlCommand = _sqlCommand + ",LSData=:LSData"
                        _sqlCommand = _sqlCommand.Replace("UPDATE billingrate Set ,", "UPDATE billingrate Set ")
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _billingRateItem.UserData))
                            _sqlCommand = _sqlCommand + ",UserData=:UserData"
                        End If
                        ' ListID is added last, matching its placeholder's place at the end of the
                        ' WHERE clause.
                        .Parameters.Add(New OracleParameter("ListID", If(_billingRateItem.ListID, "")))
                        _sqlCommand = _sqlCommand + " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute Oracle command
                    commandOracle.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    _sqlCommandField = ""
                    _sqlCommandFieldValue = ""
                    _sqlCommand = "INSERT INTO billingrate ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If _billingRateItem.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _billingRateItem.ListID))
                            _sqlCommandField = _sqlCommandField + "ListID"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ":ListID"
                        End If
                        If _billingRateItem.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_billingRateItem.TimeCreated)))
                            _sqlCommandField = _sqlCommandField + ",TimeCreated"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:TimeCreated"
                        End If
                        If _billingRateItem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_billingRateItem.TimeModified)))
                            _sqlCommandField = _sqlCommandField + ",TimeModified"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:TimeModified"
                        End If
                        If _billingRateItem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _billingRateItem.EditSequence))
                            _sqlCommandField = _sqlCommandField + ",EditSequence"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:EditSequence"
                        End If
                        If _billingRateItem.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _billingRateItem.Name))
                            _sqlCommandField = _sqlCommandField + ",Name"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:Name"
                        End If
                        If _billingRateItem.BillingRateType <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateType", _billingRateItem.BillingRateType))
                            _sqlCommandField = _sqlCommandField + ",BillingRateType"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:BillingRateType"
                        End If
                        If _billingRateItem.FixedBillingRate <> "" Then
                            .Parameters.Add(New OracleParameter("FixedBillingRate", Convert.ToDecimal(_billingRateItem.FixedBillingRate, Globalization.CultureInfo.InvariantCulture)))
                            _sqlCommandField = _sqlCommandField + ",FixedBillingRate"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:FixedBillingRate"
                        End If
                        If _billingRateItem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _billingRateItem.UserData))
                            _sqlCommandField = _sqlCommandField + ",UserData"
                            _sqlCommandFieldValue = _sqlCommandFieldValue + ",:UserData"
                        End If
                        _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = Data.CommandType.Text
                        .CommandText = _sqlCommand
                    End With
                    'Execute Oracle command
                    commandOracle.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposes the failed command and logs the partial statement with the rate's
                ' ListID. The next rate is still attempted.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, _billingRateItem.ListID)
            End Try
        Next

        'Populates the billingRatePerItemRet table
        For Each _billingRateItem As BillingRate In billingRateList
            If gSupportSubTablesPopulate Then
                If _billingRateItem.billingRatePerItemRetList.Count > 0 Then
                    'First we need to delete childData
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Child rows for this rate are deleted by parent ListID before the parsed
                    ' entries are inserted.
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                    RaiseEvent StatusEvent("Sending to database: BillingRatePerItemRet")
                    'Now we populate data 
                    Dim _countSent As Long = 0
                    Dim _countTotal As Long = _billingRateItem.billingRatePerItemRetList.Count
                    For Each itemRef As BillingRatePerItemRet In _billingRateItem.billingRatePerItemRetList
                        Try
                            _countSent += 1
                            RaiseEvent RecordEvent(_countSent, _countTotal)
                            _sqlCommandField = ""
                            _sqlCommandFieldValue = ""
                            _sqlCommand = "INSERT INTO billingrateperitemret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If itemRef.ItemRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", itemRef.ItemRef_ListID))
                                    _sqlCommandField = _sqlCommandField + "ItemRef_ListID"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ":ItemRef_ListID"
                                End If
                                If itemRef.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", itemRef.ItemRef_FullName))
                                    _sqlCommandField = _sqlCommandField + ",ItemRef_FullName"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:ItemRef_FullName"
                                End If
                                If itemRef.CustomRate <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomRate", Convert.ToDecimal(itemRef.CustomRate, Globalization.CultureInfo.InvariantCulture)))
                                    _sqlCommandField = _sqlCommandField + ",CustomRate"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:CustomRate"
                                End If
                                If itemRef.CustomRatePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomRatePercent", Convert.ToDecimal(itemRef.CustomRatePercent, Globalization.CultureInfo.InvariantCulture)))
                                    _sqlCommandField = _sqlCommandField + ",CustomRatePercent"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:CustomRatePercent"
                                End If
                                If itemRef.AdjustPercentage <> "" Then
                                    .Parameters.Add(New OracleParameter("AdjustPercentage", Convert.ToDecimal(itemRef.AdjustPercentage, Globalization.CultureInfo.InvariantCulture)))
                                    _sqlCommandField = _sqlCommandField + ",AdjustPercentage"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:AdjustPercentage"
                                End If
                                If itemRef.AdjustBillingRateRelativeTo <> "" Then
                                    .Parameters.Add(New OracleParameter("AdjustBillingRateRelativeTo", itemRef.AdjustBillingRateRelativeTo))
                                    _sqlCommandField = _sqlCommandField + ",AdjustBillingRateRelativeTo"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:AdjustBillingRateRelativeTo"
                                End If
                                If itemRef.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", itemRef.PARENT_IDKEY))
                                    _sqlCommandField = _sqlCommandField + ",PARENT_IDKEY"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:PARENT_IDKEY"
                                End If
                                If itemRef.SeqNum <> 0 Then
                                    ' SeqNum is bound as-is here, while the other providers pass
                                    ' it through Int32.Parse first.
                                    .Parameters.Add(New OracleParameter("SeqNum", itemRef.SeqNum))
                                    _sqlCommandField = _sqlCommandField + ",SeqNum"
                                    _sqlCommandFieldValue = _sqlCommandFieldValue + ",:SeqNum"
                                End If

                                _sqlCommand = _sqlCommand & _sqlCommandField.TrimStart(","c) & " ) VALUES ( " & _sqlCommandFieldValue.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = Data.CommandType.Text
                                .CommandText = _sqlCommand
                            End With
                            'Execute Oracle command
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _billingRateItem.ListID & ". " & _sqlCommand & " " & ex.Message, gMyName)
                            NewError("BillingRatePerItemRet", "Populating Oracle  db", ex.Message, _billingRateItem.ListID)
                        End Try
                    Next
                Else
                    DeleteChildRecordFromDB("billingrateperitemret", _billingRateItem.ListID)
                End If
            End If

        Next


    End Sub
    '************************************************************************************************
    'Parsing Responses that are returned by QuickBooks to commands sent
    'NOTICE: These functions are used by Populate and Refresh QuickBooks
    '************************************************************************************************
    '
    'Node: Main
    Private Sub WalkBillingRateQueryRs(_billingRateList As List(Of BillingRate), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        ' Parses a QuickBooks reply into BillingRate objects and appends them to the list passed
        ' in. The reply is _Response when given, otherwise gResponse. _AddRs chooses between the
        ' add-reply and query-reply wrapper elements. Any parse failure is logged and swallowed,
        ' and rates added before it stay in the list.
        Try
            glog.LogEntry(gInfo, "Parsing BillingRate Response.", gMyName)


            Dim _xmlDoc As New XmlDocument
            If _Response <> "" Then
                _xmlDoc.LoadXml(_Response)
            Else
                _xmlDoc.LoadXml(gResponse)
            End If

            Dim _xmlNodeList As XmlNodeList
            ' An add reply wraps the record in BillingRateAddRs, a query or refresh reply in
            ' BillingRateQueryRs. Looking for the wrong one finds nothing, and the list stays
            ' empty.
            If _AddRs Then
                _xmlNodeList = _xmlDoc.GetElementsByTagName("BillingRateAddRs")
            Else
                _xmlNodeList = _xmlDoc.GetElementsByTagName("BillingRateQueryRs")
            End If

            If _xmlNodeList.Count > 0 Then
                ' Only the first wrapper element is kept, in the shared gResponseNode.
                gResponseNode = _xmlNodeList.Item(0)
                'We process here the response from QuickBooks
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // makes the XPath search start at the document root, so every
                    ' BillingRateRet in the loaded reply is parsed, not only those under the first
                    ' wrapper element.
                    Dim _xlsPaymentDetailTypeList As XmlNodeList = gResponseNode.SelectNodes("//BillingRateRet")
                    For _i = 0 To _xlsPaymentDetailTypeList.Count - 1
                        Dim _xNode As XmlNode = _xlsPaymentDetailTypeList.Item(_i)
                        WalkBillingRateRet(_xNode, _billingRateList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing BillingRate Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkBillingRateQueryRs", ex.Message, "")
        End Try
    End Sub
    '
    'Node: Second
    Private Sub WalkBillingRateRet(BillingRateRet As XmlNode, _billingRateList As List(Of BillingRate))

        ' Builds one BillingRate from a BillingRateRet element. Each child element's text is
        ' copied when present; when absent, the property keeps its default. The object is added to
        ' the list only after all fields and per-item entries are read, so an exception drops the
        ' whole rate instead of adding half of it.
        Try
            If BillingRateRet Is Nothing Then Exit Sub

            Dim _BillingRateObject As New BillingRate

            With _BillingRateObject
                ' All values stay text here. Dates and decimals are converted only when written to
                ' the database.
                If Not BillingRateRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = BillingRateRet.SelectSingleNode("./ListID").InnerText
                If Not BillingRateRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = BillingRateRet.SelectSingleNode("./TimeCreated").InnerText
                If Not BillingRateRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = BillingRateRet.SelectSingleNode("./TimeModified").InnerText
                If Not BillingRateRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = BillingRateRet.SelectSingleNode("./EditSequence").InnerText
                If Not BillingRateRet.SelectSingleNode("./Name") Is Nothing Then .Name = BillingRateRet.SelectSingleNode("./Name").InnerText
                If Not BillingRateRet.SelectSingleNode("./BillingRateType") Is Nothing Then .BillingRateType = BillingRateRet.SelectSingleNode("./BillingRateType").InnerText
                If Not BillingRateRet.SelectSingleNode("./FixedBillingRate") Is Nothing Then .FixedBillingRate = BillingRateRet.SelectSingleNode("./FixedBillingRate").InnerText

                'BillingRatePerItemRet
                Dim _xmlNodeRet As XmlNodeList = BillingRateRet.SelectNodes("./BillingRatePerItemRet")
                ' Each BillingRatePerItemRet child becomes an entry whose PARENT_IDKEY is the
                ' rate's ListID read above and whose SeqNum is its 1-based position, so the second
                ' entry under a rate gets SeqNum 2.
                Dim _BillingRatePerItemRet As BillingRatePerItemRet
                For _i = 0 To _xmlNodeRet.Count - 1
                    _BillingRatePerItemRet = New BillingRatePerItemRet
                    Dim _xNode As XmlNode = _xmlNodeRet.Item(_i)
                    With _BillingRatePerItemRet
                        ' ItemRef is a nested element, so its ListID and FullName are read through
                        ' two-level paths and stored flat on the entry.
                        If Not _xNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = _xNode.SelectSingleNode("./ItemRef/ListID").InnerText
                        If Not _xNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = _xNode.SelectSingleNode("./ItemRef/FullName").InnerText
                        If Not _xNode.SelectSingleNode("./CustomRate") Is Nothing Then .CustomRate = _xNode.SelectSingleNode("./CustomRate").InnerText
                        If Not _xNode.SelectSingleNode("./CustomRatePercent") Is Nothing Then .CustomRatePercent = _xNode.SelectSingleNode("./CustomRatePercent").InnerText
                        ' Depends on ListID having been read before this loop. A rate with no
                        ' ListID element gives its entries the property's default instead.
                        .PARENT_IDKEY = _BillingRateObject.ListID
                        .SeqNum = _i + 1
                    End With

                    _BillingRateObject.billingRatePerItemRetList.Add(_BillingRatePerItemRet)

                Next

            End With
            _billingRateList.Add(_BillingRateObject)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkBillingRateRet", ex.Message, "")
        End Try
    End Sub


End Class
