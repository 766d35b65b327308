' Keeps a database table of QuickBooks shipping methods in step with QuickBooks, in three
' directions. Populate loads every record, RefreshFromQB removes deleted ListIDs and writes
' changed records, and UpdateQB sends rows marked add or delete in the database back to
' QuickBooks. Each path sends a request through shared global helpers and reads the reply from
' gResponse and the status globals. WalkShipMethodQueryRs then parses the ShipMethodRet elements
' into shipMethodList, and SendResponseToDatabase hands that list to the writer for the configured
' database type. Progress and cancellation go through StatusEvent, RecordEvent and CancelEvent,
' with gCancel checked between steps and for each row.
Imports Enumerations
Imports SDKDatabase

''' <summary>
''' Request, response, status and connection state live in globals shared with the rest of the
''' program, so each method here reads whatever the previous helper call left in them. That makes
''' the order of calls inside each method significant.
''' </summary>
Public Class ShipMethods

#Region "Properties"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Name passed to the QuickBooks request builders, the reply parsers and the NewError entries.
    ''' </summary>
    Public Const TableNameQB As String = "ShipMethod"
    ''' <summary>
    ''' Passed to the database helpers. The SQL text in the four writers hard-codes shipmethod
    ''' instead of using this constant, so changing the constant does not change the table those
    ''' statements touch.
    ''' </summary>
    Public Const TableNameDB As String = "shipmethod"
    Public Const EnumTableName As qbTableName = qbTableName.ShipMethod
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' UpdateQB acts only on rows whose Operation is add or delete, so no modify request is built
    ''' in this class.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Shared buffer. WalkShipMethodQueryRs appends parsed records to it and the four database
    ''' writers iterate over it, so it must be filled before SendResponseToDatabase runs. Populate,
    ''' RefreshFromQB and AddRecords each replace it with a new list first, so records from an
    ''' earlier run are not written again.
    ''' </summary>
    Public shipMethodList As New List(Of ShipMethod)
    ''' <summary>
    ''' Rows read from the database for UpdateQB, with the rows to add first and the rows to delete
    ''' after them.
    ''' </summary>
    Public shipMethodListToUpd As New List(Of ShipMethod)

#End Region

