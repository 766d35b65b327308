' Keeps the ItemPayment table in the database and QuickBooks in step, in both directions.
' RefreshFromQB first purges rows that QuickBooks reports as deleted, then queries QuickBooks,
' parses the reply into itemPaymentList and writes it to the database. UpdateQB reads pending rows
' for update, add and delete, then sends each one to ModRecords, AddRecords or DeleteRecords
' according to its Operation value. The steps pass results through shared globals: each QuickBooks
' call leaves gResponse, gStatusCode, gStatusSeverity and gStatusMessage set for the next step to
' read, so the calls must keep the order shown. gCancel is polled between stages, and a cancel
' raises CancelEvent and makes the method return False.
Imports System.Data.SqlClient
Partial Public Class ItemPayments
    ''' <summary>
    ''' Returns True only when the query succeeded, the records were written and no cancel was
    ''' raised; every other path returns False, including the "no matching object" replies, which
    ''' are logged only as information.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ItemPayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemPayment Table.")
            ' The counter and result list start empty, so records from an earlier run are not
            ' written again.
            gRecordSent = 0
            itemPaymentList = New List(Of ItemPayment)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False

            End If
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False

            End If
            ' Deletions are handled before the refresh query, so rows QuickBooks has removed are
            ' gone before fresh records are written; errors inside it are caught there and do not
            ' stop the refresh.
            HandlesDeletedListFromQB()
            ' The reply is left in gResponse; an empty gResponse is treated below as a failed
            ' call, with gStatusMessage carrying the reason.
            SendRequestToQB_RefreshOperation(TableNameQB, CType(10, Enumerations.qbTableName))
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False

            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                Return False

            End If
            ' GetAttributes fills gStatusCode and gStatusMessage from the reply; a status code of
            ' "0" means QuickBooks accepted the query.
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                ' record count for the progress based
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False

                End If
                ' The parsed list's Count becomes the progress total reported while records are
                ' written.
                gtotalRecord = itemPaymentList.Count
                gRecordSent = 0
                ' mRefreshing is True only while SendResponseToDatabase runs on the refreshed
                ' list.
                mRefreshing = True
                SendResponseToDatabase(itemPaymentList)
                mRefreshing = False
                If gCancel Then Return False
                Return True
            Else
                ' Two exact message texts count as an empty result rather than a failure; matching
                ' is by whole-string equality, so any other wording falls through to the error log
                ' below.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "ItemPayment table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False

                End If
                If gStatusMessage = "ItemPayment table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If
                glog.LogEntry(gError, "Error Refreshing ItemPayment table. " & gStatusMessage, gMyName, False)
                Return False

            End If
        Catch ex As Exception
            ' Any exception is logged and also recorded through NewError, and the refresh reports
            ' False.
            glog.LogEntry(gError, "Error Refreshing ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Asks QuickBooks for its deleted ItemPayment entries and removes each ListID from the items
    ''' table and then from this table. It catches its own exceptions, so the caller continues.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try

            'Get the Response file from Request file  List
            SendRequestToQB_ListDeletedQuery(TableNameQB, CType(10, Enumerations.qbTableName))
            'Fill the xml attributes 
            GetAttributesListDeleted()
            'Check the status code 
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim inUse As Boolean = False
                ' inUse is passed to the second delete, and the entry's data is logged under
                ' "ListDeleted" only when inUse is True afterwards.
                For Each deletedList As ListDeletedRet In gListDeletedRetList

                    'First we try to remove field from items table where field id is _ListID 
                    DeleteListRecordFromDB("items", deletedList.ListID, False)
                    DeleteListRecordFromDB(TableNameDB, deletedList.ListID, inUse)
                    If inUse Then
                        glog.LogEntry(gInfo, deletedList.PrintData(), "ListDeleted", False)
                    End If
                Next
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Collects every pending row first and closes each reader before any QuickBooks call starts.
    ''' Returns True once the loop finishes, even if single records failed, because those failures
    ''' are logged per record.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemPayment table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemPayment table.")
            gRecordSent = 0

            Dim i As Integer
            ' i starts at 1 and is the request ID given to AddRecords and ModRecords; it advances
            ' for every record, deletes and failures included, so a delete, an add and an update
            ' get 1, 2 and 3.
            i = 0 + 1
            ' The request and response logs are recreated on each run and hold only this run's
            ' exchanges, each paired with the record's ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            'build the list to update
            itemPaymentListToUpd = New List(Of ItemPayment)
            Dim _tempItemPayment As ItemPayment
            'read all operation from ToUpdate operation
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    _tempItemPayment = New ItemPayment()
                    _tempItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_tempItemPayment)
                End While
                dataReaderObject.Close()
            End If
            'read all operation from ToAdd operation
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    _tempItemPayment = New ItemPayment()
                    _tempItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_tempItemPayment)
                End While
                dataReaderObject.Close()
            End If
            'read all operation from ToDelete operation
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                While (dataReaderObject.Read())
                    _tempItemPayment = New ItemPayment()
                    _tempItemPayment.SetDataFromDB(dataReaderObject)
                    itemPaymentListToUpd.Add(_tempItemPayment)
                End While
                dataReaderObject.Close()
            End If
            ' end resultset

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The per-operation totals come from the table list entry for gCurrentTableNameDB and
            ' are the denominators in the RecordEvent progress reports.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempItemPayment In itemPaymentListToUpd
                Try
                    ' Both globals are set before the call because the called methods report
                    ' errors against gIDKEYUpdating, and AddRecords copies gUserData onto the
                    ' re-queried record.
                    gIDKEYUpdating = _tempItemPayment.ListID
                    gUserData = _tempItemPayment.UserData
                    ' Operation is compared with the exact strings "delete", "add" and "update"; a
                    ' row with any other value is skipped but still advances i.
                    If _tempItemPayment.Operation = "delete" Then
                        DeleteRecords(_tempItemPayment)
                    End If
                    If _tempItemPayment.Operation = "add" Then
                        AddRecords(_tempItemPayment, i)
                    End If
                    If _tempItemPayment.Operation = "update" Then
                        ModRecords(_tempItemPayment, i)
                    End If

                    i = i + 1

                Catch ex As Exception
                    ' A failure in one record is logged with its ListID and the loop moves on, so
                    ' one bad row does not stop the batch.
                    i = i + 1


                    glog.LogEntry(gError, "Error Updating QuickBooks ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try
                ' Cancel is checked after each record, so a record already being sent is finished
                ' before the run stops.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' TraceUpdateSave runs only when the loop completes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            ' The reader is closed here in case the exception came while a result set was still
            ' open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ItemPayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Deletes one ListID in QuickBooks and removes the matching database row only when
    ''' gRefreshDatabase is set; on a non-zero status the row stays and its ListID is passed to
    ''' SetOperationFieldListID.
    ''' </summary>
    Private Sub DeleteRecords(_tempItemPayment As ItemPayment)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            DeleteListRecordFromQB(_tempItemPayment.ListID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
            ' gResponseQBError is appended to gResponse, so any QuickBooks error text is kept
            ' beside the raw reply.
            gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gResponse & gResponseQBError))
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                ' Progress is the count deleted so far over the total delete count, for example 3
                ' of 10.
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemPayment.ListID, gMyName, False)
                If gRefreshDatabase = True Then

                    DeleteListRecordFromDB(TableNameDB, _tempItemPayment.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemPayment.ListID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: ItemPayment. Record: " & _tempItemPayment.ListID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemPayment table. ListID:" & _tempItemPayment.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Validates the record and sends an add request numbered _requestID. It then writes the custom
    ''' fields as DataExt modifications against the ListID that QuickBooks returned. When
    ''' gRefreshDatabase is set, it re-queries that ListID to replace the local row.
    ''' </summary>
    Private Sub AddRecords(_tempItemPayment As ItemPayment, _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim _gListID As String = ""
            Dim _errMsg As String = ""

            ' An empty string means the record can be sent; any other text is the reason, which is
            ' logged and stored as the response, with an empty request.
            _errMsg = _tempItemPayment.CheckBeforeSend_AddRq()
            If _errMsg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' BuildXml_AddRq also signals success with an empty string; when it returns text,
                ' the request is not sent.
                If _tempItemPayment.BuildXml_AddRq() = "" Then
                    BuildXmlTableFooterAddRq(TableNameQB)

                    ' NewSendRequest returns the reply to the built header, body and footer, and
                    ' GetAttributesFromAddRs reads that reply into the status globals.
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromAddRs(TableNameQB)
                    ' gOperationResult takes QuickBooks' error text when there is any, and the
                    ' status severity otherwise.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If
                    gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, gResponse))
                    ' An add counts as successful only when the severity is not "Error" and the
                    ' reply is not empty.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        itemPaymentList = New List(Of ItemPayment)
                        ' The add reply is walked into a fresh list to read the ListID that
                        ' QuickBooks assigned; First throws if the reply holds no record, which
                        ' sends control to the outer Catch.
                        WalkItemPaymentQueryRs(itemPaymentList, gResponse, True, False)
                        _gListID = itemPaymentList.First.ListID
                        ' Builds gCustomFieldList from the fifteen custom fields; the loop below
                        ' sends one DataExt modification for each entry.
                        CustomFieldsListMaker(_tempItemPayment.CustomField1, _tempItemPayment.CustomField2, _tempItemPayment.CustomField3, _tempItemPayment.CustomField4, _tempItemPayment.CustomField5, _tempItemPayment.CustomField6, _tempItemPayment.CustomField7, _tempItemPayment.CustomField8, _tempItemPayment.CustomField9, _tempItemPayment.CustomField10, _tempItemPayment.CustomField11, _tempItemPayment.CustomField12, _tempItemPayment.CustomField13, _tempItemPayment.CustomField14, _tempItemPayment.CustomField15)
                        ' dextRequestID numbers the DataExt requests from 0 and advances after
                        ' each sent or failed request, but not when BuildDataExtMod returns False
                        ' and the entry is skipped.
                        Dim dextRequestID As Integer = 0
                        For Each _gDestString As String In gCustomFieldList
                            Try

                                BuildXmlTableHeaderModRq("DataExt", dextRequestID)
                                If BuildDataExtMod(_gDestString, "Item", _gListID, "", "", "", "", "") = False Then
                                    Continue For
                                End If
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest()
                                GetAttributesFromModRs("DataExt")
                                ' A DataExt error is logged and recorded, but it does not undo the
                                ' add or stop the remaining fields.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _gDestString, gIDKEYUpdating, Nothing)
                                    glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & _gDestString, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(_gListID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(_gListID, gResponse & gResponseQBError))
                                dextRequestID = dextRequestID + 1
                            Catch ex As Exception
                                NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & _gDestString, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & ex.Message & ". Custom Field: " & _gDestString, gMyName, False)
                                dextRequestID = dextRequestID + 1
                            End Try
                        Next
                        ' update inserted record
                        If gRefreshDatabase = True Then
                            ' The new ListID is re-queried so that the database receives
                            ' QuickBooks' copy of the record rather than the values that were
                            ' sent.
                            SendRequestToQB_ListID(TableNameQB, CType(10, Enumerations.qbTableName), _gListID)

                            GetAttributes(TableNameQB)
                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                itemPaymentList = New List(Of ItemPayment)
                                WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, False)
                                ' The original row's UserData, kept in gUserData, is copied onto
                                ' the QuickBooks copy before it is written.
                                itemPaymentList.First.UserData = gUserData
                                ' The database row is removed once the re-query has succeeded, just
                                ' before the QuickBooks copy is written back, so the database ends with
                                ' the row under the ListID that QuickBooks assigned rather than the
                                ' row it came from.
                                DeleteListRecordFromDB(TableNameDB, _tempItemPayment.ListID)
                                RaiseEvent StatusEvent("Record deleted on the database...")
                                SendResponseToDatabase(itemPaymentList)
                                gOperationResult = "Added"
                                SetOperationFieldListID(TableNameDB, itemPaymentList.First.ListID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                ' The "no matching object" text only adds a warning; the error log
                                ' and NewError below run for every failed re-query.
                                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                    glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)


                                End If
                                glog.LogEntry(gError, "Error Populating  ItemPayment   Table. " & gStatusMessage, gMyName, False)


                                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                                ' The item is in QuickBooks now; the row kept under the local ListID
                                ' is marked so that it is not added again.
                                SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                            End If
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                        End If
                    Else
                        ' When QuickBooks rejects the add, the row keeps its local ListID and goes
                        ' to SetOperationFieldListID, and no custom fields are sent.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: ItemPayment. " & gStatusMessage, gMyName, False)
                        SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                ' A record that fails validation is logged with an empty request and the
                ' validation message, so the logs still hold one entry for each record.
                gRequestXmlList.Add(Tuple.Create(_tempItemPayment.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemPayment.ListID, _errMsg))


                glog.LogEntry(gError, "ItemPayment table. ListID: " + _tempItemPayment.ListID + ". Error . " & _errMsg, gMyName, False)

                NewError(TableNameQB, "AddRecords", _errMsg, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Exceptions, including one from First on an empty reply, are logged with the local
            ' ListID; the caller's loop then continues with the next record.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemPayment table. ListID:" + _tempItemPayment.ListID + ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
