' Copies QuickBooks price levels and their per-item price lines into a relational database, and
' sends rows marked locally for insert, update or delete back to QuickBooks. Populate and
' RefreshFromQB query QuickBooks, parse the reply through WalkPriceLevelQueryRs into
' priceLevelList, and hand that list to SendResponseToDatabase, which picks the Access, SQL
' Server, MySQL or Oracle writer. RefreshFromQB first removes rows for list records that
' QuickBooks reports as deleted. UpdateQB reads pending rows and their child lines into
' priceLevelListToUpd and routes each one to DeleteRecords, AddRecords or ModRecords, which can
' rewrite the database from the QuickBooks reply through the same parser and writers. Most state
' passes through globals such as gResponse, gStatusCode, gCancel and the record counters, so each
' request helper must run before the code that reads its results.
Imports Enumerations
Imports System.Xml



''' <summary>
''' The class keeps only the two lists and the refresh flag of its own; the connections, commands,
''' counters, reply text and cancel flag it works with are globals declared outside it.
''' </summary>
Public Class PriceLevels


    ''' <summary>
    ''' Name passed to the QuickBooks request helpers, the trace calls and every NewError entry. The
    ''' reply tags the parser looks for (PriceLevelQueryRs, PriceLevelAddRs, PriceLevelModRs,
    ''' PriceLevelRet) are spelled out separately in WalkPriceLevelQueryRs.
    ''' </summary>
    Public Const TableNameQB As String = "PriceLevel"
    ''' <summary>
    ''' Table name handed to the database helpers. The SQL text in the four writers spells
    ''' pricelevel and pricelevelperitemret literally, so renaming the table means changing both
    ''' this constant and those strings.
    ''' </summary>
    Public Const TableNameDB As String = "pricelevel"
    ''' <summary>
    ''' Passed alongside TableNameQB to each QuickBooks request helper so it can tell which list
    ''' type is being queried.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.qbPriceLevel
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Working buffer that the parser fills and the writers read. Populate and RefreshFromQB
    ''' replace it with a new list, and AddRecords and ModRecords replace it again with the single
    ''' record from each reply, so it always holds only the latest parse.
    ''' </summary>
    Public priceLevelList As New List(Of PriceLevel)
    ''' <summary>
    ''' Pending local changes gathered by UpdateQB; each entry carries its Operation value and,
    ''' after the child pass in UpdateQB, its per-item lines.
    ''' </summary>
    Public priceLevelListToUpd As New List(Of PriceLevel)
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Progress text for the caller, raised at each stage and once for every record the writers
    ''' send.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Carries a running count and a total whose meaning depends on the stage: rows sent against
    ''' gtotalRecord in the writers, lines written for one price level in the per-item pass, or
    ''' added, updated and deleted records against the counts read in UpdateQB.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when gCancel is seen; the method returns right after, and rows already written or
    ''' records already sent to QuickBooks stay as they are.
    ''' </summary>
    Public Event CancelEvent()


    ''' <summary>
    ''' Full load: counts price levels in QuickBooks, queries them, parses the reply, and writes
    ''' every one, after clearing or rebuilding the table when gAppendData is "del". Returns True
    ''' only when the rows were sent and AppendEndQuery ran; a zero count, an empty reply, a
    ''' non-zero status, a cancel or an exception all give False.
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating PriceLevel Table.", gMyName)
            RaiseEvent StatusEvent("Populating PriceLevel Table.")

            ' Counters are reset so the writers' RecordEvent numbering starts at 1 for this run,
            ' and the list is replaced so records from an earlier run are not written again.
            gRecordSent = 0
            priceLevelList = New List(Of PriceLevel)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between stages, so a cancel asked for while a request is running
            ' takes effect at the next check, with nothing written yet.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Sets gRetCount. When it is "0" the query is skipped entirely and control falls
            ' through to the status message checks near the end of the method.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query; the reply lands in gResponse and the status details in the
                ' globals read just below, so nothing that touches those globals may run in
                ' between.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty gResponse means no reply text came back from the request;
                ' gStatusMessage holds the reason that is logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' GetAttributes is read here through gStatusCode; any value other than "0" skips
                ' parsing and writing and ends in the message checks below.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then

                    ' The trace runs before the parse, while gResponse still holds the whole query
                    ' reply.
                    TracePopulateSave(TableNameQB, "")

                    ' Fills priceLevelList from gResponse. A parse error is logged inside the
                    ' walker and leaves the list with whatever was read before it, and the write
                    ' below still goes ahead with that list.
                    WalkPriceLevelQueryRs(priceLevelList)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is the total the writers pass in RecordEvent; for example 12
                    ' parsed price levels give progress from 1 of 12 to 12 of 12.
                    gtotalRecord = priceLevelList.Count
                    gRecordSent = 0

                    ' The connection is opened before the table is cleared below. A failed
                    ' connection is reported to listeners through CancelEvent as well as the log.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating PriceLevel Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Creating line insert  
                    AppendStartQuery(TableNameDB)

                    ' With "del" the old rows are removed before any insert: CreateTable rebuilds
                    ' the table when gCreateTablesFromScratch is set, otherwise DeleteRecordFromDB
                    ' clears it. Any other gAppendData value keeps the existing rows and lets the
                    ' writers decide between update and insert.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    'Sending request to database
                    SendResponseToDatabase()
                    ' The writers raise CancelEvent themselves when they see gCancel, so it is not
                    ' raised again here; on this path AppendEndQuery does not run and the result
                    ' is False.
                    If gCancel Then
                        Return False
                    End If

                    'Closing line insert    
                    AppendEndQuery(TableNameDB)

                    Return True
                End If

            End If

            ' This exact QuickBooks message means no price level matched the query, so it is
            ' logged as a warning instead of an error; the caller still gets False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "PriceLevel is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If

            ' Every other outcome that reaches this point, such as a zero count with a different
            ' message or a non-zero status code, is logged as an error with gStatusMessage.
            glog.LogEntry(gError, "Error Populating PriceLevel Table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating PriceLevel Table. " & ex.Message, gMyName)
            ' NewError adds the failure to the run's error records in addition to the log entry
            ' above.
            NewError(TableNameQB, "Error Populating PriceLevel Table. ", ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Incremental load: applies QuickBooks deletions to the database, queries price levels through
    ''' the refresh request, and writes them with mRefreshing set so every row is matched by ListID
    ''' and then updated or inserted. Returns True only when the write ran to the end without a
    ''' cancel.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing PriceLevel Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing PriceLevel Table.")

            gRecordSent = 0
            priceLevelList = New List(Of PriceLevel)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Unlike Populate there is no count query on this path, so the first stage text is
            ' followed directly by the cancel check.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions are applied before the refresh query. Errors inside are logged and not
            ' rethrown, so the refresh goes on even if that step fails.
            HandlesDeletedListFromQB()

            ' The refresh variant of the request helper; which records it selects is decided
            ' inside that helper, and the rest of this method only reads its reply.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "PriceLevel: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then

                ' The trace runs before the parse, as in Populate, while gResponse holds the
                ' refresh reply.
                TraceRefreshSave(TableNameQB)

                WalkPriceLevelQueryRs(priceLevelList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = priceLevelList.Count
                gRecordSent = 0

                'Sending request to database
                mRefreshing = True
                SendResponseToDatabase()
                ' SendResponseToDatabase catches its own exceptions, so this reset is reached
                ' after every write and the flag cannot carry over into a later Populate or add.
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                Return True
            End If

            ' In a refresh this message means no price level changed since the last run, so it is
            ' logged as information; False still tells the caller that nothing was written.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "PriceLevel table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            ' A second form of the same message, prefixed with the table name, is also treated as
            ' information rather than as an error.
            If gStatusMessage = "PriceLevel table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Refreshing PriceLevel table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing PriceLevel table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Asks QuickBooks for deleted list records of this type and removes, for each one, its
    ''' per-item rows and its price level row from the database. Errors are logged and added to the
    ''' error records but not rethrown, so RefreshFromQB continues.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()

        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' GetAttributesListDeleted sets gStatusCode for this reply; only "0" leads to the walk
            ' that fills gListDeletedRetList, and any other code leaves the database untouched.
            GetAttributesListDeleted()

            If gStatusCode = "0" Then

                WalkListDeletedRetQueryRs()

                ' bDelete is declared once before the loop and passed to every delete call; the
                ' log line for each deleted record follows the value it holds after that record's
                ' call.
                Dim bDelete As Boolean = False
                For Each _tempListDeletedRet As ListDeletedRet In gListDeletedRetList

                    ' Child rows go first, matched by the deleted price level's ListID, which the
                    ' walker stores in each line's PARENT_IDKEY when the lines are written.
                    DeleteChildRecordFromDB("pricelevelperitemret", _tempListDeletedRet.ListID)
                    DeleteListRecordFromDB(TableNameDB, _tempListDeletedRet.ListID, bDelete)

                    If (bDelete = True) Then
                        glog.LogEntry(gInfo, _tempListDeletedRet.PrintData(), "ListDeleted")
                    End If
                Next
            End If

        Catch ex As Exception
            ' A failure stops the loop at the record that threw; records already handled stay
            ' deleted from the database.
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB PriceLevel table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Pushes local changes to QuickBooks: reads rows marked for update, add and delete, loads each
    ''' row's per-item lines, then sends each record through ModRecords, AddRecords or DeleteRecords
    ''' by its Operation value. Returns False on a cancel or on an exception outside the per-record
    ''' loop; a failure on one record is logged and the loop moves on.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. PriceLevel table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. PriceLevel table.")

            ' gRecordSent restarts at 0; the writers called after successful adds and updates
            ' increment it again.
            gRecordSent = 0

            ' Each record gets its own request ID, one more than the previous record's whether
            ' that one succeeded or failed; with three pending rows the IDs are 1, 2 and 3.
            Dim _requestID As Integer = 1

            ' These lists collect one (ListID, text) pair per request and one per response for
            ' this run; the three helpers append to them in the same order.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            'Getting Insert, Update, Delete records
            priceLevelListToUpd = New List(Of PriceLevel)

            'looking for update records
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader is skipped. Each reader is closed before dataReaderObject is
            ' reassigned for the next query, so only one is open at a time.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim tempPriceLevel = New PriceLevel()
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                Loop
                dataReaderObject.Close()
            End If

            'Looking for Add Rec
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' Added rows are appended after the updated ones and deleted rows after those, so the
            ' processing loop below handles all updates first, then adds, then deletes.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim tempPriceLevel = New PriceLevel()
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                Loop
                dataReaderObject.Close()
            End If

            'Looking for Delete Rec
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read()
                    Dim tempPriceLevel = New PriceLevel()
                    tempPriceLevel.SetDataFromDB(dataReaderObject)
                    priceLevelListToUpd.Add(tempPriceLevel)
                Loop
                dataReaderObject.Close()
            End If
            'End geting Insert, Update, Delete records


            If gCancel Then
                ' Checked after all three readers are closed, so returning here leaves no reader
                ' open and nothing has been sent to QuickBooks yet.
                RaiseEvent CancelEvent()
                Return False
            End If

            'Child records
            For Each _tempPriceLevel In priceLevelListToUpd

                ' Child lines are read for every pending record, deletes included, matched by the
                ' record's ListID, and attached to that record's priceLevelPerItemRetList before
                ' any request is built.
                dataReaderObject = GetDataRecordsByTableChildName("pricelevelperitemret", _tempPriceLevel.ListID)

                Do While dataReaderObject.Read()
                    Dim tempPriceLevelPerItemRet = New PriceLevelPerItemRet()
                    tempPriceLevelPerItemRet.SetDataFromDB(dataReaderObject)
                    _tempPriceLevel.priceLevelPerItemRetList.Add(tempPriceLevelPerItemRet)
                Loop
                dataReaderObject.Close()

                ' Checked after the child reader for the record is closed, so a cancel here also
                ' sends nothing to QuickBooks.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Only to summary
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' These counts come from the table entry for gCurrentTableNameDB and serve only as
            ' totals in RecordEvent; for example the second successful add reports 2 of
            ' gRecordAddCount.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            'Processing records (deleted/Added/Updated)
            For Each _tempPriceLevel In priceLevelListToUpd

                Try

                    ' The helpers read these globals: gIDKEYUpdating tags their NewError entries,
                    ' and gUserData is copied onto the record parsed from the QuickBooks reply
                    ' before the database is rewritten.
                    gIDKEYUpdating = _tempPriceLevel.ListID
                    gUserData = _tempPriceLevel.UserData

                    ' The three checks are separate Ifs, but Operation holds a single value, so at
                    ' most one helper runs per record; any other value sends nothing and only uses
                    ' up a request ID.
                    If _tempPriceLevel.Operation = "delete" Then
                        DeleteRecords(_tempPriceLevel)
                    End If

                    If _tempPriceLevel.Operation = "add" Then
                        AddRecords(_tempPriceLevel, _requestID)
                    End If

                    If _tempPriceLevel.Operation = "update" Then
                        ModRecords(_tempPriceLevel, _requestID)
                    End If

                    _requestID += 1

                Catch ex As Exception
                    ' The ID is advanced on this path too, so a failed record never shares its
                    ' request ID with the next one.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks PriceLevel table. " & "ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Checked after each record; records already sent to QuickBooks stay sent, and
                ' TraceUpdateSave is skipped.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Reached only when every pending record was processed without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks PriceLevel table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes one price level in QuickBooks by ListID and, when status "0" comes back and
    ''' gRefreshDatabase is set, removes its rows from the database too. Failures are logged,
    ''' recorded with NewError and passed to SetOperationFieldListID instead of being thrown.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempPriceLevel As PriceLevel)
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If (gCancel) Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The lines below read gResponse, gResponseQBError and gStatusCode right after this
            ' call, so nothing that changes those globals may be placed in between.
            DeleteListRecordFromQB(_tempPriceLevel.ListID, TableNameQB)

            ' The request and response are recorded before the status check, so failed deletes
            ' appear in the lists as well; gResponseQBError is appended to the raw reply text.
            gRequestXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gResponse + gResponseQBError))

            ' Only status "0" counts as deleted here, while AddRecords and ModRecords accept any
            ' severity other than "Error".
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempPriceLevel.ListID, gMyName)

                ' Per-item rows go before the price level row, in the same order
                ' HandlesDeletedListFromQB uses.
                If gRefreshDatabase Then
                    Dim bDelete As Boolean = False
                    ' As in HandlesDeletedListFromQB, the pricelevelperitemret rows are removed
                    ' before the pricelevel row.
                    DeleteChildRecordFromDB("pricelevelperitemret", _tempPriceLevel.ListID)
                    DeleteListRecordFromDB(TableNameDB, _tempPriceLevel.ListID, bDelete)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempPriceLevel.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without gRefreshDatabase the QuickBooks delete stands but the database row
                    ' is left in place.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                ' The failure is recorded under gIDKEYUpdating, which UpdateQB set to this
                ' record's ListID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: PriceLevel. Record: " & _tempPriceLevel.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. PriceLevel table. " & "ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    ''' <summary>
    ''' Validates one pending row, sends it as an add request, and on success with gRefreshDatabase
    ''' replaces the row stored under its local ListID with the record parsed from the add reply.
    ''' Nothing is thrown to the caller; every failure is logged and recorded with NewError.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempPriceLevel As PriceLevel, ByVal _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _errMessage As String = ""

            ' An empty string from CheckBeforeSend_AddRq means the row may be sent; any other text
            ' is the reason, which is stored as the row's response instead of sending anything.
            _errMessage = _tempPriceLevel.CheckBeforeSend_AddRq()

            If _errMessage = "" Then

                ' Header, body and footer must be built in this order, with the same request ID,
                ' before NewSendRequest sends the assembled request.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty return from BuildXml_AddRq ends the method with nothing sent, logged
                ' or added to the request lists.
                If _tempPriceLevel.BuildXml_AddRq() <> "" Then    'Building the request with the data filled in an object in memory.
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)
                ' gResponse is overwritten with the add reply, which both GetAttributesFromAddRs
                ' and the parse below read.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                gRequestXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gResponse + gResponseQBError))

                ' Success means any severity other than "Error" together with a non-empty reply,
                ' so a reply with a warning severity still counts as added.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then

                        Dim bDelete As Boolean = False

                        ' priceLevelList is reused for the single returned record, so
                        ' SendResponseToDatabase writes only that price level and its lines.
                        priceLevelList = New List(Of PriceLevel)

                        ' The parser requires a PriceLevelAddRs element in this reply, and
                        ' gStatusCode must not be negative for any PriceLevelRet to be read.
                        WalkPriceLevelQueryRs(priceLevelList, gResponse, True)

                        ' First throws if the add response held no PriceLevelRet. The outer Catch
                        ' logs it, and the local row is kept, since it is deleted only below.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If priceLevelList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                        priceLevelList.First.UserData = gUserData
                        ' The row stored under the local ListID is removed before the write, so
                        ' the returned record, keyed by the ListID in the reply, takes its place
                        ' instead of sitting beside it.
                        DeleteListRecordFromDB(TableNameDB, _tempPriceLevel.ListID, bDelete)

                        ' mRefreshing is False here, so each writer runs its count query only when
                        ' gSupportUserDataField is set or gAppendData is empty; when it is skipped
                        ' the count starts at 0 and the record is inserted, which matches the
                        ' delete just done.
                        SendResponseToDatabase()

                        ' gOperationResult is set to "Added" only on this refresh path; without
                        ' gRefreshDatabase it keeps its earlier value.
                        gOperationResult = "Added"
                        ' Called with the ListID from the reply, so it acts on the row just
                        ' written rather than the deleted local one.
                        SetOperationFieldListID(TableNameDB, priceLevelList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: PriceLevel. " & gStatusMessage, gMyName)
                    ' On a failed add the local row keeps its local ListID and stays in the table.
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A row that fails validation gets an empty request text and the validation
                ' message as its response, keeping the two lists paired by ListID.
                gRequestXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, _errMessage))
                glog.LogEntry(gError, "PriceLevel table. " & "ListID: " & _tempPriceLevel.ListID & ". Error . " & _errMessage, gMyName)
                NewError(TableNameQB, "AddRecords", _errMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. PriceLevel table. " & "ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    ''' <summary>
    ''' Sends one pending row as a modify request and, on success with gRefreshDatabase, rewrites
    ''' the database row from the record in the reply. When the reply has status 3200, the
    ''' EditSequence from that reply is copied onto the row and the request is sent again under the
    ''' same request ID, repeating while 3200 comes back.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempPriceLevel As PriceLevel, ByVal _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _errMessage As String = ""
            Dim _operationResult As String = ""

            ' Same contract as the add check: an empty string means the row may be sent, other
            ' text is the reason it may not.
            _errMessage = _tempPriceLevel.CheckBeforeSend_ModRq()

            If _errMessage = "" Then