#Region "Populate"
    ''' <summary>
    ''' Full load. It asks QuickBooks for a record count, then for all records, parses them, opens
    ''' the database and writes them between AppendStartQuery and AppendEndQuery. It returns True
    ''' only when the status code is 0 and the write ends without a cancel. A zero count or any
    ''' other status falls through to the message checks at the end and returns False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ShipMethod Table.", gMyName)
            RaiseEvent StatusEvent("Populating ShipMethod Table.")

            gRecordSent = 0
            'initialize list
            shipMethodList = New List(Of ShipMethod)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' Cancel is checked before each remote call and again before writing, so a cancel
            ' stops the run at the next boundary with CancelEvent and False.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'get ShipMethods count from QuickBooks

            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            'ShipMethod
            If gRetCount = "0" Then
            Else

                ' Reached only when the count query did not return "0". With a zero count nothing
                ' is requested, and the status message decides between a warning and an error
                ' further down.
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The reply lands in gResponse. An empty gResponse means there is no text to
                ' parse, so the failure is logged with whatever gStatusMessage holds.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Loads the status code, severity and message of the reply into globals; this must
                ' run before the gStatusCode test that follows.
                GetAttributes(TableNameQB)

                ' Status 0 is the only path that writes; any other code skips the database
                ' entirely.
                If gStatusCode = "0" Then
                    'trace save popul
                    TracePopulateSave(TableNameQB)
                    'walk ShipMethod response
                    WalkShipMethodQueryRs(shipMethodList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the denominator for RecordEvent, so it is set from the
                    ' parsed list before any row is written. For example, 12 parsed records report
                    ' progress from 1 of 12 to 12 of 12.
                    gtotalRecord = shipMethodList.Count
                    gRecordSent = 0

                    'open database connection
                    If OpenDatabaseConnection() = False Then
                        ' Without a connection nothing is written, and CancelEvent is raised as
                        ' well as the error being logged.
                        glog.LogEntry(gError, "Error Populating ShipMethod Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' AppendStartQuery and AppendEndQuery bracket the write. The cancel return
                    ' after SendResponseToDatabase leaves without calling AppendEndQuery.
                    AppendStartQuery(TableNameDB)
                    'delete records from table if gAppendData = "del"

                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' When gAppendData is "del", the table is either rebuilt (when tables are
                        ' created from scratch) or emptied, so the writers start from no rows.
                        ' With other gAppendData values, existing rows are kept.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' Writes every parsed record through the writer for the configured database
                    ' type. Errors on a single row are logged inside the writer and do not stop
                    ' the loop.
                    SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If

                    AppendEndQuery(TableNameDB)

                    Return True

                End If

            End If
            ' This exact message text is treated as an empty or unsupported table and logged as a
            ' warning; any other message is logged as an error. Both cases return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ShipMethod is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False

            Else
                glog.LogEntry(gError, "Error Populating ShipMethod Table. " & gStatusMessage, gMyName)
                Return False

            End If

        Catch ex As Exception
            ' An exception from any helper ends the run with False after logging. Unlike
            ' RefreshFromQB, no NewError entry is made here.
            glog.LogEntry(gError, "Error Populating ShipMethod Table. " & ex.Message, gMyName)
            Return False
        End Try

    End Function


#End Region

#Region "Refresh from QuickBooks"

    ''' <summary>
    ''' Incremental load. It first removes database rows whose ListIDs QuickBooks reports as
    ''' deleted, then queries for changed records and writes them with mRefreshing set, so each
    ''' record is matched by ListID and then updated or inserted. Unlike Populate, this method does
    ''' not open the connection, does not call AppendStartQuery or AppendEndQuery, and never empties
    ''' the table.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ShipMethod Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ShipMethod Table.")

            gRecordSent = 0
            'initialize list
            shipMethodList = New List(Of ShipMethod)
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

            ' Deleted entries are handled before the change query, so a ListID removed in
            ' QuickBooks is gone from the table before changed rows are written. Errors in that
            ' step are caught inside it and do not stop the refresh.
            HandlesDeletedListFromQB()

            ' Sends the refresh form of the query for this table. A no-match result is logged
            ' further down as "nothing changed", not as an error.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Same empty-reply handling as in Populate: the status message is logged and the
            ' refresh returns False.
            If gResponse = "" Then
                glog.LogEntry(gError, "ShipMethod: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Status 0 writes the changed records. The two no-match messages are informational and
            ' return False, and any other status is logged as an error.
            If gStatusCode = "0" Then
                'trace save refresh
                TraceRefreshSave(TableNameQB)
                'walk ShipMethod response
                WalkShipMethodQueryRs(shipMethodList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = shipMethodList.Count
                gRecordSent = 0

                ' Forces the ListID count lookup in each writer even in append mode. A changed
                ' record then updates its existing row instead of adding a second row with the
                ' same ListID.
                mRefreshing = True
                SendResponseToDatabase()
                ' SendResponseToDatabase catches its own exceptions, so this line is reached and
                ' the flag does not stay set into a later Populate or AddRecords write.
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                ' The refresh query matched nothing, which is logged as information that nothing
                ' changed; the method still returns False, although nothing failed.
                glog.LogEntry(gInfo, "ShipMethod table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False

            ElseIf gStatusMessage = "ShipMethod table. A query request did not find a matching object in QuickBooks" Then
                ' A second form of the no-match text, prefixed with the table name, is also logged
                ' only as information.
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False

            Else
                glog.LogEntry(gError, "Error Refreshing ShipMethod table. " & gStatusMessage, gMyName)
                Return False

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ShipMethod table. " & ex.Message, gMyName)
            ' Unlike Populate, an exception here is also recorded through NewError, together with
            ' the table name.
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Asks QuickBooks for the deleted list entries of this table type, parses them into
    ''' gListDeletedRetList, and deletes each of those ListIDs from the database table. A non-zero
    ''' status does nothing. Exceptions are logged and recorded but not rethrown, so RefreshFromQB
    ''' carries on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            GetAttributesListDeleted()

            If gStatusCode = "0" Then
                'walk ListDeleted response
                WalkListDeletedRetQueryRs()
                Dim ReturnValue As Boolean = False

                For Each lld As ListDeletedRet In gListDeletedRetList
                    ' The deleted entry's data is logged under the ListDeleted source only when
                    ' ReturnValue is True after this call.
                    DeleteListRecordFromDB(TableNameDB, lld.ListID, ReturnValue)
                    If ReturnValue = True Then
                        glog.LogEntry(gInfo, lld.PrintData, "ListDeleted")
                    End If
                Next
            Else
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ShipMethod table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Update To QuickBooks"

    ''' <summary>
    ''' Sends database changes to QuickBooks. It reads the rows marked for adding and for deleting
    ''' into shipMethodListToUpd, then sends one request per row. The request and response XML pairs
    ''' collected in gRequestXmlList and gResponseXmlList are saved by TraceUpdateSave at the end.
    ''' It returns True when the loop finishes even if individual rows failed; those failures are
    ''' logged and recorded through NewError.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ShipMethod table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ShipMethod table.")

            gRecordSent = 0

            ' RequestID starts at 1 and grows by one for every row, including failed rows and rows
            ' whose Operation is neither add nor delete. For example, the third row is sent as
            ' request 3 whatever happened to the first two.
            Dim RequestID As Int32 = 1
            ' Both trace lists are recreated so the saved trace holds only this run's requests and
            ' responses, each keyed by ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            shipMethodListToUpd = New List(Of ShipMethod)

            'INSERT RECORDS TO UPDATE FROM DATABASE
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' A Nothing reader means there are no add rows to read. Otherwise each row becomes a
            ' ShipMethod through SetDataFromDB, and the reader is closed before dataReaderObject
            ' is reused for the delete query.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempShipMethod As New ShipMethod
                    _tempShipMethod.SetDataFromDB(dataReaderObject)
                    shipMethodListToUpd.Add(_tempShipMethod)
                End While
                dataReaderObject.Close()
            End If

            'INSERT RECORDS TO DELETE FROM DATABASE
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            ' Delete rows are appended after the add rows, so every add in this run is sent before
            ' any delete.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim _tempShipMethod As New ShipMethod
                    _tempShipMethod.SetDataFromDB(dataReaderObject)
                    shipMethodListToUpd.Add(_tempShipMethod)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The totals used for RecordEvent progress come from the table entry for
            ' gCurrentTableNameDB, not from the count of the list just read.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            ' Each row is handled in its own Try, so an exception on one row does not stop the
            ' others.
            For Each _tempShipMethod As ShipMethod In shipMethodListToUpd
                Try
                    ' DeleteRecords and AddRecords read these globals rather than parameters.
                    ' gIDKEYUpdating is the key for NewError entries, and gUserData is the
                    ' UserData value carried into a refreshed row.
                    gIDKEYUpdating = _tempShipMethod.ListID
                    gUserData = _tempShipMethod.UserData

                    'DELETE ShipMethod on QB
                    If _tempShipMethod.Operation = "delete" Then
                        DeleteRecords(_tempShipMethod)
                    End If
                    'ADD ShipMethod on QB
                    If _tempShipMethod.Operation = "add" Then
                        AddRecords(_tempShipMethod, RequestID)
                    End If
                    RequestID += 1
                Catch ex As Exception
                    ' An exception on one row still advances RequestID, logs the ListID and moves
                    ' on to the next row.
                    RequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Cancel is checked after each row, so the current row's request completes first.
                ' A cancelled run returns before TraceUpdateSave.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            'trace update save
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks ShipMethod table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends a delete for the row's ListID and records the request and response XML under that
    ''' ListID. On status 0 it counts the delete and, when gRefreshDatabase is set, removes the row
    ''' from the database. On any other status it logs the error and marks the row through
    ''' SetOperationFieldListID.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempShipMethod As ShipMethod)
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The outcome of this call is read afterwards from gStatusCode, gResponse and
            ' gResponseQBError.
            DeleteListRecordFromQB(_tempShipMethod.ListID, TableNameQB)

            ' The request text is read back from gXmlBuilder, and the response is the reply
            ' followed by any QuickBooks error text, so a failed delete still leaves a trace
            ' entry.
            gRequestXmlList.Add(Tuple.Create(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempShipMethod.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' gRecordDeleted is a global counter that is not reset in this class. Together
                ' with gRecordDeleteCount it forms the progress pair, for example 3 of 5.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempShipMethod.ListID, gMyName)

                ' gRefreshDatabase decides whether the database follows the QuickBooks change.
                ' Without it only QuickBooks changes, and the row stays in the table.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempShipMethod.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempShipMethod.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ShipMethod. " & "Record: " & _tempShipMethod.ListID & ". " & gStatusMessage, gMyName)
                'Update TimeModified to avoid delete it on next refresh to QB
                SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the row, builds and sends one add request with the given request ID, and reads the
    ''' result into the status globals. On success with gRefreshDatabase set, the row stored under
    ''' its local ListID is replaced by the record QuickBooks returned, so the table then holds the
    ''' QuickBooks ListID. A validation failure records an empty request and the error text as the
    ''' response.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempShipMethod As ShipMethod, ByVal _requestID As Int32)

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim ErrorString As String = ""

            ' CheckBeforeSend_AddRq returns an empty string when the row can be sent. Any other
            ' text is the reason it cannot be sent, handled in the Else branch.
            ErrorString = _tempShipMethod.CheckBeforeSend_AddRq

            If ErrorString = "" Then
                'send all lists at once
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'check for xml errors.
                'send parameter and add result to xml
                If _tempShipMethod.BuildXml_AddRq <> "" Then Exit Sub

                ' The footer closes the request after BuildXml_AddRq has written the row's fields.
                ' A non-empty result from BuildXml_AddRq ends the method before this point, so
                ' nothing is sent and no trace entry is added for that row.
                BuildXmlTableFooterAddRq(TableNameQB)

                ' The reply from NewSendRequest replaces gResponse, which every later step reads,
                ' including the parse of the added record.
                gResponse = gXmlBuilder.NewSendRequest()

                'GET OPERATION RESULT
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the severity. It becomes Added once the database row has been replaced.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempShipMethod.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempShipMethod.ListID, gResponse & gResponseQBError))

                ' Any severity other than Error, together with a non-empty reply, counts as added,
                ' so a warning still takes the success path.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        'DELETE THIS RECORD FROM DB
                        Dim ReturnValue As Boolean = False

                        'Parse Query Response and feed it to the database
                        shipMethodList = New List(Of ShipMethod)
                        ' The add reply is parsed with the AddRs tag into a fresh list, so
                        ' shipMethodList holds only the returned record and SendResponseToDatabase
                        ' writes just that one row.
                        WalkShipMethodQueryRs(shipMethodList, gResponse, True)
                        ' UserData is not in the response, so the value captured in UpdateQB is
                        ' carried over to the new row. First throws on an empty list, and the
                        ' outer catch logs it.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If shipMethodList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                        shipMethodList.First.UserData = gUserData
                        ' The row kept under the local ListID is deleted before the new row is
                        ' written, so the table does not hold the same record under two IDs.
                        DeleteListRecordFromDB(TableNameDB, _tempShipMethod.ListID, ReturnValue)
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        ' The new row is marked by its QuickBooks ListID only after it has been
                        ' written, so the marking can find it.
                        SetOperationFieldListID(TableNameDB, shipMethodList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    ' A severity of Error or an empty reply is a failure. NewError takes its key
                    ' from the gIDKEYUpdating value set in UpdateQB.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ShipMethod. " & gStatusMessage, gMyName)
                    'Update TimeModified to don't add it again
                    SetOperationFieldListID(TableNameDB, _tempShipMethod.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' The row never reached QuickBooks, so the trace gets an empty request and the
                ' validation text as its response. The row's Operation field is not changed here.
                gRequestXmlList.Add(Tuple.Create(_tempShipMethod.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempShipMethod.ListID, ErrorString))
                glog.LogEntry(gError, "ShipMethod table. ListID: " & _tempShipMethod.ListID & ". Error . " & ErrorString, gMyName)
                NewError(TableNameQB, "AddRecords", ErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ShipMethod table. ListID:" & _tempShipMethod.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "Send Query Response to database"
    ''' <summary>
    ''' SQL Server and SQL Server Express share one writer, and any other DbType writes nothing. An
    ''' exception here is logged and passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try

            ' Azure uses the same SQL Server writer as SQLServer. Any DbType without a Case here
            ' writes nothing.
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
            glog.LogEntry(gError, "Error Sending ShipMethod Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each record in shipMethodList to Access through OleDb. A ListID count decides between
    ''' UPDATE and INSERT, and only non-empty fields become columns or SET items. Each row has its
    ''' own Try, so a failing row is logged with its SQL text and the loop goes on. A cancel ends
    ''' the loop at the next row.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim strValues As String = ""
        Dim strColumns As String = ""
        ' RecordCount is declared once, outside the loop. When the count query is skipped (append
        ' mode, no user data field, not refreshing), it keeps its starting 0 and that row is
        ' inserted without a lookup.
        Dim RecordCount As Object = 0

        For Each _tmpShipMethod As ShipMethod In shipMethodList

            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent is incremented before the write, so RecordEvent counts rows
                ' attempted, including rows that then fail.
                gRecordSent += 1
                strInsert = ""

                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Count records inside Database
                'INSERT OR UPDATE RECORDS
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSelect = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(strSelect, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                    RecordCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                ' RecordCount is an Object returned by ExecuteScalar, so this comparison with 0 is
                ' resolved at run time.
                If RecordCount > 0 Then
                    'UPDATE RECORD
                    strInsert = "UPDATE shipmethod" & " Set "
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strInsert = strInsert & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strInsert = strInsert & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strInsert = strInsert & ",EditSequence=@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strInsert = strInsert & ",Name=@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strInsert = strInsert & ",IsActive=@IsActive"
                        End If
                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is set to an empty string on every update. This also means SET
                        ' has at least one item even when every other field is empty.
                        strInsert = strInsert & ",LSData=@LSData"
                        ' The Replace runs after LSData has been added. UserData is appended after
                        ' it, so it always follows an existing item and keeps its comma.
                        strInsert = strInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strInsert = strInsert & ",UserData=@UserData"
                        End If

                        ' OleDb binds parameters by position, not by name, so @ListID is added
                        ' last to match the WHERE clause at the end of the text. The If turns a
                        ' Nothing ListID into an empty string.
                        .Parameters.AddWithValue("@ListID", If(_tmpShipMethod.ListID, ""))
                        strInsert = strInsert & " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With

                    ' gRowsUpdated and gRowsAdded are global totals, counted only after the
                    ' statement runs without an exception.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT RECORD
                    strColumns = ""
                    strValues = ""
                    strInsert = "INSERT INTO shipmethod" & " ( "
                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' INSERT lists only non-empty fields. Columns, placeholders and parameters
                        ' are added in the same order, which OleDb needs because it binds by
                        ' position. LSData is not part of the insert.
                        If _tmpShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If
                        ' TrimStart removes the leading comma left when ListID is empty; for
                        ' example ",TimeCreated,Name" becomes "TimeCreated,Name".
                        strInsert = strInsert & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The command is disposed on error too, and the log includes the statement text as
                ' far as it was built.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & _tmpShipMethod.ListID & ". " & strInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Same logic as the Access writer, using SqlClient on oConnSQL, and used for both SQLServer
    ''' and Azure. SqlClient binds parameters by name, so their order matters only for building the
    ''' text.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim strValues As String = ""
        Dim strColumns As String = ""
        Dim RecordCount As Object = 0

        For Each _tmpShipMethod As ShipMethod In shipMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                strInsert = ""

                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Count records inside Database
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSelect = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(strSelect, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                    ' COUNT(*) is returned as the scalar. Two rows with the same ListID still mean
                    ' update, and the UPDATE then changes both, since it filters only on ListID.
                    RecordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                'INSERT OR UPDATE RECORDS

                If RecordCount > 0 Then
                    'UPDATE RECORD
                    strInsert = "UPDATE shipmethod" & " Set "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            ' Convert.ToDateTime throws on text it cannot parse. The row's catch
                            ' then logs the error and the next record is processed.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strInsert = strInsert & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strInsert = strInsert & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strInsert = strInsert & ",EditSequence=@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strInsert = strInsert & ",Name=@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            ' Convert.ToBoolean accepts true or false in any letter case. Any
                            ' other text throws, and the catch skips the row.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strInsert = strInsert & ",IsActive=@IsActive"
                        End If
                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        strInsert = strInsert & ",LSData=@LSData"
                        strInsert = strInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strInsert = strInsert & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(_tmpShipMethod.ListID, ""))
                        strInsert = strInsert & " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT RECORD
                    strColumns = ""
                    strValues = ""
                    strInsert = "INSERT INTO shipmethod" & " ( "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tmpShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If
                        ' Columns and placeholders are joined only after every field has been
                        ' checked, so the statement holds exactly the fields that had values.
                        strInsert = strInsert & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & _tmpShipMethod.ListID & ". " & strInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Same logic as the SQL Server writer, through MySqlCommand on oConnMySQL, with the same @
    ''' placeholders.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim strValues As String = ""
        Dim strColumns As String = ""
        Dim RecordCount As Object = 0

        For Each _tmpShipMethod As ShipMethod In shipMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                strInsert = ""

                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Count records inside Database
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSelect = "SELECT COUNT(*) FROM shipmethod WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(strSelect, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                    ' As in the other writers, more than one matching row still counts as an
                    ' existing record and leads to an UPDATE.
                    RecordCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                'INSERT OR UPDATE RECORDS

                If RecordCount > 0 Then
                    'UPDATE RECORD
                    strInsert = "UPDATE shipmethod" & " Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strInsert = strInsert & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strInsert = strInsert & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strInsert = strInsert & ",EditSequence=@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strInsert = strInsert & ",Name=@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            ' Same Boolean conversion as in the other writers; text other than
                            ' true or false throws and the row is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strInsert = strInsert & ",IsActive=@IsActive"
                        End If
                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        strInsert = strInsert & ",LSData=@LSData"
                        strInsert = strInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strInsert = strInsert & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(_tmpShipMethod.ListID, ""))
                        strInsert = strInsert & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT RECORD
                    strColumns = ""
                    strValues = ""
                    strInsert = "INSERT INTO shipmethod" & " ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tmpShipMethod.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tmpShipMethod.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tmpShipMethod.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tmpShipMethod.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tmpShipMethod.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tmpShipMethod.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If
                        strInsert = strInsert & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & _tmpShipMethod.ListID & ". " & strInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Oracle writer with the same update-or-insert logic, using :name placeholders and
    ''' OracleParameter objects on oConnOracle. IsActive is passed as its raw text instead of being
    ''' converted to Boolean as in the other writers.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim strSelect As String = ""
        Dim strInsert As String = ""
        Dim strValues As String = ""
        Dim strColumns As String = ""
        Dim RecordCount As Object = 0

        For Each _tmpShipMethod As ShipMethod In shipMethodList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                strInsert = ""

                RaiseEvent StatusEvent("Sending to database: ShipMethod")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Count records inside Database
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Oracle placeholders start with a colon. Parameters are added in the same
                    ' order as they appear in the text, which matters when the command binds by
                    ' position.
                    strSelect = "SELECT COUNT(*) FROM shipmethod WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(strSelect, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _tmpShipMethod.ListID))
                    RecordCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                'INSERT OR UPDATE RECORDS
                If RecordCount > 0 Then
                    'UPDATE RECORD
                    strInsert = "UPDATE shipmethod" & " Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated)))
                            strInsert = strInsert & "TimeCreated=:TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified)))
                            strInsert = strInsert & ",TimeModified=:TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tmpShipMethod.EditSequence))
                            strInsert = strInsert & ",EditSequence=:EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _tmpShipMethod.Name))
                            strInsert = strInsert & ",Name=:Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            ' IsActive keeps its text value here, unlike the Boolean conversion in
                            ' the other three writers.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _tmpShipMethod.IsActive))
                            strInsert = strInsert & ",IsActive=:IsActive"
                        End If
                        'LSData
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        strInsert = strInsert & ",LSData=:LSData"
                        strInsert = strInsert.Replace("UPDATE shipmethod Set ,", "UPDATE shipmethod Set ")
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tmpShipMethod.UserData))
                            strInsert = strInsert & ",UserData=:UserData"
                        End If

                        ' ListID is added last to match the WHERE clause at the end of the
                        ' statement; a Nothing ListID becomes an empty string.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(_tmpShipMethod.ListID, "")))
                        strInsert = strInsert & " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    'INSERT RECORD
                    strColumns = ""
                    strValues = ""
                    strInsert = "INSERT INTO shipmethod" & " ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tmpShipMethod.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _tmpShipMethod.ListID))
                            strColumns = strColumns & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        'TimeCreated
                        If _tmpShipMethod.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(_tmpShipMethod.TimeCreated)))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If
                        'TimeModified
                        If _tmpShipMethod.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(_tmpShipMethod.TimeModified)))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If
                        'EditSequence
                        If _tmpShipMethod.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tmpShipMethod.EditSequence))
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If
                        'Name
                        If _tmpShipMethod.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", _tmpShipMethod.Name))
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        'IsActive
                        If _tmpShipMethod.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", _tmpShipMethod.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",:IsActive"
                        End If
                        If _tmpShipMethod.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tmpShipMethod.UserData))
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If
                        ' The column list and the placeholder list are built in the same order, so
                        ' each value lines up with its column once the leading commas are trimmed.
                        strInsert = strInsert & strColumns.TrimStart(","c) & " ) VALUES ( " & strValues.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & _tmpShipMethod.ListID & ". " & strInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try

        Next
    End Sub
