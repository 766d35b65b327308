' Synchronizes the vendor-type list between QuickBooks and a relational database in both
' directions. Populate and RefreshFromQB query QuickBooks, parse each VendorTypeRet element into
' vendorTypeList through WalkVendorTypeQueryRs and WalkVendorTypeRet, and then
' SendResponseToDatabase hands that list to the writer for the configured database type, which
' updates or inserts one row per record by ListID. UpdateQB goes the other way: it reads database
' rows flagged for add or delete and sends each one to QuickBooks through AddRecords or
' DeleteRecords, optionally rewriting the local row with what QuickBooks returned. The steps pass
' results through shared module-level globals such as gResponse, gStatusCode, gStatusMessage and
' the progress counters, so each request helper must run before the code that reads its results.
' Cancellation is polled between steps through gCancel and reported to the caller with
' CancelEvent.
Imports System.Data.OleDb
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDatabase

''' <summary>
''' Keeps only two working lists and a refresh flag of its own; connections, commands, readers and
''' status values are module-level globals, so each method reads and overwrites state that lives
''' outside this class.
''' </summary>
Public Class VendorTypes

    ''' <summary>
    ''' Buffer the database writers read from: Populate, RefreshFromQB and AddRecords each replace
    ''' it with a new list before parsing a reply into it, so it holds the records of the most
    ''' recent reply parsed.
    ''' </summary>
    Public vendorTypeList As New System.Collections.Generic.List(Of VendorType)
    ''' <summary>
    ''' Filled by UpdateQB with rows flagged for add followed by rows flagged for delete, and
    ''' replaced at the start of each UpdateQB call.
    ''' </summary>
    Public vendorTypeListToUpd As New System.Collections.Generic.List(Of VendorType)

    'TableNameQB is the name of the table inside quickbooks. Change if necessary eg. change TimeSheet to TimeSheetActivity.
    Public Const TableNameQB As String = "VendorType"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

    'TableNameDB is the name of the table inside the database. Change if necessary.
    Public Const TableNameDB As String = "vendortype"

#Region "Function availability per Class - CANNOT MODIFY"
    ''' <summary>
    ''' Not read within this class; the UpdateQB loop here acts only on the "add" and "delete"
    ''' operations, which matches InsertAllows and DeleteAllows being True while UpdateAllows is
    ''' False.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.VendorType
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
#End Region

