' Pushes one edited sales receipt from the database to QuickBooks and then reloads it. ModRecords
' validates the receipt and reconciles its lines against the current QuickBooks copy. It then
' sends the modify request, sends each custom field as a separate DataExt modify, queries the
' receipt again and, when gRefreshDatabase is set, writes it back through SendResponseToDatabase.
' Every send and parse helper reads or overwrites shared globals such as gResponse,
' gStatusSeverity, gStatusCode and gXmlBuilder, so each status check is only valid right after the
' call that set it.
Imports SDKQBConnection.Enumerations

Partial Public Class SalesReceipts
#Region "GlobalVariable"

#End Region

#Region "Properties"

#End Region

#Region "Events"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' _tempSalesReceipt.TxnID must identify an existing QuickBooks receipt. _requestID only labels
    ''' the modify request header. The outcome is left in gOperationResult and in the request and
    ''' response lists rather than returned.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempSalesReceipt As SalesReceipt, ByVal _requestID As Integer)
        Try
            'Status Event Handler
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            'Check if the user requests cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim _TxnID As String = ""
            Dim _errorXML As String = ""
            ' An empty string means the receipt passed validation. Any other text is the error
            ' message, which the Else branch records as the response.
            _errorXML = _tempSalesReceipt.CheckBeforeSend_ModRq()

            If _errorXML = "" Then

                'Check for data on the QB
                SendRequestToQB_TxnID(TableNameQB, qbTableName.salesreceipt, _tempSalesReceipt.TxnID)
                GetAttributes(TableNameQB)
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    Dim listSales As New List(Of SalesReceipt)
                    WalkSalesReceiptQueryRs(listSales, gResponse, False, False)
                    Dim listSaleLineRet As New List(Of SalesReceiptLineRet)
                    ' If the query parsed to an empty list, First throws and the outer Catch logs
                    ' the record as failed.
                    For Each qbSalesReceiptRet In listSales.First().salesReceiptLineRetList
                        For Each dbSalesReceiptRet In _tempSalesReceipt.salesReceiptLineRetList
                            ' Only database lines whose TxnLineID still exists in QuickBooks are
                            ' kept, in QuickBooks line order. For example, QuickBooks lines A,B
                            ' with database lines B,C,-1 yield B here, and C is dropped.
                            If qbSalesReceiptRet.TxnLineID = dbSalesReceiptRet.TxnLineID Then
                                listSaleLineRet.Add(dbSalesReceiptRet)
                            End If
                        Next
                    Next

                    For Each dbSalesReceiptRet In _tempSalesReceipt.salesReceiptLineRetList
                        ' Lines with TxnLineID "-1" are new and are appended after the matched
                        ' lines, so the example above ends as B,-1.
                        If dbSalesReceiptRet.TxnLineID = "-1" Then
                            listSaleLineRet.Add(dbSalesReceiptRet)
                        End If
                    Next

                    _tempSalesReceipt.salesReceiptLineRetList = listSaleLineRet
                End If

                ' Each pass rebuilds the whole request from scratch. The loop repeats only while
                ' the modify returns status code 3200, taking the EditSequence from that response
                ' before resending.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' Build Lines
                    If _tempSalesReceipt.BuildXml_ModRq() <> "" Then
                        ' A non-empty result from building the lines leaves the method here; nothing is
                        ' sent. BuildXml_ModRq has already logged and recorded the error.
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode <> "3200" Then
                        Exit Do
                    Else
                        Dim listSales As New List(Of SalesReceipt)
                        WalkSalesReceiptQueryRs(listSales, gResponse, False, True)
                        ' Updating EditSequence is what makes the next pass differ from the last
                        ' one.
                        _tempSalesReceipt.EditSequence = listSales.First().EditSequence
                    End If
                Loop

                ' This result is provisional; a successful re-query later replaces it with
                ' "Updated".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Request and response are logged under the database TxnID, whatever the outcome
                ' of the modify.
                gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then


                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    salesReceiptList = New List(Of SalesReceipt)
                    WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, True)
                    ' The TxnID from the modify response keys the custom field requests, the
                    ' re-query and the later log entries.
                    _TxnID = salesReceiptList.First().TxnID

                    ' CustomFieldsListMaker is passed all fifteen custom field values; the loop
                    ' below then iterates gCustomFieldList.
                    CustomFieldsListMaker(_tempSalesReceipt.CustomField1, _tempSalesReceipt.CustomField2, _tempSalesReceipt.CustomField3,
                                          _tempSalesReceipt.CustomField4, _tempSalesReceipt.CustomField5, _tempSalesReceipt.CustomField6,
                                          _tempSalesReceipt.CustomField7, _tempSalesReceipt.CustomField8, _tempSalesReceipt.CustomField9,
                                          _tempSalesReceipt.CustomField10, _tempSalesReceipt.CustomField11, _tempSalesReceipt.CustomField12,
                                          _tempSalesReceipt.CustomField13, _tempSalesReceipt.CustomField14, _tempSalesReceipt.CustomField15)
                    ' _count numbers each DataExt request. The inner Try lets one failing field be
                    ' logged without stopping the remaining fields.
                    Dim _count As Integer = 0
                    For Each itm In gCustomFieldList
                        Try
                            _count = _count + 1
                            BuildXmlTableHeaderModRq("DataExt", _count)

                            ' When BuildDataExtMod returns False, nothing is sent or logged for
                            ' that field.
                            If BuildDataExtMod(itm, _count, "", "", "", TableNameQB, _TxnID, "") Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest
                                GetAttributesFromModRs("DataExt")
                                If gStatusSeverity = "Error" Then
                                    NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + itm, gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage + ". Custom Field: " + itm, gMyName, False)
                                End If
                                gRequestXmlList.Add(Tuple.Create(_TxnID, gXmlBuilder.GetXmlRequest()))
                                gResponseXmlList.Add(Tuple.Create(_TxnID, gResponse + gResponseQBError))
                            End If

                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message + ". Custom Field: " + itm, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & ex.Message + ". Custom Field: " + itm, gMyName, False)
                        End Try

                    Next

                    ' The receipt is queried again after the custom field writes, so the refreshed
                    ' row reflects them.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.salesreceipt, _TxnID)
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        gOperationResult = "Updated"

                        If gRefreshDatabase Then
                            'Refresh record on the database
                            salesReceiptList = New List(Of SalesReceipt)
                            WalkSalesReceiptQueryRs(salesReceiptList, gResponse, False, False)
                            ' gUserData is attached before the write so the stored row carries it.
                            salesReceiptList.First().UserData = gUserData
                            SendResponseToDatabase(salesReceiptList)
                            ' The row is marked with the receipt's TxnID after the refresh write.
                            SetOperationFieldTxnID(TableNameDB, _TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                        gRequestXmlList.Add(Tuple.Create(_TxnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_TxnID, gResponse + gResponseQBError))

                    Else
                        'Status Event Handler
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "SalesReceipt is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database SalesReceipt Table. " + gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)

                    End If

                Else
                    ' gStatusMessage here comes from the last modify response, which was the one
                    ' that ended the retry loop.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: SalesReceipt. " & gStatusMessage, gMyName, False)
                    ' The database row is marked by its own TxnID, because no response TxnID is
                    ' available on failure.
                    SetOperationFieldTxnID(TableNameDB, _tempSalesReceipt.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' When validation fails, nothing is sent. An empty request is logged, with the
                ' validation text standing as its response.
                gRequestXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempSalesReceipt.TxnID, _errorXML))
                glog.LogEntry(gError, "SalesReceipt table. TxnID: " + _tempSalesReceipt.TxnID + ". Error . " & _errorXML, gMyName, False)
                NewError(TableNameQB, "ModRecords", _errorXML, gIDKEYUpdating)

                'Status Event
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' Any exception, including one raised inside the retry loop, ends processing of this
            ' record only. It is logged and added to the errors, not rethrown.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesReceipt table. TxnID:" + _tempSalesReceipt.TxnID + ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a request for the Database to populate
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SendResponseToDatabase(ByVal _salesReceiptList As List(Of SalesReceipt))
        Try
            ' SQL Server and Azure use the same writer, and any other DbType writes nothing.
            ' Errors are logged and added to the error list but not rethrown, so the caller's
            ' result stays "Updated".
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access  'MS Office Access
                    AccessPopulate(_salesReceiptList)
                Case Enumerations.DatabaseType.Azure  'Azure
                    SQLServerPopulate(_salesReceiptList)
                Case Enumerations.DatabaseType.SQLServer  'MS SQL Server 
                    SQLServerPopulate(_salesReceiptList)
                Case Enumerations.DatabaseType.mySQL  'MySQL Server
                    MySQLServerPopulate(_salesReceiptList)
                Case Enumerations.DatabaseType.Oracle  'Oracle
                    OraclePopulate(_salesReceiptList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending SalesReceipt Response to database. " + ex.Message, gMyName, False)
            ' No record key is passed here, so the error entry is not tied to a specific row.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try

    End Sub

#End Region

End Class
