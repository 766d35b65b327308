' Invoices are changed or deleted in QuickBooks from database rows, and the QuickBooks reply is
' written back to the configured database. ModRecords first checks the invoice, then sends a
' modify request. On status 3200 it resends the request with the current edit sequence. It then
' sends each custom field as a DataExt modify, queries the invoice again by TxnID and, when
' gRefreshDatabase is set, passes the result to SendResponseToDatabase. DeleteRecords deletes the
' invoice in QuickBooks and then removes its parent and child rows from the database. Each routine
' reads the global status fields right after the call that fills them, because the next request
' reuses those same fields.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDatabase
Imports Enumerations

Partial Public Class Invoices

#Region "Global Variables"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handles one invoice. Results go into gOperationResult, the global request and response logs,
    ''' and the error table, so callers get nothing back directly.
    ''' </summary>
    Private Sub ModRecords(_tempInvoice As Invoice, _requestID As Integer)

        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' The cancel check happens before anything is built, so a cancelled invoice leaves no
            ' log or request entries.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim xTxnID = ""
            Dim xCustomField As String
            Dim xError = ""

            ' An empty string means the invoice can be sent; any other text skips QuickBooks
            ' entirely and goes to the final Else branch.
            xError = _tempInvoice.CheckBeforeSend_ModRq

            If xError = "" Then

                'Retrieve the sequence number of the record before modifying.