#Region "FULL POPULATE"
    ' ***** Function to Populate Full QB Table to DB *****
    Public Function Populate() As Boolean

        ' Returns True only when the reply has status code "0", the rows were handed to the writer
        ' and no cancel was seen afterward; every other path logs and returns False.
        Try
            'Log event
            glog.LogEntry(gInfo, "Populating VendorType Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating VendorType Table.")

            'Initialize Record Sent to 0 to reset progress bar.
            gRecordSent = 0
            'Initialize new list, declare query data to custom type, walk xml response to list
            '* Build Query XML for a specific List
            vendorTypeList = New System.Collections.Generic.List(Of VendorType)

            'Query QB for all the records
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.") 'Trigger Main_form4 to Display QB Status
            'Check if user press cancel button
            If gCancel = True Then
                ' Each cancel check comes before the next round trip, so a cancel at this point
                ' returns before the database table is touched.
                RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                Return False
            End If

            '*** GET COUNT OF RECORDS IN QB ***
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.VendorType)
            ' The record count arrives as text in gRetCount. With "0" no records are requested and
            ' control drops to the status-message check below, which logs a warning for the
            ' no-match message and an error for anything else.
            If gRetCount = "0" Then
                'When the QB does not have record for that table/list, give an error
            Else
                '* Request without specific ID
                RaiseEvent StatusEvent("Querying QuickBooks") 'Trigger Main_form4 to Display QB Status
                'Check if user press cancel button
                If gCancel = True Then
                    RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                    Return False
                End If

                '*** GET ALL RECORDS FROM QB N SAVE TO CUSTOM LIST
                SendRequestToQB(TableNameQB, qbTableName.VendorType)

                ' gResponse, checked next, holds the reply to this request; an empty one is logged
                ' together with gStatusMessage and ends the run with False.
                RaiseEvent StatusEvent("QuickBooks Queried") 'Trigger Main_form4 to Display QB Status

                If gCancel = True Then                      'Check if user press cancel button
                    RaiseEvent CancelEvent()                'Send Cancel signal to mainForm
                    Return False
                End If

                'Check if the response is null
                If gResponse = "" Then
                    glog.LogEntry(gError, "VendorType: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                '*** PROCESS RESPONSE - POPULATE CUSTOM LIST
                'Get status code
                GetAttributes(TableNameQB)
                ' After GetAttributes, a gStatusCode of "0" is the only value that leads to
                ' parsing and writing; other codes fall through to the message check below.
                If gStatusCode = "0" Then
                    'Trace Table Populate Starts
                    TracePopulateSave(TableNameQB, "")

                    ' An empty response argument makes the walker read gResponse, and False
                    ' selects VendorTypeQueryRs nodes, so the full query reply fills the freshly
                    ' created vendorTypeList.
                    WalkVendorTypeQueryRs(vendorTypeList, "", False)

                    RaiseEvent StatusEvent("Sending records to database")
                    'Check if user press cancel button
                    If gCancel = True Then
                        RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                        Return False
                    End If

                    ' gtotalRecord and the reset gRecordSent are the total and running count that
                    ' the writers report through RecordEvent, one step per parsed record.
                    gtotalRecord = vendorTypeList.Count
                    gRecordSent = 0
                    ' The connection is opened before the table is cleared or recreated. A
                    ' failure here cancels the run and leaves the table as it was.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating VendorType Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                        Return False
                    End If
                    ' AppendStartQuery and AppendEndQuery bracket the writes for this table;
                    ' AppendEndQuery runs only when the writers return without a cancel.
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the table is emptied first, by recreating it when tables are
                    ' built from scratch or by deleting every row otherwise. Any other gAppendData
                    ' value keeps existing rows, and an empty value makes the writers look up each
                    ' ListID so that existing rows are updated instead of duplicated.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The writers catch their own per-record errors, so one bad record does not
                    ' stop the rest; only gCancel, checked right after, decides whether the run
                    ' ends with False here.
                    SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If
                    ' Closing the append bracket is the last step before reporting success.
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' Reached when the count was zero or the status code was not "0". The exact no-match
            ' text is treated as an empty or unsupported list and logged as a warning, anything
            ' else as an error, and both paths return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "VendorType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  VendorType   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            ' Unexpected exceptions are both logged and recorded through NewError under the
            ' QuickBooks table name, and the run reports failure.
            glog.LogEntry(gError, "Error Populating VendorType  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)

            Return False
        End Try


    End Function
#End Region

#Region "Refresh FROM QB"
    ' ***** Function To Refresh All records from Table in the database from QB *****
    Public Function RefreshFromQB() As Boolean

        ' Unlike Populate, no count query is made and no table is cleared or recreated: deletions
        ' reported by QuickBooks are applied first, then the records returned by the refresh query
        ' are merged row by row.
        Try
            'Log event
            glog.LogEntry(gInfo, "Refreshing VendorType Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing VendorType Table.")

            'Initialize Record Sent to 0 to reset progress bar.
            gRecordSent = 0
            'Initialize new list, declare query data to custom type, walk xml response to list
            '* Build Query XML for a specific List
            vendorTypeList = New System.Collections.Generic.List(Of VendorType)

            'Query QB for all the records
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.") 'Trigger Main_form4 to Display QB Status
            'Check if user press cancel button
            If gCancel = True Then
                RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks") 'Trigger Main_form4 to Display QB Status
            'Check if user press cancel button
            If gCancel = True Then
                RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                Return False
            End If

            '*** GET ALL RECORDS FROM QB N SAVE TO CUSTOM LIST
            '* Request without specific ID

            HandlesDeletedListFromQB()

            ' Deleted entries were handled just before this query, so rows QuickBooks reports as
            ' deleted are removed even when nothing else changed; HandlesDeletedListFromQB keeps
            ' its own errors, so a failure there does not stop the refresh.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.VendorType)


            ' The reply lands in gResponse exactly as in Populate, so the same emptiness and
            ' status checks follow.
            RaiseEvent StatusEvent("QuickBooks Queried") 'Trigger Main_form4 to Display QB Status

            If gCancel = True Then                      'Check if user press cancel button
                RaiseEvent CancelEvent()                'Send Cancel signal to mainForm
                Return False
            End If

            'Check if the response is null
            If gResponse = "" Then
                glog.LogEntry(gError, "VendorType: " & gStatusMessage, gMyName, False)
                Return False
            End If

            '*** PROCESS RESPONSE - POPULATE CUSTOM LIST
            'Get status code
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                'Trace Table Populate Starts
                TraceRefreshSave(TableNameQB)

                ' Same parse as in Populate: gResponse, VendorTypeQueryRs nodes, into the new
                ' vendorTypeList.
                WalkVendorTypeQueryRs(vendorTypeList, "", False)

                RaiseEvent StatusEvent("Sending records to database")
                'Check if user press cancel button
                If gCancel = True Then
                    RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                    Return False
                End If

                gtotalRecord = vendorTypeList.Count
                gRecordSent = 0
                ' SendResponseToDatabase wraps its whole body in a Try that catches every
                ' exception, so control always reaches the reset below and a later Populate in
                ' "del" mode goes back to plain inserts.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                ' True here means the returned records were sent to the writer; each no-match or
                ' error status below returns False.
                Return True
            End If

            ' see what the gstatusmessage is, in case it's not "Ok" - "A query request did not find a matching object in QuickBooks"
            ' This error is happening when writing code to SYNC with the database! (when there is zero record found)
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "VendorType table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
                'we cannot return True, coz then the delete fnx will fail,  causes the "Error deleting record......record does not exist, List/Transaction has been modified by another user.#&"
            ElseIf gStatusMessage = "VendorType table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing VendorType table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions are logged and recorded under the QuickBooks table name, and the refresh
            ' reports failure.
            glog.LogEntry(gError, "Error Refreshing VendorType table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks which VendorType entries were deleted and removes the database row with each
    ''' ListID returned; gListDeletedRetList is filled by WalkListDeletedRetQueryRs from that reply.
    ''' A status other than "0" skips the deletions without logging, and any exception is logged and
    ''' recorded without being rethrown, so RefreshFromQB carries on either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.VendorType)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                'Trace Table Populate Starts
                WalkListDeletedRetQueryRs()
                Dim tempOperationResult As Boolean = False
                ' tempOperationResult is passed to each delete call and read afterward; an entry
                ' goes to the "ListDeleted" log only when it is True, using the PrintData text of
                ' that deleted entry.
                For Each oListDeletedRet As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, oListDeletedRet.ListID, tempOperationResult)
                    If tempOperationResult Then glog.LogEntry(gInfo, oListDeletedRet.PrintData, "ListDeleted", False)
                Next
            End If
        Catch ex As Exception
            ' The error is recorded under the method name so it can be told apart from failures in
            ' the refresh query itself.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB VendorType table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#Region "UPDATE QB"
    ' ***** Function To Update QB from DB *****
    Public Function UpdateQB() As Boolean

        ' Works in three phases: read the pending rows from the database, send each one to
        ' QuickBooks as its own request, then save the trace. Returns True when the loop finishes
        ' even if individual records failed, since those are logged and recorded per record; False
        ' means a cancel or an exception outside the loop.
        Try
            'Log event
            glog.LogEntry(gInfo, "Updating to QuickBooks. VendorType table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. VendorType table.")

            'Initialize Record Sent to 0 to reset progress bar.
            gRecordSent = 0
            'Initialize counters for requests
            Dim _requestID As Integer = 1

            ' Request and reply XML are collected per record as (ListID, text) pairs in these
            ' shared lists, reset here so they hold only this run's exchanges.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            '1. Query the database for all records for this table and send to QB (depends on the operation)
            '2. fill the list (vendorTypeListToUpd)with these records
            Dim oRecord As VendorType

            vendorTypeListToUpd = New List(Of VendorType)
            ' Rows flagged for add are read first and rows flagged for delete second, so the loop
            ' sends every add before any delete. A Nothing reader simply contributes no rows.
            dataReaderObject = Module_SDKCore.GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Try
                    While dataReaderObject.Read
                        oRecord = New VendorType
                        oRecord.SetDataFromDB(dataReaderObject)
                        vendorTypeListToUpd.Add(oRecord)
                    End While
                Finally
                    ' Closing in Finally frees the reader even when SetDataFromDB throws, which
                    ' matters because the same shared reader variable is reassigned for the delete
                    ' query below.
                    dataReaderObject.Close()
                End Try
            End If

            'Get the records to delete in the database according to the "LIKE DELETE%"
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Rows returned here are appended after the add rows in the same list.
            If dataReaderObject IsNot Nothing Then
                Try
                    While dataReaderObject.Read
                        oRecord = New VendorType
                        oRecord.SetDataFromDB(dataReaderObject)
                        vendorTypeListToUpd.Add(oRecord)
                    End While
                Finally
                    dataReaderObject.Close()
                End Try
            End If

            ' The status text marks the end of the database phase, before any request is sent to
            ' QuickBooks.
            RaiseEvent StatusEvent("Database queried") 'Trigger Main_form4 to Display QB Status
            If gCancel = True Then      'Check if user press cancel button
                RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                Return False
            End If

            ' Progress totals come from the table registry entry for gCurrentTableNameDB rather
            ' than from the list size; DeleteRecords and AddRecords report against them through
            ' RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount

            Dim oTable As VendorType

            ' _requestID grows by one for every record, including deletes and failures, so each
            ' add carries a distinct request ID; for a list of add A, delete B, add C, A is sent
            ' with 1 and C with 3.
            For Each oTable In vendorTypeListToUpd
                Try
                    'Update global variables for this specific record while processing
                    gIDKEYUpdating = oTable.ListID 'Assign the global variable so we can assign this value to error table during error handling if it happens
                    gUserData = oTable.UserData 'Assign the global variable so we can assign this value to error table during error handling if it happens

                    'Process delete first and update the requestID, then process add to QB
                    If oTable.Operation = "delete" Then DeleteRecords(oTable)
                    ' Operation holds a single value, so at most one of the two calls runs for a
                    ' record; any other value is skipped but still consumes a request ID.
                    If oTable.Operation = "add" Then AddRecords(oTable, _requestID)

                    _requestID += 1
                Catch ex As Exception
                    ' Incrementing in the Catch keeps IDs distinct when a call throws; Continue
                    ' For also skips the cancel check for that record.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VendorType table. ListID:" & _
                                  oTable.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                'Check if user press cancel button
                If gCancel = True Then
                    RaiseEvent CancelEvent()                    'Send Cancel signal to mainForm
                    Return False
                End If
            Next

            ' The trace is saved only after the whole list was processed; a cancel returns earlier
            ' without it.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks VendorType table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region

#Region "Delete QB & DB Record"
    ' ***** Delete Record in QB *****
    Private Sub DeleteRecords(ByVal _tempVendorType As VendorType)
        ' Sends one delete request, stores its request and reply text under the record's ListID,
        ' then branches on gStatusCode as left by that request.
        Try
            'Log event
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            ' A cancel exits before anything is sent, and UpdateQB's own check after the call then
            ' returns False.
            If gCancel = True Then 'Check if users click Cancel
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            '* Build and send request
            DeleteListRecordFromQB(_tempVendorType.ListID, TableNameQB)

            ' The stored reply is gResponse followed by gResponseQBError, so any QuickBooks error
            ' text stays with its reply for later storage.
            gRequestXmlList.Add(Tuple.Create(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempVendorType.ListID, gResponse & gResponseQBError))

            '* Get status code
            If gStatusCode = "0" Then
                '* Increment Counter
                gRecordDeleted += 1
                ' gRecordDeleted is a global that keeps counting across calls and is reported
                ' against gRecordDeleteCount for progress.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount) 'Send Record Increment Count to MainForm
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVendorType.ListID, gMyName, False)
                'if we need to refresh the database
                If gRefreshDatabase Then
                    'set delete flag to true if need to refresh database as well
                    DeleteListRecordFromDB(TableNameDB, _tempVendorType.ListID, False)
                    ' With gRefreshDatabase set, the local row is removed by ListID so the
                    ' database matches QuickBooks; otherwise only a warning notes that the
                    ' database was left as it was.
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVendorType.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Error updating quickbooks
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: VendorType. Record: " & _tempVendorType.ListID & ". " & _
                                  gStatusMessage, gMyName, False)
                ' On failure the row is marked through SetOperationFieldListID and the error is
                ' recorded against gIDKEYUpdating, which UpdateQB set to this record's ListID.
                SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' The Catch does not rethrow, so UpdateQB moves on to the next record.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VendorType table. ListID:" & _
                                  _tempVendorType.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try
    End Sub
#End Region

#Region "Add QB & DB Record"
    ''' <summary>
    ''' Validates one database record, builds an add request tagged with _requestID, sends it and,
    ''' on success with gRefreshDatabase set, replaces the local row with the record QuickBooks
    ''' returned.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempVendorType As VendorType, ByVal _requestID As Integer)
        Try
            'Log event
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then 'Check if users click Cancel
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Check if the record from the database is ok to build the xml request
            Dim _reason As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the record can be sent and a
            ' reason otherwise; a reason skips the request and is stored in place of the reply.
            _reason = _tempVendorType.CheckBeforeSend_AddRq()

            'send the record to quickbooks if no errors found from the previous function call
            If _reason = "" Then
                '* Build and send request
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' BuildXml_AddRq appends the record's fields to the request begun by the header;
                ' only an empty return leads to writing the footer and sending the request.
                If _tempVendorType.BuildXml_AddRq = "" Then
                    BuildXmlTableFooterAddRq(TableNameQB)
                    '* Submit request to QB
                    gResponse = gXmlBuilder.NewSendRequest()
                    '* Pass response & get attributes
                    GetAttributesFromAddRs(TableNameQB)

                    ' gOperationResult holds the QuickBooks error text when there is one and the
                    ' status severity otherwise, for the caller to show.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    'add the xml request and response to the tuple list to be used for the DBstorexml, log errors, etc
                    gRequestXmlList.Add(Tuple.Create(_tempVendorType.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempVendorType.ListID, gResponse & gResponseQBError))
                    ' Success means any severity other than "Error" together with a non-empty
                    ' reply, so a "Warn" severity with a reply still counts as added and
                    ' increments gRecordAdded.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then 'Check for Error Status. some error has response data though
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount) 'Send Record Increment Count to MainForm
                        'now that the record has been added to quickbooks, delete it from the database if refresh database is true
                        'if we need to refresh the database
                        If gRefreshDatabase Then
                            ' Replacing the shared list that the populate writers read makes
                            ' SendResponseToDatabase below write only the record from this add
                            ' reply.
                            vendorTypeList = New System.Collections.Generic.List(Of VendorType)
                            ' This parses the VendorTypeAddRs node, which gives the ListID and
                            ' EditSequence QuickBooks assigned. If the reply held no
                            ' VendorTypeRet, First below throws and the outer Catch logs it,
                            ' before the database row is deleted.
                            WalkVendorTypeQueryRs(vendorTypeList, gResponse, True)
                            ' The vendor type is in QuickBooks now; when the reply held no record, the
                            ' row kept under the local ListID is marked so that it is not added again.
                            If vendorTypeList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                            'add these user data to the first record (should only be one record for add)
                            vendorTypeList.First.UserData = gUserData
                            'set delete flag to true because there are records here that will be replaced with add list or delete already
                            'if we need to refresh the database we want those records to be gone and replaced with the new ListID and EditSequence
                            DeleteListRecordFromDB(TableNameDB, _tempVendorType.ListID, False)
                            ' The old row was deleted under the local ListID before this write.
                            ' Because mRefreshing is False here, whether the writer looks the
                            ' ListID up first depends only on gSupportUserDataField and
                            ' gAppendData.
                            SendResponseToDatabase()
                            'store the result for the top module to show on the form
                            gOperationResult = "Added"
                            ' The rewritten row is then marked by the ListID QuickBooks assigned,
                            ' and gOperationResult is overwritten with "Added" for display.
                            SetOperationFieldListID(TableNameDB, vendorTypeList.First.ListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' Without gRefreshDatabase the database row is not touched after a
                            ' successful add.
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                    Else
                        'Error updating quickbooks
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: VendorType. " & _
                                      gStatusMessage, gMyName, False)
                        ' A failed add marks the row under its local ListID and records the error
                        ' against gIDKEYUpdating.
                        SetOperationFieldListID(TableNameDB, _tempVendorType.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                'add the debug xml request/reason to the tuple list
                gRequestXmlList.Add(Tuple.Create(_tempVendorType.ListID, ""))
                ' The request half of the pair is empty because nothing was built, and the
                ' validation reason takes the place of the reply.
                gResponseXmlList.Add(Tuple.Create(_tempVendorType.ListID, _reason))
                glog.LogEntry(gError, "VendorType table. ListID: " & _tempVendorType.ListID & ". Error . " & _reason, gMyName, False)
                NewError(TableNameQB, "AddRecords", _reason, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            ' The Catch does not rethrow, so an exception in this record leaves UpdateQB free to
            ' continue with the next one.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VendorType table. ListID:" & _
                                  _tempVendorType.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
#End Region

#Region "Send Response to Database. CANNOT MODIFY"
    ''' <summary>
    ''' SQLNative shares the SQL Server path. A DbType not listed writes nothing, and an exception
    ''' here is logged and added to the error list.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        ' Picks the writer from gDatabaseSchema.DbType. Each writer reads vendorTypeList and runs
        ' commands on the global connection for its type, so the list must be filled and that
        ' connection open before this is called.
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                ' Azure uses the SQL Server writer, with its SqlClient commands and oConnSQL.
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending VendorType Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

#Region "Populate Database"
#Region "Insert to Ms ACCESS Database"
    ''' <summary>
    ''' For each record in vendorTypeList, updates the row with the same ListID or inserts a new
    ''' one, naming only the fields that are non-empty so blank values neither overwrite stored ones
    ''' nor get inserted. Each record has its own Try, so a failure logs the SQL text and moves on;
    ''' a cancel exits at the start of the next record and leaves earlier rows written.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim AccessCmdString As String = ""
        Dim Insert As String = ""
        Dim fields As String = ""
        Dim vals As String = ""
        ' Declared once outside the loop and set only when the existence lookup runs; when the
        ' lookup never runs in this call it stays 0, so every record is inserted.
        Dim rowCount = 0
        For Each oVendortype As VendorType In vendorTypeList
            Try
                'Check for User Cancel Status
                If gCancel = True Then 'Check if users click Cancel
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent counts records attempted, including ones that then fail, and is
                ' reported against gtotalRecord.
                gRecordSent = gRecordSent + 1

                Insert = "" 'Reset Insert
                RaiseEvent StatusEvent("Sending to database: VendorType")
                ' increment progress bar 1 by 1 for each record
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'If gsupportuserdatafield is true then check if the record already exist by searching with ListID
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'check if the row already exist
                    AccessCmdString = "SELECT COUNT(*) FROM vendortype WHERE " & _
                                                "ListID = @ListID"
                    commandAccess = New OleDbCommand(AccessCmdString, oConnAccess)
                    ' If(..., "") gives the parameter an empty string when ListID is Nothing, so
                    ' the lookup still has a value to bind.
                    commandAccess.Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                    ' ExecuteScalar returns the COUNT(*) as an object that is converted implicitly
                    ' into rowCount; any positive count selects the update branch.
                    rowCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()

                End If

                If rowCount > 0 Then ' Update Row in database
                    '* Add Data
                    Insert = "UPDATE vendortype Set "
                    ' Each present field appends ",Field=@Field", except TimeCreated, which has no
                    ' comma; when TimeCreated is empty the text starts "Set ,", which the Replace
                    ' below removes. With only Name present, "UPDATE vendortype Set
                    ' ,Name=@Name,LSData=@LSData" becomes "UPDATE vendortype Set
                    ' Name=@Name,LSData=@LSData".
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If oVendortype.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the QuickBooks timestamp text; text it
                            ' cannot parse throws, and the Catch below skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            Insert = Insert & "TimeCreated=@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            Insert = Insert & ",TimeModified=@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            Insert = Insert & ",EditSequence=@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            Insert = Insert & ",Name=@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            Insert = Insert & ",FullName=@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case; any
                            ' other text throws and the record is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            Insert = Insert & ",IsActive=@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            Insert = Insert & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            Insert = Insert & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            ' Integer.Parse throws on text that is not a whole number, which
                            ' likewise skips the record.
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            Insert = Insert & ",Sublevel=@Sublevel"
                        End If
                        'Add records during database refresh to fill in the LSData field
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is cleared on every update, which also keeps the SET list from
                        ' being empty when every QuickBooks field is blank.
                        Insert = Insert & ",LSData=@LSData"
                        Insert = Insert.Replace("UPDATE vendortype Set ,", "UPDATE vendortype Set ")
                        'handles userdata if gsupportuserdatafield is true
                        If oVendortype.UserData <> "" Then
                            ' UserData is appended after the Replace, so it keeps its leading
                            ' comma; when empty it is left out and the stored user data stays as
                            ' it was.
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            Insert = Insert & ",UserData=@UserData"
                        End If

                        ' ListID is added last because OleDb binds parameters by position rather
                        ' than by name, and @ListID is the last placeholder in the text.
                        .Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                        Insert = Insert & " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count only statements that ran, since they are
                    ' incremented after ExecuteNonQuery returns.
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Insert Row into Database
                    ' fields and vals grow in step, one column name and one placeholder per
                    ' present field; ListID is the only entry written without a leading comma.
                    fields = ""
                    vals = ""
                    Insert = "INSERT INTO vendortype ( "
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        If oVendortype.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oVendortype.ListID)
                            fields = fields & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            fields = fields & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            fields = fields & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            fields = fields & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            fields = fields & ",Name"
                            vals = vals & ",@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            fields = fields & ",FullName"
                            vals = vals & ",@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            fields = fields & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            fields = fields & ",ParentRef_ListID"
                            vals = vals & ",@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            fields = fields & ",ParentRef_FullName"
                            vals = vals & ",@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            fields = fields & ",Sublevel"
                            vals = vals & ",@Sublevel"
                        End If

                        ' The insert never names LSData, so that column is not set by this
                        ' statement.
                        If oVendortype.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            fields = fields & ",UserData"
                            vals = vals & ",@UserData"
                        End If

                        ' TrimStart removes the leading comma left when ListID was empty: with
                        ' ListID empty and Name "Trade", fields is ",Name" and vals ",@Name",
                        ' giving "INSERT INTO vendortype ( Name ) VALUES ( @Name )".
                        Insert = Insert & fields.TrimStart(","c) & " ) VALUES ( " & vals.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared variable, disposed here because the failing command
                ' may not have reached its own Dispose; the log line carries the SQL text built so
                ' far.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                'Log Errors Here
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & oVendortype.ListID & _
                              ". " & Insert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
#End Region

#Region "Insert to MS SQL Server (ODBC or Native)"
    ''' <summary>
    ''' Same update-or-insert flow as AccessPopulate, using SqlClient commands on oConnSQL;
    ''' SqlClient binds @ placeholders by name, and the parameters are added in the same order as in
    ''' the Access writer.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim SQLServerCmdString As String = ""
        Dim Insert As String = ""
        Dim fields As String = ""
        Dim vals As String = ""
        Dim rowCount = 0
        For Each oVendortype As VendorType In vendorTypeList
            Try
                'Check for User Cancel Status
                If gCancel = True Then 'Check if users click Cancel
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                Insert = "" 'Reset Insert

                RaiseEvent StatusEvent("Sending to database: VendorType")
                ' increment progress bar 1 by 1 for each record
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'If gsupportuserdatafield is true then check if the record already exist by searching with ListID
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'check if the row already exist
                    SQLServerCmdString = "SELECT COUNT(*) FROM vendortype WHERE " & _
                                                "ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(SQLServerCmdString, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                    ' A ListID already present gives a count of 1 or more, and the UPDATE path
                    ' runs for this record.
                    rowCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()

                End If

                If rowCount > 0 Then ' Update Row in database
                    '* Add Data
                    Insert = "UPDATE vendortype Set "
                    commandSQL = New System.Data.SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            Insert = Insert & "TimeCreated=@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            Insert = Insert & ",TimeModified=@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            Insert = Insert & ",EditSequence=@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            Insert = Insert & ",Name=@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            Insert = Insert & ",FullName=@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            Insert = Insert & ",IsActive=@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            Insert = Insert & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            Insert = Insert & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            Insert = Insert & ",Sublevel=@Sublevel"
                        End If
                        'Add records during database refresh to fill in the LSData field
                        .Parameters.AddWithValue("@LSData", "")
                        Insert = Insert & ",LSData=@LSData"
                        ' With TimeCreated present no leading comma appears and the Replace
                        ' changes nothing, e.g. "UPDATE vendortype Set
                        ' TimeCreated=@TimeCreated,LSData=@LSData" before the WHERE clause is
                        ' added.
                        Insert = Insert.Replace("UPDATE vendortype Set ,", "UPDATE vendortype Set ")
                        'handles userdata if gsupportuserdatafield is true
                        If oVendortype.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            Insert = Insert & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                        Insert = Insert & " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted once per updated record, even if the WHERE clause matched more than
                    ' one row.
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Insert Row into Database
                    fields = ""
                    vals = ""
                    Insert = "INSERT INTO vendortype ( "
                    commandSQL = New System.Data.SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If oVendortype.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oVendortype.ListID)
                            fields = fields & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            fields = fields & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            fields = fields & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            fields = fields & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            fields = fields & ",Name"
                            vals = vals & ",@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            fields = fields & ",FullName"
                            vals = vals & ",@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            fields = fields & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            fields = fields & ",ParentRef_ListID"
                            vals = vals & ",@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            fields = fields & ",ParentRef_FullName"
                            vals = vals & ",@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            fields = fields & ",Sublevel"
                            vals = vals & ",@Sublevel"
                        End If
                        ' As with every other column, UserData is written on insert only when it
                        ' is non-empty.
                        If oVendortype.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            fields = fields & ",UserData"
                            vals = vals & ",@UserData"
                        End If

                        ' Trimming matters only when ListID was absent, since every other field
                        ' was appended with its comma.
                        Insert = Insert & fields.TrimStart(","c) & " ) VALUES ( " & vals.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failing record is logged with its ListID and partial SQL, then the loop
                ' continues with the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                'Log Errors Here
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & oVendortype.ListID & _
                              ". " & Insert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
#End Region

#Region "Insert to MySQLServer"
    ''' <summary>
    ''' Same update-or-insert flow as the SQL Server writer, using MySqlCommand on oConnMySQL with @
    ''' placeholders bound by name.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim MySQLServerCmdString As String = ""
        Dim Insert As String = ""
        Dim fields As String = ""
        Dim vals As String = ""
        Dim rowCount = 0
        For Each oVendortype As VendorType In vendorTypeList
            Try
                'Check for User Cancel Status
                If gCancel = True Then 'Check if users click Cancel
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                Insert = "" 'Reset Insert

                RaiseEvent StatusEvent("Sending to database: VendorType")
                ' increment progress bar 1 by 1 for each record
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'If gsupportuserdatafield is true then check if the record already exist by searching with ListID
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'check if the row already exist
                    MySQLServerCmdString = "SELECT COUNT(*) FROM vendortype WHERE " & _
                                                "ListID = @ListID"
                    commandMySQL = New MySqlCommand(MySQLServerCmdString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                    ' The count arrives as an object and is converted implicitly, exactly as in
                    ' the other writers.
                    rowCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()

                End If

                If rowCount > 0 Then ' Update Row in database
                    '* Add Data
                    Insert = "UPDATE vendortype Set "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            Insert = Insert & "TimeCreated=@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            Insert = Insert & ",TimeModified=@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            Insert = Insert & ",EditSequence=@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            Insert = Insert & ",Name=@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            Insert = Insert & ",FullName=@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            ' IsActive is converted to a Boolean before binding, so text other
                            ' than "true" or "false" fails here rather than in the database.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            Insert = Insert & ",IsActive=@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            Insert = Insert & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            Insert = Insert & ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            Insert = Insert & ",Sublevel=@Sublevel"
                        End If
                        'Add records during database refresh to fill in the LSData field
                        .Parameters.AddWithValue("@LSData", "")
                        Insert = Insert & ",LSData=@LSData"
                        ' Removes the comma left after "Set" when TimeCreated was empty.
                        Insert = Insert.Replace("UPDATE vendortype Set ,", "UPDATE vendortype Set ")
                        'handles userdata if gsupportuserdatafield is true
                        If oVendortype.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            Insert = Insert & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(oVendortype.ListID, ""))
                        Insert = Insert & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Insert Row into Database
                    fields = ""
                    vals = ""
                    Insert = "INSERT INTO vendortype ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If oVendortype.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oVendortype.ListID)
                            fields = fields & "ListID"
                            vals = vals & "@ListID"
                        End If
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated))
                            fields = fields & ",TimeCreated"
                            vals = vals & ",@TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oVendortype.TimeModified))
                            fields = fields & ",TimeModified"
                            vals = vals & ",@TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oVendortype.EditSequence)
                            fields = fields & ",EditSequence"
                            vals = vals & ",@EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oVendortype.Name)
                            fields = fields & ",Name"
                            vals = vals & ",@Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oVendortype.FullName)
                            fields = fields & ",FullName"
                            vals = vals & ",@FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oVendortype.IsActive))
                            fields = fields & ",IsActive"
                            vals = vals & ",@IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oVendortype.ParentRef_ListID)
                            fields = fields & ",ParentRef_ListID"
                            vals = vals & ",@ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oVendortype.ParentRef_FullName)
                            fields = fields & ",ParentRef_FullName"
                            vals = vals & ",@ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(oVendortype.Sublevel))
                            fields = fields & ",Sublevel"
                            vals = vals & ",@Sublevel"
                        End If
                        If oVendortype.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oVendortype.UserData)
                            fields = fields & ",UserData"
                            vals = vals & ",@UserData"
                        End If


                        ' The joined lists give one placeholder per named column, in the same
                        ' order.
                        Insert = Insert & fields.TrimStart(","c) & " ) VALUES ( " & vals.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposal, logging and recording match the other writers; the record is skipped
                ' and the loop continues.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                'Log Errors Here
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & oVendortype.ListID & _
                              ". " & Insert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
