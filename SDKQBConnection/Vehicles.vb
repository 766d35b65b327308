' Keeps the QuickBooks Vehicle list and the database table "vehicle" in step, in both directions.
' Populate does a full load: it asks QuickBooks for a record count, then for the records, parses
' every VehicleRet into vehicleList, can empty or rebuild the table, and hands the list to
' SendResponseToDatabase, which picks the writer for the configured database type. RefreshFromQB
' first deletes rows whose ListIDs QuickBooks reports as deleted, then fetches the changed records
' and upserts them through the same writers. UpdateQB goes the other way: it reads rows marked for
' update, add or delete, sends each one to QuickBooks, and when gRefreshDatabase is set it writes
' QuickBooks' reply back to the table. Every step talks through module-level globals (gResponse,
' gStatusCode, gStatusMessage, gCancel and the counters), and the writers read only vehicleList,
' so that list must be filled just before each call to SendResponseToDatabase.
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Enumerations
Imports System.Xml
Imports ErrorObj
Imports System.Data.Common
#Region "Vehicle"
''' <summary>
''' Progress is reported only through the three events below: StatusEvent carries text, RecordEvent
''' carries counts, and CancelEvent is raised wherever gCancel is found set.
''' </summary>
Public Class Vehicles

    ''' <summary>
    ''' Records parsed from the latest QuickBooks reply. Each database writer walks this list, so
    ''' every path that feeds the database replaces it before parsing; otherwise rows from an
    ''' earlier reply would be written again.
    ''' </summary>
    Public vehicleList As List(Of Vehicle)
    ''' <summary>
    ''' Rows read back from the database in UpdateQB. All rows marked for update come first, then
    ''' those for add, then those for delete, and the loop sends them in that order.
    ''' </summary>
    Public vehicleListToUpd As List(Of Vehicle)
    ''' <summary>
    ''' This name is used in QuickBooks requests, trace saves and error records. The SQL text in the
    ''' writers spells the table name "vehicle" literally, so changing TableNameDB does not change
    ''' those statements.
    ''' </summary>
    Public Const TableNameQB As String = "Vehicle"
    ' Set while RefreshFromQB or a modify's refresh writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "vehicle"
    ''' <summary>
    ''' The methods below pass qbTableName.Vehicle directly instead of reading this constant.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.Vehicle
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    'Variables to manage events
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Raised with the running count and the total; in the database writers this is (gRecordSent,
    ''' gtotalRecord), for example (3, 10) while the third of ten rows is being written.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()


    ''' <summary>
    ''' Both lists start empty, so a caller can read Count before any run without hitting Nothing.
    ''' </summary>
    Public Sub New()

        vehicleList = New List(Of Vehicle)
        vehicleListToUpd = New List(Of Vehicle)
    End Sub
    ''' <summary>
    ''' Returns True only when QuickBooks answered with status "0" and the writers finished without
    ''' a cancel. A zero count, a "no matching object" answer, an empty reply, a failed connection,
    ''' a cancel or an exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Vehicle Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Vehicle Table.")
            ' gRecordSent is the numerator of RecordEvent; the writers increment it once per
            ' record they try.
            gRecordSent = 0
            vehicleList = New List(Of Vehicle)
            ' The count query stores its result in gRetCount. A value of "0" skips the request and
            ' the write, falls through to the status-message check at the end, and so returns
            ' False.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Building the XML request here
            '--------------------------------------------------------------------
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.Vehicle)
            'Get the record count to poblate from QuickBooks. If 0 means no records to populate
            '--------------------------------------------------------------------
            If gRetCount = "0" Then
                'There are no records to update.
            Else
                '****************************************************************************************************
                '                       Send to database only if there are records to process
                '****************************************************************************************************

                RaiseEvent StatusEvent("Querying QuickBooks")
                'If the user canceled the execution then terminate
                If gCancel Then
                    ' gCancel is checked between each exchange with QuickBooks, so a cancel takes
                    ' effect at the next checkpoint rather than in the middle of a request.
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Building the XML request here
                '--------------------------------------------------------------------
                SendRequestToQB(TableNameQB, qbTableName.Vehicle)
                'Send the request to QuickBooks here. :--------------------------------------------------------------------
                'Globals variables are populated when this function is called, so be carreful when modifying them
                RaiseEvent StatusEvent("QuickBooks Queried")
                'If the user canceled the execution then terminate
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Check if we received a valid response from QB
                If gResponse = "" Then
                    ' An empty gResponse means no reply was received; gStatusMessage is the only
                    ' detail left, so it is logged as the error.
                    glog.LogEntry(gError, "Vehicle: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                'Get the Status code, info and severity
                GetAttributes(TableNameQB)
                ' Only status "0" leads to writing rows. Any other code skips to the
                ' status-message check after the End If, which decides between a warning and an
                ' error.
                If gStatusCode = "0" Then
                    ' The raw exchange is saved for tracing before parsing, so it is kept even if
                    ' parsing throws.
                    TracePopulateSave(TableNameQB, "")
                    ' With no response argument, WalkVehicleQueryRs parses gResponse and looks for
                    ' VehicleQueryRs.
                    WalkVehicleQueryRs(vehicleList)
                    'Response is valid, fillup the record.
                    'fill up the table with the values from QB
                    RaiseEvent StatusEvent("Sending records to database")
                    'If the user canceled the execution then terminate
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the total sent with every RecordEvent while writing; it
                    ' equals the number of parsed records.
                    gtotalRecord = vehicleList.Count
                    gRecordSent = 0
                    ' The connection is opened before the table is rebuilt or emptied, so a
                    ' failed connection leaves the table as it was.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Vehicle Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' AppendStartQuery is paired with AppendEndQuery near the end of this branch.
                    AppendStartQuery(TableNameDB)
                    'delete records from database if they are going to be added

                    'Delete the records if user requested it
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        'The table must be created from scratch
                        'gCreateTablesFromScratch is true when the user clicks on Reset button.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        ' With "del" and no reset, existing rows are removed through
                        ' DeleteRecordFromDB instead of rebuilding the table. Any other
                        ' gAppendData value keeps the current rows, and each writer then chooses
                        ' between UPDATE and INSERT per record.
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    'Update the database
                    SendResponseToDatabase()
                    ' A writer that sees gCancel leaves its loop at once. Rows written before that
                    ' point stay in the table, and the method returns False.
                    If gCancel Then
                        Return False
                    End If
                    ' AppendEndQuery is reached only on this success path. The earlier returns
                    ' after AppendStartQuery, and a cancel, do not call it.
                    AppendEndQuery(TableNameDB)
                    ' Success. The connection opened above is left open for the caller.
                    Return True
                End If
            End If
            'If the response is no record match the search then don't treat it as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' Only this exact message text is downgraded to a warning; any other wording is
                ' logged as an error. Both branches return False, so a caller cannot tell "empty"
                ' from "failed" by the return value alone.
                glog.LogEntry(gWarning, "Vehicle is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating Vehicle Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Any exception in the steps above ends up here; it is logged and also added to the
            ' error list through NewError.
            glog.LogEntry(gError, "Error Populating Vehicle  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Vehicle  Table. ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

#Region "UpdateVehicleFromQB"
    ''' <summary>
    ''' Incremental refresh. Deletions reported by QuickBooks are applied first, then changed
    ''' records are fetched and upserted. Returns True only when changed records were written
    ''' without a cancel; "nothing changed" returns False just like an error does.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Vehicle Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Vehicle Table.")
            gRecordSent = 0
            ' Cleared so that the writers see only the records from this refresh reply.
            vehicleList = New List(Of Vehicle)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The deleted-list pass below runs before the change query; its failures are caught
            ' and logged inside it and do not stop the refresh.
            RaiseEvent StatusEvent("Querying QuickBooks")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Before refresh the data from QuickBooks, check the records deleted recently at QB
            'and also delete them at the database
            HandlesDeletedListFromQB()

            'Building the XML request here
            '--------------------------------------------------------------------
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Vehicle)
            'Send the request to QuickBooks here. :--------------------------------------------------------------------
            'Globals variables are populated when this function is called, so be carreful when modifying them
            RaiseEvent StatusEvent("QuickBooks Queried")
            'If the user canceled the execution then terminate
            If gCancel Then
                ' Cancel checkpoint after the refresh request; nothing has been written yet for
                ' changed records, but deletions from the step above are already applied.
                RaiseEvent CancelEvent()
                Return False
            End If
            'Check if we received a valid response from QB
            If gResponse = "" Then
                ' Same empty-reply rule as in Populate: the only detail is gStatusMessage.
                glog.LogEntry(gError, "Vehicle: " & gStatusMessage, gMyName, False)
                Return False
            End If
            'Get the Status code, info and severity
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' The refresh trace is saved before parsing, so the raw reply is kept even if
                ' parsing fails.
                TraceRefreshSave(TableNameQB)
                ' Parses gResponse as a VehicleQueryRs reply into the fresh vehicleList.
                WalkVehicleQueryRs(vehicleList)
                'Response is valid, fillup the record.
                'fill up the table with the values from QB
                RaiseEvent StatusEvent("Sending records to database")
                'If the user canceled the execution then terminate
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Total for the RecordEvent progress pairs raised by the writer.
                gtotalRecord = vehicleList.Count
                gRecordSent = 0
                'There is not need to delete the record from the database since QB could 
                'just modified the record and not delete it. If QB deleted a record that information
                'is taken care of by HandlesDeletedListFromQB.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                ' True means at least the write loop finished; individual rows that failed were
                ' logged and skipped inside the writer.
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Vehicle table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Vehicle table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                ' Any other status message is an error for the refresh.
                glog.LogEntry(gError, "Error Refreshing Vehicle table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Vehicle table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function
    'When refreshing the database check if records are deleted at QB  
    'and delete them at the database
    Private Sub HandlesDeletedListFromQB()
        Try
            ' ExistRecordDB is passed to DeleteListRecordFromDB and read after each call to decide
            ' whether to log the deletion; it is set to False once, before the loop.
            Dim ExistRecordDB As Boolean
            ' Asks QuickBooks for the list entries of type Vehicle that were deleted;
            ' GetAttributesListDeleted then reads the status of that reply into gStatusCode.
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Vehicle)
            GetAttributesListDeleted()
            ' A non-zero status skips all deletions without logging; only an exception is logged
            ' below.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                ExistRecordDB = False
                ' gListDeletedRetList is filled by WalkListDeletedRetQueryRs from the reply parsed
                ' just above.
                For Each liD As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, liD.ListID, ExistRecordDB)
                    If ExistRecordDB Then
                        ' Logged under the source "ListDeleted" so that deletions coming from
                        ' QuickBooks can be told apart from this class's own entries.
                        glog.LogEntry(gInfo, liD.PrintData, "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Vehicle table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

#Region "UpdateQB"
    ''' <summary>
    ''' Sends local changes to QuickBooks. It gathers every marked row first, then handles each one
    ''' by its Operation. A failure on one record is logged and the loop goes on, so the result is
    ''' True whenever the loop finishes, even if some records failed; only a cancel or an outer
    ''' exception returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Vehicle table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Vehicle table.")
            gRecordSent = 0
            ' The request ID goes up by one after every record, including failed ones, so the Nth
            ' record in vehicleListToUpd is sent with ID N; for example, the third record uses ID
            ' 3.
            Dim requestID As Integer = 1
            ' Each processed record appends one (ListID, XML) pair to both lists; TraceUpdateSave
            ' stores them after the loop.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            vehicleListToUpd = New List(Of Vehicle)
            Dim record As Vehicle
            ' dataReaderObject is a shared field. Each reader is read to the end and closed before
            ' the field is reassigned to the next query.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    record = New Vehicle
                    ' SetDataFromDB fills the record from the current row, including the Operation
                    ' value tested in the loop below.
                    record.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(record)
                End While
                dataReaderObject.Close()
            End If
            ' Rows marked for add are appended after the updates.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    record = New Vehicle
                    record.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(record)
                End While
                dataReaderObject.Close()
            End If
            ' Rows marked for delete are appended last, so deletions are sent after all updates
            ' and adds.
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    record = New Vehicle
                    record.SetDataFromDB(dataReaderObject)
                    vehicleListToUpd.Add(record)
                End While
                dataReaderObject.Close()
            End If

            ' Cancel checkpoint after reading from the database and before anything is sent to
            ' QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The totals come from the table entry for gCurrentTableNameDB and serve as the second
            ' value of RecordEvent for each kind of operation; each kind keeps its own running
            ' count (gRecordDeleted, gRecordAdded, gRecordUpdated).
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            For Each TempRecord In vehicleListToUpd
                Try
                    ' Both globals are read by the helpers: NewError reports gIDKEYUpdating, and
                    ' AddRecords and ModRecords copy gUserData onto the record that QuickBooks
                    ' returns.
                    gIDKEYUpdating = TempRecord.ListID
                    gUserData = TempRecord.UserData
                    ' These are three separate If tests, not an If/ElseIf chain; a record whose
                    ' Operation is none of the three is skipped but still uses up a request ID.
                    If TempRecord.Operation = "delete" Then
                        DeleteRecords(TempRecord)
                    End If
                    If TempRecord.Operation = "add" Then
                        AddRecords(TempRecord, requestID)
                    End If
                    If TempRecord.Operation = "update" Then
                        ModRecords(TempRecord, requestID)
                    End If
                    'Track for requestID that grows as the number of calls to QB grows.
                    requestID += 1
                Catch ex As Exception
                    ' Incremented here as well, so a record that throws still uses up its ID and
                    ' later records keep the one-ID-per-record numbering.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Vehicle table. ListID:" & TempRecord.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' The helpers return quietly when they see gCancel, so the cancel is acted on
                ' here, after the current record.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'Add the XMLReqRes file to the database
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' An exception while a reader is open would otherwise leave it open, and the next
            ' query through dataReaderObject could not run.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Vehicle table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes one record in QuickBooks by ListID and, when gRefreshDatabase is set, removes the
    ''' matching row in the database. The trace lists are updated whether or not the delete
    ''' succeeded.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempVehicle As Vehicle)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            ' DeleteListRecordFromQB sets gResponse, gStatusCode and gStatusMessage, which the
            ' lines below read.
            DeleteListRecordFromQB(_tempVehicle.ListID, TableNameQB)
            ' Stored even when the delete fails, so the trace shows the request and QuickBooks'
            ' error text (gResponseQBError is appended to the reply).
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))
            ' Only status "0" counts as a successful delete.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVehicle.ListID, gMyName, False)
                ' Without gRefreshDatabase the row stays in the database; only QuickBooks is
                ' changed.
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempVehicle.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVehicle.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: Vehicle. Record: " & _tempVehicle.ListID & ". " & gStatusMessage, gMyName, False)
                ' On failure the row is handled through SetOperationFieldListID by its ListID, as
                ' on the failure paths of add and modify.
                SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one new record to QuickBooks. When that succeeds and gRefreshDatabase is set, it
    ''' replaces the local row with the record as QuickBooks returned it.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempVehicle As Vehicle, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim checkError As String = ""
            ' CheckBeforeSend_AddRq returns "" when the record may be sent; any other text
            ' describes the problem and is used as the error below.
            checkError = _tempVehicle.CheckBeforeSend_AddRq
            If checkError = "" Then
                ' The header carries the request ID assigned by UpdateQB.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' Only an empty return from BuildXml_AddRq leads on to sending the request in the
                ' Else branch.
                If _tempVehicle.BuildXml_AddRq <> "" Then
                Else
                    BuildXmlTableFooterAddRq(TableNameQB)
                    ' NewSendRequest sends the built request and returns QuickBooks' reply text,
                    ' which replaces gResponse.
                    gResponse = gXmlBuilder.NewSendRequest
                    ' Reads the status attributes of the add reply into the globals tested below.
                    GetAttributesFromAddRs(TableNameQB)
                    ' gOperationResult holds QuickBooks' error text when there is any, otherwise
                    ' the severity; a refreshed success overwrites it with "Added".
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))
                    ' Success means the severity is not "Error" and a reply arrived, so a reply
                    ' with a warning still counts as added.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        If gRefreshDatabase Then
                            vehicleList = New List(Of Vehicle)
                            ' Parses the VehicleAddRs part of the reply into a fresh vehicleList,
                            ' so the writer below sees only the record QuickBooks just created.
                            WalkVehicleQueryRs(vehicleList, gResponse, True)
                            ' The vehicle is in QuickBooks now; when the reply held no record, the row
                            ' kept under the local ListID is marked so that it is not added again.
                            If vehicleList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                            ' The QuickBooks reply has no UserData, so the value read from the
                            ' database row is carried over before the record is written back.
                            vehicleList.First.UserData = gUserData
                            ' The row stored under the database's own ListID is deleted first,
                            ' then the record carrying the ListID from QuickBooks' reply is
                            ' written, so the two rows never exist side by side.
                            DeleteListRecordFromDB(TableNameDB, _tempVehicle.ListID, False)
                            RaiseEvent StatusEvent("Record deleted on the database...")

                            ' mRefreshing is not set here, so the existence query runs only when
                            ' gSupportUserDataField is set or gAppendData is ""; otherwise the
                            ' count stays 0 and the record is inserted.
                            SendResponseToDatabase()

                            gOperationResult = "Added"
                            ' The row is now looked up by the ListID from QuickBooks' reply, not
                            ' by the one the database held before.
                            SetOperationFieldListID(TableNameDB, vehicleList.First.ListID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                    Else
                        ' A failed add is recorded with the ListID held in gIDKEYUpdating and
                        ' logged with QuickBooks' status message.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: Vehicle. " & gStatusMessage, gMyName, False)
                        SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                ' No request was built for this record, so an empty request is stored.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, ""))
                ' The check message is stored as the response, so the trace shows why nothing was
                ' sent for this ListID.
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, checkError))
                glog.LogEntry(gError, "Vehicle table. ListID: " & _tempVehicle.ListID & ". Error . " & checkError, gMyName, False)
                NewError(TableNameQB, "AddRecords", checkError, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one changed record to QuickBooks, retrying when QuickBooks answers with status 3200,
    ''' and on success writes the returned record back over the existing row.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempVehicle As Vehicle, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            'If the user canceled the execution then terminate
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim checkError As String = ""
            ' As with adds, "" means the record may be sent; any other text is the error reported
            ' in the Else branch.
            checkError = _tempVehicle.CheckBeforeSend_ModRq
            If checkError = "" Then
                ' Each pass rebuilds the whole request with the same request ID. The loop has no
                ' pass limit and goes on as long as QuickBooks answers with status 3200.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    If _tempVehicle.BuildXml_ModRq <> "" Then
                        ' A non-empty return from BuildXml_ModRq leaves the method here, before
                        ' anything is sent or added to the trace lists.
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    ' Reads the status of the modify reply into gStatusCode, gStatusSeverity and
                    ' the related globals.
                    GetAttributesFromModRs(TableNameQB)
                    'Modify the editsequence or its value must be reset.
                    If gStatusCode = "3200" Then
                        Dim voidList As New List(Of Vehicle)
                        ' On 3200 the VehicleModRs reply is parsed into a separate list, so
                        ' vehicleList is not touched, and its EditSequence is copied onto the
                        ' record for the next pass.
                        WalkVehicleQueryRs(voidList, gResponse, , True)
                        _tempVehicle.EditSequence = voidList.First.EditSequence
                    Else
                        ' Any status other than 3200, success included, ends the retry loop.
                        Exit Do
                    End If
                Loop
                ' Same choice as in AddRecords: QuickBooks' error text if any, otherwise the
                ' severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, gResponse & gResponseQBError))
                ' Same success rule as adds: the severity is not "Error" and a reply came back.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Unlike an add, "Updated" is set before the database refresh, so it stands
                    ' even when gRefreshDatabase is off.
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then
                        vehicleList = New List(Of Vehicle)
                        ' The modify reply carries the record with its new EditSequence and
                        ' TimeModified; parsing it into a fresh vehicleList makes it the only
                        ' record the writer sees.
                        WalkVehicleQueryRs(vehicleList, gResponse, , True)

                        vehicleList.First.UserData = gUserData

                        ' With the flag set, the writer runs its existence query, finds the row by
                        ' ListID and updates it instead of inserting a copy.
                        mRefreshing = True
                        SendResponseToDatabase()
                        mRefreshing = False

                        ' A modify keeps the ListID, so the same row is looked up again by it.
                        SetOperationFieldListID(TableNameDB, vehicleList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Vehicle. " & gStatusMessage, gMyName, False)
                    ' A failed modify leaves the record's row in the database and handles it by
                    ' ListID through SetOperationFieldListID.
                    SetOperationFieldListID(TableNameDB, _tempVehicle.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' No request was sent, so an empty request is stored and the check message takes
                ' the place of the response in the trace.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicle.ListID, checkError))
                glog.LogEntry(gError, "Vehicle table. ListID: " & _tempVehicle.ListID & ". Error . " & checkError, gMyName, False)
                NewError(TableNameQB, "ModRecords", checkError, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Vehicle table. ListID:" & _tempVehicle.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' SQLServer and SqlServerDeluxe share one writer. Any other DbType writes nothing.
    ''' Exceptions are logged here and added to the error list.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' There is no Case Else, so any other database type writes nothing and raises no
            ' error. Azure uses the SQL Server writer because both go through SqlClient on
            ' oConnSQL.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Vehicle Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes vehicleList to an Access database over OleDb, one record at a time: an optional
    ''' existence count, then an UPDATE or an INSERT built only from the fields that are not empty.
    ''' A failing record is logged and skipped, and the loop continues.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim SqlString As String = ""
        Dim Sql As String = ""
        Dim SqlFields As String = ""
        Dim SqlValues As String = ""
        ' Declared outside the loop and set only by the existence query. When that query does not
        ' run, it stays 0 for every record, so every record is inserted.
        Dim RecordCount As Object = 0
        For Each Vehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before writing, so gRecordSent includes records that then fail.
                gRecordSent += 1
                Sql = ""
                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check record EXISTS
                'UPDATE OPERATION
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SqlString = "SELECT COUNT(*) FROM vehicle WHERE ListID = @ListID"
                    ' commandAccess is a shared field; it is disposed after each statement and
                    ' also in the Catch below.
                    commandAccess = New OleDb.OleDbCommand(SqlString, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", Vehicle.ListID)
                    RecordCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                ' The count from ExecuteScalar comes back as Object, so this comparison is
                ' late-bound; a count of 1 or more means the row exists.
                If RecordCount > 0 Then
                    'UPDATE STATEMENT
                    Sql = "UPDATE vehicle Set "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If Vehicle.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses QuickBooks' timestamp text; text it cannot
                            ' parse throws, and the Catch skips this record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            Sql = Sql & "TimeCreated=@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            Sql = Sql & ",TimeModified=@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            Sql = Sql & ",EditSequence=@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            Sql = Sql & ",Name=@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            ' Convert.ToBoolean accepts the text "true" or "false", in any case;
                            ' other text throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            Sql = Sql & ",IsActive=@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", Vehicle.Desc)
                            ' Desc is bracketed because DESC is an SQL keyword; the parameter has
                            ' its own name, which does not clash with it.
                            Sql = Sql & ",[Desc]=@FooDesc"
                        End If
                        ' LSData is always set to an empty string on update, which also means the
                        ' Set clause is never empty.
                        .Parameters.AddWithValue("@LSData", "")
                        Sql = Sql & ",LSData=@LSData"
                        ' Removes the leading comma left when TimeCreated was empty; the example
                        ' above becomes "UPDATE vehicle Set Name=@Name,...". It runs before
                        ' UserData is appended, and the UserData text never matches this pattern.
                        Sql = Sql.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            Sql = Sql & ",UserData=@UserData"
                        End If
                        ' OleDb binds parameters by position, not by name, so ListID is added last
                        ' to match the WHERE clause at the end of the text; the order parameters
                        ' are added in must match the order of their placeholders.
                        .Parameters.AddWithValue("@ListID", If(Vehicle.ListID, ""))
                        Sql = Sql & " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    'Update row count
                    gRowsUpdated += 1
                Else
                    ' Both lists are reset per record because they are declared outside the loop.
                    SqlFields = ""
                    SqlValues = ""
                    'INSERT STATEMENT
                    Sql = "INSERT INTO vehicle ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If Vehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", Vehicle.ListID)
                            SqlFields = SqlFields & "ListID"
                            SqlValues = SqlValues & "@ListID"
                        End If
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            SqlFields = SqlFields & ",TimeCreated"
                            SqlValues = SqlValues & ",@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            SqlFields = SqlFields & ",TimeModified"
                            SqlValues = SqlValues & ",@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            SqlFields = SqlFields & ",EditSequence"
                            SqlValues = SqlValues & ",@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            SqlFields = SqlFields & ",Name"
                            SqlValues = SqlValues & ",@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            SqlFields = SqlFields & ",IsActive"
                            SqlValues = SqlValues & ",@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", Vehicle.Desc)
                            SqlFields = SqlFields & ",[Desc]"
                            SqlValues = SqlValues & ",@FooDesc"
                        End If
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            SqlFields = SqlFields & ",UserData"
                            SqlValues = SqlValues & ",@UserData"
                        End If
                        ' TrimStart removes the leading comma when ListID is empty; for example,
                        ' with only Name and IsActive set, the fields become "Name,IsActive" and
                        ' the values "@Name,@IsActive". LSData is not part of the insert.
                        Sql = Sql & SqlFields.TrimStart(","c) & " ) VALUES ( " & SqlValues.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1


                End If
            Catch ex As Exception
                ' The failed SQL text is logged together with the ListID, the error is added to
                ' the list, and the loop moves on to the next record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & Vehicle.ListID & ". " & Sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Same flow as the Access writer, but on SqlClient through oConnSQL; SqlClient binds
    ''' parameters by name, so the order they are added in does not matter here.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim SqlString As String = ""
        Dim Sql As String = ""
        Dim SqlFields As String = ""
        Dim SqlValues As String = ""
        Dim RecordCount As Object = 0
        For Each Vehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                Sql = ""
                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check record EXISTS
                'UPDATE OPERATION
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SqlString = "SELECT COUNT(*) FROM vehicle WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(SqlString, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", Vehicle.ListID)
                    RecordCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If
                ' A late-bound comparison of the scalar count; 1 or more selects the UPDATE path.
                If RecordCount > 0 Then
                    'UPDATE STATEMENT
                    Sql = "UPDATE vehicle Set "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If Vehicle.TimeCreated <> "" Then
                            ' A timestamp that Convert.ToDateTime cannot parse throws here, and
                            ' the Catch skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            Sql = Sql & "TimeCreated=@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            Sql = Sql & ",TimeModified=@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            Sql = Sql & ",EditSequence=@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            Sql = Sql & ",Name=@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            Sql = Sql & ",IsActive=@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", Vehicle.Desc)
                            ' SQL Server also needs brackets around Desc because it is a keyword.
                            Sql = Sql & ",[Desc]=@FooDesc"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        Sql = Sql & ",LSData=@LSData"
                        ' Removes the comma left in front of the first column when TimeCreated is
                        ' empty.
                        Sql = Sql.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            Sql = Sql & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(Vehicle.ListID, ""))
                        Sql = Sql & " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    'Update row count
                    gRowsUpdated += 1
                Else
                    SqlFields = ""
                    SqlValues = ""
                    'INSERT STATEMENT
                    Sql = "INSERT INTO vehicle ( "
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If Vehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", Vehicle.ListID)
                            SqlFields = SqlFields & "ListID"
                            SqlValues = SqlValues & "@ListID"
                        End If
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            SqlFields = SqlFields & ",TimeCreated"
                            SqlValues = SqlValues & ",@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            SqlFields = SqlFields & ",TimeModified"
                            SqlValues = SqlValues & ",@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            SqlFields = SqlFields & ",EditSequence"
                            SqlValues = SqlValues & ",@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            SqlFields = SqlFields & ",Name"
                            SqlValues = SqlValues & ",@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            SqlFields = SqlFields & ",IsActive"
                            SqlValues = SqlValues & ",@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", Vehicle.Desc)
                            SqlFields = SqlFields & ",[Desc]"
                            SqlValues = SqlValues & ",@FooDesc"
                        End If
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            SqlFields = SqlFields & ",UserData"
                            SqlValues = SqlValues & ",@UserData"
                        End If
                        ' The INSERT column and value lists are built in step, so the Nth column
                        ' always matches the Nth placeholder.
                        Sql = Sql & SqlFields.TrimStart(","c) & " ) VALUES ( " & SqlValues.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The failed statement is logged with its ListID, and the loop goes on with the
                ' next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vehicle.ListID & ". " & Sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Same flow on MySqlClient through oConnMySQL; the description is written to a column named
    ''' Description rather than [Desc].
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim SqlString As String = ""
        Dim Sql As String = ""
        Dim SqlFields As String = ""
        Dim SqlValues As String = ""
        Dim RecordCount As Object = 0
        For Each Vehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                Sql = ""
                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check record EXISTS
                'UPDATE OPERATION
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SqlString = "SELECT COUNT(*) FROM vehicle WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(SqlString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", Vehicle.ListID)
                    RecordCount = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If
                ' The count comes back as Object and is compared late-bound; 1 or more means
                ' update.
                If RecordCount > 0 Then
                    'UPDATE STATEMENT
                    Sql = "UPDATE vehicle Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            Sql = Sql & "TimeCreated=@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            Sql = Sql & ",TimeModified=@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            Sql = Sql & ",EditSequence=@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            Sql = Sql & ",Name=@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            Sql = Sql & ",IsActive=@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            ' MySQL uses the Description column, so no bracket quoting is needed.
                            .Parameters.AddWithValue("@Description", Vehicle.Desc)
                            Sql = Sql & ",Description=@Description"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        Sql = Sql & ",LSData=@LSData"
                        ' Removes the comma left in front of the first column when TimeCreated is
                        ' empty.
                        Sql = Sql.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            Sql = Sql & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(Vehicle.ListID, ""))
                        Sql = Sql & " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    'Update row count
                    gRowsUpdated += 1
                Else
                    SqlFields = ""
                    SqlValues = ""
                    'INSERT STATEMENT
                    Sql = "INSERT INTO vehicle ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If Vehicle.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", Vehicle.ListID)
                            SqlFields = SqlFields & "ListID"
                            SqlValues = SqlValues & "@ListID"
                        End If
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated))
                            SqlFields = SqlFields & ",TimeCreated"
                            SqlValues = SqlValues & ",@TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vehicle.TimeModified))
                            SqlFields = SqlFields & ",TimeModified"
                            SqlValues = SqlValues & ",@TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vehicle.EditSequence)
                            SqlFields = SqlFields & ",EditSequence"
                            SqlValues = SqlValues & ",@EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vehicle.Name)
                            SqlFields = SqlFields & ",Name"
                            SqlValues = SqlValues & ",@Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vehicle.IsActive))
                            SqlFields = SqlFields & ",IsActive"
                            SqlValues = SqlValues & ",@IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", Vehicle.Desc)
                            SqlFields = SqlFields & ",Description"
                            SqlValues = SqlValues & ",@Description"
                        End If
                        If Vehicle.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vehicle.UserData)
                            SqlFields = SqlFields & ",UserData"
                            SqlValues = SqlValues & ",@UserData"
                        End If
                        ' The leading comma is trimmed from both lists when ListID is empty, as in
                        ' the other writers.
                        Sql = Sql & SqlFields.TrimStart(","c) & " ) VALUES ( " & SqlValues.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' A failure is logged with the SQL text and the loop continues.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & Vehicle.ListID & ". " & Sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Same flow on Oracle's managed provider through oConnOracle, with ":name" placeholders;
    ''' parameter objects are given the names without the colon.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim SqlString As String = ""
        Dim Sql As String = ""
        Dim SqlFields As String = ""
        Dim SqlValues As String = ""
        Dim RecordCount As Object = 0
        For Each Vehicle As Vehicle In vehicleList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                Sql = ""
                RaiseEvent StatusEvent("Sending to database: Vehicle")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Check record EXISTS
                'UPDATE OPERATION
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SqlString = "SELECT COUNT(*) FROM vehicle WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(SqlString, oConnOracle)
                    ' The Oracle provider binds by position unless BindByName is set, and this
                    ' command has a single placeholder, so the one parameter lines up.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", Vehicle.ListID))
                    RecordCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If
                ' Late-bound comparison of the scalar count; Oracle can return it as a decimal,
                ' and any value of 1 or more selects update.
                If RecordCount > 0 Then
                    'UPDATE STATEMENT
                    Sql = "UPDATE vehicle Set "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated)))
                            Sql = Sql & "TimeCreated=:TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(Vehicle.TimeModified)))
                            Sql = Sql & ",TimeModified=:TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", Vehicle.EditSequence))
                            Sql = Sql & ",EditSequence=:EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", Vehicle.Name))
                            Sql = Sql & ",Name=:Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            ' IsActive goes in as the reply's text, while the other writers
                            ' convert it to Boolean first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", Vehicle.IsActive))
                            Sql = Sql & ",IsActive=:IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", Vehicle.Desc))
                            Sql = Sql & ",Description=:Description"
                        End If
                        ' LSData is always set to an empty string; its parameter is added after
                        ' Description and before UserData, in the same order as the placeholders.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        Sql = Sql & ",LSData=:LSData"
                        ' Removes the comma left in front of the first column when TimeCreated is
                        ' empty.
                        Sql = Sql.Replace("UPDATE vehicle Set ,", "UPDATE vehicle Set ")
                        If Vehicle.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", Vehicle.UserData))
                            Sql = Sql & ",UserData=:UserData"
                        End If
                        ' Added last because the WHERE clause is the last placeholder in the text,
                        ' which positional binding relies on.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(Vehicle.ListID, "")))
                        Sql = Sql & " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    'Update row count
                    gRowsUpdated += 1
                Else
                    SqlFields = ""
                    SqlValues = ""
                    'INSERT STATEMENT
                    Sql = "INSERT INTO vehicle ( "
                    ' For inserts the parameters are added in the same order as the columns, so
                    ' positional binding lines up.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If Vehicle.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", Vehicle.ListID))
                            SqlFields = SqlFields & "ListID"
                            SqlValues = SqlValues & ":ListID"
                        End If
                        If Vehicle.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(Vehicle.TimeCreated)))
                            SqlFields = SqlFields & ",TimeCreated"
                            SqlValues = SqlValues & ",:TimeCreated"
                        End If
                        If Vehicle.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(Vehicle.TimeModified)))
                            SqlFields = SqlFields & ",TimeModified"
                            SqlValues = SqlValues & ",:TimeModified"
                        End If
                        If Vehicle.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", Vehicle.EditSequence))
                            SqlFields = SqlFields & ",EditSequence"
                            SqlValues = SqlValues & ",:EditSequence"
                        End If
                        If Vehicle.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", Vehicle.Name))
                            SqlFields = SqlFields & ",Name"
                            SqlValues = SqlValues & ",:Name"
                        End If
                        If Vehicle.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", Vehicle.IsActive))
                            SqlFields = SqlFields & ",IsActive"
                            SqlValues = SqlValues & ",:IsActive"
                        End If
                        If Vehicle.Desc <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", Vehicle.Desc))
                            SqlFields = SqlFields & ",Description"
                            SqlValues = SqlValues & ",:Description"
                        End If
                        If Vehicle.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", Vehicle.UserData))
                            SqlFields = SqlFields & ",UserData"
                            SqlValues = SqlValues & ",:UserData"
                        End If
                        ' Same trimming as the other writers; with only Name set, the statement
                        ' becomes "INSERT INTO vehicle ( Name ) VALUES ( :Name )".
                        Sql = Sql & SqlFields.TrimStart(","c) & " ) VALUES ( " & SqlValues.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Sql
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' A failure is logged with its SQL text and ListID, and the loop continues.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & Vehicle.ListID & ". " & Sql & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Parses a QuickBooks reply into the given list. With no _Response it uses gResponse. _AddRs
    ''' or _ModRs choose the add or modify reply element; with neither set it looks for the query
    ''' reply. Errors are logged and leave the list as it was filled up to that point.
    ''' </summary>
    Private Sub WalkVehicleQueryRs(ByVal _vehicleList As List(Of Vehicle), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing Vehicle Response.", gMyName, False)
            Dim nodeList As XmlNodeList
            Dim vehicleRetNodeList As XmlNodeList
            Dim vehicleRetNode As XmlNode
            Dim iteratorNode As Integer

            Dim myXMLDOC As XmlDocument = New XmlDocument()
            If _Response <> "" Then
                ' An explicit response is used by AddRecords and ModRecords, which parse the reply
                ' that NewSendRequest just returned.
                myXMLDOC.LoadXml(_Response)
            Else
                myXMLDOC.LoadXml(gResponse)
            End If
            If _AddRs Then
                nodeList = myXMLDOC.GetElementsByTagName("VehicleAddRs")
            ElseIf _ModRs Then
                nodeList = myXMLDOC.GetElementsByTagName("VehicleModRs")
            Else
                nodeList = myXMLDOC.GetElementsByTagName("VehicleQueryRs")
            End If

            If nodeList.Count > 0 Then
                ' gResponseNode is a global set to the first matching reply element; later code
                ' can read it.
                gResponseNode = nodeList.Item(0)
                ' gStatusCode comes from the earlier attribute read; non-numeric text makes
                ' Convert.ToInt32 throw, and the Catch logs it.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' "//VehicleRet" is an absolute XPath, so it selects every VehicleRet in the
                    ' whole document, not only those under gResponseNode.
                    vehicleRetNodeList = gResponseNode.SelectNodes("//VehicleRet")
                    For iteratorNode = 0 To vehicleRetNodeList.Count - 1
                        vehicleRetNode = vehicleRetNodeList.Item(iteratorNode)
                        ' Each node becomes one record, added in document order.
                        WalkVehicleRet(vehicleRetNode, _vehicleList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Vehicle Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVehicleQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Vehicle from a VehicleRet node and appends it to the list. Every child element is
    ''' optional: a missing one leaves that property as a new Vehicle has it, and the record is
    ''' added even without a ListID.
    ''' </summary>
    Private Sub WalkVehicleRet(ByVal VehicleRet As XmlNode, ByVal _vehicleList As List(Of Vehicle))
        Try
            If VehicleRet Is Nothing Then
                ' A missing node adds nothing and raises no error.
                Return
            End If
            Dim Vehicle As Vehicle = New Vehicle
            With Vehicle
                ' SelectSingleNode with "./" looks only at direct children, so values nested
                ' deeper under the node are not read.
                If VehicleRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    .ListID = VehicleRet.SelectSingleNode("./ListID").InnerText
                End If
                If VehicleRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = VehicleRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If VehicleRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = VehicleRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If VehicleRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = VehicleRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If VehicleRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = VehicleRet.SelectSingleNode("./Name").InnerText
                End If
                If VehicleRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    .IsActive = VehicleRet.SelectSingleNode("./IsActive").InnerText
                End If
                If VehicleRet.SelectSingleNode("./Desc") IsNot Nothing Then
                    ' The Desc element maps to the Desc property, which the writers store as
                    ' [Desc] or Description depending on the database.
                    .Desc = VehicleRet.SelectSingleNode("./Desc").InnerText
                End If
            End With
            _vehicleList.Add(Vehicle)
        Catch ex As Exception
            ' This log entry uses gAppName as its source, unlike the gMyName used elsewhere in
            ' this class; the record that failed is not added.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkVehicleRet", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
#End Region
