' Moves QuickBooks customer type records between QuickBooks and a local database table in both
' directions. Populate and RefreshFromQB send a query, parse each CustomerTypeRet in the XML reply
' into customerTypeList, and pass that list to SendResponseToDatabase. SendResponseToDatabase
' picks the Access, SQL Server, MySQL or Oracle writer, which updates a row when its ListID is
' found and inserts it otherwise. UpdateQB works the other way: it reads rows flagged for add or
' delete into customerTypeListToUpd and sends each one to QuickBooks, optionally rewriting the
' local row from the add reply. State is shared through globals filled by helper calls, so order
' matters: a request call fills gResponse, a status call fills gStatusCode and gStatusMessage, and
' only then is the reply parsed, while gCancel is checked between steps and before each record.
Imports System.IO
Imports System.Xml
Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data
Imports Oracle.ManagedDataAccess.Client

Public Class CustomerTypes

    ''' <summary>
    ''' Records parsed from the latest QuickBooks reply, which the writers walk one by one.
    ''' Populate, RefreshFromQB and a successful add with gRefreshDatabase each assign a new list
    ''' before parsing, so the list holds one reply's records at a time.
    ''' </summary>
    Public customerTypeList As List(Of CustomerType)
    ''' <summary>
    ''' Rows read from the database by UpdateQB: rows to add come first, then rows to delete.
    ''' UpdateQB replaces the list at the start of each call.
    ''' </summary>
    Public customerTypeListToUpd As List(Of CustomerType)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in delete append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' TableNameQB names the QuickBooks request and tags logs, errors and trace saves, while
    ''' TableNameDB goes to the database helpers. The SQL text in the four writers spells
    ''' customertype literally, so changing TableNameDB alone does not change what the writers
    ''' touch.
    ''' </summary>
    Public Const TableNameQB As String = "CustomerType"
    Public Const TableNameDB As String = "customertype"
    ''' <summary>
    ''' Passed with TableNameQB to each request helper so that it builds the customer type request.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CustomerType
    Public Const InsertAllows = True
    Public Const UpdateAllows = False
    Public Const DeleteAllows = True
    Public Const FullPopulate = True


    ''' <summary>
    ''' Progress text for the caller's display, raised at each major step and once per record
    ''' written.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Carries a running count and its total: gRecordSent over gtotalRecord while rows are written,
    ''' or gRecordAdded and gRecordDeleted over the counts taken from gTableList while QuickBooks is
    ''' updated.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when a step finds gCancel set; the method that raised it then returns or exits
    ''' without finishing its work.
    ''' </summary>
    Public Event CancelEvent()


    ''' <summary>
    ''' Both lists start empty, so callers can read them before any run.
    ''' </summary>
    Public Sub New()
        customerTypeList = New List(Of CustomerType)
        customerTypeListToUpd = New List(Of CustomerType)
    End Sub

    ''' <summary>
    ''' Full load: gets a record count, queries every record, optionally recreates or empties the
    ''' table, then writes each parsed record. Returns True only when a reply with status code "0"
    ''' was parsed and written without a cancel. A zero count, an empty reply, any other status
    ''' code, a missing connection, a cancel or an exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try

            glog.LogEntry(gInfo, "Populating CustomerType Table.", gMyName)
            RaiseEvent StatusEvent("Populating CustomerType Table.")
            ' Reset so that the RecordEvent counts of this run start from one.
            gRecordSent = 0
            customerTypeList = New List(Of CustomerType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Each cancel check raises CancelEvent before it returns, so the caller can tell a
            ' stop from a failure even though both return False.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Query record count
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            ' A count of "0" runs nothing in this block and drops through to the status message
            ' check at the end, so an empty table ends with a warning or error log and False.
            If gRetCount = "0" Then
            Else

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query. The reply is left in gResponse and, on failure, a message
                ' in gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)            'CustomerTypeQuery
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means the request itself failed, so nothing is parsed and the
                ' message is logged as an error.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CustomerType: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the reply's status attributes into gStatusCode and gStatusMessage. Any
                ' code other than "0" skips this block and goes to the message check after it.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then

                    'Save Trace file
                    TracePopulateSave(TableNameQB)

                    'Parse response
                    WalkCustomerTypeQueryRs(customerTypeList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the total the writers report through RecordEvent.
                    ' gRecordSent is reset again because the writers add one for each record they
                    ' try, whether or not its write succeeds.
                    gtotalRecord = customerTypeList.Count
                    gRecordSent = 0

                    'Send response and UserData to database
                    AppendStartQuery(TableNameDB)

                    ' The writers use the shared connection objects and do not open them, so the
                    ' connection must be open before the table is cleared or written.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating CustomerType Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' In delete append mode the table starts empty: it is recreated when
                    ' gCreateTablesFromScratch is set, otherwise its rows are deleted. Any other
                    ' gAppendData value keeps the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The connection was opened above, before the table was cleared. CreateTable is
                    ' given gConnectionString directly.

                    SendResponseToDatabase()

                    ' No CancelEvent is raised here because the writer raises it when it stops on
                    ' gCancel. After a cancel AppendEndQuery is not called, so the
                    ' AppendStartQuery bracket is left open.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If


            ' Reached after a zero count or a status code other than "0". QuickBooks' "no matching
            ' object" message is logged as a warning, because it means the table is empty or not
            ' available; any other message is logged as an error. Both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CustomerType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating CustomerType  Table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions from the request and status steps end the run here; the writers and
            ' parsers catch their own errors and do not rethrow them.
            glog.LogEntry(gError, "Error Populating CustomerType  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load: marks rows that QuickBooks reports as deleted, queries through
    ''' SendRequestToQB_RefreshOperation, and writes the reply with mRefreshing set. It does not
    ''' count records, open the database connection or clear the table, so the connection must
    ''' already be open. Returns True only when a reply with status code "0" was written without a
    ''' cancel.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try

            glog.LogEntry(gInfo, "Refreshing CustomerType Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing CustomerType Table.")
            ' Reset so that the progress counts of this refresh start from one.
            gRecordSent = 0
            customerTypeList = New List(Of CustomerType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Check deleted records in QB
            HandlesDeletedListFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty reply means the refresh request failed, so the run stops before any status
            ' is read.
            If gResponse = "" Then
                glog.LogEntry(gError, "CustomerType: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)
            ' Only code "0" leads to parsing and writing; every other code falls through to the
            ' message checks below.
            If gStatusCode = "0" Then

                'Save Trace file
                TraceRefreshSave(TableNameQB)

                'Parse response
                WalkCustomerTypeQueryRs(customerTypeList)


                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Same counters as in Populate: the writers report gRecordSent against
                ' gtotalRecord for each record.
                gtotalRecord = customerTypeList.Count
                gRecordSent = 0

                'Send response and UserData to database
                mRefreshing = True
                SendResponseToDatabase()
                ' SendResponseToDatabase catches its own exceptions, so control always reaches
                ' this reset, and later writes from AddRecords or Populate run with the flag
                ' False.
                mRefreshing = False

                ' As in Populate, the writer has already raised CancelEvent when it stopped.
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Both forms of the not-found message, with or without the table name in front, are
            ' logged as information that nothing has changed, not as errors. Every branch returns
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "CustomerType table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "CustomerType table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing CustomerType table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CustomerType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

    'This Sub checks for deleted records in QB and set the Operation field with value
    'delete in the local database table. ListDeleted query QBFC command has to be done before.
    Private Sub HandlesDeletedListFromQB()
        Try
            'ListDeleted query QBFC command
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' Reads the status of the ListDeleted reply; with any code other than "0" no local row
            ' is touched.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then

                'parse response
                WalkListDeletedRetQueryRs()

                ' SendEmailNotif starts False and is not reset between records, so its value can
                ' only change if DeleteListRecordFromDB takes it by reference. When it is True,
                ' the deleted record's details are logged under "ListDeleted".
                Dim SendEmailNotif As Boolean = False
                'set operation field with "delete" command
                For Each _tempListDeletedRet In gListDeletedRetList
                    ' Each ListID that QuickBooks lists as deleted is passed to
                    ' DeleteListRecordFromDB with this table's database name.
                    DeleteListRecordFromDB(TableNameDB, _tempListDeletedRet.ListID, SendEmailNotif)
                    If SendEmailNotif = True Then
                        glog.LogEntry(gInfo, _tempListDeletedRet.PrintData(), "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and recorded but not rethrown, so RefreshFromQB goes on to its own
            ' query.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB CustomerType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes local changes to QuickBooks. It collects rows flagged for adding and for deleting,
    ''' then sends each one separately, keeping each request and reply for the trace saved at the
    ''' end. A failure on one record is logged and the loop moves on, so True means the loop
    ''' finished, not that every record succeeded. False means a cancel or an error outside the
    ''' per-record handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. CustomerType table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. CustomerType table.")
            gRecordSent = 0

            ' Numbers the add requests. It goes up by one for each record in the list, whether
            ' delete or add, success or failure. Example: an add, a delete and another add get IDs
            ' 1, 2 and 3, and only 1 and 3 are sent in requests.
            Dim _requestID As Integer = 1
            ' Fresh lists for this run. DeleteRecords and AddRecords append one request entry and
            ' one reply entry, keyed by ListID, for each record they handle.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            customerTypeListToUpd = New List(Of CustomerType)

            ' Rows to add are read first and rows to delete second, so the loop below handles
            ' every add before any delete. Each reader is closed before the variable is reused for
            ' the next query.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' A Nothing reader adds no rows, and that part of the work list stays empty.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempCustomerTypes As New CustomerType
                    ' SetDataFromDB fills the record from the current row, including the Operation
                    ' value that the loop tests.
                    _tempCustomerTypes.SetDataFromDB(dataReaderObject)
                    customerTypeListToUpd.Add(_tempCustomerTypes)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempCustomerTypes As New CustomerType
                    _tempCustomerTypes.SetDataFromDB(dataReaderObject)
                    customerTypeListToUpd.Add(_tempCustomerTypes)
                End While
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            ' In a one-line If, every statement after Then runs only when gCancel is set, so both
            ' the event and the return happen together.
            If gCancel Then RaiseEvent CancelEvent() : Return False

            ' Progress totals come from the table entry for gCurrentTableNameDB, not from the
            ' number of rows just read.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            For Each _tempCustomerTypes In customerTypeListToUpd
                Try
                    ' gIDKEYUpdating is passed to NewError for this record's errors, and gUserData
                    ' is copied by AddRecords onto the record rebuilt from the add reply, so both
                    ' are set before either call.
                    gIDKEYUpdating = _tempCustomerTypes.ListID 'Setting to global for error function
                    gUserData = _tempCustomerTypes.UserData
                    ' Operation is matched exactly against "delete" and "add"; a row with any
                    ' other value only uses up a request ID.
                    If _tempCustomerTypes.Operation = "delete" Then
                        DeleteRecords(_tempCustomerTypes)
                    End If
                    If _tempCustomerTypes.Operation = "add" Then
                        AddRecords(_tempCustomerTypes, _requestID)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    ' The ID also advances on failure, so numbering stays one per record. Continue
                    ' For skips the cancel check for this record; the next record's own checks
                    ' still see gCancel.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks CustomerType table. ListID:" & _tempCustomerTypes.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Checked after each record, so a cancel stops the loop between records and the
                ' trace is not saved.
                If gCancel Then RaiseEvent CancelEvent() : Return False
            Next

            ' Reached only after the whole list has been processed; a cancel or an outer error
            ' returns before this.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' An exception while reading rows can leave the reader open, so it is closed before
            ' returning False.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks CustomerType table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one customer type in QuickBooks by ListID and, when gRefreshDatabase is set, also
    ''' removes its local row. On any other status code the local row stays, its ListID goes to
    ''' SetOperationFieldListID, and the error goes to NewError with gIDKEYUpdating.
    ''' </summary>
    Private Sub DeleteRecords(_tempCustomerType As CustomerType)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            ' A cancel here skips the request; UpdateQB's own check after the record then stops
            ' the loop.
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            'Delete Record on QuickBooks
            DeleteListRecordFromQB(_tempCustomerType.ListID, TableNameQB)
            ' The request and reply are recorded whatever the outcome. The reply entry joins
            ' gResponse and gResponseQBError, so either text reaches the trace.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                ' gRecordDeleted is reported against gRecordDeleteCount, the delete total UpdateQB
                ' took from gTableList.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCustomerType.ListID, gMyName)

                ' Without gRefreshDatabase, QuickBooks changes but the local row stays as it was.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempCustomerType.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCustomerType.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: CustomerType. Record: " & _tempCustomerType.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception is logged and recorded here and not rethrown, so UpdateQB's per-record
            ' catch does not see it and the loop continues.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. CustomerType table. ListID:" & _tempCustomerType.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one add request built from a database row. When gRefreshDatabase is set, it then
    ''' replaces the local row with the record QuickBooks returned, which carries the ListID and
    ''' other values QuickBooks filled in. A validation failure, a QuickBooks error or an exception
    ''' leaves the local row in place and is logged. A non-empty result from BuildXml_AddRq returns
    ''' with nothing logged or traced.
    ''' </summary>
    Private Sub AddRecords(_tempCustomerType As CustomerType, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then RaiseEvent CancelEvent() : Exit Sub

            Dim isItemValid As String = ""
            ' CheckBeforeSend_AddRq returns "" when the record can be sent, otherwise the text of
            ' the problem, which then becomes the reply entry in the trace.
            isItemValid = _tempCustomerType.CheckBeforeSend_AddRq()

            If isItemValid = "" Then
                'Add Record to QuickBooks
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result ends the add here, after the header was written and before
                ' anything is sent or recorded.
                If _tempCustomerType.BuildXml_AddRq() <> "" Then Exit Sub

                BuildXmlTableFooterAddRq(TableNameQB)

                'Send XML to Send 
                gResponse = gXmlBuilder.NewSendRequest()

                'Read the response received from QuickBooks.
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds QuickBooks' error text when there is one and the severity
                ' otherwise, until a refreshed row sets it to "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, gResponse & gResponseQBError))

                'Error when calling QuickBooks (blank gResponse). If statuscode=0, no error.                
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    ' gRecordAdded is reported against gRecordAddCount, the add total UpdateQB
                    ' took from gTableList.
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        'If gencode returns 0 since there is no QBERRORNUMBER. The item has been added to QB, now with
                        'the ListID, update the database to reflect the new field values from QB.
                        'LOGIC: Delete the item and add a new record from the response
                        Dim SendEmail As Boolean = False
                        ' A fresh list, so that the writer below sends only the record from this
                        ' reply.
                        customerTypeList = New List(Of CustomerType)
                        ' Parses the CustomerTypeAddRs element of the add reply instead of a query
                        ' reply.
                        WalkCustomerTypeQueryRs(customerTypeList, gResponse, True)
                        ' The customer type is in QuickBooks now; when the reply held no record, the row
                        ' kept under the local ListID is marked so that it is not added again.
                        If customerTypeList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                        ' The parser never reads UserData from the XML, so the value kept from the
                        ' database row is copied onto the new record before it is written.
                        customerTypeList.First.UserData = gUserData
                        ' The old row is removed before the reply record is written, so the
                        ' writer's ListID lookup, when it runs, cannot find that row, and the
                        ' record is stored under the ListID QuickBooks returned.
                        DeleteListRecordFromDB(TableNameDB, _tempCustomerType.ListID, SendEmail)
                        ' mRefreshing is False here, so whether the lookup runs depends on
                        ' gSupportUserDataField and gAppendData.
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' SetOperationFieldListID is applied to the row under the new ListID after
                        ' that row has been written.
                        SetOperationFieldListID(TableNameDB, customerTypeList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' The QuickBooks error is recorded under gIDKEYUpdating, and the local row
                    ' keeps its ListID and is passed to SetOperationFieldListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: CustomerType. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempCustomerType.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails validation is still recorded, with an empty request and the
                ' validation text as its reply, so the trace also lists records that were never
                ' sent.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomerType.ListID, isItemValid))
                glog.LogEntry(gError, "CustomerType table. ListID: " & _tempCustomerType.ListID & ". Error . " & isItemValid, gMyName)
                NewError(TableNameQB, "AddRecords", isItemValid, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions, including those from parsing or writing the refreshed row, are logged
            ' here and not rethrown to UpdateQB.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. CustomerType table. ListID:" & _tempCustomerType.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes customerTypeList with the writer for gDatabaseSchema.DbType. Each writer uses its own
    ''' shared connection object and counts into gRecordSent, gRowsUpdated and gRowsAdded.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' SQL Server and Azure share one writer. A DbType not listed here writes nothing.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access

                    'Access
                    AccessPopulate()

                Case Enumerations.DatabaseType.SQLServer

                    'SQL Server
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure

                    'SQL Server
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL

                    'MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle

                    'Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            ' Only errors outside a writer's per-record handling reach this catch; they end the
            ' write without rethrowing.
            glog.LogEntry(gError, "Error Sending CustomerType Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each record of customerTypeList to Access through oConnAccess, which must already be
    ''' open. For each record it may look up the ListID, then builds either an UPDATE or an INSERT
    ''' of the non-empty fields as parameterised SQL. A record that fails is logged with its SQL
    ''' text and skipped. A cancel raises CancelEvent and stops the whole write.
    ''' </summary>
    Private Sub AccessPopulate()

        Dim Sql As String = ""
        Dim SqlUpdate As String = ""
        Dim FldList As String = ""
        Dim ValList As String = ""
        ' Count is declared outside the loop and set only by the lookup. The loop itself does not
        ' change the three values tested before the lookup, so either each record is looked up or
        ' none is. When none is, Count stays 0 and each record is inserted.
        Dim Count As Object = 0
        For Each _tempCustomerType As CustomerType In customerTypeList
            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                ' Counted before the write, so a record that fails still moves the progress count.
                gRecordSent += 1
                SqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'New custom UserData field: 2.1.0.17 enabled Show UserData option
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup runs when UserData is supported, when gAppendData is empty, or
                    ' during a refresh.
                    Sql = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(Sql, oConnAccess)
                    ' A ListID of Nothing is sent as an empty string, so the parameter always has
                    ' a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                    Count = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' Count is an Object, so this comparison is late bound and accepts the numeric
                ' type the provider returned.
                If Count > 0 Then
                    'UPDATE
                    SqlUpdate = "UPDATE customertype Set "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If _tempCustomerType.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Convert.ToBoolean and Integer.Parse throw on
                            ' text they cannot read; the catch below then skips the whole record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            SqlUpdate &= "TimeCreated=@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            SqlUpdate &= ",TimeModified=@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            SqlUpdate &= ",EditSequence=@EditSequence"
                        End If
                        ' Empty fields are left out of the SET list, so an empty value in the
                        ' reply never clears a stored column.
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            SqlUpdate &= ",Name=@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            SqlUpdate &= ",FullName=@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            SqlUpdate &= ",IsActive=@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            SqlUpdate &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            SqlUpdate &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            SqlUpdate &= ",Sublevel=@Sublevel"
                        End If
                        ' LSData is always reset to "", which also keeps the SET list from ever
                        ' being empty.
                        .Parameters.AddWithValue("@LSData", "")
                        SqlUpdate &= ",LSData=@LSData"
                        SqlUpdate = SqlUpdate.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")
                        ' UserData is written only when it has a value, so records parsed from a
                        ' query reply, which carry none, keep the stored UserData.
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            SqlUpdate &= ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters by position, not by name, so each parameter is
                        ' added in the order its placeholder appears in the text, with ListID last
                        ' for the WHERE clause. Keep that order when adding a column.
                        .Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                        SqlUpdate &= " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT
                    FldList = ""
                    ValList = ""
                    SqlUpdate = "INSERT INTO customertype ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If _tempCustomerType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempCustomerType.ListID)
                            FldList &= "ListID" : ValList &= "@ListID"
                        End If
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            FldList &= ",TimeCreated" : ValList &= ",@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            FldList &= ",TimeModified" : ValList &= ",@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            FldList &= ",EditSequence" : ValList &= ",@EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            FldList &= ",Name" : ValList &= ",@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            FldList &= ",FullName" : ValList &= ",@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            FldList &= ",IsActive" : ValList &= ",@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            FldList &= ",ParentRef_ListID" : ValList &= ",@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            FldList &= ",ParentRef_FullName" : ValList &= ",@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            FldList &= ",Sublevel" : ValList &= ",@Sublevel"
                        End If
                        ' UserData is included only when set, as it is for the record rebuilt by
                        ' AddRecords. LSData is not part of the insert.
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            FldList &= ",UserData" : ValList &= ",@UserData"
                        End If
                        SqlUpdate &= FldList.TrimStart(","c) & " ) VALUES ( " & ValList.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandAccess is not local to this method, so it is disposed whether the lookup
                ' or the write failed. SqlUpdate is still "" in the log when the lookup failed.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempCustomerType.ListID & ". " & SqlUpdate & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same record-by-record logic as AccessPopulate, through SqlCommand on oConnSQL, which must
    ''' already be open. It serves both SQL Server and Azure.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim Sql As String = ""
        Dim SqlUpdate As String = ""
        Dim FldList As String = ""
        Dim ValList As String = ""
        Dim Count As Object = 0
        For Each _tempCustomerType As CustomerType In customerTypeList
            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                SqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)


                'New custom UserData field: 2.1.0.17 enabled Show UserData option
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Sql = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(Sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                    Count = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                ' Late-bound test of the COUNT(*) result; when no lookup ran, Count keeps its
                ' initial 0 and the record is inserted.
                If Count > 0 Then
                    'UPDATE
                    SqlUpdate = "UPDATE customertype Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            SqlUpdate &= "TimeCreated=@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            SqlUpdate &= ",TimeModified=@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            SqlUpdate &= ",EditSequence=@EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            SqlUpdate &= ",Name=@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            SqlUpdate &= ",FullName=@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            SqlUpdate &= ",IsActive=@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            SqlUpdate &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            SqlUpdate &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            SqlUpdate &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SqlUpdate &= ",LSData=@LSData"
                        SqlUpdate = SqlUpdate.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            SqlUpdate &= ",UserData=@UserData"
                        End If
                        ' SqlClient binds by name, yet the order is kept the same as in the other
                        ' writers, which keeps them easy to compare.
                        .Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                        SqlUpdate &= " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT
                    FldList = ""
                    ValList = ""
                    SqlUpdate = "INSERT INTO customertype ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tempCustomerType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempCustomerType.ListID)
                            FldList &= "ListID" : ValList &= "@ListID"
                        End If
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            FldList &= ",TimeCreated" : ValList &= ",@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            FldList &= ",TimeModified" : ValList &= ",@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            FldList &= ",EditSequence" : ValList &= ",@EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            FldList &= ",Name" : ValList &= ",@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            FldList &= ",FullName" : ValList &= ",@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            FldList &= ",IsActive" : ValList &= ",@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            FldList &= ",ParentRef_ListID" : ValList &= ",@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            FldList &= ",ParentRef_FullName" : ValList &= ",@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            FldList &= ",Sublevel" : ValList &= ",@Sublevel"
                        End If
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            FldList &= ",UserData" : ValList &= ",@UserData"
                        End If
                        ' TrimStart removes the leading comma left when ListID is empty, as in the
                        ' Access writer.
                        SqlUpdate &= FldList.TrimStart(","c) & " ) VALUES ( " & ValList.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandSQL is not local to this method and is disposed on any failure; the
                ' record is skipped and the loop goes on.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempCustomerType.ListID & ". " & SqlUpdate & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same logic as AccessPopulate, through MySqlCommand on oConnMySQL, which must already be
    ''' open. The @ names are the MySQL provider's parameter markers.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim Sql As String = ""
        Dim SqlUpdate As String = ""
        Dim FldList As String = ""
        Dim ValList As String = ""
        Dim Count As Object = 0
        For Each _tempCustomerType As CustomerType In customerTypeList
            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                SqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'New custom UserData field: 2.1.0.17 enabled Show UserData option
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Sql = "SELECT COUNT(*) FROM customertype WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(Sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                    Count = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If Count > 0 Then
                    'UPDATE
                    SqlUpdate = "UPDATE customertype Set "
                    commandMySQL = New MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            SqlUpdate &= "TimeCreated=@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            SqlUpdate &= ",TimeModified=@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            SqlUpdate &= ",EditSequence=@EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            SqlUpdate &= ",Name=@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            SqlUpdate &= ",FullName=@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            SqlUpdate &= ",IsActive=@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            SqlUpdate &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            SqlUpdate &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            SqlUpdate &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SqlUpdate &= ",LSData=@LSData"
                        SqlUpdate = SqlUpdate.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            SqlUpdate &= ",UserData=@UserData"
                        End If
                        ' ListID is added last to match the WHERE clause at the end of the text.
                        .Parameters.AddWithValue("@ListID", If(_tempCustomerType.ListID, ""))
                        SqlUpdate &= " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT
                    FldList = ""
                    ValList = ""
                    SqlUpdate = "INSERT INTO customertype ( "
                    commandMySQL = New MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempCustomerType.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempCustomerType.ListID)
                            FldList &= "ListID" : ValList &= "@ListID"
                        End If
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated))
                            FldList &= ",TimeCreated" : ValList &= ",@TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified))
                            FldList &= ",TimeModified" : ValList &= ",@TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCustomerType.EditSequence)
                            FldList &= ",EditSequence" : ValList &= ",@EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempCustomerType.Name)
                            FldList &= ",Name" : ValList &= ",@Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", _tempCustomerType.FullName)
                            FldList &= ",FullName" : ValList &= ",@FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempCustomerType.IsActive))
                            FldList &= ",IsActive" : ValList &= ",@IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", _tempCustomerType.ParentRef_ListID)
                            FldList &= ",ParentRef_ListID" : ValList &= ",@ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", _tempCustomerType.ParentRef_FullName)
                            FldList &= ",ParentRef_FullName" : ValList &= ",@ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(_tempCustomerType.Sublevel))
                            FldList &= ",Sublevel" : ValList &= ",@Sublevel"
                        End If
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCustomerType.UserData)
                            FldList &= ",UserData" : ValList &= ",@UserData"
                        End If
                        SqlUpdate &= FldList.TrimStart(","c) & " ) VALUES ( " & ValList.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandMySQL is not local to this method and is disposed on any failure; the
                ' record is skipped and the log shows the SQL built so far.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempCustomerType.ListID & ". " & SqlUpdate & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Same logic as AccessPopulate, through OracleCommand on oConnOracle with :name placeholders.
    ''' Unlike the other writers, IsActive and Sublevel are bound as the text received, without
    ''' conversion to Boolean or Integer.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim Sql As String = ""
        Dim SqlUpdate As String = ""
        Dim FldList As String = ""
        Dim ValList As String = ""
        Dim Count As Object = 0
        For Each _tempCustomerType As CustomerType In customerTypeList
            Try

                If gCancel Then RaiseEvent CancelEvent() : Exit Sub

                gRecordSent += 1
                SqlUpdate = ""
                RaiseEvent StatusEvent("Sending to database: CustomerType")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'New custom UserData field: 2.1.0.17 enabled Show UserData option
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    Sql = "SELECT COUNT(*) FROM customertype WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(Sql, oConnOracle)
                    ' OracleCommand binds by position unless BindByName is set, and this code does
                    ' not set it, so here too parameters must be added in placeholder order.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_tempCustomerType.ListID, "")))
                    Count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If Count > 0 Then
                    'UPDATE
                    SqlUpdate = "UPDATE customertype Set "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated)))
                            SqlUpdate &= "TimeCreated=:TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified)))
                            SqlUpdate &= ",TimeModified=:TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempCustomerType.EditSequence))
                            SqlUpdate &= ",EditSequence=:EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempCustomerType.Name))
                            SqlUpdate &= ",Name=:Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", _tempCustomerType.FullName))
                            SqlUpdate &= ",FullName=:FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            ' IsActive is passed as text here, so what the column receives depends
                            ' on Oracle converting it.
                            .Parameters.Add(New OracleParameter("IsActive", _tempCustomerType.IsActive))
                            SqlUpdate &= ",IsActive=:IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", _tempCustomerType.ParentRef_ListID))
                            SqlUpdate &= ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", _tempCustomerType.ParentRef_FullName))
                            SqlUpdate &= ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter("Sublevel", _tempCustomerType.Sublevel))
                            SqlUpdate &= ",Sublevel=:Sublevel"
                        End If
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        SqlUpdate &= ",LSData=:LSData"
                        SqlUpdate = SqlUpdate.Replace("UPDATE customertype Set ,", "UPDATE customertype Set ")
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempCustomerType.UserData))
                            SqlUpdate &= ",UserData=:UserData"
                        End If
                        .Parameters.Add(New OracleParameter("ListID", If(_tempCustomerType.ListID, "")))
                        SqlUpdate &= " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT
                    FldList = ""
                    ValList = ""
                    SqlUpdate = "INSERT INTO customertype ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempCustomerType.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", _tempCustomerType.ListID))
                            FldList &= "ListID" : ValList &= ":ListID"
                        End If
                        If _tempCustomerType.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempCustomerType.TimeCreated)))
                            FldList &= ",TimeCreated" : ValList &= ",:TimeCreated"
                        End If
                        If _tempCustomerType.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempCustomerType.TimeModified)))
                            FldList &= ",TimeModified" : ValList &= ",:TimeModified"
                        End If
                        If _tempCustomerType.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempCustomerType.EditSequence))
                            FldList &= ",EditSequence" : ValList &= ",:EditSequence"
                        End If
                        If _tempCustomerType.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempCustomerType.Name))
                            FldList &= ",Name" : ValList &= ",:Name"
                        End If
                        If _tempCustomerType.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", _tempCustomerType.FullName))
                            FldList &= ",FullName" : ValList &= ",:FullName"
                        End If
                        If _tempCustomerType.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", _tempCustomerType.IsActive))
                            FldList &= ",IsActive" : ValList &= ",:IsActive"
                        End If
                        If _tempCustomerType.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", _tempCustomerType.ParentRef_ListID))
                            FldList &= ",ParentRef_ListID" : ValList &= ",:ParentRef_ListID"
                        End If
                        If _tempCustomerType.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", _tempCustomerType.ParentRef_FullName))
                            FldList &= ",ParentRef_FullName" : ValList &= ",:ParentRef_FullName"
                        End If
                        If _tempCustomerType.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter("Sublevel", _tempCustomerType.Sublevel))
                            FldList &= ",Sublevel" : ValList &= ",:Sublevel"
                        End If
                        If _tempCustomerType.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempCustomerType.UserData))
                            FldList &= ",UserData" : ValList &= ",:UserData"
                        End If
                        ' TrimStart removes the leading comma when ListID is empty, leaving a
                        ' valid column list and value list.
                        SqlUpdate &= FldList.TrimStart(","c) & " ) VALUES ( " & ValList.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SqlUpdate
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandOracle is not local to this method and is disposed on any failure; the
                ' loop then moves on to the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & _tempCustomerType.ListID & ". " & SqlUpdate & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a reply into _customerTypeList: _Response when it is not empty, otherwise gResponse.
    ''' It looks for CustomerTypeAddRs when _AddRs is set and CustomerTypeQueryRs otherwise. The
    ''' status test uses gStatusCode from the last status read, not the attributes of this reply.
    ''' Parse errors are logged, and records added before the error stay in the list.
    ''' </summary>
    Private Sub WalkCustomerTypeQueryRs(ByVal _customerTypeList As List(Of CustomerType), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try

            '******************************************************************
            'Top of the XML response file: 
            '<?xml version="1.0" ?>
            '<QBXML>
            '    <QBXMLMsgsRs>
            '        <CustomerTypeQueryRs requestID="6" statusCode="0" statusSeverity="Info" statusMessage="Status OK">
            '            <CustomerTypeRet>
            '******************************************************************
            '******************************************************************
            'Node of the XML response tree: 
            '+QBXML
            '+-QBXMLMsgsRs
            '  +-CustomerTypeQueryRs
            '    +-CustomerTypeRet
            '******************************************************************

            Dim oRespDoc As New XmlDocument
            ' AddRecords passes its reply explicitly with _AddRs; the query callers pass nothing
            ' and gResponse is used.
            If _Response <> "" Then
                oRespDoc.LoadXml(_Response) 'Load Response file
            Else
                oRespDoc.LoadXml(gResponse) 'Load Response file
            End If

            Dim oCustomerTypeRetNodeList As XmlNodeList
            If _AddRs Then
                oCustomerTypeRetNodeList = oRespDoc.GetElementsByTagName("CustomerTypeAddRs") 'Get CustomerTypeAddRs Node
            Else
                oCustomerTypeRetNodeList = oRespDoc.GetElementsByTagName("CustomerTypeQueryRs") 'Get CustomerTypeQueryRs Node
            End If

            ' With no matching element the list is left unchanged; the writers then have nothing
            ' to send, and AddRecords sees a count of 0.
            If oCustomerTypeRetNodeList.Count > 0 Then

                ' gResponseNode is a shared global and keeps pointing at this reply's first
                ' matching element after the call.
                gResponseNode = oCustomerTypeRetNodeList.Item(0) '<CustomerTypeQueryRs requestID="6" statusCode="0" statusSeverity="Info" statusMessage="Status OK">

                ' A negative gStatusCode skips parsing; zero and any positive code parse. A
                ' non-numeric code throws and is caught below.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    Dim oCustomerTypeRNodeList As XmlNodeList
                    ' The path starts with //, so it searches the whole document instead of only
                    ' below gResponseNode, and every CustomerTypeRet in the reply is collected,
                    ' whichever response element contains it.
                    oCustomerTypeRNodeList = gResponseNode.SelectNodes("//CustomerTypeRet") '<CustomerTypeRet>
                    For j = 0 To oCustomerTypeRNodeList.Count - 1
                        Dim oCustomerTypeRNode As XmlNode = oCustomerTypeRNodeList.Item(j) 'Get item(j) from the CustomerTypeRet node list.
                        WalkCustomerTypeRet(oCustomerTypeRNode, _customerTypeList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing CustomerType Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerTypeQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the child elements of one CustomerTypeRet into a new CustomerType and appends it to
    ''' the list. Each value is read only when its element exists, so a missing element leaves that
    ''' property as CustomerType sets it up. ParentRef values are read only when a ParentRef element
    ''' is present, and UserData is never read here.
    ''' </summary>
    Private Sub WalkCustomerTypeRet(ByVal CustomerTypeRet As XmlNode, ByVal _customerTypeList As List(Of CustomerType))
        Try

            'case this is this is null due to an error do nothing.
            If CustomerTypeRet Is Nothing Then Exit Sub

            Dim _CustomerType As New CustomerType

            With _CustomerType
                ' InnerText is stored as text; conversion to date, boolean or integer happens
                ' later in the writers.
                If CustomerTypeRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = CustomerTypeRet.SelectSingleNode("./ListID").InnerText
                If CustomerTypeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = CustomerTypeRet.SelectSingleNode("./TimeCreated").InnerText
                If CustomerTypeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = CustomerTypeRet.SelectSingleNode("./TimeModified").InnerText
                If CustomerTypeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CustomerTypeRet.SelectSingleNode("./EditSequence").InnerText
                If CustomerTypeRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = CustomerTypeRet.SelectSingleNode("./Name").InnerText
                If CustomerTypeRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = CustomerTypeRet.SelectSingleNode("./FullName").InnerText
                If CustomerTypeRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = CustomerTypeRet.SelectSingleNode("./IsActive").InnerText
                If CustomerTypeRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If CustomerTypeRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = CustomerTypeRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If CustomerTypeRet.SelectSingleNode("./ParentRef/FullName ") IsNot Nothing Then .ParentRef_FullName = CustomerTypeRet.SelectSingleNode("./ParentRef/FullName ").InnerText
                End If
                If CustomerTypeRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = CustomerTypeRet.SelectSingleNode("./Sublevel").InnerText

            End With

            ' The record is appended only after every field has been read, so an exception above
            ' drops it, and the caller goes on with the next node.
            _customerTypeList.Add(_CustomerType)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkCustomerTypeRet", ex.Message)
        End Try
    End Sub


End Class
