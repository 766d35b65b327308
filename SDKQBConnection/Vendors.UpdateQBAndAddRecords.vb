Option Strict Off
Option Explicit On

Imports Enumerations

Partial Public Class Vendors

    ''' <summary>
    ''' Returns True once every vendor has been attempted, even if some failed. Those failures are
    ''' reported through NewError. Returns False on cancel or on an exception outside the per-vendor
    ''' loop.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        ' One request ID per vendor, starting at 1. It is passed to the add and mod request
        ' headers.
        Dim pRecordIDCount As Integer
        Try
            'Writing to log da inicialização do update
            glog.LogEntry(gInfo, "Updating to QuickBooks. " + TableNameQB + " table.", gMyName, False)
            'Raise the status event to the client
            RaiseEvent StatusEvent("Updating to QuickBooks. " + TableNameQB + " table.")
            'Set record sent - global variable in order to count
            gRecordSent = 0
            'Set the initial ID for transactions
            pRecordIDCount = 1
            'Instantiate the response xml list
            gResponseXmlList = New List(Of Tuple(Of String, String))
            ' Both lists are recreated on each run and filled in step, one entry per request,
            ' keyed by ListID.
            gRequestXmlList = New List(Of Tuple(Of String, String))
            'Instantiate the VendorListToUpd list in order to be filled with datareader items
            vendorListToUpd = New List(Of Vendor)
            'Get the datareader from database (Modification)
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            'If exists any record in the database
            If dataReaderObject IsNot Nothing Then
                'Walk through datareader in order to convert to the new collection (data from the database).
                'Modification
                While dataReaderObject.Read
                    'Create a temporary vendor object
                    Dim tempVendor As New Vendor
                    'Get the reader values and insert them into the created object
                    tempVendor.SetDataFromDB(dataReaderObject)
                    'Add values to Vendor list
                    vendorListToUpd.Add(tempVendor)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
            End If
            'Get the datareader from database (Addition)
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            'If exists any record in the database
            If dataReaderObject IsNot Nothing Then
                'Walk through datareader in order to convert to the new collection (data from the database).
                'Addition
                While dataReaderObject.Read
                    'Create a temporary vendor object
                    Dim tempVendor As New Vendor
                    'Get the reader values and insert them into the created object
                    tempVendor.SetDataFromDB(dataReaderObject)
                    'Add values to Vendor list
                    vendorListToUpd.Add(tempVendor)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
            End If
            'Get the datareader from database (Deletion)
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            'If exists any record in the database
            If dataReaderObject IsNot Nothing Then
                'Walk through datareader in order to convert to the new collection (data from the database).
                'Deletion
                While dataReaderObject.Read
                    'Create a temporary vendor object
                    Dim tempVendor As New Vendor
                    'Get the reader values and insert them into the created object
                    tempVendor.SetDataFromDB(dataReaderObject)
                    'Add values to Vendor list
                    vendorListToUpd.Add(tempVendor)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
            End If
            'check if task was canceled
            If gCancel Then
                ' No request has reached QuickBooks yet at this point.
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Children are loaded for deletions too, because DeleteRecords and AddRecords find the
            ' nested additionalcontactret rows only through contactsRetList.
            For Each tempVendor In vendorListToUpd
                'Get associated records from database
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", tempVendor.ListID)
                'Walk through datareader in order to convert to the new collection (data from the database).
                While dataReaderObject.Read
                    'Create a temporary object
                    Dim tempChild As New AdditionalContact
                    'Get the reader values and insert them into the created object
                    tempChild.SetDataFromDB(dataReaderObject)
                    'Add values to the list
                    tempVendor.additionalContactList.Add(tempChild)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
                'Get associated records from database
                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", tempVendor.ListID)
                'Walk through datareader in order to convert to the new collection (data from the database).
                While dataReaderObject.Read
                    'Create a temporary object
                    Dim tempChild As New AdditionalNotesRet
                    'Get the reader values and insert them into the created object
                    tempChild.SetDataFromDB(dataReaderObject)
                    'Add values to the list
                    tempVendor.AdditionalNotesRetList.Add(tempChild)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
                'Get associated records from database
                dataReaderObject = GetDataRecordsByTableChildName("contactsret", tempVendor.ListID)
                'Walk through datareader in order to convert to the new collection (data from the database).
                While dataReaderObject.Read
                    'Create a temporary object
                    Dim tempChild As New ContactsRet
                    'Get the reader values and insert them into the created object
                    tempChild.SetDataFromDB(dataReaderObject)
                    'Add values to the list
                    tempVendor.contactsRetList.Add(tempChild)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
                'Get associated records from database
                For Each tempChild In tempVendor.contactsRetList
                    'Get regional table data from database
                    dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", tempChild.ListID)
                    'Passes all records to object collection
                    While dataReaderObject.Read
                        'Create a temporary object
                        Dim tempRegionalChild As New AdditionalContact
                        'Populate values to temporary variable
                        tempRegionalChild.SetDataFromDB(dataReaderObject)
                        'Add the object to the list
                        tempChild.additionalContactList.Add(tempRegionalChild)
                    End While
                    'Close the dataReader object
                    dataReaderObject.Close()
                Next

                'Get associated records from database
                dataReaderObject = GetDataRecordsByTableChildName("prefillaccountret", tempVendor.ListID)
                'Walk through datareader in order to convert to the new collection (data from the database).
                While dataReaderObject.Read
                    'Create a temporary object
                    Dim tempChild As New PrefillAccountRet
                    'Get the reader values and insert them into the created object
                    tempChild.SetDataFromDB(dataReaderObject)
                    'Add values to the list
                    tempVendor.prefillAccountRetList.Add(tempChild)
                End While
                'Close the dataReader object
                dataReaderObject.Close()
                'check if task was canceled
                If gCancel Then
                    ' This check also runs between vendors while their children are loading, so a
                    ' cancel here sends nothing.
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'Get record count to global variable
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            ' These totals come from the entry for gCurrentTableNameDB. They are the second
            ' argument of RecordEvent for each kind of operation.
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            'Walk through records to be updated - Modification/Deletion/Addition
            For Each tempVendor In vendorListToUpd
                ' The per-vendor Try records a failing vendor through NewError and moves on, so
                ' one bad record does not end the run.
                Try
                    'Set gIDKEYUpdating - NewError
                    gIDKEYUpdating = tempVendor.ListID
                    'Populate userdata variable
                    gUserData = tempVendor.UserData
                    'If operation is deletion
                    If tempVendor.Operation = "delete" Then
                        'Delete record
                        DeleteRecords(tempVendor)
                    End If
                    'If operation is insertion
                    If tempVendor.Operation = "add" Then
                        'Add record
                        AddRecords(tempVendor, pRecordIDCount)
                    End If
                    'If operation is modification
                    If tempVendor.Operation = "update" Then
                        'Modify record
                        ModRecords(tempVendor, pRecordIDCount)
                    End If
                    'increase the tRecordIDCount
                    pRecordIDCount += 1
                Catch ex As Exception
                    'increase the tRecordIDCount
                    pRecordIDCount += 1
                    'Writing to log error message
                    glog.LogEntry(gError, "Error Updating QuickBooks " + TableNameQB + " table. ListID:" + tempVendor.ListID + ". " + ex.Message, gMyName, False)
                    'Call error function
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    'Go to the next record in the list (Modification)
                    Continue For
                End Try
                'discover if raised a cancel
                If gCancel Then
                    ' Cancel is checked only after a vendor's work has finished, so a vendor is
                    ' never left half sent. Returning here skips TraceUpdateSave, so a cancelled
                    ' run does not record the save.
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            'Set UpdateSave
            TraceUpdateSave(TableNameQB)
            'Return true to finish the modification
            Return True
        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            'Writing to log error message
            glog.LogEntry(gError, "Error Updating QuickBooks " + TableNameQB + " table. " + ex.Message, gMyName, False)
            'Call error function
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            'Return false if fail to update all Vendor records
            Return False
        End Try
    End Function