' Retry entry point; each pass rebuilds the whole request from _tempPriceLevel, after its
' EditSequence has been replaced by the value in the last reply.
ModError:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                If _tempPriceLevel.BuildXml_ModRq() <> "" Then    'Building the request with the data filled in an object in memory.
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)

                ' Example: the row holds EditSequence "100" and the reply carries a PriceLevelRet
                ' with "105"; the row takes "105" and the request is built and sent again. If the
                ' reply holds no PriceLevelRet, First throws and the outer Catch logs the record.
                If gStatusCode = "3200" Then
                    Dim tempCompareList As List(Of PriceLevel) = New List(Of PriceLevel)
                    WalkPriceLevelQueryRs(tempCompareList, gResponse, False, True)
                    _tempPriceLevel.EditSequence = tempCompareList.First.EditSequence
                    GoTo ModError
                End If

                ' gOperationResult first holds the QuickBooks error text, or the severity when
                ' there is none, and is replaced by "Updated" below when the update succeeds.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, gResponse + gResponseQBError))

                ' Same success rule as AddRecords: a non-empty reply whose severity is not
                ' "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then

                        ' The buffer is refilled with the record from the modify reply only, so
                        ' the write touches just this price level and its lines.
                        priceLevelList = New List(Of PriceLevel)

                        WalkPriceLevelQueryRs(priceLevelList, gResponse, False, True)

                        ' The local UserData is carried onto the parsed record, since the walker
                        ' never sets UserData from the reply.
                        priceLevelList.First.UserData = gUserData

                        ' The row exists already, so the writers must look it up and update it.
                        mRefreshing = True
                        SendResponseToDatabase()
                        mRefreshing = False

                        ' Acts on the ListID from the reply, which is the row the write just
                        ' matched.
                        SetOperationFieldListID(TableNameDB, priceLevelList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: PriceLevel. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempPriceLevel.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempPriceLevel.ListID, _errMessage))
                glog.LogEntry(gError, "PriceLevel table. " & "ListID: " & _tempPriceLevel.ListID & ". Error . " & _errMessage, gMyName)
                NewError(TableNameQB, "ModRecords", _errMessage, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. PriceLevel table. " & "ListID:" & _tempPriceLevel.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    ''' <summary>
    ''' Dispatches the write of priceLevelList to the writer chosen by gDatabaseSchema.DbType; each
    ''' writer reads the list and the shared counters directly.
    ''' </summary>
    Private Sub SendResponseToDatabase()

        Try

            ' SQL Server and Azure share one writer. Any other DbType writes nothing,
            ' and errors here are logged and added to the error list.
            Select Case gDatabaseSchema.DbType

                Case Enumerations.DatabaseType.Access
                    AccessPopulate()

                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()

                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()

                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()

                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()

            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending PriceLevel Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' Writes each price level in priceLevelList to Access through OleDb, updating rows whose
    ''' ListID already exists and inserting the rest, then rewrites the per-item lines when
    ''' gSupportSubTablesPopulate is set. A failure on one record is logged and the loop moves on to
    ''' the next.
    ''' </summary>
    Private Sub AccessPopulate()

        Dim stSQL As String = ""
        Dim stValues As String = ""
        Dim _comando As String = ""
        Dim _dataStringTemp As String = ""

        Dim _countRecRef As Object = 0
        'loading the attributes
        For Each li In priceLevelList

            Try

                If (gCancel) Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Incremented before the write so RecordEvent reports 1-based progress; a record
                ' that then fails is still counted as sent.
                gRecordSent = gRecordSent + 1

                _comando = ""

                RaiseEvent StatusEvent("Sending to database: PriceLevel")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Finding if there is an ID already in the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Counts the rows that already hold this ListID; a Nothing ListID is sent as
                    ' an empty string.
                    stSQL = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    commandAccess = New Data.OleDb.OleDbCommand(stSQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                    _countRecRef = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' When the count query is skipped (gSupportUserDataField False, gAppendData not
                ' empty and no refresh), _countRecRef keeps its value from the previous row, or 0
                ' for the first row. That value then decides between update and insert.
                ' ExecuteScalar returns a different numeric type for each provider, so the Object
                ' comparison does the conversion at run time.
                If _countRecRef > 0 Then        'Executing update file
                    ' OleDb binds parameters by position, not by name, so every AddWithValue below
                    ' must come in the same order as its placeholder in the SQL text, with @ListID
                    ' last for the WHERE clause.
                    _comando += "UPDATE pricelevel Set "
                    commandAccess = New Data.OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            ' Only non-empty values are set, so a field missing from the reply
                            ' leaves its stored column unchanged; Convert.ToDateTime parses with
                            ' the current culture, and text it cannot read throws into the Catch,
                            ' skipping the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _comando += "TimeCreated=@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _comando += ",TimeModified=@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _comando += ",EditSequence=@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _comando += ",Name=@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case; any
                            ' other text throws and the record goes to the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _comando += ",IsActive=@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _comando += ",PriceLevelType=@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            ' Convert.ToDecimal reads with the invariant culture's separators, so
                            ' "12.50" is read as 12.50 whatever the machine's culture.
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _comando += ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _comando += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _comando += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If


                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always reset to an empty string on update, which also makes
                        ' sure the SET list is never empty.
                        _comando += ",LSData=@LSData"
                        ' Example: with no TimeCreated the text begins "UPDATE pricelevel Set
                        ' ,TimeModified=" and the Replace drops the stray comma; when TimeCreated
                        ' is present the pattern never occurs and nothing changes.
                        _comando = _comando.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")


                        ' UserData is appended after the Replace, which is harmless because LSData
                        ' always comes before it in the SET list.
                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _comando += ",UserData=@UserData"
                        End If


                        .Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                        _comando += " WHERE ListID=@ListID"


                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count only statements that ran, since a throw
                    ' skips these increments.
                    gRowsUpdated += 1

                Else        'Executing insert

                    _dataStringTemp = ""
                    stValues = ""
                    ' Column names and placeholders are built in two parallel strings so the nth
                    ' column always lines up with the nth value and, for OleDb, with the nth
                    ' parameter added; ListID goes first without a leading comma.
                    _comando = "INSERT INTO pricelevel ( "
                    commandAccess = New Data.OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        If li.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", li.ListID)
                            _dataStringTemp += "ListID"
                            stValues += "@ListID"
                        End If

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _dataStringTemp += ",TimeCreated"
                            stValues += ",@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _dataStringTemp += ",TimeModified"
                            stValues += ",@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _dataStringTemp += ",EditSequence"
                            stValues += ",@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _dataStringTemp += ",Name"
                            stValues += ",@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _dataStringTemp += ",IsActive"
                            stValues += ",@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _dataStringTemp += ",PriceLevelType"
                            stValues += ",@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _dataStringTemp += ",PriceLevelFixedPercentage"
                            stValues += ",@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _dataStringTemp += ",CurrencyRef_ListID"
                            stValues += ",@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _dataStringTemp += ",CurrencyRef_FullName"
                            stValues += ",@CurrencyRef_FullName"
                        End If


                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _dataStringTemp += ",UserData"
                            stValues += ",@UserData"
                        End If


                        ' Example: with only ListID and Name set, the statement is INSERT INTO
                        ' pricelevel ( ListID,Name ) VALUES ( @ListID,@Name ).
                        _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log entry carries the SQL text that failed; after it the loop carries on
                ' with the next price level.
                glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
                Continue For
            End Try

        Next

        ' The per-item pass runs after all price levels are written and walks the same list a
        ' second time.
        If gSupportSubTablesPopulate Then

            For Each li In priceLevelList

                If li.priceLevelPerItemRetList.Count > 0 Then

                    Try

                        ' The cancel check comes before the delete, so a cancel never stops a
                        ' price level between deleting its lines and inserting the new ones.
                        If (gCancel) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The per-item rows for this price level are deleted and then inserted
                        ' again from the response. This only happens when the response carries at
                        ' least one line; a price level returned with no lines only has its old
                        ' per-item rows deleted, in the Else branch below.
                        DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)

                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        Dim _recordCount As Long = 0
                        ' RecordEvent restarts for each price level; a level with 4 lines reports
                        ' 1 of 4 through 4 of 4.
                        Dim CountTotal As Long = li.priceLevelPerItemRetList.Count

                        For Each rec In li.priceLevelPerItemRetList

                            _recordCount = _recordCount + 1
                            RaiseEvent RecordEvent(_recordCount, CountTotal)
                            _dataStringTemp = ""
                            stValues = ""
                            _comando = "INSERT INTO pricelevelperitemret ( "
                            commandAccess = New Data.OleDb.OleDbCommand

                            With commandAccess
                                .Parameters.Clear()

                                If rec.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", (rec.ItemRef_ListID))
                                    _dataStringTemp += "ItemRef_ListID"
                                    stValues += "@ItemRef_ListID"
                                End If

                                If rec.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", (rec.ItemRef_FullName))
                                    _dataStringTemp += ",ItemRef_FullName"
                                    stValues += ",@ItemRef_FullName"
                                End If

                                If rec.CustomPrice <> "" Then
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(rec.CustomPrice, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPrice"
                                    stValues += ",@CustomPrice"
                                End If

                                If rec.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(rec.CustomPricePercent, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPricePercent"
                                    stValues += ",@CustomPricePercent"
                                End If

                                If rec.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(rec.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",AdjustPercentage"
                                    stValues += ",@AdjustPercentage"
                                End If

                                If rec.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", (rec.AdjustRelativeTo))
                                    _dataStringTemp += ",AdjustRelativeTo"
                                    stValues += ",@AdjustRelativeTo"
                                End If


                                If rec.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", (rec.PARENT_IDKEY))
                                    _dataStringTemp += ",PARENT_IDKEY"
                                    stValues += ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent SeqNum; the walker sets it to the line's
                                ' 1-based position, so parsed lines always pass this check, and
                                ' the value is sent as text.
                                If rec.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", rec.SeqNum.ToString())
                                    _dataStringTemp += ",SeqNum"
                                    stValues += ",@SeqNum"
                                End If


                                _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = _comando
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        ' One failed line ends the pass for this price level; the next price level
                        ' is still processed.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Access", ex.Message)
                        Continue For
                    End Try

                Else
                    ' A price level whose reply carried no lines has its stored lines cleared, so
                    ' the table matches the reply.
                    DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)
                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' Same update-or-insert write as AccessPopulate, for both SQL Server and Azure through
    ''' SqlClient, which binds parameters by name; each price level's per-item replacement runs
    ''' inside one transaction.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim stSQL As String = ""
        Dim stValues As String = ""
        Dim _comando As String = ""
        Dim _dataStringTemp As String = ""

        Dim _countRecRef As Object = 0
        'loading the attributes
        For Each li In priceLevelList

            Try

                If (gCancel) Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                _comando = ""

                RaiseEvent StatusEvent("Sending to database: PriceLevel")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Finding if there is an ID already in the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The count query runs when UserData is supported, when not appending, or
                    ' during a refresh; otherwise the previous value decides, as explained in
                    ' AccessPopulate.
                    stSQL = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    commandSQL = New Data.SqlClient.SqlCommand(stSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                    _countRecRef = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                ' Any count above zero, a duplicate ListID giving 2 included, takes the update
                ' branch, and the WHERE clause then updates every row with that ListID.
                If _countRecRef > 0 Then        'Executing update file
                    _comando += "UPDATE pricelevel Set "
                    commandSQL = New Data.SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            ' Times are parsed with Convert.ToDateTime under the current culture,
                            ' as in the Access writer; a parse failure sends the record to the
                            ' Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _comando += "TimeCreated=@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _comando += ",TimeModified=@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _comando += ",EditSequence=@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _comando += ",Name=@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _comando += ",IsActive=@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _comando += ",PriceLevelType=@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _comando += ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _comando += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _comando += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If


                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        _comando += ",LSData=@LSData"
                        ' Same comma fix as the Access writer, for a record without TimeCreated.
                        _comando = _comando.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")


                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _comando += ",UserData=@UserData"
                        End If


                        .Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                        _comando += " WHERE ListID=@ListID"


                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else        'Executing insert

                    _dataStringTemp = ""
                    stValues = ""
                    ' A row inserted here gets no LSData value, while the update branch always
                    ' writes an empty LSData.
                    _comando = "INSERT INTO pricelevel ( "
                    commandSQL = New Data.SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        If li.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", li.ListID)
                            _dataStringTemp += "ListID"
                            stValues += "@ListID"
                        End If

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _dataStringTemp += ",TimeCreated"
                            stValues += ",@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _dataStringTemp += ",TimeModified"
                            stValues += ",@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _dataStringTemp += ",EditSequence"
                            stValues += ",@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _dataStringTemp += ",Name"
                            stValues += ",@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _dataStringTemp += ",IsActive"
                            stValues += ",@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _dataStringTemp += ",PriceLevelType"
                            stValues += ",@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _dataStringTemp += ",PriceLevelFixedPercentage"
                            stValues += ",@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _dataStringTemp += ",CurrencyRef_ListID"
                            stValues += ",@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _dataStringTemp += ",CurrencyRef_FullName"
                            stValues += ",@CurrencyRef_FullName"
                        End If


                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _dataStringTemp += ",UserData"
                            stValues += ",@UserData"
                        End If


                        ' The statement text is finished only after all optional fields are
                        ' checked, so the column list reflects exactly the values this record
                        ' carries.
                        _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
                Continue For
            End Try

        Next

        If gSupportSubTablesPopulate Then

            For Each li In priceLevelList

                If li.priceLevelPerItemRetList.Count > 0 Then

                    Try

                        ' The cancel check comes before BEGIN TRANSACTION, so returning here never
                        ' leaves a transaction open.
                        If (gCancel) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The per-item rows are replaced only for price levels whose response
                        ' carried lines. A price level with no lines only has its old rows
                        ' deleted, in the Else branch below.
                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the price level's stored rows as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)

                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        Dim _recordCount As Long = 0
                        Dim CountTotal As Long = li.priceLevelPerItemRetList.Count

                        For Each rec In li.priceLevelPerItemRetList

                            _recordCount = _recordCount + 1
                            ' Progress restarts for each price level, counting its lines from 1.
                            RaiseEvent RecordEvent(_recordCount, CountTotal)
                            _dataStringTemp = ""
                            stValues = ""
                            _comando = "INSERT INTO pricelevelperitemret ( "
                            commandSQL = New Data.SqlClient.SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                If rec.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", (rec.ItemRef_ListID))
                                    _dataStringTemp += "ItemRef_ListID"
                                    stValues += "@ItemRef_ListID"
                                End If

                                If rec.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", (rec.ItemRef_FullName))
                                    _dataStringTemp += ",ItemRef_FullName"
                                    stValues += ",@ItemRef_FullName"
                                End If

                                If rec.CustomPrice <> "" Then
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(rec.CustomPrice, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPrice"
                                    stValues += ",@CustomPrice"
                                End If

                                If rec.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(rec.CustomPricePercent, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPricePercent"
                                    stValues += ",@CustomPricePercent"
                                End If

                                If rec.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(rec.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",AdjustPercentage"
                                    stValues += ",@AdjustPercentage"
                                End If

                                If rec.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", (rec.AdjustRelativeTo))
                                    _dataStringTemp += ",AdjustRelativeTo"
                                    stValues += ",@AdjustRelativeTo"
                                End If


                                If rec.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", (rec.PARENT_IDKEY))
                                    _dataStringTemp += ",PARENT_IDKEY"
                                    stValues += ",@PARENT_IDKEY"
                                End If

                                If rec.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", rec.SeqNum.ToString())
                                    _dataStringTemp += ",SeqNum"
                                    stValues += ",@SeqNum"
                                End If


                                _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = _comando
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' COMMIT runs only after every line for this price level was inserted; any
                        ' throw before it goes to the rollback in the Catch.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback runs before logging, so the connection has left the failed
                        ' transaction before the next price level begins its own.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message)
                        Continue For
                    End Try

                Else
                    ' A price level with no lines in the reply only has its stored lines deleted,
                    ' outside any transaction.
                    DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)
                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' MySQL version of the same write through the MySQL connector; the per-item replacement for
    ''' each price level runs between START TRANSACTION and COMMIT, with RollbackMySQLTxn on
    ''' failure.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim stSQL As String = ""
        Dim stValues As String = ""
        Dim _comando As String = ""
        Dim _dataStringTemp As String = ""

        Dim _countRecRef As Object = 0
        'loading the attributes
        For Each li In priceLevelList

            Try

                If (gCancel) Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                _comando = ""

                RaiseEvent StatusEvent("Sending to database: PriceLevel")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Finding if there is an ID already in the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The MySQL connector accepts the @ prefix for parameter names, so this text
                    ' matches the SQL Server writer's.
                    stSQL = "SELECT COUNT(*) FROM pricelevel WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(stSQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                    _countRecRef = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                ' An existing row is updated in place; the SET list is assembled from non-empty
                ' fields exactly as in AccessPopulate.
                If _countRecRef > 0 Then        'Executing update file
                    _comando += "UPDATE pricelevel Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _comando += "TimeCreated=@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _comando += ",TimeModified=@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _comando += ",EditSequence=@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _comando += ",Name=@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _comando += ",IsActive=@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _comando += ",PriceLevelType=@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _comando += ",PriceLevelFixedPercentage=@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _comando += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _comando += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If


                        'LSData
                        .Parameters.AddWithValue("@LSData", "")
                        _comando += ",LSData=@LSData"
                        ' Removes the leading comma left when TimeCreated is empty, as in the
                        ' other writers.
                        _comando = _comando.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")


                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _comando += ",UserData=@UserData"
                        End If


                        .Parameters.AddWithValue("@ListID", If(li.ListID, ""))
                        _comando += " WHERE ListID=@ListID"


                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1

                Else        'Executing insert

                    _dataStringTemp = ""
                    stValues = ""
                    ' Inserts use the same parallel column and placeholder strings as the other
                    ' writers, with no LSData column.
                    _comando = "INSERT INTO pricelevel ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()

                        If li.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", li.ListID)
                            _dataStringTemp += "ListID"
                            stValues += "@ListID"
                        End If

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(li.TimeCreated))
                            _dataStringTemp += ",TimeCreated"
                            stValues += ",@TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(li.TimeModified))
                            _dataStringTemp += ",TimeModified"
                            stValues += ",@TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", (li.EditSequence))
                            _dataStringTemp += ",EditSequence"
                            stValues += ",@EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.AddWithValue("@Name", (li.Name))
                            _dataStringTemp += ",Name"
                            stValues += ",@Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(li.IsActive))
                            _dataStringTemp += ",IsActive"
                            stValues += ",@IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.AddWithValue("@PriceLevelType", (li.PriceLevelType))
                            _dataStringTemp += ",PriceLevelType"
                            stValues += ",@PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.AddWithValue("@PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture))
                            _dataStringTemp += ",PriceLevelFixedPercentage"
                            stValues += ",@PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", (li.CurrencyRef_ListID))
                            _dataStringTemp += ",CurrencyRef_ListID"
                            stValues += ",@CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", (li.CurrencyRef_FullName))
                            _dataStringTemp += ",CurrencyRef_FullName"
                            stValues += ",@CurrencyRef_FullName"
                        End If


                        If li.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", li.UserData)
                            _dataStringTemp += ",UserData"
                            stValues += ",@UserData"
                        End If


                        _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                Continue For
            End Try

        Next

        If gSupportSubTablesPopulate Then

            For Each li In priceLevelList

                If li.priceLevelPerItemRetList.Count > 0 Then

                    Try

                        ' The cancel check precedes START TRANSACTION, so leaving here never
                        ' leaves a transaction open.
                        If (gCancel) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The per-item rows are replaced only for price levels whose response
                        ' carried lines. A price level with no lines only has its old rows
                        ' deleted, in the Else branch below.
                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the price level's stored rows as they were.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)

                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        Dim _recordCount As Long = 0
                        Dim CountTotal As Long = li.priceLevelPerItemRetList.Count

                        For Each rec In li.priceLevelPerItemRetList

                            _recordCount = _recordCount + 1
                            RaiseEvent RecordEvent(_recordCount, CountTotal)
                            _dataStringTemp = ""
                            stValues = ""
                            _comando = "INSERT INTO pricelevelperitemret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                If rec.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", (rec.ItemRef_ListID))
                                    _dataStringTemp += "ItemRef_ListID"
                                    stValues += "@ItemRef_ListID"
                                End If

                                If rec.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", (rec.ItemRef_FullName))
                                    _dataStringTemp += ",ItemRef_FullName"
                                    stValues += ",@ItemRef_FullName"
                                End If

                                If rec.CustomPrice <> "" Then
                                    .Parameters.AddWithValue("@CustomPrice", Convert.ToDecimal(rec.CustomPrice, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPrice"
                                    stValues += ",@CustomPrice"
                                End If

                                If rec.CustomPricePercent <> "" Then
                                    .Parameters.AddWithValue("@CustomPricePercent", Convert.ToDecimal(rec.CustomPricePercent, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",CustomPricePercent"
                                    stValues += ",@CustomPricePercent"
                                End If

                                If rec.AdjustPercentage <> "" Then
                                    .Parameters.AddWithValue("@AdjustPercentage", Convert.ToDecimal(rec.AdjustPercentage, Globalization.CultureInfo.InvariantCulture))
                                    _dataStringTemp += ",AdjustPercentage"
                                    stValues += ",@AdjustPercentage"
                                End If

                                If rec.AdjustRelativeTo <> "" Then
                                    .Parameters.AddWithValue("@AdjustRelativeTo", (rec.AdjustRelativeTo))
                                    _dataStringTemp += ",AdjustRelativeTo"
                                    stValues += ",@AdjustRelativeTo"
                                End If


                                If rec.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", (rec.PARENT_IDKEY))
                                    _dataStringTemp += ",PARENT_IDKEY"
                                    stValues += ",@PARENT_IDKEY"
                                End If

                                If rec.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", rec.SeqNum.ToString())
                                    _dataStringTemp += ",SeqNum"
                                    stValues += ",@SeqNum"
                                End If


                                _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = _comando
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' COMMIT runs only after all lines of this price level were inserted; a
                        ' throw before it reaches RollbackMySQLTxn.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Rolled back before logging, so the next price level starts on a
                        ' connection outside this transaction.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message)
                        Continue For
                    End Try

                Else
                    DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)
                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' Oracle version of the write through the managed Oracle provider, using :name placeholders.
    ''' Unlike the other writers it passes IsActive as the text from the reply, and the per-item
    ''' replacement runs without an explicit transaction.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim stSQL As String = ""
        Dim stValues As String = ""
        Dim _comando As String = ""
        Dim _dataStringTemp As String = ""

        Dim _countRecRef As Object = 0
        'loading the attributes
        For Each li In priceLevelList

            Try

                If (gCancel) Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1

                _comando = ""

                RaiseEvent StatusEvent("Sending to database: PriceLevel")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Finding if there is an ID already in the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Oracle placeholders use a colon, while each OracleParameter is named without
                    ' it.
                    stSQL = "SELECT COUNT(*) FROM pricelevel WHERE ListID = :ListID"
                    ' The Oracle provider binds by position unless BindByName is set, and this
                    ' code never sets it, so in every statement the parameters must be added in
                    ' placeholder order, as in the OleDb writer.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(stSQL, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(li.ListID, "")))
                    _countRecRef = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If _countRecRef > 0 Then        'Executing update file
                    _comando += "UPDATE pricelevel Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("TimeCreated", Convert.ToDateTime(li.TimeCreated)))
                            _comando += "TimeCreated=:TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("TimeModified", Convert.ToDateTime(li.TimeModified)))
                            _comando += ",TimeModified=:TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("EditSequence", (li.EditSequence)))
                            _comando += ",EditSequence=:EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("Name", (li.Name)))
                            _comando += ",Name=:Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            ' IsActive is sent as the parsed text rather than a Boolean, so the
                            ' column receives the string exactly as read from the reply.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("IsActive", (li.IsActive)))
                            _comando += ",IsActive=:IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("PriceLevelType", (li.PriceLevelType)))
                            _comando += ",PriceLevelType=:PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture)))
                            _comando += ",PriceLevelFixedPercentage=:PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CurrencyRef_ListID", (li.CurrencyRef_ListID)))
                            _comando += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CurrencyRef_FullName", (li.CurrencyRef_FullName)))
                            _comando += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If


                        'LSData
                        .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("LSData", ""))
                        _comando += ",LSData=:LSData"
                        ' Drops the leading comma left when TimeCreated is empty.
                        _comando = _comando.Replace("UPDATE pricelevel Set ,", "UPDATE pricelevel Set ")


                        If li.UserData <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("UserData", li.UserData))
                            _comando += ",UserData=:UserData"
                        End If


                        ' ListID is added last because its placeholder sits last, in the WHERE
                        ' clause; with position binding, moving it would shift every value onto
                        ' the wrong column.
                        .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("ListID", If(li.ListID, "")))
                        _comando += " WHERE ListID=:ListID"


                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1

                Else        'Executing insert

                    _dataStringTemp = ""
                    stValues = ""
                    _comando = "INSERT INTO pricelevel ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle
                        .Parameters.Clear()

                        If li.ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("ListID", li.ListID))
                            _dataStringTemp += "ListID"
                            ' Column names and :placeholders are built in parallel and parameters
                            ' are added in the same order, which position binding depends on.
                            stValues += ":ListID"
                        End If

                        'Three options for TimeCreated" - "TimeModified" - "EditSequence"
                        If li.TimeCreated <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("TimeCreated", Convert.ToDateTime(li.TimeCreated)))
                            _dataStringTemp += ",TimeCreated"
                            stValues += ",:TimeCreated"
                        End If

                        'Three options for TimeModified" - "TimeModified" - "EditSequence"
                        If li.TimeModified <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("TimeModified", Convert.ToDateTime(li.TimeModified)))
                            _dataStringTemp += ",TimeModified"
                            stValues += ",:TimeModified"
                        End If

                        'Three options for EditSequence" - "TimeModified" - "EditSequence"
                        If li.EditSequence <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("EditSequence", (li.EditSequence)))
                            _dataStringTemp += ",EditSequence"
                            stValues += ",:EditSequence"
                        End If

                        'One option for Name
                        If li.Name <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("Name", (li.Name)))
                            _dataStringTemp += ",Name"
                            stValues += ",:Name"
                        End If

                        'One option for IsActive
                        If li.IsActive <> "" Then
                            ' As in the update branch, IsActive goes in as text, not converted to
                            ' Boolean.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("IsActive", (li.IsActive)))
                            _dataStringTemp += ",IsActive"
                            stValues += ",:IsActive"
                        End If

                        'One option for PriceLevelType
                        If li.PriceLevelType <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("PriceLevelType", (li.PriceLevelType)))
                            _dataStringTemp += ",PriceLevelType"
                            stValues += ",:PriceLevelType"
                        End If

                        'One option for PriceLevelFixedPercentage
                        If li.PriceLevelFixedPercentage <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("PriceLevelFixedPercentage", Convert.ToDecimal(li.PriceLevelFixedPercentage, Globalization.CultureInfo.InvariantCulture)))
                            _dataStringTemp += ",PriceLevelFixedPercentage"
                            stValues += ",:PriceLevelFixedPercentage"
                        End If

                        'CurrencyRef aggregate
                        If li.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CurrencyRef_ListID", (li.CurrencyRef_ListID)))
                            _dataStringTemp += ",CurrencyRef_ListID"
                            stValues += ",:CurrencyRef_ListID"
                        End If

                        If li.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CurrencyRef_FullName", (li.CurrencyRef_FullName)))
                            _dataStringTemp += ",CurrencyRef_FullName"
                            stValues += ",:CurrencyRef_FullName"
                        End If


                        If li.UserData <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("UserData", li.UserData))
                            _dataStringTemp += ",UserData"
                            stValues += ",:UserData"
                        End If


                        _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _comando
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                Continue For
            End Try

        Next

        If gSupportSubTablesPopulate Then

            For Each li In priceLevelList

                If li.priceLevelPerItemRetList.Count > 0 Then

                    Try

                        ' The cancel check comes before the delete, so a cancel never falls
                        ' between deleting and reinserting one price level's lines.
                        If (gCancel) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The per-item rows are replaced only for price levels whose response
                        ' carried lines. A price level with no lines only has its old rows
                        ' deleted, in the Else branch below.
                        DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)

                        RaiseEvent StatusEvent("Sending to database: PriceLevelPerItemRet")

                        Dim _recordCount As Long = 0
                        Dim CountTotal As Long = li.priceLevelPerItemRetList.Count

                        For Each rec In li.priceLevelPerItemRetList

                            _recordCount = _recordCount + 1
                            RaiseEvent RecordEvent(_recordCount, CountTotal)
                            _dataStringTemp = ""
                            stValues = ""
                            _comando = "INSERT INTO pricelevelperitemret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                            With commandOracle
                                .Parameters.Clear()

                                If rec.ItemRef_ListID <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("ItemRef_ListID", (rec.ItemRef_ListID)))
                                    _dataStringTemp += "ItemRef_ListID"
                                    stValues += ":ItemRef_ListID"
                                End If

                                If rec.ItemRef_FullName <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("ItemRef_FullName", (rec.ItemRef_FullName)))
                                    _dataStringTemp += ",ItemRef_FullName"
                                    stValues += ",:ItemRef_FullName"
                                End If

                                If rec.CustomPrice <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CustomPrice", Convert.ToDecimal(rec.CustomPrice, Globalization.CultureInfo.InvariantCulture)))
                                    _dataStringTemp += ",CustomPrice"
                                    stValues += ",:CustomPrice"
                                End If

                                If rec.CustomPricePercent <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("CustomPricePercent", Convert.ToDecimal(rec.CustomPricePercent, Globalization.CultureInfo.InvariantCulture)))
                                    _dataStringTemp += ",CustomPricePercent"
                                    stValues += ",:CustomPricePercent"
                                End If

                                If rec.AdjustPercentage <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("AdjustPercentage", Convert.ToDecimal(rec.AdjustPercentage, Globalization.CultureInfo.InvariantCulture)))
                                    _dataStringTemp += ",AdjustPercentage"
                                    stValues += ",:AdjustPercentage"
                                End If

                                If rec.AdjustRelativeTo <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("AdjustRelativeTo", (rec.AdjustRelativeTo)))
                                    _dataStringTemp += ",AdjustRelativeTo"
                                    stValues += ",:AdjustRelativeTo"
                                End If


                                If rec.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("PARENT_IDKEY", (rec.PARENT_IDKEY)))
                                    _dataStringTemp += ",PARENT_IDKEY"
                                    stValues += ",:PARENT_IDKEY"
                                End If

                                If rec.SeqNum <> -1 Then
                                    ' SeqNum is sent as text; the walker always sets it to the
                                    ' line's position, so this check passes for parsed lines.
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter ("SeqNum", rec.SeqNum.ToString()))
                                    _dataStringTemp += ",SeqNum"
                                    stValues += ",:SeqNum"
                                End If


                                _comando += _dataStringTemp & " ) VALUES ( " & stValues & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = _comando
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        ' One failed line ends this price level's pass; lines already inserted for
                        ' it stay, and the next price level is still processed.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & li.ListID & ". " & _comando & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message)
                        Continue For
                    End Try

                Else
                    DeleteChildRecordFromDB("pricelevelperitemret", li.ListID)
                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' Parses a QuickBooks reply into PriceLevel objects appended to the given list. With no
    ''' _Response it reads gResponse; _AddRs and _ModRs choose which reply element must be present,
    ''' and the default is the query reply.
    ''' </summary>
    Private Sub WalkPriceLevelQueryRs(ByVal _priceLevelList As List(Of PriceLevel), Optional ByVal _Response As String = "", _
                                      Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)

        Try

            glog.LogEntry(gInfo, "Parsing PriceLevel Response.", gMyName)

            Dim responseXmlDoc As XmlDocument = New XmlDocument()
            ' An empty _Response falls back to gResponse, which is how Populate and RefreshFromQB
            ' call it.
            If _Response <> "" Then
                responseXmlDoc.LoadXml(_Response)
            Else
                responseXmlDoc.LoadXml(gResponse)
            End If

            Dim responseNodeList As XmlNodeList
            If _AddRs Then
                responseNodeList = responseXmlDoc.GetElementsByTagName("PriceLevelAddRs")
            ElseIf _ModRs Then
                responseNodeList = responseXmlDoc.GetElementsByTagName("PriceLevelModRs")
            Else
                responseNodeList = responseXmlDoc.GetElementsByTagName("PriceLevelQueryRs")
            End If

            ' If the chosen reply element is absent, the list is left unchanged and no error is
            ' raised.
            If responseNodeList.Count > 0 Then
                ' gResponseNode, declared outside this class, keeps the first matching reply
                ' element after this call.
                gResponseNode = responseNodeList.Item(0)

                ' gStatusCode must parse as an integer: a negative code skips the records, and
                ' non-numeric text throws into the Catch.
                If Not (Convert.ToInt32(gStatusCode) < 0) Then
                    ' The path starts with //, so it selects every PriceLevelRet in the whole
                    ' document, not only those under gResponseNode; a reply with 5 PriceLevelRet
                    ' elements yields 5 objects.
                    Dim retNodeList As XmlNodeList = gResponseNode.SelectNodes("//PriceLevelRet")
                    For i As Integer = 0 To retNodeList.Count - 1
                        Dim retNode As XmlNode = retNodeList.Item(i)
                        WalkPriceLevelRet(retNode, _priceLevelList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing PriceLevel Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkPriceLevelQueryRs", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Builds one PriceLevel, with its per-item lines, from a PriceLevelRet node and adds it to the
    ''' list only after every field was read. An exception drops that price level and the caller
    ''' moves on to the next node.
    ''' </summary>
    Private Sub WalkPriceLevelRet(ByVal PriceLevelRet As XmlNode, ByVal _priceLevelList As List(Of PriceLevel))

        Try

            ' A Nothing node adds nothing to the list.
            If PriceLevelRet Is Nothing Then Exit Sub

            Dim _priceLevel As New PriceLevel()
            Dim _priceLevelPerItemRet As PriceLevelPerItemRet

            With _priceLevel
                ' Each field is copied only when its element exists, so an absent element leaves
                ' the property at its initial value, and the writers, which compare each field
                ' with an empty string, then skip that column.
                If PriceLevelRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = PriceLevelRet.SelectSingleNode("./ListID").InnerText
                If PriceLevelRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = PriceLevelRet.SelectSingleNode("./TimeCreated").InnerText
                If PriceLevelRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = PriceLevelRet.SelectSingleNode("./TimeModified").InnerText
                If PriceLevelRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = PriceLevelRet.SelectSingleNode("./EditSequence").InnerText
                If PriceLevelRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = PriceLevelRet.SelectSingleNode("./Name").InnerText
                If PriceLevelRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = PriceLevelRet.SelectSingleNode("./IsActive").InnerText
                If PriceLevelRet.SelectSingleNode("./PriceLevelType") IsNot Nothing Then .PriceLevelType = PriceLevelRet.SelectSingleNode("./PriceLevelType").InnerText
                If PriceLevelRet.SelectSingleNode("./PriceLevelFixedPercentage") IsNot Nothing Then .PriceLevelFixedPercentage = PriceLevelRet.SelectSingleNode("./PriceLevelFixedPercentage").InnerText

                'CurrencyRef aggregate
                If PriceLevelRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = PriceLevelRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                If PriceLevelRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = PriceLevelRet.SelectSingleNode("./CurrencyRef/FullName").InnerText

                'PriceLevelPerItemRet lines
                Dim itemNodeList As XmlNodeList = PriceLevelRet.SelectNodes("./PriceLevelPerItemRet")
                ' Only direct PriceLevelPerItemRet children (./) are read, so every line belongs
                ' to this price level.
                For i As Integer = 0 To itemNodeList.Count - 1
                    _priceLevelPerItemRet = New PriceLevelPerItemRet()
                    Dim itemNode As XmlNode = itemNodeList.Item(i)

                    If itemNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then _priceLevelPerItemRet.ItemRef_ListID = itemNode.SelectSingleNode("./ItemRef/ListID").InnerText
                    If itemNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then _priceLevelPerItemRet.ItemRef_FullName = itemNode.SelectSingleNode("./ItemRef/FullName").InnerText
                    ' CInt throws on a non-numeric SeqNo, sending the whole price level to the
                    ' Catch; a value that parses is replaced two lines below.
                    If itemNode.SelectSingleNode("./SeqNo") IsNot Nothing Then _priceLevelPerItemRet.SeqNum = CInt(itemNode.SelectSingleNode("./SeqNo").InnerText)
                    If itemNode.SelectSingleNode("./CustomPrice") IsNot Nothing Then _priceLevelPerItemRet.CustomPrice = itemNode.SelectSingleNode("./CustomPrice").InnerText
                    If itemNode.SelectSingleNode("./CustomPricePercent") IsNot Nothing Then _priceLevelPerItemRet.CustomPricePercent = itemNode.SelectSingleNode("./CustomPricePercent").InnerText
                    If itemNode.SelectSingleNode("./AdjustPercentage") IsNot Nothing Then _priceLevelPerItemRet.AdjustPercentage = itemNode.SelectSingleNode("./AdjustPercentage").InnerText
                    If itemNode.SelectSingleNode("./AdjustRelativeTo") IsNot Nothing Then _priceLevelPerItemRet.AdjustRelativeTo = itemNode.SelectSingleNode("./AdjustRelativeTo").InnerText

                    ' PARENT_IDKEY ties the line to its price level by ListID; it is assigned
                    ' here, after the ListID read above.
                    _priceLevelPerItemRet.PARENT_IDKEY = .ListID
                    ' SeqNum becomes the 1-based position in the reply: the first line gets 1 and
                    ' the third gets 3, whatever SeqNo held.
                    _priceLevelPerItemRet.SeqNum = i + 1
                    .priceLevelPerItemRetList.Add(_priceLevelPerItemRet)
                Next
            End With

            ' Added last, so a price level is either in the list with all its lines or not in it
            ' at all.
            _priceLevelList.Add(_priceLevel)

        Catch ex As Exception
            ' Logged under gAppName, where the other methods in this class use gMyName.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkPriceLevelRet", ex.Message)
        End Try

    End Sub


End Class
