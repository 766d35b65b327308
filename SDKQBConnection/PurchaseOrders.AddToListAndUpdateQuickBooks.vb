' Builds purchase order records in memory, sends them to QuickBooks as add, modify or delete
' requests, and starts a paged query that returns purchase orders. AddToPurchaseOrderList only
' fills a PurchaseOrder and appends it to purchaseOrderList; nothing is sent until a record
' reaches UpdateQuickBooks. UpdateQuickBooks chooses AddSetRecords or UpdateRecords for each
' record by its Operation value. Those helpers build the XML in the shared gXmlBuilder and leave
' their outcome in globals such as gResponse, gResponseQBError and gStatusCode, which
' UpdateQuickBooks reads right after each call. StartRecordAndDataBlock runs the first query with
' a per-request record cap and returns the parsed records as a queue, along with the record
' counts.
Imports Enumerations

Partial Public Class PurchaseOrders

#Region "Business Rules"

    ''' <summary>
    ''' Copies each argument unchanged onto a new PurchaseOrder, appends it to purchaseOrderList and
    ''' returns it. Every field is a string, and any argument left out stays "". On an exception it
    ''' raises ErrorEvent and returns a new, unpopulated PurchaseOrder that was not added to the
    ''' list.
    ''' </summary>
    Public Function AddToPurchaseOrderList(_TxnID As String, Optional _TimeCreated As String = "", Optional _TimeModified As String = "", Optional _EditSequence As String = "", Optional _TxnNumber As String = "", Optional _VendorRef_ListID As String = "", Optional _VendorRef_FullName As String = "", Optional _ClassRef_ListID As String = "", Optional _ClassRef_FullName As String = "", Optional _InvSiteRef_ListID As String = "", Optional _InvSiteRef_FullName As String = "", Optional _InvSiteLocRef_ListID As String = "", Optional _InvSiteLocRef_FullName As String = "", Optional _ShipToEntityRef_ListID As String = "", Optional _ShipToEntityRef_FullName As String = "", Optional _TemplateRef_ListID As String = "", Optional _TemplateRef_FullName As String = "", Optional _TxnDate As String = "", Optional _RefNumber As String = "", Optional _VendorAddress_Addr1 As String = "", Optional _VendorAddress_Addr2 As String = "", Optional _VendorAddress_Addr3 As String = "", Optional _VendorAddress_Addr4 As String = "", Optional _VendorAddress_Addr5 As String = "", Optional _VendorAddress_City As String = "", Optional _VendorAddress_State As String = "", Optional _VendorAddress_PostalCode As String = "", Optional _VendorAddress_Country As String = "", Optional _VendorAddress_Note As String = "", Optional _ShipAddress_Addr1 As String = "", Optional _ShipAddress_Addr2 As String = "", Optional _ShipAddress_Addr3 As String = "", Optional _ShipAddress_Addr4 As String = "", Optional _ShipAddress_Addr5 As String = "", Optional _ShipAddress_City As String = "", Optional _ShipAddress_State As String = "", Optional _ShipAddress_PostalCode As String = "", Optional _ShipAddress_Country As String = "", Optional _ShipAddress_Note As String = "", Optional _TermsRef_ListID As String = "", Optional _TermsRef_FullName As String = "", Optional _DueDate As String = "", Optional _ExpectedDate As String = "", Optional _ShipMethodRef_ListID As String = "", Optional _ShipMethodRef_FullName As String = "", Optional _FOB As String = "", Optional _TotalAmount As String = "", Optional _CurrencyRef_ListID As String = "", Optional _CurrencyRef_FullName As String = "", Optional _ExchangeRate As String = "", Optional _TotalAmountInHomeCurrency As String = "", Optional _Memo As String = "", Optional _VendorMsg As String = "", Optional _IsToBePrinted As String = "", Optional _IsToBeEmailed As String = "", Optional _IsTaxIncluded As String = "", Optional _SalesTaxCodeRef_ListID As String = "", Optional _SalesTaxCodeRef_FullName As String = "", Optional _Other1 As String = "", Optional _Other2 As String = "", Optional _IsManuallyClosed As String = "", Optional _IsFullyReceived As String = "", Optional _CustomField1 As String = "", Optional _CustomField2 As String = "", Optional _CustomField3 As String = "", Optional _CustomField4 As String = "", Optional _CustomField5 As String = "", Optional _CustomField6 As String = "", Optional _CustomField7 As String = "", Optional _CustomField8 As String = "", Optional _CustomField9 As String = "", Optional _CustomField10 As String = "", Optional _CustomField11 As String = "", Optional _CustomField12 As String = "", Optional _CustomField13 As String = "", Optional _CustomField14 As String = "", Optional _CustomField15 As String = "", Optional _ExternalGUID As String = "", Optional _UserData As String = "", Optional _Operation As String = "", Optional ByRef errorMsg As String = "") As PurchaseOrder
        Try
            ' Add a new connection object with the properties
            Dim connectionObj As New PurchaseOrder
            ' No validation happens here; required fields are checked only when the record is
            ' sent, by CheckBeforeSend_AddRq or CheckBeforeSend_ModRq.
            With connectionObj
                .TxnID = _TxnID
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .TxnNumber = _TxnNumber
                .VendorRef_ListID = _VendorRef_ListID
                .VendorRef_FullName = _VendorRef_FullName
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .InvSiteRef_ListID = _InvSiteRef_ListID
                .InvSiteRef_FullName = _InvSiteRef_FullName
                .InvSiteLocRef_ListID = _InvSiteLocRef_ListID
                .InvSiteLocRef_FullName = _InvSiteLocRef_FullName
                .ShipToEntityRef_ListID = _ShipToEntityRef_ListID
                .ShipToEntityRef_FullName = _ShipToEntityRef_FullName
                .TemplateRef_ListID = _TemplateRef_ListID
                .TemplateRef_FullName = _TemplateRef_FullName
                .TxnDate = _TxnDate
                .RefNumber = _RefNumber
                .VendorAddress_Addr1 = _VendorAddress_Addr1
                .VendorAddress_Addr2 = _VendorAddress_Addr2
                .VendorAddress_Addr3 = _VendorAddress_Addr3
                .VendorAddress_Addr4 = _VendorAddress_Addr4
                .VendorAddress_Addr5 = _VendorAddress_Addr5
                .VendorAddress_City = _VendorAddress_City
                .VendorAddress_State = _VendorAddress_State
                .VendorAddress_PostalCode = _VendorAddress_PostalCode
                .VendorAddress_Country = _VendorAddress_Country
                .VendorAddress_Note = _VendorAddress_Note
                .ShipAddress_Addr1 = _ShipAddress_Addr1
                .ShipAddress_Addr2 = _ShipAddress_Addr2
                .ShipAddress_Addr3 = _ShipAddress_Addr3
                .ShipAddress_Addr4 = _ShipAddress_Addr4
                .ShipAddress_Addr5 = _ShipAddress_Addr5
                .ShipAddress_City = _ShipAddress_City
                .ShipAddress_State = _ShipAddress_State
                .ShipAddress_PostalCode = _ShipAddress_PostalCode
                .ShipAddress_Country = _ShipAddress_Country
                .ShipAddress_Note = _ShipAddress_Note
                .TermsRef_ListID = _TermsRef_ListID
                .TermsRef_FullName = _TermsRef_FullName
                .DueDate = _DueDate
                .ExpectedDate = _ExpectedDate
                .ShipMethodRef_ListID = _ShipMethodRef_ListID
                .ShipMethodRef_FullName = _ShipMethodRef_FullName
                .FOB = _FOB
                .TotalAmount = _TotalAmount
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .ExchangeRate = _ExchangeRate
                .TotalAmountInHomeCurrency = _TotalAmountInHomeCurrency
                .Memo = _Memo
                .VendorMsg = _VendorMsg
                .IsToBePrinted = _IsToBePrinted
                .IsToBeEmailed = _IsToBeEmailed
                .IsTaxIncluded = _IsTaxIncluded
                .SalesTaxCodeRef_ListID = _SalesTaxCodeRef_ListID
                .SalesTaxCodeRef_FullName = _SalesTaxCodeRef_FullName
                .Other1 = _Other1
                .Other2 = _Other2
                .IsManuallyClosed = _IsManuallyClosed
                .IsFullyReceived = _IsFullyReceived
                .CustomField1 = _CustomField1
                .CustomField2 = _CustomField2
                .CustomField3 = _CustomField3
                .CustomField4 = _CustomField4
                .CustomField5 = _CustomField5
                .CustomField6 = _CustomField6
                .CustomField7 = _CustomField7
                .CustomField8 = _CustomField8
                .CustomField9 = _CustomField9
                .CustomField10 = _CustomField10
                .CustomField11 = _CustomField11
                .CustomField12 = _CustomField12
                .CustomField13 = _CustomField13
                .CustomField14 = _CustomField14
                .CustomField15 = _CustomField15
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                ' UpdateQuickBooks compares Operation case-insensitively with "add", "update" and
                ' "delete"; with any other value the record is skipped and nothing is sent.
                .Operation = _Operation

            End With
            ' Add the connection to the list of connections
            purchaseOrderList.Add(connectionObj)
            ' Return the new connection
            Return connectionObj
        Catch ex As Exception
            ' The error is only raised as an event here; it is not written to errorList.
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New PurchaseOrder
        End Try

    End Function

    ''' <summary>
    ''' Sends every record in _PurchaseOrderList, then _PurchaseOrder. It returns the records parsed
    ''' from successful add and modify responses. Deletes and failed records add nothing to the
    ''' result, and failures are recorded in errorList.
    ''' </summary>
    Public Function UpdateQuickBooks(_PurchaseOrder As PurchaseOrder, Optional _PurchaseOrderList As List(Of PurchaseOrder) = Nothing) As List(Of PurchaseOrder)
        Try

            ' The connection is checked once, before any record is processed.
            If gConnected = False Then
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New List(Of PurchaseOrder)
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of PurchaseOrder)
            End If

            ' Create list to store all QB responses
            Dim retQBObject As New List(Of PurchaseOrder)

            ' Initialize a request id
            Dim requestID As Integer = 1

            ' Create a list of PurchaseOrders and add any entry that is in the list as well as the parameter
            Dim tempList As New List(Of PurchaseOrder)
            ' Copying the list means that appending _PurchaseOrder below leaves the caller's list
            ' unchanged. With a list of two and a single record, three requests go out and the
            ' single record is sent last. If both arguments are Nothing, the loop never runs and
            ' an empty list is returned.
            If Not IsNothing(_PurchaseOrderList) Then
                tempList = New List(Of PurchaseOrder)(_PurchaseOrderList)
            End If
            If Not IsNothing(_PurchaseOrder) Then
                tempList.Add(_PurchaseOrder)
            End If

            For Each tempPurchaseOrder In tempList
                Try
                    ' These globals are cleared so that the previous record's response or error is
                    ' not read as this record's. gStatusCode is not cleared here; the helpers set
                    ' it when they parse a response.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    gUserData = tempPurchaseOrder.UserData

                    ' Cancel is checked before each record. Returning here discards the results
                    ' already gathered in retQBObject, even for records that were already sent.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of PurchaseOrder)
                    End If

                    ' Check the operation based on a specific criteria
                    If LCase(tempPurchaseOrder.Operation) = "delete" Then
                        ' The result of the delete is not inspected here. The request id still
                        ' advances so that the ids stay in step with the record position.
                        DeleteTxnRecordFromQB(tempPurchaseOrder.TxnID, TableNameQB)
                        requestID += 1
                        Continue For
                    End If
                    ' These are separate Ifs, not ElseIfs. Because the values differ, at most one
                    ' helper runs for a record.
                    If LCase(tempPurchaseOrder.Operation) = "add" Then
                        AddSetRecords(tempPurchaseOrder, requestID)
                    End If
                    If LCase(tempPurchaseOrder.Operation) = "update" Then
                        UpdateRecords(tempPurchaseOrder, requestID)
                    End If

                    ' Write the error to the list
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        ' A failed check or an unknown operation sent nothing and left no
                        ' QuickBooks error; the check already recorded its own message.
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempPurchaseOrder.TxnID, errorList)
                        ' Every path through the loop advances requestID exactly once, so the nth
                        ' record in tempList is sent with request id n. For example, the third
                        ' record uses id 3 even if the first two failed.
                        requestID += 1
                        Continue For
                    End If

                    ' A response with status code "0" has already passed the check above, so this
                    ' mainly guards a non-error severity such as a warning. The two flags tell the
                    ' parser whether the response is an add or a modify response.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkPurchaseOrderQueryRs(retQBObject, gResponse, LCase(tempPurchaseOrder.Operation) = "add", LCase(tempPurchaseOrder.Operation) = "update")
                        ' This assumes the parser appended this record's result last. If nothing
                        ' was appended, index -1 throws, and the inner Catch records that against
                        ' this record's TxnID.
                        retQBObject(retQBObject.Count - 1).UserData = gUserData
                    End If

                Catch ex As Exception
                    ' Write the error to the list
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempPurchaseOrder.TxnID, errorList)
                End Try

                ' Reached after success or after an exception caught for this record; the delete
                ' path and the failure path advance the id themselves before Continue For.
                requestID += 1

            Next

            Return retQBObject

        Catch ex As Exception
            ' Reached only for an exception outside the per-record Try. The whole batch ends and
            ' any results already gathered are discarded.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of PurchaseOrder)
        End Try

    End Function

    ''' <summary>
    ''' Sends one add request. The order is: check the record, write the header, write the body,
    ''' write the footer, send, then read the status. The header, body and footer all go into the
    ''' shared gXmlBuilder, so this order cannot change. A failed check is logged here and leaves
    ''' gResponse and gResponseQBError empty, so UpdateQuickBooks does not log it a second time.
    ''' </summary>
    Private Sub AddSetRecords(_tempPurchaseOrder As PurchaseOrder, _requestID As Integer)
        Try
            Dim errorMessage As String = ""

            ' Check to see that all parts of the request are present as needed
            errorMessage = _tempPurchaseOrder.CheckBeforeSend_AddRq
            'Return errorMessage if any required information is invalid
            If errorMessage <> "" Then NewError(TableNameQB, "AddRecords", errorMessage, _tempPurchaseOrder.TxnID, errorList) : Exit Sub

            'Build the addrq xml header
            BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

            ' Add all the properties of the connection object to the request body
            Dim result As String = _tempPurchaseOrder.BuildXml_AddRq
            ' A non-empty result is an error text from building the body. Placing it in
            ' gResponseQBError lets UpdateQuickBooks record it, with nothing sent.
            If result <> "" Then gResponseQBError = result : Exit Sub

            'Build the addrq xml footer
            BuildXmlTableFooterAddRq(TableNameQB)

            'Send the add request
            gResponse = gXmlBuilder.NewSendRequest

            'Get the status attributes from the add response
            GetAttributesFromAddRs(TableNameQB)

            ' These are copied to the instance properties so a caller can read the last request's
            ' status. Each record sent overwrites them.
            StatusCode = gStatusCode
            StatusSeverity = gStatusSeverity
            StatusMessage = gStatusMessage

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempPurchaseOrder.TxnID, errorList)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Sends one modify request in the same order as AddSetRecords. If QuickBooks rejects the
    ''' request with status 3200, the record's EditSequence is refreshed and the request is sent
    ''' again.
    ''' </summary>
    Private Sub UpdateRecords(_tempPurchaseOrder As PurchaseOrder, _requestID As Integer)
        Try
            Dim errorMessage As String = ""

            ' Check to see that all parts of the request are present as needed
            errorMessage = _tempPurchaseOrder.CheckBeforeSend_ModRq
            'Return errorMessage if any required information is invalid
            If errorMessage <> "" Then
                NewError(TableNameQB, "UpdateRecords", errorMessage, _tempPurchaseOrder.TxnID, errorList)
                Exit Sub
            End If

            ' The whole request is rebuilt on each pass because EditSequence is part of the body.
            ' The loop repeats as long as each response has status code 3200.
            Do

                'Build the modrq xml header
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' Add all the properties of the connection object to the request body
                Dim result As String = _tempPurchaseOrder.BuildXml_ModRq
                If result <> "" Then gResponseQBError = result : Exit Sub

                'Build the modrq xml footer
                BuildXmlTableFooterModRq(TableNameQB)

                'Send the modify request
                gResponse = gXmlBuilder.NewSendRequest()

                'Get the status attributes from the modify response
                GetAttributesFromModRs(TableNameQB)

                ' If the error is that the edit sequence is out of date, we need to requery for the edit sequence then modify again
                If gStatusCode = "3200" Then

                    ' Only the EditSequence of the parsed record is used from this list.
                    Dim retList As New List(Of PurchaseOrder)

                    ' The 3200 response is parsed as a modify response, and its first record
                    ' supplies the current EditSequence. If it holds no record, First throws, and
                    ' the Catch below logs the error.
                    WalkPurchaseOrderQueryRs(retList, gResponse, False, True)

                    ' Set the new edit sequence from the query of the record to the connection object to try to modify again
                    _tempPurchaseOrder.EditSequence = retList.First.EditSequence
                Else
                    ' Any status other than 3200 ends the loop, whether it is success or another
                    ' error. UpdateQuickBooks then judges the result from the globals.
                    Exit Do
                End If
            Loop

            ' These are copied to the instance properties, as in AddSetRecords; they hold the
            ' status of the final attempt.
            StatusCode = gStatusCode
            StatusSeverity = gStatusSeverity
            StatusMessage = gStatusMessage

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempPurchaseOrder.TxnID, errorList)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Runs the first query for purchase orders. It returns the parsed records in parse order and
    ''' reports the counts through the ByRef arguments. On no connection, cancel or an exception it
    ''' returns an empty queue.
    ''' </summary>
    Public Function StartRecordAndDataBlock(MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of PurchaseOrder)
        Try
            ' Unlike UpdateQuickBooks, this also reports the failure through errorMsg.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("PurchaseOrder table: Error: No QuickBooks connection was found")
                Return New Queue(Of PurchaseOrder)
            End If

            ' Create list to store all QB responses
            Dim retQBObject As New List(Of PurchaseOrder)
            Dim retQueueQBObject As New Queue(Of PurchaseOrder)

            ' Assign max records return to global variable to be assigned to the QB DataBase
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            ' Raised before the cancel check, so listeners see the status even if the query is
            ' then cancelled.
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of PurchaseOrder)
            End If

            ' The results of this call are read back from gRetCount, gIteratorRemainingCount and
            ' gResponse below.
            GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, True, "")

            ' The total is the records returned in this block plus those left in the iterator. For
            ' example, gRetCount "100" and gIteratorRemainingCount "250" give a total of 350,
            ' returned 100 and remaining 250. A value that is not numeric makes Integer.Parse
            ' throw, and the Catch below returns an empty queue.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)

            ' The returned count is kept on the instance in mRecordCount as well as passed back to
            ' the caller.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            ' A cancel here comes after the counts have already been written to the ByRef
            ' arguments, so the caller gets counts with an empty queue.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of PurchaseOrder)
            End If

            ' Return QB Response from globals
            WalkPurchaseOrderQueryRs(retQBObject, gResponse, False, False)

            ' Add result into return list
            For Each itm In retQBObject
                ' Enqueuing in list order keeps the queue in the order the parser produced the
                ' records.
                retQueueQBObject.Enqueue(itm)
            Next

            Return retQueueQBObject

        Catch ex As Exception
            ' errorMsg and the ErrorEvent carry the same text.
            errorMsg = "PurchaseOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("PurchaseOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of PurchaseOrder)
        End Try
    End Function

#End Region

End Class
