' Pushes pending estimate changes from the local database to QuickBooks and, when gRefreshDatabase
' is set, rewrites the local rows from what QuickBooks returns. UpdateQB gathers the rows flagged
' for update, add and delete into one list and loads each row's estimate lines. It then hands
' every row to DeleteRecords, AddRecords or ModRecords according to its Operation value. These
' steps share module-wide state: the XML builder, gResponse, the status fields, the running
' counters, and the request and response XML lists that UpdateQB resets at the start of each run.
' Failures are reported through NewError and the log rather than thrown.
Imports SDKQBConnection.XMLFunctions
Imports SDKQBConnection.DataAccess
Partial Public Class Estimates

#Region "Public Variables"
#End Region

#Region "Constants"
#End Region

#Region "Events"
#End Region

#Region "Processing Functions"


    ''' <summary>
    ''' Returns True once every queued row has been tried, even if some rows failed on their own;
    ''' returns False on cancellation or when an error escapes the per-row handling, such as a
    ''' failure while reading the database.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Estimate table.", gMyName, False)

            RaiseEvent StatusEvent("Updating to QuickBooks. Estimate table.")
            gRecordSent = 0

            ' requestID numbers each request header; it starts at 1 and rises by one per queued
            ' row whatever that row's outcome.
            Dim requestID As Integer = 1
            ' Both lists are replaced rather than cleared, so each run starts with empty tracking
            ' lists whose entries are keyed by TxnID in the order the requests are made.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            Dim newEstimate As Estimate

            'List
            estimateListToUpd = New List(Of Estimate)
    
            'Update
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' All three readers fill the same list, so rows are processed in this order: updates,
            ' then adds, then deletes; a reader of Nothing just leaves that group out.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    newEstimate = New Estimate
                    newEstimate.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(newEstimate)
                End While
                dataReaderObject.Close()
            End If

            'Add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    newEstimate = New Estimate
                    newEstimate.SetDataFromDB(dataReaderObject)
                    estimateListToUpd.Add(newEstimate)
                End While
                dataReaderObject.Close()
            End If

            'Delete
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    newEstimate = New Estimate
                    newEstimate.SetDataFromDB(dataReaderObject)
                    ' Rows to delete are loaded in full as well, since DeleteRecords reads their
                    ' TxnID and line group list.
                    estimateListToUpd.Add(newEstimate)
                End While
                dataReaderObject.Close()
            End If

            ' Cancellation is checked only after all three groups are read, so a cancel during
            ' reading takes effect here.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Load child records
            For Each item In estimateListToUpd
                ' Only the estimate lines are loaded here, matched on the parent's TxnID; line
                ' groups are not read in this loop.
                dataReaderObject = GetDataRecordsByTableChildName("estimatelineret", item.TxnID)
                While dataReaderObject.Read
                    Dim lineRet = New EstimateLineRet
                    lineRet.SetDataFromDB(dataReaderObject)
                    item.estimateLineRetList.Add(lineRet)
                End While
                dataReaderObject.Close()

                ' A cancel here leaves earlier rows with their lines loaded but nothing sent.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Get the number of records Added, Updated and Deleted
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            ' These totals, taken from the table entry for gCurrentTableNameDB, are the
            ' denominators of the RecordEvent progress; for example, the third successful add out
            ' of five reports 3 of 5.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount


            For Each item In estimateListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are set before dispatch because the called
                    ' methods read them for error reports and for the refreshed record.
                    gIDKEYUpdating = item.TxnID
                    gUserData = item.UserData
                    ' Operation is compared case-sensitively with "delete", "add" and "update";
                    ' any other value sends nothing but still uses up a request ID.
                    If item.Operation = "delete" Then
                        DeleteRecords(item)
                    End If

                    If item.Operation = "add" Then
                        AddRecords(item, requestID)
                    End If

                    If item.Operation = "update" Then
                        ModRecords(item, requestID)
                    End If

                    ' Example: with three rows the IDs are 1, 2 and 3; if the second throws, the
                    ' Catch still bumps the counter, so the third still gets 3.
                    requestID = requestID + 1
                Catch ex As Exception
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Estimate table. TxnID:" & item.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    ' A failing row is logged with its TxnID and skipped; the Continue For also
                    ' skips the cancel check below for that row.
                    Continue For
                End Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' A reader left open by an exception during the reads is closed before the error is
            ' logged.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Estimate table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False

        End Try
    End Function

#End Region

