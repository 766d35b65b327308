Imports System.Xml
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Partial Public Class CreditMemos

#Region "Constants"

    'CreditMemo Constants

#End Region

#Region "Modify records to QuickBooks"

    'Modify a single record from a specific table
    Private Sub ModRecords(ByVal _tempCreditMemo As CreditMemo, _requestID As Integer)

        ' Sends one edited credit memo, then its custom fields, then queries it back and
        ' optionally refreshes the database row. Every failure is logged and recorded without
        ' rethrowing.
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If


            Dim myTxnId = ""
            'Prepare record to send to QuickBooks
            'Validate the txnID field
            Dim myError As String = ""
            ' An empty string means the record passed validation; any text is the error reported
            ' for this TxnID.
            myError = _tempCreditMemo.CheckBeforeSend_ModRq()


            If myError = "" Then
                'Build the XML header
                While True
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    'Build the XML content based in your own sdk object.
                    If _tempCreditMemo.BuildXml_ModRq() <> "" Then
                        ' A non-empty result from BuildXml_ModRq abandons this record before
                        ' anything is sent, saved or counted.
                        Exit Sub
                    End If

                    'Build the XML footer
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Send the request to QB
                    gResponse = gXmlBuilder.NewSendRequest()

                    'Get Attributes oStatusCode, oStatusSeverity, oStatusMessage from Module_SDKCore
                    GetAttributesFromModRs(TableNameQB)

                    ' Status 3200 is treated as a stale edit sequence: the edit sequence is read
                    ' from the response and the whole request is rebuilt and resent. Any other
                    ' status ends the loop.
                    If gStatusCode = "3200" Then
                        'we should query the record from QuickBooks to get the latest EditSequence
                        Dim dr = New List(Of CreditMemo)()
                        WalkCreditMemoQueryRs(dr, gResponse, False, True)
                        ' First() throws if the response holds no credit memo. The outer Catch
                        ' then logs the record and abandons it.
                        _tempCreditMemo.EditSequence = dr.First().EditSequence
                    Else
                        Exit While
                    End If
                End While

                If gResponseQBError <> "" Then
                    'If the response contains an Error from Qb
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                'Save the Request and Response in the CreditMemo table of the Db
                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gXmlBuilder.GetXmlRequest()))
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then

                    'Records has been uploaded
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' The modify response is parsed again to take the TxnID that QuickBooks
                    ' returned. Later steps use it instead of the local one.
                    creditMemoList = New List(Of CreditMemo)()
                    WalkCreditMemoQueryRs(creditMemoList, gResponse, False, True)
                    'We can capture the TxnId retrieve by QuickBooks
                    myTxnId = creditMemoList.First().TxnID

                    'Add Custom Fields if exist
                    CustomFieldsListMaker(_tempCreditMemo.CustomField1, _tempCreditMemo.CustomField2, _tempCreditMemo.CustomField3, _tempCreditMemo.CustomField4, _tempCreditMemo.CustomField5, _tempCreditMemo.CustomField6, _tempCreditMemo.CustomField7, _tempCreditMemo.CustomField8, _tempCreditMemo.CustomField9, _tempCreditMemo.CustomField10, _tempCreditMemo.CustomField11, _tempCreditMemo.CustomField12, _tempCreditMemo.CustomField13, _tempCreditMemo.CustomField14, _tempCreditMemo.CustomField15)

                    ' DataExt request IDs restart at 1 for each memo, independent of _requestID.
                    Dim reqId As Integer = 0
                    For Each myField In gCustomFieldList
                        Try
                            'Increase the requestID
                            reqId += 1
                            BuildXmlTableHeaderModRq("DataExt", reqId)

                            'Build the XML content based in your own sdk object.
                            If BuildDataExtMod(myField, reqId, "", "", "", TableNameQB, myTxnId, "") = False Then Continue For

                            'Build the footer and send the request to QuickBooks
                            BuildXmlTableFooterModRq("DataExt")
                            gResponse = gXmlBuilder.NewSendRequest()

                            'Get Attributes oStatusCode, oStatusSeverity, oStatusMessage from Module_SDKCore
                            GetAttributesFromModRs("DataExt")

                            ' A failed custom field is logged, but it stops neither the remaining
                            ' fields nor the refresh of the memo.
                            If gStatusSeverity = "Error" Then
                                NewError(TableNameQB, "ModRecords", gStatusMessage & ". Custom Field: " & myField, gIDKEYUpdating, Nothing)
                                glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage & ". Custom Field: " & myField, gMyName, False)
                            End If

                            'Save the Request and Response in the Db
                            gRequestXmlList.Add(Tuple.Create(myTxnId, gXmlBuilder.GetXmlRequest()))
                            gResponseXmlList.Add(Tuple.Create(myTxnId, gResponse & gResponseQBError))

                        Catch ex As Exception
                            NewError(TableNameQB, "ModRecords", ex.Message & ". Custom Field: " & myField, gIDKEYUpdating, Nothing)
                            glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & ex.Message & ". Custom Field: " & myField, gMyName, False)
                        End Try
                    Next

                    'Send the record to QuickBooks
                    SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.CreditMemo, myTxnId)

                    'Get Attributes oStatusCode, oStatusSeverity, oStatusMessage from Module_SDKCore
                    GetAttributes(TableNameQB)

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        'Record has been updated
                        gOperationResult = "Updated"

                        If gRefreshDatabase Then
                            'Receive As Db
                            creditMemoList = New List(Of CreditMemo)()
                            WalkCreditMemoQueryRs(creditMemoList, gResponse, False, False)

                            ' UserData is set only on the first parsed memo, the one being written
                            ' back.
                            creditMemoList.First().UserData = gUserData

                            'Send the record received from QB to the Database
                            SendResponseToDatabase(creditMemoList)
                            SetOperationFieldTxnID(TableNameDB, myTxnId)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            'The task only update to QuickBooks
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                        End If

                        'Save the Request and Response in the Db
                        gRequestXmlList.Add(Tuple.Create(myTxnId, gXmlBuilder.GetXmlRequest()))
                        gResponseXmlList.Add(Tuple.Create(myTxnId, gResponse & gResponseQBError))
                    Else
                        ' This message only adds a warning; the error below is logged either way.
                        If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                            glog.LogEntry(gWarning, "CreditMemo is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                        End If
                        glog.LogEntry(gError, "Error Refreshing database CreditMemo Table. " & gStatusMessage, gMyName, False)
                        NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
                    End If

                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: CreditMemo. " & gStatusMessage, gMyName, False)
                    ' No TxnID came back from QuickBooks, so the row is marked with the local one.
                    SetOperationFieldTxnID(TableNameDB, _tempCreditMemo.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else

                'Save the Request and Response in the Db
                gRequestXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, ""))
                ' The validation error text is stored in place of a QuickBooks response.
                gResponseXmlList.Add(Tuple.Create(_tempCreditMemo.TxnID, myError))
                glog.LogEntry(gError, "CreditMemo table. TxnID: " & _tempCreditMemo.TxnID & ". Error . " & myError, gMyName, False)
                NewError(TableNameQB, "ModRecords", myError, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. CreditMemo table. TxnID:" & _tempCreditMemo.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Writes parsed memos to the configured database type. Any other type writes nothing.
    ''' </summary>
    Private Sub SendResponseToDatabase(_creditMemoList As List(Of CreditMemo))

        Try
            'we read the response of QuickBooks and send the output to the correct database
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    'Populate the credit memo table
                    AccessPopulate(_creditMemoList)
                Case Enumerations.DatabaseType.SqlServer
                    'Populate the credit memo table
                    SQLServerPopulate(_creditMemoList)
                ' SQL Server and Azure share one writer.
                Case Enumerations.DatabaseType.Azure
                    'Populate the credit memo table
                    SQLServerPopulate(_creditMemoList)
                Case Enumerations.DatabaseType.MySQL
                    'Populate the credit memo table
                    MySQLServerPopulate(_creditMemoList)
                Case Enumerations.DatabaseType.Oracle
                    'Populate the credit memo table
                    OraclePopulate(_creditMemoList)
            End Select

        Catch ex As Exception
            ' Failures here are logged and passed on to the caller, so the row is not marked or
            ' reported as refreshed.
            glog.LogEntry(gError, "Error Sending CreditMemo Response to database. " & ex.Message, gMyName, False)
            Throw
        End Try

    End Sub

End Class
