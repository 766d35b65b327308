' Sends one modified bill payment check to QuickBooks, records the outcome and can write the
' QuickBooks response back to the configured database. ModRecords validates the record and builds
' the request. It sends the request and resends it with a fresh EditSequence while the status code
' is 3200. It then logs the request and response under the TxnID and, on success, passes the
' parsed response to SendResponseToDatabase, which chooses a routine by database type. Results
' pass between steps through shared globals such as gResponse, gStatusCode, gStatusSeverity and
' gOperationResult.
Imports System.Data.OleDb
Imports Enumerations

'Update to QB section
Partial Public Class BillPaymentChecks

    'MODIFIED RECORDS

    ''' <summary>
    ''' Modify records to QuickBooks
    ''' </summary>
    ''' <param name="_tempBillPaymentCheck"> Temporary billpaymentcheck object. </param>
    ''' <param name="_requestID"> Request ID for response order. </param>
    ''' <remarks></remarks>
    Private Sub ModRecords(ByVal _tempBillPaymentCheck As BillPaymentCheck, ByVal _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            ' Cancellation is checked once, before anything is built or sent, so a cancelled run
            ' records nothing for this record.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim responseErrorMsg As String = ""
            Dim parsingErrorMessage As String = ""

            ' An empty string means the record passed the pre-send checks; any other text is an
            ' error message, handled in the Else branch.
            parsingErrorMessage = _tempBillPaymentCheck.CheckBeforeSend_ModRq

            If parsingErrorMessage = "" Then
                Dim billPaymentCheckListRetryModified As List(Of BillPaymentCheck)

                ' Each pass rebuilds the header, body and footer and sends them again. Only status
                ' code 3200 leads to another pass; any other code leaves the loop.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    ' A non-empty return from BuildXml_ModRq leaves the sub without sending,
                    ' without adding to the request and response lists and without calling
                    ' NewError.
                    If _tempBillPaymentCheck.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)

                    gResponse = gXmlBuilder.NewSendRequest

                    GetAttributesFromModRs(TableNameQB)

                    ' On 3200 the response is parsed into a new list, and the first entry's
                    ' EditSequence replaces the one on the temporary record before the next pass.
                    If gStatusCode = "3200" Then
                        billPaymentCheckListRetryModified = New List(Of BillPaymentCheck)
                        WalkBillPaymentCheckQueryRs(billPaymentCheckListRetryModified, gResponse, False, True)
                        _tempBillPaymentCheck.EditSequence = billPaymentCheckListRetryModified.First().EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                ' QuickBooks error text takes precedence over the severity value as the operation
                ' result.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, gResponse))

                ' Success needs both a non-Error severity and a non-empty response. The operation
                ' result is then overwritten with "Updated".
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    If gRefreshDatabase = True Then
                        billPaymentCheckList = New List(Of BillPaymentCheck)
                        ' The response is parsed again, and UserData is set on the first record
                        ' before it is saved. The operation field is then set with the TxnID taken
                        ' from the response.
                        WalkBillPaymentCheckQueryRs(billPaymentCheckList, gResponse, False, True)
                        billPaymentCheckList.First().UserData = gUserData
                        SendResponseToDatabase(billPaymentCheckList)
                        SetOperationFieldTxnID(TableNameDB, billPaymentCheckList.First().TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: BillPaymentCheck. " & gStatusMessage, gMyName, False)
                    ' On failure the operation field is set with the TxnID of the record that was
                    ' sent, because no parsed response is used here.
                    SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' A record that fails validation still gets an entry in both lists: an empty
                ' request, with the error message in place of a response.
                gRequestXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempBillPaymentCheck.TxnID, parsingErrorMessage))
                glog.LogEntry(gError, "BillPaymentCheck table. TxnID: " & _tempBillPaymentCheck.TxnID & ". " & "Error . " & parsingErrorMessage, gMyName, False)
                NewError(TableNameQB, "ModRecords", parsingErrorMessage, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch oEx As Exception
            ' Exceptions are logged and added to the error list, but no status event is raised.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. BillPaymentCheck table.Record: " & _tempBillPaymentCheck.TxnID & ". " & oEx.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", oEx.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh the database with a QuickBooks response
    ''' </summary>
    ''' <param name="_billPaymentCheckList"> List with QuickBooks response. </param>
    ''' <remarks></remarks>
    Private Sub SendResponseToDatabase(ByVal _billPaymentCheckList As List(Of BillPaymentCheck))
        Try
            ' A DbType that matches none of the cases writes nothing and raises no error.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.ACCESS
                    AccessPopulate(_billPaymentCheckList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billPaymentCheckList)
                ' SQL Server and Azure use the same population routine.
                Case DatabaseType.Azure
                    SQLServerPopulate(_billPaymentCheckList)
                Case DatabaseType.MySql
                    MySQLServerPopulate(_billPaymentCheckList)
                Case DatabaseType.ORACLE
                    OraclePopulate(_billPaymentCheckList)
            End Select
        Catch oEx As Exception
            ' Logged and added to the error list.
            glog.LogEntry(gError, "Error Sending BillPaymentCheck Response to database. " & oEx.Message, gMyName, False)
            ' The error is recorded with an empty key, unlike ModRecords, which passes
            ' gIDKEYUpdating.
            NewError(TableNameQB, "SendResponseToDatabase", oEx.Message, "", Nothing)
        End Try
    End Sub

End Class
