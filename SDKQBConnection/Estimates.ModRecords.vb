' Pushes one edited Estimate from the database to QuickBooks and, if asked, writes the result back
' to the database. ModRecords first validates the record and sends a modify request. If the edit
' sequence is stale, it re-reads the sequence from the response and sends the request again. It
' then sends one DataExt modify request for each custom field, queries the estimate again by
' TxnID, and hands that result to SendResponseToDatabase, which picks a writer by database type.
' Every step passes data through shared globals (gXmlBuilder, gResponse, gStatusCode,
' gStatusSeverity, gStatusMessage), so each read must come right after the send it belongs to.
Imports System.Data.OleDb
Imports EDI.Constant
Imports Enumerations
Imports System.Data.Odbc


Partial Public Class Estimates




#Region "Modify Section"
    ''' <summary>
    ''' Results are reported through events, global result fields and the paired request/response
    ''' lists rather than a return value. Any exception inside is logged and recorded as an error,
    ''' not rethrown.
    ''' </summary>
    Private Sub ModRecords(_tempEstimate As Estimate, _requestID As Integer)
        Dim tempTxnID As String = ""
        Dim tempErrorString As String = ""

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' A cancel that is already set stops the method before any validation or request is
            ' made.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' An empty string means the record passed its pre-send checks. Any other value is the
            ' error text.
            tempErrorString = _tempEstimate.CheckBeforeSend_ModRq()

            If tempErrorString = "" Then

' Label for the retry loop. The XML is rebuilt from the header each time, so a resend carries the
' updated EditSequence.
TryToSendAgain:

                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                ' A non-empty result is logged and recorded as an error, then ends the method.
                tempErrorString = _tempEstimate.BuildXml_ModRq
                If tempErrorString <> "" Then
                    glog.LogEntry(gError, "Estimate table. TxnID: " & _tempEstimate.TxnID & ". Error . " & tempErrorString, gMyName, False)
                    NewError(TableNameQB, "ModRecords", tempErrorString, gIDKEYUpdating, Nothing)
                    gOperationResult = tempErrorString
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    RaiseEvent StatusEvent("Error parsing record from database...")
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs(TableNameQB)

                ' Status 3200 sends control back to the label. The loop has no count, so it
                ' repeats as long as the response keeps that code.
                If gStatusCode = "3200" Then
                    'Update Edit Sequence and try again
                    Dim dr As List(Of Estimate) = New List(Of Estimate)
                    ' The estimate in the failed response supplies the current EditSequence. An
                    ' empty result list makes First throw, which the outer Catch handles.
                    WalkEstimateQueryRs(dr, gResponse, False, True)
                    _tempEstimate.EditSequence = dr.First.EditSequence
                    GoTo TryToSendAgain
                End If

                ' For example, an empty gResponseQBError with severity "Info" stores "Info". Any
                ' QuickBooks error text wins over the severity.
                If gResponseQBError <> "" Then gOperationResult = gResponseQBError Else gOperationResult = gStatusSeverity
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, gXmlBuilder.GetXmlRequest))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, gResponse))

                ' Uses And, not AndAlso, so both tests are always evaluated. A blank response
                ' counts as failure even when severity is not "Error".
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    GlobalVariable.gRecordUpdated += 1
                    RaiseEvent RecordEvent(GlobalVariable.gRecordUpdated, GlobalVariable.gRecordUpdateCount)

                    'Get TxnID and modify custom fields
                    estimateList = New List(Of Estimate)
                    ' The TxnID comes from the modify response, not from the input record, so
                    ' later requests use the value QuickBooks returned.
                    WalkEstimateQueryRs(estimateList, gResponse, False, True)
                    tempTxnID = estimateList.First.TxnID
                    CustomFieldsListMaker(_tempEstimate.CustomField1, _tempEstimate.CustomField2, _tempEstimate.CustomField3, _tempEstimate.CustomField4, _tempEstimate.CustomField5, _tempEstimate.CustomField6, _tempEstimate.CustomField7, _tempEstimate.CustomField8, _tempEstimate.CustomField9, _tempEstimate.CustomField10, _tempEstimate.CustomField11, _tempEstimate.CustomField12, _tempEstimate.CustomField13, _tempEstimate.CustomField14, _tempEstimate.CustomField15)
                    ' DataExt request IDs restart at 1 for each estimate and go up once per custom
                    ' field.
                    Dim _requestID2 As Integer = 0
                    For Each customField As String In gCustomFieldList
                        ' Each custom field has its own Try, so one field's failure is logged and
                        ' the loop goes on to the next field.
                        Try
                            _requestID2 += 1
                            BuildXmlTableHeaderModRq("DataExt", _requestID2)
                            'ModRq does not support TxnLineID for lines. It is only used to modify header data.
                            If Not BuildDataExtMod(customField, _requestID2, "", "", "", TableNameQB, tempTxnID, "") Then
                                Continue For
                            End If
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest()
                            GetAttributesFromModRs("DataExt")

                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & gStatusMessage & ". Custom Field: " & customField, gMyName, False)
                            End If

                            GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(tempTxnID, gXmlBuilder.GetXmlRequest))
                            ' The stored response joins the raw XML with any QuickBooks error
                            ' text, so a failure is still visible in the log lists.
                            GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(tempTxnID, gResponse & gResponseQBError))
                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & customField, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & ex.Message & ". Custom Field: " & customField, gMyName, False)
                        End Try
                    Next

                    ' Re-queries the estimate by TxnID so that the refresh below works from
                    ' QuickBooks' current state after all custom field changes.
                    SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, tempTxnID)
                    GetAttributes(TableNameQB)
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gOperationResult = "Updated"
                        If GlobalVariable.gRefreshDatabase Then
                            estimateList = New List(Of Estimate)
                            ' The last argument here is False, where the two earlier walks of a
                            ' modify response pass True.
                            WalkEstimateQueryRs(estimateList, gResponse, False, False)
                            ' Attaches the current gUserData to the refreshed record before it is
                            ' written.
                            estimateList.First.UserData = gUserData
                            SendResponseToDatabase(estimateList)

                            SetOperationFieldTxnID(TableNameDB, tempTxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If
                        ' These entries record the final query request and response, separate from
                        ' the modify and DataExt pairs added earlier.
                        GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(tempTxnID, gXmlBuilder.GetXmlRequest))
                        GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(tempTxnID, gResponse & gResponseQBError))


                    Else   'Possibly entity name has changed or entity has been deleted.
                        ' This exact message gets an extra warning. The error below is logged in
                        ' every failed-query case.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database Estimate Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
                    End If
                Else
                    ' Reached when the modify request itself returned severity "Error" or an empty
                    ' response. Custom fields and the refresh are skipped.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Estimate. " & gStatusMessage, gMyName, False)
                    SetOperationFieldTxnID(TableNameDB, _tempEstimate.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A record that fails validation still adds one entry to each list, with an empty
                ' request and the error text as its response, so the two lists stay paired by
                ' TxnID.
                GlobalVariable.gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, ""))
                GlobalVariable.gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempEstimate.TxnID, tempErrorString))
                glog.LogEntry(gError, "Estimate table. TxnID: " & _tempEstimate.TxnID & ". Error . " & tempErrorString, gMyName, False)
                NewError(TableNameQB, "ModRecords", tempErrorString, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            ' Also catches exceptions rethrown by SendResponseToDatabase and First on an empty
            ' list. These are recorded here, not passed on.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Estimate table. TxnID:" & _tempEstimate.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

#End Region

#Region "Response To database"

    ''' <summary>
    ''' A DbType not listed here writes nothing. Errors are logged and rethrown to the caller.
    ''' </summary>
    Private Sub SendResponseToDatabase(_estimateList As List(Of Estimate))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_estimateList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_estimateList)
                ' Azure uses the same writer as SQL Server.
                Case DatabaseType.Azure
                    SQLServerPopulate(_estimateList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_estimateList)
                Case DatabaseType.Oracle
                    OraclePopulate(_estimateList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Estimate Response to database. " & ex.Message, gMyName, False)
            ' A bare Throw keeps the original stack trace. When ModRecords is the caller, its
            ' outer Catch records the error again.
            Throw
        End Try
    End Sub

#End Region

End Class