#Region "Record Deletion routines"

    ''' <summary>
    ''' Deletes a vendor in QuickBooks. If the database is refreshed, it then removes the vendor row
    ''' and every child row. Nested contact rows are removed before the contact rows, and the vendor
    ''' row is removed last.
    ''' </summary>
    Private Sub DeleteRecords(_tempVendor As Vendor)
        ' Errors here are recorded but not rethrown, so UpdateQB carries on with the next vendor.
        Try
            'Raise the status event to the client
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'Check if task was canceled
            If gCancel Then
                ' Exiting here ends only this vendor. The loop in UpdateQB sees the same flag
                ' right after, raises CancelEvent again and stops.
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Send request to quickbooks
            DeleteListRecordFromQB(_tempVendor.ListID, TableNameQB)
            'Get data from quickbooks
            gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
            ' Request and response are stored whether or not the delete succeeded. Any QuickBooks
            ' error text is appended to the response.
            gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, gResponse + gResponseQBError))

            ' A status code of "0" is the only outcome treated as a successful delete. Anything
            ' else leaves the database rows in place.
            If gStatusCode = "0" Then
                'increment gRecordDeleted - progressbar
                gRecordDeleted += 1
                'raise the record event
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                'Writing to log info message
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " + _tempVendor.ListID, gMyName, False)
                'Refresh table into the database
                If gRefreshDatabase Then
                    'Delete Child Records from database
                    DeleteChildRecordFromDB("additionalcontactret", _tempVendor.ListID)
                    'Delete Child Records from database
                    DeleteChildRecordFromDB("prefillaccountret", _tempVendor.ListID)
                    'delete regional subtable data
                    For Each tempChild In _tempVendor.contactsRetList
                        'delete regional subtable data first
                        DeleteChildRecordFromDB("additionalcontactret", tempChild.ListID)
                    Next
                    'Delete Child Records from database
                    DeleteChildRecordFromDB("contactsret", _tempVendor.ListID)
                    'Delete Child Records from database
                    DeleteChildRecordFromDB("additionalnotesret", _tempVendor.ListID)
                    'Delete record from database
                    DeleteListRecordFromDB(TableNameDB, _tempVendor.ListID, False)
                    'Writing to log info message
                    glog.LogEntry(gInfo, "Record deleted on the database: " + _tempVendor.ListID, gMyName, False)
                    'send the event of starting to update
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    'Writing to log info message
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                'Call error function
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                'Writing to log error message
                glog.LogEntry(gError, "Error deleting record. Table: Vendor. Record: " + _tempVendor.ListID + ". " + gStatusMessage, gMyName, False)
                'set the operation field to O
                SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                'send the event of starting to update
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            'Writing to log error message
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Vendor table. ListID:" + _tempVendor.ListID + ". " + ex.Message, gMyName, False)
            'Call error function
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
#End Region

#Region "Records Addition routines"

    ''' <summary>
    ''' Adds a vendor in QuickBooks and sends its custom fields as DataExt mods against the new
    ''' ListID. If the database is refreshed, it replaces the local rows with the vendor as
    ''' QuickBooks now returns it. _requestID is used only for the add request.
    ''' </summary>
    Private Sub AddRecords(_tempVendor As Vendor, _requestID As Integer)
        ' An exception here, including an empty parse result from the reply, is recorded for this
        ' vendor only.
        Try
            'Raise the status event to the client
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'Check if task was canceled
            If gCancel Then
                ' Exiting here ends only this vendor. UpdateQB raises CancelEvent again when it
                ' checks the flag after this call.
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Declaring auxiliary variables
            Dim tempListID As String = ""
            ' CheckBeforeSend_AddRq returns an empty string when the vendor can be sent. Otherwise
            ' the text it returns is the error message.
            Dim tempString As String = ""

            'Check addresses fields checking for code update, empty and null values
            tempString = _tempVendor.CheckBeforeSend_AddRq()
            'send add request only if it's empty (meaning everything was ok)
            If tempString = "" Then
                'Build the header of the request
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'Build the content for the request
                If _tempVendor.BuildXml_AddRq() = "" Then
                    'Build the footer of the request
                    BuildXmlTableFooterAddRq(TableNameQB)
                    'Send the request and get the response from QuickBooks
                    gResponse = gXmlBuilder.NewSendRequest()
                    'Get the status code, info and the severity
                    GetAttributesFromAddRs(TableNameQB)
                    'get the resuslt considering in the response message an error
                    If gResponseQBError <> "" Then
                        'get the error message
                        gOperationResult = gResponseQBError
                    Else
                        'Get the operation result to update database
                        gOperationResult = gStatusSeverity
                    End If
                    'Add request and response to the list
                    gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest()))
                    ' The add counts as successful only when severity is not "Error" and a
                    ' response came back. An empty response is treated as a failure.
                    gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, gResponse + gResponseQBError))
                    'Verify if the record was added
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        'increment gRecordAdded - progressbar
                        gRecordAdded += 1
                        'raise the record event
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                        'Instantiate the populateList object
                        vendorList = New List(Of Vendor)
                        'Populate newly added record
                        WalkVendorQueryRs(vendorList, gResponse, True, False)
                        'get the ListID
                        tempListID = vendorList.First().ListID
                        'need to iterate the customfields here
                        'forms a list of the custom fields existing in the object
                        CustomFieldsListMaker(_tempVendor.CustomField1,
                                              _tempVendor.CustomField2,
                                              _tempVendor.CustomField3,
                                              _tempVendor.CustomField4,
                                              _tempVendor.CustomField5,
                                              _tempVendor.CustomField6,
                                              _tempVendor.CustomField7,
                                              _tempVendor.CustomField8,
                                              _tempVendor.CustomField9,
                                              _tempVendor.CustomField10,
                                              _tempVendor.CustomField11,
                                              _tempVendor.CustomField12,
                                              _tempVendor.CustomField13,
                                              _tempVendor.CustomField14,
                                              _tempVendor.CustomField15)
                        ' X is the request ID for each DataExt mod and starts at 0 for every
                        ' vendor. It advances after a send or an exception, but not when
                        ' BuildDataExtMod returns False.
                        Dim X As Integer
                        X = 0
                        'walking through the list
                        For Each CustomField As String In gCustomFieldList
                            ' Each custom field has its own Try, so one failing field neither
                            ' stops the remaining fields nor skips the database refresh below.
                            Try
                                'Build the header of the request
                                BuildXmlTableHeaderModRq("DataExt", X)

                                'Build the content for the request
                                If BuildDataExtMod(CustomField, TableNameQB, tempListID, "", "", "", "", "") Then
                                    'Build the footer of the request
                                    BuildXmlTableFooterModRq("DataExt")
                                    'Send the request and get the response from QuickBooks
                                    gResponse = gXmlBuilder.NewSendRequest()
                                    'Get the status code, info and the severity
                                    GetAttributesFromModRs("DataExt")
                                    'error message when severity is Error
                                    If gStatusSeverity = "Error" Then
                                        'Call error function
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & CustomField, gIDKEYUpdating, Nothing)
                                        'Writing to log error message
                                        glog.LogEntry(gError, "Error modifying record. Table: " + TableNameQB + ". " + gStatusMessage & ". Custom Field: " & CustomField, gMyName, False)
                                    End If
                                    'Add request and response to the list
                                    gRequestXmlList.Add(Tuple.Create(tempListID, gXmlBuilder.GetXmlRequest()))
                                    ' Entries are keyed by the new ListID, while the add request
                                    ' above was keyed by the local one.
                                    gResponseXmlList.Add(Tuple.Create(tempListID, gResponse + gResponseQBError))
                                    'increase X
                                    X += 1
                                End If
                            Catch ex As Exception
                                'Call error function
                                NewError(TableNameQB, "AddRecords", ex.Message & ". Custom Field: " & CustomField, gIDKEYUpdating, Nothing)
                                'Writing to log error message
                                glog.LogEntry(gError, "Error modifying record. Table: " + TableNameQB + ". " + ex.Message & ". Custom Field: " & CustomField, gMyName, False)
                                'increase X
                                X += 1
                            End Try
                        Next
                        'Refresh into the database
                        If gRefreshDatabase Then
                            ' The vendor is queried again after the custom fields are sent, so the
                            ' rows written back include the custom field values. This overwrites
                            ' gResponse from the add.
                            SendRequestToQB_ListID(TableNameQB, qbTableName.Vendor, tempListID)
                            'Get the status code, info and the severity
                            GetAttributes(TableNameQB)
                            'CheckError - Verify if result is ok
                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                'Instantiate the populateList object
                                vendorList = New List(Of Vendor)
                                'Populate newly added record
                                WalkVendorQueryRs(vendorList, gResponse, False, False)
                                'populated the userData
                                vendorList.First.UserData = gUserData
                                'Delete Child Records from database
                                DeleteChildRecordFromDB("additionalcontactret", _tempVendor.ListID)
                                'Delete Child Records from database
                                DeleteChildRecordFromDB("prefillaccountret", _tempVendor.ListID)
                                'delete regional subtable data
                                For Each tempChild In _tempVendor.contactsRetList
                                    'delete regional subtable data first
                                    DeleteChildRecordFromDB("additionalcontactret", tempChild.ListID)
                                Next
                                'Delete Child Records from database
                                DeleteChildRecordFromDB("contactsret", _tempVendor.ListID)
                                'Delete Child Records from database
                                DeleteChildRecordFromDB("additionalnotesret", _tempVendor.ListID)
                                'Delete record from database
                                DeleteListRecordFromDB(TableNameDB, _tempVendor.ListID, False)
                                'send the event of starting to update
                                RaiseEvent StatusEvent("Record deleted on the database...")
                                'Send response of query to database
                                SendResponseToDatabase(vendorList)
                                'Set gOperation - If added so, update the database returned id_key to avoid a new record to quickbooks
                                gOperationResult = "Added"
                                ' Both SetOperationFieldListID calls on a successful add use the
                                ' ListID QuickBooks assigned, not the local one whose rows were
                                ' deleted above. SendResponseToDatabase has just written the rows
                                ' under that new ListID.
                                SetOperationFieldListID(TableNameDB, vendorList.First.ListID)
                                'send the event of starting to update
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                'testing the message of object not found in quickbooks
                                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                    'Writing to log error message
                                    glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                                End If
                                'Writing to log error message
                                glog.LogEntry(gError, "Error Populating  Vendor  " + " Table. " + gStatusMessage, gMyName, False)
                                'Call error function
                                NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                                ' The vendor is in QuickBooks now; the row kept under the local ListID is
                                ' marked so that it is not added again.
                                SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                            End If
                        Else
                            'Writing to log info message
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                    Else
                        'Call error function
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        'Writing to log error message
                        glog.LogEntry(gError, "Error adding record. Table: Vendor. " + gStatusMessage, gMyName, False)
                        'set the operation field to O
                        SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                        'send the event of starting to update
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                'Add request and response to the list
                gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, ""))
                ' Nothing was sent to QuickBooks for this vendor, so the response entry holds the
                ' validation message instead.
                gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, tempString))
                'Writing to log error message
                glog.LogEntry(gError, "Vendor table. ListID: " + _tempVendor.ListID + ". Error . " + tempString, gMyName, False)
                'Call error function
                NewError(TableNameQB, "AddRecords", tempString, gIDKEYUpdating, Nothing)
                'send the event of starting to update
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            'Writing to log error message
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Vendor table. ListID:" + _tempVendor.ListID + ". " + ex.Message, gMyName, False)
            'Call error function
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub
#End Region

End Class
