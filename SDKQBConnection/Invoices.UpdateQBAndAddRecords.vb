' Pushes locally queued invoice changes to QuickBooks and keeps the local invoice tables in step
' with QuickBooks. UpdateQB gathers the rows flagged for update, add and delete into one list and
' attaches each invoice's line and linked-transaction rows. It then dispatches each invoice by its
' Operation value; AddRecords sends the add, writes custom fields as separate DataExt requests
' and, when refreshing is on, swaps the local row for the copy QuickBooks returns.
' HandlesDeletedTxnFromQB works the other way, removing local rows for transactions QuickBooks
' reports as deleted. The methods share module-wide state: the request and response XML lists, the
' counters, gCancel (checked between steps to stop early), and gIDKEYUpdating and gUserData, which
' UpdateQB sets before each dispatch.
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types

Partial Public Class Invoices

    ''' <summary>
    ''' Asks QuickBooks which invoice transactions were deleted and removes their rows here; any
    ''' failure is logged and recorded through NewError rather than raised, so the caller carries
    ''' on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            'Sending Request
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Invoice)

            'Getting RS values
            GetAttributesTxnDeleted()

            ' Any other status leaves the database untouched, so a failed query never deletes
            ' local rows.
            If gStatusCode = "0" Then 'Code 0 means there where no errors

                'Getting the list of deleted entries from QuickBooks
                WalkTxnDeletedRetQueryRs()

                'After having the list we start deleting them from the database
                Dim isObjDeleted As Boolean
                ' For each reported TxnID the child rows go before the header row, and
                ' isObjDeleted, passed to the header deletion, decides whether the entry is
                ' logged.
                For Each index As TxnDeletedRet In gTxnDeletedRetList
                    DeleteChildRecordFromDB("linkedtxnret", index.TxnID)
                    DeleteChildRecordFromDB("invoicelineret", index.TxnID)
                    DeleteChildRecordFromDB("invoicelinegroupret", index.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, index.TxnID, isObjDeleted)

                    If isObjDeleted Then
                        glog.LogEntry(gInfo, index.PrintData(), "TxnDeleted")
                    End If

                Next
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Invoice table. " + ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True once every queued invoice has been tried, even if single invoices failed;
    ''' returns False on cancellation or when an error escapes the per-invoice handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            'Initialize local Invoice table variables
            glog.LogEntry(gInfo, "Updating to QuickBooks. Invoice table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Invoice table.")
            Dim _requestId As Integer
            ' gRecordSent is reset and request ids restart at 1 on every run; the id then grows by
            ' one per invoice whether or not its dispatch succeeds.
            gRecordSent = 0
            _requestId = 1


            'Initialize Response and Request lists
            gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both lists are fresh per run; AddRecords appends one request/response pair per
            ' invoice, keyed by TxnID, plus one pair per sent custom field.
            gRequestXmlList = New List(Of Tuple(Of String, String))
            'Build local Invoice table list to Update, Add or Delete
            invoiceListToUpd = New List(Of Invoice)

            ' Update rows are read first, then adds, then deletes, all into one list; the dispatch
            ' loop keeps that order, so updates reach QuickBooks before adds and adds before
            ' deletes.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            ' A Nothing reader means there is nothing of this kind to send, and that group is
            ' skipped.
            If dataReaderObject IsNot Nothing Then

                'Modify Invoice records on list
                While dataReaderObject.Read
                    Dim _tempInvoice As New Invoice
                    _tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(_tempInvoice)
                End While
                ' Each reader is closed before the next query reuses dataReaderObject.
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then

                'Add Invoice records on list.
                While dataReaderObject.Read
                    Dim _tempInvoice As New Invoice
                    _tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(_tempInvoice)
                End While
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then

                'Delete Invoice records on list
                While dataReaderObject.Read
                    Dim _tempInvoice As New Invoice
                    _tempInvoice.SetDataFromDB(dataReaderObject)
                    invoiceListToUpd.Add(_tempInvoice)
                End While
                dataReaderObject.Close()
            End If


            ' Cancellation is checked after loading and again per invoice, so a cancel stops
            ' before requests for the remaining invoices are sent.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Adding Related objects to Header
            For Each _mytempInvoice In invoiceListToUpd
                'Add InvoiceLineRet
                dataReaderObject = GetDataRecordsByTableChildName("invoicelineret", _mytempInvoice.TxnID)

                ' Line rows and linked-transaction rows are looked up by the header's TxnID and
                ' appended to that invoice's own lists.
                Do While dataReaderObject.Read
                    Dim _mytempinvoicelineret As New InvoiceLineRet
                    _mytempinvoicelineret.SetDataFromDB(dataReaderObject)
                    _mytempInvoice.invoiceLineRetList.Add(_mytempinvoicelineret)
                Loop
                dataReaderObject.Close()


                'Add LinkedTxn
                dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", _mytempInvoice.TxnID)

                Do While dataReaderObject.Read
                    Dim _mytemplinkedtxn As New LinkedTxn
                    _mytemplinkedtxn.SetDataFromDB(dataReaderObject)
                    _mytempInvoice.linkedTxnList.Add(_mytemplinkedtxn)
                Loop
                dataReaderObject.Close()


                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' gRecordAddCount becomes the total reported with each RecordEvent in AddRecords.
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount

            For Each _mytempInvoice In invoiceListToUpd

                Try
                    'Save Operation to be passed on response function
                    gIDKEYUpdating = _mytempInvoice.TxnID
                    gUserData = _mytempInvoice.UserData
                    'Sending Request for Modification
                    If _mytempInvoice.Operation = "delete" Then
                        ' Operation is compared exactly, so any other value, including a different
                        ' case, sends nothing but still uses up a request id.
                        DeleteRecords(_mytempInvoice)
                    End If

                    If _mytempInvoice.Operation = "add" Then
                        AddRecords(_mytempInvoice, _requestId)
                    End If

                    If _mytempInvoice.Operation = "update" Then
                        ModRecords(_mytempInvoice, _requestId)
                    End If

                    _requestId += 1

                Catch ex As Exception
                    ' The id advances here too so the next invoice never reuses the failed one's
                    ' id; Continue For also skips the cancel check for this pass.
                    _requestId += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Invoice table. TxnID:" + _mytempInvoice.TxnID + ". " + ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    'no return false so it will continue adding/deleting/updating
                    Continue For
                End Try

                ' Checked after each invoice, so a cancel lets the current invoice finish and then
                ' stops.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Runs once after the loop, never after a cancel or an escaped error.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' A reader can still be open if the failure came mid-read, so it is closed before
            ' logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Invoice table. " + ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one invoice add to QuickBooks and, on success, writes its custom fields and, when
    ''' gRefreshDatabase is set, replaces the local row with the copy QuickBooks returns. Errors are
    ''' logged and recorded, not raised, so UpdateQB moves on to the next invoice.
    ''' </summary>
    Private Sub AddRecords(_tempInvoice As Invoice, _requestID As Integer)

        Try
            'Sending Event
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()

                Exit Sub
            End If

            Dim listId As String = ""
            Dim returnId As String = ""
            Dim checkString As String = ""
            Dim lResult As Boolean

            'I need to check everything before sending the request
            checkString = _tempInvoice.CheckBeforeSend_AddRq
            ' An empty string means the record passed its checks; any other text is the error
            ' message and is stored as the response.
            If checkString = "" Then

                'Build XML Table
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' BuildXml_AddRq also returns error text, empty on success; on failure the method
                ' exits after the header is built but before the footer or any send, and no
                ' request/response pair is recorded.
                Dim buildResult As String = _tempInvoice.BuildXml_AddRq
                If buildResult <> "" Then

                    'A checking before sending
                    glog.LogEntry(gError, "Invoice table. TxnID: " + _tempInvoice.TxnID + ". Error . " + buildResult, gMyName)
                    NewError(TableNameQB, "AddRecords", buildResult, gIDKEYUpdating)
                    Exit Sub
                End If

                'Send the request to build the table
                BuildXmlTableFooterAddRq(TableNameQB)

                'Process Response
                gResponse = gXmlBuilder.NewSendRequest

                'Get Attributes from xml
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult carries the QuickBooks error text when there is one, otherwise
                ' the status severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The pair is recorded under the local TxnID whether the add succeeded or not.
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse))

                ' Success needs both a severity other than Error and a non-empty response; a
                ' Warning with a response, for instance, counts as added.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordAdded += 1
                    ' Progress is the running gRecordAdded against gRecordAddCount, e.g. 3 of 10
                    ' after the third successful add.
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    'If result went OK, now we add the object to database

                    invoiceList = New List(Of Invoice)

                    'Send Query request to retrieve current  record list
                    WalkInvoiceQueryRs(invoiceList, gResponse, True, False)
                    ' listId is the TxnID QuickBooks assigned, taken from the first invoice in the
                    ' add response, and keys the custom-field requests and the refresh; if the
                    ' walk yields no invoice, First throws and the method's Catch records it.
                    listId = invoiceList.First.TxnID

                    'Now we should handle the Custom Fields from the Main table
                    CustomFieldsListMaker(_tempInvoice.CustomField1, _tempInvoice.CustomField2, _tempInvoice.CustomField3,
                                          _tempInvoice.CustomField4, _tempInvoice.CustomField5, _tempInvoice.CustomField6,
                                          _tempInvoice.CustomField7, _tempInvoice.CustomField8, _tempInvoice.CustomField9,
                                          _tempInvoice.CustomField10, _tempInvoice.CustomField11, _tempInvoice.CustomField12,
                                          _tempInvoice.CustomField13, _tempInvoice.CustomField14, _tempInvoice.CustomField15)

                    ' Each custom field goes as its own DataExtMod request. _request is raised
                    ' before the header, so the ids run 1, 2, 3 for three fields.
                    Dim _request As Integer = 0
                    ' A failing custom field is logged and the loop moves to the next, so one bad
                    ' field does not stop the rest.
                    For Each _customFieldElement In gCustomFieldList
                        Try
                            _request += 1

                            'Build Table
                            BuildXmlTableHeaderModRq("DataExt", _request)
                            ' When BuildDataExtMod returns False nothing is sent or recorded for
                            ' that field, though its id is still used up.
                            If BuildDataExtMod(_customFieldElement, _request, "", "", "", TableNameQB, listId, "") Then
                                BuildXmlTableFooterModRq("DataExt")

                                'Send Custom record to Quickbooks and receive response
                                gResponse = gXmlBuilder.NewSendRequest
                                GetAttributesFromModRs("DataExt")

                                If gStatusSeverity = "Error" Then
                                    ' Severity errors here are filed under "ModRecords", while
                                    ' exceptions caught below are filed under "AddRecords".
                                    NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + _customFieldElement, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Invoice. " + gStatusMessage + ". Custom Field: " + _customFieldElement, gMyName)
                                End If

                                gRequestXmlList.Add(Tuple.Create(listId, gXmlBuilder.GetXmlRequest()))
                                ' The saved response joins gResponse and gResponseQBError, keeping
                                ' any QuickBooks error text beside the raw reply.
                                gResponseXmlList.Add(Tuple.Create(listId, gResponse + gResponseQBError))
                            End If

                        Catch ex As Exception
                            NewError(TableNameQB, "AddRecords", ex.Message + ". Custom Field: " + _customFieldElement, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " + ex.Message + ". Custom Field: " + _customFieldElement, gMyName)

                        End Try
                    Next


                    ' With gRefreshDatabase False the invoice exists in QuickBooks but no local
                    ' row is replaced or marked.
                    If gRefreshDatabase = True Then
                        'Refreshing the record to have a last updated time synchronized
                        SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, listId)
                        'Getting the RS from the Query
                        GetAttributes(TableNameQB)

                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            invoiceList = New List(Of Invoice)
                            WalkInvoiceQueryRs(invoiceList, gResponse, False, False) 'True to refresh all data
                            invoiceList.First.UserData = gUserData 'passing the value that comes from a column not refreshed.
                            ' The local row stored under the pre-add TxnID and its child rows are
                            ' removed only now that the refreshed copy, under the QuickBooks TxnID,
                            ' is at hand.
                            DeleteTxnRecordFromDB(TableNameDB, _tempInvoice.TxnID, lResult)
                            DeleteChildRecordFromDB("linkedtxnret", _tempInvoice.TxnID)
                            DeleteChildRecordFromDB("invoicelineret", _tempInvoice.TxnID)
                            DeleteChildRecordFromDB("invoicelinegroupret", _tempInvoice.TxnID)
                            ' Line rows belonging to a line group are stored under the group's
                            ' TxnLineID rather than the invoice TxnID, so they are removed group
                            ' by group.
                            For Each index As InvoiceLineGroupRet In _tempInvoice.invoiceLineGroupRetList
                                DeleteChildRecordFromDB("invoicelineret", index.TxnLineID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            ' The refreshed invoice is stored, now under the QuickBooks TxnID.
                            SendResponseToDatabase(invoiceList)

                            gOperationResult = "Added"
                            ' gOperationResult is set to "Added" before marking, and the row
                            ' marked is the new one keyed by the QuickBooks TxnID.
                            SetOperationFieldTxnID(TableNameDB, invoiceList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            ' This exact message gets an extra warning before the general error,
                            ' which is logged on every failed refresh.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                            End If
                            glog.LogEntry(gError, "Error Populating  Invoice   Table. " + gStatusMessage, gMyName)
                            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating)
                            ' The invoice is in QuickBooks now; the row kept under the local TxnID
                            ' is marked so that it is not added again.
                            SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                        End If
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If

                Else
                    ' The local row is still marked under its own TxnID, with gOperationResult
                    ' holding the error text set above.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Invoice. " + gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                End If
            Else
                ' A record that fails its checks gets an empty request and the check text as
                ' response, so the lists still hold one entry per rejected invoice; no operation
                ' mark is set, unlike a failed send.
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, checkString))
                glog.LogEntry(gError, "Invoice table. TxnID: " + _tempInvoice.TxnID + ". Error . " + checkString, gMyName)
                NewError(TableNameQB, "AddRecords", checkString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            ' Exceptions from any step, including an empty walked response, end here and are
            ' reported with the local TxnID.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Invoice table. TxnID:" + _tempInvoice.TxnID + ". " + ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
