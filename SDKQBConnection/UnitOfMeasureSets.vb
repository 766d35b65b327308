' Moves unit-of-measure set records between QuickBooks and a relational database in three ways: a
' full populate, an incremental refresh, and pushing locally added rows to QuickBooks. Populate
' and RefreshFromQB ask for a count, send a query, check the reply through shared globals such as
' gResponse and gStatusCode, parse the XML into unitOfMeasureSetList with
' WalkUnitOfMeasureSetQueryRs, and hand that list to SendResponseToDatabase, which picks an
' Access, SQL Server, MySQL or Oracle writer. Each writer updates or inserts the parent row by
' ListID and then, when sub-table support is on, replaces the DefaultUnit and RelatedUnit child
' rows of each set. UpdateQB reads pending rows and their children from the database and sends
' each one marked "add" through AddRecords, which can write the reply back through the same parser
' and writers. The steps check gCancel and report progress through three events, and most failures
' are logged and recorded with NewError rather than thrown.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client


''' <summary>
''' Holds the working list and the table names for one kind of QuickBooks list. Populate,
''' RefreshFromQB and UpdateQB catch their own exceptions and report failure or cancel by returning
''' False, so callers must check the return value and the log rather than rely on exceptions.
''' </summary>
Public Class UnitOfMeasureSets

    ''' <summary>
    ''' The list that the parser fills and every writer reads. Each public operation starts by
    ''' replacing it with an empty list, and AddRecords replaces it again for each record it writes
    ''' back, so at any moment it only holds the result of the most recent query or reply.
    ''' </summary>
    Public unitOfMeasureSetList As New List(Of UnitOfMeasureSet)
    ''' <summary>
    ''' Used as the QuickBooks request and response name and as the source tag passed to NewError,
    ''' while TableNameDB is the table name that every SQL statement in the writers targets.
    ''' </summary>
    Public Const TableNameQB = "UnitOfMeasureSet"
    Public Const TableNameDB = "unitofmeasureset"
    ''' <summary>
    ''' Passed with TableNameQB to the count and request helpers; in this class it serves only as
    ''' that argument.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = CType(66, Enumerations.qbTableName)
    ''' <summary>
    ''' Of these three flags only adding has a branch in UpdateQB, which matches InsertAllows being
    ''' the only one set to True.
    ''' </summary>
    Public Const InsertAllows = True
    Public Const UpdateAllows = False
    Public Const DeleteAllows = False
    Public Const FullPopulate = True
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

#Region "Event Declarations for Status and error messages"
    ''' <summary>
    ''' Raised with short progress text before each phase; the text is for display and nothing here
    ''' reads it back.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Carries the pair (records done, records total). In the parent pass this is gRecordSent
    ''' against gtotalRecord; in each child pass the counter restarts at 1 for every set and the
    ''' total is that set's child count, so a listener sees several short runs after the main one.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised when a gCancel check succeeds. The writers raise it themselves before returning,
    ''' which is why Populate and RefreshFromQB return False after SendResponseToDatabase without
    ''' raising it again.
    ''' </summary>
    Public Event CancelEvent()

#End Region
#Region "Populate"

    ''' <summary>
    ''' Replaces or extends the database table with everything QuickBooks returns for this list. The
    ''' steps run in a fixed order: count, query, status check, parse, connect, optional clearing,
    ''' write, close the append query. It returns True only when the reply had status "0", a
    ''' connection opened and the write finished without a cancel; every other path logs and returns
    ''' False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " & "UnitOfMeasureSet" & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & "UnitOfMeasureSet" & " Table.")

            ' Both progress counters are reset again just before writing, because the writers
            ' increment gRecordSent once per parent row and report it against gtotalRecord.
            gRecordSent = 0
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between the slow steps, so a cancel takes effect before the next
            ' QuickBooks or database call, not in the middle of one.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Only gRetCount is consulted after this call: the text "0" skips the query and drops
            ' to the status-message logging at the end, so an empty list ends with False rather
            ' than True.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' After this call the reply is read from gResponse and the status text from
                ' gStatusMessage.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means no usable answer came back; whatever gStatusMessage holds
                ' is logged and no database work is attempted.
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'get QBXML status code, using gResponse
                GetAttributes(TableNameQB)
                ' Only status code "0" goes on to parsing and writing. Any other code falls
                ' through to the end of the method, where the no-match message is logged as a
                ' warning and anything else as an error.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")

                    ' An empty response argument makes the parser read gResponse, and False
                    ' selects the query reply element rather than the add reply element.
                    WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, "", False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' gtotalRecord is fixed from the parsed parent count before writing, and child
                    ' rows are not part of it. Example: a reply with 4 sets produces RecordEvent
                    ' pairs (1,4) through (4,4) in the parent pass.
                    gtotalRecord = unitOfMeasureSetList.Count
                    gRecordSent = 0

                    ' The connection must be open before AppendStartQuery and the clearing calls,
                    ' which act on the database. On failure CancelEvent is raised so listeners
                    ' stop waiting, even though the user did not cancel.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating " & "UnitOfMeasureSet" & " Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False

                    Else
                        ' AppendStartQuery and AppendEndQuery bracket the write; a cancel seen
                        ' during SendResponseToDatabase returns before AppendEndQuery runs.
                        AppendStartQuery(TableNameDB)

                        'Delete all the record from the database
                        If gAppendData = "del" And gCreateTablesFromScratch Then

                            ' With gAppendData equal to "del" the table is emptied in one of two
                            ' ways: rebuilt through CreateTable when gCreateTablesFromScratch is
                            ' set, or cleared through DeleteRecordFromDB otherwise. Any other
                            ' gAppendData value keeps existing rows, and the writers then update
                            ' or insert by ListID.
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then

                            DeleteRecordFromDB(TableNameDB, True)
                        End If

                        ' Errors inside the writers are caught per row or per set, so returning
                        ' from this call does not mean every row was written; failures show only
                        ' in the log and the NewError records.
                        SendResponseToDatabase()
                        If gCancel Then
                            Return False
                        End If

                        AppendEndQuery(TableNameDB)

                        ' True here means the pass reached its end without a cancel, not that
                        ' every row was stored.
                        Return True
                    End If
                End If
            End If

            ' The message is matched as exact text, so any other wording for an empty result is
            ' logged as an error instead of a warning.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "UnitOfMeasureSet is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Populating " & "UnitOfMeasureSet" & " Table. " & gStatusMessage, gMyName, False)
            End If


            ' Reached when the count was "0" or the status code was not "0"; both cases return
            ' False after the log entry above.
            Return False

        Catch ex As Exception
            ' Exceptions from any step, including the helpers, end here; database writes already
            ' made before the failure stay in place.
            glog.LogEntry(gError, "Error Populating " & "UnitOfMeasureSet " & " Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating " & "UnitOfMeasureSet " & " Table. ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

#End Region
#Region "Refresh Database"
    ''' Refreshing a table from a database simply means, we send to QB the lastime modified date as a data filter in order to get QB to return only the records that were modified 
    ''' the last time we requested records
    ''' In this search, we also include those records that have a creation date equal to the last time modified date value, because QB won't return those records on the search
    ''' 
    Public Function RefreshFromQB() As Boolean
        ' Unlike Populate, nothing is cleared: deleted lists are removed first, then each changed
        ' set is updated or inserted by ListID, with the lookup forced on through mRefreshing.
        Try

            glog.LogEntry(gInfo, "Refreshing " & "UnitOfMeasureSet" & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing " & "UnitOfMeasureSet" & " Table.")

            gRecordSent = 0
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The same full count as in Populate is requested; a "0" skips both the deleted-list
            ' handling and the query.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Runs before the changed-records query, so a set deleted in QuickBooks is removed
                ' even when no set was changed. Its errors are caught inside, so the refresh
                ' carries on regardless.
                HandlesDeletedListFromQB()

                ' The reply to this request goes through the same gResponse check, status check
                ' and parser as in Populate.
                SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'get QBXML status code, using gResponse
                GetAttributes(TableNameQB)

                ' Only status "0" leads to parsing and writing; other codes fall through to the
                ' message checks at the end.
                If gStatusCode = "0" Then
                    TraceRefreshSave(TableNameQB)

                    ' The parsed list holds only the sets in the refresh reply, so the writers
                    ' touch only those rows and their children.
                    WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, "", False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The counters are reset here as in Populate, so progress reports count only
                    ' the changed sets.
                    gtotalRecord = unitOfMeasureSetList.Count
                    gRecordSent = 0
                    ' mRefreshing must be set back to False after the write; if it stayed True it
                    ' would also force the lookup in a later Populate run in append mode.
                    mRefreshing = True
                    SendResponseToDatabase()
                    mRefreshing = False
                    ' A cancel seen by a writer returns False here, and rows written before the
                    ' cancel stay in the database.
                    If gCancel Then
                        Return False
                    End If
                    Return True

                End If
            End If


            ' Both no-change message forms end the refresh with False and an info entry, so a
            ' caller cannot tell "nothing changed" from a failure by the return value alone.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "UnitOfMeasureSet table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                'We would get this only if we are refreshing. That means 0 records from QB. Nothing to do.
                Return False
            End If
            If gStatusMessage = "UnitOfMeasureSet table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                'We would get this only if we are refreshing. That means 0 records from QB. Nothing to do.
                Return False
            End If

            ' Any other status message, including a nonzero status code with different text, is
            ' logged as an error.
            glog.LogEntry(gError, "Error Refreshing " & "UnitOfMeasureSet" & " table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception

            ' Exceptions from the deleted-list step do not reach here, because that step catches
            ' its own; this catches the rest of the refresh.
            glog.LogEntry(gError, "Error Refreshing " & "UnitOfMeasureSet" & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Asks QuickBooks for deleted list entries of this type and removes each from the database:
    ''' child rows in both child tables first, then the parent row, all matched by ListID.
    ''' isRecordDeleted is read after each DeleteListRecordFromDB call to decide whether the entry
    ''' is logged.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)

            ' The status for the deleted-list reply is read by its own helper, and gStatusCode is
            ' checked right after it.
            GetAttributesListDeleted()

            ' Only status "0" walks the deleted list; any other code leaves the database untouched
            ' and writes no log entry here.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()

                Dim isRecordDeleted = False

                ' gListDeletedRetList is the global filled by WalkListDeletedRetQueryRs just
                ' above, so the walk must run before this loop.
                For Each item In gListDeletedRetList
                    ' Children are removed before the parent so no child row is left whose
                    ' PARENT_IDKEY points at a removed set.
                    DeleteChildRecordFromDB("relatedunitret", item.ListID)
                    DeleteChildRecordFromDB("defaultunitret", item.ListID)
                    DeleteListRecordFromDB(TableNameDB, item.ListID, isRecordDeleted)
                    If isRecordDeleted Then
                        ' The log entry uses the item's PrintData and the fixed source
                        ' "ListDeleted" instead of gMyName.
                        glog.LogEntry(gInfo, item.PrintData, "ListDeleted", False)

                    End If

                Next item

            End If

        Catch ex As Exception

            ' Failures are logged and recorded but not rethrown, so RefreshFromQB goes on to the
            ' changed-records query.
            glog.LogEntry(gError, "Error" & " HandlesDeletedListFromQB" & " UnitOfMeasureSet table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region
#Region "Update To QB"
    ''' <summary>
    ''' Pushes locally added rows to QuickBooks. Rows come from GetDataRecordsToAddByTableName and
    ''' the two child tables, and each is sent through AddRecords with its own request number. It
    ''' returns True once the loop finishes, even if single records failed, because those failures
    ''' are caught per record; False comes only from a cancel or an error outside the loop.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim requestID As Integer
        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. " & "UnitOfMeasureSet" & " table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & "UnitOfMeasureSet" & " table.")

            gRecordSent = 0
            ' Request numbers start at 1 and advance once per record, whether it succeeds, fails
            ' or has an operation other than "add". Example: records A, B and C, with B throwing,
            ' get numbers 1, 2 and 3.
            requestID = 1
            ' Both XML lists are rebuilt for each run. AddRecords adds to both together, keyed by
            ' the local ListID, so their entries line up by position.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            unitOfMeasureSetList = New List(Of UnitOfMeasureSet)

            'Loading into memory the records from the database that will be used to update QB.
            'Filtering will be done when building the XML.

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' A Nothing reader means there is nothing to add: the list stays empty, the loops
            ' below do nothing and the method still returns True.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim tempObject As New UnitOfMeasureSet
                    ' Each row becomes a set through SetDataFromDB, including its Operation and
                    ' UserData values that the send loop reads.
                    tempObject.SetDataFromDB(dataReaderObject)
                    unitOfMeasureSetList.Add(tempObject)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Loading child tables (that need their own query)
            For Each _unitOfMeasureSet In unitOfMeasureSetList
                ' Children are loaded by the parent's ListID into the set's own lists before any
                ' send, so every set carries its RelatedUnit and DefaultUnit rows when it reaches
                ' AddRecords.
                dataReaderObject = GetDataRecordsByTableChildName("relatedunitret", _unitOfMeasureSet.ListID)
                While dataReaderObject.Read
                    Dim tempObject As New RelatedUnitRet
                    tempObject.SetDataFromDB(dataReaderObject)
                    _unitOfMeasureSet.relatedUnitRetList.Add(tempObject)
                End While
                ' Each child reader is closed before the next query opens another on the shared
                ' dataReaderObject.
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("defaultunitret", _unitOfMeasureSet.ListID)
                While dataReaderObject.Read
                    Dim tempObject As New DefaultUnitRet
                    tempObject.SetDataFromDB(dataReaderObject)
                    _unitOfMeasureSet.defaultUnitRetList.Add(tempObject)
                End While
                dataReaderObject.Close()

                ' The cancel check runs once per set, after both of its child queries.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' For Each keeps the list object it started with, so AddRecords replacing
            ' unitOfMeasureSetList with a reply list does not disturb this loop.
            For Each _unitOfMeasureSet In unitOfMeasureSetList

                Try
                    ' Both globals are read inside AddRecords: gIDKEYUpdating tags its NewError
                    ' entries and gUserData is put back on the written-back record, so they must
                    ' be set before the call.
                    gIDKEYUpdating = _unitOfMeasureSet.ListID
                    gUserData = _unitOfMeasureSet.UserData

                    ' Only "add" is handled; rows with any other Operation value are passed over
                    ' without a log entry.
                    Select Case _unitOfMeasureSet.Operation
                        Case "add"
                            AddRecords(_unitOfMeasureSet, requestID)

                    End Select
                    requestID += 1

                Catch ex As Exception
                    ' Advanced in the Catch as well, so the next record never reuses this number.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & "UnitOfMeasureSet" & " table. ListID:" & _unitOfMeasureSet.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                ' A cancel raised inside AddRecords is seen here too, so CancelEvent can fire
                ' twice for the same record.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Runs once after the loop ends without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks " & "UnitOfMeasureSet" & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Sends one set as an add request and records the outcome. Steps: validate with
    ''' CheckBeforeSend_AddRq, build header, body and footer, send, read the status, store request
    ''' and reply, and on success optionally write QuickBooks' version of the record back to the
    ''' database. Failures are logged and recorded with NewError; the Catch keeps exceptions from
    ''' reaching UpdateQB.
    ''' </summary>
    Private Sub AddRecords(_tempUnitOfMeasureSet As UnitOfMeasureSet,
                           _requestID As Integer)

        Dim errorMessage As String


        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Checked per record, so a cancel stops the run before the next send.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return

            End If

            errorMessage = ""
            ' An empty result means the record passed the checks; any text is the reason it cannot
            ' be sent, and it goes to the Else branch below.
            errorMessage = _tempUnitOfMeasureSet.CheckBeforeSend_AddRq

            If errorMessage = "" Then

                ' The XML is built in gXmlBuilder, which NewSendRequest and GetXmlRequest read
                ' afterwards, so header, body and footer must be added in this order before
                ' sending.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result from BuildXml_AddRq stops this record here, before the footer
                ' is added or anything is sent. BuildXml_AddRq has already logged and recorded the error.
                If _tempUnitOfMeasureSet.BuildXml_AddRq <> "" Then
                    Exit Try
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                ' The reply is kept in gResponse, which the status helper reads next and which is
                ' also passed to the parser below.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult prefers the QuickBooks error text; an add that returned no
                ' error text stores the severity string instead.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If


                ' The request text is taken from the builder after sending. Both entries use the
                ' local ListID, not the one in the reply.
                gRequestXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, gResponse))

                ' Success needs a severity other than "Error" and a non-empty reply; an empty
                ' reply counts as a failure even with no error severity.
                If Not gStatusSeverity = "Error" And gResponse <> "" Then
                    ' The running count is reported against gRecordAddCount, which this method
                    ' does not set.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' With gRefreshDatabase set, the local row is swapped for the reply's version:
                    ' parse the add reply, restore UserData, delete the row under the local
                    ' ListID, write the parsed set, then mark the new row.
                    If gRefreshDatabase Then

                        'Refresh the record that we just added from QB.
                        unitOfMeasureSetList = New List(Of UnitOfMeasureSet)
                        ' True makes the parser look for the UnitOfMeasureSetAddRs element, and
                        ' the parsed set carries the ListID from the reply.
                        WalkUnitOfMeasureSetQueryRs(unitOfMeasureSetList, gResponse, True)
                        ' The QuickBooks reply carries no UserData, so the value saved before the
                        ' send is put back. First throws if the reply held no set, and the outer
                        ' Catch then logs it.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If unitOfMeasureSetList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)
                        unitOfMeasureSetList.First.UserData = gUserData
                        ' The local row is deleted before the write, so the writer looking up the
                        ' reply's ListID inserts one fresh row instead of leaving two rows for one
                        ' set.
                        DeleteListRecordFromDB(TableNameDB, _tempUnitOfMeasureSet.ListID, False)

                        ' Writes through the same per-database writer as a populate, with
                        ' gRecordSent and gtotalRecord as they stand, and, when sub-table support
                        ' is on, replaces the child rows under the reply's ListID.
                        SendResponseToDatabase()

                        ' Overwrites the severity or error text set above, since the add succeeded
                        ' and the row was rewritten.
                        gOperationResult = "Added"
                        ' The new row is found by the ListID taken from the reply, not by the
                        ' local one.
                        SetOperationFieldListID(TableNameDB, unitOfMeasureSetList.First.ListID)


                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else

                        ' Without gRefreshDatabase the local row keeps its local ListID and its
                        ' Operation value; only the XML lists record the add.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                    End If
                Else

                    ' A refused add is recorded with the status message and the local row is
                    ' marked, while the request and reply stay in the XML lists for inspection.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)


                    glog.LogEntry(gError, "Error adding record. Table: UnitOfMeasureSet. " & gStatusMessage, gMyName, False)

                    SetOperationFieldListID(TableNameDB, _tempUnitOfMeasureSet.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If


            Else
                ' Placeholder entries keep the request and response lists in step: the request is
                ' empty and the response holds the validation message.
                gRequestXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempUnitOfMeasureSet.ListID, errorMessage))
                glog.LogEntry(gError, "UnitOfMeasureSet table. ListID: " & _tempUnitOfMeasureSet.ListID & ". " & "Error . " & errorMessage, gMyName, False)
                NewError(TableNameQB, "AddRecords", errorMessage, gIDKEYUpdating, Nothing)


                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            ' Catches failures from building, sending and the database write-back; entries already
            ' added to the XML lists for this record remain.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & "UnitOfMeasureSet table. " & "ListID:" & _tempUnitOfMeasureSet.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

