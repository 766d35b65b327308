' Pushes one edited vendor from the database to QuickBooks and, if refresh is on, writes the
' stored QuickBooks record back to the database. Work runs in a fixed order: send the vendor
' ModRq, send one DataExt modify per custom field, query the vendor again by ListID, then save the
' result. Each request is built as header, body, footer and then sent, and the status globals are
' read only after the send. Results go to shared globals: gOperationResult, the paired
' request/response XML lists and the error list. Failures are logged and recorded with NewError
' and are not rethrown.
Imports SDKDatabase
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Enumerations


Partial Public Class Vendors

    ''' <summary>
    ''' Modifies one vendor and records the outcome in gOperationResult and the XML lists;
    ''' _requestID becomes the request ID in the ModRq header.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempVendor As Vendor, ByVal _requestID As Integer)
        Try

            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            ' Cancellation is checked only here, before anything is sent, so an update that has
            ' started runs to the end.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            Dim recordListID = ""
            Dim isOk As String = ""
            ' An empty string means the vendor passed the check; any other text is the reason it
            ' failed and is handled in the outer Else branch.
            isOk = _tempVendor.CheckBeforeSend_ModRq()
            If isOk = "" Then
' The header and body are rebuilt on every pass, so a resend carries the corrected EditSequence.
RECHECK:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' Only an empty result from BuildXml_ModRq leads to a send; otherwise the method
                ' ends here without logging anything.
                If _tempVendor.BuildXml_ModRq() = "" Then
                    BuildXmlTableFooterModRq(TableNameQB)

                    'send request
                    gResponse = gXmlBuilder.NewSendRequest
                    ' The status checks below read gStatusCode, gStatusSeverity and
                    ' gResponseQBError after this call.
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode = "3200" Then
                        'EditSequence has changed. We have to correct the sequence and resend the ModRq. 
                        Dim qbList As New List(Of Vendor)
                        ' The EditSequence is taken from the first vendor found in the rejected
                        ' response, and the ModRq is sent again with it.
                        WalkVendorQueryRs(qbList, gResponse, False, True)
                        _tempVendor.EditSequence = qbList.First.EditSequence
                        GoTo RECHECK
                    End If
                    ' QuickBooks error text takes priority; if there is none, the severity string
                    ' (for example "Info" or "Error") is stored instead.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If
                    ' Each vendor adds one request/response pair keyed by ListID, with any
                    ' QuickBooks error text added to the response.
                    gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, gXmlBuilder.GetXmlRequest))
                    gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, gResponse + gResponseQBError))

                    'continue updating the database
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordUpdated += 1
                        RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)

                        'capture response
                        vendorList = New List(Of Vendor)
                        ' From here on, the ListID comes from the QuickBooks response rather than
                        ' from _tempVendor, and is used for the DataExt requests and the re-query.
                        WalkVendorQueryRs(vendorList, gResponse, False, True)
                        recordListID = vendorList.First.ListID

                        ' Push the CustomFields into the List and call the CustomField
                        ' Updating Subroutine
                        CustomFieldsListMaker(_tempVendor.CustomField1, _tempVendor.CustomField2, _tempVendor.CustomField3, _tempVendor.CustomField4, _tempVendor.CustomField5, _tempVendor.CustomField6, _tempVendor.CustomField7, _tempVendor.CustomField8, _tempVendor.CustomField9, _tempVendor.CustomField10, _tempVendor.CustomField11, _tempVendor.CustomField12, _tempVendor.CustomField13, _tempVendor.CustomField14, _tempVendor.CustomField15)
                        ' n is the request ID for each DataExt header. It goes up after every send
                        ' or exception, but not when BuildDataExtMod returns False, so IDs stay
                        ' consecutive over the requests that were sent.
                        Dim n = 0
                        For Each _customFieldName In gCustomFieldList
                            ' Each custom field has its own Try, so one failing field does not
                            ' stop the others or undo the vendor update.
                            Try
                                BuildXmlTableHeaderModRq("DataExt", n)
                                If BuildDataExtMod(_customFieldName, TableNameQB, recordListID, "", "", "", "", "") = True Then
                                    BuildXmlTableFooterModRq("DataExt")
                                    gResponse = gXmlBuilder.NewSendRequest
                                    GetAttributesFromModRs("DataExt")
                                    ' A failed DataExt is logged and recorded, but
                                    ' gOperationResult still reflects the main ModRq.
                                    If gStatusSeverity = "Error" Then
                                        NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & _customFieldName, gIDKEYUpdating, Nothing)
                                        glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & gStatusMessage & ". Custom Field: " & _customFieldName, gMyName, False)
                                    End If
                                    gRequestXmlList.Add(Tuple.Create(recordListID, gXmlBuilder.GetXmlRequest))
                                    gResponseXmlList.Add(Tuple.Create(recordListID, gResponse + gResponseQBError))
                                    n += 1
                                End If
                            Catch ex As Exception
                                NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & _customFieldName, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & ex.Message & ". Custom Field: " & _customFieldName, gMyName, False)
                                n += 1
                            End Try
                        Next

                        'do Mod query to populate the database
                        SendRequestToQB_ListID(TableNameQB, qbTableName.Vendor, recordListID)
                        GetAttributes(TableNameQB)
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            ' This overwrites the earlier severity or error text in
                            ' gOperationResult.
                            gOperationResult = "Updated"

                            'capture response
                            If gRefreshDatabase Then
                                vendorList = New List(Of Vendor)
                                WalkVendorQueryRs(vendorList, gResponse, False, False)
                                'add userdata
                                vendorList.First.UserData = gUserData

                                ' SendResponseToDatabase catches its own exceptions, so
                                ' mRefreshing is always reset to False after it returns.
                                mRefreshing = True
                                SendResponseToDatabase(vendorList)
                                mRefreshing = False
                                SetOperationFieldListID(TableNameDB, recordListID)
                                RaiseEvent StatusEvent("Record refreshed on the database...")
                            Else
                                glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                            End If

                            gRequestXmlList.Add(Tuple.Create(recordListID, gXmlBuilder.GetXmlRequest))
                            gResponseXmlList.Add(Tuple.Create(recordListID, gResponse + gResponseQBError))

                        Else
                            ' This message gets an extra warning, and the general refresh error
                            ' below is still logged and recorded.
                            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                            End If
                            glog.LogEntry(gError, "Error Refreshing database Vendor Table. " & gStatusMessage, gMyName, False)
                            NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
                        End If
                    Else
                        ' The main ModRq failed. No DataExt or re-query is sent, and the operation
                        ' field is set using the ListID held in _tempVendor.
                        NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error modifying record. Table: Vendor. " & gStatusMessage, gMyName, False)
                        SetOperationFieldListID(TableNameDB, _tempVendor.ListID)
                        RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                    End If
                End If
            Else
                ' Even when validation fails, the vendor still gets an entry in the XML lists: an
                ' empty request and the validation message as the response.
                gRequestXmlList.Add(Tuple.Create(_tempVendor.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempVendor.ListID, isOk))
                glog.LogEntry(gError, "Vendor table. ListID: " & _tempVendor.ListID & ". Error . " & isOk, gMyName, False)
                NewError(TableNameQB, "ModRecords", isOk, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Any other exception ends up here, including First on an empty vendor list. It is
            ' logged and recorded, not rethrown.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Vendor table. ListID:" & _tempVendor.ListID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' SQLServerExpress shares the SQL Server path, and any other DbType writes nothing. Exceptions
    ''' are logged and added to the error list, and not rethrown.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _vendorList As List(Of Vendor))
        Try

            ' Azure uses the same SQL Server routine, and a DbType with no Case here writes
            ' nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_vendorList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_vendorList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_vendorList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_vendorList)
                Case DatabaseType.Oracle
                    OraclePopulate(_vendorList)
            End Select

        Catch ex As Exception
            ' The error is recorded with an empty ID key, unlike the ModRecords errors, which use
            ' gIDKEYUpdating.
            glog.LogEntry(gError, "Error Sending Vendor Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


End Class