modretry:

                ' The goto below jumps back here, so the whole request, header, body and footer,
                ' is rebuilt from scratch with the refreshed EditSequence.
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty return from BuildXml_ModRq is logged and recorded, and ends the
                ' method with nothing sent for this invoice.
                xError = _tempInvoice.BuildXml_ModRq()
                If xError <> "" Then
                    glog.LogEntry(gError, "Invoice table. TxnID: " & _tempInvoice.TxnID & ". Error . " & xError, gMyName, False)
                    Call NewError(TableNameQB, "ModRecords", xError, gIDKEYUpdating)
                    gOperationResult = xError
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest()

                GetAttributesFromModRs(TableNameQB)

                ' Status 3200 makes the code read the current EditSequence from the response and
                ' send again; this repeats for as long as 3200 comes back. If the parsed list is
                ' empty, First throws and the outer Catch handles it.
                If gStatusCode = "3200" Then
                    Dim tmpInvoiceList As New List(Of Invoice)
                    WalkInvoiceQueryRs(tmpInvoiceList, gResponse, False, True)

                    _tempInvoice.EditSequence = tmpInvoiceList.First.EditSequence
                    GoTo modretry
                End If

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' The request and response are logged even when the modify failed, paired by the
                ' invoice's TxnID.
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse))

                ' Success needs both a non-Error severity and a non-empty response.
                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                    invoiceList = New List(Of Invoice)
                    WalkInvoiceQueryRs(invoiceList, gResponse, False, True)
                    ' The TxnID comes from the parsed response, not from _tempInvoice, and is used
                    ' to key every DataExt request and the re-query.
                    xTxnID = invoiceList.First.TxnID

                    ' This call must run before the loop, which walks gCustomFieldList.
                    CustomFieldsListMaker(_tempInvoice.CustomField1, _tempInvoice.CustomField2, _tempInvoice.CustomField3,
                                          _tempInvoice.CustomField4, _tempInvoice.CustomField5, _tempInvoice.CustomField6,
                                      _tempInvoice.CustomField7, _tempInvoice.CustomField8, _tempInvoice.CustomField9,
                                      _tempInvoice.CustomField10, _tempInvoice.CustomField11, _tempInvoice.CustomField12,
                                      _tempInvoice.CustomField13, _tempInvoice.CustomField14, _tempInvoice.CustomField15)

                    ' Each custom field gets its own request ID, its position 1 to 15 in the list.
                    Dim xControlCount = 0 'Used to control-break the RqId.
                    For Each xCustomField In gCustomFieldList
                        Try
                            xControlCount = xControlCount + 1
                            BuildXmlTableHeaderModRq("DataExt", xControlCount)
                            If BuildDataExtMod(xCustomField, xControlCount, "", "", "", TableNameQB, xTxnID, "") Then
                                BuildXmlTableFooterModRq("DataExt")
                                gResponse = gXmlBuilder.NewSendRequest()

                                GetAttributesFromModRs("DataExt")

                                ' A failed custom field is recorded but does not stop the
                                ' remaining fields, and it does not change gOperationResult.
                                If gStatusSeverity = "Error" Then
                                    Call NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & xCustomField,
                                                  gIDKEYUpdating)
                                    glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage & ". Custom Field: " & xCustomField,
                                                  gMyName, False)
                                End If

                                gRequestXmlList.Add(Tuple.Create(xTxnID, gXmlBuilder.GetXmlRequest))
                                gResponseXmlList.Add(Tuple.Create(xTxnID, gResponse & gResponseQBError))
                            End If
                        Catch ex As Exception
                            Call NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & xCustomField,
                                          gIDKEYUpdating)
                            glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & ex.Message & ". Custom Field: " & xCustomField,
                                          gMyName, False)
                            ' An exception on one field only skips that field; the loop carries on
                            ' with the next.
                            Continue For

                        End Try
                    Next

                    ' The invoice is queried again after the custom fields are saved, so the
                    ' database refresh uses the full current record. GetAttributes then overwrites
                    ' the status globals set by the DataExt calls.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, xTxnID)

                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        gOperationResult = "Updated"

                        If gRefreshDatabase Then

                            invoiceList = New List(Of Invoice)
                            WalkInvoiceQueryRs(invoiceList, gResponse, False, False)

                            ' Only the first parsed invoice gets the current gUserData before all
                            ' are written to the database.
                            invoiceList.First.UserData = gUserData
                            SendResponseToDatabase(invoiceList)
                            SetOperationFieldTxnID(TableNameDB, xTxnID)

                            RaiseEvent StatusEvent("Record refreshed on the database...")

                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                        gRequestXmlList.Add(Tuple.Create(xTxnID, gXmlBuilder.GetXmlRequest))
                        gResponseXmlList.Add(Tuple.Create(xTxnID, gResponse & gResponseQBError))
                    Else
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " & gStatusMessage,
                                      gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Invoice Table. " & gStatusMessage, gMyName, False)
                        Call NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating)
                    End If
                Else
                    ' The modify failed. The database row is marked with the QuickBooks error or
                    ' severity stored in gOperationResult.
                    Call NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Invoice. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' Nothing was built for this invoice, so an empty request is logged.
                gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, ""))
                ' The validation text stands in as the response, so the log still has one entry
                ' per invoice.
                gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, xError))

                glog.LogEntry(gError, "Invoice table. TxnID: " & _tempInvoice.TxnID & ". Error . " & xError, gMyName, False)
                Call NewError(TableNameQB, "ModRecords", xError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If


        Catch ex As Exception
            ' An exception here leaves the database row unmarked, because SetOperationFieldTxnID
            ' is not called.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Invoice table. TxnID:" & _tempInvoice.TxnID _
                          & ". " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one invoice by TxnID. Its line-group list is also needed for removing nested
    ''' database rows.
    ''' </summary>
    Private Sub DeleteRecords(_tempInvoice As Invoice)

        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempInvoice.TxnID, TableNameQB)

            gRequestXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempInvoice.TxnID, gResponse & gResponseQBError))


            ' Only status "0" counts as deleted; any other code, including warnings, takes the
            ' error branch.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempInvoice.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    ' The header row and the child rows keyed by the invoice TxnID are removed
                    ' first. Lines inside a line group are keyed by the group's TxnLineID, which
                    ' is why the loop below removes them.
                    DeleteTxnRecordFromDB(TableNameDB, _tempInvoice.TxnID)
                    DeleteChildRecordFromDB("linkedtxnret", _tempInvoice.TxnID)
                    DeleteChildRecordFromDB("invoicelineret", _tempInvoice.TxnID)
                    DeleteChildRecordFromDB("invoicelinegroupret", _tempInvoice.TxnID)
                    For Each tmpInvoiceGroupLineRet As InvoiceLineGroupRet In _
                        _tempInvoice.invoiceLineGroupRetList
                        DeleteChildRecordFromDB("invoicelineret", tmpInvoiceGroupLineRet.TxnLineID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempInvoice.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' On failure the database row is kept and only marked with the operation result.
                Call NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Invoice. Record: " & _tempInvoice.TxnID & ". " & gStatusMessage, gMyName, False)
                SetOperationFieldTxnID(TableNameDB, _tempInvoice.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Invoice table. TxnID:" & _tempInvoice.TxnID &
                          ex.Message, gMyName, False)
            Call NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the writer by database type. Azure uses the SQL Server path, and any other type
    ''' writes nothing without raising an error.
    ''' </summary>
    Private Sub SendResponseToDatabase(_invoiceList As List(Of Invoice))


        Try


            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_invoiceList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_invoiceList)
                Case DatabaseType.azure
                    SQLServerPopulate(_invoiceList)
                Case DatabaseType.mysql
                    MySQLServerPopulate(_invoiceList)
                Case DatabaseType.Oracle
                    OraclePopulate(_invoiceList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Invoice Response to database. " & ex.Message, gMyName, False)
            ' An empty string is passed where the other routines pass gIDKEYUpdating.
            Call NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try


    End Sub

#End Region

End Class
