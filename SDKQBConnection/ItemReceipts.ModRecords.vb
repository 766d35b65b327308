' Pushes one edited item receipt to QuickBooks and optionally writes the result back to the local
' database. ModRecords validates the receipt, builds and sends a modify request, and rebuilds and
' resends it while the status code is "3200", taking a fresh EditSequence from each such response.
' After a success it sends each custom field as its own DataExt request, then re-queries the
' receipt by TxnID and hands the parsed result to SendResponseToDatabase. Each step sends through
' gXmlBuilder, overwrites gResponse and must call a GetAttributes routine before the next status
' read.
Imports Enumerations
Imports SDKQBConnection.Module_SDKCore
Imports SDKQBConnection.XmlParser
Imports System.Data.OleDb

Partial Public Class ItemReceipts

    ''' <summary>
    ''' _requestID becomes the request ID of the main modify request only; custom field requests are
    ''' numbered separately by _counterX.
    ''' </summary>
    Private Sub ModRecords(_tempItemReceipt As ItemReceipt, _requestID As Integer)
        Dim _txnID As String
        Dim _errorText As String

        ' Any exception not caught by the inner per-field handler lands in the outer catch, which
        ' logs it with the input TxnID and adds it to the error list.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked once, before anything is sent, so a cancelled call records
            ' no request or response.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            _txnID = ""
            _errorText = ""

            ' An empty result means the receipt passed validation; any other text is routed to the
            ' final Else branch and stored as the response.
            _errorText = _tempItemReceipt.CheckBeforeSend_ModRq()

            If _errorText = "" Then
                ' Each pass rebuilds the whole request from its header. The loop ends only when
                ' the status code is not "3200" or when BuildXml_ModRq fails.
                Do While True
                    BuildXmlTableHeaderModRq(ItemReceipts.TableNameQB, _requestID)

                    ' A non-empty result from BuildXml_ModRq returns at once, with no saved
                    ' request. BuildXml_ModRq has already logged and recorded the error.
                    If _tempItemReceipt.BuildXml_ModRq() <> "" Then
                        Return
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)

                    ' GetAttributesFromModRs must follow the send, because gStatusCode,
                    ' gStatusSeverity and gStatusMessage are read from the response it parses.
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim _customAttributesList As New List(Of ItemReceipt)

                        ' The response is parsed into a throwaway list, and its first receipt's
                        ' EditSequence is copied onto the input for the next pass. First throws on
                        ' an empty list, which the outer catch handles.
                        WalkItemReceiptQueryRs(_customAttributesList, gResponse, False, True)
                        _tempItemReceipt.EditSequence = _customAttributesList.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                ' Text from a QuickBooks error takes precedence over the severity as the operation
                ' result.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' This pair is recorded under the input receipt's TxnID whether the modify
                ' succeeded or not.
                gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    ' The TxnID used from here on comes from the response, not from the input
                    ' receipt.
                    itemReceiptList = New List(Of ItemReceipt)
                    WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, True)

                    _txnID = itemReceiptList.First.TxnID

                    'Adding Custom fields if any.
                    CustomFieldsListMaker(_tempItemReceipt.CustomField1, _tempItemReceipt.CustomField2, _tempItemReceipt.CustomField3,
                                            _tempItemReceipt.CustomField4, _tempItemReceipt.CustomField5, _tempItemReceipt.CustomField6,
                                            _tempItemReceipt.CustomField7, _tempItemReceipt.CustomField8, _tempItemReceipt.CustomField9,
                                            _tempItemReceipt.CustomField10, _tempItemReceipt.CustomField11, _tempItemReceipt.CustomField12,
                                            _tempItemReceipt.CustomField13, _tempItemReceipt.CustomField14, _tempItemReceipt.CustomField15)

                    ' Custom field requests are numbered from 1 in the order gCustomFieldList
                    ' yields them.
                    Dim _counterX As Integer = 0
                    For Each _fieldElement In gCustomFieldList
                        Try
                            _counterX += 1

                            BuildXmlTableHeaderModRq("DataExt", _counterX)

                            ' A False result skips the field, so nothing is sent or recorded for
                            ' it.
                            If BuildDataExtMod(_fieldElement, _counterX, "", "", "", TableNameQB, _txnID, "") = False Then
                                Continue For
                            End If

                            BuildXmlTableFooterModRq("DataExt")

                            gResponse = gXmlBuilder.NewSendRequest()

                            GetAttributesFromModRs("DataExt")

                            ' A failed custom field is logged and recorded, but the loop continues
                            ' and the receipt itself still counts as updated.
                            If gStatusSeverity = "Error" Then
                                NewError(ItemReceipts.TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _fieldElement, gIDKEYUpdating)
                                glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & gStatusMessage & ". Custom Field: " & _fieldElement, gMyName)
                            End If

                            gRequestXmlList.Add(Tuple.Create(_txnID, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(_txnID, gResponse & gResponseQBError))
                        Catch ex As Exception
                            NewError(ItemReceipts.TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _fieldElement, gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & ex.Message & ". Custom Field: " & _fieldElement, gMyName)
                        End Try
                    Next
                    ' The re-query replaces gResponse and, through GetAttributes, the status
                    ' values, so the checks below judge the query, not the modify.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.ItemReceipt, _txnID)

                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        ' "Updated" replaces the result set after the modify only when the
                        ' re-query succeeded.
                        gOperationResult = "Updated"
                        If gRefreshDatabase Then
                            'Walking the XML.
                            itemReceiptList = New List(Of ItemReceipt)
                            WalkItemReceiptQueryRs(itemReceiptList, gResponse, False, False)
                            ' gUserData is stamped on the first parsed receipt only.
                            itemReceiptList.First.UserData = gUserData

                            SendResponseToDatabase(itemReceiptList)
                            SetOperationFieldTxnID(TableNameDB, _txnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If

                        gRequestXmlList.Add(Tuple.Create(_txnID, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(_txnID, gResponse & gResponseQBError))

                    Else
                        ' This status message adds a warning before the general error is logged.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                        End If

                        glog.LogEntry(gError, "Error Refreshing database ItemReceipt Table. " & gStatusMessage, gMyName)
                        NewError(ItemReceipts.TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' The modify failed, so the operation field is marked with the input TxnID
                    ' because no TxnID came back.
                    NewError(ItemReceipts.TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemReceipt. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempItemReceipt.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A validation failure records an empty request with the validation text in the
                ' response slot, keeping the two lists the same length.
                gRequestXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemReceipt.TxnID, _errorText))

                glog.LogEntry(gError, "ItemReceipt table. TxnID: " & _tempItemReceipt.TxnID & ". Error . " & _errorText, gMyName)
                NewError(TableNameQB, "ModRecords", _errorText, gIDKEYUpdating)

                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemReceipt table. TxnID:" & _tempItemReceipt.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the receipts to the configured database type. An unlisted type writes nothing,
    ''' and exceptions are logged and added to the error list; the caller continues either way.
    ''' </summary>
    Private Sub SendResponseToDatabase(_itemReceipList As List(Of ItemReceipt))
        Try
            ' SQL Server and Azure share one populate routine.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemReceipList)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    SQLServerPopulate(_itemReceipList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemReceipList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemReceipList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemReceipt Response to database. " & ex.Message, gMyName)
            ' No update key is passed to NewError here, unlike the calls in ModRecords.
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub
End Class
