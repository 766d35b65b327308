' Pushes pending Bill changes from the local database to QuickBooks and, when gRefreshDatabase is
' set, writes QuickBooks' reply back into the database. UpdateQB first loads every row marked for
' update, add or delete into billListToUpd and fills each bill with its linked-transaction,
' expense-line and item-line children. It then sends each bill to DeleteRecords, AddRecords or
' ModRecords according to its Operation value. Those workers share global state: they build a
' request in gXmlBuilder, read gResponse, gStatusCode, gStatusSeverity and gResponseQBError after
' the send, and append request/reply pairs keyed by TxnID to gRequestXmlList and gResponseXmlList.
' gCancel is checked between steps, which raises CancelEvent and stops the run early.
Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Bills

#Region "Update QuickBooks & Update Database. Events"
#End Region
#Region "Update QuickBooks. Functions"
    ''' <summary>
    ''' Returns True when the loop over all bills finishes, even if single bills failed, because
    ''' those failures are caught and logged per bill. Cancellation returns False through the
    ''' assignment to UpdateQB before Exit Function. An exception while querying also returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim blnReturn As Boolean

        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Bill table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Bill table.")
            gRecordSent = 0

            ' Starts at 1 and grows by one for each bill, whether it succeeded or failed. With
            ' three bills, their requests therefore carry ids 1, 2 and 3 in list order.
            Dim requestID As Integer = 1

            ' Both logs are recreated on each run, so they only ever hold the request/reply pairs
            ' of this pass.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            ' Filled in three passes, so bills are processed in this order: all updates, then all
            ' adds, then all deletes.
            billListToUpd = New List(Of Bill)

