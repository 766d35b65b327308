' Copies class-list records between QuickBooks and a relational database. Populate loads every
' class into the table. RefreshFromQB deletes rows for classes QuickBooks reports as deleted, then
' upserts the changed ones. UpdateQB sends rows flagged for adding or updating back to QuickBooks,
' and GetClassesNameFromQB returns names without touching the database. Each reply is parsed by
' WalkClassQueryRs, which hands every ClassRet node to WalkClassRet to build a QBClass in the list
' passed to it, usually qbclassList. SendResponseToDatabase then passes qbclassList to the writer
' for the configured database type, which updates or inserts each item by ListID. Request text,
' replies, status code and message, the cancel flag, counters and connections all live in shared
' globals, so each flow tests gResponse, gStatusCode and gStatusMessage right after the request
' and parse calls before it, and moving those calls changes which reply is examined.
Imports System.Xml
Public Class Classes
    ''' <summary>
    ''' Working list shared by the flows: each of the four public operations replaces it with a new
    ''' list, the parsers append to it, and the database writers read it. AddRecords and ModRecords
    ''' replace it again with the single record QuickBooks returns.
    ''' </summary>
    Public qbclassList As New List(Of QBClass)
    ''' <summary>
    ''' True only while Populate writes to a table it has just cleared.
    ''' </summary>
    Private TableCleared As Boolean = False
    ''' <summary>
    ''' TableNameQB names the QuickBooks list in requests, parse calls and error records, and
    ''' TableNameDB names the table for the create, delete, append and operation-field helpers. The
    ''' writers' SQL spells the table as class literally, so changing TableNameDB alone does not
    ''' redirect those statements.
    ''' </summary>
    Public Const TableNameQB As String = "Class"
    Public Const TableNameDB As String = "class"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Class_
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' StatusEvent carries progress text. RecordEvent carries the count so far and the total:
    ''' gRecordSent over gtotalRecord while writing, gRecordAdded over gRecordAddCount, or
    ''' gRecordUpdated over gRecordUpdateCount while sending. CancelEvent reports that a step
    ''' stopped on gCancel or on a missing connection.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Asks QuickBooks for the class list restricted to three elements and returns the parsed
    ''' QBClass items without writing to the database. The result is never Nothing: on a cancel, an
    ''' empty reply, a QuickBooks error or an exception it is empty or holds what was parsed before
    ''' the failure.
    ''' </summary>
    Public Function GetClassesNameFromQB() As List(Of QBClass)
        Dim TableList As New List(Of String)
        Try
            ' A fresh list is made before the first cancel check, so cancelling returns an empty
            ' list rather than records left over from an earlier operation.
            qbclassList = New List(Of QBClass)
            RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Classes name...")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return qbclassList
            End If
            'Filters
            'no filters
            'fields to be retrieved
            TableList.Add("Name")
            ' The three names go out as IncludeRetElement values, so each ClassRet in the reply is
            ' expected to carry only Name, Sublevel and FullName. WalkClassRet leaves any element
            ' it does not find at the QBClass default, ListID included.
            TableList.Add("Sublevel")
            TableList.Add("FullName")
            SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", TableList)
            RaiseEvent StatusEvent("QuickBooks Queried: Classes name retrieved")
            ' This check comes after the request has gone out, so a cancel here discards the reply
            ' without parsing it.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return qbclassList
            End If
            ' An empty reply leaves nothing to parse; the log entry uses whatever gStatusMessage
            ' holds at this point.
            If gResponse = "" Then
                glog.LogEntry(gError, "Class: " + gStatusMessage, gMyName, False)
                Return qbclassList
            End If
            'parse response 
            GetAttributes(TableNameQB)
            ' Status "0" is the only case that is parsed. The exact message compared next marks a
            ' query that matched nothing, so an empty class list is logged as a warning while any
            ' other status is logged as an error.
            If gStatusCode = "0" Then
                WalkClassQueryRs(qbclassList)
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Class is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error GetClassesNameFromQB Class Table. " + gStatusMessage, gMyName, False)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetClassesNameFromQB Class Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetClassesNameFromQB", ex.Message, "", Nothing)
        End Try
        Return qbclassList
    End Function

    ''' <summary>
    ''' Full reload: counts the classes in QuickBooks, fetches them all, parses them, clears the
    ''' table in "del" mode and writes every record. Returns True only after the writer finishes
    ''' without a cancel. A zero count, an empty reply, a non-zero status, a cancel, a missing
    ''' connection or an exception return False; the zero-count and status cases are logged at the
    ''' end.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Class Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Class Table.")
            gRecordSent = 0
            qbclassList = New List(Of QBClass)
            '1. get record count
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The count is read back from gRetCount as text. A value of "0" skips the fetch and
            ' falls through to the status logging below, so an empty class list makes Populate
            ' return False.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then
                '2. get class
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

                If gResponse = "" Then
                    glog.LogEntry(gError, "Class: " + gStatusMessage, gMyName, False)
                    Return False
                End If
                'parse response
                GetAttributes(TableNameQB)
                ' Any non-zero status skips writing and drops to the same status logging used for
                ' a zero count.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    'call function Walk<TableObject>QueryRs
                    WalkClassQueryRs(qbclassList)
                    'send response to database table
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the total the writers report through RecordEvent, and
                    ' gRecordSent counts up from 0 as each item is handled. For example, 40 parsed
                    ' classes give events 1/40 through 40/40, each raised before that item's SQL
                    ' runs.
                    gtotalRecord = qbclassList.Count
                    gRecordSent = 0
                    'append data to db
                    AppendStartQuery(TableNameDB)
                    ' A failed connection raises CancelEvent as well as logging, even though
                    ' gCancel was not set.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Class Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Only the "del" append mode clears anything. Any other mode keeps existing
                    ' rows and relies on the writers' per-row existence check to choose between
                    ' update and insert.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        'create table
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        'delete record belongs to company
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' Because gCreateTablesFromScratch is Boolean, "del" always runs one of the
                    ' two clearing calls above, so TableCleared is True exactly when a clearing
                    ' call has just run. SendResponseToDatabase catches its own exceptions, so the
                    ' reset on the next line always runs and later refreshes or updates see False.
                    TableCleared = (gAppendData = "del")
                    SendResponseToDatabase()
                    TableCleared = False
                    ' A cancel inside the writer returns here without AppendEndQuery; rows written
                    ' before the cancel stay in the table.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' Reached for a zero record count or a non-zero status from the fetch. The comparison
            ' is exact, so any other wording of the no-match message is logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Class is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Populating Class Table. " + gStatusMessage, gMyName, False)
            End If
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Class Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental sync: first deletes rows for classes QuickBooks reports as deleted, then
    ''' requests changed classes through SendRequestToQB_RefreshOperation and writes them. Nothing
    ''' is cleared or created and TableCleared stays False, so whether each row is looked up before
    ''' writing depends only on gSupportUserDataField and gAppendData. Returns True only when the
    ''' changed records were written without a cancel.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Class Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Class Table.")
            gRecordSent = 0
            qbclassList = New List(Of QBClass)
            '1. get record count
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            '2. get class
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'handles deleted or inactive records first from quickbooks.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Class: " + gStatusMessage, gMyName, False)
                Return False
            End If
            'parse response
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                'call function Walk<TableObject>QueryRs
                WalkClassQueryRs(qbclassList)
                'send response to database table
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = qbclassList.Count
                gRecordSent = 0
                'Refreshing from Quickbooks does not involve create tables from scratch or append
                SendResponseToDatabase()
                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' Any status other than "0" returns False, but the two no-match messages are
                ' logged only as information. The first is reworded as nothing having changed; the
                ' second is logged as it stands.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "Class table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                ElseIf gStatusMessage = "Class table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Else
                    glog.LogEntry(gError, "Error Refreshing Class table. " + gStatusMessage, gMyName, False)
                End If
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Class table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted class records and parses the reply with
    ''' WalkListDeletedRetQueryRs. Then, for each entry of gListDeletedRetList, it deletes the
    ''' database row with that ListID. An exception is logged and recorded, not rethrown.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        'when refresh, we send two kind of request to query the list from qb. One for deleted list and one for records added or modified from qb.
        'the answer for deleted list goes here.
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            ' Any non-zero status skips the deletion loop without a log entry.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                'call function delete from TableNameDB
                Dim UpdatedFlaginDB As Boolean = False
                For Each recordList As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, recordList.ListID, UpdatedFlaginDB)
                    'we only log or display updated record deleted
                    If UpdatedFlaginDB = True Then
                        glog.LogEntry(gInfo, recordList.PrintData, "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Class table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends database rows back to QuickBooks. It loads the rows waiting to be updated, then the
    ''' rows waiting to be added, and sends each as a mod or add request with its own request ID.
    ''' Per-record failures are logged and recorded but do not stop the loop, so True only means the
    ''' loop finished. False comes from a cancel before sending or from an exception outside the
    ''' per-record handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Class table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Class table.")
            gRecordSent = 0
            Dim RequestID As Integer = 1
            ' Both lists start empty for each run. AddRecords and ModRecords append to them
            ' together, so an index in one refers to the same record in the other.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            'qbclassList is intended to store only records needs updating to quickbooks or adding to quickbooks
            qbclassList = New List(Of QBClass)

            ' get records needs updating
            ' put records to update on the list
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    'Here build you qb object. Do not use reflection.
                    Dim RecordUpdate As New QBClass
                    ' The loop below chooses add or mod from the Operation value on each object
                    ' built here.
                    RecordUpdate.SetDataFromDB(dataReaderObject)
                    qbclassList.Add(RecordUpdate)
                Loop
                dataReaderObject.Close()
            End If
            'add records to add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    'Here build you qb object. Do not use reflection.
                    Dim RecordUpdate As New QBClass
                    RecordUpdate.SetDataFromDB(dataReaderObject)
                    qbclassList.Add(RecordUpdate)
                Loop
                dataReaderObject.Close()
            End If
            ' The cancel check comes after both readers are closed, so cancelling here leaves no
            ' reader open.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' For Each takes qbclassList once, so when AddRecords or ModRecords replace the field
            ' with a new list during a database refresh, this loop keeps walking the list it
            ' started with. RequestID rises by one per element, failed or not: three rows get IDs
            ' 1, 2 and 3 even if the second throws. A row whose Operation is neither "add" nor
            ' "update" is skipped but still uses up an ID.
            For Each element In qbclassList
                Try
                    ' These globals are set before each call because AddRecords and ModRecords
                    ' read them. gIDKEYUpdating keys the error records, and gUserData is put back
                    ' on the record QuickBooks returns.
                    gIDKEYUpdating = element.ListID
                    gUserData = element.UserData
                    If element.Operation = "add" Then AddRecords(element, RequestID)
                    If element.Operation = "update" Then ModRecords(element, RequestID)

                    RequestID = RequestID + 1
                Catch ex As Exception
                    RequestID = RequestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Class table. ListID:" + element.ListID + ". " + ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                End Try

            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' The reader is a shared field, so the catch closes it when an exception leaves it
            ' open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Class table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Validates one row, builds and sends an add request, stores the request and reply, and counts
    ''' a success. On success with gRefreshDatabase, the record QuickBooks returns replaces the row
    ''' kept under the local ListID. On a QuickBooks error the row's operation field is set and an
    ''' error recorded; a failed validation is only logged and recorded.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempQBClass As QBClass, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim CheckBeforeSend As String = ""
            ' An empty string from CheckBeforeSend_AddRq means the row can be sent. Any other text
            ' is the reason it cannot, and it is stored in place of a response below.
            CheckBeforeSend = _tempQBClass.CheckBeforeSend_AddRq
            If CheckBeforeSend = "" Then
                ' Header, record body and footer are built in this order before gXmlBuilder sends
                ' the request. A non-empty result from BuildXml_AddRq ends the method before
                ' anything is sent or added to the XML lists.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                If _tempQBClass.BuildXml_AddRq() <> "" Then Exit Sub
                BuildXmlTableFooterAddRq(TableNameQB)
                ' NewSendRequest returns the reply text, which becomes gResponse for the parse,
                ' the success test and the stored response below.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult takes the QuickBooks error text when there is one and otherwise
                ' the status severity. A refreshed success overwrites it with "Added" further
                ' down.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request text is read back from the builder after sending. Both entries are
                ' keyed by the ListID the row had before sending, not by any ListID QuickBooks
                ' returns.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, gResponse))
                'Here you have to read the QueryRs response in order to add the ListID to your database.

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase the returned record is written back. Otherwise only
                    ' QuickBooks changes and the database row stays as it was, local ListID
                    ' included.
                    If gRefreshDatabase Then
                        Dim UpdatedFlag As Boolean = False
                        ' rebuild object to save the updated EdiSequence and/or TxnNumber
                        qbclassList = New List(Of QBClass)
                        'set parameter Addrs to True or ModRs to True
                        WalkClassQueryRs(qbclassList, gResponse, True, False)
                        ' The class is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If qbclassList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                        ' WalkClassRet never reads UserData, so the value saved in gUserData
                        ' before the call is copied onto the returned record to keep it in the
                        ' database.
                        qbclassList.First.UserData = gUserData
                        'delete record from table
                        'because there is one record to delete, we do not need to know if DeletedFlag is true or false
                        DeleteListRecordFromDB(TableNameDB, _tempQBClass.ListID, UpdatedFlag)
                        'send response to database table
                        SendResponseToDatabase()
                        gOperationResult = "Added"
                        'Set OPeration field
                        SetOperationFieldListID(TableNameDB, qbclassList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    'add to error table list
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    'write to the log file
                    glog.LogEntry(gError, "Error adding record. Table: Class. " + gStatusMessage, gMyName, False)
                    'Set OPeration field
                    SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A row that fails the check gets an empty request and the check message as its
                ' response, so both XML lists still hold an entry for it. No operation field is
                ' set in this branch.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, CheckBeforeSend))

                glog.LogEntry(gError, "Class table. ListID: " + _tempQBClass.ListID + ". Error . " + CheckBeforeSend, gMyName, False)
                'add to error table list
                NewError(TableNameQB, "AddRecords", CheckBeforeSend, gIDKEYUpdating, Nothing)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Class table. ListID:" + _tempQBClass.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the AddRecords pattern for a mod request, adding a retry loop. When QuickBooks
    ''' answers with status 3200, the EditSequence from that reply is copied onto the record and the
    ''' request is rebuilt and resent under the same request ID. On a refreshed success the returned
    ''' record is passed to the writer without deleting any row first.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempQBClass As QBClass, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            Dim StatusCode = ""
            Dim CheckBeforeSend As String = ""
            CheckBeforeSend = _tempQBClass.CheckBeforeSend_ModRq
            If CheckBeforeSend = "" Then
                ' The loop ends on any status other than 3200, or returns early when
                ' BuildXml_ModRq fails. For example, a first reply of 3200 followed by 0 sends the
                ' request twice, the second time with the EditSequence taken from the first reply.
                Do While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    If _tempQBClass.BuildXml_ModRq() <> "" Then Exit Sub
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit Do
                    Else
                        'record is stale, you need to grab the EditSequence and resend the request
                        Dim TableList As New List(Of QBClass)
                        ' The 3200 reply is parsed as a mod response into a local list, so
                        ' qbclassList is untouched. The EditSequence of its first ClassRet
                        ' replaces the stale one before the next pass.
                        WalkClassQueryRs(TableList, gResponse, False, True)
                        _tempQBClass.EditSequence = TableList.First.EditSequence
                    End If
                Loop
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request and reply stored are those of the last pass through the retry loop;
                ' earlier 3200 exchanges are not kept.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' "Updated" is set whether or not the database is refreshed, unlike
                    ' AddRecords, which sets "Added" only in its refresh branch.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        'Here you have to read the QueryRs response in order to add the ListID to your database.
                        qbclassList = New List(Of QBClass)
                        'set parameter Addrs to True or ModRs to True
                        WalkClassQueryRs(qbclassList, gResponse, False, True)
                        ' UserData is restored for the same reason as in AddRecords: the parser
                        ' does not read it from the reply.
                        qbclassList.First.UserData = gUserData
                        'send response to database table
                        SendResponseToDatabase()
                        SetOperationFieldListID(TableNameDB, qbclassList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    'add to error table list
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    'write to the log file
                    glog.LogEntry(gError, "Error modifying record. Table: Class. " + gStatusMessage, gMyName, False)
                    'Set OPeration field
                    SetOperationFieldListID(TableNameDB, _tempQBClass.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempQBClass.ListID, CheckBeforeSend))
                glog.LogEntry(gError, "Class table. ListID: " + _tempQBClass.ListID + ". Error . " + CheckBeforeSend, gMyName, False)
                NewError(TableNameQB, "ModRecords", CheckBeforeSend, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Class table. ListID:" + _tempQBClass.ListID + ". " + ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every item of qbclassList through the writer for gDatabaseSchema.DbType, using that
    ''' writer's shared connection and command fields. Exceptions are logged and recorded here
    ''' rather than rethrown, so a failed write does not reach the caller; a cancel is seen only
    ''' through gCancel.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            ' SQL Server and Azure use the SqlClient writer. A DbType not listed here writes
            ' nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.Sqlserver
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Class Response to database. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    'send response to access database
    Private Sub AccessPopulate()
        ' Upserts each item of qbclassList into the class table through the shared Access
        ' connection. For each item it runs an existence count by ListID, then an UPDATE or an
        ' INSERT of the non-empty fields. Each item has its own Try, so a bad value or failed
        ' statement is logged with the SQL built so far and the loop moves on to the next item.
        Dim tempSQL As String = ""
        Dim CountSQL As String = ""
        Dim FieldsInsert As String = ""
        Dim ValuesInsert As String = ""
        ' RecordCount keeps its value between items and is changed only by the count query. The
        ' skip condition below does not depend on the item, so when the query is skipped for a
        ' run, RecordCount stays 0 and every item is inserted.
        Dim RecordCount As Object = 0
        For Each element In qbclassList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' A cancel returns after the items already written, and the caller then sees
                ' gCancel set.
                gRecordSent = gRecordSent + 1
                CountSQL = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'check for record existing
                If gSupportUserDataField = True Or gAppendData = "" Or (gAppendData = "del" And Not TableCleared) Then
                    tempSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(tempSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", element.ListID)
                    RecordCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If
                ' RecordCount is an Object compared late-bound, so the numeric type the provider
                ' returns for COUNT(*) does not matter. More than one matching row still takes the
                ' update path, and the WHERE clause updates them all.
                If RecordCount > 0 Then
                    ' Only TimeCreated is appended without a leading comma. When it is empty the
                    ' text reads "UPDATE class Set ,TimeModified=..." and the Replace below
                    ' removes that comma. LSData is always appended before the Replace, so the SET
                    ' list is never empty.
                    CountSQL = "UPDATE class Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If element.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Convert.ToBoolean and Integer.Parse turn the
                            ' reply text into typed values; one that cannot be parsed throws, and
                            ' the catch skips this item.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            CountSQL &= "TimeCreated=@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            CountSQL &= ",TimeModified=@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            CountSQL &= ",EditSequence=@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            CountSQL &= ",Name=@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            CountSQL &= ",FullName=@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            CountSQL &= ",IsActive=@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            CountSQL &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            CountSQL &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            CountSQL &= ",Sublevel=@Sublevel"
                        End If
                        ' LSData is emptied on every update and is never written on insert.
                        .Parameters.AddWithValue("@LSData", "")
                        CountSQL &= ",LSData=@LSData"
                        CountSQL = CountSQL.Replace("UPDATE class Set ,", "UPDATE class Set ")
                        ' UserData is appended after the Replace; by then LSData already follows
                        ' SET, so its leading comma is always needed. An empty UserData leaves the
                        ' stored value as it was.
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            CountSQL &= ",UserData=@UserData"
                        End If
                        ' OLE DB binds parameters by position, not by name, so each AddWithValue
                        ' above runs in the same order as its placeholder in the text, and @ListID
                        ' is added last to match the WHERE clause. If() turns a Nothing ListID
                        ' into an empty string.
                        .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        CountSQL &= " WHERE ListID=@ListID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count executed statements across the run and are
                    ' not reset in this class.
                    gRowsUpdated += 1
                Else
                    FieldsInsert = ""
                    ValuesInsert = ""
                    ' On insert every column, ListID included, is written only when its value is
                    ' non-empty, so empty fields fall back to the column defaults.
                    CountSQL = "INSERT INTO class ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If element.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", element.ListID)
                            FieldsInsert &= "ListID"
                            ValuesInsert &= "@ListID"
                        End If
                        If element.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            FieldsInsert &= ",TimeCreated"
                            ValuesInsert &= ",@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            FieldsInsert &= ",TimeModified"
                            ValuesInsert &= ",@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            FieldsInsert &= ",EditSequence"
                            ValuesInsert &= ",@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            FieldsInsert &= ",Name"
                            ValuesInsert &= ",@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            FieldsInsert &= ",FullName"
                            ValuesInsert &= ",@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            FieldsInsert &= ",IsActive"
                            ValuesInsert &= ",@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            FieldsInsert &= ",ParentRef_ListID"
                            ValuesInsert &= ",@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            FieldsInsert &= ",ParentRef_FullName"
                            ValuesInsert &= ",@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            FieldsInsert &= ",Sublevel"
                            ValuesInsert &= ",@Sublevel"
                        End If
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            FieldsInsert &= ",UserData"
                            ValuesInsert &= ",@UserData"
                        End If
                        ' TrimStart removes the leading comma left when ListID is empty: a
                        ' FieldsInsert of ",Name,FullName" becomes "Name,FullName", and
                        ' ValuesInsert is trimmed the same way so the two lists stay aligned.
                        CountSQL &= FieldsInsert.TrimStart(","c) & " ) VALUES ( " & ValuesInsert.TrimStart(","c) & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The catch disposes the shared command and logs the SQL built so far, which is
                ' empty when the count query itself failed, because CountSQL is reset before it.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" + element.ListID + ". " + CountSQL + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    'send response to sql database
    Private Sub SQLServerPopulate()
        ' Same upsert as AccessPopulate through the shared SqlClient connection, used for both SQL
        ' Server and Azure. SqlClient binds the @ names by name, so parameter order does not
        ' matter here, though it matches the other writers.
        Dim tempSQL As String = ""
        Dim CountSQL As String = ""
        Dim FieldsInsert As String = ""
        Dim ValuesInsert As String = ""
        Dim RecordCount As Object = 0
        For Each element In qbclassList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1
                CountSQL = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'check for record existing
                If gSupportUserDataField = True Or gAppendData = "" Or (gAppendData = "del" And Not TableCleared) Then
                    tempSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(tempSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", element.ListID)
                    ' SQL Server returns COUNT(*) as an Int32 inside the Object, which the
                    ' late-bound comparison below reads directly.
                    RecordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                If RecordCount > 0 Then
                    CountSQL = "UPDATE class Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If element.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            CountSQL &= "TimeCreated=@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            CountSQL &= ",TimeModified=@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            CountSQL &= ",EditSequence=@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            CountSQL &= ",Name=@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            CountSQL &= ",FullName=@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            CountSQL &= ",IsActive=@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            CountSQL &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            CountSQL &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            CountSQL &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        CountSQL &= ",LSData=@LSData"
                        ' As in the Access writer, the Replace drops the comma left when
                        ' TimeCreated is empty, and LSData keeps the SET list non-empty.
                        CountSQL = CountSQL.Replace("UPDATE class Set ,", "UPDATE class Set ")
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            CountSQL &= ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        CountSQL &= " WHERE ListID=@ListID"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    FieldsInsert = ""
                    ValuesInsert = ""
                    CountSQL = "INSERT INTO class ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If element.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", element.ListID)
                            FieldsInsert &= "ListID"
                            ValuesInsert &= "@ListID"
                        End If
                        If element.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            FieldsInsert &= ",TimeCreated"
                            ValuesInsert &= ",@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            FieldsInsert &= ",TimeModified"
                            ValuesInsert &= ",@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            FieldsInsert &= ",EditSequence"
                            ValuesInsert &= ",@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            FieldsInsert &= ",Name"
                            ValuesInsert &= ",@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            FieldsInsert &= ",FullName"
                            ValuesInsert &= ",@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            FieldsInsert &= ",IsActive"
                            ValuesInsert &= ",@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            FieldsInsert &= ",ParentRef_ListID"
                            ValuesInsert &= ",@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            FieldsInsert &= ",ParentRef_FullName"
                            ValuesInsert &= ",@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            FieldsInsert &= ",Sublevel"
                            ValuesInsert &= ",@Sublevel"
                        End If
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            FieldsInsert &= ",UserData"
                            ValuesInsert &= ",@UserData"
                        End If
                        ' Leading commas are trimmed from both lists so an empty ListID does not
                        ' leave the column list starting with a comma.
                        CountSQL &= FieldsInsert.TrimStart(","c) & " ) VALUES ( " & ValuesInsert.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" + element.ListID + ". " + CountSQL + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    'send response to mysql database
    Private Sub MySQLServerPopulate()
        ' Same upsert through the shared MySQL connection, with the same @ placeholders that
        ' MySqlClient accepts.
        Dim tempSQL As String = ""
        Dim CountSQL As String = ""
        Dim FieldsInsert As String = ""
        Dim ValuesInsert As String = ""
        Dim RecordCount As Object = 0
        For Each element In qbclassList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1
                CountSQL = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'check for record existing
                If gSupportUserDataField = True Or gAppendData = "" Or (gAppendData = "del" And Not TableCleared) Then
                    tempSQL = "SELECT COUNT(*) FROM class WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(tempSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", element.ListID)
                    ' MySQL returns COUNT(*) as a 64-bit integer, which the late-bound comparison
                    ' below treats like the Int32 from the other providers.
                    RecordCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                If RecordCount > 0 Then
                    CountSQL = "UPDATE class Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If element.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            CountSQL &= "TimeCreated=@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            CountSQL &= ",TimeModified=@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            CountSQL &= ",EditSequence=@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            CountSQL &= ",Name=@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            CountSQL &= ",FullName=@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            CountSQL &= ",IsActive=@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            CountSQL &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            CountSQL &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            CountSQL &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        CountSQL &= ",LSData=@LSData"
                        CountSQL = CountSQL.Replace("UPDATE class Set ,", "UPDATE class Set ")
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            CountSQL &= ",UserData=@UserData"
                        End If
                        ' The @ListID parameter and the WHERE clause are appended last, after the
                        ' optional UserData, in the same way as in the other writers.
                        .Parameters.AddWithValue("@ListID", If(element.ListID, ""))
                        CountSQL &= " WHERE ListID=@ListID"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    FieldsInsert = ""
                    ValuesInsert = ""
                    CountSQL = "INSERT INTO class ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If element.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", element.ListID)
                            FieldsInsert &= "ListID"
                            ValuesInsert &= "@ListID"
                        End If
                        If element.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(element.TimeCreated))
                            FieldsInsert &= ",TimeCreated"
                            ValuesInsert &= ",@TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(element.TimeModified))
                            FieldsInsert &= ",TimeModified"
                            ValuesInsert &= ",@TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", element.EditSequence)
                            FieldsInsert &= ",EditSequence"
                            ValuesInsert &= ",@EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.AddWithValue("@Name", element.Name)
                            FieldsInsert &= ",Name"
                            ValuesInsert &= ",@Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", element.FullName)
                            FieldsInsert &= ",FullName"
                            ValuesInsert &= ",@FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(element.IsActive))
                            FieldsInsert &= ",IsActive"
                            ValuesInsert &= ",@IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", element.ParentRef_ListID)
                            FieldsInsert &= ",ParentRef_ListID"
                            ValuesInsert &= ",@ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", element.ParentRef_FullName)
                            FieldsInsert &= ",ParentRef_FullName"
                            ValuesInsert &= ",@ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(element.Sublevel))
                            FieldsInsert &= ",Sublevel"
                            ValuesInsert &= ",@Sublevel"
                        End If
                        If element.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", element.UserData)
                            FieldsInsert &= ",UserData"
                            ValuesInsert &= ",@UserData"
                        End If
                        CountSQL &= FieldsInsert.TrimStart(","c) & " ) VALUES ( " & ValuesInsert.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' A failed item is logged with its ListID and partial SQL, and the loop continues
                ' with the next item.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" + element.ListID + ". " + CountSQL + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    'send response to oracle database
    Private Sub OraclePopulate()
        ' Same upsert through the shared Oracle connection with :name placeholders. Unlike the
        ' other writers, IsActive and Sublevel go in as the text from the reply rather than
        ' converted to Boolean and Integer.
        Dim tempSQL As String = ""
        Dim CountSQL As String = ""
        Dim FieldsInsert As String = ""
        Dim ValuesInsert As String = ""
        Dim RecordCount As Object = 0
        For Each element In qbclassList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1
                CountSQL = ""
                RaiseEvent StatusEvent("Sending to database: Class")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'check for record existing
                If gSupportUserDataField = True Or gAppendData = "" Or (gAppendData = "del" And Not TableCleared) Then
                    tempSQL = "SELECT COUNT(*) FROM class WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(tempSQL, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", element.ListID))
                    ' Oracle returns COUNT(*) as a decimal number, which the late-bound comparison
                    ' below still treats as numeric.
                    RecordCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                If RecordCount > 0 Then
                    CountSQL = "UPDATE class Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        ' OracleCommand binds by position unless BindByName is set, which this
                        ' code does not do, so parameters are added in the order their
                        ' placeholders appear and ListID comes last.
                        .Parameters.Clear()
                        If element.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(element.TimeCreated)))
                            CountSQL &= "TimeCreated=:TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(element.TimeModified)))
                            CountSQL &= ",TimeModified=:TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", element.EditSequence))
                            CountSQL &= ",EditSequence=:EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", element.Name))
                            CountSQL &= ",Name=:Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", element.FullName))
                            CountSQL &= ",FullName=:FullName"
                        End If
                        If element.IsActive <> "" Then
                            ' IsActive is passed as the string from the reply, not as a Boolean,
                            ' so a value the other writers would reject in Convert.ToBoolean
                            ' reaches the database here.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", element.IsActive))
                            CountSQL &= ",IsActive=:IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", element.ParentRef_ListID))
                            CountSQL &= ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", element.ParentRef_FullName))
                            CountSQL &= ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            ' Sublevel is passed as text as well, so no Integer.Parse failure can
                            ' skip an item in this writer.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", element.Sublevel))
                            CountSQL &= ",Sublevel=:Sublevel"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        CountSQL &= ",LSData=:LSData"
                        CountSQL = CountSQL.Replace("UPDATE class Set ,", "UPDATE class Set ")
                        If element.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", element.UserData))
                            CountSQL &= ",UserData=:UserData"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(element.ListID, "")))
                        CountSQL &= " WHERE ListID=:ListID"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    FieldsInsert = ""
                    ValuesInsert = ""
                    CountSQL = "INSERT INTO class ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If element.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", element.ListID))
                            FieldsInsert &= "ListID"
                            ValuesInsert &= ":ListID"
                        End If
                        If element.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(element.TimeCreated)))
                            FieldsInsert &= ",TimeCreated"
                            ValuesInsert &= ",:TimeCreated"
                        End If
                        If element.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(element.TimeModified)))
                            FieldsInsert &= ",TimeModified"
                            ValuesInsert &= ",:TimeModified"
                        End If
                        If element.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", element.EditSequence))
                            FieldsInsert &= ",EditSequence"
                            ValuesInsert &= ",:EditSequence"
                        End If
                        If element.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", element.Name))
                            FieldsInsert &= ",Name"
                            ValuesInsert &= ",:Name"
                        End If
                        If element.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", element.FullName))
                            FieldsInsert &= ",FullName"
                            ValuesInsert &= ",:FullName"
                        End If
                        If element.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", element.IsActive))
                            FieldsInsert &= ",IsActive"
                            ValuesInsert &= ",:IsActive"
                        End If
                        If element.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", element.ParentRef_ListID))
                            FieldsInsert &= ",ParentRef_ListID"
                            ValuesInsert &= ",:ParentRef_ListID"
                        End If
                        If element.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", element.ParentRef_FullName))
                            FieldsInsert &= ",ParentRef_FullName"
                            ValuesInsert &= ",:ParentRef_FullName"
                        End If
                        If element.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", element.Sublevel))
                            FieldsInsert &= ",Sublevel"
                            ValuesInsert &= ",:Sublevel"
                        End If
                        If element.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", element.UserData))
                            FieldsInsert &= ",UserData"
                            ValuesInsert &= ",:UserData"
                        End If
                        ' The column and value lists are trimmed the same way as in the other
                        ' writers, here with : placeholders.
                        CountSQL &= FieldsInsert.TrimStart(","c) & " ) VALUES ( " & ValuesInsert.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = CountSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" + element.ListID + ". " + CountSQL + " " + ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses a reply into QBClass items appended to the given list. The text comes from _Response
    ''' when it is non-empty, otherwise from gResponse. _AddRs takes precedence over _ModRs in
    ''' choosing the response element, and with neither set the query response element is used.
    ''' Errors are logged and recorded, leaving the list with whatever was added before the failure.
    ''' </summary>
    Private Sub WalkClassQueryRs(ByVal _qbclassList As List(Of QBClass), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing Class Response.", gMyName, False)
            Dim doc As New XmlDocument
            If _Response <> "" Then
                ' LoadXml throws on malformed text; the catch below logs it and nothing is added
                ' to the list.
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If
            Dim nodelist As XmlNodeList
            If _AddRs Then
                nodelist = doc.GetElementsByTagName("ClassAddRs")
            ElseIf _ModRs Then
                nodelist = doc.GetElementsByTagName("ClassModRs")
            Else
                nodelist = doc.GetElementsByTagName("ClassQueryRs")
            End If

            ' A reply with no matching response element adds nothing. Only the first match is
            ' kept, in the shared gResponseNode.
            If nodelist.Count > 0 Then
                'only one child <ClassQueryRs requestID="0" statusCode="0" statusSeverity="Info" statusMessage="Status OK">
                gResponseNode = nodelist.Item(0)
                ' The sign test uses the global gStatusCode from the caller's earlier parse step,
                ' not the status on this node. In the retry path of ModRecords it is "3200", so
                ' the ClassRet is still read.
                If Convert.ToInt32(gStatusCode) < 0 Then
                    Exit Sub
                Else
                    ' The // path searches from the document root, not only under gResponseNode,
                    ' so every ClassRet in the reply is collected regardless of which response
                    ' element matched.
                    Dim ReturnNodeList As XmlNodeList = gResponseNode.SelectNodes("//ClassRet")
                    For i As Integer = 0 To ReturnNodeList.Count - 1
                        Dim ClassRet As XmlNode = ReturnNodeList.Item(i)
                        WalkClassRet(ClassRet, _qbclassList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Class Table." + ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one QBClass from a ClassRet node and appends it to the caller's list; the list is a
    ''' reference type, so the addition reaches the caller even though it is passed ByVal. Each
    ''' child element is copied only when present, so missing ones keep the QBClass defaults, and
    ''' UserData is never read from the reply.
    ''' </summary>
    Private Sub WalkClassRet(ByVal ClassRet As XmlNode, ByVal _qbclassList As List(Of QBClass))
        Try
            If ClassRet Is Nothing Then
                Exit Sub
            End If

            Dim tempQBClass As New QBClass
            'fill temptype
            With tempQBClass
                If ClassRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = ClassRet.SelectSingleNode("./ListID").InnerText
                If ClassRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = ClassRet.SelectSingleNode("./TimeCreated").InnerText
                If ClassRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = ClassRet.SelectSingleNode("./TimeModified").InnerText
                If ClassRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ClassRet.SelectSingleNode("./EditSequence").InnerText
                If ClassRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = ClassRet.SelectSingleNode("./Name").InnerText
                If ClassRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = ClassRet.SelectSingleNode("./FullName").InnerText
                If ClassRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = ClassRet.SelectSingleNode("./IsActive").InnerText
                ' ParentRef fields are read only inside an existing ParentRef element, so a
                ' ClassRet without one leaves both ParentRef fields unset.
                If ClassRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If ClassRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = ClassRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If ClassRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = ClassRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If
                If ClassRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = ClassRet.SelectSingleNode("./Sublevel").InnerText
            End With
            ' An exception while reading a node skips only this record, because it is caught here
            ' and the caller's loop goes on to the next ClassRet.
            _qbclassList.Add(tempQBClass)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
