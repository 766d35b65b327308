' Pushes pending ItemSalesTax changes from the database to QuickBooks and, when gRefreshDatabase
' is set, writes the QuickBooks reply back to the database. UpdateQB loads the rows flagged for
' update, add and delete into one list, then hands each to ModRecords, AddRecords or DeleteRecords
' according to its Operation value. Those methods build and send the request through gXmlBuilder
' and read the outcome from shared globals such as gStatusCode, gStatusSeverity and gResponse.
' They also record each request and reply in gRequestXmlList and gResponseXmlList, keyed by
' ListID. Successful adds and updates go back to the database through SendResponseToDatabase,
' which picks a writer by database type.
Imports System.Data.OleDb
Imports System.IO
Imports Enumerations
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Partial Public Class ItemSalesTaxes

#Region "UpdateQuickBooksFromDatabase"
    'This is a comon function for all Database to QuickBooks Generator Classes
    Public Function UpdateQB() As Boolean
        ' Returns False on cancel or on an error outside the per-record loop. Per-record failures
        ' are logged and the loop moves on, so True means the whole list was walked, not that
        ' every record succeeded.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemSalesTax table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemSalesTax table.")
            gRecordSent = 0
            ' _requestID starts at 1 and rises once per record, including records that throw or
            ' match no operation, so a record's ID equals its position in the list.
            Dim _requestID As Integer = 1

            ' Both lists are replaced rather than cleared, so they hold only this run's entries;
            ' each entry pairs a ListID with request XML, reply text or error text.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            'Build List of records to PROCESS. In this order: Update-Add-Delete
            itemSalesTaxListToUpd = New List(Of ItemSalesTax)

            'Getting records to UPDATE
            dataReaderObject = Module_SDKCore.GetDataRecordsToUpdateByTableName(ItemSalesTaxes.TableNameDB)
            ' A Nothing reader is skipped, and the list simply has no rows of that kind; every row
            ' that is read becomes a new ItemSalesTax appended to the one list, so update rows
            ' come before add rows, which come before delete rows.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim itemSalesTaxTemp As New ItemSalesTax

                    itemSalesTaxTemp.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTaxTemp)
                End While
                ' Closing here matters because the next Get call reuses the same dataReaderObject
                ' field; the outer Catch closes it if a read fails partway.
                dataReaderObject.Close()
            End If
            'Getting records to ADD
            dataReaderObject = Module_SDKCore.GetDataRecordsToAddByTableName(ItemSalesTaxes.TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim itemSalesTaxTemp As New ItemSalesTax

                    itemSalesTaxTemp.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTaxTemp)
                End While
                dataReaderObject.Close()
            End If

            'Getting RECORDS TO DELETE
            dataReaderObject = Module_SDKCore.GetDataRecordsToDeleteByTableName(ItemSalesTaxes.TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim itemSalesTaxTemp As New ItemSalesTax

                    itemSalesTaxTemp.SetDataFromDB(dataReaderObject)
                    itemSalesTaxListToUpd.Add(itemSalesTaxTemp)
                End While
                dataReaderObject.Close()
            End If

            ' Cancel is checked once after loading, before any request goes to QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' These totals come from the table entry for gCurrentTableNameDB, not from the lists
            ' just read; they are sent as the second value with each RecordEvent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            'Start processing, one by one, in the order shown above (Update-Add-Delete)
            For Each itemSalesTaxTemp In itemSalesTaxListToUpd
                Try

                    'This is tracking  record being processed. In case of error rises....
                    gIDKEYUpdating = itemSalesTaxTemp.ListID
                    ' gUserData carries this row's UserData so AddRecords and ModRecords can copy
                    ' it onto the record parsed from the QuickBooks reply.
                    gUserData = itemSalesTaxTemp.UserData

                    'Perform operation depending on .Operation flag
                    'DELETE
                    If itemSalesTaxTemp.Operation = "delete" Then
                        DeleteRecords(itemSalesTaxTemp)
                    End If

                    'ADD
                    If itemSalesTaxTemp.Operation = "add" Then
                        AddRecords(itemSalesTaxTemp, _requestID)
                    End If

                    'MODIFY
                    If itemSalesTaxTemp.Operation = "update" Then
                        ModRecords(itemSalesTaxTemp, _requestID)
                    End If

                    _requestID += 1

                Catch ex As Exception
                    ' The ID is advanced here too, so the record after a failure does not reuse
                    ' the failed one's ID.
                    _requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTax table. ListID:" & itemSalesTaxTemp.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                'Stops the processing of records after the current is saved.
                'This prevents unprocessed records to be recorded as Cancelled on DB
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Reached only when the loop finishes without a cancel or an outer exception.
            TraceUpdateSave(TableNameQB)

            Return True
        Catch ex As Exception
            ' This covers an exception thrown while one of the three readers was still open.
            If dataReaderObject IsNot Nothing Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ItemSalesTax table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one record from QuickBooks; success is judged by gStatusCode being "0" after
    ''' DeleteListRecordFromQB.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemSalesTax As ItemSalesTax)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            ' On cancel the Sub only exits; UpdateQB then sees gCancel after this record and
            ' returns False.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempItemSalesTax.ListID, TableNameQB)

            ' The request text is read back from gXmlBuilder after DeleteListRecordFromQB runs.
            ' The response entry joins the raw reply with any QuickBooks error text.
            gRequestXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemSalesTax.ListID, gMyName)

                ' With gRefreshDatabase off, QuickBooks is changed but the database row stays as
                ' it was.
                If gRefreshDatabase Then
                    ' The writers also keep a row per item in the items table, keyed by ListID.
                    DeleteListRecordFromDB("items", _tempItemSalesTax.ListID, False)
                    ' Both deletes use the same ListID; the items-table call passes False as a
                    ' third argument, while this table's call uses the default.
                    DeleteListRecordFromDB(TableNameDB, _tempItemSalesTax.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemSalesTax.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemSalesTax. Record: " & _tempItemSalesTax.ListID & ". " & gStatusMessage, gMyName)
                ' On failure the row is passed to SetOperationFieldListID by its ListID, the same
                ' call AddRecords and ModRecords make after a success.
                SetOperationFieldListID(ItemSalesTaxes.TableNameDB, _tempItemSalesTax.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one add request, with _requestID written into the request header.
    ''' </summary>
    Private Sub AddRecords(_tempItemSalesTax As ItemSalesTax, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ErrorString As String = ""
            ' An empty string means the record passed its pre-send checks. Any text is the error
            ' to report, and no request is sent.
            _ErrorString = _tempItemSalesTax.CheckBeforeSend_AddRq()
            'Verifies data before sending the request to QuickBooks.
            If _ErrorString = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'Here you build the XML request document and send it to QuickBooks

                Dim returnStr As String = _tempItemSalesTax.BuildXml_AddRq()
                ' A non-empty return from BuildXml_AddRq ends the Sub with nothing sent, logged or
                ' added to the request and response lists.
                If returnStr <> "" Then Exit Sub

                BuildXmlTableFooterAddRq(TableNameQB)

                ' The reply is kept in gResponse, which is stored below, tested for emptiness and
                ' parsed on success.
                gResponse = gXmlBuilder.NewSendRequest()

                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult prefers QuickBooks error text over the severity string; on a
                ' refreshed success it is overwritten with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gResponse))

                ' Success needs both a severity other than "Error" and a non-empty reply; if
                ' either fails, the error branch is taken.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        'If we add a record to QUICKBOOKS
                        'We need to Delete The record from the database
                        'We delete old record before inserting because of possible duplicate
                        'We add record to db only after it is confirmed to exists on QuickBooks.
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        'Then insert the record to database
                        itemSalesTaxList = New List(Of ItemSalesTax)
                        ' The reply is parsed into a fresh itemSalesTaxList; the True/False flags
                        ' passed here differ from the ones ModRecords passes for its reply.
                        WalkItemSalesTaxQueryRs(itemSalesTaxList, gResponse, True, False)
                        'WE NEED TO PRESERVE THE USER DATA ON THE NEW TABLE
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If itemSalesTaxList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempItemSalesTax.ListID)
                        itemSalesTaxList.First.UserData = gUserData
                        ' The old row is deleted by the local ListID, and the new row is marked by
                        ' the ListID taken from the reply. Keeping the two keys separate means the
                        ' new row is found even if the reply carries a different ListID.
                        DeleteListRecordFromDB(TableNameDB, _tempItemSalesTax.ListID)
                        SendResponseToDatabase(itemSalesTaxList)
                        gOperationResult = "Added"
                        SetOperationFieldListID(TableNameDB, itemSalesTaxList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemSalesTax. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(ItemSalesTaxes.TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails the checks still gets an entry in both lists: an empty
                ' request and the check's error text as the response.
                gRequestXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, ""))
                gResponseXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, _ErrorString))
                glog.LogEntry(gError, "ItemSalesTax table. ListID: " & _tempItemSalesTax.ListID & ". Error . " & _ErrorString, gMyName)

                NewError(TableNameQB, "AddRecords", _ErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one modify request, resending it while QuickBooks answers with status code 3200.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempItemSalesTax As ItemSalesTax, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ErrorString As String = ""
            _ErrorString = _tempItemSalesTax.CheckBeforeSend_ModRq()

            If _ErrorString = "" Then
                ' On 3200 the reply is parsed, its first record's EditSequence replaces the local
                ' one, and the request is rebuilt and sent again; any other status code ends the
                ' loop. For example, a 3200 reply carrying EditSequence 12 makes the next request
                ' carry 12.
                While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' As in AddRecords, a non-empty build result leaves the Sub without recording
                    ' anything, even on a retry pass.
                    If _tempItemSalesTax.BuildXml_ModRq <> "" Then Exit Sub
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode <> "3200" Then
                        Exit While
                    Else
                        Dim collectionTemp As New List(Of ItemSalesTax)
                        WalkItemSalesTaxQueryRs(collectionTemp, gResponse, False, True)
                        _tempItemSalesTax.EditSequence = collectionTemp.First.EditSequence
                    End If
                End While

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, gResponse))

                ' Unlike in AddRecords, gOperationResult becomes "Updated" on success whether or
                ' not the database is refreshed.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        'If we Modified a record from the database. 
                        itemSalesTaxList = New List(Of ItemSalesTax)
                        WalkItemSalesTaxQueryRs(itemSalesTaxList, gResponse, False, True)
                        'WE NEED TO PRESERVE THE USER DATA ON THE NEW TABLE
                        itemSalesTaxList.First.UserData = gUserData
                        ' The row exists already, so the writers must look it up and update it.
                        mRefreshing = True
                        ' SendResponseToDatabase catches its own exceptions, so mRefreshing is
                        ' reset on the next line even when the write fails.
                        SendResponseToDatabase(itemSalesTaxList)
                        mRefreshing = False
                        ' The row is marked by the ListID from the parsed reply, not by the local
                        ' record's ListID.
                        SetOperationFieldListID(TableNameDB, itemSalesTaxList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSalesTax. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(ItemSalesTaxes.TableNameDB, _tempItemSalesTax.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Same handling as in AddRecords: an empty request, the error text as the
                ' response, and nothing sent.
                gRequestXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, ""))
                gResponseXmlList.Add(System.Tuple.Create(_tempItemSalesTax.ListID, _ErrorString))
                glog.LogEntry(gError, "ItemSalesTax table. ListID: " & _tempItemSalesTax.ListID & ". Error . " & _ErrorString, gMyName)

                NewError(TableNameQB, "ModRecords", _ErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSalesTax table. ListID:" & _tempItemSalesTax.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Called in this class only after a successful reply when gRefreshDatabase is set; it writes
    ''' the parsed records with the writer for gDatabaseSchema.DbType.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemSalesTaxList As List(Of ItemSalesTax))
        Try
            ' Azure uses the SQL Server path. Any other DbType writes nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemSalesTaxList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemSalesTaxList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemSalesTaxList)
            End Select
        Catch ex As Exception
            ' The error is logged and added to the error list.
            glog.LogEntry(gError, "Error Sending ItemSalesTax Response to database. " & ex.Message, gMyName)
            ' NewError gets an empty key here, unlike the per-record calls that pass
            ' gIDKEYUpdating.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
