Imports Enumerations

Partial Public Class Customers
#Region "Public Variables"
#End Region
#Region "Events"
    'Events for the main form
    'Status Update
    'Record Number
    'Cancel 
#End Region
    ''' <summary>
    ''' Deletes one customer in QuickBooks by ListID and, when the refresh flag is set, removes its
    ''' database rows. Exceptions are logged and recorded but not rethrown, so the caller carries on
    ''' with the next record.
    ''' </summary>
    Private Sub DeleteRecords(_tempCustomer As Customer)
        Try
            ' The cancel check comes before any request, so a cancelled record is neither sent nor
            ' counted.
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'Check for cancel button press
            '----------------------------------------------------------------------------------------------------------------
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Call DeleteListRecordFromQB(_tempCustomer.ListID, TableNameQB)
            'Add Xml Log
            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gResponse + gResponseQBError))

            ' The delete counts as successful only on status code "0", compared as text. Any other
            ' code takes the error branch and leaves the database copy in place.
            If gStatusCode = "0" Then
                GlobalVariable.gRecordDeleted += 1
                ' Progress is reported as (records done, records expected) for deletes.
                RaiseEvent RecordEvent(GlobalVariable.gRecordDeleted, GlobalVariable.gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCustomer.ListID, gMyName, False)
                'Delete existing record
                'Check if higher functions checked the refresh checkbox
                If GlobalVariable.gRefreshDatabase = True Then

                    ' Every child table keyed by the ListID is cleared before the customer row
                    ' itself goes at the end.
                    Call DeleteChildRecordFromDB("additionalcontactret", _tempCustomer.ListID)

                    ' Additional contacts are stored under the ListID that owns them, either the
                    ' customer or one of its contacts, so each contact's ListID is cleared
                    ' separately. Only contacts present in the in-memory contactsRetList are
                    ' covered.
                    For Each item In _tempCustomer.contactsRetList
                        Call DeleteChildRecordFromDB("additionalcontactret", item.ListID)
                    Next

                    Call DeleteChildRecordFromDB("contactsret", _tempCustomer.ListID)
                    Call DeleteChildRecordFromDB("additionalnotesret", _tempCustomer.ListID)
                    Call DeleteChildRecordFromDB("shiptoaddressret", _tempCustomer.ListID)

                    Call DeleteListRecordFromDB(TableNameDB, _tempCustomer.ListID, False)
                    'Write to logfile
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCustomer.ListID, gMyName, False)

                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Add error
                Call NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)


                'Write to logfile
                glog.LogEntry(gError, "Error deleting record. Table: Customer. Record: " & _tempCustomer.ListID & ". " & gStatusMessage, gMyName, False)
                'Set record as INVALID because the Quickbooks update failed
                SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Customer table. ListID:" & _tempCustomer.ListID & ". " & ex.Message, gMyName, False)

            Call NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one customer to QuickBooks, then pushes its custom fields. When the refresh flag is
    ''' set, it replaces the database copy with what QuickBooks returns. _requestID goes into the
    ''' add request header only. Exceptions are logged and recorded, not rethrown.
    ''' </summary>
    Private Sub AddRecords(_tempCustomer As Customer, _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'Check for cancel button press
            '----------------------------------------------------------------------------------------------------------------
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _tmpMessage As String = ""
            Dim _tempListID As String = ""

            ' An empty string means the record passed validation. Any other text is the reason:
            ' nothing is sent, and the text is logged and recorded as an error.
            _tmpMessage = _tempCustomer.CheckBeforeSend_AddRq()
            'check if the class record is valid to be added
            '----------------------------------------------------------------------------------------------------------------
            If _tmpMessage = "" Then


                'BuildXml------------------------------------------------------------------------------------------------------
                'Create the xml request header including the requestID
                Call BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' A non-empty result ends the add before anything is sent, with no log entry or
                ' error record.
                If _tempCustomer.BuildXml_AddRq() <> "" Then
                    Exit Sub
                End If
                'Create the xml request footer
                Call BuildXmlTableFooterAddRq(TableNameQB)

                'Pass the request to QB and then parse the response
                '----------------------------------------------------------------------------------------------------------------
                'Sending the request and receiving the response from Quickbooks, both in Xml format
                gResponse = gXmlBuilder.NewSendRequest
                'Checking the response from quickbooks and saving the status message and status severity
                Call GetAttributesFromAddRs(TableNameQB)
                ' A QuickBooks error text takes precedence over the status severity as the
                ' operation result.
                If gResponseQBError <> "" Then
                    'Operation Result QB_Error or Status Severity
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Add Xml Log
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gResponse + gResponseQBError))

                'Check the response from QuickBooks
                '----------------------------------------------------------------------------------------------------------------
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' Success needs a severity other than "Error" and a non-empty response, so a
                    ' warning severity counts as success.
                    GlobalVariable.gRecordAdded += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordAdded, GlobalVariable.gRecordAddCount)
                    'Save the Response fields into the class record
                    customerList = New List(Of Customer)
                    Call WalkCustomerQueryRs(customerList, gResponse, True, False)
                    ' From here on the ListID in the add response is used, not the database ListID
                    ' of _tempCustomer. The custom fields and the refresh query both address the
                    ' customer by it. If the response yields no customer, First throws and the
                    ' outer Catch logs it, so custom fields and refresh are skipped.
                    _tempListID = customerList.First.ListID


                    'Update Add= Custom Field, we request a Modify command
                    '----------------------------------------------------------------------------------------------------------------
                    Call CustomFieldsListMaker(_tempCustomer.CustomField1, _tempCustomer.CustomField2, _tempCustomer.CustomField3, _tempCustomer.CustomField4, _tempCustomer.CustomField5, _tempCustomer.CustomField6, _tempCustomer.CustomField7, _tempCustomer.CustomField8, _tempCustomer.CustomField9, _tempCustomer.CustomField10, _tempCustomer.CustomField11, _tempCustomer.CustomField12, _tempCustomer.CustomField13, _tempCustomer.CustomField14, _tempCustomer.CustomField15)

                    ' DataExt requests get their own request IDs, counting from 0 for each
                    ' customer and independent of _requestID. A field skipped by Continue For does
                    ' not advance the counter, so the next field reuses its ID.
                    Dim _requestIDXml = 0
                    ' gCustomFieldList is shared state filled by CustomFieldsListMaker just above.
                    ' Each field goes out as its own DataExt modify. The per-field Try lets one
                    ' failing field be logged and recorded without stopping the remaining fields
                    ' or the refresh.
                    For Each _customField In gCustomFieldList
                        Try


                            'BuildXml------------------------------------------------------------------------------------------------------
                            'Create the xml request header including the requestID
                            Call BuildXmlTableHeaderModRq("DataExt", _requestIDXml)

                            ' A False result skips the field with no request sent and no
                            ' request/response pair logged.
                            If BuildDataExtMod(_customField, TableNameQB, _tempListID, "", "", "", "", "") = False Then
                                Continue For
                            End If
                            'Create the xml request footer
                            Call BuildXmlTableFooterModRq("DataExt")

                            'Pass the request to QB and then parse the response
                            '----------------------------------------------------------------------------------------------------------------
                            'Sending the request and receiving the response from Quickbooks, both in Xml format
                            gResponse = gXmlBuilder.NewSendRequest
                            'Checking the response from quickbooks and saving the status message and status severity
                            Call GetAttributesFromModRs("DataExt")
                            'Add error
                            If gStatusSeverity = "Error" Then

                                Call NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _customField, gIDKEYUpdating, Nothing)
                                'Write to logfile
                                glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & _customField, gMyName, False)
                            End If


                            'Add Xml Log
                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gXmlBuilder.GetXmlRequest))
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gResponse + gResponseQBError))
                            'increment counter
                            _requestIDXml += 1
                        Catch ex As Exception
                            'Add error
                            Call NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & _customField, gIDKEYUpdating, Nothing)

                            'Write to logfile
                            glog.LogEntry(gError, "Error modifying record. Table: Customer. " & ex.Message & ". Custom Field: " & _customField, gMyName, False)
                            ' The ID advances even after an exception, so the next field gets a
                            ' new one.
                            _requestIDXml += 1
                        End Try

                    Next
                    '----------------------------------------------------------------------------------------------------------------
                    If GlobalVariable.gRefreshDatabase = True Then
                        ' The custom field loop has overwritten gResponse, so the customer is
                        ' queried again by its new ListID before anything is written to the
                        ' database. In the add path this query is sent only when the refresh flag
                        ' is set.
                        Call SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, _tempListID)

                        'Check the response from QuickBooks
                        '----------------------------------------------------------------------------------------------------------------
                        'The the response coming from Quickbooks is checked.
                        Call GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then

                            'Save the Response fields into the class record
                            customerList = New List(Of Customer)

                            Call WalkCustomerQueryRs(customerList, gResponse, False, False)
                            ' The refreshed record is written with gUserData as its UserData.
                            customerList.First.UserData = gUserData
                            'delete existing record from the database
                            Call DeleteChildRecordFromDB("additionalcontactret", _tempCustomer.ListID)

                            ' Same rule as in DeleteRecords: each contact's additional contacts are
                            ' cleared under that contact's ListID.
                            For Each item In _tempCustomer.contactsRetList
                                Call DeleteChildRecordFromDB("additionalcontactret", item.ListID)
                            Next

                            Call DeleteChildRecordFromDB("contactsret", _tempCustomer.ListID)
                            Call DeleteChildRecordFromDB("additionalnotesret", _tempCustomer.ListID)
                            Call DeleteChildRecordFromDB("shiptoaddressret", _tempCustomer.ListID)

                            ' The database rows are removed under the database ListID only once the
                            ' refresh has returned the customer, which is then inserted again under
                            ' the ListID QuickBooks returned.
                            Call DeleteListRecordFromDB(TableNameDB, _tempCustomer.ListID, False)
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            'send to database
                            Call SendResponseToDatabase(customerList)
                            ' gOperationResult becomes "Added" only after a successful refresh.
                            ' Otherwise it keeps the severity or QuickBooks error set right after
                            ' the add.
                            gOperationResult = "Added"
                            'Set the UpdateQB ListID and UpdateQBTime fields
                            SetOperationFieldListID(TableNameDB, customerList.First.ListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            ' The warning fires only on an exact match of this message text. The
                            ' error is logged and recorded either way.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            'Write to logfile
                            glog.LogEntry(gError, "Error Populating  Customer   Table. " & gStatusMessage, gMyName, False)
                            'Add error
                            Call NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                            ' The customer is in QuickBooks now; the row kept under the local ListID is
                            ' marked so that it is not added again.
                            SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)
                        End If

                    Else

                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    'Add error
                    Call NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)

                    'Write to logfile
                    glog.LogEntry(gError, "Error adding record. Table: Customer. " & gStatusMessage, gMyName, False)
                    'Set record as INVALID because the Quickbooks update failed
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)

                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                'Add Xml Log
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, ""))
                ' The response entry holds the validation message, since QuickBooks gave no reply
                ' for this record.
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, _tmpMessage))

                'Write to logfile
                glog.LogEntry(gError, "Customer table. ListID: " & _tempCustomer.ListID & ". Error . " & _tmpMessage, gMyName, False)

                'Add error
                Call NewError(TableNameQB, "AddRecords", _tmpMessage, gIDKEYUpdating, Nothing)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Customer table. ListID:" & _tempCustomer.ListID & ". " & ex.Message, gMyName, False)

            Call NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try


    End Sub
    ''' <summary>
    ''' Modifies one customer, retrying on status 3200, then pushes custom fields and re-reads the
    ''' customer. The database is rewritten only when the refresh flag is set. Exceptions are logged
    ''' and recorded, not rethrown.
    ''' </summary>
    Private Sub ModRecords(_tempCustomer As Customer, _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            'Check for cancel button press
            '----------------------------------------------------------------------------------------------------------------
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _tmpMessage As String = ""
            Dim _tempListID As String = ""

            _tmpMessage = _tempCustomer.CheckBeforeSend_ModRq()
            'check if the class record is valid to be added
            '----------------------------------------------------------------------------------------------------------------
            If _tmpMessage = "" Then

                Do
                    'BuildXml------------------------------------------------------------------------------------------------------
                    'Create the xml request header including the requestID
                    Call BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' The request is rebuilt on every pass so it carries the EditSequence set at
                    ' the end of the previous pass, and the same _requestID is reused. A non-empty
                    ' result from BuildXml_ModRq leaves the method with nothing sent, logged or
                    ' recorded as an error.
                    If _tempCustomer.BuildXml_ModRq() <> "" Then
                        Exit Sub
                    End If
                    'Create the xml request footer
                    Call BuildXmlTableFooterModRq(TableNameQB)

                    'Pass the request to QB and then parse the response
                    '----------------------------------------------------------------------------------------------------------------
                    'Sending the request and receiving the response from Quickbooks, both in Xml format
                    gResponse = gXmlBuilder.NewSendRequest
                    'Checking the response from quickbooks and saving the status message and status severity

                    Call GetAttributesFromModRs(TableNameQB)
                    ' Status code 3200 is the only case that repeats the request. It is taken to
                    ' mean the customer changed in QuickBooks after it was read. The loop then
                    ' takes the current EditSequence and sends the modify again. Any other code,
                    ' success or error, leaves the loop.
                    If gStatusCode <> "3200" Then
                        Exit Do
                    End If
                    'get last edit sequence from database
                    Dim _customerList As List(Of Customer) = New List(Of Customer)
                    ' Same flags as the success parse below, applied here to the rejected reply.
                    Call WalkCustomerQueryRs(_customerList, gResponse, False, True)
                    ' The EditSequence comes from the QuickBooks reply to the rejected modify, not
                    ' from the database. If that reply holds no customer, First throws and the
                    ' outer Catch ends the modify.
                    _tempCustomer.EditSequence = _customerList.First.EditSequence
                Loop
                ' Set after the retry loop, so it reflects only the last modify attempt.
                If gResponseQBError <> "" Then
                    'Operation Result QB_Error or Status Severity
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If


                'Add Xml Log
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, gResponse + gResponseQBError))


                'Check the response from QuickBooks
                '----------------------------------------------------------------------------------------------------------------
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    'Save the Response fields into the class record
                    GlobalVariable.gRecordUpdated += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)
                    customerList = New List(Of Customer)

                    Call WalkCustomerQueryRs(customerList, gResponse, False, True)
                    _tempListID = customerList.First.ListID


                    'Update Add= Custom Field, we request a Modify command
                    '----------------------------------------------------------------------------------------------------------------
                    Call CustomFieldsListMaker(_tempCustomer.CustomField1, _tempCustomer.CustomField2, _tempCustomer.CustomField3, _tempCustomer.CustomField4, _tempCustomer.CustomField5, _tempCustomer.CustomField6, _tempCustomer.CustomField7, _tempCustomer.CustomField8, _tempCustomer.CustomField9, _tempCustomer.CustomField10, _tempCustomer.CustomField11, _tempCustomer.CustomField12, _tempCustomer.CustomField13, _tempCustomer.CustomField14, _tempCustomer.CustomField15)

                    ' Same numbering as in AddRecords: IDs start at 0 per customer, and a skipped
                    ' field lets the next one reuse its ID.
                    Dim _requestIDXml = 0
                    For Each _customField In gCustomFieldList
                        Try


                            'BuildXml------------------------------------------------------------------------------------------------------
                            'Create the xml request header including the requestID
                            Call BuildXmlTableHeaderModRq("DataExt", _requestIDXml)
                            If BuildDataExtMod(_customField, TableNameQB, _tempListID, "", "", "", "", "") = False Then
                                Continue For
                            End If
                            'Create the xml request footer
                            Call BuildXmlTableFooterModRq("DataExt")

                            'Pass the request to QB and then parse the response
                            '----------------------------------------------------------------------------------------------------------------
                            'Sending the request and receiving the response from Quickbooks, both in Xml format
                            gResponse = gXmlBuilder.NewSendRequest
                            'Checking the response from quickbooks and saving the status message and status severity
                            Call GetAttributesFromModRs("DataExt")
                            'Add error
                            If gStatusSeverity = "Error" Then
                                Call NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _customField, gIDKEYUpdating, Nothing)

                                'Write to logfile
                                glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage & ". Custom Field: " & _customField, gMyName, False)
                            End If


                            'Add Xml Log
                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gXmlBuilder.GetXmlRequest))
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gResponse + gResponseQBError))
                            'increment counter
                            _requestIDXml += 1
                        Catch ex As Exception

                            'Add error
                            Call NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _customField, gIDKEYUpdating, Nothing)
                            'Write to logfile
                            glog.LogEntry(gError, "Error modifying record. Table: Customer. " & ex.Message & ". Custom Field: " & _customField, gMyName, False)
                            _requestIDXml += 1
                        End Try

                    Next
                    'Request the information for the Refresh
                    '----------------------------------------------------------------------------------------------------------------    
                    Call SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, _tempListID)

                    'Check the response from QuickBooks
                    '----------------------------------------------------------------------------------------------------------------
                    'The the response coming from Quickbooks is checked.
                    Call GetAttributes(TableNameQB)
                    ' Unlike the add path, the refresh query is always sent and gOperationResult
                    ' becomes "Updated" whatever the refresh flag says. The flag only decides
                    ' whether the result is written to the database, and the query's
                    ' request/response pair is logged either way.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"
                        'Check if higher functions checked the refresh checkbox
                        If GlobalVariable.gRefreshDatabase = True Then
                            'Save the Response fields into the class record
                            customerList = New List(Of Customer)

                            ' The refresh parse uses different flags from the parse of the modify
                            ' response above.
                            Call WalkCustomerQueryRs(customerList, gResponse, False, False)
                            customerList.First.UserData = gUserData
                            'send to database
                            Call SendResponseToDatabase(customerList)
                            'Set the UpdateQB ListID and UpdateQBTime fields
                            SetOperationFieldListID(TableNameDB, _tempListID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            'Write to logfile
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                        'Add Xml Log
                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gXmlBuilder.GetXmlRequest))
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempListID, gResponse + gResponseQBError))
                    Else
                        ' Exact text match again, with the same text as the one checked in
                        ' AddRecords. The error is logged and recorded either way.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        'Write to logfile
                        glog.LogEntry(gError, "Error Refreshing database Customer Table. " & gStatusMessage, gMyName, False)
                        'Add error
                        Call NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
                    End If
                Else
                    'Add error
                    Call NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)

                    'Write to logfile
                    glog.LogEntry(gError, "Error modifying record. Table: Customer. " & gStatusMessage, gMyName, False)
                    'Set record as INVALID because the Quickbooks update failed
                    SetOperationFieldListID(TableNameDB, _tempCustomer.ListID)

                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                'Add Xml Log
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, ""))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCustomer.ListID, _tmpMessage))

                'Write to logfile
                glog.LogEntry(gError, "Customer table. ListID: " & _tempCustomer.ListID & ". Error . " & _tmpMessage, gMyName, False)
                'Add error
                Call NewError(TableNameQB, "ModRecords", _tmpMessage, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Customer table. ListID:" & _tempCustomer.ListID & ". " & ex.Message, gMyName, False)

            Call NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes parsed customers with the routine for the configured database type. Any type not
    ''' listed writes nothing and raises no error.
    ''' </summary>
    Private Sub SendResponseToDatabase(_customerList As List(Of Customer))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_customerList)
                ' SQL Server and Azure share one routine.
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_customerList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_customerList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_customerList)
                Case DatabaseType.Oracle
                    OracleServerPopulate(_customerList)

            End Select


        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Customer Response to database. " & ex.Message, gMyName, False)
            ' No ID key is known at this point, so the error record gets an empty one.
            Call NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


End Class