#Region "Get records to update from database"
            RaiseEvent StatusEvent("Querying database...")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                UpdateQB = False
                Exit Function
            End If

            'Records to update
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            ' A reader of Nothing is skipped, so a query that yields no reader adds no bills and
            ' does not stop the run.
            If dataReaderObject Is Nothing = False Then
                While dataReaderObject.Read()
                    Dim tempBill As New Bill
                    tempBill.SetDataFromDB(dataReaderObject)
                    billListToUpd.Add(tempBill)
                End While
                dataReaderObject.Close()
            End If

            'Records to add
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject Is Nothing = False Then
                While dataReaderObject.Read()
                    Dim tempBill As New Bill
                    tempBill.SetDataFromDB(dataReaderObject)
                    billListToUpd.Add(tempBill)
                End While
                dataReaderObject.Close()
            End If

            'Records to delete
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject Is Nothing = False Then
                While dataReaderObject.Read()
                    Dim tempBill As New Bill
                    tempBill.SetDataFromDB(dataReaderObject)
                    billListToUpd.Add(tempBill)
                End While
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                UpdateQB = False
                Exit Function
            End If

            ' Children are fetched with the bill's TxnID as the parent key, so each bill's line
            ' lists hold only rows stored under that id before it is sent.
            For Each tempBill As Bill In billListToUpd
                'Refill all data related to the record

                'linkedtxnret table
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", tempBill.TxnID)
                While dataReaderObject.Read()
                    Dim tempLinkedTxn As New LinkedTxn
                    tempLinkedTxn.SetDataFromDB(dataReaderObject)
                    tempBill.linkedTxnList.Add(tempLinkedTxn)
                End While
                dataReaderObject.Close()

                'expenselineret table
                dataReaderObject = GetDataRecordsByTableChildName("expenselineret", tempBill.TxnID)
                While dataReaderObject.Read()
                    Dim tempExpense As New ExpenseLineRet
                    tempExpense.SetDataFromDB(dataReaderObject)
                    tempBill.expenseLineRetList.Add(tempExpense)
                End While
                dataReaderObject.Close()

                'itemlineret table
                dataReaderObject = GetDataRecordsByTableChildName("itemlineret", tempBill.TxnID)
                While dataReaderObject.Read()
                    Dim tempInvoiceLineRet As New ItemLineRet
                    tempInvoiceLineRet.SetDataFromDB(dataReaderObject)
                    tempBill.itemLineRetList.Add(tempInvoiceLineRet)
                End While
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    UpdateQB = False
                    Exit Function
                End If
            Next
            RaiseEvent StatusEvent("Database queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                UpdateQB = False
                Exit Function
            End If
#End Region

            ' These totals come from the table metadata, not from billListToUpd. They serve as the
            ' denominator in RecordEvent, so the third of ten deletions reports RecordEvent(3,
            ' 10).
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount


            For Each tempBill As Bill In billListToUpd
                Try
                    ' Both globals are read by the worker methods. Error records use
                    ' gIDKEYUpdating, and the add and update paths copy gUserData onto the parsed
                    ' reply so the user field survives the database refresh.
                    gIDKEYUpdating = tempBill.TxnID
                    gUserData = tempBill.UserData

                    ' Operation is compared with exact lowercase strings. Any other value matches
                    ' none of the three branches, so the bill is skipped and only requestID
                    ' advances.
                    If tempBill.Operation = "delete" Then
                        DeleteRecords(tempBill)
                    End If

                    If tempBill.Operation = "add" Then
                        AddRecords(tempBill, requestID)
                    End If

                    If tempBill.Operation = "update" Then
                        ModRecords(tempBill, requestID)
                    End If

                    requestID += 1
                Catch ex As Exception
                    ' The id is also advanced on failure, so the next bill never reuses the id of
                    ' a request that may already have been built.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Bill table. TxnID:" & tempBill.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    UpdateQB = False
                    Exit Function
                End If
            Next
            ' Reached only when the loop ends without cancellation or an exception that escapes to
            ' the outer Catch.
            TraceUpdateSave(TableNameQB)
            blnReturn = True

        Catch ex As Exception
            ' A reader left open by a failure during the query phase is closed here, before the
            ' error is logged.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Bill table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            blnReturn = False
        End Try
        Return blnReturn
    End Function
    ''' <summary>
    ''' Sends a delete for one bill. On success it counts the deletion and, when refreshing, removes
    ''' the bill and all its child rows locally. On failure it records the error and calls
    ''' SetOperationFieldTxnID on the local row, keeping the local data.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempBill As Bill)
        Try


            'Delete records

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempBill.TxnID, TableNameQB)

            'log
            gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, gXmlBuilder.GetXmlRequest))
            ' The logged reply joins the raw response and any QuickBooks error text, so an error
            ' shows up in the log even when gResponse itself is empty.
            gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, gResponse & gResponseQBError))

            ' Only a status code of "0" counts as a successful delete. Every other code goes to
            ' the error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBill.TxnID, gMyName, False)

                If gRefreshDatabase = True Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempBill.TxnID, False)
                    DeleteChildRecordFromDB("linkedtxnret", _tempBill.TxnID)
                    DeleteChildRecordFromDB("expenselineret", _tempBill.TxnID)
                    DeleteChildRecordFromDB("itemlineret", _tempBill.TxnID)
                    ' Item-group rows are deleted under the bill's TxnID, just like the other
                    ' child tables.
                    DeleteChildRecordFromDB("itemgrouplineret", _tempBill.TxnID)

                    ' Item lines inside a group are keyed by the group's TxnLineID rather than by
                    ' the bill's TxnID, so they need a separate delete for each group.
                    For Each tempItemGroupRet As ItemGroupLineRet In _tempBill.itemGroupLineRetList
                        DeleteChildRecordFromDB("itemlineret", tempItemGroupRet.TxnLineID)
                    Next

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBill.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: Bill. Record: " & _tempBill.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the bill and builds an add request from a header, the bill's own XML and a footer,
    ''' then sends it. On success with refresh on, the locally keyed rows are replaced by the record
    ''' parsed from QuickBooks' reply.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempBill As Bill, ByVal _requestID As Integer)
        Try


            'Add records
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim checkString As String = ""

            'Check before send AddRq to QB
            checkString = _tempBill.CheckBeforeSend_AddRq()

            ' An empty string means validation passed. Otherwise the message is logged as the
            ' reply, paired with an empty request.
            If checkString = "" Then

                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)


                ' A non-empty result from BuildXml_AddRq ends the add with no request sent and no
                ' log entry for this bill.
                If _tempBill.BuildXml_AddRq() = "" Then

                    BuildXmlTableFooterAddRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()

                    ' Fills gStatusCode, gStatusSeverity, gStatusMessage and gResponseQBError from
                    ' gResponse, so it must run before any of those are read below.
                    GetAttributesFromAddRs(TableNameQB)
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    'log
                    gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, gResponse & gResponseQBError))

                    ' Success needs a severity other than "Error" and a non-empty reply. A warning
                    ' severity therefore still counts as added.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        If gRefreshDatabase = True Then

                            billList = New List(Of Bill)
                            WalkBillQueryRs(billList, gResponse, True, False)
                            ' The bill is in QuickBooks now; when the reply held no record, the row kept
                            ' under the local TxnID is marked so that it is not added again.
                            If billList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)
                            ' First throws on an empty parsed reply. The Catch below then logs it,
                            ' and the local rows are kept.
                            billList.First.UserData = gUserData
                            ' The old rows are deleted under the local TxnID, and the reply's
                            ' record is then written under the TxnID assigned by QuickBooks. That
                            ' is why SetOperationFieldTxnID below uses billList.First.TxnID.
                            DeleteTxnRecordFromDB(TableNameDB, _tempBill.TxnID, False)
                            DeleteChildRecordFromDB("linkedtxnret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("expenselineret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("itemlineret", _tempBill.TxnID)
                            DeleteChildRecordFromDB("itemgrouplineret", _tempBill.TxnID)

                            For Each tempItemGroupRet As ItemGroupLineRet In _tempBill.itemGroupLineRetList
                                DeleteChildRecordFromDB("itemlineret", tempItemGroupRet.TxnLineID)
                            Next

                            RaiseEvent StatusEvent("Record deleted on the database...")
                            SendResponseToDatabase(billList)

                            ' Overwrites the severity or error text stored right after the send,
                            ' so the local row ends up with "Added".
                            gOperationResult = "Added"
                            SetOperationFieldTxnID(TableNameDB, billList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error adding record. Table: Bill. " & gStatusMessage, gMyName, False)
                        SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)

                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, checkString))

                glog.LogEntry(gError, "Bill table. TxnID: " & _tempBill.TxnID & ". Error . " & checkString, gMyName, False)
                NewError(TableNameQB, "AddRecords", checkString, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the bill and sends a modify request. It resends with a fresh EditSequence as long
    ''' as QuickBooks answers with status "3200". Logging, counting and the optional refresh then
    ''' follow the same pattern as AddRecords, but without deleting the local rows first.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempBill As Bill, ByVal _requestID As Integer)
        Try


            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim checkString As String = ""
            Dim checkStringActual As String = ""

            'check before send to QB
            checkStringActual = _tempBill.CheckBeforeSend_ModRq()

            If checkStringActual = "" Then

                ' Example: the first send returns "3200", so the EditSequence from the reply is
                ' copied onto the bill and the request is rebuilt. If the second send returns any
                ' other code, Exit Do leaves the loop with that reply.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    ' A build failure leaves the method with nothing logged for this bill, even on
                    ' a retry pass.
                    If _tempBill.BuildXml_ModRq() <> "" Then
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()

                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        Dim billList2 As New List(Of Bill)
                        WalkBillQueryRs(billList2, gResponse, False, True)
                        ' First throws if the reply held no bill. The Catch at the end of the
                        ' method then logs the failure, and nothing further is sent.
                        _tempBill.EditSequence = billList2.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                ' gOperationResult keeps the QuickBooks error text when there is one, and the
                ' severity otherwise.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                'log
                gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, gResponse & gResponseQBError))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Set before the refresh, so the result reads "Updated" even when
                    ' gRefreshDatabase is off.
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then
                        'Refresh database
                        billList = New List(Of Bill)
                        ' The reply is parsed with the same flags that the retry loop uses, and
                        ' the bill keeps its TxnID. The refreshed record is then written without
                        ' deleting the local rows beforehand.
                        WalkBillQueryRs(billList, gResponse, False, True)
                        billList.First.UserData = gUserData
                        SendResponseToDatabase(billList)

                        SetOperationFieldTxnID(TableNameDB, billList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Bill. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempBill.TxnID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'Log
                gRequestXmlList.Add(Tuple.Create(_tempBill.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempBill.TxnID, checkStringActual))

                glog.LogEntry(gError, "Bill table. TxnID: " & _tempBill.TxnID & ". Error . " & checkStringActual, gMyName, False)
                NewError(TableNameQB, "ModRecords", checkStringActual, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Bill table. TxnID:" & _tempBill.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
#End Region
#Region "Update Database. Functions"
    ''' <summary>
    ''' Sends the parsed bills to the populate routine for the configured database type. Azure uses
    ''' the SQL Server routine, and any other type writes nothing. Exceptions are logged here and
    ''' not rethrown, so the caller goes on to set the operation field anyway.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _billList As List(Of Bill))
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_billList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_billList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_billList)
                Case DatabaseType.Oracle
                    OraclePopulate(_billList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Bill Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region

End Class
