' Pushes one edited sales order from the database to QuickBooks and then refreshes the database
' copy. ModRecords first fetches the order's current QuickBooks version so that line TxnLineIDs
' and line order match. It then sends the modify request, resending with a new EditSequence
' whenever the reply has status code 3200, and follows with one DataExt modify per custom field.
' Finally it queries the order again and, when gRefreshDatabase is set, passes the parsed result
' to SendResponseToDatabase, which picks a writer by database type. Requests, replies and outcomes
' pass through shared globals such as gResponse, gStatusSeverity, gOperationResult and the
' request/response XML lists.
Imports System.Collections.Generic
Imports Enumerations
Partial Public Class SalesOrders
#Region "Constants"

#End Region
#Region "Modifying records"
    ''' <summary>
    ''' Handles a single record; _requestID numbers the main modify request, and the outcome is left
    ''' in gOperationResult and the global XML lists.
    ''' </summary>
    Private Sub ModRecords(_tempSalesOrder As SalesOrder, _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked only here, before any request is sent.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _ID As String = ""
            Dim _sOpMultiCustomField As String

            Dim _errormsg As String = ""

            ' An empty string means the record passed its checks; any other text is recorded as
            ' the response with an empty request and sent to the error list.
            _errormsg = _tempSalesOrder.CheckBeforeSend_ModRq
            If _errormsg = "" Then
                'Get the SalesOrder information in order to get the salesOrderLineRID value when needed
                SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, _tempSalesOrder.TxnID)
                GetAttributes(TableNameQB)

                ' Organize the salesOrderLineRetList assigning the TxnLineID if is present in the QuickBooks or assigning "-1" if the salesOrderLineRet is being added to the SALESORDER
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    Dim _tempSalesOrderList As New List(Of SalesOrder)
                    ' The reply holding the current QuickBooks order is parsed into a temporary
                    ' list, whose first entry gives the existing lines.
                    Call WalkSalesOrderQueryRs(_tempSalesOrderList, gResponse, False, False)
                    Dim _tempsalesOrderLineRetList = New List(Of SalesOrderLineRet)
                    ' The outer loop runs over the QuickBooks lines, so the new list follows
                    ' QuickBooks order. For example, QuickBooks lines A,B and database lines
                    ' B,A,-1 give A,B,-1. A database line whose TxnLineID matches no QuickBooks
                    ' line is dropped.
                    For Each _tempsalesOrderLineRet As SalesOrderLineRet In _tempSalesOrderList.First.salesOrderLineRetList
                        For Each _salesOrderLineRet As SalesOrderLineRet In _tempSalesOrder.salesOrderLineRetList
                            If _tempsalesOrderLineRet.TxnLineID = _salesOrderLineRet.TxnLineID Then
                                _tempsalesOrderLineRetList.Add(_salesOrderLineRet)
                            End If
                        Next
                    Next
                    ' Lines marked "-1" are new and are appended after all matched lines.
                    For Each _salesOrderLineRet As SalesOrderLineRet In _tempSalesOrder.salesOrderLineRetList
                        If _salesOrderLineRet.TxnLineID = "-1" Then
                            _tempsalesOrderLineRetList.Add(_salesOrderLineRet)
                        End If
                    Next
                    ' Now the list has the same sequence and appropriate TxnLineID in the lines that required modification
                    _tempSalesOrder.salesOrderLineRetList = _tempsalesOrderLineRetList
                End If

                ' Repeats for as long as each reply carries status code 3200.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq leaves the method at once, with
                    ' nothing sent or recorded.
                    If _tempSalesOrder.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        ' If the catch "Unable to modify target object" error happens we need to get the myNewSalesOrder.EditSequence updated before we try to modify the record again        
                        Dim _tempNewSalesOrderList = New List(Of SalesOrder)
                        ' The current EditSequence is read from the 3200 reply itself and copied
                        ' onto the order, so the next pass sends it.
                        Call WalkSalesOrderQueryRs(_tempNewSalesOrderList, gResponse, False, True)
                        _tempSalesOrder.EditSequence = _tempNewSalesOrderList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop
                ' QuickBooks error text, when present, takes precedence over the plain severity.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Request and response are paired by the order's TxnID so they can be matched
                ' later.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesOrder.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesOrder.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' The shared salesOrderList is replaced; its first TxnID becomes _ID for the
                    ' custom-field and refresh requests.
                    salesOrderList = New List(Of SalesOrder)
                    Call WalkSalesOrderQueryRs(salesOrderList, gResponse, False, True)

                    _ID = salesOrderList.First.TxnID

                    'custom fields
                    Call CustomFieldsListMaker(_tempSalesOrder.CustomField1, _tempSalesOrder.CustomField2, _tempSalesOrder.CustomField3, _tempSalesOrder.CustomField4, _tempSalesOrder.CustomField5, _tempSalesOrder.CustomField6, _tempSalesOrder.CustomField7, _tempSalesOrder.CustomField8, _tempSalesOrder.CustomField9, _tempSalesOrder.CustomField10, _tempSalesOrder.CustomField11, _tempSalesOrder.CustomField12, _tempSalesOrder.CustomField13, _tempSalesOrder.CustomField14, _tempSalesOrder.CustomField15)
                    ' i numbers each DataExt request.
                    Dim i As Integer = 0
                    ' gCustomFieldList is filled by CustomFieldsListMaker from the fifteen custom
                    ' fields; each entry is sent as its own DataExt request.
                    For Each _sOpMultiCustomField In gCustomFieldList
                        ' The per-field Try lets a failing field be logged while the remaining
                        ' fields are still sent.
                        Try
                            i = i + 1
                            BuildXmlTableHeaderModRq("DataExt", i)
                            ' When BuildDataExtMod returns False, nothing is sent or recorded for
                            ' that field.
                            If BuildDataExtMod(_sOpMultiCustomField, i, "", "", "", TableNameQB, _ID, "") Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest
                                GetAttributesFromModRs("DataExt")
                                ' A DataExt error is logged against the field but does not change
                                ' gOperationResult.
                                If gStatusSeverity = "Error" Then
                                    ' Manage error here
                                    NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _sOpMultiCustomField, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage & ". Custom Field: " & _sOpMultiCustomField, gMyName)
                                End If
                                gRequestXmlList.Add(Tuple.Create(Of String, String)(_ID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(Of String, String)(_ID, gResponse & gResponseQBError))
                            End If
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _sOpMultiCustomField, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & ex.Message & ". Custom Field: " & _sOpMultiCustomField, gMyName)
                        End Try
                    Next

                    ' The order is queried again after the custom-field updates, so a refresh
                    ' stores the final state.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.SalesOrder, _ID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"

                        If gRefreshDatabase = True Then
                            salesOrderList = New List(Of SalesOrder)
                            Call WalkSalesOrderQueryRs(salesOrderList, gResponse, False, False)
                            ' gUserData is attached to the parsed order before it is written.
                            salesOrderList.First.UserData = gUserData

                            Call SendResponseToDatabase(salesOrderList)

                            ' The operation field is set by TxnID only after the database write.
                            SetOperationFieldTxnID(TableNameDB, _ID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If

                        ' Another request/response pair is recorded under _ID, with any QuickBooks
                        ' error text appended to the response.
                        gRequestXmlList.Add(Tuple.Create(Of String, String)(_ID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(Of String, String)(_ID, gResponse & gResponseQBError))
                    Else
                        ' The not-found message adds an extra warning; the error entries below are
                        ' logged in every case.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database SalesOrder Table. " & gStatusMessage, gMyName)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' A failed modify is still marked in the operation field, using the original
                    ' TxnID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesOrder. " & gStatusMessage, gMyName)

                    SetOperationFieldTxnID(TableNameDB, _tempSalesOrder.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempSalesOrder.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempSalesOrder.TxnID, _errormsg))
                glog.LogEntry(gError, "SalesOrder table. TxnID: " & _tempSalesOrder.TxnID & ". Error . " & _errormsg, gMyName)

                NewError(TableNameQB, "ModRecords", _errormsg, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Catches any exception not handled above, including one from First on an empty parsed
            ' list.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesOrder table. TxnID:" & _tempSalesOrder.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region
#Region "Populate SalesOrder to database"
    ''' <summary>
    ''' Writes the parsed orders to the configured database; Azure uses the SQL Server writer, and a
    ''' type not listed writes nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase(_salesOrderList As List(Of SalesOrder))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call AccessPopulate(_salesOrderList)
                Case DatabaseType.SQLServer
                    Call SQLServerPopulate(_salesOrderList)
                Case DatabaseType.Azure
                    Call SQLServerPopulate(_salesOrderList)
                Case DatabaseType.MySQL
                    Call MySQLServerPopulate(_salesOrderList)
                Case DatabaseType.Oracle
                    Call OraclePopulate(_salesOrderList)
            End Select
        Catch ex As Exception
            ' A failed database write is logged and added to the error list.
            glog.LogEntry(gError, "Error Sending SalesOrder Response to database. " & ex.Message, gMyName)
            ' No record key is passed here, unlike the errors raised in ModRecords.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region
End Class
