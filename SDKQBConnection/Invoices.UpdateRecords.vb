' Sends a changed invoice to QuickBooks along with its custom fields, and reads invoices back in
' blocks through a QuickBooks iterator. UpdateRecords checks the invoice, queries the stored copy
' by TxnID and trims the local line list to match. It then sends the modify request, retrying with
' a refreshed EditSequence, and reconciles header and line custom fields field by field with
' DataExt delete or modify requests. Every request shares module-level state (gXmlBuilder,
' gResponse, gStatusCode, gStatusSeverity, gCustomFieldList), so each build, send and
' GetAttributes step must finish before the next request overwrites those globals. AddCustomFields
' sends one DataExt add per custom field, and StartRecordAndDataBlock starts an iterator query and
' returns its first block as a queue.
Imports Enumerations

Partial Public Class Invoices

#Region "Generic Methods"

    ''' <summary>
    '''   Modifies records in QuickBooks.
    ''' </summary>
    ''' <param name="_tempInvoice"></param>
    ''' <remarks></remarks>
    Private Sub UpdateRecords(ByRef _tempInvoice As Invoice, _requestID As Integer)

        ' Holds the TxnID read back from the modify response; every later DataExt request and XML
        ' log entry is keyed by it.
        Dim tempID As String = ""
        Dim errorString As String = ""
        Dim customFieldsCounter As Integer = 0
        ' Receives the local lines that survive pruning; after the modify it also drives the
        ' per-line custom field pass.
        Dim invoiceLinesRetCopy As New List(Of InvoiceLineRet)
        ' Holds the invoice as queried before the modify; its header custom fields are the
        ' baseline for the header comparison, and an empty list means there is no baseline.
        Dim invoiceTempList As New List(Of Invoice)
        Dim tempCustomFieldsStringList As New List(Of String)

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only here, before any request is sent; once the modify
            ' starts it runs to the end.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Build a check to ensure no null variables (required)

            errorString = _tempInvoice.CheckBeforeSend_ModRq
            ' An empty string from the pre-check means the invoice passed; otherwise the message
            ' is recorded at the final Else and nothing is sent.
            If errorString = "" Then

                ' Queries the current QuickBooks copy of this invoice so its line IDs can be
                ' compared with the local lines.
                SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, _tempInvoice.TxnID)
                GetAttributes(TableNameQB)

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    WalkInvoiceQueryRs(invoiceTempList, gResponse, False, False)
                    ' Keeps each local line whose TxnLineID exists on the queried invoice, in the
                    ' queried order. For example, queried lines A, B and local lines A, C, -1 keep
                    ' only A in this pass. If the query returned no invoice, First throws and the
                    ' outer Catch marks the operation as an error.
                    For Each queriedLine In invoiceTempList.First.invoiceLineRetList
                        For Each invoiceLine In _tempInvoice.invoiceLineRetList
                            If queriedLine.TxnLineID = invoiceLine.TxnLineID Then
                                invoiceLinesRetCopy.Add(invoiceLine)
                            End If
                        Next
                    Next

                    ' Lines with TxnLineID "-1" are appended after the matched ones, so in the
                    ' example above the kept list becomes A, -1. Lines that exist only locally
                    ' with any other ID (C) are dropped.
                    For Each invoiceLine In _tempInvoice.invoiceLineRetList
                        If invoiceLine.TxnLineID = "-1" Then
                            invoiceLinesRetCopy.Add(invoiceLine)
                        End If
                        If invoiceLine.CustomFieldsHaveData Then
                            customFieldsCounter += 1
                        End If
                    Next

                    ' Replaces the invoice's line list so BuildXml_ModRq serializes only the kept
                    ' lines.
                    _tempInvoice.invoiceLineRetList = invoiceLinesRetCopy
                End If

' Retry target: the request is rebuilt from scratch on each pass, so the header, body and footer
' are always regenerated together.
TryAgain:
                'Build the xml file
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' If the body cannot be built, the message goes into gResponseQBError and the sub
                ' exits at once, leaving Operation unchanged.
                errorString = _tempInvoice.BuildXml_ModRq

                If errorString <> "" Then
                    gResponseQBError = errorString
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)
                'Send the request file to QuickBooks
                gResponse = gXmlBuilder.NewSendRequest

                ' Parses the modify response into the shared gStatusCode, gStatusSeverity and
                ' gStatusMessage that every check below reads.
                GetAttributesFromModRs(TableNameQB)

                ' On status code "3200" the response is walked, its EditSequence is copied onto
                ' the invoice, and the whole request is resent. This repeats for as long as that
                ' code keeps coming back.
                If gStatusCode = "3200" Then
                    Dim tempList As New List(Of Invoice)
                    WalkInvoiceQueryRs(tempList, gResponse, False, True)
                    _tempInvoice.EditSequence = tempList.First.EditSequence
                    GoTo TryAgain
                End If

                ' Copies the shared status into this object's own properties so callers can read
                ' it after the globals are reused.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' A builder error recorded in gResponseQBError takes priority; otherwise the
                ' operation result is simply the response severity.
                If gResponseQBError <> "" Then
                    gOperationResult = "Error"
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Only a non-error, non-empty modify response leads on to the custom field passes;
                ' otherwise the outer Else at the end records the failure.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    invoiceList = New List(Of Invoice)
                    WalkInvoiceQueryRs(invoiceList, gResponse, False, True)
                    ' Takes the TxnID from the modify response, not from the local object, so the
                    ' DataExt requests target the record QuickBooks returned.
                    tempID = invoiceList.First.TxnID

                    CustomFieldsListMaker(_tempInvoice.CustomField1, _tempInvoice.CustomField2, _tempInvoice.CustomField3, _tempInvoice.CustomField4, _tempInvoice.CustomField5,
                                          _tempInvoice.CustomField6, _tempInvoice.CustomField7, _tempInvoice.CustomField8, _tempInvoice.CustomField9, _tempInvoice.CustomField10,
                                          _tempInvoice.CustomField11, _tempInvoice.CustomField12, _tempInvoice.CustomField13, _tempInvoice.CustomField14, _tempInvoice.CustomField15)

                    ' customFieldsCounter2 serves two purposes: before increment it is the 0-based
                    ' index into the queried values, and after increment it is the 1-based field
                    ' position passed to the DataExt builders. For example, a change in the third
                    ' field compares index 2 and sends position 3.
                    Dim customFieldsCounter2 As Integer = 0
                    tempCustomFieldsStringList = New List(Of String)
                    ' Without a queried invoice, every queried value is treated as an empty
                    ' string, so any local value other than empty is sent.
                    If invoiceTempList.Count > 0 Then
                        tempCustomFieldsStringList = CustomFieldsListCopier(invoiceTempList.First.CustomField1, invoiceTempList.First.CustomField2, invoiceTempList.First.CustomField3,
                                                                        invoiceTempList.First.CustomField4, invoiceTempList.First.CustomField5, invoiceTempList.First.CustomField6,
                                                                        invoiceTempList.First.CustomField7, invoiceTempList.First.CustomField8, invoiceTempList.First.CustomField9,
                                                                        invoiceTempList.First.CustomField10, invoiceTempList.First.CustomField11, invoiceTempList.First.CustomField12,
                                                                        invoiceTempList.First.CustomField13, invoiceTempList.First.CustomField14, invoiceTempList.First.CustomField15)
                    Else
                        tempCustomFieldsStringList = CustomFieldsListCopier("", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                    End If
                    For Each customField In gCustomFieldList
                        Dim headerFieldStart As Integer = customFieldsCounter2
                        Try
                            ' A value equal to the queried one needs no request; the position
                            ' still advances so later fields stay aligned.
                            If customField = tempCustomFieldsStringList(customFieldsCounter2) Then
                                customFieldsCounter2 += 1
                                Continue For
                            End If

                            customFieldsCounter2 += 1

                            ' The literal value "Null" selects a DataExt delete request; any other
                            ' value selects a modify.
                            If customField = "Null" Then
                                BuildXmlTableHeaderDelRq("DataExt", customFieldsCounter2)
                            Else
                                BuildXmlTableHeaderModRq("DataExt", customFieldsCounter2)
                            End If

                            ' If BuildDataExtMod returns False, nothing is sent for this field;
                            ' the position was already advanced, so the next field keeps its slot.
                            If Not BuildDataExtMod(customField, customFieldsCounter2, "", "", "", TableNameQB, tempID, "") Then Continue For
                            If customField = "Null" Then
                                BuildXmlTableFooterDelRq("DataExt")
                            Else
                                BuildXmlTableFooterModRq("DataExt")
                            End If

                            gResponse = gXmlBuilder.NewSendRequest
                            If customField = "Null" Then
                                GetAttributesFromDelRs("DataExt")
                            Else
                                GetAttributesFromModRs("DataExt")
                            End If

                            ' A QuickBooks error on one field is logged and the loop goes on to
                            ' the remaining fields.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                            End If

                            ' Each request and its response, with any builder error appended, are
                            ' stored under the TxnID in the global XML logs.
                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempID, gXmlBuilder.GetXmlRequest))
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempID, gResponse & gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & ex.Message & ". Custom Field: " & customField, gMyName, False)
                            ' Restores the position to one past where this field started, so an
                            ' exception before or after the increment leaves the next field at its
                            ' own slot.
                            customFieldsCounter2 = headerFieldStart + 1
                        End Try
                    Next

                    'Update the InvoiceLines at this point
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, tempID)
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        invoiceList = New List(Of Invoice)
                        WalkInvoiceQueryRs(invoiceList, gResponse, False, False)
                        ' Together with customFieldAddedTwice, these locals are set but never
                        ' drive a branch; only invoiceLineAddedTwice is used below.
                        Dim tempCounter As Integer = -1
                        Dim customFieldAddedTwice As Boolean = False
                        Dim invoiceLineAddedTwice As Boolean = False
                        If invoiceList.Count > 0 Then
                            Dim informationCounter As Integer = 0
                            ' Walks the kept lines in the same order they were sent, which is what
                            ' lets informationCounter pair them with the queried lines by
                            ' position.
                            For Each invoiceLine In invoiceLinesRetCopy
                                If invoiceLine.TxnLineID = "-1" Then
                                    invoiceLineAddedTwice = True
                                    ' A new line takes the TxnLineID at the same position in the
                                    ' re-queried invoice. For example, kept lines A, -1 and
                                    ' queried lines A, X give the second line ID X. The loop
                                    ' relies on QuickBooks returning lines in the sent order.
                                    invoiceLine.TxnLineID = invoiceList.First.invoiceLineRetList(informationCounter).TxnLineID
                                Else
                                    invoiceLineAddedTwice = False
                                End If
                                informationCounter += 1

                                CustomFieldsListMaker(invoiceLine.CustomField1, invoiceLine.CustomField2, invoiceLine.CustomField3, invoiceLine.CustomField4, invoiceLine.CustomField5,
                                                      invoiceLine.CustomField6, invoiceLine.CustomField7, invoiceLine.CustomField8, invoiceLine.CustomField9, invoiceLine.CustomField10,
                                                      invoiceLine.CustomField11, invoiceLine.CustomField12, invoiceLine.CustomField13, invoiceLine.CustomField14, invoiceLine.CustomField15)
                                ' Starts each line with an empty baseline. If no queried line has
                                ' this TxnLineID, the index at the comparison throws, and the
                                ' Catch logs that field and advances the position.
                                tempCustomFieldsStringList = New List(Of String)
                                For Each invoiceLine2 In invoiceList.First.invoiceLineRetList
                                    If invoiceLine2.TxnLineID = invoiceLine.TxnLineID Then
                                        tempCustomFieldsStringList = CustomFieldsListCopier(invoiceLine2.CustomField1, invoiceLine2.CustomField2, invoiceLine2.CustomField3,
                                                                        invoiceLine2.CustomField4, invoiceLine2.CustomField5, invoiceLine2.CustomField6,
                                                                        invoiceLine2.CustomField7, invoiceLine2.CustomField8, invoiceLine2.CustomField9,
                                                                        invoiceLine2.CustomField10, invoiceLine2.CustomField11, invoiceLine2.CustomField12,
                                                                        invoiceLine2.CustomField13, invoiceLine2.CustomField14, invoiceLine2.CustomField15)
                                    End If
                                Next

                                ' The position restarts at 0 for each line because line custom
                                ' fields are numbered independently of the header's.
                                customFieldsCounter2 = 0
                                For Each customField In gCustomFieldList
                                    Dim lineFieldStart As Integer = customFieldsCounter2
                                    Try

                                        ' For a newly added line there is nothing to delete, so
                                        ' "Null" fields are skipped entirely. Other values skip
                                        ' the comparison and go straight to the request below.
                                        If invoiceLineAddedTwice And customField = "Null" Then
                                            customFieldsCounter2 += 1
                                            Continue For
                                        ElseIf invoiceLineAddedTwice And customField <> "Null" Then
                                            customFieldsCounter2 += 1
                                        Else

                                            ' An existing line with a changed value first gets a
                                            ' DataExt delete at that position. After that, "Null"
                                            ' stops there and any other value falls through to be
                                            ' written by the request below.
                                            If customField = tempCustomFieldsStringList(customFieldsCounter2) Then
                                                customFieldsCounter2 += 1
                                                Continue For
                                            Else
                                                customFieldAddedTwice = True
                                                customFieldsCounter2 += 1

                                                BuildXmlTableHeaderDelRq("DataExt", customFieldsCounter2)

                                                ' Always builds a delete ("Null") for the existing
                                                ' value, scoped to this line's TxnLineID.
                                                If Not BuildDataExtMod("Null", customFieldsCounter2, "", "", "", TableNameQB, tempID, invoiceLine.TxnLineID) Then Continue For
                                                BuildXmlTableFooterDelRq("DataExt")
                                                gResponse = gXmlBuilder.NewSendRequest
                                                GetAttributesFromDelRs("DataExt")

                                                If gStatusSeverity = "Error" Then
                                                    NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & invoiceLine.TxnLineID & " Value: " & customField, gIDKEYUpdating, Nothing)
                                                    glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". TxnLineID: " & invoiceLine.TxnLineID & ". Custom Field: " & customField, gMyName, False)
                                                End If

                                                GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempID, gXmlBuilder.GetXmlRequest))
                                                GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempID, gResponse & gResponseQBError))

                                                ' The delete has already applied the "Null" value,
                                                ' so no second request is built for it.
                                                If customField = "Null" Then
                                                    Continue For
                                                End If
                                            End If
                                        End If

                                        ' Reached by new lines with a real value and by changed
                                        ' fields on existing lines. It sends a delete or modify
                                        ' with the line's TxnLineID, mirroring the header pass.
                                        If customField = "Null" Then
                                            BuildXmlTableHeaderDelRq("DataExt", customFieldsCounter2)
                                        Else
                                            BuildXmlTableHeaderModRq("DataExt", customFieldsCounter2)
                                        End If

                                        If Not BuildDataExtMod(customField, customFieldsCounter2, "", "", "", TableNameQB, tempID, invoiceLine.TxnLineID) Then Continue For

                                        If customField = "Null" Then
                                            BuildXmlTableFooterDelRq("DataExt")
                                        Else
                                            BuildXmlTableFooterModRq("DataExt")
                                        End If

                                        gResponse = gXmlBuilder.NewSendRequest
                                        If customField = "Null" Then
                                            GetAttributesFromDelRs("DataExt")
                                        Else
                                            GetAttributesFromModRs("DataExt")
                                        End If

                                        If gStatusSeverity = "Error" Then
                                            NewError(TableNameQB, "ModRecords Line Custom Field", gStatusMessage & ". TxnLineID: " & invoiceLine.TxnLineID & " Value: " & customField, gIDKEYUpdating, Nothing)
                                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". TxnLineID: " & invoiceLine.TxnLineID & ". Custom Field: " & customField, gMyName, False)
                                        End If

                                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(tempID, gXmlBuilder.GetXmlRequest))
                                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(tempID, gResponse & gResponseQBError))
                                    Catch ex As Exception
                                        NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                                        glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & ex.Message & ". TxnLineID: " & invoiceLine.TxnLineID & ". Custom Field: " & customField, gMyName, False)
                                        ' Same realignment as in the header pass: the next field
                                        ' resumes one position past this field's start.
                                        customFieldsCounter2 = lineFieldStart + 1
                                    End Try
                                Next
                            Next
                        End If

                        ' Set once the line pass completes, even if individual custom field
                        ' requests failed; those failures appear only through NewError and the
                        ' log.
                        _tempInvoice.Operation = "Updated"
                    Else
                        ' Reached when the re-query after a successful modify fails, so the
                        ' invoice itself may already have changed in QuickBooks.
                        _tempInvoice.Operation = "Error"
                        NewError(TableNameQB, "UpdateRecords", gStatusMessage, _tempInvoice.TxnID, errorList)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                Else
                    ' Reached when the modify response carries an error or is empty.
                    _tempInvoice.Operation = "Error"
                    NewError(TableNameQB, "UpdateRecords", gStatusMessage, _tempInvoice.TxnID, errorList)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Reached when the pre-send check returned a message; that message, not a
                ' QuickBooks status, is recorded.
                _tempInvoice.Operation = "Error"
                NewError(TableNameQB, "UpdateRecords", errorString, _tempInvoice.TxnID, errorList)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Any unexpected exception, including First on an empty query result, marks the
            ' invoice as an error without raising a status event.
            _tempInvoice.Operation = "Error"
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempInvoice.TxnID, errorList)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the custom fields in QuickBooks.
    ''' </summary>
    ''' <param name="_sendInvoice">The Invoice class containing the custom fields prior to modification in QuickBooks.</param>
    ''' <param name="_sentInvoice">The Invoice class containing the recently modified custom fields.</param>
    ''' <returns>Returns true if successful false if not</returns>
    Private Function AddCustomFields(_sendInvoice As Invoice, _sentInvoice As Invoice) As Boolean
        ' A 1-based field position, advanced before each build so every entry in gCustomFieldList
        ' keeps its own slot even when its request is skipped.
        Dim customFields As Integer = 0

        Try

            ' Builds from the pre-modification invoice's fields, while the TxnID used below comes
            ' from the invoice that QuickBooks returned.
            CustomFieldsListMaker(_sendInvoice.CustomField1, _sendInvoice.CustomField2, _sendInvoice.CustomField3, _sendInvoice.CustomField4, _sendInvoice.CustomField5,
                                        _sendInvoice.CustomField6, _sendInvoice.CustomField7, _sendInvoice.CustomField8, _sendInvoice.CustomField9, _sendInvoice.CustomField10,
                                        _sendInvoice.CustomField11, _sendInvoice.CustomField12, _sendInvoice.CustomField13, _sendInvoice.CustomField14, _sendInvoice.CustomField15)

                customFields = 0
                For Each customField In gCustomFieldList
                    Try
                        customFields += 1

                        BuildXmlTableHeaderModRq("DataExt", customFields)

                        ' Wrapped with the ModRq header and footer builders; if BuildDataExtAdd
                        ' returns False, this field is skipped without sending.
                        If Not BuildDataExtAdd(customField, customFields, "", "", "", TableNameQB, _sentInvoice.TxnID, "") Then Continue For
                        BuildXmlTableFooterModRq("DataExt")
                        gResponse = gXmlBuilder.NewSendRequest

                        GetAttributesFromModRs("DataExt")
                        ' Per-field QuickBooks errors and exceptions are logged and the loop
                        ' continues; unlike UpdateRecords, no request or response XML is stored.
                        If gStatusSeverity = "Error" Then
                            NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                        End If

                    Catch ex As Exception
                        NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & ex.Message & ". Custom Field: " & customField, gMyName, False)
                    End Try
                Next

            ' True only means the loop ran; individual field failures do not change the result.
            Return True

        Catch ex As Exception
            ' False is returned only when an exception escapes the per-field handling, such as a
            ' failure inside CustomFieldsListMaker.
            NewError(TableNameQB, "AddCustomFields", ex.Message, _sendInvoice.TxnID, errorList)
            Return False
        End Try

    End Function

#End Region

#Region "Get Methods"

    ''' <summary>
    ''' Initiates the GetRecordAndDataStart and walks the request.
    ''' This will only return the the amount of records specified on the parameter since
    ''' the use of the requestID starts an iterator within QuickBooks. To specify the amount
    ''' requested use the MaxReturned parameter.
    ''' </summary>
    ''' <param name="MaxReturnedPerRequest">This is the amount of records returned before the rest of the iterator data in QuickBooks.</param>
    ''' <param name="errorMsg">This is set to an error message if unsuccessful.</param>
    ''' <param name="TotalRecordNumber">
    '''  This is only returned at the beginning.
    '''  This is the total of all the returned records combined by the iterator.
    ''' </param>
    ''' <param name="ReturnedRecordNumber">This is the total of all the returned records.</param>
    ''' <param name="RemainingRecordNumber">This is the total of all the remaining records held by the iterator.</param>
    ''' <returns>Returns a Queue of type Invoice. Containing all the records retrieved.</returns>
    Public Function StartRecordAndDataBlock(MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Invoice)

        ' Every failure path returns an empty queue rather than Nothing, so callers can always
        ' enumerate the result.
        Try
            ' QuickBooks isn't open. Stop here.
            If (gConnected = False) Then
                ' Without a connection, errorMsg is set and the ErrorEvent fires before any shared
                ' query state is touched.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New Queue(Of Invoice)
            End If

            ' Used to keep track of each return data block
            Dim invoiceBlockList As New List(Of Invoice)
            ' Records are queued in the order WalkInvoiceQueryRs produced them, so callers dequeue
            ' in response order.
            Dim invoiceQueue = New Queue(Of Invoice)

            ' The per-request limit is stored on the shared gTask before the iterator is started.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Check for Cancel Request
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Invoice)
            End If

            ' Begin data retrieval
            GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, True, "")
            ' The total is the records returned in this block plus those the iterator still holds.
            ' For example, gRetCount "100" and gIteratorRemainingCount "250" give a total of 350,
            ' 100 returned and 250 remaining. An empty or non-numeric count makes Integer.Parse
            ' throw, which is handled by the Catch below.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount keeps this block's size on the instance, separately from the ByRef
            ' output.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            ' Check for Cancel Request
            If gCancel Then
                ' A second cancel check after the start call discards the block already fetched,
                ' though the ByRef counts have already been set.
                RaiseEvent CancelEvent()
                Return New Queue(Of Invoice)
            End If

            ' Process the records returned for this data block request
            WalkInvoiceQueryRs(invoiceBlockList, gResponse, False, False)

            'Move data from the block list into the queue.
            For Each invoiceRcd In invoiceBlockList
                invoiceQueue.Enqueue(invoiceRcd)
            Next

            Return invoiceQueue

        Catch ex As Exception
            ' The message is both returned through errorMsg and raised through ErrorEvent, so
            ' callers can handle it either way.
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Invoice)
        End Try

    End Function

#End Region

End Class