#End Region

#Region "Parsing ShipMethod Query Request"
    ''' <summary>
    ''' Parses a reply into ShipMethod objects appended to the given list. It reads _Response when
    ''' given and gResponse otherwise, and _AddRs selects ShipMethodAddRs instead of
    ''' ShipMethodQueryRs. Errors are logged and recorded, and any records already appended stay in
    ''' the list.
    ''' </summary>
    Private Sub WalkShipMethodQueryRs(ByVal _ShipMethodList As List(Of ShipMethod), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing ShipMethod Response.", gMyName)

            Dim doc As New Xml.XmlDocument
            If _Response <> "" Then
                ' LoadXml throws on empty or malformed text. The catch below logs the error and
                ' the list stays as it was.
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If

            Dim ShipMethodQueryRsNodeList As Xml.XmlNodeList

            If _AddRs Then
                ShipMethodQueryRsNodeList = doc.GetElementsByTagName("ShipMethodAddRs")
            Else
                ShipMethodQueryRsNodeList = doc.GetElementsByTagName("ShipMethodQueryRs")
            End If

            ' Only the first matching response element is kept, in gResponseNode. When there is
            ' none, the list is left unchanged.
            If ShipMethodQueryRsNodeList.Count > 0 Then
                gResponseNode = ShipMethodQueryRsNodeList.Item(0)

                ' A zero or positive status code is parsed, so a warning status still yields
                ' records and a negative code skips parsing. Convert.ToInt32 throws on an empty or
                ' non-numeric gStatusCode, which the catch handles.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The XPath starts with //, which searches the whole document and not only
                    ' under gResponseNode. ShipMethodRet elements anywhere in the reply are
                    ' therefore collected, in document order.
                    Dim ShipMethodRetNodeList As Xml.XmlNodeList = gResponseNode.SelectNodes("//ShipMethodRet")
                    Dim w As Int32
                    For w = 0 To ShipMethodRetNodeList.Count - 1
                        Dim ShipMethodRet As Xml.XmlNode = ShipMethodRetNodeList.Item(w)
                        WalkShipMethodRet(ShipMethodRet, _ShipMethodList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ShipMethod Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkShipMethodQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the six known child elements of one ShipMethodRet into a new ShipMethod and appends
    ''' it. A missing element leaves that property unset, and the writers compare it as equal to an
    ''' empty string and leave it out of their SQL.
    ''' </summary>
    Private Sub WalkShipMethodRet(ByVal ShipMethodRet As Xml.XmlNode, ByVal _ShipMethodList As List(Of ShipMethod))
        Try

            ' A Nothing node adds no record.
            If ShipMethodRet Is Nothing Then Exit Sub

            Dim _tmpShipMethod As New ShipMethod

            With _tmpShipMethod

                'ListID
                If ShipMethodRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ShipMethodRet.SelectSingleNode("./ListID").InnerText
                'TimeCreated
                If ShipMethodRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = ShipMethodRet.SelectSingleNode("./TimeCreated").InnerText
                'TimeModified
                If ShipMethodRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = ShipMethodRet.SelectSingleNode("./TimeModified").InnerText
                'EditSequence
                If ShipMethodRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ShipMethodRet.SelectSingleNode("./EditSequence").InnerText
                'Name
                If ShipMethodRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ShipMethodRet.SelectSingleNode("./Name").InnerText
                'IsActive
                If ShipMethodRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ShipMethodRet.SelectSingleNode("./IsActive").InnerText

            End With

            ' The record is appended only after all its fields are read, so an exception partway
            ' adds no partial record.
            _ShipMethodList.Add(_tmpShipMethod)

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkShipMethodRet", ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Carries status text for display. It is raised at each stage and once for every row written.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Reports progress as a count done and a total: rows sent against gtotalRecord during writes,
    ''' and adds or deletes against their table counts in UpdateQB.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Int32, ByVal _CountTotal As Int32)
    ''' <summary>
    ''' Raised at most cancel checks and also when Populate cannot open the database connection.
    ''' </summary>
    Public Event CancelEvent()
#End Region


End Class