#Region "Delete Records Functions"

    ''' <summary>
    ''' Deletes one estimate by TxnID and, after a successful delete with refresh enabled, removes
    ''' the estimate and its child rows from the local database.
    ''' </summary>
    Private Sub DeleteRecords(_tempEstimate As Estimate)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteTxnRecordFromQB(_tempEstimate.TxnID, TableNameQB)

            ' The request and response are recorded whether or not the delete succeeded; the
            ' response entry appends gResponseQBError to gResponse.
            gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gResponse & gResponseQBError))

            ' Success is judged only by a status code of "0"; anything else takes the error branch
            ' and leaves the local rows in place.
            If gStatusCode = "0" Then
                'Record was deleted. Record Event will be raised.
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempEstimate.TxnID, gMyName, False)

                'Refresh the database
                If gRefreshDatabase = True Then

                    DeleteTxnRecordFromDB(TableNameDB, _tempEstimate.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempEstimate.TxnID)
                    DeleteChildRecordFromDB("estimatelineret", _tempEstimate.TxnID)
                    DeleteChildRecordFromDB("estimatelinegroupret", _tempEstimate.TxnID)
                    ' Lines under each line group are stored with the group's TxnLineID as parent,
                    ' so they are deleted by that key; the loop covers only the groups held in
                    ' estimateLineGroupRetList.
                    For Each item In _tempEstimate.estimateLineGroupRetList
                        DeleteChildRecordFromDB("estimatelineret", item.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempEstimate.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    'Refresh not needed
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Error
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: Estimate. Record: " & _tempEstimate.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' An exception here is logged and reported but not rethrown, so UpdateQB goes on to
            ' the next row.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try
    End Sub

#End Region

#Region "Add Records Functions"

    ''' <summary>
    ''' Adds one estimate: validates it and sends the add request. Then it writes each custom field
    ''' as a separate DataExt request against the new TxnID. When refresh is enabled, it reloads the
    ''' estimate and replaces the local rows with it.
    ''' </summary>
    Private Sub AddRecords(_tempEstimate As Estimate, _requestID As Integer)
        Try
            Dim ErrorString As String
            Dim TxnID As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If
            TxnID = ""
            ErrorString = ""

            ' Only an empty result lets the record go on; any other text is logged as the reason
            ' and nothing is sent.
            ErrorString = _tempEstimate.CheckBeforeSend_AddRq()

            If ErrorString = "" Then
                'BuildHeader
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'Creates and adds Row.
                ErrorString = _tempEstimate.BuildXml_AddRq

                ' Returns without sending the request and without a request log entry. The error
                ' is recorded.
                If ErrorString <> "" Then
                    glog.LogEntry(gError, "Estimate table. TxnID: " & _tempEstimate.TxnID & ". Error . " & ErrorString, gMyName, False)
                    NewError(TableNameQB, "AddRecords", ErrorString, gIDKEYUpdating, Nothing)
                    Exit Sub
                End If


                ' Header, row and footer are built in this order, so the request is complete
                ' before NewSendRequest sends it.
                BuildXmlTableFooterAddRq(TableNameQB)

                'Send the request to QB
                gResponse = gXmlBuilder.NewSendRequest

                'Get Status  information
                GetAttributesFromAddRs(TableNameQB)

                'Track the request and response Xml
                If gResponseQBError <> "" Then
                    ' gOperationResult takes the error text when one came back, otherwise the
                    ' severity string.
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, gResponse))

                ' Success needs both a severity other than "Error" and a non-empty response; an
                ' empty response counts as a failure even without an error severity.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Add Event will be raised.
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    estimateList = New List(Of Estimate)
                    WalkEstimateQueryRs(estimateList, gResponse, True, False)
                    ' The TxnID returned by QuickBooks is taken from the first estimate parsed out
                    ' of the add response and used from here on for the custom fields and the
                    ' refresh.
                    TxnID = estimateList.First.TxnID

                    'Customfields
                    CustomFieldsListMaker(_tempEstimate.CustomField1,
                        _tempEstimate.CustomField2,
                        _tempEstimate.CustomField3,
                        _tempEstimate.CustomField4,
                        _tempEstimate.CustomField5,
                        _tempEstimate.CustomField6,
                        _tempEstimate.CustomField7,
                        _tempEstimate.CustomField8,
                        _tempEstimate.CustomField9,
                        _tempEstimate.CustomField10,
                         _tempEstimate.CustomField11,
                        _tempEstimate.CustomField12,
                        _tempEstimate.CustomField13,
                        _tempEstimate.CustomField14,
                       _tempEstimate.CustomField15)
                    'add the custom fields for all the list
                    Dim qbDBCounter As Integer = 0
                    ' CustomFieldsListMaker fills gCustomFieldList from the fifteen values, and
                    ' each entry becomes its own DataExt modify request numbered by qbDBCounter:
                    ' the first field is request 1, the second 2, and so on.
                    For Each item In gCustomFieldList

                        Try
                            qbDBCounter = qbDBCounter + 1

                            BuildXmlTableHeaderModRq("DataExt", qbDBCounter)
                            ' When BuildDataExtMod returns False the field is skipped with no
                            ' footer, send or tracking entry, though the counter has already moved
                            ' on.
                            If BuildDataExtMod(item, qbDBCounter, "", "", "", TableNameQB, TxnID, "") = False Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")

                            'Send the request to QB
                            gResponse = gXmlBuilder.NewSendRequest

                            'Get Status  information
                            GetAttributesFromModRs("DataExt")

                            'error
                            If gStatusSeverity = "Error" Then
                                ' A failed custom field is reported under "ModRecords" and stops
                                ' neither the other fields nor the add.
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & item, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & gStatusMessage & ". Custom Field: " & item, gMyName, False)
                            End If

                            'Track the request and response Xml
                            gRequestXmlList.Add(Tuple.Create(TxnID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(TxnID, gResponse & gResponseQBError))

                        Catch ex As Exception
                            ' An exception on one field is reported and the loop moves on to the
                            ' next field.
                            NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & item, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & ex.Message & ". Custom Field: " & item, gMyName, False)
                            Continue For
                        End Try

                    Next

                    'Refresh the database
                    If gRefreshDatabase = True Then
                        'We insert sales transaction child records

                        'Linkedtxnret
                        SendRequestToQB_TxnID(TableNameQB,
                                      Enumerations.qbTableName.ESTIMATE,
                                      TxnID)

                        'Get Status  information
                        GetAttributes(TableNameQB)
                        ' The refresh query by the new TxnID must succeed before any local row is
                        ' touched.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            estimateList = New List(Of Estimate)
                            WalkEstimateQueryRs(estimateList, gResponse, False, False)
                            ' The refreshed estimate takes the UserData that UpdateQB saved from
                            ' the local row, so that value survives the rewrite.
                            estimateList.First.UserData = gUserData

                            ' The local rows under the old TxnID are removed only once the refresh
                            ' has returned the record to write back.
                            DeleteTxnRecordFromDB(TableNameDB, _tempEstimate.TxnID, False)
                            DeleteChildRecordFromDB("linkedtxnret", _tempEstimate.TxnID)
                            DeleteChildRecordFromDB("estimatelineret", _tempEstimate.TxnID)
                            DeleteChildRecordFromDB("estimatelinegroupret", _tempEstimate.TxnID)

                            For Each item In _tempEstimate.estimateLineGroupRetList
                                ' Lines under each line group are removed by the group's
                                ' TxnLineID, covering only groups held in
                                ' estimateLineGroupRetList.
                                DeleteChildRecordFromDB("estimatelineret", item.TxnLineID)
                            Next

                            RaiseEvent StatusEvent("Record deleted on the database...")
                            ' SendResponseToDatabase writes the refreshed estimate, which carries
                            ' the TxnID from the add response, after the old rows were removed.
                            SendResponseToDatabase(estimateList)

                            gOperationResult = "Added"
                            ' The operation field is then set under the new TxnID, after
                            ' gOperationResult is set to "Added".
                            SetOperationFieldTxnID(TableNameDB, estimateList.First.TxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This exact message adds a warning before the general error entry.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Populating  Estimate   Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                            ' The estimate is in QuickBooks now; the row kept under the local TxnID
                            ' is marked so that it is not added again.
                            SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                        End If
                    Else
                        'Refresh not needed
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    'Error 
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: Estimate. " & gStatusMessage, gMyName, False)
                    ' On a rejected add the operation field is set under the local TxnID, and no
                    ' local data is removed.
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If

            Else
                'Error parsing record
                gRequestXmlList.Add(Tuple.Create(_tempEstimate.TxnID, ""))
                ' An unsendable record is tracked with an empty request and the validation text as
                ' its response, so both lists get an entry for it.
                gResponseXmlList.Add(Tuple.Create(_tempEstimate.TxnID, ErrorString))
                glog.LogEntry(gError, "Estimate table. TxnID: " & _tempEstimate.TxnID & ". Error . " & ErrorString, gMyName, False)
                NewError(TableNameQB, "AddRecords", ErrorString, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If


        Catch ex As Exception
                ' Exceptions here, including the one Enumerable.First throws when the response
                ' yields no estimate, are logged and reported but not rethrown.
                glog.LogEntry(gError, "Error adding record to QuickBooks from database. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
                NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try
    End Sub

#End Region

End Class
