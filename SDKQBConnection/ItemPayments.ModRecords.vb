' Pushes one edited ItemPayment from the database to QuickBooks. ModRecords validates it, builds
' and sends a modify request, and rebuilds and resends it with a fresh EditSequence whenever
' status 3200 comes back. After a successful modify it sends one DataExt request per custom field,
' re-queries the record by ListID and, if gRefreshDatabase is set, hands the result to
' SendResponseToDatabase, which picks the writer for the configured database type. Every step
' passes results through shared globals: gResponse, the status values set by
' GetAttributesFromModRs and GetAttributes, gOperationResult, and the request and response XML
' lists.
Imports Enumerations
Imports DataProcessingBlocks

Partial Public Class ItemPayments
#Region "Local Public Variables"

#End Region

#Region "Events and Methods"

#Region "Modify Methods"
    '''************************************************************************************
    ''' <Description>
    ''' Sends the modified record values from the database to QuickBooks
    ''' </Description>
    '''************************************************************************************
    Private Sub ModRecords(ByVal _tempItemPayment As ItemPayment, ByVal _requestID As Integer)
        ' Only filled on a 3200 response, so its first record's EditSequence can be copied onto
        ' the outgoing record.
        Dim myItemPayment As List(Of ItemPayment)
        ' Taken from the successful modify response, not from the input; the DataExt requests, the
        ' re-query and the database marker all use it.
        Dim listID As String = ""
        Dim tempResult As String = ""

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked once, before anything is sent; a cancelled run raises
            ' CancelEvent and records nothing.
            If gCancel = True Then
                RaiseEvent CancelEvent()
            Else

                tempResult = ""

                ' An empty string means the record passed validation; any other text is the error
                ' message recorded in the Else branch at the end.
                tempResult = _tempItemPayment.CheckBeforeSend_ModRq()
                If tempResult = "" Then
' Retry target: each pass rebuilds header, body and footer, so the EditSequence copied after a
' 3200 response goes into the new request.
GoBackItemPayment:
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result, already logged and recorded by BuildXml_ModRq, ends the
                    ' method with nothing sent, counted or added to the XML lists.
                    If _tempItemPayment.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest

                    ' Sets gStatusCode, gStatusSeverity, gStatusMessage and gResponseQBError,
                    ' which every check below reads.
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        myItemPayment = New List(Of ItemPayment)
                        WalkItemPaymentQueryRs(myItemPayment, gResponse, False, True)
                        ' First throws if the response parsed to no records; the outer Catch then
                        ' logs it and the method ends.
                        _tempItemPayment.EditSequence = myItemPayment.First.EditSequence

                        GoTo GoBackItemPayment
                    End If

                    ' QuickBooks error text, when present, takes precedence over the severity as
                    ' the operation result.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    ' This request and response pair is recorded under the input ListID whether
                    ' the modify succeeded or not.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, gResponse))


                    ' Success needs both a severity other than "Error" and a non-empty response.
                    If (gStatusSeverity <> "Error" And gResponse <> "") Then

                        gRecordUpdated = gRecordUpdated + 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                        itemPaymentList = New List(Of ItemPayment)
                        WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, True)
                        listID = Me.itemPaymentList.First.ListID

                        ' The fifteen custom field values are passed to CustomFieldsListMaker
                        ' before the loop below reads gCustomFieldList.
                        CustomFieldsListMaker(_tempItemPayment.CustomField1, _tempItemPayment.CustomField2, _tempItemPayment.CustomField3, _tempItemPayment.CustomField4, _
                                  _tempItemPayment.CustomField5, _tempItemPayment.CustomField6, _tempItemPayment.CustomField7, _tempItemPayment.CustomField8,
                                  _tempItemPayment.CustomField9, _tempItemPayment.CustomField10, _tempItemPayment.CustomField11, _tempItemPayment.CustomField12,
                                  _tempItemPayment.CustomField13, _tempItemPayment.CustomField14, _tempItemPayment.CustomField15)

                        ' Request number for each DataExt header. A field skipped by Continue For
                        ' does not advance it. For example, if field A is skipped and field B is
                        ' sent, B uses 0.
                        Dim dataExtNumber As Integer = 0

                        For Each customFieldItem In gCustomFieldList
                            Try
                                BuildXmlTableHeaderModRq("DataExt", dataExtNumber)
                                ' A False result skips the field with nothing sent, logged or
                                ' recorded.
                                If BuildDataExtMod(customFieldItem, "Item", listID, "", "", "", "", "") = False Then
                                    Continue For
                                End If

                                BuildXmlTableFooterModRq("DataExt")

                                gResponse = gXmlBuilder.NewSendRequest

                                GetAttributesFromModRs("DataExt")

                                ' A DataExt error is logged, but the loop goes on, and
                                ' gOperationResult is not changed by it.
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customFieldItem, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage & ". Custom Field: " & customFieldItem, gMyName)
                                End If

                                gRequestXmlList.Add(Tuple.Create(Of String, String)(listID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(listID, gResponse & gResponseQBError))

                                dataExtNumber = dataExtNumber + 1
                            Catch ex As Exception
                                NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customFieldItem, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & ex.Message & ". Custom Field: " & customFieldItem, gMyName)
                                dataExtNumber = dataExtNumber + 1
                            End Try
                        Next

                        ' Re-queries the record by its ListID and overwrites gResponse, so the
                        ' database receives the record as QuickBooks now holds it.
                        SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, listID)

                        GetAttributes(TableNameQB)

                        If (gStatusSeverity <> "Error" And gResponse <> "") Then
                            ' "Updated" is set only when the re-query also succeeds.
                            gOperationResult = "Updated"

                            If gRefreshDatabase = True Then
                                itemPaymentList = New List(Of ItemPayment)
                                WalkItemPaymentQueryRs(itemPaymentList, gResponse, False, False)
                                ' gUserData is stamped on the first parsed record before the
                                ' write.
                                itemPaymentList.First.UserData = gUserData

                                SendResponseToDatabase(itemPaymentList)
                                ' Marks the database row using the ListID from the QuickBooks
                                ' response.
                                SetOperationFieldListID(TableNameDB, listID)

                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                            End If

                            gRequestXmlList.Add(Tuple.Create(Of String, String)(listID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(Of String, String)(listID, gResponse & gResponseQBError))
                        Else
                            ' This one message gets an extra warning; the error below is logged in
                            ' every failure case.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                            End If

                            glog.LogEntry(gError, "Error Refreshing database ItemPayment Table. " & gStatusMessage, gMyName)
                            NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                        End If
                    Else
                        ' The modify failed, so the row is marked with the input ListID, because
                        ' no response ListID exists.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error modifying record. Table: ItemPayment. " & gStatusMessage, gMyName)
                        SetOperationFieldListID(TableNameDB, _tempItemPayment.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                Else
                    ' A validation failure is recorded with an empty request and the validation
                    ' message as its response.
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, ""))
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempItemPayment.ListID, tempResult))

                    glog.LogEntry(gError, "ItemPayment table. ListID: " & _tempItemPayment.ListID & ". Error . " & tempResult, gMyName)

                    NewError(TableNameQB, "ModRecords", tempResult, gIDKEYUpdating)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                End If

            End If
        Catch ex As Exception
            ' Catches anything not handled inside, including First on an empty list, and ends the
            ' method after logging.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemPayment table. " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Send to Database"


    ''' <summary>
    ''' Azure uses the SQL Server writer; a DbType not listed here writes nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _itemPaymentList As List(Of ItemPayment))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemPaymentList)
                Case DatabaseType.SqlServer
                    SQLServerPopulate(_itemPaymentList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemPaymentList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemPaymentList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemPaymentList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemPayment Response to database. " & ex.Message, gMyName)
            ' Logged with an empty ID key, unlike ModRecords, which passes gIDKEYUpdating.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


#End Region
#End Region
End Class
