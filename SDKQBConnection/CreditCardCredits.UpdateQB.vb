' Pushes pending local credit card credit changes to QuickBooks and can mirror the results back
' into the local database. UpdateQB loads the rows marked for update, add and delete, along with
' their expense and item lines. It then hands each row to DeleteRecords, AddRecords or ModRecords
' according to its Operation value. Those methods build a request on the shared XML builder, send
' it, read the outcome from shared globals such as gStatusCode, gStatusSeverity and gResponse, and
' append request/response pairs to gRequestXmlList and gResponseXmlList. HandlesDeletedTxnFromQB
' works the other way, removing local rows for transactions QuickBooks reports as deleted, and
' gCancel is polled between steps so a cancel ends the run early.
Imports Enumerations

Partial Public Class CreditCardCredits

#Region "Events"



#End Region

    ''' <summary>
    ''' Asks QuickBooks for deleted transactions of the credit card credit type and clears each one
    ''' from the local database. Nothing changes unless the query status code is "0", and any
    ''' exception is logged and recorded through NewError instead of propagating.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Dim _recordFound As Boolean

        Try

            ' The query must be sent before GetAttributesTxnDeleted reads its status, and the walk
            ' step below parses the same reply into the list that the loop goes over.
            Call SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.CreditCardCredit)

            Call GetAttributesTxnDeleted()

            If gStatusCode = "0" Then

                Call WalkTxnDeletedRetQueryRs()

                _recordFound = False
                For Each _txnDeleted In gTxnDeletedRetList

                    ' Child line rows for the TxnID are removed before the parent row, so a
                    ' deleted transaction leaves no expense, item or item group lines behind.
                    Call DeleteChildRecordFromDB("expenselineret", _txnDeleted.TxnID)
                    Call DeleteChildRecordFromDB("itemlineret", _txnDeleted.TxnID)
                    Call DeleteChildRecordFromDB("itemgrouplineret", _txnDeleted.TxnID)
                    Call DeleteTxnRecordFromDB(TableNameDB, _txnDeleted.TxnID, _recordFound)

                    ' Only transactions that actually had a local row are logged, so deletions
                    ' reported for records never stored locally pass silently.
                    If _recordFound Then
                        Call glog.LogEntry(gInfo, _txnDeleted.PrintData(), "TxnDeleted", False)
                    End If

                Next

            End If

        Catch ex As Exception

            Call glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB CreditCardCredit table. " + ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)

        End Try


    End Sub

    ''' <summary>
    ''' Sends every pending local change for this table to QuickBooks. It returns True when the loop
    ''' finishes, and False on cancel or on an error outside the per-record handling. Per-record
    ''' failures are logged, recorded through NewError and skipped, so one bad record does not stop
    ''' the rest.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Dim _requestID As Integer

        Try

            Call glog.LogEntry(gInfo, "Updating to QuickBooks. " + TableNameQB + " table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. " + TableNameQB + " table.")

            ' The counter and both XML lists are reset per run, so the lists hold only this run's
            ' request and response pairs.
            gRecordSent = 0

            ' Request IDs start at 1 and rise by one per record, whether it succeeds or fails;
            ' with three records where the second throws, they get 1, 2 and 3.
            _requestID = 1

            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' One list collects all three kinds of pending rows in the order update, add, delete,
            ' and the processing loop follows that order; each row's Operation field decides what
            ' is done with it.
            creditCardCreditListToUpd = New List(Of CreditCardCredit)

            RaiseEvent StatusEvent("Querying database...")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If


            ' Each reader is closed before the next query replaces dataReaderObject, and a Nothing
            ' result simply skips that kind of row.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read()

                        Dim _tempCreditCardCredit As New CreditCardCredit

                    _tempCreditCardCredit.SetDataFromDB(dataReaderObject)

                        Call creditCardCreditListToUpd.Add(_tempCreditCardCredit)

                    Loop

                dataReaderObject.Close()

            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read()

                        Dim _tempCreditCardCredit As New CreditCardCredit

                    _tempCreditCardCredit.SetDataFromDB(dataReaderObject)

                        Call creditCardCreditListToUpd.Add(_tempCreditCardCredit)

                    Loop

                dataReaderObject.Close()

            End If


            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read()

                        Dim _tempCreditCardCredit As New CreditCardCredit

                    _tempCreditCardCredit.SetDataFromDB(dataReaderObject)

                        Call creditCardCreditListToUpd.Add(_tempCreditCardCredit)

                    Loop

                dataReaderObject.Close()

            End If


            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            ' Expense and item lines are loaded per parent TxnID and attached to that parent's
            ' lists before any request is sent.
            For Each _tempCreditCardCredit In creditCardCreditListToUpd


                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", _tempCreditCardCredit.TxnID)

                Do While dataReaderObject.Read()

                    Dim _tempExpenseLineRet As New ExpenseLineRet

                    _tempExpenseLineRet.SetDataFromDB(dataReaderObject)

                    Call _tempCreditCardCredit.expenseLineRetList.Add(_tempExpenseLineRet)

                Loop

                dataReaderObject.Close()


                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", _tempCreditCardCredit.TxnID)

                Do While dataReaderObject.Read()

                    Dim _tempItemLineRet As New ItemLineRet

                    _tempItemLineRet.SetDataFromDB(dataReaderObject)

                    Call _tempCreditCardCredit.itemLineRetList.Add(_tempItemLineRet)

                Loop

                dataReaderObject.Close()

                ' Cancel is checked after each parent's lines are loaded, so a cancel during a
                ' large load stops before any request goes out.
                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

            Next

            RaiseEvent StatusEvent("Database queried")

            If gCancel Then

                RaiseEvent CancelEvent()

                Return False

            End If

            ' Expected totals come from the current table's metadata and are passed as the totals
            ' in RecordEvent progress reports.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each _tempCreditCardCredit In creditCardCreditListToUpd

                Try

                    ' The per-record methods read these globals: gIDKEYUpdating is the key passed
                    ' to NewError, and gUserData is copied onto the record returned by QuickBooks
                    ' during a refresh.
                    gIDKEYUpdating = _tempCreditCardCredit.TxnID
                    gUserData = _tempCreditCardCredit.UserData

                    ' A record whose Operation matches none of these three strings is skipped but
                    ' still uses up a request ID.
                    If _tempCreditCardCredit.Operation = "delete" Then
                        'Delete the record
                        DeleteRecords(_tempCreditCardCredit)
                    End If

                    If _tempCreditCardCredit.Operation = "add" Then
                        'Add the record
                        AddRecords(_tempCreditCardCredit, _requestID)
                    End If

                    If _tempCreditCardCredit.Operation = "update" Then
                        'Update the record
                        ModRecords(_tempCreditCardCredit, _requestID)
                    End If

                    _requestID += 1

                Catch ex As Exception

                    ' The ID also advances when a record throws, so later records keep the IDs
                    ' they would otherwise have had.
                    _requestID += 1


                    Call glog.LogEntry(gError, "Error Updating QuickBooks " + TableNameQB + " table. TxnID:" + _tempCreditCardCredit.TxnID + ". " + ex.Message, gMyName, False)
                    Call NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)

                    Continue For

                End Try

                If gCancel Then

                    RaiseEvent CancelEvent()

                    Return False

                End If

            Next

            Call TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes any reader left open when a query or read loop threw, before logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()

            Call glog.LogEntry(gError, "Error Updating QuickBooks " + TableNameQB + " table. " + ex.Message, gMyName, False)
            Call NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)

            Return False

        End Try


    End Function

    ''' <summary>
    ''' Deletes one transaction in QuickBooks by TxnID. When gRefreshDatabase is set, it also
    ''' removes the matching local row and its child lines.
    ''' </summary>
    Private Sub DeleteRecords(_tempCreditCardCredit As CreditCardCredit)


        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then

                RaiseEvent CancelEvent()

                Exit Sub

            End If

            Call DeleteTxnRecordFromQB(_tempCreditCardCredit.TxnID, TableNameQB)

            ' The request and response are recorded before the status is checked, so failed
            ' deletes also appear in the lists; the response entry joins the raw reply with any
            ' QuickBooks error text.
            gRequestXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gResponse + gResponseQBError))

            ' Status code "0" is treated as success, and any other code goes to the error branch.
            If gStatusCode = "0" Then

                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)

                Call glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempCreditCardCredit.TxnID, gMyName, False)

                If gRefreshDatabase Then
                    ' The user selects a table to process and he/she wants to refresh the database after delete.

                    Dim _recordFound As Boolean

                    Call DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCredit.TxnID, _recordFound)

                    'Delete child records on local database
                    Call DeleteChildRecordFromDB("expenselineret", _tempCreditCardCredit.TxnID)
                    Call DeleteChildRecordFromDB("itemlineret", _tempCreditCardCredit.TxnID)
                    Call DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCredit.TxnID)

                    ' Item lines stored under each item group line's TxnLineID are cleared as
                    ' well, beyond those stored under the parent TxnID.
                    For Each _itemGroupLineRet In _tempCreditCardCredit.itemGroupLineRetList
                        Call DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                    Next

                    Call glog.LogEntry(gInfo, "Record deleted on the database: " + _tempCreditCardCredit.TxnID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")

                Else

                    Call glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                End If

            Else

                ' On failure the local row is kept, the QuickBooks status message is recorded, and
                ' SetOperationFieldTxnID is called on the row.
                Call NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                Call glog.LogEntry(gError, "Error deleting record. Table: CreditCardCredit. Record: " + _tempCreditCardCredit.TxnID + ". " + gStatusMessage, gMyName, False)

                Call SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception

            Call glog.LogEntry(gError, "Error deleting record from QuickBooks. CreditCardCredit table. TxnID:" + _tempCreditCardCredit.TxnID + ". " + ex.Message, gMyName, False)
            Call NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Sends one new credit card credit to QuickBooks as an add request with the given request ID.
    ''' On success with gRefreshDatabase set, it replaces the local row with the record QuickBooks
    ''' returned.
    ''' </summary>
    Private Sub AddRecords(_tempCreditCardCredit As CreditCardCredit, _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _msgError As String = ""

            _msgError = _tempCreditCardCredit.CheckBeforeSend_AddRq()

            ' CheckBeforeSend_AddRq returns an empty string when the record can be sent; otherwise
            ' its message goes into the response list against an empty request, and nothing is
            ' sent.
            If _msgError <> "" Then

                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, _msgError))

                Call glog.LogEntry(gError, "CreditCardCredit table. TxnID: " + _tempCreditCardCredit.TxnID + ". Error . " + _msgError, gMyName, False)

                Call NewError(TableNameQB, "AddRecords", _msgError, gIDKEYUpdating, Nothing)

                RaiseEvent StatusEvent("Error parsing record from database...")

                Exit Sub

            End If

            ' The request is built in three steps on the shared XML builder: a header carrying the
            ' request ID, the record body, then the footer. A non-empty result from BuildXml_AddRq
            ' ends the method before anything is sent.
            Call BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

            If _tempCreditCardCredit.BuildXml_AddRq() <> "" Then Exit Sub

            Call BuildXmlTableFooterAddRq(TableNameQB)

            gResponse = gXmlBuilder.NewSendRequest
            Call GetAttributesFromAddRs(TableNameQB)

            ' gOperationResult takes the QuickBooks error text when there is one, and otherwise
            ' the status severity.
            If gResponseQBError <> "" Then
                gOperationResult = gResponseQBError
            Else
                gOperationResult = gStatusSeverity
            End If

            gRequestXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gResponse))

            ' Success means the severity is not "Error" and a reply came back; an empty reply
            ' counts as failure even without an error severity.
            If gStatusSeverity <> "Error" And gResponse <> "" Then

                gRecordAdded += 1

                RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                If gRefreshDatabase Then

                    Dim _recordFound As Boolean


                    ' The reply is parsed into a fresh list whose first entry carries the TxnID
                    ' QuickBooks assigned, and that TxnID is the one used for the refreshed row
                    ' below.
                    creditCardCreditList = New List(Of CreditCardCredit)()

                    Call WalkCreditCardCreditQueryRs(creditCardCreditList, gResponse, True, False)
                    ' The credit is in QuickBooks now; when the reply held no record, the row kept under
                    ' the local TxnID is marked so that it is not added again.
                    If creditCardCreditList.Count = 0 Then Call SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)

                    creditCardCreditList.First().UserData = gUserData
                    ' The local row and its child lines are removed under the old local TxnID
                    ' before the returned record is written, so the stored copy is the one built
                    ' from the reply.
                    Call DeleteTxnRecordFromDB(TableNameDB, _tempCreditCardCredit.TxnID, _recordFound)

                    'Delete child records on local database
                    Call DeleteChildRecordFromDB("expenselineret", _tempCreditCardCredit.TxnID)
                    Call DeleteChildRecordFromDB("itemlineret", _tempCreditCardCredit.TxnID)
                    Call DeleteChildRecordFromDB("itemgrouplineret", _tempCreditCardCredit.TxnID)

                    For Each _itemGroupLineRet In _tempCreditCardCredit.itemGroupLineRetList
                        Call DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                    Next

                    RaiseEvent StatusEvent("Record deleted on the database...")

                    Call SendResponseToDatabase(creditCardCreditList)

                    gOperationResult = "Added"

                    ' The operation field is set on the row stored under the TxnID from the reply,
                    ' not the old local one.
                    Call SetOperationFieldTxnID(TableNameDB, creditCardCreditList.First().TxnID)

                    RaiseEvent StatusEvent("Record refreshed on the database...")

                Else

                    Call glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                End If

            Else

                ' On failure the local row keeps its TxnID, the status message is recorded, and
                ' SetOperationFieldTxnID is called on the row.
                Call NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                Call glog.LogEntry(gError, "Error adding record. Table: CreditCardCredit. " + gStatusMessage, gMyName, False)

                Call SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)

                RaiseEvent StatusEvent("Error adding record from QuickBooks...")

            End If

        Catch ex As Exception

            Call glog.LogEntry(gError, "Error adding record to QuickBooks from database. CreditCardCredit table. TxnID:" + _tempCreditCardCredit.TxnID + ". " + ex.Message, gMyName, False)
            Call NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Sends one changed credit card credit as a modify request. On success with gRefreshDatabase
    ''' set, it writes the returned record back to the local database.
    ''' </summary>
    Private Sub ModRecords(_tempCreditCardCredit As CreditCardCredit, _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _msgError As String = ""

            Dim _msgError2 As String = ""

            ' An empty string from CheckBeforeSend_ModRq lets the record be sent; otherwise the
            ' final Else branch records the message and nothing is sent.
            _msgError2 = _tempCreditCardCredit.CheckBeforeSend_ModRq()

            If _msgError2 = "" Then

                ' Each pass rebuilds the whole request with the same request ID and sends it
                ' again; the loop repeats only while the reply's status code is "3200".
                Do
                    Call BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    If _tempCreditCardCredit.BuildXml_ModRq() <> "" Then Exit Sub

                    Call BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest
                    Call GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then

                        Dim creditCardCreditListToEditSeq As New List(Of CreditCardCredit)()

                        Call WalkCreditCardCreditQueryRs(creditCardCreditListToEditSeq, gResponse, False, True)

                        ' On status code "3200", the EditSequence from the reply replaces the
                        ' record's own, and the next pass sends the request with it.
                        _tempCreditCardCredit.EditSequence = creditCardCreditListToEditSeq.First().EditSequence

                    Else
                        Exit Do
                    End If

                Loop While True


                ' These steps run once, on the last reply the loop received.
                If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    gRequestXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, gResponse))

                ' Uses the same success test as adds: the severity is not "Error" and the reply is
                ' not empty.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated += 1

                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    gOperationResult = "Updated"

                    If gRefreshDatabase Then

                    ' The reply is parsed again and the local UserData is carried over; the record
                    ' is then written back before its operation field is set by TxnID.
                    creditCardCreditList = New List(Of CreditCardCredit)()

                    Call WalkCreditCardCreditQueryRs(creditCardCreditList, gResponse, False, True)

                    creditCardCreditList.First().UserData = gUserData

                    Call SendResponseToDatabase(creditCardCreditList)

                    Call SetOperationFieldTxnID(TableNameDB, creditCardCreditList.First().TxnID)

                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else

                        Call glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)

                    End If

                Else

                Call NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                Call glog.LogEntry(gError, "Error modifying record. Table: CreditCardCredit. " + gStatusMessage, gMyName, False)

                Call SetOperationFieldTxnID(TableNameDB, _tempCreditCardCredit.TxnID)

                RaiseEvent StatusEvent("Error modifying record from QuickBooks...")

                End If

            Else

                ' The check message takes the place of the response and is paired with an empty
                ' request, so the skipped record still shows up in the request and response lists.
                gRequestXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempCreditCardCredit.TxnID, _msgError2))

                Call glog.LogEntry(gError, "CreditCardCredit table. TxnID: " + _tempCreditCardCredit.TxnID + ". Error . " + _msgError2, gMyName, False)

                Call NewError(TableNameQB, "ModRecords", _msgError2, gIDKEYUpdating, Nothing)

                RaiseEvent StatusEvent("Error parsing record from database...")

                Exit Sub

            End If

        Catch ex As Exception

            Call glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditCardCredit table. TxnID:" + _tempCreditCardCredit.TxnID + ". " + ex.Message, gMyName, False)
            Call NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)

        End Try

    End Sub

End Class
