' Copies InventorySite list records between QuickBooks and a relational database in both
' directions. Populate and RefreshFromQB send a query, parse the XML reply into inventorySiteList
' with WalkInventorySiteQueryRs, and then SendResponseToDatabase picks the Access, SQL Server,
' MySQL or Oracle writer. That writer updates a row when its ListID is found and inserts one
' otherwise. UpdateQB reads the rows marked for add or update, sends each one through AddRecords
' or ModRecords, and can write QuickBooks' reply back to the table. Steps hand data to each other
' through inventorySiteList and module-level globals such as gResponse, gStatusCode, gCancel and
' the counters, so each call reads what the previous one left there.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports SDKQBConnection.Module_SDKCore
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports OracleInternal.Service
Imports OracleInternal.Secure.Network
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

Public Class InventorySites

    ''' <summary>
    ''' Working list that every database writer loops over. Populate, RefreshFromQB and UpdateQB
    ''' each start it empty. AddRecords and ModRecords replace it with the records parsed from a
    ''' single reply. SendResponseToDatabase therefore writes whatever the latest step left in this
    ''' field, and a caller must set it before any write.
    ''' </summary>
    Public inventorySiteList As List(Of InventorySite)

    ' QuickBooks TableName 
    Public Const TableNameQB As String = "InventorySite"
    'Database TableName
    Public Const TableNameDB As String = "inventorysite"
    ''' <summary>
    ''' The same enum member is also passed directly to each QuickBooks request sender below, so
    ''' this constant and those arguments must name the same table.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.InventorySite
    ''' <summary>
    ''' Capability flags held as constants, so every instance reports the same values. No method in
    ''' this class branches on them.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ' Status Event to call UI information about the insert or update 
    Public Event StatusEvent(_Status As String)
    ' Record Event to call UI information about each record been  inserted or updated
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ' Cancel Event to call UI information about Cancel event
    Public Event CancelEvent()

    ' New InventorySites class
    Sub New()
        ' Starts with an empty list, so the field is never Nothing before a public method replaces
        ' it.
        inventorySiteList = New List(Of InventorySite)
    End Sub


    ' *********************************************************************************************
    ' Populate function
    ' Get all the data from Quickbooks and inserted into the database in its proper table depending 
    ' in each QuickBooks object
    ' *********************************************************************************************
    Public Function Populate() As Boolean
        ' Every failure path returns False. An exception not trapped by a helper is logged, passed
        ' to NewError and also turned into False, so callers always get a Boolean rather than an
        ' exception.
        Try
            glog.LogEntry(gInfo, "Populating InventorySite Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating InventorySite Table.")
            ' Cleared here and again just before writing. The second reset matters because the
            ' writers raise RecordEvent with this counter against gtotalRecord.
            gRecordSent = 0
            ' Create a list object from scratch 
            inventorySiteList = New List(Of InventorySite)
            ' SEND TO QUICKBOOKS THE REQUEST
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancel is polled between steps, not inside the QuickBooks call, so a cancel set
            ' while the request runs is noticed only at the next check.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Send the request to QB
            SendRequestToQB(TableNameQB, qbTableName.InventorySite)
            ' By this point the reply sits in gResponse. The empty check, GetAttributes and the
            ' XML walk all read that global, and nothing is passed between them directly.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Get response and make sure it isn't empty
            If gResponse = "" Then
                ' An empty reply leaves nothing to parse, so the method stops before GetAttributes
                ' and logs gStatusMessage with the table name.
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' The code branches on gStatusCode and gStatusMessage right after this call, so those
            ' globals must describe this InventorySite reply when the test below runs.
            GetAttributes(TableNameQB)
            ' Only the exact string "0" leads on to parsing and writing, and every other code
            ' falls to the Else branch and returns False. On success the walk, given no response
            ' text, parses gResponse as an InventorySiteQueryRs and adds one object per
            ' InventorySiteRet to the list created above.
            If gStatusCode = "0" Then
                ' Success record Trace
                TracePopulateSave(TableNameQB, "")
                ' Use the gresponse information and populate objects in memory
                WalkInventorySiteQueryRs(inventorySiteList)
                'Populate table in DB
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' gtotalRecord is the total the writers report in RecordEvent. For example, three
                ' parsed sites give progress events 1 of 3, 2 of 3 and 3 of 3.
                gtotalRecord = inventorySiteList.Count
                gRecordSent = 0
                ' The connection is opened only after parsing, so a failed open costs the
                ' QuickBooks query but leaves the table untouched.
                If Not OpenDatabaseConnection() Then
                    glog.LogEntry(gError, "Error Populating InventorySite Table. NO database connection.", gMyName, False)
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Add Query to gQuery String
                AppendStartQuery(TableNameDB)
                ' Clear all records before insert
                If (gAppendData = "del") And gCreateTablesFromScratch Then
                    ' In "del" mode the table is rebuilt or emptied before any row is written, so
                    ' rows from earlier runs cannot meet the new inserts. Any other gAppendData
                    ' value keeps the existing rows and relies on the ListID lookup inside the
                    ' writers.
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ElseIf (gAppendData = "del") And Not gCreateTablesFromScratch Then
                    ' This "del" case calls DeleteRecordFromDB instead of CreateTable, so the
                    ' table definition is not rebuilt here.
                    DeleteRecordFromDB(TableNameDB, True)
                End If
                ' SendResponseToDatabase and the writers trap their own exceptions, so a failed
                ' row does not reach this method's Catch. The method still returns True unless
                ' cancel was set.
                SendResponseToDatabase()
                ' A cancel seen inside a writer has already raised CancelEvent there, so this
                ' return does not raise it again.
                If gCancel Then Return False
                ' Only this path reaches AppendEndQuery. The no-connection return above and a
                ' cancel skip it.
                AppendEndQuery(TableNameDB)
                Return True
            Else
                ' This exact message is treated as an empty result and logged as a warning instead
                ' of an error. Both paths return False, so a caller cannot tell them apart by the
                ' return value.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gWarning, "InventorySite is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                    Return False
                End If
                glog.LogEntry(gError, "Error Populating InventorySite  Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Reached only by exceptions that no called helper traps, because the XML walk and the
            ' writers catch their own errors.
            glog.LogEntry(gError, "Error Populating InventorySite Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ' *********************************************************************************************
    ' RefreshFromQB function
    ' Get all the data from Quickbooks and inserted into the database in its proper table depending 
    ' in each QuickBooks object
    ' *********************************************************************************************
    Public Function RefreshFromQB() As Boolean
        ' Runs the same request, parse and write path as Populate, with three differences. It asks
        ' QuickBooks through the refresh sender, it first removes rows that QuickBooks reports as
        ' deleted, and it never opens a connection, calls the Append query helpers or clears the
        ' table. The writers therefore use whatever connection objects are already set when it
        ' runs.
        Try
            glog.LogEntry(gInfo, "Refreshing InventorySite Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing InventorySite Table.")
            ' Reset so that the writers' RecordEvent count for this refresh starts at 1.
            gRecordSent = 0
            ' Create a list object from scratch 
            inventorySiteList = New List(Of InventorySite)
            ' SEND TO QUICKBOOKS THE REQUEST
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Checked before the deleted-list step, so a cancel set now prevents any row from
            ' being deleted.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Get The list of deleted QB objects and handle them on the database
            HandlesDeletedListFromQB()
            ' Send the request to QB
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.InventorySite)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Get response and make sure it isn't empty
            If gResponse = "" Then
                ' The deleted-list step has already run by this point, so an empty reply here can
                ' still leave rows removed from the table.
                glog.LogEntry(gError, "InventorySite: " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' HandlesDeletedListFromQB leaves its own status in gStatusCode, because it tests that
            ' global right after GetAttributesListDeleted. The status is therefore read again for
            ' this reply before the test below.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                ' Success record Trace
                TraceRefreshSave(TableNameQB)
                ' Use the gresponse information and populate objects in memory
                WalkInventorySiteQueryRs(inventorySiteList)
                'Populate table in DB
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Same progress total as in Populate. The writers count each record against it in
                ' RecordEvent.
                gtotalRecord = inventorySiteList.Count
                gRecordSent = 0
                ' We always have to send the answer to the DB 
                mRefreshing = True
                ' A site changed in QuickBooks thus updates its existing row. For example, with a
                ' non-empty gAppendData and no user-data support, the lookup would otherwise be
                ' skipped and a second row with the same ListID inserted.
                SendResponseToDatabase()
                ' Reached even after write errors, because SendResponseToDatabase catches them.
                ' The flag therefore does not stay set for a later Populate.
                mRefreshing = False
                If gCancel Then Return False
                Return True
            Else
                ' Refresh reports "nothing changed" as information, not as a warning. Two message
                ' forms are compared exactly, a plain one and one prefixed with the table name,
                ' and any other text is logged as an error. All three outcomes return False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "InventorySite table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                End If
                If gStatusMessage = "InventorySite table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If
                glog.LogEntry(gError, "Error Refreshing InventorySite table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing InventorySite table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ' *********************************************************************************************
    ' HandlesDeletedListFromQB function
    ' Get a list of deleted records from QuickBooks since the last time the database was refreshed.
    ' Then delete those records on the database as well 
    ' *********************************************************************************************
    Private Sub HandlesDeletedListFromQB()
        ' Runs before the refresh query, so rows for sites removed in QuickBooks are gone before
        ' the refreshed rows are written. Its Catch logs and returns normally, so a failure here
        ' never stops RefreshFromQB.
        Try
            ' Send a request for the ListDeleted object 
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.InventorySite)
            ' After this call gStatusCode belongs to the deleted-list reply. RefreshFromQB reads
            ' the status again for its own reply later.
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                ' Fills the global gListDeletedRetList from the deleted-list reply. The loop below
                ' reads that global, not a local result.
                WalkListDeletedRetQueryRs()
                ' Declared once, outside the loop, and passed to every delete call. An entry is
                ' logged only when the flag reads True after its call.
                Dim _wasDeleted As Boolean = False
                For Each _tempListDeleted As ListDeletedRet In gListDeletedRetList
                    ' Deletes by the ListID that QuickBooks reports, one call for each deleted
                    ' entry.
                    DeleteListRecordFromDB(TableNameDB, _tempListDeleted.ListID, _wasDeleted)
                    If _wasDeleted Then
                        ' Logged under the source name "ListDeleted" instead of gMyName, with the
                        ' entry's PrintData text as the message.
                        glog.LogEntry(gInfo, _tempListDeleted.PrintData, "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB InventorySite table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "")
        End Try
    End Sub


    ' *********************************************************************************************
    ' UpdateQB function
    ' Insert records into QuickBooks from the database 
    ' *********************************************************************************************
    Public Function UpdateQB() As Boolean
        ' Pushes database changes to QuickBooks one record at a time. Rows to update are read
        ' first and rows to add second, so every update is sent before any add, and each record
        ' gets its own request ID.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. InventorySite table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. InventorySite table.")
            gRecordSent = 0
            ' Incremented once per record, on success or failure, so request IDs stay tied to list
            ' positions. For example, the third record is sent with ID 3 even if the first two
            ' failed.
            Dim _requestID As Integer = 1
            ' Both XML lists are replaced for this run. AddRecords and ModRecords append one
            ' request and one response entry per record, keyed by ListID, including records
            ' rejected before sending.
            gResponseXmlList = New List(Of System.Tuple(Of String, String))
            gRequestXmlList = New List(Of System.Tuple(Of String, String))
            ' Clear List Object list
            inventorySiteList = New List(Of InventorySite)
            ' Create a list containing all the fields to be updated to QB
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            Dim _tempInventorySite As InventorySite
            ' A Nothing reader means there are no rows to update, and the method goes on to the
            ' add query. dataReaderObject is a shared field, so each reader is closed before the
            ' next one is fetched.
            If dataReaderObject Is Nothing Then
                ' Nothing to do 
            Else
                While (dataReaderObject.Read())
                    _tempInventorySite = New InventorySite
                    ' Each row becomes its own InventorySite. The loop below dispatches on that
                    ' object's Operation value.
                    _tempInventorySite.SetDataFromDB(dataReaderObject)
                    inventorySiteList.Add(_tempInventorySite)
                End While
                ' Close the DataReader
                dataReaderObject.Close()
            End If
            ' Create a list containing all the fields to be added in QB
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            Dim _tempInventorySite2 As InventorySite
            ' Rows to add are handled the same way. Both kinds end up in one list, updates first
            ' and adds after.
            If dataReaderObject Is Nothing Then
                ' Nothing to do 
            Else
                While (dataReaderObject.Read())
                    _tempInventorySite2 = New InventorySite
                    _tempInventorySite2.SetDataFromDB(dataReaderObject)
                    inventorySiteList.Add(_tempInventorySite2)
                End While
                ' Close the DataReader
                dataReaderObject.Close()
            End If
            ' Checked once before sending. AddRecords and ModRecords check again for each record,
            ' so a later cancel makes every remaining record return at once while this loop still
            ' runs to its end and the method returns True.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' For Each evaluates inventorySiteList only once. AddRecords and ModRecords can
            ' therefore replace the field with a new list without disturbing this loop, which
            ' keeps walking the records read from the database.
            For Each _tempInventorySite In inventorySiteList
                ' gIDKEYUpdating and gUserData are globals read inside AddRecords and ModRecords.
                ' The key is attached to each NewError, and the user data is put back on the
                ' record parsed from the reply, because the reply never carries it.
                Try
                    ' Set the key for update 
                    gIDKEYUpdating = _tempInventorySite.ListID
                    ' Set the userdata
                    gUserData = _tempInventorySite.UserData
                    ' Add records to QuickBooks 
                    If _tempInventorySite.Operation = "add" Then
                        ' An Operation that is not exactly "add" or "update" sends nothing but
                        ' still uses up a request ID.
                        AddRecords(_tempInventorySite, _requestID)
                    End If
                    ' Modify records in QuickBooks 
                    If _tempInventorySite.Operation = "update" Then
                        ModRecords(_tempInventorySite, _requestID)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    ' Keeps the request ID sequence in step when a record throws, then logs the
                    ' error and goes on to the next record.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks InventorySite table. ListID:" & _tempInventorySite.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                End Try
            Next
            ' Runs after every record has been tried. The method returns True even when some
            ' records failed, and their outcomes are kept through NewError and the request and
            ' response lists.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' Closes a reader left open when reading rows threw, so the shared field does not
            ' carry an open reader into the next call.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks InventorySite table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ' *********************************************************************************************
    ' AddRecords function
    ' Add a record into QuickBooks 
    ' *********************************************************************************************
    Private Sub AddRecords(_tempInventorySite As InventorySite, _requestID As Integer)
        ' Adds one database row to QuickBooks. Validation runs first, then the request is built,
        ' sent and parsed. On success the row can be rewritten from QuickBooks' reply, and on
        ' failure SetOperationFieldListID is called with the row's ListID.
        Dim _result As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            ' A cancel here skips only this record. UpdateQB's loop keeps calling, and each later
            ' call returns at this same check.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _result = ""
            ' Check before Sending 
            _result = _tempInventorySite.CheckBeforeSend_AddRq()
            ' An empty result means the record passed validation. Any other text is the reason,
            ' stored below as the response entry without contacting QuickBooks.
            If _result = "" Then
                ' The header, the record body and the footer are built into gXmlBuilder in this
                ' order, using the current request ID. The send below uses the request the builder
                ' has gathered.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from the body builder ends the record silently: nothing is
                ' sent, nothing is logged, and neither XML list gets an entry.
                If _tempInventorySite.BuildXml_AddRq() <> "" Then
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' gResponse now holds only this record's reply, and the walk below is handed the
                ' same text explicitly.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' The checks below read gResponseQBError, gStatusSeverity and gStatusMessage after
                ' this parse. gOperationResult takes QuickBooks' error text if there is any, falls
                ' back to the severity, and becomes "Added" later on a refreshed success.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request is read back from the builder after sending, so the stored text is
                ' exactly what was sent. The request and response entries share the database
                ' ListID as their key.
                gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gResponse))

                ' All is good to record the add process 
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Success needs both a severity other than "Error" and a non-empty reply, so a
                    ' reply with a lesser severity such as a warning still counts as added.
                    ' gRecordAdded keeps rising across the whole UpdateQB run and is reported
                    ' against gRecordAddCount.
                    gRecordAdded += 1
                    ' Population Event
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' SO now we can add this record to our database 
                    If gRefreshDatabase Then
                        ' Now, pull this record again 
                        inventorySiteList = New List(Of InventorySite)
                        ' Use the gresponse information and populate objects in memory
                        WalkInventorySiteQueryRs(inventorySiteList, gResponse, True)
                        ' The site is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If inventorySiteList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                        ' If the response held no InventorySiteRet, First throws, the Catch logs
                        ' it, and the database row is kept. UserData is never read from the XML,
                        ' so the value saved from the database row is put back before the row is
                        ' written again.
                        inventorySiteList.First().UserData = gUserData
                        ' The row is deleted by the ListID read from the database only once the
                        ' response has given the record to write back.
                        DeleteListRecordFromDB(TableNameDB, _tempInventorySite.ListID, False)
                        ' We always have to send the answer to the DB 
                        SendResponseToDatabase()
                        ' Set only after the write-back has been attempted. A write failure inside
                        ' SendResponseToDatabase is trapped there, so the result still reads
                        ' "Added".
                        gOperationResult = "Added"
                        ' The row written back carries the ListID from QuickBooks' response, and
                        ' that is the ListID passed here. The delete above used the database
                        ' ListID, so the old row cannot remain beside the new one when the two
                        ' differ.
                        SetOperationFieldListID(TableNameDB, inventorySiteList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        ' SetOperationFieldListID is not called in this branch, so the row keeps
                        ' whatever ListID and operation value it had.
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A rejected add leaves the row's data as it is. The logged reason comes from
                    ' gStatusMessage, and the call below passes the database ListID.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: InventorySite. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails validation still gets an entry in both lists, an empty
                ' request and the validation text as the response, so the two lists stay aligned
                ' by ListID.
                gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _result))
                glog.LogEntry(gError, "InventorySite table. ListID: " & _tempInventorySite.ListID & ". Error . " & _result, gMyName, False)
                NewError(TableNameQB, "AddRecords", _result, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions from building, sending or the refresh branch end here. gOperationResult
            ' then keeps whatever value was set before the exception.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. InventorySite table. ListID:" & _tempInventorySite.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ' *********************************************************************************************
    ' ModRecords function
    ' Modify records into QuickBooks 
    ' *********************************************************************************************
    Private Sub ModRecords(_tempInventorySite As InventorySite, _requestID As Integer)
        ' Sends one modify request for a database row. While QuickBooks answers with the status
        ' code "3200", it sends the request again with the EditSequence taken from that reply. The
        ' rest mirrors AddRecords: the outcome goes to gOperationResult and the XML lists, and on
        ' success the row can be rewritten from the reply.
        Dim _result As String
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            _result = ""

            ' Check before Sending 
            Dim _resultModRq As String = ""
            ' Empty text means the record may be sent. Any other text is the reason, stored
            ' without contacting QuickBooks.
            _resultModRq = _tempInventorySite.CheckBeforeSend_ModRq()
            If _resultModRq = "" Then
                ' Each pass rebuilds the whole request with the same request ID, so a resend
                ' carries the EditSequence updated on the previous pass.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' As in AddRecords, a failure of the body builder returns without sending or
                    ' recording anything. On a resend pass this also drops the reply already
                    ' received.
                    If _tempInventorySite.BuildXml_ModRq() <> "" Then
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' Get the Response 
                    If gStatusCode <> "3200" Then
                        ' Only the exact code "3200" leads to another pass. Success and every
                        ' other status leave the loop with gResponse holding the last reply.
                        Exit Do
                    End If
                    ' We need to requery 
                    Dim _tempList As List(Of InventorySite) = New List(Of InventorySite)
                    ' The reply is parsed as a Mod response, and the first parsed site supplies
                    ' the EditSequence. For example, a reply carrying EditSequence 12345 makes the
                    ' next pass send 12345. An empty parse makes First throw, which ends the
                    ' record in the Catch.
                    WalkInventorySiteQueryRs(_tempList, gResponse, False, True)
                    _tempInventorySite.EditSequence = _tempList.First.EditSequence
                Loop
                ' Takes QuickBooks' error text if there is any, otherwise the severity. On success
                ' it is replaced by "Updated" below.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' Only the final attempt's request and reply are stored, so earlier "3200" passes
                ' leave no entries.
                gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, gResponse))
                ' Same success test as in AddRecords: a severity other than "Error" and a
                ' non-empty reply.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    ' Population Event
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Unlike in AddRecords, "Updated" is set before the refresh branch, so it
                    ' stands even when the write-back is skipped or throws.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        ' Use the gresponse information and populate objects in memory
                        inventorySiteList = New List(Of InventorySite)
                        ' The reply is parsed as a Mod response, giving the record as QuickBooks
                        ' returned it, including the EditSequence the reply carries. The writers
                        ' then store those values.
                        WalkInventorySiteQueryRs(inventorySiteList, gResponse, False, True)
                        ' Without this line the record parsed from the reply would have no user
                        ' data, and every writer leaves the UserData column out when the value is
                        ' empty.
                        inventorySiteList.First.UserData = gUserData
                        ' We always have to send the answer to the DB 
                        SendResponseToDatabase()
                        ' No row is deleted first, unlike in AddRecords. Because mRefreshing is
                        ' False here, whether a writer updates or inserts depends on the user-data
                        ' and gAppendData part of its lookup condition.
                        SetOperationFieldListID(TableNameDB, inventorySiteList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A rejected modify leaves the row's data as it is. SetOperationFieldListID
                    ' gets the database ListID, and gStatusMessage is logged as the reason.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: InventorySite. " & gStatusMessage, gMyName, False)
                    SetOperationFieldListID(TableNameDB, _tempInventorySite.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failures are stored the same way as in AddRecords: an empty request,
                ' with the validation text as the response.
                gRequestXmlList.Add(Tuple.Create(_tempInventorySite.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempInventorySite.ListID, _resultModRq))
                glog.LogEntry(gError, "InventorySite table. ListID: " & _tempInventorySite.ListID & ". Error . " & _resultModRq, gMyName, False)
                NewError(TableNameQB, "ModRecords", _resultModRq, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Exceptions end the record here, including First on an empty parse during a "3200"
            ' retry. Entries in the XML lists exist only if the exception came after they were
            ' added.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. InventorySite table. ListID:" & _tempInventorySite.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ' *********************************************************************************************
    ' SendResponseToDatabase function
    ' Call different database operations depending on the Database
    ' *********************************************************************************************
    Private Sub SendResponseToDatabase()
        ' This dispatches on gDatabaseSchema.DbType. Any type not listed writes nothing and logs
        ' nothing. Exceptions are logged and added to the error list.
        Try
            ' Each writer loops over inventorySiteList as it stands at this moment, so callers
            ' must fill or replace that list before calling.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.ACCESS 'access             
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLSERVER 'sql server
                    SQLServerPopulate()
                ' Azure takes the same path as SQL Server.
                Case Enumerations.DatabaseType.Azure 'azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MYSQL 'MYSQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.ORACLE 'ORACLE
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending InventorySite Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ' *********************************************************************************************
    ' AccessPopulate function
    ' Populate different database tables depending on the Quickbooks response
    ' Command Access object is used to execute the database operation
    ' *********************************************************************************************
    Private Sub AccessPopulate()
        ' Writes every record in inventorySiteList to Access through OleDb, choosing UPDATE or
        ' INSERT for each record by its ListID. Each record has its own Try, so a failing row is
        ' logged and the loop moves on, and only a cancel ends the loop early.
        Dim _sqlCmd As String = ""
        Dim _tempString As String = ""
        Dim _tempSelect As String = ""
        Dim _tempValue As String = ""
        ' ExecuteScalar returns the count as an Object. Because Option Strict is Off, the > 0 test
        ' below is resolved at run time against whatever numeric type the provider returned.
        Dim _totalCount As Object = 0

        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                ' Cancel is checked per record. Returning here keeps the rows already written and
                ' leaves the rest unwritten.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Will record sent on the log file 
                gRecordSent += 1
                ' Cleared for each record, so the Catch logs only the SQL built for the failing
                ' record, or nothing if the failure came during the lookup.
                _tempString = ""
                ' Population Event
                RaiseEvent StatusEvent("Sending to database: InventorySite")
                ' Raised before the write, so the count includes records that then fail.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' First search if the record already exists 
                If gSupportUserDataField Or (gAppendData = "") Or mRefreshing Then
                    ' The existence check runs only when the table keeps user data, gAppendData
                    ' is empty or a refresh is writing. Otherwise _totalCount is never updated in this
                    ' call and every record is inserted.
                    _sqlCmd = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                    ' Counts the rows with this ListID. A Nothing ListID is sent as an empty
                    ' string, so it matches only rows whose ListID is empty.
                    commandAccess = New OleDbCommand(_sqlCmd, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                    _totalCount = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If
                ' If the record already exists, then we generate the Update sql command, otherwise, 
                ' the insert command 
                If _totalCount > 0 Then
                    ' The SET list is built from non-empty fields only, so a blank value never
                    ' overwrites stored data. For example, a record with just Name and Phone ends
                    ' up as "UPDATE inventorysite Set Name=@Name,Phone=@Phone,LSData=@LSData WHERE
                    ' ListID=@ListID".
                    _tempString = "UPDATE inventorysite Set "
                    ' New Access object
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only field written without a leading comma. Every
                        ' later field starts with one, and the Replace below removes it when
                        ' TimeCreated is blank.
                        If _tempInventorySite.TimeCreated <> "" Then
                            _tempString &= "TimeCreated=@TimeCreated"
                            ' Convert.ToDateTime parses the text with the current culture. Text it
                            ' cannot parse throws, so that record is logged and skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            _tempString &= ",TimeModified=@TimeModified"
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            _tempString &= ",EditSequence=@EditSequence"
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                        End If
                        If _tempInventorySite.Name <> "" Then
                            _tempString &= ",Name=@Name"
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            _tempString &= ",IsActive=@IsActive"
                            ' Convert.ToBoolean accepts only "true" or "false" in any letter case.
                            ' Other text, such as "1", throws and sends the record to the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            _tempString &= ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            _tempString &= ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            _tempString &= ",IsDefaultSite=@IsDefaultSite"
                            ' Same Boolean conversion as IsActive, with the same effect on text it
                            ' cannot read.
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            _tempString &= ",SiteDesc=@SiteDesc"
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            _tempString &= ",Contact=@Contact"
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            _tempString &= ",Phone=@Phone"
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            _tempString &= ",Fax=@Fax"
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                        End If
                        If _tempInventorySite.Email <> "" Then
                            _tempString &= ",Email=@Email"
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            _tempString &= ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            _tempString &= ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            _tempString &= ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            _tempString &= ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            _tempString &= ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            _tempString &= ",SiteAddress_City=@SiteAddress_City"
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            _tempString &= ",SiteAddress_State=@SiteAddress_State"
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            _tempString &= ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            _tempString &= ",SiteAddress_Country=@SiteAddress_Country"
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                        End If
                        ' For a string, > "" holds exactly when the value is non-empty, so this
                        ' test selects the same records as the <> tests around it.
                        If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                            _tempString &= ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                        End If
                        ' LSData is written as an empty string on every update. It always follows
                        ' the optional fields, so the SET list is never empty.
                        .Parameters.AddWithValue("@LSData", "")
                        _tempString &= ",LSData=@LSData"
                        ' Removes the comma left when TimeCreated was blank. For example, "UPDATE
                        ' inventorysite Set ,Name=@Name" becomes "UPDATE inventorysite Set
                        ' Name=@Name". It runs before UserData and WHERE are added, so only the
                        ' start of the text can change.
                        _tempString = _tempString.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                        ' UserData is added after the comma removal. LSData always comes before
                        ' it, so its leading comma is always needed.
                        If _tempInventorySite.UserData <> "" Then
                            _tempString &= ",UserData=@UserData"
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                        End If
                        _tempString &= " WHERE ListID=@ListID"
                        ' OleDb binds parameters by position, not by name. That is why ListID is
                        ' added last, to match the WHERE placeholder at the end of the text, and
                        ' why every parameter follows its placeholder's order.
                        .Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' Close Command object
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count successful statements only, because an
                    ' exception skips these increments.
                    gRowsUpdated += 1
                Else
                    ' INSERT CASE 
                    _tempSelect = ""
                    _tempValue = ""
                    ' The column list and the value list grow together, one entry per non-empty
                    ' field. For example, ListID and Name alone give "INSERT INTO inventorysite (
                    ' ListID,Name ) VALUES ( @ListID,@Name )".
                    _tempString = "INSERT INTO inventorysite ( "
                    ' New Access object
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Both lists start with ListID, the one entry without a leading comma.
                        ' Every later entry adds a comma, so the statement relies on ListID being
                        ' non-empty.
                        If _tempInventorySite.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                            _tempSelect &= "ListID"
                            _tempValue &= "@ListID"
                        End If
                        If _tempInventorySite.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                            _tempSelect &= ",TimeCreated"
                            _tempValue &= ",@TimeCreated"
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                            _tempSelect &= ",TimeModified"
                            _tempValue &= ",@TimeModified"
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                            _tempSelect &= ",EditSequence"
                            _tempValue &= ",@EditSequence"
                        End If
                        If _tempInventorySite.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                            _tempSelect &= ",Name"
                            _tempValue &= ",@Name"
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                            _tempSelect &= ",IsActive"
                            _tempValue &= ",@IsActive"
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            _tempSelect &= ",ParentSiteRef_ListID"
                            _tempValue &= ",@ParentSiteRef_ListID"
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            _tempSelect &= ",ParentSiteRef_FullName"
                            _tempValue &= ",@ParentSiteRef_FullName"
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                            _tempSelect &= ",IsDefaultSite"
                            _tempValue &= ",@IsDefaultSite"
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            _tempSelect &= ",SiteDesc"
                            _tempValue &= ",@SiteDesc"
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            _tempSelect &= ",Contact"
                            _tempValue &= ",@Contact"
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            _tempSelect &= ",Phone"
                            _tempValue &= ",@Phone"
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            _tempSelect &= ",Fax"
                            _tempValue &= ",@Fax"
                        End If
                        If _tempInventorySite.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            _tempSelect &= ",Email"
                            _tempValue &= ",@Email"
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            _tempSelect &= ",SiteAddress_Addr1"
                            _tempValue &= ",@SiteAddress_Addr1"
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            _tempSelect &= ",SiteAddress_Addr2"
                            _tempValue &= ",@SiteAddress_Addr2"
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            _tempSelect &= ",SiteAddress_Addr3"
                            _tempValue &= ",@SiteAddress_Addr3"
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            _tempSelect &= ",SiteAddress_Addr4"
                            _tempValue &= ",@SiteAddress_Addr4"
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            _tempSelect &= ",SiteAddress_Addr5"
                            _tempValue &= ",@SiteAddress_Addr5"
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            _tempSelect &= ",SiteAddress_City"
                            _tempValue &= ",@SiteAddress_City"
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            _tempSelect &= ",SiteAddress_State"
                            _tempValue &= ",@SiteAddress_State"
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            _tempSelect &= ",SiteAddress_PostalCode"
                            _tempValue &= ",@SiteAddress_PostalCode"
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            _tempSelect &= ",SiteAddress_Country"
                            _tempValue &= ",@SiteAddress_Country"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            _tempSelect &= ",SiteAddressBlock_Addr1"
                            _tempValue &= ",@SiteAddressBlock_Addr1"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            _tempSelect &= ",SiteAddressBlock_Addr2"
                            _tempValue &= ",@SiteAddressBlock_Addr2"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            _tempSelect &= ",SiteAddressBlock_Addr3"
                            _tempValue &= ",@SiteAddressBlock_Addr3"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            _tempSelect &= ",SiteAddressBlock_Addr4"
                            _tempValue &= ",@SiteAddressBlock_Addr4"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            _tempSelect &= ",SiteAddressBlock_Addr5"
                            _tempValue &= ",@SiteAddressBlock_Addr5"
                        End If
                        ' Unlike UPDATE, INSERT does not write LSData, and UserData is stored only
                        ' when it is non-empty.
                        If _tempInventorySite.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                            _tempSelect &= ",UserData"
                            _tempValue &= ",@UserData"
                        End If
                        ' Parameters were added in column order, which matches the VALUES
                        ' placeholders as OleDb's positional binding requires.
                        _tempString &= _tempSelect & " ) VALUES ( " & _tempValue & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' Close Command object
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared field, so this disposes whichever command failed
                ' before the next record creates a new one. A second Dispose on an already
                ' disposed command has no effect.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the ListID and the SQL text built so far, which ties the
                ' error to its statement.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & _tempInventorySite.ListID & ". " & _tempString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
    End Sub

    ' *********************************************************************************************
    ' SQLServerPopulate function
    ' Populate different database tables depending on the Quickbooks response
    ' Command SQL Server object is used to execute the database operation
    ' *********************************************************************************************
    Private Sub SQLServerPopulate()
        ' Same per-record update-or-insert logic as AccessPopulate, through SqlClient on oConnSQL.
        ' SqlClient binds parameters by name, so here the order of the AddWithValue calls does not
        ' have to match the placeholders.
        Dim _sqlCmd As String = ""
        Dim _tempString As String = ""
        Dim _tempSelect As String = ""
        Dim _tempValue As String = ""
        ' For SQL Server, COUNT(*) comes back as a boxed Integer, compared at run time in the test
        ' below.
        Dim _totalCount As Object = 0

        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try

                ' Cancel is polled before each record, and rows written earlier in this call stay
                ' written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Will record sent on the log file 
                gRecordSent += 1
                ' Reset so that the Catch message shows no statement when the failure happened
                ' during the lookup.
                _tempString = ""
                ' Population Event
                RaiseEvent StatusEvent("Sending to database: InventorySite")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' First search if the record already exists 
                If gSupportUserDataField Or (gAppendData = "") Or mRefreshing Then
                    ' This check runs only when the table keeps user data, gAppendData is empty or
                    ' a refresh is writing.
                    ' Otherwise every record in this call takes the INSERT branch.
                    _sqlCmd = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                    ' The lookup runs on oConnSQL, and a Nothing ListID is bound as an empty
                    ' string.
                    commandSQL = New SqlCommand(_sqlCmd, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                    _totalCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If
                ' If the record already exists, then we generate the Update sql command, otherwise, 
                ' the insert command 
                If _totalCount > 0 Then
                    ' Only non-empty fields appear in SET, so empty values from the parse never
                    ' clear stored columns.
                    _tempString = "UPDATE inventorysite Set "
                    ' New SQLServer object
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If _tempInventorySite.TimeCreated <> "" Then
                            ' Written without a leading comma. When TimeCreated is blank the text
                            ' starts with "Set ," until the Replace further down.
                            _tempString &= "TimeCreated=@TimeCreated"
                            ' Convert.ToDateTime throws on text it cannot parse. That sends the
                            ' record to the Catch and leaves its row unchanged.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            _tempString &= ",TimeModified=@TimeModified"
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            _tempString &= ",EditSequence=@EditSequence"
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                        End If
                        If _tempInventorySite.Name <> "" Then
                            _tempString &= ",Name=@Name"
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            _tempString &= ",IsActive=@IsActive"
                            ' Convert.ToBoolean accepts only true or false text in any case, and
                            ' the parameter goes to the column as a .NET Boolean.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            _tempString &= ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            _tempString &= ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            _tempString &= ",IsDefaultSite=@IsDefaultSite"
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            _tempString &= ",SiteDesc=@SiteDesc"
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            _tempString &= ",Contact=@Contact"
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            _tempString &= ",Phone=@Phone"
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            _tempString &= ",Fax=@Fax"
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                        End If
                        If _tempInventorySite.Email <> "" Then
                            _tempString &= ",Email=@Email"
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            _tempString &= ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            _tempString &= ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            _tempString &= ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            _tempString &= ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            _tempString &= ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            _tempString &= ",SiteAddress_City=@SiteAddress_City"
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            _tempString &= ",SiteAddress_State=@SiteAddress_State"
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            _tempString &= ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            _tempString &= ",SiteAddress_Country=@SiteAddress_Country"
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                        End If
                        ' The > "" test is true for every non-empty string, the same condition as
                        ' the neighbouring <> tests.
                        If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                            _tempString &= ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                        End If
                        ' Always present, so the Replace below always has text after the comma and
                        ' the SET list is never empty. LSData is set to an empty string on each
                        ' update.
                        .Parameters.AddWithValue("@LSData", "")
                        _tempString &= ",LSData=@LSData"
                        ' Removes the comma that starts the list when TimeCreated was not set.
                        _tempString = _tempString.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                        If _tempInventorySite.UserData <> "" Then
                            _tempString &= ",UserData=@UserData"
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                        End If
                        _tempString &= " WHERE ListID=@ListID"
                        ' The parameter names match the @ placeholders, which is how SqlClient
                        ' binds them.
                        .Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandSQL.ExecuteNonQuery()
                    ' Close Command object
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' INSERT CASE 
                    _tempSelect = ""
                    _tempValue = ""
                    ' INSERT lists only non-empty fields, so the columns left out get their column
                    ' default or NULL.
                    _tempString = "INSERT INTO inventorysite ( "
                    ' New SQLServer object
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        ' Both lists begin with ListID, written without a comma, and every later
                        ' field adds one in front.
                        If _tempInventorySite.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                            _tempSelect &= "ListID"
                            _tempValue &= "@ListID"
                        End If
                        If _tempInventorySite.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                            _tempSelect &= ",TimeCreated"
                            _tempValue &= ",@TimeCreated"
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                            _tempSelect &= ",TimeModified"
                            _tempValue &= ",@TimeModified"
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                            _tempSelect &= ",EditSequence"
                            _tempValue &= ",@EditSequence"
                        End If
                        If _tempInventorySite.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                            _tempSelect &= ",Name"
                            _tempValue &= ",@Name"
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                            _tempSelect &= ",IsActive"
                            _tempValue &= ",@IsActive"
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            _tempSelect &= ",ParentSiteRef_ListID"
                            _tempValue &= ",@ParentSiteRef_ListID"
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            _tempSelect &= ",ParentSiteRef_FullName"
                            _tempValue &= ",@ParentSiteRef_FullName"
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                            _tempSelect &= ",IsDefaultSite"
                            _tempValue &= ",@IsDefaultSite"
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            _tempSelect &= ",SiteDesc"
                            _tempValue &= ",@SiteDesc"
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            _tempSelect &= ",Contact"
                            _tempValue &= ",@Contact"
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            _tempSelect &= ",Phone"
                            _tempValue &= ",@Phone"
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            _tempSelect &= ",Fax"
                            _tempValue &= ",@Fax"
                        End If
                        If _tempInventorySite.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            _tempSelect &= ",Email"
                            _tempValue &= ",@Email"
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            _tempSelect &= ",SiteAddress_Addr1"
                            _tempValue &= ",@SiteAddress_Addr1"
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            _tempSelect &= ",SiteAddress_Addr2"
                            _tempValue &= ",@SiteAddress_Addr2"
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            _tempSelect &= ",SiteAddress_Addr3"
                            _tempValue &= ",@SiteAddress_Addr3"
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            _tempSelect &= ",SiteAddress_Addr4"
                            _tempValue &= ",@SiteAddress_Addr4"
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            _tempSelect &= ",SiteAddress_Addr5"
                            _tempValue &= ",@SiteAddress_Addr5"
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            _tempSelect &= ",SiteAddress_City"
                            _tempValue &= ",@SiteAddress_City"
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            _tempSelect &= ",SiteAddress_State"
                            _tempValue &= ",@SiteAddress_State"
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            _tempSelect &= ",SiteAddress_PostalCode"
                            _tempValue &= ",@SiteAddress_PostalCode"
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            _tempSelect &= ",SiteAddress_Country"
                            _tempValue &= ",@SiteAddress_Country"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            _tempSelect &= ",SiteAddressBlock_Addr1"
                            _tempValue &= ",@SiteAddressBlock_Addr1"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            _tempSelect &= ",SiteAddressBlock_Addr2"
                            _tempValue &= ",@SiteAddressBlock_Addr2"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            _tempSelect &= ",SiteAddressBlock_Addr3"
                            _tempValue &= ",@SiteAddressBlock_Addr3"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            _tempSelect &= ",SiteAddressBlock_Addr4"
                            _tempValue &= ",@SiteAddressBlock_Addr4"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            _tempSelect &= ",SiteAddressBlock_Addr5"
                            _tempValue &= ",@SiteAddressBlock_Addr5"
                        End If
                        ' UserData is inserted only when it is non-empty, and LSData is not part
                        ' of the INSERT.
                        If _tempInventorySite.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                            _tempSelect &= ",UserData"
                            _tempValue &= ",@UserData"
                        End If
                        ' Joins the two lists. With ListID, Name and IsActive set this gives
                        ' "INSERT INTO inventorysite ( ListID,Name,IsActive ) VALUES (
                        ' @ListID,@Name,@IsActive )".
                        _tempString &= _tempSelect & " ) VALUES ( " & _tempValue & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandSQL.ExecuteNonQuery()
                    ' Close Command object
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandSQL is a shared field. Disposing it here clears whichever command failed
                ' before the next record builds a new one.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & _tempInventorySite.ListID & ". " & _tempString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
    End Sub

    ' *********************************************************************************************
    ' MySQLServerPopulate function
    ' Populate different database tables depending on the Quickbooks response
    ' Command MySQL Server object is used to execute the database operation
    ' *********************************************************************************************
    Private Sub MySQLServerPopulate()
        ' MySQL writer, with the same update-or-insert flow through MySqlCommand on oConnMySQL.
        ' The MySQL connector binds the @name placeholders by name, and each record is handled in
        ' its own Try.
        Dim _sqlCmd As String = ""
        Dim _tempString As String = ""
        Dim _tempSelect As String = ""
        Dim _tempValue As String = ""
        ' MySQL returns COUNT(*) as a 64-bit integer. Because the test is resolved at run time,
        ' that Object compares with 0 the same way.
        Dim _totalCount As Object = 0
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                ' A cancel ends this call at once. Records before it stay written and the rest are
                ' not sent.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Will record sent on the log file 
                gRecordSent += 1
                ' Reset per record, so a failure during the lookup logs no stale statement.
                _tempString = ""
                ' Population Event
                RaiseEvent StatusEvent("Sending to database: InventorySite")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' First search if the record already exists 
                If gSupportUserDataField Or (gAppendData = "") Or mRefreshing Then
                    ' This check runs only when the table keeps user data, gAppendData is empty or
                    ' a refresh is writing.
                    ' Otherwise every record in this call takes the INSERT branch.
                    _sqlCmd = "SELECT COUNT(*) FROM inventorysite WHERE ListID = @ListID"
                    commandMySQL = New MySqlCommand(_sqlCmd, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                    _totalCount = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If
                ' If the record already exists, then we generate the Update sql command, otherwise, 
                ' the insert command 
                If _totalCount > 0 Then
                    ' Builds SET from non-empty fields only, so blank values never overwrite MySQL
                    ' columns.
                    _tempString = "UPDATE inventorysite Set "
                    ' New MySQL object
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If _tempInventorySite.TimeCreated <> "" Then
                            _tempString &= "TimeCreated=@TimeCreated"
                            ' If Convert.ToDateTime rejects the text, the whole record goes to the
                            ' Catch, so no column of that record is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            _tempString &= ",TimeModified=@TimeModified"
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            _tempString &= ",EditSequence=@EditSequence"
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                        End If
                        If _tempInventorySite.Name <> "" Then
                            _tempString &= ",Name=@Name"
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            _tempString &= ",IsActive=@IsActive"
                            ' Sent as a Boolean after Convert.ToBoolean, the same as in the Access
                            ' and SQL Server writers.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            _tempString &= ",ParentSiteRef_ListID=@ParentSiteRef_ListID"
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            _tempString &= ",ParentSiteRef_FullName=@ParentSiteRef_FullName"
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            _tempString &= ",IsDefaultSite=@IsDefaultSite"
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            _tempString &= ",SiteDesc=@SiteDesc"
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            _tempString &= ",Contact=@Contact"
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            _tempString &= ",Phone=@Phone"
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            _tempString &= ",Fax=@Fax"
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                        End If
                        If _tempInventorySite.Email <> "" Then
                            _tempString &= ",Email=@Email"
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            _tempString &= ",SiteAddress_Addr1=@SiteAddress_Addr1"
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            _tempString &= ",SiteAddress_Addr2=@SiteAddress_Addr2"
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            _tempString &= ",SiteAddress_Addr3=@SiteAddress_Addr3"
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            _tempString &= ",SiteAddress_Addr4=@SiteAddress_Addr4"
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            _tempString &= ",SiteAddress_Addr5=@SiteAddress_Addr5"
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            _tempString &= ",SiteAddress_City=@SiteAddress_City"
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            _tempString &= ",SiteAddress_State=@SiteAddress_State"
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            _tempString &= ",SiteAddress_PostalCode=@SiteAddress_PostalCode"
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            _tempString &= ",SiteAddress_Country=@SiteAddress_Country"
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr1=@SiteAddressBlock_Addr1"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr2=@SiteAddressBlock_Addr2"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                        End If
                        ' For strings, > "" is true exactly when the value is non-empty, the same
                        ' as the <> tests beside it.
                        If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                            _tempString &= ",SiteAddressBlock_Addr3=@SiteAddressBlock_Addr3"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr4=@SiteAddressBlock_Addr4"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr5=@SiteAddressBlock_Addr5"
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                        End If
                        ' Always added, so the SET list ends with at least LSData and is never
                        ' empty.
                        .Parameters.AddWithValue("@LSData", "")
                        _tempString &= ",LSData=@LSData"
                        ' Removes the leading comma left when TimeCreated was blank, before
                        ' UserData and WHERE are added.
                        _tempString = _tempString.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                        If _tempInventorySite.UserData <> "" Then
                            _tempString &= ",UserData=@UserData"
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                        End If
                        _tempString &= " WHERE ListID=@ListID"
                        ' ListID is added last, for the WHERE clause, and a Nothing ListID becomes
                        ' an empty string.
                        .Parameters.AddWithValue("@ListID", If(_tempInventorySite.ListID, ""))
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' Close Command object
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' INSERT CASE 
                    _tempSelect = ""
                    _tempValue = ""
                    ' The INSERT lists only non-empty fields, and the column and value lists are
                    ' built together.
                    _tempString = "INSERT INTO inventorysite ( "
                    ' New MySQL object
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' ListID opens both lists without a comma, and every later entry adds one
                        ' in front.
                        If _tempInventorySite.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", _tempInventorySite.ListID)
                            _tempSelect &= "ListID"
                            _tempValue &= "@ListID"
                        End If
                        If _tempInventorySite.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated))
                            _tempSelect &= ",TimeCreated"
                            _tempValue &= ",@TimeCreated"
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified))
                            _tempSelect &= ",TimeModified"
                            _tempValue &= ",@TimeModified"
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempInventorySite.EditSequence)
                            _tempSelect &= ",EditSequence"
                            _tempValue &= ",@EditSequence"
                        End If
                        If _tempInventorySite.Name <> "" Then
                            .Parameters.AddWithValue("@Name", _tempInventorySite.Name)
                            _tempSelect &= ",Name"
                            _tempValue &= ",@Name"
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(_tempInventorySite.IsActive))
                            _tempSelect &= ",IsActive"
                            _tempValue &= ",@IsActive"
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID)
                            _tempSelect &= ",ParentSiteRef_ListID"
                            _tempValue &= ",@ParentSiteRef_ListID"
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName)
                            _tempSelect &= ",ParentSiteRef_FullName"
                            _tempValue &= ",@ParentSiteRef_FullName"
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            .Parameters.AddWithValue("@IsDefaultSite", Convert.ToBoolean(_tempInventorySite.IsDefaultSite))
                            _tempSelect &= ",IsDefaultSite"
                            _tempValue &= ",@IsDefaultSite"
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            .Parameters.AddWithValue("@SiteDesc", _tempInventorySite.SiteDesc)
                            _tempSelect &= ",SiteDesc"
                            _tempValue &= ",@SiteDesc"
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", _tempInventorySite.Contact)
                            _tempSelect &= ",Contact"
                            _tempValue &= ",@Contact"
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", _tempInventorySite.Phone)
                            _tempSelect &= ",Phone"
                            _tempValue &= ",@Phone"
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", _tempInventorySite.Fax)
                            _tempSelect &= ",Fax"
                            _tempValue &= ",@Fax"
                        End If
                        If _tempInventorySite.Email <> "" Then
                            .Parameters.AddWithValue("@Email", _tempInventorySite.Email)
                            _tempSelect &= ",Email"
                            _tempValue &= ",@Email"
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1)
                            _tempSelect &= ",SiteAddress_Addr1"
                            _tempValue &= ",@SiteAddress_Addr1"
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2)
                            _tempSelect &= ",SiteAddress_Addr2"
                            _tempValue &= ",@SiteAddress_Addr2"
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3)
                            _tempSelect &= ",SiteAddress_Addr3"
                            _tempValue &= ",@SiteAddress_Addr3"
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4)
                            _tempSelect &= ",SiteAddress_Addr4"
                            _tempValue &= ",@SiteAddress_Addr4"
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5)
                            _tempSelect &= ",SiteAddress_Addr5"
                            _tempValue &= ",@SiteAddress_Addr5"
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_City", _tempInventorySite.SiteAddress_City)
                            _tempSelect &= ",SiteAddress_City"
                            _tempValue &= ",@SiteAddress_City"
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_State", _tempInventorySite.SiteAddress_State)
                            _tempSelect &= ",SiteAddress_State"
                            _tempValue &= ",@SiteAddress_State"
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode)
                            _tempSelect &= ",SiteAddress_PostalCode"
                            _tempValue &= ",@SiteAddress_PostalCode"
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            .Parameters.AddWithValue("@SiteAddress_Country", _tempInventorySite.SiteAddress_Country)
                            _tempSelect &= ",SiteAddress_Country"
                            _tempValue &= ",@SiteAddress_Country"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1)
                            _tempSelect &= ",SiteAddressBlock_Addr1"
                            _tempValue &= ",@SiteAddressBlock_Addr1"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2)
                            _tempSelect &= ",SiteAddressBlock_Addr2"
                            _tempValue &= ",@SiteAddressBlock_Addr2"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3)
                            _tempSelect &= ",SiteAddressBlock_Addr3"
                            _tempValue &= ",@SiteAddressBlock_Addr3"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4)
                            _tempSelect &= ",SiteAddressBlock_Addr4"
                            _tempValue &= ",@SiteAddressBlock_Addr4"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            .Parameters.AddWithValue("@SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5)
                            _tempSelect &= ",SiteAddressBlock_Addr5"
                            _tempValue &= ",@SiteAddressBlock_Addr5"
                        End If
                        ' UserData is inserted only when it is non-empty, and LSData is not part
                        ' of the INSERT.
                        If _tempInventorySite.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempInventorySite.UserData)
                            _tempSelect &= ",UserData"
                            _tempValue &= ",@UserData"
                        End If
                        ' Joins the lists, for example "INSERT INTO inventorysite ( ListID,Name )
                        ' VALUES ( @ListID,@Name )" when only those two are set.
                        _tempString &= _tempSelect & " ) VALUES ( " & _tempValue & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' Close Command object
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes the shared command left by the failed statement before the loop
                ' continues.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' Logs the ListID and the partial SQL. NewError gets an empty key here, while the
                ' QuickBooks-side handlers pass gIDKEYUpdating.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & _tempInventorySite.ListID & ". " & _tempString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next
    End Sub

    ' *********************************************************************************************
    ' OraclePopulate function
    ' Populate different database tables depending on the Quickbooks response
    ' Command Oracle object is used to execute the database operation
    ' *********************************************************************************************
    Private Sub OraclePopulate()
        ' Oracle writer through the managed provider on oConnOracle, with the same
        ' update-or-insert choice per record. Unlike the other writers, it binds IsActive and
        ' IsDefaultSite as their text instead of converting them to Boolean.
        Dim _sqlCmd As String = ""
        Dim _tempString As String = ""
        Dim _tempSelect As String = ""
        Dim _tempValue As String = ""
        ' Oracle returns COUNT(*) as a decimal number, and the > 0 test below, resolved at run
        ' time, works on it too.
        Dim _totalCount As Object = 0
        For Each _tempInventorySite As InventorySite In inventorySiteList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Will record sent on the log file 
                gRecordSent += 1
                _tempString = ""
                ' Population Event
                RaiseEvent StatusEvent("Sending to database: InventorySite")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' First search if the record already exists 
                If gSupportUserDataField Or (gAppendData = "") Or mRefreshing Then
                    ' This check runs only when the table keeps user data, gAppendData is empty or
                    ' a refresh is writing.
                    ' Otherwise every record in this call takes the INSERT branch. Oracle uses
                    ' :name placeholders, and the OracleParameter name is given without the colon.
                    _sqlCmd = "SELECT COUNT(*) FROM inventorysite WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(_sqlCmd, oConnOracle)
                    ' OracleCommand binds parameters by position unless BindByName is set, and
                    ' this code never sets it. Every parameter is therefore added in the same
                    ' order as its placeholder appears in the text.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", If(_tempInventorySite.ListID, "")))
                    _totalCount = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If
                ' If the record already exists, then we generate the Update sql command, otherwise, 
                ' the insert command 
                If _totalCount > 0 Then
                    ' SET is built from non-empty fields only, so blank parsed values never
                    ' overwrite Oracle columns.
                    _tempString = "UPDATE inventorysite Set "
                    ' New Oracle object
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempInventorySite.TimeCreated <> "" Then
                            ' TimeCreated is the only field without a leading comma, so a blank
                            ' TimeCreated leaves "Set ," for the Replace below to remove.
                            _tempString &= "TimeCreated=:TimeCreated"
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated)))
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            _tempString &= ",TimeModified=:TimeModified"
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified)))
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            _tempString &= ",EditSequence=:EditSequence"
                            .Parameters.Add(New OracleParameter("EditSequence", _tempInventorySite.EditSequence))
                        End If
                        If _tempInventorySite.Name <> "" Then
                            _tempString &= ",Name=:Name"
                            .Parameters.Add(New OracleParameter("Name", _tempInventorySite.Name))
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            _tempString &= ",IsActive=:IsActive"
                            ' IsActive is passed as the text read from the reply, so the column
                            ' receives a string rather than a Boolean.
                            .Parameters.Add(New OracleParameter("IsActive", _tempInventorySite.IsActive))
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            _tempString &= ",ParentSiteRef_ListID=:ParentSiteRef_ListID"
                            .Parameters.Add(New OracleParameter("ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID))
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            _tempString &= ",ParentSiteRef_FullName=:ParentSiteRef_FullName"
                            .Parameters.Add(New OracleParameter("ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName))
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            _tempString &= ",IsDefaultSite=:IsDefaultSite"
                            ' Same as IsActive: the text read from the reply is bound as it is.
                            .Parameters.Add(New OracleParameter("IsDefaultSite", _tempInventorySite.IsDefaultSite))
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            _tempString &= ",SiteDesc=:SiteDesc"
                            .Parameters.Add(New OracleParameter("SiteDesc", _tempInventorySite.SiteDesc))
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            _tempString &= ",Contact=:Contact"
                            .Parameters.Add(New OracleParameter("Contact", _tempInventorySite.Contact))
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            _tempString &= ",Phone=:Phone"
                            .Parameters.Add(New OracleParameter("Phone", _tempInventorySite.Phone))
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            _tempString &= ",Fax=:Fax"
                            .Parameters.Add(New OracleParameter("Fax", _tempInventorySite.Fax))
                        End If
                        If _tempInventorySite.Email <> "" Then
                            _tempString &= ",Email=:Email"
                            .Parameters.Add(New OracleParameter("Email", _tempInventorySite.Email))
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            _tempString &= ",SiteAddress_Addr1=:SiteAddress_Addr1"
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1))
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            _tempString &= ",SiteAddress_Addr2=:SiteAddress_Addr2"
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2))
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            _tempString &= ",SiteAddress_Addr3=:SiteAddress_Addr3"
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3))
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            _tempString &= ",SiteAddress_Addr4=:SiteAddress_Addr4"
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4))
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            _tempString &= ",SiteAddress_Addr5=:SiteAddress_Addr5"
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5))
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            _tempString &= ",SiteAddress_City=:SiteAddress_City"
                            .Parameters.Add(New OracleParameter("SiteAddress_City", _tempInventorySite.SiteAddress_City))
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            _tempString &= ",SiteAddress_State=:SiteAddress_State"
                            .Parameters.Add(New OracleParameter("SiteAddress_State", _tempInventorySite.SiteAddress_State))
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            _tempString &= ",SiteAddress_PostalCode=:SiteAddress_PostalCode"
                            .Parameters.Add(New OracleParameter("SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode))
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            _tempString &= ",SiteAddress_Country=:SiteAddress_Country"
                            .Parameters.Add(New OracleParameter("SiteAddress_Country", _tempInventorySite.SiteAddress_Country))
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr1=:SiteAddressBlock_Addr1"
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1))
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr2=:SiteAddressBlock_Addr2"
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2))
                        End If
                        ' > "" holds for any non-empty string, matching the <> tests used for the
                        ' other fields.
                        If _tempInventorySite.SiteAddressBlock_Addr3 > "" Then
                            _tempString &= ",SiteAddressBlock_Addr3=:SiteAddressBlock_Addr3"
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3))
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr4=:SiteAddressBlock_Addr4"
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4))
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            _tempString &= ",SiteAddressBlock_Addr5=:SiteAddressBlock_Addr5"
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5))
                        End If
                        ' Always added, so the SET list is never empty. It also keeps the
                        ' parameter order in step with the text, which positional binding needs.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        _tempString &= ",LSData=:LSData"
                        ' Removes the comma left when TimeCreated was blank, for example turning
                        ' "Set ,Name=:Name" into "Set Name=:Name".
                        _tempString = _tempString.Replace("UPDATE inventorysite Set ,", "UPDATE inventorysite Set ")
                        If _tempInventorySite.UserData <> "" Then
                            _tempString &= ",UserData=:UserData"
                            .Parameters.Add(New OracleParameter("UserData", _tempInventorySite.UserData))
                        End If
                        _tempString &= " WHERE ListID=:ListID"
                        ' Added last, matching the position of :ListID at the end of the statement
                        ' under positional binding.
                        .Parameters.Add(New OracleParameter("ListID", If(_tempInventorySite.ListID, "")))
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandOracle.ExecuteNonQuery()
                    ' Close Command object
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    ' INSERT CASE 
                    _tempSelect = ""
                    _tempValue = ""
                    ' INSERT lists only the non-empty fields. Parameters are added in the same
                    ' order as the VALUES placeholders, which positional binding requires.
                    _tempString = "INSERT INTO inventorysite ( "
                    ' New Oracle object
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If _tempInventorySite.ListID <> "" Then
                            ' ListID opens both lists without a comma, and every later entry adds
                            ' one in front.
                            .Parameters.Add(New OracleParameter("ListID", _tempInventorySite.ListID))
                            _tempSelect &= "ListID"
                            _tempValue &= ":ListID"
                        End If
                        If _tempInventorySite.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_tempInventorySite.TimeCreated)))
                            _tempSelect &= ",TimeCreated"
                            _tempValue &= ",:TimeCreated"
                        End If
                        If _tempInventorySite.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_tempInventorySite.TimeModified)))
                            _tempSelect &= ",TimeModified"
                            _tempValue &= ",:TimeModified"
                        End If
                        If _tempInventorySite.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _tempInventorySite.EditSequence))
                            _tempSelect &= ",EditSequence"
                            _tempValue &= ",:EditSequence"
                        End If
                        If _tempInventorySite.Name <> "" Then
                            .Parameters.Add(New OracleParameter("Name", _tempInventorySite.Name))
                            _tempSelect &= ",Name"
                            _tempValue &= ",:Name"
                        End If
                        If _tempInventorySite.IsActive <> "" Then
                            ' Bound as text, the same as in the UPDATE branch.
                            .Parameters.Add(New OracleParameter("IsActive", _tempInventorySite.IsActive))
                            _tempSelect &= ",IsActive"
                            _tempValue &= ",:IsActive"
                        End If
                        If _tempInventorySite.ParentSiteRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentSiteRef_ListID", _tempInventorySite.ParentSiteRef_ListID))
                            _tempSelect &= ",ParentSiteRef_ListID"
                            _tempValue &= ",:ParentSiteRef_ListID"
                        End If
                        If _tempInventorySite.ParentSiteRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentSiteRef_FullName", _tempInventorySite.ParentSiteRef_FullName))
                            _tempSelect &= ",ParentSiteRef_FullName"
                            _tempValue &= ",:ParentSiteRef_FullName"
                        End If
                        If _tempInventorySite.IsDefaultSite <> "" Then
                            .Parameters.Add(New OracleParameter("IsDefaultSite", _tempInventorySite.IsDefaultSite))
                            _tempSelect &= ",IsDefaultSite"
                            _tempValue &= ",:IsDefaultSite"
                        End If
                        If _tempInventorySite.SiteDesc <> "" Then
                            .Parameters.Add(New OracleParameter("SiteDesc", _tempInventorySite.SiteDesc))
                            _tempSelect &= ",SiteDesc"
                            _tempValue &= ",:SiteDesc"
                        End If
                        If _tempInventorySite.Contact <> "" Then
                            .Parameters.Add(New OracleParameter("Contact", _tempInventorySite.Contact))
                            _tempSelect &= ",Contact"
                            _tempValue &= ",:Contact"
                        End If
                        If _tempInventorySite.Phone <> "" Then
                            .Parameters.Add(New OracleParameter("Phone", _tempInventorySite.Phone))
                            _tempSelect &= ",Phone"
                            _tempValue &= ",:Phone"
                        End If
                        If _tempInventorySite.Fax <> "" Then
                            .Parameters.Add(New OracleParameter("Fax", _tempInventorySite.Fax))
                            _tempSelect &= ",Fax"
                            _tempValue &= ",:Fax"
                        End If
                        If _tempInventorySite.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", _tempInventorySite.Email))
                            _tempSelect &= ",Email"
                            _tempValue &= ",:Email"
                        End If
                        If _tempInventorySite.SiteAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr1", _tempInventorySite.SiteAddress_Addr1))
                            _tempSelect &= ",SiteAddress_Addr1"
                            _tempValue &= ",:SiteAddress_Addr1"
                        End If
                        If _tempInventorySite.SiteAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr2", _tempInventorySite.SiteAddress_Addr2))
                            _tempSelect &= ",SiteAddress_Addr2"
                            _tempValue &= ",:SiteAddress_Addr2"
                        End If
                        If _tempInventorySite.SiteAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr3", _tempInventorySite.SiteAddress_Addr3))
                            _tempSelect &= ",SiteAddress_Addr3"
                            _tempValue &= ",:SiteAddress_Addr3"
                        End If
                        If _tempInventorySite.SiteAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr4", _tempInventorySite.SiteAddress_Addr4))
                            _tempSelect &= ",SiteAddress_Addr4"
                            _tempValue &= ",:SiteAddress_Addr4"
                        End If
                        If _tempInventorySite.SiteAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Addr5", _tempInventorySite.SiteAddress_Addr5))
                            _tempSelect &= ",SiteAddress_Addr5"
                            _tempValue &= ",:SiteAddress_Addr5"
                        End If
                        If _tempInventorySite.SiteAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_City", _tempInventorySite.SiteAddress_City))
                            _tempSelect &= ",SiteAddress_City"
                            _tempValue &= ",:SiteAddress_City"
                        End If
                        If _tempInventorySite.SiteAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_State", _tempInventorySite.SiteAddress_State))
                            _tempSelect &= ",SiteAddress_State"
                            _tempValue &= ",:SiteAddress_State"
                        End If
                        If _tempInventorySite.SiteAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_PostalCode", _tempInventorySite.SiteAddress_PostalCode))
                            _tempSelect &= ",SiteAddress_PostalCode"
                            _tempValue &= ",:SiteAddress_PostalCode"
                        End If
                        If _tempInventorySite.SiteAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddress_Country", _tempInventorySite.SiteAddress_Country))
                            _tempSelect &= ",SiteAddress_Country"
                            _tempValue &= ",:SiteAddress_Country"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr1", _tempInventorySite.SiteAddressBlock_Addr1))
                            _tempSelect &= ",SiteAddressBlock_Addr1"
                            _tempValue &= ",:SiteAddressBlock_Addr1"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr2", _tempInventorySite.SiteAddressBlock_Addr2))
                            _tempSelect &= ",SiteAddressBlock_Addr2"
                            _tempValue &= ",:SiteAddressBlock_Addr2"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr3", _tempInventorySite.SiteAddressBlock_Addr3))
                            _tempSelect &= ",SiteAddressBlock_Addr3"
                            _tempValue &= ",:SiteAddressBlock_Addr3"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr4", _tempInventorySite.SiteAddressBlock_Addr4))
                            _tempSelect &= ",SiteAddressBlock_Addr4"
                            _tempValue &= ",:SiteAddressBlock_Addr4"
                        End If
                        If _tempInventorySite.SiteAddressBlock_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("SiteAddressBlock_Addr5", _tempInventorySite.SiteAddressBlock_Addr5))
                            _tempSelect &= ",SiteAddressBlock_Addr5"
                            _tempValue &= ",:SiteAddressBlock_Addr5"
                        End If
                        ' UserData is inserted only when it is non-empty, and LSData is not part
                        ' of the INSERT.
                        If _tempInventorySite.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _tempInventorySite.UserData))
                            _tempSelect &= ",UserData"
                            _tempValue &= ",:UserData"
                        End If
                        ' Joins the lists, for example "INSERT INTO inventorysite ( ListID,Name )
                        ' VALUES ( :ListID,:Name )".
                        _tempString &= _tempSelect & " ) VALUES ( " & _tempValue & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = _tempString
                    End With
                    commandOracle.ExecuteNonQuery()
                    ' Close Command object
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes the shared command that failed, so the next record starts with a new
                ' one.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle db. ListID:" & _tempInventorySite.ListID & ". " & _tempString & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "")
            End Try
        Next
    End Sub

    ' *********************************************************************************************
    ' WalkInventorySiteQueryRs function
    ' Parse the Quickbooks XML InventorySite Object returned
    ' *********************************************************************************************
    Private Sub WalkInventorySiteQueryRs(_inventorySiteList As List(Of InventorySite),
                                                   Optional ByVal _Response As String = "",
                                                   Optional ByVal _AddRs As Boolean = False,
                                                   Optional ByVal _ModRs As Boolean = False)
        ' Parses a reply into InventorySite objects added to the given list. The element searched
        ' for depends on the flags: the Add response when _AddRs is set, otherwise the Mod
        ' response when _ModRs is set, otherwise the Query response. With no _Response text,
        ' gResponse is parsed instead.
        Try
            glog.LogEntry(gInfo, "Parsing InventorySite Response.", gMyName, False)
            Dim _XmlDoc As New XmlDocument
            If _Response <> "" Then
                ' LoadXml throws on malformed text. The Catch then logs it, and the list keeps
                ' whatever it held before.
                _XmlDoc.LoadXml(_Response)
            Else
                _XmlDoc.LoadXml(gResponse)
            End If
            Dim _XmlNodeList As XmlNodeList
            If _AddRs Then
                _XmlNodeList = _XmlDoc.GetElementsByTagName("InventorySiteAddRs")
            ElseIf _ModRs Then
                _XmlNodeList = _XmlDoc.GetElementsByTagName("InventorySiteModRs")
            Else
                _XmlNodeList = _XmlDoc.GetElementsByTagName("InventorySiteQueryRs")
            End If
            ' If the chosen response element is missing, nothing is added and nothing is logged,
            ' which callers see as an empty list.
            If _XmlNodeList.Count > 0 Then
                ' gResponseNode is a global and keeps pointing at this element after the walk
                ' returns.
                gResponseNode = _XmlNodeList.Item(0)
                'If Node status code is less than zero, there was something wrong with the request
                If System.Convert.ToInt32(gStatusCode) < 0 Then
                    ' The status tested is the global gStatusCode from the last attribute parse,
                    ' not a value read from this element. Non-numeric text there makes
                    ' Convert.ToInt32 throw into the Catch.
                    Exit Sub
                End If
                Dim _NodeList As XmlNodeList
                Dim _XmlNode As XmlNode
                Dim _Counter As Integer
                ' The path starts with "//", which XPath evaluates from the document root. Every
                ' InventorySiteRet in the whole reply is therefore taken, not only those under
                ' gResponseNode.
                _NodeList = gResponseNode.SelectNodes("//InventorySiteRet")
                ' Items are walked in document order, so the list follows the reply's order, and
                ' callers that use First get the first InventorySiteRet in the reply.
                For _Counter = 0 To _NodeList.Count - 1
                    _XmlNode = _NodeList.Item(_Counter)
                    ' Each Ret adds at most one object. A failure inside one Ret is caught there,
                    ' and the loop goes on to the next.
                    WalkInventorySiteRet(_XmlNode, _inventorySiteList)
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing InventorySite Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "")
        End Try
    End Sub

    ' *********************************************************************************************
    ' WalkInventorySiteRet function
    ' Parse the Quickbooks XML InventorySite Object returned
    ' *********************************************************************************************
    Private Sub WalkInventorySiteRet(InventorySiteRet As XmlNode, _inventorySiteList As List(Of InventorySite))
        ' Copies each child element's InnerText into the matching property of a new InventorySite.
        ' The object is added only after all fields are read, so a failure part way through adds
        ' nothing for that Ret.
        Try

            ' A Nothing node adds no record.
            If InventorySiteRet Is Nothing Then
                Return
            End If

            Dim _returnInventorySite As New InventorySite
            With _returnInventorySite
                ' Each element is looked up twice, once to test that it exists and once to read
                ' it. A missing element leaves the property as the new object set it.
                If Not InventorySiteRet.SelectSingleNode("./ListID") Is Nothing Then
                    .ListID = InventorySiteRet.SelectSingleNode("./ListID").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = InventorySiteRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = InventorySiteRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = InventorySiteRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./Name") Is Nothing Then
                    .Name = InventorySiteRet.SelectSingleNode("./Name").InnerText
                End If
                ' Values are stored as text exactly as they appear in the XML. The database
                ' writers convert dates and, except in the Oracle writer, Booleans when they build
                ' parameters.
                If Not InventorySiteRet.SelectSingleNode("./IsActive") Is Nothing Then
                    .IsActive = InventorySiteRet.SelectSingleNode("./IsActive").InnerText
                End If
                ' ParentSiteRef's children are read only when that element exists. Its ListID and
                ' FullName go into the flattened ParentSiteRef_ properties.
                If Not InventorySiteRet.SelectSingleNode("./ParentSiteRef") Is Nothing Then
                    If Not InventorySiteRet.SelectSingleNode("./ParentSiteRef/ListID") Is Nothing Then
                        .ParentSiteRef_ListID = InventorySiteRet.SelectSingleNode("./ParentSiteRef/ListID").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./ParentSiteRef/FullName") Is Nothing Then
                        .ParentSiteRef_FullName = InventorySiteRet.SelectSingleNode("./ParentSiteRef/FullName").InnerText
                    End If
                End If
                If Not InventorySiteRet.SelectSingleNode("./IsDefaultSite") Is Nothing Then
                    .IsDefaultSite = InventorySiteRet.SelectSingleNode("./IsDefaultSite").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./SiteDesc") Is Nothing Then
                    .SiteDesc = InventorySiteRet.SelectSingleNode("./SiteDesc").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./Contact") Is Nothing Then
                    .Contact = InventorySiteRet.SelectSingleNode("./Contact").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./Phone") Is Nothing Then
                    .Phone = InventorySiteRet.SelectSingleNode("./Phone").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./Fax") Is Nothing Then
                    .Fax = InventorySiteRet.SelectSingleNode("./Fax").InnerText
                End If
                If Not InventorySiteRet.SelectSingleNode("./Email") Is Nothing Then
                    .Email = InventorySiteRet.SelectSingleNode("./Email").InnerText
                End If
                ' SiteAddress's children are flattened into the SiteAddress_ properties. An
                ' address missing some lines leaves those properties as they were.
                If Not InventorySiteRet.SelectSingleNode("./SiteAddress") Is Nothing Then
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Addr1") Is Nothing Then
                        .SiteAddress_Addr1 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr1").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Addr2") Is Nothing Then
                        .SiteAddress_Addr2 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr2").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Addr3") Is Nothing Then
                        .SiteAddress_Addr3 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr3").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Addr4") Is Nothing Then
                        .SiteAddress_Addr4 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr4").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Addr5") Is Nothing Then
                        .SiteAddress_Addr5 = InventorySiteRet.SelectSingleNode("./SiteAddress/Addr5").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/City") Is Nothing Then
                        .SiteAddress_City = InventorySiteRet.SelectSingleNode("./SiteAddress/City").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/State") Is Nothing Then
                        .SiteAddress_State = InventorySiteRet.SelectSingleNode("./SiteAddress/State").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/PostalCode") Is Nothing Then
                        .SiteAddress_PostalCode = InventorySiteRet.SelectSingleNode("./SiteAddress/PostalCode").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddress/Country") Is Nothing Then
                        .SiteAddress_Country = InventorySiteRet.SelectSingleNode("./SiteAddress/Country").InnerText
                    End If
                End If
                ' SiteAddressBlock is handled the same way and supplies only Addr1 to Addr5.
                If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock") Is Nothing Then
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr1") Is Nothing Then
                        .SiteAddressBlock_Addr1 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr1").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr2") Is Nothing Then
                        .SiteAddressBlock_Addr2 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr2").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr3") Is Nothing Then
                        .SiteAddressBlock_Addr3 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr3").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr4") Is Nothing Then
                        .SiteAddressBlock_Addr4 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr4").InnerText
                    End If
                    If Not InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr5") Is Nothing Then
                        .SiteAddressBlock_Addr5 = InventorySiteRet.SelectSingleNode("./SiteAddressBlock/Addr5").InnerText
                    End If
                End If
            End With
            ' Now, add the object to the list
            _inventorySiteList.Add(_returnInventorySite)
        Catch ex As Exception
            ' Logged under gAppName rather than gMyName, so this entry's source differs from the
            ' other messages of this class.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try
    End Sub

End Class