#End Region
#Region "Populate Database - Called by both Populate and Refresh from QB operations"
    ''' <summary>
    ''' Dispatches to the writer for gDatabaseSchema.DbType, with Azure sharing the SQL Server
    ''' writer. Any other type matches no case and writes nothing, without a log entry.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()

                Case Enumerations.DatabaseType.SqlServer
                    SQLServerPopulate()

                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()

                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()


                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()


            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending " & "UnitOfMeasureSet" & " Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)

        End Try

    End Sub
    ''' <summary>
    ''' Writes unitOfMeasureSetList to Access through OleDb in two passes: first each parent row,
    ''' updated or inserted by ListID, then, when gSupportSubTablesPopulate is set, the DefaultUnit
    ''' rows of every set followed by the RelatedUnit rows of every set. Each parent row has its own
    ''' Try, so a bad row is logged and the loop goes on. The shared field commandAccess is created
    ''' and disposed for each statement.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sqlString As String = ""
        Dim sqlStringInsert As String = ""
        Dim sqlStringDataInsert As String = ""
        Dim sqlStringDataValues As String = ""
        ' Starts at 0, which picks the insert branch when no lookup runs; after a lookup it holds
        ' the count from the latest lookup in this call.
        Dim isRecordExist As Object = 0

        For Each tempItem In unitOfMeasureSetList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Counted before the write, so a row that then fails is still included in the
                ' progress pair.
                gRecordSent = gRecordSent + 1

                sqlStringInsert = ""

                RaiseEvent StatusEvent("Sending to database: " & "UnitOfMeasureSet")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'This select statement is correctly done for Access, SQL Server and MySQL. It's not correctly done for Oracle. Oracle data need a owner prior to the database
                'table name. For most cases, the owner is the user provided to login to the database.

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup runs when UserData is supported, when gAppendData is empty, or
                    ' during a refresh; a count above 0 picks UPDATE, otherwise INSERT. Example:
                    ' refreshing a set already stored returns 1 and the row is updated in place.
                    sqlString = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sqlString, oConnAccess)
                    ' If(ListID, "") passes an empty string when ListID is Nothing, so the
                    ' parameter is never null.
                    commandAccess.Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))

                    isRecordExist = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                ' isRecordExist is the Object returned by ExecuteScalar, and the comparison with 0
                ' is done through late binding.
                If isRecordExist > 0 Then

                    ' Each SET item is appended only when the value is non-empty, so stored values
                    ' are kept for fields the record lacks. Every item after TimeCreated is
                    ' appended with a leading comma.
                    sqlStringInsert = "UPDATE " & TableNameDB & " Set "
                    ' Init the Access command for SQL Statement generated in this SUB
                    commandAccess = New OleDbCommand()

                    With commandAccess
                        .Parameters.Clear()

                        ' In VB a Nothing string compares equal to "", so a missing value and an
                        ' empty one both skip the column.
                        If tempItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture; text it
                            ' cannot read throws, and the row is skipped by the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringInsert = sqlStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringInsert = sqlStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringInsert = sqlStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringInsert = sqlStringInsert & ",Name=@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case;
                            ' other text throws and the row is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringInsert = sqlStringInsert & ",IsActive=@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringInsert = sqlStringInsert & ",UnitOfMeasureType=@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitName=@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        End If

                        ' LSData is written as an empty string on every update, which also
                        ' guarantees at least one SET item. Example: with TimeCreated empty and
                        ' only Name present the text is "UPDATE unitofmeasureset Set
                        ' ,Name=@Name,LSData=@LSData", and the Replace below removes the comma
                        ' after Set.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlStringInsert = sqlStringInsert & ",LSData=@LSData"
                        ' The Replace runs before UserData is appended; that is enough because
                        ' LSData always comes before it, so UserData never directly follows Set.
                        sqlStringInsert = sqlStringInsert.Replace("Set ,", "Set ")

                        ' WalkUnitOfMeasureSetRet never sets UserData, so sets parsed from a reply
                        ' leave the stored UserData alone on update.
                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringInsert = sqlStringInsert & ",UserData=@UserData"
                        End If

                        ' OleDb ignores parameter names and binds by position, so parameters must
                        ' be added in the order their placeholders appear: the SET items, then
                        ' ListID for the WHERE clause last.
                        .Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))
                        sqlStringInsert = sqlStringInsert & " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert


                    End With

                    ' Execute the sqlStringInsert in Access.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Record doesn't exist. Do the Insert
                    ' The insert builds a column list and a values list side by side; each
                    ' optional column adds a name and a placeholder in the same step, which keeps
                    ' the two lists aligned.
                    sqlStringDataInsert = ""
                    sqlStringDataValues = ""

                    sqlStringInsert = "INSERT INTO " & TableNameDB & " ( "

                    ' Init the Access command with the SQL Statement generated in this SUB
                    commandAccess = New OleDbCommand()

                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only column added without a leading comma; when it is
                        ' empty the next column starts with a comma, which TrimStart removes
                        ' below.
                        If tempItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItem.ListID)
                            sqlStringDataInsert = sqlStringDataInsert & "ListID"
                            sqlStringDataValues = sqlStringDataValues & "@ListID"
                        End If

                        If tempItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeCreated"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeModified"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringDataInsert = sqlStringDataInsert & ",EditSequence"
                            sqlStringDataValues = sqlStringDataValues & ",@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringDataInsert = sqlStringDataInsert & ",Name"
                            sqlStringDataValues = sqlStringDataValues & ",@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringDataInsert = sqlStringDataInsert & ",IsActive"
                            sqlStringDataValues = sqlStringDataValues & ",@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringDataInsert = sqlStringDataInsert & ",UnitOfMeasureType"
                            sqlStringDataValues = sqlStringDataValues & ",@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitName"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitAbbreviation"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitAbbreviation"
                        End If

                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringDataInsert = sqlStringDataInsert & ",UserData"
                            sqlStringDataValues = sqlStringDataValues & ",@UserData"

                        End If


                        ' Example: ListID empty and only Name set gives columns ",Name" and values
                        ' ",@Name", which become "INSERT INTO unitofmeasureset ( Name ) VALUES (
                        ' @Name )". LSData is not written on insert.
                        sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert

                    End With

                    ' Execute the sqlStringInsert in Access.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsAdded and gRowsUpdated are incremented only after ExecuteNonQuery
                    ' returns, so failed rows are in neither count.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failed command is disposed, and the SQL logged is whatever was built for
                ' this row, which is empty if the lookup itself failed.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & tempItem.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try


        Next


        ' Child rows are written only when sub-table support is on. All DefaultUnit rows are
        ' handled before any RelatedUnit rows, one set at a time.
        If gSupportSubTablesPopulate Then
            For Each tempUnitOfMeasureSet In unitOfMeasureSetList

                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try

                        ' A cancel here returns from the whole sub, so later sets and the whole
                        ' RelatedUnit pass are skipped.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The stored children of this set are removed and every child in the list
                        ' is inserted, so the table ends up matching the list. Here the delete and
                        ' inserts are separate statements, so if an insert throws, the delete and
                        ' the earlier inserts stay and the loop goes on to the next set.
                        DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "DefaultUnit")

                        ' The counter restarts for each set. Example: a set with 2 default units
                        ' reports (1,2) and then (2,2).
                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.defaultUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.defaultUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO defaultunitret ( "

                            ' Init the Access command with the SQL Statement generated in this SUB
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()


                                ' UnitUsedFor starts the column list without a comma; if it is
                                ' empty, the next column's leading comma is removed by TrimStart.
                                If item.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", item.UnitUsedFor)
                                    sqlStringDataInsert = sqlStringDataInsert & "UnitUsedFor"
                                    sqlStringDataValues = sqlStringDataValues & "@UnitUsedFor"
                                End If


                                If item.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", item.Unit)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Unit"
                                    sqlStringDataValues = sqlStringDataValues & ",@Unit"
                                End If


                                ' PARENT_IDKEY links the row to its set; the parser copies it from
                                ' the set's ListID.
                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                ' -1 means no sequence number; otherwise the number, which the
                                ' parser starts at 1, is passed as a string parameter.
                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in Access.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try

                Else
                    ' A set with no DefaultUnit entries still has its stored ones deleted, so a
                    ' list emptied in QuickBooks is emptied in the database.
                    DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next

            For Each tempUnitOfMeasureSet In unitOfMeasureSetList

                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try

                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' RelatedUnit rows follow the same delete-then-insert pattern as
                        ' DefaultUnit rows, in a second full pass over the sets.
                        DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "RelatedUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.relatedUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.relatedUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO relatedunitret ( "

                            ' Init the Access command with the SQL Statement generated in this SUB
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()


                                If item.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", item.Name)
                                    sqlStringDataInsert = sqlStringDataInsert & "Name"
                                    sqlStringDataValues = sqlStringDataValues & "@Name"
                                End If


                                If item.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", item.Abbreviation)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Abbreviation"
                                    sqlStringDataValues = sqlStringDataValues & ",@Abbreviation"
                                End If


                                If item.ConversionRatio <> "" Then
                                    ' Convert.ToDecimal parses the text with the invariant culture's
                                    ' decimal separator.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(item.ConversionRatio, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringDataInsert = sqlStringDataInsert & ",ConversionRatio"
                                    sqlStringDataValues = sqlStringDataValues & ",@ConversionRatio"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                ' Example: Name "Box", no Abbreviation, ConversionRatio "12", a
                                ' PARENT_IDKEY and SeqNum 1 give "INSERT INTO relatedunitret (
                                ' Name,ConversionRatio,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @Name,@ConversionRatio,@PARENT_IDKEY,@SeqNum )".
                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in Access.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next

                    Catch ex As Exception
                        ' One failing child ends the inserts for this set only; the outer loop
                        ' continues with the next set.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Same clearing rule as for DefaultUnit: an empty list removes the stored
                    ' rows.
                    DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' SQL Server and Azure writer. It has the same parent and child passes as the Access writer,
    ''' but SqlClient binds parameters by name, and each set's child delete and inserts run inside a
    ''' transaction through ExecSQLServerTxnText.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sqlString As String = ""
        Dim sqlStringInsert As String = ""
        Dim sqlStringDataInsert As String = ""
        Dim sqlStringDataValues As String = ""
        Dim isRecordExist As Object = 0

        For Each tempItem In unitOfMeasureSetList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1

                sqlStringInsert = ""

                RaiseEvent StatusEvent("Sending to database: " & "UnitOfMeasureSet")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'This select statement is correctly done for Access, SQL Server and MySQL. It's not correctly done for Oracle. Oracle data need a owner prior to the database
                'table name. For most cases, the owner is the user provided to login to the database.

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Parameter names match the @ placeholders, so SqlClient does not depend on
                    ' the order in which they are added.
                    sqlString = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sqlString, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))
                    isRecordExist = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If


                ' A count above 0 means the set is already stored and is updated; 0, or no lookup
                ' at all, leads to an insert.
                If isRecordExist > 0 Then

                    sqlStringInsert = "UPDATE " & TableNameDB & " Set "
                    ' Init the SQL Server command with the SQL Statement generated in this SUB
                    commandSQL = New SqlClient.SqlCommand()

                    With commandSQL
                        .Parameters.Clear()

                        If tempItem.TimeCreated <> "" Then
                            ' AddWithValue takes the SQL type from the .NET value: a DateTime
                            ' here, a Boolean for IsActive and strings for the rest.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringInsert = sqlStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringInsert = sqlStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringInsert = sqlStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringInsert = sqlStringInsert & ",Name=@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringInsert = sqlStringInsert & ",IsActive=@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringInsert = sqlStringInsert & ",UnitOfMeasureType=@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitName=@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        sqlStringInsert = sqlStringInsert & ",LSData=@LSData"
                        ' Example: a record with every field empty except BaseUnitName gives
                        ' "UPDATE unitofmeasureset Set
                        ' ,BaseUnitName=@BaseUnitName,LSData=@LSData", and the Replace turns the
                        ' start into "Set BaseUnitName".
                        sqlStringInsert = sqlStringInsert.Replace("Set ,", "Set ")

                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringInsert = sqlStringInsert & ",UserData=@UserData"
                        End If

                        ' ListID is added last to match the WHERE clause; with binding by name its
                        ' position does not matter here, but the statement keeps the same shape as
                        ' in the other writers.
                        .Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))
                        sqlStringInsert = sqlStringInsert & " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert
                    End With

                    ' Execute the sqlStringInsert in SQL Server.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Record doesn't exist. Do the Insert
                    sqlStringDataInsert = ""
                    sqlStringDataValues = ""

                    sqlStringInsert = "INSERT INTO " & TableNameDB & " ( "

                    ' Init the SQL Server command with the SQL Statement generated in this SUB
                    commandSQL = New SqlClient.SqlCommand()

                    With commandSQL
                        .Parameters.Clear()

                        ' A record with no ListID is inserted without that column; its earlier
                        ' lookup searched for the empty string.
                        If tempItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItem.ListID)
                            sqlStringDataInsert = sqlStringDataInsert & "ListID"
                            sqlStringDataValues = sqlStringDataValues & "@ListID"
                        End If

                        If tempItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeCreated"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeModified"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringDataInsert = sqlStringDataInsert & ",EditSequence"
                            sqlStringDataValues = sqlStringDataValues & ",@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringDataInsert = sqlStringDataInsert & ",Name"
                            sqlStringDataValues = sqlStringDataValues & ",@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringDataInsert = sqlStringDataInsert & ",IsActive"
                            sqlStringDataValues = sqlStringDataValues & ",@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringDataInsert = sqlStringDataInsert & ",UnitOfMeasureType"
                            sqlStringDataValues = sqlStringDataValues & ",@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitName"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitAbbreviation"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitAbbreviation"
                        End If

                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringDataInsert = sqlStringDataInsert & ",UserData"
                            sqlStringDataValues = sqlStringDataValues & ",@UserData"

                        End If


                        ' The TrimStart calls handle the case where ListID was empty and every
                        ' column in both lists starts with a comma.
                        sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert

                    End With

                    ' Execute the sqlStringInsert in SQL Server.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Each parent failure is logged with its statement text and recorded, and the loop
                ' continues with the next set.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & tempItem.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try


        Next


        If gSupportSubTablesPopulate Then
            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try

                        ' The cancel check comes before BEGIN TRANSACTION, so returning here never
                        ' leaves a transaction open.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the stored rows as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The delete runs inside the transaction just begun, so a rollback brings
                        ' back the deleted child rows.
                        DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "DefaultUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.defaultUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.defaultUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO defaultunitret ( "

                            ' Init the SQL Server command with the SQL Statement generated in this SUB
                            commandSQL = New SqlClient.SqlCommand()

                            With commandSQL
                                .Parameters.Clear()


                                If item.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", item.UnitUsedFor)
                                    sqlStringDataInsert = sqlStringDataInsert & "UnitUsedFor"
                                    sqlStringDataValues = sqlStringDataValues & "@UnitUsedFor"
                                End If


                                If item.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", item.Unit)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Unit"
                                    sqlStringDataValues = sqlStringDataValues & ",@Unit"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                ' SeqNum is passed as a string parameter built with ToString.
                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in SQL Server.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit comes only after every child of this set is inserted; one bad
                        ' child undoes the whole set and the loop moves on to the next set.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The failed command is disposed before the rollback, and the rollback
                        ' runs before logging, so the stored children of this set are back in
                        ' their earlier state when the error is recorded.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' A set with no DefaultUnit entries has its stored ones deleted outside any
                    ' transaction.
                    DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next

            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try

                        ' As in the DefaultUnit pass, a cancel here comes before any transaction
                        ' is opened.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the stored rows as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "RelatedUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.relatedUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.relatedUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO relatedunitret ( "

                            ' Init the SQL Server command with the SQL Statement generated in this SUB
                            commandSQL = New SqlClient.SqlCommand()

                            With commandSQL
                                .Parameters.Clear()


                                If item.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", item.Name)
                                    sqlStringDataInsert = sqlStringDataInsert & "Name"
                                    sqlStringDataValues = sqlStringDataValues & "@Name"
                                End If


                                If item.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", item.Abbreviation)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Abbreviation"
                                    sqlStringDataValues = sqlStringDataValues & ",@Abbreviation"
                                End If


                                If item.ConversionRatio <> "" Then
                                    ' A ConversionRatio that is not a number throws here, inside
                                    ' the transaction, so this set's RelatedUnit rows are rolled
                                    ' back.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(item.ConversionRatio, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringDataInsert = sqlStringDataInsert & ",ConversionRatio"
                                    sqlStringDataValues = sqlStringDataValues & ",@ConversionRatio"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in SQL Server.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' Committed per set, so sets processed before a failing one keep their new
                        ' RelatedUnit rows.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Clears stored RelatedUnit rows for a set whose list is empty, outside any
                    ' transaction.
                    DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' MySQL writer. It follows the SQL Server flow with MySqlClient commands on oConnMySQL, and
    ''' wraps each set's child rows in START TRANSACTION and COMMIT.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim sqlString As String = ""
        Dim sqlStringInsert As String = ""
        Dim sqlStringDataInsert As String = ""
        Dim sqlStringDataValues As String = ""
        Dim isRecordExist As Object = 0

        For Each tempItem In unitOfMeasureSetList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1

                sqlStringInsert = ""

                RaiseEvent StatusEvent("Sending to database: " & "UnitOfMeasureSet")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'This select statement is correctly done for Access, SQL Server and MySQL. It's not correctly done for Oracle. Oracle data need a owner prior to the database
                'table name. For most cases, the owner is the user provided to login to the database.

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' MySqlClient accepts @-prefixed parameter names, so the statement text
                    ' matches the SQL Server writer's.
                    sqlString = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlString, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))
                    isRecordExist = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If


                ' The lookup result picks UPDATE or INSERT exactly as in the other writers.
                If isRecordExist > 0 Then

                    sqlStringInsert = "UPDATE " & TableNameDB & " Set "
                    ' Init the MySQL command with the SQL Statement generated in this SUB
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                    With commandMySQL
                        .Parameters.Clear()

                        If tempItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringInsert = sqlStringInsert & "TimeCreated=@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringInsert = sqlStringInsert & ",TimeModified=@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringInsert = sqlStringInsert & ",EditSequence=@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringInsert = sqlStringInsert & ",Name=@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringInsert = sqlStringInsert & ",IsActive=@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringInsert = sqlStringInsert & ",UnitOfMeasureType=@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitName=@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringInsert = sqlStringInsert & ",BaseUnitAbbreviation=@BaseUnitAbbreviation"
                        End If

                        .Parameters.AddWithValue("@LSData", "")
                        sqlStringInsert = sqlStringInsert & ",LSData=@LSData"
                        ' Same clean-up as in the other writers: it removes the comma left after
                        ' Set when TimeCreated was empty.
                        sqlStringInsert = sqlStringInsert.Replace("Set ,", "Set ")

                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringInsert = sqlStringInsert & ",UserData=@UserData"
                        End If

                        ' ListID is bound for the WHERE clause; If(ListID, "") turns Nothing into
                        ' an empty string.
                        .Parameters.AddWithValue("@ListID", If(tempItem.ListID, ""))
                        sqlStringInsert = sqlStringInsert & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert
                    End With

                    ' Execute the sqlStringInsert in MySQL.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Record doesn't exist. Do the Insert
                    sqlStringDataInsert = ""
                    sqlStringDataValues = ""

                    sqlStringInsert = "INSERT INTO " & TableNameDB & " ( "

                    ' Init the MySQL command with the SQL Statement generated in this SUB
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                    With commandMySQL
                        .Parameters.Clear()

                        If tempItem.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", tempItem.ListID)
                            sqlStringDataInsert = sqlStringDataInsert & "ListID"
                            sqlStringDataValues = sqlStringDataValues & "@ListID"
                        End If

                        If tempItem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempItem.TimeCreated))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeCreated"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempItem.TimeModified))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeModified"
                            sqlStringDataValues = sqlStringDataValues & ",@TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempItem.EditSequence)
                            sqlStringDataInsert = sqlStringDataInsert & ",EditSequence"
                            sqlStringDataValues = sqlStringDataValues & ",@EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", tempItem.Name)
                            sqlStringDataInsert = sqlStringDataInsert & ",Name"
                            sqlStringDataValues = sqlStringDataValues & ",@Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(tempItem.IsActive))
                            sqlStringDataInsert = sqlStringDataInsert & ",IsActive"
                            sqlStringDataValues = sqlStringDataValues & ",@IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasureType", tempItem.UnitOfMeasureType)
                            sqlStringDataInsert = sqlStringDataInsert & ",UnitOfMeasureType"
                            sqlStringDataValues = sqlStringDataValues & ",@UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.AddWithValue("@BaseUnitName", tempItem.BaseUnitName)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitName"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.AddWithValue("@BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation)
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitAbbreviation"
                            sqlStringDataValues = sqlStringDataValues & ",@BaseUnitAbbreviation"
                        End If

                        If tempItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempItem.UserData)
                            sqlStringDataInsert = sqlStringDataInsert & ",UserData"
                            sqlStringDataValues = sqlStringDataValues & ",@UserData"

                        End If


                        ' Example: a record with every field set except UserData gives "INSERT
                        ' INTO unitofmeasureset (
                        ' ListID,TimeCreated,TimeModified,EditSequence,Name,IsActive,UnitOfMeasureType,BaseUnitName,BaseUnitAbbreviation
                        ' )" with matching @ placeholders in the same order.
                        sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert

                    End With

                    ' Execute the sqlStringInsert in MySQL.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' A failed parent row is logged with its statement text and skipped; the next set
                ' is still written.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & tempItem.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try


        Next


        If gSupportSubTablesPopulate Then
            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try

                        ' Checked before START TRANSACTION, so a cancel never leaves a MySQL
                        ' transaction open.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the stored rows as they were.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete is part of the transaction, so it is undone if any insert
                        ' below fails.
                        DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "DefaultUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.defaultUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.defaultUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO defaultunitret ( "

                            ' Init the MySQL command with the SQL Statement generated in this SUB
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                            With commandMySQL
                                .Parameters.Clear()


                                If item.UnitUsedFor <> "" Then
                                    .Parameters.AddWithValue("@UnitUsedFor", item.UnitUsedFor)
                                    sqlStringDataInsert = sqlStringDataInsert & "UnitUsedFor"
                                    sqlStringDataValues = sqlStringDataValues & "@UnitUsedFor"
                                End If


                                If item.Unit <> "" Then
                                    .Parameters.AddWithValue("@Unit", item.Unit)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Unit"
                                    sqlStringDataValues = sqlStringDataValues & ",@Unit"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in MySQL.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' The commit makes the delete and all inserts for this set take effect
                        ' together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Rolled back before logging, so this set's stored DefaultUnit rows are
                        ' unchanged when the error is recorded.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Runs outside any transaction and clears stored rows for a set with no
                    ' DefaultUnit entries.
                    DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next

            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try

                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The delete and the inserts run in one transaction, so a failed insert
                        ' leaves the stored rows as they were.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "RelatedUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.relatedUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.relatedUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO relatedunitret ( "

                            ' Init the MySQL command with the SQL Statement generated in this SUB
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                            With commandMySQL
                                .Parameters.Clear()


                                If item.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", item.Name)
                                    sqlStringDataInsert = sqlStringDataInsert & "Name"
                                    sqlStringDataValues = sqlStringDataValues & "@Name"
                                End If


                                If item.Abbreviation <> "" Then
                                    .Parameters.AddWithValue("@Abbreviation", item.Abbreviation)
                                    sqlStringDataInsert = sqlStringDataInsert & ",Abbreviation"
                                    sqlStringDataValues = sqlStringDataValues & ",@Abbreviation"
                                End If


                                If item.ConversionRatio <> "" Then
                                    ' Text that is not a number throws here, and the Catch below
                                    ' rolls back this set's RelatedUnit rows.
                                    .Parameters.AddWithValue("@ConversionRatio", Convert.ToDecimal(item.ConversionRatio, Globalization.CultureInfo.InvariantCulture))
                                    sqlStringDataInsert = sqlStringDataInsert & ",ConversionRatio"
                                    sqlStringDataValues = sqlStringDataValues & ",@ConversionRatio"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", item.PARENT_IDKEY)
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",@PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", item.SeqNum.ToString)
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",@SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in MySQL.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' Committed per set; a failure in a later set does not undo this one.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Clears stored RelatedUnit rows for a set whose list is empty.
                    DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next
        End If


    End Sub
    ''' <summary>
    ''' Oracle writer. It has the same two passes as the others, with :name placeholders and
    ''' OracleParameter objects. OracleCommand binds by position unless BindByName is set, and it is
    ''' not set here, so the order of the Parameters.Add calls must follow the order of the
    ''' placeholders in the text. Child rows are written without a transaction.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sqlString As String = ""
        Dim sqlStringInsert As String = ""
        Dim sqlStringDataInsert As String = ""
        Dim sqlStringDataValues As String = ""
        Dim isRecordExist As Object = 0

        For Each tempItem In unitOfMeasureSetList
            Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent = gRecordSent + 1

                sqlStringInsert = ""

                RaiseEvent StatusEvent("Sending to database: " & "UnitOfMeasureSet")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'This select statement is correctly done for Access, SQL Server And MySQL. It's not correctly done for Oracle. Oracle data need a owner prior to the database
                'table name. For most cases, the owner is the user provided to login to the database.

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    sqlString = "SELECT COUNT(*) FROM " & TableNameDB & " WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(sqlString, oConnOracle)
                    ' The parameter name has no colon; the colon appears only in the statement
                    ' text.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(tempItem.ListID, "")))
                    isRecordExist = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If


                ' The result from the lookup picks UPDATE or INSERT as in the other writers.
                If isRecordExist > 0 Then

                    sqlStringInsert = "UPDATE " & TableNameDB & " Set "
                    ' Init the Oracle command with the SQL Statement generated in this SUB
                    commandOracle = New OracleCommand()

                    With commandOracle
                        .Parameters.Clear()

                        If tempItem.TimeCreated <> "" Then
                            ' TimeCreated is the first SET item, so it is the first parameter
                            ' added, matching positional binding.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempItem.TimeCreated)))
                            sqlStringInsert = sqlStringInsert & "TimeCreated=:TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempItem.TimeModified)))
                            sqlStringInsert = sqlStringInsert & ",TimeModified=:TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempItem.EditSequence))
                            sqlStringInsert = sqlStringInsert & ",EditSequence=:EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempItem.Name))
                            sqlStringInsert = sqlStringInsert & ",Name=:Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            ' IsActive is passed as the text from the record, while the other
                            ' writers convert it to Boolean first.
                            .Parameters.Add(New OracleParameter("IsActive", tempItem.IsActive))
                            sqlStringInsert = sqlStringInsert & ",IsActive=:IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasureType", tempItem.UnitOfMeasureType))
                            sqlStringInsert = sqlStringInsert & ",UnitOfMeasureType=:UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitName", tempItem.BaseUnitName))
                            sqlStringInsert = sqlStringInsert & ",BaseUnitName=:BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation))
                            sqlStringInsert = sqlStringInsert & ",BaseUnitAbbreviation=:BaseUnitAbbreviation"
                        End If

                        .Parameters.Add(New OracleParameter("LSData", ""))
                        sqlStringInsert = sqlStringInsert & ",LSData=:LSData"
                        ' The comma clean-up after Set works the same here; only the placeholder
                        ' prefix differs.
                        sqlStringInsert = sqlStringInsert.Replace("Set ,", "Set ")

                        If tempItem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempItem.UserData))
                            sqlStringInsert = sqlStringInsert & ",UserData=:UserData"
                        End If

                        ' ListID is added last because WHERE ListID=:ListID holds the last
                        ' placeholder; with positional binding any other order would bind the
                        ' wrong values.
                        .Parameters.Add(New OracleParameter("ListID", If(tempItem.ListID, "")))
                        sqlStringInsert = sqlStringInsert & " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert
                    End With

                    ' Execute the sqlStringInsert in Oracle.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else ' Record doesn't exist. Do the Insert
                    sqlStringDataInsert = ""
                    sqlStringDataValues = ""

                    sqlStringInsert = "INSERT INTO " & TableNameDB & " ( "

                    ' Init the Oracle command with the SQL Statement generated in this SUB
                    commandOracle = New OracleCommand()

                    With commandOracle
                        .Parameters.Clear()

                        ' ListID starts both lists without a comma, as in the other writers.
                        If tempItem.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", tempItem.ListID))
                            sqlStringDataInsert = sqlStringDataInsert & "ListID"
                            sqlStringDataValues = sqlStringDataValues & ":ListID"
                        End If

                        If tempItem.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(tempItem.TimeCreated)))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeCreated"
                            sqlStringDataValues = sqlStringDataValues & ",:TimeCreated"
                        End If

                        If tempItem.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(tempItem.TimeModified)))
                            sqlStringDataInsert = sqlStringDataInsert & ",TimeModified"
                            sqlStringDataValues = sqlStringDataValues & ",:TimeModified"
                        End If

                        If tempItem.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", tempItem.EditSequence))
                            sqlStringDataInsert = sqlStringDataInsert & ",EditSequence"
                            sqlStringDataValues = sqlStringDataValues & ",:EditSequence"
                        End If

                        If tempItem.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", tempItem.Name))
                            sqlStringDataInsert = sqlStringDataInsert & ",Name"
                            sqlStringDataValues = sqlStringDataValues & ",:Name"
                        End If

                        If tempItem.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", tempItem.IsActive))
                            sqlStringDataInsert = sqlStringDataInsert & ",IsActive"
                            sqlStringDataValues = sqlStringDataValues & ",:IsActive"
                        End If

                        If tempItem.UnitOfMeasureType <> "" Then
                            .Parameters.Add(New OracleParameter("UnitOfMeasureType", tempItem.UnitOfMeasureType))
                            sqlStringDataInsert = sqlStringDataInsert & ",UnitOfMeasureType"
                            sqlStringDataValues = sqlStringDataValues & ",:UnitOfMeasureType"
                        End If

                        If tempItem.BaseUnitName <> "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitName", tempItem.BaseUnitName))
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitName"
                            sqlStringDataValues = sqlStringDataValues & ",:BaseUnitName"
                        End If

                        If tempItem.BaseUnitAbbreviation <> "" Then
                            .Parameters.Add(New OracleParameter("BaseUnitAbbreviation", tempItem.BaseUnitAbbreviation))
                            sqlStringDataInsert = sqlStringDataInsert & ",BaseUnitAbbreviation"
                            sqlStringDataValues = sqlStringDataValues & ",:BaseUnitAbbreviation"
                        End If

                        If tempItem.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", tempItem.UserData))
                            sqlStringDataInsert = sqlStringDataInsert & ",UserData"
                            sqlStringDataValues = sqlStringDataValues & ",:UserData"

                        End If


                        ' The VALUES placeholders appear in the same order as the parameters were
                        ' added, which positional binding relies on.
                        sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlStringInsert

                    End With

                    ' Execute the sqlStringInsert in Oracle.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' A failed parent row is logged and skipped, and the loop continues with the next
                ' set.
                glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & tempItem.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try


        Next


        If gSupportSubTablesPopulate Then

            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.defaultUnitRetList.Count > 0 Then
                    Try

                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' With no transaction, this delete stays in effect even if an insert below
                        ' fails, and any rows inserted before the failure also stay.
                        DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "DefaultUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.defaultUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.defaultUnitRetList
                            recordCounter += 1
                            ' Progress restarts for each set, counting only that set's DefaultUnit
                            ' entries.
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO defaultunitret ( "

                            ' Init the Oracle command with the SQL Statement generated in this SUB
                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()


                                If item.UnitUsedFor <> "" Then
                                    .Parameters.Add(New OracleParameter("UnitUsedFor", item.UnitUsedFor))
                                    sqlStringDataInsert = sqlStringDataInsert & "UnitUsedFor"
                                    sqlStringDataValues = sqlStringDataValues & ":UnitUsedFor"
                                End If


                                If item.Unit <> "" Then
                                    .Parameters.Add(New OracleParameter("Unit", item.Unit))
                                    sqlStringDataInsert = sqlStringDataInsert & ",Unit"
                                    sqlStringDataValues = sqlStringDataValues & ",:Unit"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", item.PARENT_IDKEY))
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",:PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    ' SeqNum is bound as a string, after PARENT_IDKEY, matching
                                    ' its place in the column list.
                                    .Parameters.Add(New OracleParameter("SeqNum", item.SeqNum.ToString))
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",:SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in Oracle.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Clears stored DefaultUnit rows for a set whose list is empty.
                    DeleteChildRecordFromDB("defaultunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next

            For Each tempUnitOfMeasureSet In unitOfMeasureSetList
                'Handling related child Objects in each table. We have lists of DefaultUnit and RelatedUnit
                If tempUnitOfMeasureSet.relatedUnitRetList.Count > 0 Then
                    Try

                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Same delete-then-insert pattern as the DefaultUnit pass, again without a
                        ' transaction.
                        DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)

                        RaiseEvent StatusEvent("Sending to database: " & "RelatedUnit")

                        Dim recordCounter As Long = 0
                        Dim recordTotal As Long = tempUnitOfMeasureSet.relatedUnitRetList.Count
                        For Each item In tempUnitOfMeasureSet.relatedUnitRetList
                            recordCounter += 1
                            RaiseEvent RecordEvent(recordCounter, recordTotal)

                            sqlStringDataInsert = ""
                            sqlStringDataValues = ""
                            sqlStringInsert = "INSERT INTO relatedunitret ( "

                            ' Init the Oracle command with the SQL Statement generated in this SUB
                            commandOracle = New OracleCommand()

                            With commandOracle
                                .Parameters.Clear()


                                If item.Name <> "" Then
                                    .Parameters.Add(New OracleParameter("Name", item.Name))
                                    sqlStringDataInsert = sqlStringDataInsert & "Name"
                                    sqlStringDataValues = sqlStringDataValues & ":Name"
                                End If


                                If item.Abbreviation <> "" Then
                                    .Parameters.Add(New OracleParameter("Abbreviation", item.Abbreviation))
                                    sqlStringDataInsert = sqlStringDataInsert & ",Abbreviation"
                                    sqlStringDataValues = sqlStringDataValues & ",:Abbreviation"
                                End If


                                If item.ConversionRatio <> "" Then
                                    ' The ratio text is parsed with the invariant culture; text
                                    ' that is not a number throws, and the Catch ends the inserts
                                    ' for this set only.
                                    .Parameters.Add(New OracleParameter("ConversionRatio", Convert.ToDecimal(item.ConversionRatio, Globalization.CultureInfo.InvariantCulture)))
                                    sqlStringDataInsert = sqlStringDataInsert & ",ConversionRatio"
                                    sqlStringDataValues = sqlStringDataValues & ",:ConversionRatio"
                                End If


                                If item.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", item.PARENT_IDKEY))
                                    sqlStringDataInsert = sqlStringDataInsert & ",PARENT_IDKEY"
                                    sqlStringDataValues = sqlStringDataValues & ",:PARENT_IDKEY"
                                End If


                                If item.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", item.SeqNum.ToString))
                                    sqlStringDataInsert = sqlStringDataInsert & ",SeqNum"
                                    sqlStringDataValues = sqlStringDataValues & ",:SeqNum"
                                End If


                                sqlStringInsert = sqlStringInsert & sqlStringDataInsert.TrimStart(","c) & " ) " & "VALUES ( " & sqlStringDataValues.TrimStart(","c) & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sqlStringInsert

                            End With

                            ' Execute the sqlStringInsert in Oracle.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. " & "ListID:" & tempUnitOfMeasureSet.ListID & ". " & sqlStringInsert & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' Clears stored RelatedUnit rows for a set whose list is empty.
                    DeleteChildRecordFromDB("relatedunitret", tempUnitOfMeasureSet.ListID)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into the given list. With no _Response text it reads gResponse,
    ''' and _AddRs picks the add reply element instead of the query reply element. It appends to the
    ''' list without clearing it and leaves the found response element in the shared gResponseNode.
    ''' </summary>
    Private Sub WalkUnitOfMeasureSetQueryRs(_unitOfMeasureSetList As List(Of UnitOfMeasureSet), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Try
            'gResponseNode has to be already defined to create a proper xpath
            glog.LogEntry(gInfo, "Parsing " & "UnitOfMeasureSet" & " Response.", gMyName, False)
            Dim xmldoc As New XmlDocument
            ' With no resolver, DTDs and external entities named in the reply are not fetched.
            xmldoc.XmlResolver = Nothing

            If _Response <> "" Then
                ' LoadXml throws on text that is not well-formed XML, including an empty string;
                ' the Catch logs it and the list stays as it was.
                xmldoc.LoadXml(_Response)
            Else
                xmldoc.LoadXml(gResponse)
            End If

            Dim xmlNodeList As XmlNodeList

            If _AddRs Then
                ' The add reply element is the one AddRecords asks for, when it writes a newly
                ' added set back to the database.
                xmlNodeList = xmldoc.GetElementsByTagName("UnitOfMeasureSetAddRs")
            Else
                xmlNodeList = xmldoc.GetElementsByTagName("UnitOfMeasureSetQueryRs")
            End If

            ' When the element is absent nothing is parsed, the list is left as it was and no log
            ' entry is written.
            If xmlNodeList.Count > 0 Then
                ' Only the first matching element becomes gResponseNode.
                gResponseNode = xmlNodeList.Item(0)

                ' gStatusCode must be numeric text, or Convert.ToInt32 throws and the Catch logs a
                ' parse error; negative codes skip the walk.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' The leading // makes the search start at the document root, so every
                    ' UnitOfMeasureSetRet in the reply is walked, not only those under
                    ' gResponseNode.
                    Dim unitOfMeasureSetRetList = gResponseNode.SelectNodes("//UnitOfMeasureSetRet")

                    For i As Integer = 0 To unitOfMeasureSetRetList.Count - 1
                        Dim unitOfMeasureSetRet As XmlNode = unitOfMeasureSetRetList.Item(i)
                        ' Each set is walked on its own, and a failure inside one is caught there,
                        ' so the remaining sets are still added.
                        WalkUnitOfMeasureSetRet(unitOfMeasureSetRet, _unitOfMeasureSetList)
                    Next
                End If
            End If

        Catch ex As Exception

            glog.LogEntry(gError, "Error Parsing " & "UnitOfMeasureSet" & " Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkUnitOfMeasureSetQueryRs", ex.Message, "", Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Builds one UnitOfMeasureSet from a UnitOfMeasureSetRet node and adds it to the list. Each
    ''' field is copied only when its element exists, so absent elements leave the new object's
    ''' initial value in place. The set is added only after all fields and children are read, so an
    ''' error partway drops the whole set.
    ''' </summary>
    Private Sub WalkUnitOfMeasureSetRet(
            ByVal UnitOfMeasureSetRet As XmlNode,
            _unitOfMeasureSetList As List(Of UnitOfMeasureSet))
        'Service routine called by WalkUnitOfMeasureSetQueryRs to extract data from the UnitOfMeasureSetRet object
        Try

            If UnitOfMeasureSetRet Is Nothing Then
                Exit Try
            End If

            ' tempDefaultUnitRet and tempRelatedUnitRet are replaced on each loop pass below, so
            ' these first instances are never added to any list.
            Dim tempUnitOfMeasureSet As New UnitOfMeasureSet
            Dim tempDefaultUnitRet As New DefaultUnitRet
            Dim tempRelatedUnitRet As New RelatedUnitRet

            With tempUnitOfMeasureSet
                ' ListID is read first because the child loops below copy it into PARENT_IDKEY.
                If Not (UnitOfMeasureSetRet.SelectSingleNode("./ListID") Is Nothing) Then
                    .ListID = UnitOfMeasureSetRet.SelectSingleNode("./ListID").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./TimeCreated") Is Nothing) Then
                    .TimeCreated = UnitOfMeasureSetRet.SelectSingleNode("./TimeCreated").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./TimeModified") Is Nothing) Then
                    .TimeModified = UnitOfMeasureSetRet.SelectSingleNode("./TimeModified").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./EditSequence") Is Nothing) Then
                    .EditSequence = UnitOfMeasureSetRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./Name") Is Nothing) Then
                    .Name = UnitOfMeasureSetRet.SelectSingleNode("./Name").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./IsActive") Is Nothing) Then
                    ' IsActive is kept as the element's text; the writers decide how to convert
                    ' it.
                    .IsActive = UnitOfMeasureSetRet.SelectSingleNode("./IsActive").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./UnitOfMeasureType") Is Nothing) Then
                    .UnitOfMeasureType = UnitOfMeasureSetRet.SelectSingleNode("./UnitOfMeasureType").InnerText
                End If

                ' The base unit sits one level down in a BaseUnit element, and its values go into
                ' the flat BaseUnitName and BaseUnitAbbreviation fields that match the parent
                ' table's columns.
                If Not (UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Name") Is Nothing) Then
                    .BaseUnitName = UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Name").InnerText
                End If

                If Not (UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Abbreviation") Is Nothing) Then
                    .BaseUnitAbbreviation = UnitOfMeasureSetRet.SelectSingleNode("./BaseUnit/Abbreviation").InnerText
                End If
                '   Handling related child Objects in each table.
                '	Walking RelatedUnit
                Dim relatedUnitRetList = UnitOfMeasureSetRet.SelectNodes("./RelatedUnit")
                ' The ./ path selects only direct RelatedUnit children of this set.
                If relatedUnitRetList IsNot Nothing Then
                    For i As Integer = 0 To relatedUnitRetList.Count - 1
                        ' A new object for each element; reusing one object would put the same
                        ' instance into the list several times.
                        tempRelatedUnitRet = New RelatedUnitRet

                        Dim Ret As XmlNode = relatedUnitRetList.Item(i)

                        If Not (Ret.SelectSingleNode("./Name") Is Nothing) Then
                            tempRelatedUnitRet.Name = Ret.SelectSingleNode("./Name").InnerText
                        End If

                        If Not (Ret.SelectSingleNode("./Abbreviation") Is Nothing) Then
                            tempRelatedUnitRet.Abbreviation = Ret.SelectSingleNode("./Abbreviation").InnerText
                        End If

                        If Not (Ret.SelectSingleNode("./ConversionRatio") Is Nothing) Then
                            ' ConversionRatio is kept as text; the writers convert it with the
                            ' invariant culture when inserting.
                            tempRelatedUnitRet.ConversionRatio = Ret.SelectSingleNode("./ConversionRatio").InnerText
                        End If

                        ' Assigning the Parent ID to Link to the UnitOfMeasureSet Object
                        tempRelatedUnitRet.PARENT_IDKEY = tempUnitOfMeasureSet.ListID
                        ' Sequence numbers follow document order and start at 1. Example: three
                        ' RelatedUnit elements get 1, 2 and 3.
                        tempRelatedUnitRet.SeqNum = i + 1
                        tempUnitOfMeasureSet.relatedUnitRetList.Add(tempRelatedUnitRet)
                    Next
                End If
                '	Walking DefaultUnit
                Dim defaultUnitRetList = UnitOfMeasureSetRet.SelectNodes("./DefaultUnit")
                ' DefaultUnit elements are read the same way, from direct children only.
                If defaultUnitRetList IsNot Nothing Then
                    For i As Integer = 0 To defaultUnitRetList.Count - 1
                        tempDefaultUnitRet = New DefaultUnitRet

                        Dim Ret As XmlNode = defaultUnitRetList.Item(i)

                        If Not (Ret.SelectSingleNode("./UnitUsedFor") Is Nothing) Then
                            tempDefaultUnitRet.UnitUsedFor = Ret.SelectSingleNode("./UnitUsedFor").InnerText
                        End If

                        If Not (Ret.SelectSingleNode("./Unit") Is Nothing) Then
                            tempDefaultUnitRet.Unit = Ret.SelectSingleNode("./Unit").InnerText
                        End If

                        ' Assigning the Parent ID to Link to the UnitOfMeasureSet Object
                        tempDefaultUnitRet.PARENT_IDKEY = tempUnitOfMeasureSet.ListID
                        ' DefaultUnit numbering starts again at 1, separate from the RelatedUnit
                        ' numbers.
                        tempDefaultUnitRet.SeqNum = i + 1
                        tempUnitOfMeasureSet.defaultUnitRetList.Add(tempDefaultUnitRet)
                    Next
                End If

            End With

            'Adding UnitOfMeasureSet to List<UnitOfMeasureSet>
            _unitOfMeasureSetList.Add(tempUnitOfMeasureSet)

        Catch ex As Exception
            ' The log entry carries only the exception message, while the NewError record names
            ' this routine.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkUnitOfMeasureSetRet", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region

End Class