#End Region

#Region "Insert to ORACLE SERVER"
    ''' <summary>
    ''' Oracle version of the writer: placeholders start with a colon and parameters are
    ''' OracleParameter objects named without it. Unlike the other three writers, IsActive and
    ''' Sublevel are bound as their raw text rather than converted to Boolean and Integer.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim oracleCmdString As String = ""
        Dim Insert As String = ""
        Dim fields As String = ""
        Dim vals As String = ""
        Dim rowCount = 0
        For Each oVendortype As VendorType In vendorTypeList
            Try
                'Check for User Cancel Status
                If gCancel = True Then 'Check if users click Cancel
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                Insert = "" 'Reset Insert

                RaiseEvent StatusEvent("Sending to database: VendorType")
                ' increment progress bar 1 by 1 for each record
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'If gsupportuserdatafield is true then check if the record already exist by searching with ListID
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'check if the row already exist
                    oracleCmdString = "SELECT COUNT(*) FROM vendortype WHERE " & _
                                                "ListID = :ListID"
                    commandOracle = New OracleCommand(oracleCmdString, oConnOracle)
                    ' Parameters are added in the order their placeholders appear in each
                    ' statement, so they line up whether the provider binds by name or by
                    ' position.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(oVendortype.ListID, "")))
                    rowCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()

                End If

                If rowCount > 0 Then ' Update Row in database
                    '* Add Data
                    Insert = "UPDATE vendortype Set "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated)))
                            Insert = Insert & "TimeCreated=:TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oVendortype.TimeModified)))
                            Insert = Insert & ",TimeModified=:TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oVendortype.EditSequence))
                            Insert = Insert & ",EditSequence=:EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", oVendortype.Name))
                            Insert = Insert & ",Name=:Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", oVendortype.FullName))
                            Insert = Insert & ",FullName=:FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", oVendortype.IsActive))
                            Insert = Insert & ",IsActive=:IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", oVendortype.ParentRef_ListID))
                            Insert = Insert & ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", oVendortype.ParentRef_FullName))
                            Insert = Insert & ",ParentRef_FullName=:ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            ' No Integer.Parse here, so text that is not a number does not throw
                            ' at this step.
                            .Parameters.Add(New OracleParameter("Sublevel", oVendortype.Sublevel))
                            Insert = Insert & ",Sublevel=:Sublevel"
                        End If
                        'Add records during database refresh to fill in the LSData field
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        Insert = Insert & ",LSData=:LSData"
                        Insert = Insert.Replace("UPDATE vendortype Set ,", "UPDATE vendortype Set ")
                        'handles userdata if gsupportuserdatafield is true
                        If oVendortype.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", oVendortype.UserData))
                            Insert = Insert & ",UserData=:UserData"
                        End If

                        ' ListID is added last to match its place at the end of the WHERE clause.
                        .Parameters.Add(New OracleParameter("ListID", If(oVendortype.ListID, "")))
                        Insert = Insert & " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Insert Row into Database
                    fields = ""
                    vals = ""
                    Insert = "INSERT INTO vendortype ( "
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If oVendortype.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", oVendortype.ListID))
                            fields = fields & "ListID"
                            vals = vals & ":ListID"
                        End If
                        If oVendortype.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oVendortype.TimeCreated)))
                            fields = fields & ",TimeCreated"
                            vals = vals & ",:TimeCreated"
                        End If
                        If oVendortype.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oVendortype.TimeModified)))
                            fields = fields & ",TimeModified"
                            vals = vals & ",:TimeModified"
                        End If
                        If oVendortype.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oVendortype.EditSequence))
                            fields = fields & ",EditSequence"
                            vals = vals & ",:EditSequence"
                        End If
                        If oVendortype.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", oVendortype.Name))
                            fields = fields & ",Name"
                            vals = vals & ",:Name"
                        End If
                        If oVendortype.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", oVendortype.FullName))
                            fields = fields & ",FullName"
                            vals = vals & ",:FullName"
                        End If
                        If oVendortype.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", oVendortype.IsActive))
                            fields = fields & ",IsActive"
                            vals = vals & ",:IsActive"
                        End If
                        If oVendortype.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", oVendortype.ParentRef_ListID))
                            fields = fields & ",ParentRef_ListID"
                            vals = vals & ",:ParentRef_ListID"
                        End If
                        If oVendortype.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", oVendortype.ParentRef_FullName))
                            fields = fields & ",ParentRef_FullName"
                            vals = vals & ",:ParentRef_FullName"
                        End If

                        If oVendortype.Sublevel <> "" Then
                            ' As in the update branch, Sublevel is bound as text.
                            .Parameters.Add(New OracleParameter("Sublevel", oVendortype.Sublevel))

                            fields = fields & ",Sublevel"
                            vals = vals & ",:Sublevel"
                        End If

                        If oVendortype.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", oVendortype.UserData))
                            fields = fields & ",UserData"
                            vals = vals & ",:UserData"
                        End If

                        ' The colon placeholders are joined the same way as the @ placeholders in
                        ' the other writers, with the leading comma trimmed.
                        Insert = Insert & fields.TrimStart(","c) & " ) VALUES ( " & vals.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = Insert
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failing record is logged with its ListID and partial SQL text, and the loop
                ' goes on to the next record.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                'Log Errors Here
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & oVendortype.ListID & _
                              ". " & Insert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub
