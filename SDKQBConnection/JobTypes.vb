' Copies QuickBooks job types into a local database table and sends locally added or deleted job
' types back to QuickBooks. Populate and RefreshFromQB send a qbXML query, WalkJobTypeQueryRs and
' WalkJobTypeRet turn each JobTypeRet into a JobType in jobTypeList, and SendResponseToDatabase
' writes that list through the routine for the configured database, updating a row when its ListID
' is found and inserting one otherwise. UpdateQB reads pending rows into jobTypeListToUpd and
' hands each to AddRecords or DeleteRecords, which send the requests and, when gRefreshDatabase is
' set, bring the local table back in line. The steps pass results through gResponse, gStatusCode,
' gStatusMessage, gCancel and the counters rather than through arguments, so each step reads what
' the previous call left there.
Imports System.Data.OleDb
Imports System.Xml

''' <summary>
''' One instance holds the parse buffer and the pending-change list between calls; each public
''' operation replaces these lists at its start, so records from an earlier run are not written
''' again by the next one.
''' </summary>
Public Class JobTypes

    ''' <summary>
    ''' Passed to the qbXML request helpers and used in log and error text, while TableNameDB goes
    ''' to the database helpers.
    ''' </summary>
    Public Const TableNameQB = "JobType"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' The populate routines name the table jobtype directly in their SQL text rather than reading
    ''' this constant, so a rename has to change both this value and every SQL string below.
    ''' </summary>
    Public Const TableNameDB = "jobtype"
    Public Const EnumTableName = Enumerations.qbTableName.qbJobType
    'define table special needs
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True 'don't use

    ''' <summary>
    ''' Buffer that WalkJobTypeRet fills and the populate routines read. It is replaced with a new
    ''' list before each parse, and AddRecords replaces it again so that it holds only the record
    ''' returned by one add.
    ''' </summary>
    Public jobTypeList As New List(Of JobType)
    ''' <summary>
    ''' Rows read from the database for UpdateQB: all add rows come first, then all delete rows,
    ''' each in the order its reader returns them, and the loop in UpdateQB sends them in that
    ''' order.
    ''' </summary>
    Public jobTypeListToUpd As New List(Of JobType)


#Region "POPULATE AND REFRESH "

    ''' <summary>
    ''' Listeners get progress text through StatusEvent and sent/total counts through RecordEvent.
    ''' CancelEvent is raised by the step that notices gCancel, after which that method returns
    ''' False or exits without sending or writing anything more.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    ''' <summary>
    ''' Full load: fetches every job type and writes them all. The order is count query, full query,
    ''' status check, parse, connection open, AppendStartQuery, optional rebuild or clear, write,
    ''' AppendEndQuery. It returns True only when that write path finishes without a cancel. A zero
    ''' count, an empty reply or a non-zero status code ends in False, and the log entry is chosen
    ''' from gStatusMessage.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
            gRecordSent = 0

            'clean the list
            jobTypeList = New List(Of JobType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is polled between steps. Returning here leaves jobTypeList empty and the
            ' database untouched.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Query for record count
            GetRecordCountFullPopulateTables(TableNameQB, Enumerations.qbTableName.qbJobType)
            ' gRetCount is compared as text, and only the exact string "0" skips the query. That
            ' path drops to the status-message check at the end, so an empty table returns False,
            ' with a warning or an error chosen from whatever message the count query left.
            If gRetCount = "0" Then
                'no records to query
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'query QB 
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.qbJobType)

                RaiseEvent StatusEvent("QuickBooks Queried")
                ' A cancel after the query throws away the reply before anything is parsed or
                ' written.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'check if gResponse is empty before parsing
                If gResponse = "" Then
                    glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                    Return False
                End If
                'read status code and status message
                Call GetAttributes(TableNameQB)

                'check status code, warn the user if any
                If gStatusCode = "0" Then
                    'status code indicates success
                    ' trace values for each dataset in the selected QBXML Entity
                    Call TracePopulateSave(TableNameQB, "")
                    'Parse response
                    WalkJobTypeQueryRs(jobTypeList, "", False)
                    RaiseEvent StatusEvent("Sending records to database")
                    ' Last cancel point that leaves the database untouched; after it the
                    ' connection is opened and the table may be rebuilt or cleared.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The total shown in RecordEvent. gRecordSent restarts at 0 and the populate
                    ' routine adds 1 per record, so three records give the events (1,3), (2,3) and
                    ' (3,3), failed records included.
                    gtotalRecord = jobTypeList.Count
                    gRecordSent = 0

                    ' A failed open raises CancelEvent as well as logging, so listeners react as
                    ' they would to a stopped run.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating JobType Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' AppendStartQuery and AppendEndQuery bracket the whole write, including the
                    ' rebuild or clear below. gAppendData "del" either rebuilds the table or calls
                    ' DeleteRecordFromDB, chosen by gCreateTablesFromScratch, and any other value
                    ' skips both calls. Both happen after the connection check.
                    Call AppendStartQuery(TableNameDB)

                    'create table
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' A cancel inside the write leaves the record loop early. Returning here skips
                    ' AppendEndQuery, so the closing step runs only after every record has been
                    ' tried.
                    Call SendResponseToDatabase()
                    If gCancel Then
                        Return False
                    End If

                    Call AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If
            ' Exact string match: this one reply is treated as an empty or unsupported table and
            ' logged as a warning. Any other text, including an empty message, is logged as an
            ' error. Both paths return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "JobType is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating JobType  Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating JobType  Table. " & ex.Message, gMyName, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental sync. It first removes the local rows of job types that QuickBooks reports as
    ''' deleted, then asks for changed records and writes them with the existence lookup switched
    ''' on, so a changed record updates its row and a new one is inserted. There is no count query
    ''' and no rebuild or clear, unlike Populate. Returns True only when the write finishes without
    ''' a cancel.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing JobType Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing JobType Table.")
            gRecordSent = 0

            'clean the list
            jobTypeList = New List(Of JobType)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' The status text above names a record-count step, but this method sends no count
            ' query, so the two cancel checks run one after the other.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'query QB
            Call HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.qbJobType)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel here comes after the deleted-list step has already removed rows, so the
            ' local table can change even when the refresh returns False.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'check if gResponse is empty before parsing
            If gResponse = "" Then
                glog.LogEntry(gError, "JobType: " & gStatusMessage, gMyName, False)
                Return False
            End If

            'read status code and status message
            Call GetAttributes(TableNameQB)

            'check status code, warn the user if any
            If gStatusCode = "0" Then
                'status code indicates success
                ' trace values for each dataset in the selected QBXML Entity
                Call TraceRefreshSave(TableNameQB)
                'Parse response
                WalkJobTypeQueryRs(jobTypeList, "", False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = jobTypeList.Count
                gRecordSent = 0

                'save results to database
                mRefreshing = True
                Call SendResponseToDatabase()
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            Else
            End If
            ' Two exact replies mean nothing changed: the plain message and the one prefixed with
            ' the table name, "JobType table. A query request did not find a matching object in
            ' QuickBooks". Both are logged at info level and still return False, so the result
            ' alone does not tell "no changes" apart from a failure.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "JobType table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing JobType table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing JobType table. " & ex.Message, gMyName, False)
            ' The refresh path also adds an error-table row through NewError, keyed by the table
            ' name, with no record ID.
            NewError(Me.TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies QuickBooks deletions to the local table. It sends the deleted-list query, reads its
    ''' status, parses the reply, and removes the local row for each ListID in gListDeletedRetList.
    ''' It returns nothing and catches every exception, so a caller cannot tell whether any row was
    ''' removed.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            'this will handles deleted list from QB
            Call SendRequestToQB_ListDeletedQuery(TableNameQB, Enumerations.qbTableName.qbJobType)
            Call GetAttributesListDeleted()
            ' Any code other than "0" skips the loop without writing a log entry.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()

                'delete deleted records from DB
                Dim _deletedRecord As Boolean = False
                For Each record In gListDeletedRetList
                    Call DeleteListRecordFromDB(Me.TableNameDB, record.ListID, _deletedRecord)
                    If _deletedRecord = True Then
                        glog.LogEntry(gInfo, record.PrintData,
                                       "ListDeleted", False)
                    End If
                Next
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB JobType table. " & ex.Message, gMyName, False)
            NewError(Me.TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

#Region "UPDATE RECORDS"
    ''' <summary>
    ''' Sends local changes to QuickBooks. It gathers the rows marked for add and for delete, then
    ''' passes each to AddRecords or DeleteRecords with a running request number. A failure on one
    ''' record is logged and the loop moves on. It returns False only on a cancel or on an error
    ''' outside the per-record loop, so True does not mean that every record was accepted.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. " & TableNameQB & " table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & TableNameQB & " table.")
            gRecordSent = 0

            'initialize local iterator 
            Dim iterator As Integer = 1

            'define global qbXML request/response recorder
            gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both recorders are replaced at the start of each run. AddRecords and DeleteRecords
            ' append one request entry and one response entry per record they handle, keyed by
            ' ListID, so the nth entries of the two lists belong together.
            gRequestXmlList = New List(Of Tuple(Of String, String))

            'clean the list
            jobTypeListToUpd = New List(Of JobType)

            'fill the list with "job types ready to add"
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            ' A reader that is Nothing skips that kind of row. Each reader is closed before
            ' dataReaderObject is pointed at the next one.
            If Not dataReaderObject Is Nothing Then
                'init a new job type
                Dim newJobType As JobType
                While dataReaderObject.Read
                    newJobType = New JobType
                    ' The Operation value tested in the loop below comes from the row loaded here,
                    ' because nothing else in this class sets it.
                    newJobType.SetDataFromDB(dataReaderObject)
                    jobTypeListToUpd.Add(newJobType)
                End While
                dataReaderObject.Close()
            End If

            'fill the list with "job types ready to delete"
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Dim bill As JobType
                'init a new job type
                While dataReaderObject.Read
                    bill = New JobType
                    bill.SetDataFromDB(dataReaderObject)
                    jobTypeListToUpd.Add(bill)
                End While

                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Database queried")
            ' The second check follows the status event, so no request is sent if gCancel has been
            ' set by then.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The add and delete totals shown in RecordEvent are read from the table entry for
            ' gCurrentTableNameDB, not counted from jobTypeListToUpd.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            'loop through the job type list to send each record to QB.

            For Each record In jobTypeListToUpd
                Try
                    ' Set before dispatch so that the error rows written by DeleteRecords and
                    ' AddRecords carry this ListID, and so that AddRecords can put UserData back
                    ' on the record it reads from the QuickBooks reply.
                    gIDKEYUpdating = record.ListID
                    gUserData = record.UserData

                    ' Is the record to delete or to add? 

                    If record.Operation = "delete" Then
                        ' Both tests run for every record. An Operation other than "delete" or
                        ' "add" sends nothing but still uses up a request number.
                        Call DeleteRecords(record)
                    End If
                    ' AddRecords receives the running count as its request ID. The counter also
                    ' moves for deletes, so add, delete, add sends the two adds with IDs 1 and 3.
                    If record.Operation = "add" Then
                        'this is a record to add
                        Call AddRecords(record, iterator)
                    End If

                    iterator += 1 'increment the local iterator used to track qbRequestID

                Catch ex As Exception
                    ' The counter also moves when a record throws, so the next record does not
                    ' reuse its number.
                    iterator += 1
                    'record the exception in the log
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. ListID:" & record.ListID & ". " & ex.Message, gMyName, False)
                    'update the error table
                    NewError(Me.TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    ' This skips the gCancel check below for the failed record. The next record's
                    ' helper checks gCancel itself before sending anything.
                    Continue For
                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Reached only when the loop completes; a cancel returns earlier and skips it.
            Call TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(Me.TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes one job type in QuickBooks by ListID. On success it counts the delete and, when
    ''' gRefreshDatabase is set, removes the matching local row. On failure it writes to the log and
    ''' the error table and passes the ListID to SetOperationFieldListID. Nothing is returned, so
    ''' UpdateQB sees the outcome only through the counters and gCancel.
    ''' </summary>
    Private Sub DeleteRecords(_tempJobType As JobType)
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                ' After this early exit UpdateQB reaches its own gCancel check, raises CancelEvent
                ' again and returns False.
                RaiseEvent CancelEvent()

                Exit Sub
            End If
            ' The request text is read back from gXmlBuilder after this call, so the request
            ' recorded below is the one just sent.
            Call DeleteListRecordFromQB(_tempJobType.ListID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
            ' The response entry joins gResponse and gResponseQBError, so the error text is kept
            ' next to the reply for this ListID.
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gResponse & gResponseQBError))


            ' Success is judged only by the status text "0". The progress event reports the
            ' running delete count against gRecordDeleteCount, which UpdateQB set.
            If gStatusCode = "0" Then
                'Status code is 0 which means gResponse is valide
                'let's update global record sent
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempJobType.ListID, gMyName, False)

                'should we refresh the qodbc database
                If gRefreshDatabase = True Then
                    'delete the record from qodbc database too
                    Call DeleteListRecordFromDB(TableNameDB, _tempJobType.ListID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempJobType.ListID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' If gRefreshDatabase = False, only log it
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                End If

            Else
                'update the error table
                NewError(Me.TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: JobType. Record: " & _tempJobType.ListID & ". " & gStatusMessage, gMyName, False)

                ' The failed row is passed to SetOperationFieldListID with the ListID it already
                ' has, the same call the add paths make on failure.
                Call SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If
            'nothing to return

        Catch ex As Exception

            'record the exception in the log
            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & TableNameQB & " table. ListID:" & _tempJobType.ListID & ". " & ex.Message, gMyName, False)

            'update the error table
            NewError(Me.TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Sends one qbXML add for a local row. The record is validated first; a valid one is built as
    ''' header, body and footer, sent, and judged by severity. On success with gRefreshDatabase set,
    ''' the local row stored under the old ListID is replaced by the record from the reply, so the
    ''' table then holds the ListID and fields from QuickBooks. _requestID goes into the request
    ''' header.
    ''' </summary>
    Private Sub AddRecords(_tempJobType As JobType, _requestID As Integer)
        Try
            Dim _strResponse As String

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' Checked per record, so a cancel stops the run before the next add is built. UpdateQB
            ' then sees gCancel and returns False.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            _strResponse = ""

            ' verify the record has all required fields for this operation
            _strResponse = _tempJobType.CheckBeforeSend_AddRq()

            ' CheckBeforeSend_AddRq returns an empty string when the record can be sent and a
            ' message otherwise. The message path in the Else branch sends nothing.
            If _strResponse = "" Then

                ' Header, body and footer are built in this order into gXmlBuilder before
                ' NewSendRequest sends the whole request. _requestID in the header gives each add
                ' in one run its own ID.
                Call BuildXmlTableHeaderAddRq(Me.TableNameQB, _requestID)

                'an empty string or an error message in _strResponse.
                'if BuildXml_AddRq return en return other than empty string, there is an error
                If _tempJobType.BuildXml_AddRq <> "" Then
                    ' Leaving here sends nothing and adds no request or response entry, so the two
                    ' recorders stay matched. This path writes no log entry or error row.
                    Exit Sub
                End If

                Call BuildXmlTableFooterAddRq(Me.TableNameQB)
                'this is the real deal: send QBXML AddRq request
                gResponse = gXmlBuilder.NewSendRequest()

                ' Everything below reads gStatusSeverity, gStatusMessage and gResponseQBError as
                ' they stand after this call.
                Call GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the error text when there is one and the severity text
                ' otherwise. It becomes "Added" once the database refresh below has run.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Recorded for both outcomes, success or failure, before the branch below, so
                ' every sent add leaves one request entry and one response entry.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, gResponse & gResponseQBError))
                'If Response is empty or severity is error, did we pass attributes correctly?
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Everythings's fine. let's update global record sent
                    gRecordAdded += 1
                    ' Reached for any severity other than "Error" when the reply is not empty, so
                    ' a warning still counts as added. The event reports the running add count
                    ' against gRecordAddCount.
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    ' Update the record in Database (delete/add)...
                    If gRefreshDatabase = True Then
                        'we need to delete the record from the database if it exits, and add the new record we just received

                        'reset jobTypeList
                        jobTypeList = New List(Of JobType)

                        'get the populate record from QB with the response to the add command
                        WalkJobTypeQueryRs(jobTypeList, gResponse, True) 'this is populating the job type list, the second param is the response from QB
                        ' WalkJobTypeRet never reads UserData, so the value from the database row,
                        ' kept in gUserData, is put back before the write. jobTypeList was just
                        ' reset, so SendResponseToDatabase writes only this record. First throws
                        ' when the AddRs held no JobTypeRet, and the catch below logs it.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If jobTypeList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempJobType.ListID)
                        jobTypeList.First.UserData = gUserData 'nedds to set userdata after a successful add 
                        ' Removes the row stored under the ListID the record had before sending,
                        ' because the reply carries the ListID that QuickBooks assigned. The write
                        ' below then stores the record under that new ID.
                        Call DeleteListRecordFromDB(TableNameDB, _tempJobType.ListID, False)

                        'now that we have the new record from QB, send an add command
                        Call SendResponseToDatabase()
                        ' SetOperationFieldListID on the next line receives the ListID from the
                        ' reply, not the old local one that was just deleted.
                        gOperationResult = "Added"
                        Call SetOperationFieldListID(TableNameDB, jobTypeList.First.ListID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        'nothing to add but just to log
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                    End If
                Else
                    'Something is wrong with Response. Maybe wrong attributes?
                    'record the exception in the log
                    NewError(Me.TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: JobType. " & gStatusMessage, gMyName, False)
                    ' On an error severity or an empty reply, the local row, still under its old
                    ' ListID, is passed to SetOperationFieldListID, as in the delete failure path.
                    Call SetOperationFieldListID(TableNameDB, _tempJobType.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If
                'nothing to retun, this function is a sub
            Else
                ' Raise gResponseQBError
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, ""))
                ' The validation message is stored in the response list and the request entry is
                ' empty, keeping the two recorders one-to-one for this ListID.
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempJobType.ListID, _strResponse))
                glog.LogEntry(gError, "JobType table. ListID: " & _tempJobType.ListID & ". Error . " & _strResponse, gMyName, False)
                'update the error table
                NewError(Me.TableNameQB, "AddRecords", _strResponse, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception

            'record the exception in the log
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & TableNameQB & " table. ListID:" & _tempJobType.ListID & ". " & ex.Message, gMyName, False)

            'update the error table
            NewError(Me.TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
            'nothing to retun, this function is a sub

        End Try
    End Sub
#End Region

#Region "Send response to database."
    ''' <summary>
    ''' Writes jobTypeList through the routine for gDatabaseSchema.DbType, and Azure uses the SQL
    ''' Server routine. A DbType not listed writes nothing and raises nothing. Each routine catches
    ''' errors per record, so this outer Catch sees only failures outside a record, such as reading
    ''' the schema.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call AccessPopulate()
                Case DatabaseType.SQLServer
                    Call SQLServerPopulate()
                Case DatabaseType.Azure
                    Call SQLServerPopulate()
                Case DatabaseType.MySQL
                    Call MySQLServerPopulate()
                Case DatabaseType.Oracle
                    Call OraclePopulate()

            End Select
        Catch EX As Exception
            glog.LogEntry(gError, "Error Sending JobType Response to database. " & EX.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", EX.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each record in jobTypeList over oConnAccess, updating or inserting. An optional COUNT
    ''' lookup chooses between a built UPDATE and a built INSERT, each listing only the fields whose
    ''' text is non-empty. A bad record is logged with its SQL and skipped, and a cancel exits at
    ''' the next record. The three routines below repeat this logic for other providers, so a column
    ''' change has to be made in all four.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sql As String = ""
        Dim SqlCount As String = ""
        Dim SqlInsertField2 As String = ""
        Dim SqlInsertValue2 As String = ""
        ' Declared outside the loop and assigned only when the lookup runs. The loop changes none
        ' of the values in the lookup condition, so either every record is looked up or CountTest
        ' stays 0 and every record is inserted.
        Dim CountTest As Object = 0

        For Each record In Me.jobTypeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                SqlCount = ""

                'Raiseing Record Panel events 

                RaiseEvent StatusEvent("Sending to database: JobType")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'count existing records for the ListID
                If (gSupportUserDataField = False And gAppendData = "") Or gSupportUserDataField = True Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"

                    commandAccess = New OleDbCommand(sql, oConnAccess)
                    ' A ListID of Nothing is sent as an empty string, so the parameter always has
                    ' a value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                    ' The COUNT comes back as an object and is compared with 0 below. Any count
                    ' above 0, duplicates included, selects the UPDATE, which then changes every
                    ' row with that ListID.
                    CountTest = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If
                'if the record is new, CountTest value would be equal to zero and we won't run this case statement
                'if the record exists, CountTest value would be greather than 0 so we update the database record instead of adding it. 
                If CountTest > 0 Then
                    'this is a update of an existing record
                    SqlCount = "UPDATE jobtype Set "
                    ' OleDb binds parameters by position rather than by name, so the AddWithValue
                    ' calls must stay in the same order as the placeholders in SqlCount, ending
                    ' with @ListID for the WHERE clause.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause without a leading comma, so when it
                        ' is empty the text starts "UPDATE jobtype Set ," until the Replace below
                        ' removes that comma.
                        If record.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the timestamp text. Text it cannot parse
                            ' throws, and the Catch then skips the whole record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlCount &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlCount &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlCount &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlCount &= ",Name=@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlCount &= ",FullName=@FullName"
                        End If
                        If record.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws and skips the record.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlCount &= ",IsActive=@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlCount &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlCount &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            ' Integer.Parse throws on non-numeric text, which skips the whole
                            ' record through the Catch.
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlCount &= ",Sublevel=@Sublevel"
                        End If
                        ' LSData is always written as empty on update, so any value already in
                        ' that column is cleared whenever the row is updated from QuickBooks.
                        .Parameters.AddWithValue("@LSData", "")
                        SqlCount &= ",LSData=@LSData"
                        ' Example: an empty TimeCreated and Name "Retail" give "UPDATE jobtype Set
                        ' ,Name=@Name,LSData=@LSData", which becomes "UPDATE jobtype Set
                        ' Name=@Name,LSData=@LSData". LSData is always appended first, so the SET
                        ' list is never empty.
                        SqlCount = SqlCount.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        ' UserData is set only when non-empty, so an update never blanks a stored
                        ' UserData value. In AddRecords this is the value copied back from
                        ' gUserData.
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlCount &= ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        SqlCount &= " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    ' gRowsUpdated counts statements run, not rows changed, so a ListID held by
                    ' two rows still adds 1.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    'update record updated
                    gRowsUpdated += 1

                Else
                    'this is a new record to add
                    SqlInsertField2 = ""
                    SqlInsertValue2 = ""

                    'AutoFill start here------------------------------------------->
                    SqlCount = "INSERT INTO jobtype ( "
                    ' The field list and the value list grow in step, so the nth column matches
                    ' the nth placeholder and, for OleDb, the nth parameter. Example: a record
                    ' with only ListID and Name gives "INSERT INTO jobtype ( ListID,Name ) VALUES
                    ' ( @ListID,@Name )"; columns not listed take the table's defaults.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' ListID is the only column added without a leading comma, so it has to
                        ' stay first in both lists.
                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            SqlInsertField2 &= "ListID"
                            SqlInsertValue2 &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlInsertField2 &= ",TimeCreated"
                            SqlInsertValue2 &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlInsertField2 &= ",TimeModified"
                            SqlInsertValue2 &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlInsertField2 &= ",EditSequence"
                            SqlInsertValue2 &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlInsertField2 &= ",Name"
                            SqlInsertValue2 &= ",@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlInsertField2 &= ",FullName"
                            SqlInsertValue2 &= ",@FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlInsertField2 &= ",IsActive"
                            SqlInsertValue2 &= ",@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlInsertField2 &= ",ParentRef_ListID"
                            SqlInsertValue2 &= ",@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlInsertField2 &= ",ParentRef_FullName"
                            SqlInsertValue2 &= ",@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlInsertField2 &= ",Sublevel"
                            SqlInsertValue2 &= ",@Sublevel"
                        End If
                        ' The insert has no LSData column, unlike the update, so on new rows that
                        ' column takes whatever the table gives it.
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlInsertField2 &= ",UserData"
                            SqlInsertValue2 &= ",@UserData"
                        End If

                        SqlCount = SqlCount & SqlInsertField2 & " ) VALUES ( " & SqlInsertValue2 & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The command from the failed record is disposed before logging. SqlCount goes
                ' into the log so the failing statement can be read there, and Continue For moves
                ' on with gRecordSent already counted for this record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & record.ListID & ". " & SqlCount & " " & ex.Message, gMyName, False)
                'update the error table
                NewError(Me.TableNameQB, "Populating Access", ex.Message, "", Nothing)
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' The same lookup, update and insert as AccessPopulate over oConnSQL, also used for Azure.
    ''' SqlClient binds by the @ names, so order alone does not tie placeholders to values here.
    ''' Keeping the same order as the Access routine keeps the four copies easy to compare.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sql As String = ""
        Dim SqlCount As String = ""
        Dim SqlInsertField2 As String = ""
        Dim SqlInsertValue2 As String = ""
        Dim CountTest As Object = 0

        For Each record In Me.jobTypeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                SqlCount = ""

                'Raiseing Record Panel events 

                RaiseEvent StatusEvent("Sending to database: JobType")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'count existing records for the ListID

                If (gSupportUserDataField = False And gAppendData = "") Or gSupportUserDataField = True Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))

                    ' COUNT(*) comes back boxed in the object and goes through the same test as in
                    ' AccessPopulate: any count above 0 updates.
                    CountTest = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                'if the record is new, CountTest value would be equal to zero and we won't run this case statement
                'if the record exists, CountTest value would be greather than 0 so we update the database record instead of adding it. 
                If CountTest > 0 Then
                    'this is a update of an existing record
                    SqlCount = "UPDATE jobtype Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlCount &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlCount &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlCount &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlCount &= ",Name=@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlCount &= ",FullName=@FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlCount &= ",IsActive=@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlCount &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlCount &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlCount &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SqlCount &= ",LSData=@LSData"
                        SqlCount = SqlCount.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlCount &= ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        SqlCount &= " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    'update record updated
                    gRowsUpdated += 1
                Else
                    'this is a new record to add
                    SqlInsertField2 = ""
                    SqlInsertValue2 = ""

                    'AutoFill start here------------------------------------------->
                    SqlCount = "INSERT INTO jobtype ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            SqlInsertField2 &= "ListID"
                            SqlInsertValue2 &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlInsertField2 &= ",TimeCreated"
                            SqlInsertValue2 &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlInsertField2 &= ",TimeModified"
                            SqlInsertValue2 &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlInsertField2 &= ",EditSequence"
                            SqlInsertValue2 &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlInsertField2 &= ",Name"
                            SqlInsertValue2 &= ",@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlInsertField2 &= ",FullName"
                            SqlInsertValue2 &= ",@FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlInsertField2 &= ",IsActive"
                            SqlInsertValue2 &= ",@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlInsertField2 &= ",ParentRef_ListID"
                            SqlInsertValue2 &= ",@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlInsertField2 &= ",ParentRef_FullName"
                            SqlInsertValue2 &= ",@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlInsertField2 &= ",Sublevel"
                            SqlInsertValue2 &= ",@Sublevel"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlInsertField2 &= ",UserData"
                            SqlInsertValue2 &= ",@UserData"
                        End If

                        SqlCount = SqlCount & SqlInsertField2 & " ) VALUES ( " & SqlInsertValue2 & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    gRowsAdded += 1

                End If


            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log text names SQL Server for Azure runs too, since both use this routine.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & record.ListID & ". " & SqlCount & " " & ex.Message, gMyName, False)
                'update the error table
                NewError(Me.TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' The same logic over oConnMySQL with MySqlCommand, using @ placeholders as the Access and SQL
    ''' Server routines do. MySQL returns COUNT(*) as a 64-bit integer, which the test below
    ''' compares with 0 in the same way.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sql As String = ""
        Dim SqlCount As String = ""
        Dim SqlInsertField2 As String = ""
        Dim SqlInsertValue2 As String = ""
        Dim CountTest As Object = 0

        For Each record In Me.jobTypeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1
                SqlCount = ""

                'Raiseing Record Panel events 

                RaiseEvent StatusEvent("Sending to database: JobType")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'count existing records for the ListID

                If (gSupportUserDataField = False And gAppendData = "") Or gSupportUserDataField = True Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM jobtype WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(record.ListID, ""))

                    CountTest = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                'if the record is new, CountTest value would be equal to zero and we won't run this case statement
                'if the record exists, CountTest value would be greather than 0 so we update the database record instead of adding it. 
                If CountTest > 0 Then
                    'this is a update of an existing record
                    SqlCount = "UPDATE jobtype Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlCount &= "TimeCreated=@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlCount &= ",TimeModified=@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlCount &= ",EditSequence=@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlCount &= ",Name=@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlCount &= ",FullName=@FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlCount &= ",IsActive=@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlCount &= ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlCount &= ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlCount &= ",Sublevel=@Sublevel"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SqlCount &= ",LSData=@LSData"
                        SqlCount = SqlCount.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlCount &= ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@ListID", If(record.ListID, ""))
                        SqlCount &= " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    'update record updated
                    gRowsUpdated += 1

                Else
                    'this is a new record to add
                    SqlInsertField2 = ""
                    SqlInsertValue2 = ""

                    'AutoFill start here------------------------------------------->
                    SqlCount = "INSERT INTO jobtype ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If record.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", record.ListID)
                            SqlInsertField2 &= "ListID"
                            SqlInsertValue2 &= "@ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(record.TimeCreated))
                            SqlInsertField2 &= ",TimeCreated"
                            SqlInsertValue2 &= ",@TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(record.TimeModified))
                            SqlInsertField2 &= ",TimeModified"
                            SqlInsertValue2 &= ",@TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", record.EditSequence)
                            SqlInsertField2 &= ",EditSequence"
                            SqlInsertValue2 &= ",@EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.AddWithValue("@Name", record.Name)
                            SqlInsertField2 &= ",Name"
                            SqlInsertValue2 &= ",@Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", record.FullName)
                            SqlInsertField2 &= ",FullName"
                            SqlInsertValue2 &= ",@FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(record.IsActive))
                            SqlInsertField2 &= ",IsActive"
                            SqlInsertValue2 &= ",@IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", record.ParentRef_ListID)
                            SqlInsertField2 &= ",ParentRef_ListID"
                            SqlInsertValue2 &= ",@ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", record.ParentRef_FullName)
                            SqlInsertField2 &= ",ParentRef_FullName"
                            SqlInsertValue2 &= ",@ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(record.Sublevel))
                            SqlInsertField2 &= ",Sublevel"
                            SqlInsertValue2 &= ",@Sublevel"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", record.UserData)
                            SqlInsertField2 &= ",UserData"
                            SqlInsertValue2 &= ",@UserData"
                        End If

                        SqlCount = SqlCount & SqlInsertField2 & " ) VALUES ( " & SqlInsertValue2 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1

                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & record.ListID & ". " & SqlCount & " " & ex.Message, gMyName, False)
                'update the error table
                NewError(Me.TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' The Oracle copy of the same write over oConnOracle, with :name placeholders and
    ''' OracleParameter objects. IsActive and Sublevel go in as their text instead of being
    ''' converted, so the provider and column types decide how that text is stored. The date fields
    ''' are still converted.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sql As String = ""
        Dim SqlCount As String = ""
        Dim SqlInsertField2 As String = ""
        Dim SqlInsertValue2 As String = ""
        Dim CountTest As Object = 0
        For Each record In Me.jobTypeList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                SqlCount = ""

                RaiseEvent StatusEvent("Sending to database: JobType")

                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'count existing records for the ListID

                If (gSupportUserDataField = False And gAppendData = "") Or gSupportUserDataField = True Or mRefreshing Then
                    ' ODP.NET binds by position unless BindByName is set, and these commands do
                    ' not set it, so here too the parameter order must match the order of the
                    ' placeholders.
                    sql = "SELECT COUNT(*) FROM jobtype WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sql, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(record.ListID, "")))

                    ' Oracle returns COUNT(*) as a decimal boxed in the object, and the test below
                    ' compares it with 0 in the same way.
                    CountTest = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                'if the record is new, CountTest value would be equal to zero and we won't run this case statement
                'if the record exists, CountTest value would be greather than 0 so we update the database record instead of adding it. 
                If CountTest > 0 Then
                    'this is a update of an existing record
                    SqlCount = "UPDATE jobtype Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            SqlCount &= "TimeCreated=:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            SqlCount &= ",TimeModified=:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", record.EditSequence))
                            SqlCount &= ",EditSequence=:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", record.Name))
                            SqlCount &= ",Name=:Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", record.FullName))
                            SqlCount &= ",FullName=:FullName"
                        End If
                        If record.IsActive <> "" Then
                            ' IsActive is passed as its text, for example "true", not as a Boolean
                            ' as in the other three routines.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", record.IsActive))
                            SqlCount &= ",IsActive=:IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", record.ParentRef_ListID))
                            SqlCount &= ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", record.ParentRef_FullName))
                            SqlCount &= ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            ' Sublevel is passed as text here, so Integer.Parse is never called
                            ' and a non-numeric value reaches the provider instead of the Catch.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", record.Sublevel))
                            SqlCount &= ",Sublevel=:Sublevel"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        SqlCount &= ",LSData=:LSData"
                        ' The same comma fix with :name placeholders: an empty TimeCreated turns
                        ' "UPDATE jobtype Set ,Name=:Name" into "UPDATE jobtype Set Name=:Name".
                        SqlCount = SqlCount.Replace("UPDATE jobtype Set ,", "UPDATE jobtype Set ")
                        If record.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", record.UserData))
                            SqlCount &= ",UserData=:UserData"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(record.ListID, "")))
                        SqlCount &= " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    'update record updated
                    gRowsUpdated += 1

                Else
                    'this is a new record to add
                    SqlInsertField2 = ""
                    SqlInsertValue2 = ""

                    'AutoFill start here------------------------------------------->
                    SqlCount = "INSERT INTO jobtype ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If record.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", record.ListID))
                            SqlInsertField2 &= "ListID"
                            SqlInsertValue2 &= ":ListID"
                        End If
                        If record.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(record.TimeCreated)))
                            SqlInsertField2 &= ",TimeCreated"
                            SqlInsertValue2 &= ",:TimeCreated"
                        End If
                        If record.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(record.TimeModified)))
                            SqlInsertField2 &= ",TimeModified"
                            SqlInsertValue2 &= ",:TimeModified"
                        End If
                        If record.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", record.EditSequence))
                            SqlInsertField2 &= ",EditSequence"
                            SqlInsertValue2 &= ",:EditSequence"
                        End If
                        If record.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", record.Name))
                            SqlInsertField2 &= ",Name"
                            SqlInsertValue2 &= ",:Name"
                        End If
                        If record.FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", record.FullName))
                            SqlInsertField2 &= ",FullName"
                            SqlInsertValue2 &= ",:FullName"
                        End If
                        If record.IsActive <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", record.IsActive))
                            SqlInsertField2 &= ",IsActive"
                            SqlInsertValue2 &= ",:IsActive"
                        End If
                        If record.ParentRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_ListID", record.ParentRef_ListID))
                            SqlInsertField2 &= ",ParentRef_ListID"
                            SqlInsertValue2 &= ",:ParentRef_ListID"
                        End If
                        If record.ParentRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ParentRef_FullName", record.ParentRef_FullName))
                            SqlInsertField2 &= ",ParentRef_FullName"
                            SqlInsertValue2 &= ",:ParentRef_FullName"
                        End If
                        If record.Sublevel <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Sublevel", record.Sublevel))
                            SqlInsertField2 &= ",Sublevel"
                            SqlInsertValue2 &= ",:Sublevel"
                        End If
                        If record.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", record.UserData))
                            SqlInsertField2 &= ",UserData"
                            SqlInsertValue2 &= ",:UserData"
                        End If

                        SqlCount = SqlCount & SqlInsertField2 & " ) VALUES ( " & SqlInsertValue2 & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SqlCount
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    gRowsAdded += 1

                End If


            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & record.ListID & ". " & SqlCount & " " & ex.Message, gMyName, False)
                'update the error table
                NewError(Me.TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                Continue For
            End Try
        Next


    End Sub
#End Region

#Region "Parse QuickBooks Response to JobType objects."
    ''' <summary>
    ''' Turns a qbXML reply into JobType objects appended to _jobTypeList. A non-empty _Response is
    ''' parsed instead of gResponse, and _AddRs picks JobTypeAddRs over JobTypeQueryRs as the
    ''' element to look for. Only the first such element is kept in gResponseNode before the
    ''' JobTypeRet elements are walked. Errors are caught and logged, and records added before an
    ''' error stay in the list.
    ''' </summary>
    Private Sub WalkJobTypeQueryRs(_jobTypeList As List(Of JobType), Optional _Response As String = "", Optional _AddRs As Boolean = False)
        Dim oList As XmlNodeList
        Try
            Dim xmlDoc As New XmlDocument
            ' A resolver of Nothing stops LoadXml from resolving external references, such as a
            ' DTD, while the reply is parsed.
            xmlDoc.XmlResolver = Nothing
            'either walk a response passed as a paramenter or the global response.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            'we change Oone parsing code , th eparam _AddRs will be true only when we add record so that we can process the response
            'for UI purposes but not for database refresh.

            If _AddRs Then
                'when qbXML AddRq command, we have a specific response which is jobTypeAddRs
                oList = xmlDoc.GetElementsByTagName("JobTypeAddRs")
            Else
                'when qbXML QueryRq command, we have a specific response which is jobTypeQueryRs
                oList = xmlDoc.GetElementsByTagName("JobTypeQueryRs")
            End If
            ' When no matching response element is found, the list is left unchanged and nothing
            ' is logged.
            If oList.Count > 0 Then
                'gResponseNode is a new XmlNode variable that hold the response to jobTypeQueryRs  or jobTypeAddRs
                gResponseNode = oList.Item(0)

                'if status code is negative there is an error, get out of that lower code expects positive status code.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    'this will find all JobTypeRet nodes and loop through them.
                    'in this instance, for every JobTypeRet node we find, we walk it.
                    Dim lObjectList As XmlNodeList = gResponseNode.SelectNodes("//JobTypeRet")
                    ' The status code tested above is the one left by the caller's GetAttributes
                    ' or GetAttributesFromAddRs call. Text that is not a number throws into the
                    ' Catch, and a negative code skips the walk. The XPath "//JobTypeRet" starts
                    ' at the document root, not at gResponseNode, so it collects JobTypeRet
                    ' elements from anywhere in the reply.
                    For i As Integer = 0 To lObjectList.Count - 1
                        'loop through all JobTypeRet and walk each one
                        Call WalkJobTypeRet(lObjectList.Item(i), _jobTypeList)
                    Next

                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing JobType Table." & ex.Message, gMyName, False)
            'update the error table
            NewError(Me.TableNameQB, "WalkJobTypeQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one JobType from a JobTypeRet element by copying the text of each child element it
    ''' finds. A missing child leaves that property as JobType sets it. ParentRef's ListID and
    ''' FullName are read only from inside a ParentRef element. The record is added only after every
    ''' field is read, so an exception drops that one record and the caller's loop goes on.
    ''' </summary>
    Private Sub WalkJobTypeRet(JobTypeRet As XmlNode, _jobTypeList As List(Of JobType))
        Try

            If JobTypeRet Is Nothing Then
                Return
            End If
            'create a new in local scope, JobType object to hold new values
            Dim jobTypeRecord As New JobType

            With jobTypeRecord
                ' Each lookup uses "./" so only direct children of this JobTypeRet are read.
                ' InnerText keeps the raw text, which the populate routines convert when they
                ' write it.
                If Not JobTypeRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = JobTypeRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = JobTypeRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = JobTypeRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = JobTypeRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = JobTypeRet.SelectSingleNode("./Name").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./FullName") Is Nothing Then
                    .FullName = JobTypeRet.SelectSingleNode("./FullName").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = JobTypeRet.SelectSingleNode("./IsActive").InnerText
                End If
                If Not JobTypeRet.SelectSingleNode("./ParentRef") Is Nothing Then
                    If Not JobTypeRet.SelectSingleNode("./ParentRef/ListID") Is Nothing Then
                        .ParentRef_ListID = JobTypeRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    End If
                    If Not JobTypeRet.SelectSingleNode("./ParentRef/FullName") Is Nothing Then
                        .ParentRef_FullName = JobTypeRet.SelectSingleNode("./ParentRef/FullName").InnerText
                    End If
                End If
                If Not JobTypeRet.SelectSingleNode("./Sublevel") Is Nothing Then
                    .Sublevel = JobTypeRet.SelectSingleNode("./Sublevel").InnerText
                End If

            End With
            'add the record to the job type list
            _jobTypeList.Add(jobTypeRecord)
        Catch ex As Exception
            ' The log line holds only the exception message, without the ListID of the record that
            ' failed.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            'update the error table
            NewError(Me.TableNameQB, "WalkJobTypeRet", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