#End Region
#End Region

#Region "Walk Response Query to List"

    ''' <summary>
    ''' Parses a QuickBooks reply into VendorType objects appended to the given list. An empty
    ''' _Response makes it read gResponse, and _AddRs True looks for the VendorTypeAddRs node of an
    ''' add reply instead of a VendorTypeQueryRs node.
    ''' </summary>
    Private Sub WalkVendorTypeQueryRs(ByVal _vendorTypeList As List(Of VendorType), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            'Log event
            glog.LogEntry(gInfo, "Parsing VendorType Response.", gMyName, False)

            Dim myXmlDoc As New XmlDocument
            ' A Nothing XmlResolver stops the parser from fetching any external resource the reply
            ' refers to.
            myXmlDoc.XmlResolver = Nothing
            ' LoadXml throws on malformed text; the Catch below logs it and the list is left as it
            ' was.
            If _Response <> "" Then myXmlDoc.LoadXml(_Response) Else myXmlDoc.LoadXml(gResponse)
            Dim myNodes As XmlNodeList = myXmlDoc.GetElementsByTagName("VendorTypeQueryRs")
            If _AddRs Then myNodes = myXmlDoc.GetElementsByTagName("VendorTypeAddRs") Else myNodes = myXmlDoc.GetElementsByTagName("VendorTypeQueryRs")
            ' With no matching response node there is nothing to parse, and the list stays
            ' unchanged.
            If myNodes.Count <= 0 Then Return
            ' Only the first matching response node is kept, in the shared gResponseNode.
            gResponseNode = myNodes.Item(0)

            'CHECK FOR ERROR STATUS
            If Convert.ToInt32(gStatusCode) >= 0 Then
                '* LOOP THROUGH RESPONSE
                Dim qbRecords As XmlNodeList
                ' Reached only when gStatusCode converts to a number of 0 or more; text that is
                ' not a number throws and is logged by the Catch. The leading // makes the XPath
                ' search the whole document rather than only gResponseNode, so every VendorTypeRet
                ' in the reply is collected.
                qbRecords = gResponseNode.SelectNodes("//VendorTypeRet")
                Dim Counter As Integer
                ' Each VendorTypeRet goes to WalkVendorTypeRet, which appends one object, or none
                ' if that element fails.
                For Counter = 0 To qbRecords.Count - 1 Step 1
                    '* Send Each to Walk Function
                    WalkVendorTypeRet(qbRecords.Item(Counter), _vendorTypeList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Class Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVendorTypeQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one VendorType from a VendorTypeRet element and appends it to the list. Each child is
    ''' copied only when present; an absent one leaves the property as the new object had it, and
    ''' the writers' &lt;&gt; "" tests skip it whether it is Nothing or empty, since VB compares
    ''' Nothing equal to an empty string.
    ''' </summary>
    Private Sub WalkVendorTypeRet(ByVal VendorTypeRet As XmlNode, ByVal _vendorTypeList As List(Of VendorType))
        Try
            If VendorTypeRet Is Nothing Then Exit Sub
            Dim oVendorType As New VendorType
            With oVendorType
                If VendorTypeRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = VendorTypeRet.SelectSingleNode("./ListID").InnerText
                If VendorTypeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = VendorTypeRet.SelectSingleNode("./TimeCreated").InnerText
                If VendorTypeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = VendorTypeRet.SelectSingleNode("./TimeModified").InnerText
                If VendorTypeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = VendorTypeRet.SelectSingleNode("./EditSequence").InnerText
                If VendorTypeRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = VendorTypeRet.SelectSingleNode("./Name").InnerText
                If VendorTypeRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = VendorTypeRet.SelectSingleNode("./FullName").InnerText
                If VendorTypeRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = VendorTypeRet.SelectSingleNode("./IsActive").InnerText

                ' ParentRef is nested; its ListID and FullName are flattened into the ParentRef_
                ' properties only when the ParentRef element exists.
                If VendorTypeRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If VendorTypeRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = VendorTypeRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If VendorTypeRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = VendorTypeRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If

                If VendorTypeRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = VendorTypeRet.SelectSingleNode("./Sublevel").InnerText
            End With

            ' The object is added only after every field was read, so an exception leaves no
            ' partial record in the list.
            _vendorTypeList.Add(oVendorType)
        Catch ex As Exception
            ' The error is logged and recorded, and the caller's loop continues with the next
            ' VendorTypeRet.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVendorTypeRet", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised when gCancel is seen; the method that raises it returns or exits right afterward.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Progress: records handled so far and the total, raised once per record by the writers and
    ''' after each successful add or delete.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Free-text status lines for the caller to display.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)

#End Region

End Class
